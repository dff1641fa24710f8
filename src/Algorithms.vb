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
    Public Function TotalHighestSumSingleRound(Players As List(Of String)) As Dictionary(Of String, Double)
        ' With one player the total is looked up directly and returned as the only entry. Any
        ' other count, including an empty list, goes to the multi-player helper, whose result can
        ' hold several entries when players tie.
        Select Case Players.Count
            Case 1
                ' Single - Get Result
                Return New Dictionary(Of String, Double) From {
                    {Players(0), PlayerLevelTotalOfSingleRound(Players(0))}
                }
            Case Else
                ' Multi - Find Highest Score, check for ties
                Return PlayersHighestResultSingleRound(Players)
        End Select
    End Function

    ''' <summary>
    ''' Same dispatch by player count as the single-round version, using competition totals.
    ''' </summary>
    Public Function TotalHighestSumSingleCompetition(Players As List(Of String)) As Dictionary(Of String, Double)
        Select Case Players.Count
            Case 1
                ' Single - Get Result
                Return New Dictionary(Of String, Double) From {
                    {Players(0), PlayerLevelTotalOfSingleCompetition(Players(0))}
                }
            Case Else
                ' Multi - Find Highest Score, check for ties
                Return PlayersHighestResultSingleCompetition(Players)
        End Select
    End Function

    ''' <summary>
    ''' Same dispatch by player count, using game totals.
    ''' </summary>
    Public Function TotalHighestSumSingleGame(Players As List(Of String)) As Dictionary(Of String, Double)
        Select Case Players.Count
            Case 1
                ' Single - Get Result
                Return New Dictionary(Of String, Double) From {
                    {Players(0), PlayerLevelTotalOfSingleGame(Players(0))}
                }
            Case Else
                ' Multi - Find Highest Score, check for ties
                Return PlayersHighestResultSingleGame(Players)
        End Select
    End Function

    ''' <summary>
    ''' Same dispatch by player count, with the totals limited to VoteType.
    ''' </summary>
    Public Function TotalHighestSumSingleRoundVoteType(Players As List(Of String), VoteType As String) As Dictionary(Of String, Double)
        Select Case Players.Count
            Case 1
                ' Single - Get Result
                Return New Dictionary(Of String, Double) From {
                    {Players(0), PlayerLevelTotalOfSingleRoundVoteType(Players(0), VoteType)}
                }
            Case Else
                ' Multi - Find Highest Score, check for ties
                Return PlayersHighestResultSingleRoundVoteType(Players, VoteType)
        End Select
    End Function

End Class
