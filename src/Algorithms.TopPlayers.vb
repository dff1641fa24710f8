Partial Public Class Algorithms


    ' HighSum(List Players)
    ' -------------------------------------------------------------------------
    ' Dictionary <String, String>: 
    '           Keys: Player1 - Player * num to evaluate
    '           Values: PlayerX
    ' Part 1: Work out high single round scores
    ' Part 2: Work out high single competition scores
    ' -------------------------------------------------------------------------

    ' HighestSum(List Players)
    ' Get Highest Total Score for single round and check if their is a tie
    ' Returns Dicttionary <<STRING>, <STRING>>: "Player or "PlayerX, etc", Score)
    ' List (<String>)
    Public Function HighestSumSingleRound(Players As List(Of String)) As Dictionary(Of String, Double)
        ' Two and three players get every placing resolved with tie handling. Four or more return
        ' only what PlayersHighestResultSingleRound gives, so callers cannot assume one entry per
        ' player.
        Select Case Players.Count
            Case 1
                ' Single - Get Result
                Return New Dictionary(Of String, Double) From {
                    {Players(0), PlayerLevelTotalOfSingleRound(Players(0))}
                }
            Case 2
                ' Dual - Get both results, Find highest
                Return HighestLevelsByTwo(Players)
            Case 3
                ' Triple - Get Result, Find Highest
                Return HighestByThree(Players)
            Case Else
                ' Multi - Find Highest Score, check for ties
                Return PlayersHighestResultSingleRound(Players)
        End Select
    End Function

    ' HighestLevelsByTwo(List<String> Players)
    ' Returns Dictionary (<String>, <String>): "Player or "PlayerX, etc", score)
    Private Function HighestLevelsByTwo(Players As List(Of String)) As Dictionary(Of String, Double)
        ' Two entries back is read as both players sharing the top score; one entry means a clear
        ' leader.
        Dim Results As Dictionary(Of String, Double) = PlayersHighestResultSingleRound(Players)
        If Results.Count = 2 Then
            ' Draw Detected, return both players
            Return Results
        Else
            ' Get Top Player and find 2nd place level
            Dim TopScorer As KeyValuePair(Of String, Double) = Results.First
            ' Second place is looked up with the leader excluded. Several candidates are ranked
            ' again and only the first entry is kept, so a tie among them resolves to whichever
            ' the helper lists first.
            Dim SecondPlacePlayers As Dictionary(Of String, Double) = PlayersHighestResultByInnerLevel(Players, Results.First().Key)
            If SecondPlacePlayers.Count = 1 Then
                ' Only One Second Place Player - Return both players
                Return New Dictionary(Of String, Double) From {
                   {TopScorer.Key, TopScorer.Value},
                   {SecondPlacePlayers.Keys.ToList(0), PlayerLevelTotalOfSingleRound(SecondPlacePlayers.Keys(0))}
                }
            Else
                ' one of the players won the level below highest level - Get Top and return both players
                Dim SecondPlacePlayer As Dictionary(Of String, Double) = PlayersHighestResultSingleRound(SecondPlacePlayers.Keys.ToList)
                Dim SecondPlacePlayerPrevious As KeyValuePair(Of String, Double) = SecondPlacePlayer.First
                Return New Dictionary(Of String, Double) From {
                     {TopScorer.Key, TopScorer.Value},
                     {SecondPlacePlayerPrevious.Key, SecondPlacePlayerPrevious.Value}
                 }
            End If
        End If
    End Function

    ' HighestLevelsByTwo(List<String> Players)
    ' Returns Dictionary (<String>, <String>): "Player or "PlayerX, etc", score)
    Private Function HighestByThree(Players As List(Of String)) As Dictionary(Of String, Double)
        ' Three entries back means all three share the top score, and they are returned unchanged.
        Dim Results As Dictionary(Of String, Double) = PlayersHighestResultSingleRound(Players)
        ' Get Top Player and already removed and loop through. 
        If Results.Count = 3 Then
            ' Draw Detected, return all players
            Return Results
        Else
            ' Declared without a type, so PlayersContinued is Object and the Item and Count calls
            ' below are bound at run time. A shape mismatch shows up as an exception there, not at
            ' compile time.
            Dim PlayersContinued

            Dim TopScorer As KeyValuePair(Of String, Double) = Results.First
            PlayersContinued = PlayersHighestResultByInnerLevel(Players, TopScorer.Key)

            Dim SecondPlacePlayer As KeyValuePair(Of String, Double)
            Dim ThirdPlacePlayer As KeyValuePair(Of String, Double)

            ' We have second and third highest minus draw, avoid duplicating
            If PlayersContinued.Item(1).Count = 1 Then
                SecondPlacePlayer = PlayersContinued.Item(0).First
                ThirdPlacePlayer = PlayersContinued.Item(1).First
            ElseIf PlayersContinued.Item(0).First.Value = PlayersContinued.Item(1).First.Value Then
                SecondPlacePlayer = PlayersContinued.Item(0).First
                ThirdPlacePlayer = PlayersContinued.Item(1).Skip(1).Take(1).First
            Else
                SecondPlacePlayer = PlayersContinued.Item(0).First
                ThirdPlacePlayer = PlayersContinued.Item(0).Skip(1).Take(1).First
            End If

            ' The From initializer calls Add, so the three keys must differ; the same player twice
            ' throws ArgumentException.
            Return New Dictionary(Of String, Double) From {
               {TopScorer.Key, TopScorer.Value},
               {SecondPlacePlayer.Key, SecondPlacePlayer.Value},
               {ThirdPlacePlayer.Key, ThirdPlacePlayer.Value}}

        End If
    End Function

    ' HighestSum(List Players)
    ' Get Highest Total Score for the current competition and check if their is a tie
    ' Returns Dicttionary <<STRING>> "Player or "PlayerX, etc", Score)
    ' List (<String>)
    Public Function HighestSumSingleCompetition(Players As List(Of String)) As Dictionary(Of String, Double)
        ' Same dispatch by player count as HighestSumSingleRound, with competition totals.
        Select Case Players.Count
            Case 1
                Return New Dictionary(Of String, Double) From {
                    {Players(0), PlayerLevelTotalOfSingleCompetition(Players(0))}
                }
            Case 2
                ' Dual - Get both results, Find highest
                Return HighestLevelsSingleCompetitionByTwo(Players)
            Case 3
                ' Triple - Get Result, Find Highest
                Return HighestSingleCompetitionByThree(Players)
            Case Else
                Return PlayersHighestResultSingleCompetition(Players)
        End Select
    End Function

    ' HighestLevelsByTwo(List<String> Players)
    ' Returns Dictionary (<String>, <String>): "Player or "PlayerX, etc", score)
    Private Function HighestLevelsSingleCompetitionByTwo(Players As List(Of String)) As Dictionary(Of String, Double)
        Dim Results As Dictionary(Of String, Double) = PlayersHighestResultSingleCompetition(Players)

        ' One entry is a clear leader; any other count is returned unchanged as a shared top
        ' score.
        Select Case Results.Count
            Case 1
                ' Get Top Player and already removed and loop through what is Second
                Dim TopScorer As KeyValuePair(Of String, Double) = Results.First
                ' The leader is excluded to find second place. A single candidate has its
                ' competition total looked up again rather than reusing the returned value.
                Dim SecondPlacePlayers As Dictionary(Of String, Double) = PlayersHighestResultByInnerCompetitionLevel(Players, Results.First().Key)

                Select Case SecondPlacePlayers.Count
                    Case 1
                        Return New Dictionary(Of String, Double) From {
                           {TopScorer.Key, TopScorer.Value},
                           {SecondPlacePlayers.Keys.ToList(0), PlayerLevelTotalOfSingleCompetition(SecondPlacePlayers.Keys(0))}
                        }
                    Case Else
                        ' Several second-place candidates are ranked among themselves and only the
                        ' first entry is kept, so this branch returns exactly two players.
                        Dim SecondPlacePlayer As Dictionary(Of String, Double) = PlayersHighestResultSingleCompetition(SecondPlacePlayers.Keys.ToList)
                        Dim SecondPlacePlayerPrevious As KeyValuePair(Of String, Double) = SecondPlacePlayer.First
                        Return New Dictionary(Of String, Double) From {
                           {TopScorer.Key, TopScorer.Value},
                           {SecondPlacePlayerPrevious.Key, SecondPlacePlayerPrevious.Value}}

                End Select
            Case Else
                ' Draw Detected, highest player already removed and top two are equal
                Return Results
        End Select

    End Function

    ' HighestSingleCompetitionByThree(List<String> Players)
    ' Returns Dictionary (<String>, <Double>): "Player or "PlayerX, etc", score)
    Private Function HighestSingleCompetitionByThree(Players As List(Of String)) As Dictionary(Of String, Double)
        Dim Results As Dictionary(Of String, Double) = PlayersHighestResultSingleCompetition(Players)
        ' Untyped, so Object with late-bound Item and Count calls below.
        Dim PlayersContinued
        If Results.Count = 3 Then
            ' Draw Detected, return all players
            Return Results
        Else
            ' Get Top Player and already removed and loop through. 
            Dim TopScorer As KeyValuePair(Of String, Double) = Results.First
            Dim SecondPlacePlayer As KeyValuePair(Of String, Double)
            Dim ThirdPlacePlayer As KeyValuePair(Of String, Double)

            PlayersContinued = PlayersHighestResultByInnerCompetitionLevel(Players, TopScorer.Key)
            ' Two groups mean separate second and third candidates. One group means only one
            ' player scored at the level below the leader. Any other count reaches End Function
            ' and the function returns Nothing.
            If PlayersContinued.Count = 2 Then
                ' Get second highest
                SecondPlacePlayer = PlayersContinued.Item(0).First
                Dim SecondScore As Double = SecondPlacePlayer.Value
                ThirdPlacePlayer = PlayersContinued.Item(1).First
                Dim ThirdScore As Double = ThirdPlacePlayer.Value

                ' When second and third are level, the lookup runs again without the second-place
                ' player to settle third.
                If SecondPlacePlayer.Value = ThirdPlacePlayer.Value Then
                    PlayersContinued = PlayersHighestResultByInnerCompetitionLevel(Players, SecondPlacePlayer.Key)
                    If PlayersContinued.Count = 1 Then
                        Return New Dictionary(Of String, Double) From {
                        {TopScorer.Key, TopScorer.Value},
                        {SecondPlacePlayer.Key, SecondPlacePlayer.Value},
                        {PlayersContinued.Item(0).First.Key, PlayerLevelTotalOfSingleCompetition(PlayersContinued.Item(0).First.Key)}
                    }
                    Else
                        ' Get highest of equals
                        Dim Draws As Dictionary(Of String, Double) = PlayersHighestResultSingleCompetition(ThirdPlacePlayer.Key)
                        Dim count As Integer = 1
                        Dim aDict As New Dictionary(Of String, Double) From {
                        {TopScorer.Key, TopScorer.Value}
                    }

                        ' Adds Draws entries 0 and 1 after the top scorer, so the result holds
                        ' three entries. Draws needs at least two entries or ElementAt throws.
                        ' Example: Draws {B: 7, C: 7, D: 7} gives {Top, B, C}.
                        Do Until count = 4
                            If count = 3 Then
                                Exit Do
                            Else
                                aDict.Add(Draws.ElementAt(count - 1).Key, Draws.ElementAt(count - 1).Value)
                                count += 1
                            End If
                        Loop

                        Return aDict

                    End If
                Else
                    Return New Dictionary(Of String, Double) From {
                        {TopScorer.Key, TopScorer.Value},
                        {SecondPlacePlayer.Key, SecondPlacePlayer.Value},
                        {ThirdPlacePlayer.Key, ThirdPlacePlayer.Value}
                    }

                End If
            ElseIf PlayersContinued.Count = 1 Then
                ' Players dont equal and only one player scored in the next level
                SecondPlacePlayer = PlayersContinued.Item(0).First
                ' Third place is the leading entry once the second-place player is also excluded.
                PlayersContinued = PlayersHighestResultByInnerCompetitionLevel(Players, SecondPlacePlayer.Key)
                ThirdPlacePlayer = PlayersContinued.Item(0).First
                Return New Dictionary(Of String, Double) From {
                        {TopScorer.Key, TopScorer.Value},
                        {SecondPlacePlayer.Key, SecondPlacePlayer.Value},
                        {ThirdPlacePlayer.Key, ThirdPlacePlayer.Value}
                    }
            End If
        End If

    End Function

    ' HighestSum(List Players)
    ' Get Highest Total Score for the game and check if there is a tie
    ' Returns Dicttionary <<STRING>> "Player or "PlayerX, etc", Score)
    ' List (<String>)
    Public Function HighestSumSingleGame(Players As List(Of String)) As Dictionary(Of String, Double)
        ' Same dispatch by player count, using game totals.
        Select Case Players.Count
            Case 1
                Return New Dictionary(Of String, Double) From {
                    {Players(0), PlayerLevelTotalOfSingleGame(Players(0))}
                }
            Case 2
                ' Dual - Get both results, Find highest
                Return HighestLevelsGameByTwo(Players)
            Case 3
                ' Triple - Get Result, Find Highest
                Return HighestGameByThree(Players)
            Case Else
                Return PlayersHighestResultSingleGame(Players)
        End Select
    End Function

    ' HighestLevelsByTwo(List<String> Players)
    ' Returns Dictionary (<String>, <Double>): "Player or "PlayerX, etc", score)
    Private Function HighestLevelsGameByTwo(Players As List(Of String)) As Dictionary(Of String, Double)
        ' Same structure as HighestLevelsSingleCompetitionByTwo, with game-level lookups.
        Dim Results As Dictionary(Of String, Double) = PlayersHighestResultSingleGame(Players)

        Select Case Results.Count
            Case 1
                ' Get Top Player and already removed and loop through what is Second
                Dim TopScorer As KeyValuePair(Of String, Double) = Results.First
                Dim SecondPlacePlayers As Dictionary(Of String, Double) = PlayersHighestResultByInnerGameLevel(Players, Results.First().Key)

                Select Case SecondPlacePlayers.Count
                    Case 1
                        Return New Dictionary(Of String, Double) From {
                           {TopScorer.Key, TopScorer.Value},
                           {SecondPlacePlayers.Keys.ToList(0), PlayerLevelTotalOfSingleGame(SecondPlacePlayers.Keys(0))}
                        }
                    Case Else
                        Dim SecondPlacePlayer As Dictionary(Of String, Double) = PlayersHighestResultSingleGame(SecondPlacePlayers.Keys.ToList)
                        Dim SecondPlacePlayerPrevious As KeyValuePair(Of String, Double) = SecondPlacePlayer.First
                        Return New Dictionary(Of String, Double) From {
                           {TopScorer.Key, TopScorer.Value},
                           {SecondPlacePlayerPrevious.Key, SecondPlacePlayerPrevious.Value}}
                End Select

            Case Else
                ' Draw Detected, highest player already removed and top two are equal
                Return Results
        End Select
    End Function

    ' HighestByThree(List<String> Players)
    ' Returns Dictionary (<String>, <Double>): "Player or "PlayerX, etc", score)
    Private Function HighestGameByThree(Players As List(Of String)) As Dictionary(Of String, Double)
        Dim Results As Dictionary(Of String, Double) = PlayersHighestResultSingleGame(Players)
        ' Untyped, so Object with late-bound Item and Count calls below.
        Dim PlayersContinued
        If Results.Count = 3 Then
            ' Draw Detected, return all players
            Return Results
        Else
            ' Get Top Player and already removed and loop through. 
            Dim TopScorer As KeyValuePair(Of String, Double) = Results.First
            Dim SecondPlacePlayer As KeyValuePair(Of String, Double)
            Dim ThirdPlacePlayer As KeyValuePair(Of String, Double)

            PlayersContinued = PlayersHighestResultByInnerGameLevel(Players, TopScorer.Key)
            ' Two groups give separate second and third candidates, one group means a single
            ' player at the next level; any other count returns Nothing.
            If PlayersContinued.Count = 2 Then
                ' Get second highest
                SecondPlacePlayer = PlayersContinued.Item(0).First
                Dim SecondScore As Double = SecondPlacePlayer.Value
                ThirdPlacePlayer = PlayersContinued.Item(1).First
                Dim ThirdScore As Double = ThirdPlacePlayer.Value

                ' Level second and third trigger a repeat lookup without the second-place player.
                If SecondPlacePlayer.Value = ThirdPlacePlayer.Value Then
                    PlayersContinued = PlayersHighestResultByInnerGameLevel(Players, SecondPlacePlayer.Key)
                    If PlayersContinued.Count = 1 Then
                        Return New Dictionary(Of String, Double) From {
                        {TopScorer.Key, TopScorer.Value},
                        {SecondPlacePlayer.Key, SecondPlacePlayer.Value},
                        {PlayersContinued.Item(0).First.Key, PlayerLevelTotalOfSingleGame(PlayersContinued.Item(0).First.Key)}
                    }
                    Else
                        ' Get highest of equals
                        Dim Draws As Dictionary(Of String, Double) = PlayersHighestResultSingleGame(ThirdPlacePlayer.Key)
                        Dim count As Integer = 1
                        Dim aDict As New Dictionary(Of String, Double) From {
                        {TopScorer.Key, TopScorer.Value}
                    }

                        ' Adds Draws entries 0 and 1 after the top scorer, giving three entries;
                        ' fewer than two entries in Draws makes ElementAt throw.
                        Do Until count = 4
                            If count = 3 Then
                                Exit Do
                            Else
                                aDict.Add(Draws.ElementAt(count - 1).Key, Draws.ElementAt(count - 1).Value)
                                count += 1
                            End If
                        Loop

                        Return aDict

                    End If
                Else
                    Return New Dictionary(Of String, Double) From {
                        {TopScorer.Key, TopScorer.Value},
                        {SecondPlacePlayer.Key, SecondPlacePlayer.Value},
                        {ThirdPlacePlayer.Key, ThirdPlacePlayer.Value}
                    }

                End If
            ElseIf PlayersContinued.Count = 1 Then
                ' Players dont equal and only one player scored in the next level
                SecondPlacePlayer = PlayersContinued.Item(0).First
                PlayersContinued = PlayersHighestResultByInnerGameLevel(Players, SecondPlacePlayer.Key)
                ThirdPlacePlayer = PlayersContinued.Item(0).First
                Return New Dictionary(Of String, Double) From {
                        {TopScorer.Key, TopScorer.Value},
                        {SecondPlacePlayer.Key, SecondPlacePlayer.Value},
                        {ThirdPlacePlayer.Key, ThirdPlacePlayer.Value}
                    }
            End If
        End If
    End Function

    ' HighestSumSingleRoundVoteType(List Players, String VoteType)
    ' Get Highest Total Score voteType of current round and check if their is a tie
    ' Returns Dicttionary <<STRING>, <STRING>>: "Player or "PlayerX, etc", Score)
    Public Function HighestSumSingleRoundVoteType(Players As List(Of String), VoteType As String) As Dictionary(Of String, Double)
        ' Same dispatch by player count, with every lookup limited to VoteType.
        Select Case Players.Count
            Case 1
                Return New Dictionary(Of String, Double) From {
                    {Players(0), PlayerLevelTotalOfSingleRoundVoteType(Players(0), VoteType)}
                }
            Case 2
                ' Dual - Get both results, Find highest
                Return HighestLevelsVoteTypeByTwo(Players, VoteType)
            Case 3
                ' Triple - Get Result, Find Highest
                Return HighestByVoteTypeByThree(Players, VoteType)
            Case Else
                Return PlayersHighestResultSingleRoundVoteType(Players, VoteType)
        End Select
    End Function

    ' HighestLevelsByTwo(List<String> Players)
    ' Returns Dictionary (<String>, <String>): "Player or "PlayerX, etc", score)
    Private Function HighestLevelsVoteTypeByTwo(Players As List(Of String), VoteType As String) As Dictionary(Of String, Double)
        Dim Results As Dictionary(Of String, Double) = PlayersHighestResultSingleRoundVoteType(Players, VoteType)

        Select Case Results.Count
            Case 1
                ' Get Top Player and already removed and loop through what is Second
                Dim TopScorer As KeyValuePair(Of String, Double) = Results.First
                Dim SecondPlacePlayers As Dictionary(Of String, Double) = PlayersHighestResultByInnerVoteTypeLevel(Players, Results.First().Key, VoteType)

                Select Case SecondPlacePlayers.Count
                    Case 1
                        Return New Dictionary(Of String, Double) From {
                               {TopScorer.Key, TopScorer.Value},
                               {SecondPlacePlayers.Keys.ToList(0), PlayerLevelTotalOfSingleRoundVoteType(SecondPlacePlayers.Keys(0), VoteType)}
                        }
                    Case Else
                        Dim SecondPlacePlayer As Dictionary(Of String, Double) = PlayersHighestResultSingleRoundVoteType(SecondPlacePlayers.Keys.ToList, VoteType)
                        Dim SecondPlacePlayerPrevious As KeyValuePair(Of String, Double) = SecondPlacePlayer.First
                        Return New Dictionary(Of String, Double) From {
                           {TopScorer.Key, TopScorer.Value},
                           {SecondPlacePlayerPrevious.Key, SecondPlacePlayerPrevious.Value}
                        }

                End Select
            Case Else
                ' Draw Detected, highest player already removed and top two are equal
                Return Results
        End Select
    End Function

    ' HighestByVoteTypeByThree(List<String> Players)
    ' Returns Dictionary (<String, String>, <String, String>): "Player or "PlayerX, etc", score)
    ' This or similar required when Three players want to secure gold, silver, bronze but perhaps 2 have same number of total golds, still the count all progresses
    Private Function HighestByVoteTypeByThree(Players As List(Of String), VoteType As String) As Dictionary(Of String, Double)
        ' Three players can share the top VoteType count yet still need gold, silver and bronze;
        ' three entries here means all three are level and are returned together.
        Dim Results As Dictionary(Of String, Double) = PlayersHighestResultSingleRoundVoteType(Players, VoteType)
        ' Untyped, so Object with late-bound Item and Count calls below.
        Dim PlayersContinued
        If Results.Count = 3 Then
            ' Draw Detected, return all players
            Return Results
        Else
            ' Get Top Player and already removed and loop through. 
            Dim TopScorer As KeyValuePair(Of String, Double) = Results.First
            Dim SecondPlacePlayer As KeyValuePair(Of String, Double)
            Dim ThirdPlacePlayer As KeyValuePair(Of String, Double)

            PlayersContinued = PlayersHighestResultByInnerVoteTypeLevel(Players, TopScorer.Key, VoteType)
            ' Two groups give separate second and third candidates, one group means a single
            ' player at the next level; any other count returns Nothing.
            If PlayersContinued.Count = 2 Then
                ' Get second highest
                SecondPlacePlayer = PlayersContinued.Item(0).First
                Dim SecondScore As Double = SecondPlacePlayer.Value
                ThirdPlacePlayer = PlayersContinued.Item(1).First
                Dim ThirdScore As Double = ThirdPlacePlayer.Value

                ' Level second and third trigger a repeat lookup without the second-place player.
                If SecondPlacePlayer.Value = ThirdPlacePlayer.Value Then
                    PlayersContinued = PlayersHighestResultByInnerVoteTypeLevel(Players, SecondPlacePlayer.Key, VoteType)
                    If PlayersContinued.Count = 1 Then
                        Return New Dictionary(Of String, Double) From {
                        {TopScorer.Key, TopScorer.Value},
                        {SecondPlacePlayer.Key, SecondPlacePlayer.Value},
                        {PlayersContinued.Item(0).First.Key, PlayerLevelTotalOfSingleRoundVoteType(PlayersContinued.Item(0).First.Key, VoteType)}
                    }
                    Else
                        ' Get highest of equals
                        Dim Draws As Dictionary(Of String, Double) = PlayersHighestResultSingleRoundVoteType(PlayersContinued.Item(0).Keys.ToList, VoteType)
                        Dim count As Integer = 1
                        Dim aDict As New Dictionary(Of String, Double) From {
                        {TopScorer.Key, TopScorer.Value}
                    }

                        ' Adds Draws entries 0 and 1 after the top scorer, giving three entries;
                        ' fewer than two entries in Draws makes ElementAt throw.
                        Do Until count = 4
                            If count = 3 Then
                                Exit Do
                            Else
                                aDict.Add(Draws.ElementAt(count - 1).Key, Draws.ElementAt(count - 1).Value)
                                count += 1
                            End If
                        Loop

                        Return aDict
                    End If
                Else
                    Return New Dictionary(Of String, Double) From {
                        {TopScorer.Key, TopScorer.Value},
                        {SecondPlacePlayer.Key, SecondPlacePlayer.Value},
                        {ThirdPlacePlayer.Key, ThirdPlacePlayer.Value}
                    }
                End If
            ElseIf PlayersContinued.Count = 1 Then
                ' Players dont equal and only one player scored in the next level
                SecondPlacePlayer = PlayersContinued.Item(0).First
                PlayersContinued = PlayersHighestResultByInnerVoteTypeLevel(Players, SecondPlacePlayer.Key, VoteType)
                ThirdPlacePlayer = PlayersContinued.Item(0).First
                Return New Dictionary(Of String, Double) From {
                        {TopScorer.Key, TopScorer.Value},
                        {SecondPlacePlayer.Key, SecondPlacePlayer.Value},
                        {ThirdPlacePlayer.Key, ThirdPlacePlayer.Value}
                    }
            End If
        End If
    End Function

End Class
