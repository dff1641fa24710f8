' Loads a vote file of comma-separated rows (round number, match name, then player and vote pairs)
' and an optional players file, checks them, and serves the votes as nested dictionaries for
' slides, leaderboards and exports. ValidateAndGetVotes has to run first: it resets the lists,
' flags and round cache, then refills them, and FullVotes receives the rows only when every row
' passes. GetVotesByRound is the central view: it groups FullVotes by round and merges in custom
' slides from Controller.DatabaseCustomSlides, and the leaderboard, round counts, conversions and
' PDF export all build on it. The player, team and ineligible lists filled during loading feed
' PlayerHasTeam, CalculateLeaderboard and both export formats. The two ConvertVotesFor methods
' rebuild FullVotes from that per-round view, so every later read sees the converted rows.
Imports MigraDoc.DocumentObjectModel
Imports MigraDoc.DocumentObjectModel.Tables
Imports MigraDoc.Rendering
Imports MessageBox = System.Windows.MessageBox
Imports MessageBoxButton = System.Windows.MessageBoxButton
Imports MessageBoxResult = System.Windows.MessageBoxResult

''' <summary>
''' Holds the state of one loaded vote file in instance fields that every method shares. Several
''' getters return these lists and dictionaries themselves rather than copies, so callers that
''' change them change this object's data.
''' </summary>
Public Class VoteClass
    Dim Controller As New Controller
    ''' <summary>
    ''' Each element is one vote row split on commas. Index 0 is the round number, index 1 is the
    ''' match name, and from index 2 the row alternates player and vote. Rows loaded from text are
    ''' String arrays. Rows written by the ConvertVotesFor methods are Object arrays that hold
    ''' Double vote values.
    ''' </summary>
    Dim FullVotes As Array = {}
    ''' <summary>
    ''' Set to True only after a player list has supplied at least one non-blank team. It gates the
    ''' team columns in the CSV export and the result of GetAllTeams.
    ''' </summary>
    Dim ManageTeams As Boolean = False
    ''' <summary>
    ''' Set to True whenever a player list came from PlayerString or from a players file found
    ''' beside the vote file, even when that list has no usable rows.
    ''' </summary>
    Dim ManagePlayers As Boolean = False
    Dim VoteFileLocation As String = "" '--- Name includes file path to vote file
    Dim VoteFileName As String = "" '--- Name is just the file name without the path
    ''' <summary>
    ''' Maps a player name to a team, where a blank team means none. The player list fills it first,
    ''' and then each name in a vote row is added with a blank team if it is not already a key. The
    ''' first team seen for a name is therefore the one kept.
    ''' </summary>
    Dim PlayerTeams As New Dictionary(Of String, String)
    Dim PlayersWithVotesList As New List(Of String) '--- List of all players in votes file with at least 1 vote
    Dim FullPlayerList As New List(Of String) '--- List of all players in votes file with and without a vote
    Dim IneligiblePlayersList As New List(Of String) 'List of players who cannot win the leaderboard
    ''' <summary>
    ''' Distinct team names, in the order they were first seen.
    ''' </summary>
    Dim TeamList As New List(Of String)
    ''' <summary>
    ''' Key/value pairs read from a first line that starts with "##". ValidateAndGetVotes clears
    ''' them; ClearVotes does not.
    ''' </summary>
    Dim Flags As New Dictionary(Of String, String)
    ''' <summary>
    ''' Cache for GetRoundNameList, where an empty list means it must be rebuilt. Only
    ''' ValidateAndGetVotes and ClearVotes empty it, so rows replaced by the ConvertVotesFor methods
    ''' leave the cached names as they were.
    ''' </summary>
    Dim SavedRoundNameList As New ArrayList

    Property VoteFile() As String
        Get
            Return VoteFileLocation
        End Get
        Set(ByVal value As String)
            ' A path is accepted only if the file exists, while demo mode accepts any value. Any
            ' other value clears the whole loaded state through ClearVotes, including the previous
            ' path, so VoteFile then reads back as an empty string.
            If System.IO.File.Exists(value) Or Controller.IsDemoMode Then
                VoteFileLocation = value
                ' For example, "C:\Votes\Season.csv" gives "Season". This name selects the
                ' file-specific custom slides and is the title in the PDF header.
                VoteFileName = System.IO.Path.GetFileNameWithoutExtension(value)
            Else
                ClearVotes()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Returns the live dictionary, which the next load empties and refills.
    ''' </summary>
    Function GetFlags() As Dictionary(Of String, String)
        Return Flags
    End Function

    ''' <summary>
    ''' Rebuilds all loaded data and returns True only when every vote row passes the checks. On
    ''' failure it shows every collected message at once and leaves FullVotes empty. A non-empty
    ''' VoteString is used instead of reading VoteFileLocation, and a non-blank PlayerString is used
    ''' instead of the players file.
    ''' </summary>
    Function ValidateAndGetVotes(Optional ByVal VoteString As String = "", Optional ByVal PlayerString As String = "") As Boolean
        Dim FullVoteList As New ArrayList
        Dim blnValidate As Boolean = True
        Dim ErrorMessages As String = ""
        Dim intCount As Integer = 0
        Dim ResultLineCheck() As String = {}
        ' These resets run before anything is read. A load that fails the checks still leaves the
        ' players, teams and flags it parsed, while FullVotes ends up empty.
        SavedRoundNameList.Clear()
        ManageTeams = False
        ManagePlayers = False
        PlayerTeams.Clear()
        PlayersWithVotesList.Clear()
        FullPlayerList.Clear()
        IneligiblePlayersList.Clear()
        TeamList.Clear()
        Flags.Clear()

        'Check File Exists, open file if it does
        If System.IO.File.Exists(VoteFileLocation) Or VoteString <> "" Then
            If VoteString = "" Then
                Try
                    ' A locked or unreadable file ends the load here with a prompt to close it
                    ' elsewhere.
                    ResultLineCheck = System.IO.File.ReadAllLines(VoteFileLocation)
                Catch ex As Exception
                    MessageBox.Show("An error occured opening the file." & Environment.NewLine _
                                    & "Ensure the file is not open in another window and try again.", _
                                    "File Open Error")
                    Return False
                End Try
            Else
                ' ClearVotes also empties VoteFileLocation and VoteFileName. Text loaded this way
                ' therefore gets no file-specific custom slides in GetVotesByRound, and the PDF
                ' export gets an empty file-name heading.
                ClearVotes()
                ResultLineCheck = VoteString.Split(Environment.NewLine)
            End If
            'Errors found return to user in messagebox
            Try
                'Get players and teams
                Dim PlayerContent() As String = {}
                ' A non-blank PlayerString takes precedence over any players file on disk.
                If Not String.IsNullOrWhiteSpace(PlayerString) Then
                    ManagePlayers = True
                    PlayerContent = PlayerString.Split(Environment.NewLine)
                Else
                    ' The player file sits beside the vote file with the preference text inserted
                    ' before the extension. With an addition of "_Players", "C:\Votes\Season.csv"
                    ' becomes "C:\Votes\Season_Players.csv". Only the extension is replaced, whatever
                    ' its case.
                    If System.IO.File.Exists(System.IO.Path.ChangeExtension(VoteFileLocation, Nothing) & Controller.Preferences.PlayerTeamsFileAddition & ".csv") Then
                        ManagePlayers = True
                        PlayerContent = System.IO.File.ReadAllLines(System.IO.Path.ChangeExtension(VoteFileLocation, Nothing) & Controller.Preferences.PlayerTeamsFileAddition & ".csv")
                    End If
                End If
                ' Player rows take the forms "name", "name,team" or "name,team,<any>,eligible".
                ' Each row is split on commas and handled by its column count, so rows with five
                ' or more columns add nothing.
                If ManagePlayers Then
                    If PlayerContent.Count > 0 Then
                        For Each PlayerLine As String In PlayerContent
                            Dim PlayerDetail() As String = PlayerLine.Split(",")
                            If PlayerDetail.Count = 1 Then 'Assume no team information and no ineligible from leaderboard set
                                ' A row whose name is blank adds nothing.
                                If Not String.IsNullOrWhiteSpace(PlayerDetail(0)) Then
                                    If Not PlayerTeams.ContainsKey(PlayerDetail(0).Trim) Then
                                        PlayerTeams.Add(PlayerDetail(0).Trim, "")
                                    End If
                                    If Not FullPlayerList.Contains(PlayerDetail(0).Trim) Then
                                        FullPlayerList.Add(PlayerDetail(0).Trim)
                                    End If
                                End If
                            ElseIf PlayerDetail.Count = 2 Then 'Assume player to team 1:1 relationship with no ineligible from leaderboard set
                                ' Both name and team are present. The first row for a name fixes
                                ' its team, and the team joins TeamList only at that point, so a
                                ' later row for the same name cannot bring in a new team.
                                If Not String.IsNullOrWhiteSpace(PlayerDetail(0)) And Not String.IsNullOrWhiteSpace(PlayerDetail(1)) Then
                                    If Not PlayerTeams.ContainsKey(PlayerDetail(0).Trim) Then
                                        PlayerTeams.Add(PlayerDetail(0).Trim, PlayerDetail(1).Trim)
                                        If Not TeamList.Contains(PlayerDetail(1).Trim) Then
                                            TeamList.Add(PlayerDetail(1).Trim)
                                        End If
                                    End If
                                    If Not FullPlayerList.Contains(PlayerDetail(0).Trim) Then
                                        FullPlayerList.Add(PlayerDetail(0).Trim)
                                    End If
                                ElseIf Not String.IsNullOrWhiteSpace(PlayerDetail(0)) And String.IsNullOrWhiteSpace(PlayerDetail(1)) Then
                                    ' The name is present but the team column is blank, so the
                                    ' player is recorded with no team.
                                    If Not PlayerTeams.ContainsKey(PlayerDetail(0).Trim) Then
                                        PlayerTeams.Add(PlayerDetail(0).Trim, "")
                                    End If
                                    If Not FullPlayerList.Contains(PlayerDetail(0).Trim) Then
                                        FullPlayerList.Add(PlayerDetail(0).Trim)
                                    End If
                                End If
                            ElseIf PlayerDetail.Count = 3 Then
                                'Do nothing, can't tell which column is team and which column is ineligible from leaderboard set
                            ElseIf PlayerDetail.Count = 4 Then '1:1 relationship player to team with ineligible from leaderboard set
                                'Assume player to team 1:1 relationship
                                If Not String.IsNullOrWhiteSpace(PlayerDetail(0)) And Not String.IsNullOrWhiteSpace(PlayerDetail(1)) Then
                                    ' This is the same handling as the two-column form; the third
                                    ' column is never read.
                                    If Not PlayerTeams.ContainsKey(PlayerDetail(0).Trim) Then
                                        PlayerTeams.Add(PlayerDetail(0).Trim, PlayerDetail(1).Trim)
                                        If Not TeamList.Contains(PlayerDetail(1).Trim) Then
                                            TeamList.Add(PlayerDetail(1).Trim)
                                        End If
                                    End If
                                    If Not FullPlayerList.Contains(PlayerDetail(0).Trim) Then
                                        FullPlayerList.Add(PlayerDetail(0).Trim)
                                    End If
                                ElseIf Not String.IsNullOrWhiteSpace(PlayerDetail(0)) And String.IsNullOrWhiteSpace(PlayerDetail(1)) Then
                                    If Not PlayerTeams.ContainsKey(PlayerDetail(0).Trim) Then
                                        PlayerTeams.Add(PlayerDetail(0).Trim, "")
                                    End If
                                    If Not FullPlayerList.Contains(PlayerDetail(0).Trim) Then
                                        FullPlayerList.Add(PlayerDetail(0).Trim)
                                    End If
                                End If

                                'Check for ineligible from leaderboard player
                                If Not String.IsNullOrWhiteSpace(PlayerDetail(3)) Then
                                    ' The fourth column is parsed as a Boolean, and only a parsed
                                    ' False marks the player ineligible. "true", blank text or
                                    ' unparsable text leave the player eligible. For example,
                                    ' "Ann,Red,,false" puts Ann on the ineligible list whether or
                                    ' not her team column is filled.
                                    Dim IneligiblePlayerCheck As Boolean
                                    Dim ValidIneligiblePlayer As Boolean = Boolean.TryParse(PlayerDetail(3), IneligiblePlayerCheck)
                                    If ValidIneligiblePlayer Then
                                        If Not IneligiblePlayerCheck Then
                                            AddPlayerToIneligibleList(PlayerDetail(0).Trim)
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    End If
                    ' Team management switches on only when at least one team name was collected.
                    If TeamList.Count > 0 Then
                        ManageTeams = True
                    End If
                End If
                ' intCount is the 1-based line number used in error messages. It also counts blank
                ' lines, so the messages match the line numbers of the source text.
                For Each l In ResultLineCheck
                    intCount += 1
                    If Not String.IsNullOrWhiteSpace(l.Replace(",", "")) Then 'Ignore lines with no entries i.e. without a number and comma
                        'Get rid of trailing blank elements at the end of the string if they exist
                        Do Until l.Trim(" ").Substring(l.Trim(" ").Count - 1) <> ","
                            l = l.Trim(" ").Substring(0, l.Trim(" ").Count - 1)
                        Loop
                        Dim flagCheck As Boolean = False
                        ' The length check protects Substring(0, 2). Only the first line can be a
                        ' flag line. For example, "##Title=Cup;Mode=A" yields Title=Cup and
                        ' Mode=A.
                        If l.Count > 1 Then
                            If intCount = 1 And l.Substring(0, 2) = "##" Then 'Treat the Line as Flag Line
                                flagCheck = True
                                Dim SplitStringFlags = Split(l.Substring(2), ";").ToList
                                For Each SplitFlag In SplitStringFlags
                                    Dim SplitFlagValue() = Split(SplitFlag, "=")
                                    ' A piece without "=" is ignored, and any text after a second
                                    ' "=" is dropped. A repeated key makes Flags.Add throw, which
                                    ' the outer Catch turns into a failed load.
                                    If SplitFlagValue.Count >= 2 Then
                                        Flags.Add(SplitFlagValue(0), SplitFlagValue(1))
                                    End If
                                Next
                            End If
                        End If
                        If flagCheck Then
                            'Do not add this line into your final list
                        ElseIf Not flagCheck Then
                            'Check first two elements minimum "round number","Match Name"
                            Dim splitSave() As String = Split(l, ",")
                            splitSave(0) = splitSave(0).Trim

                            ' The round column only has to be numeric text. Rows are later matched
                            ' to rounds by comparing this text with an Integer round number.
                            If Not IsNumeric(splitSave(0)) Then
                                blnValidate = False
                                ErrorMessages &= "Line " & intCount & ": Invalid Round Number" & Environment.NewLine
                            End If
                            If splitSave.Count > 1 Then
                                splitSave(1) = splitSave(1).Trim
                                If String.IsNullOrWhiteSpace(splitSave(1)) Then
                                    blnValidate = False
                                    ErrorMessages &= "Line " & intCount & ": No Match Name Entered" & Environment.NewLine
                                End If
                            Else
                                blnValidate = False
                                ErrorMessages &= "Line " & intCount & ": No Match Name Entered" & Environment.NewLine
                            End If
                            Dim isPlayer As Boolean = False
                            Dim playerSubMsg As String = ""
                            ' Columns after the first two must come in player/vote pairs, so an
                            ' odd count is reported as a mismatch.
                            If splitSave.Length > 2 Then
                                'Check there is a balance of votes to players
                                If ((splitSave.Length - 2) Mod 2 = 0) Then
                                    ' VoteCount steps by two: the For step adds one and the
                                    ' VoteCount += 1 at the end of the body adds another.
                                    ' VoteCount + 1 is therefore a player column and VoteCount + 2
                                    ' is its vote. For "1,Final,Ann,3,Bob,1" the length is 6, so
                                    ' VoteCount takes 1 and then 3, reading Ann/3 and Bob/1.
                                    For VoteCount = 1 To (splitSave.Length - 2)
                                        ' A blank player name produces a message but does not set
                                        ' isPlayer, whereas a non-numeric vote does. The number
                                        ' shown in the message is VoteCount, so pairs appear as 1,
                                        ' 3, 5 and so on.
                                        If splitSave(VoteCount + 1) = "" Then
                                            playerSubMsg &= "Line " & intCount & ": " & VoteCount & " Vote Not Entered" & Environment.NewLine
                                        ElseIf Not IsNumeric(splitSave(VoteCount + 2)) Then
                                            isPlayer = True
                                            playerSubMsg &= "Line " & intCount & ": Vote amount is not numeric" & Environment.NewLine
                                        Else
                                            isPlayer = True
                                        End If
                                        ' Names and votes are stored trimmed. A blank name is
                                        ' still recorded as an empty string in
                                        ' PlayersWithVotesList and PlayerTeams.
                                        splitSave(VoteCount + 1) = splitSave(VoteCount + 1).Trim
                                        splitSave(VoteCount + 2) = splitSave(VoteCount + 2).Trim
                                        If Not PlayersWithVotesList.Contains(splitSave(VoteCount + 1)) Then
                                            PlayersWithVotesList.Add(splitSave(VoteCount + 1))
                                        End If
                                        If Not PlayerTeams.ContainsKey(splitSave(VoteCount + 1)) Then
                                            PlayerTeams.Add(splitSave(VoteCount + 1), "")
                                        End If
                                        VoteCount += 1
                                    Next
                                Else
                                    isPlayer = True
                                    playerSubMsg &= "Line " & intCount & ": Player/Vote Mismatch" & Environment.NewLine
                                End If
                            End If
                            'If not player then cannot save error message and block the save itself so user knows to ignore
                            'If normal slides not subslides then display error to user that the save failed
                            If isPlayer And playerSubMsg <> "" Then
                                ' Pair messages block the load only when at least one pair in the
                                ' row names a player, or when the pair count was odd. A row where
                                ' every pair lacks a player name is kept with no error shown.
                                blnValidate = False
                                ErrorMessages = ErrorMessages & playerSubMsg
                            End If
                            playerSubMsg = ""
                            ' The row is kept even when it has errors. FullVoteList only becomes
                            ' FullVotes when the whole load passes.
                            FullVoteList.Add(splitSave)
                        End If
                    End If
                Next

                ' The player list also gains anyone who received votes but was missing from the
                ' players file.
                For Each plyr In PlayersWithVotesList
                    If Not FullPlayerList.Contains(plyr) Then
                        FullPlayerList.Add(plyr)
                    End If
                Next

                ' Both lists are sorted alphabetically, so GetAllPlayers and
                ' GetAllPlayersWithVotes return names in that order.
                PlayersWithVotesList.Sort()
                FullPlayerList.Sort()

                ResultLineCheck = Nothing
                If blnValidate Then
                    FullVotes = FullVoteList.ToArray
                    Return True
                Else
                    ' All collected messages appear in one dialog, each prefixed with its line
                    ' number.
                    Dim ed As New Dialog
                    ed.Heading = "The following errors were found."
                    ed.DTitle = "Validate Results File"
                    ed.Message = ErrorMessages
                    ed.ShowDialog()

                    FullVotes = {}
                    Return False
                End If
            Catch ex As Exception
                ' Any exception during parsing, such as a repeated flag key, is logged and shown,
                ' and False is returned. FullVotes is not assigned from this parse.
                Controller.LogEvent("VoteClass - ValidateAndGetVotes", ex)
                MessageBox.Show("Error: " & ex.Message, "Error")
                Return False
            End Try
        Else
            FullVotes = {}
            Return False
        End If
    End Function

    Function HasTeams() As Boolean
        Return ManageTeams
    End Function

    Function HasPlayerList() As Boolean
        Return ManagePlayers
    End Function

    ''' <summary>
    ''' Returns True only when the name is a key whose team is not blank. When an override
    ''' dictionary is passed, it is checked instead of PlayerTeams. Callers index PlayerTeams
    ''' directly after a True result.
    ''' </summary>
    Function PlayerHasTeam(ByVal Player As String, Optional ByVal PlayerTeamListOverride As Dictionary(Of String, String) = Nothing) As Boolean
        Dim HasTeam As Boolean = False
        Dim UsePlayerTeams As New Dictionary(Of String, String)

        If Not IsNothing(PlayerTeamListOverride) Then
            UsePlayerTeams = PlayerTeamListOverride
        Else
            UsePlayerTeams = PlayerTeams
        End If

        If UsePlayerTeams.ContainsKey(Player) Then
            If Not String.IsNullOrWhiteSpace(UsePlayerTeams(Player)) Then
                HasTeam = True
            End If
        End If
        Return HasTeam
    End Function

    ''' <summary>
    ''' The keys come from GetRoundNameList, so rounds appear in the order that list holds rather
    ''' than in numeric order. Each round name is converted to GetVotesByRound's Integer parameter.
    ''' For example, rows for rounds 1, 2 and 4 produce the keys "1", "2", "4" and "3", with round 3
    ''' empty.
    ''' </summary>
    Function GetAllVotesByRound(ByVal OrderByDesc As Boolean, Optional IncludeEmptyVoteMatches As Boolean = False, Optional IncludeCustomSlides As Boolean = False) As Dictionary(Of String, Dictionary(Of String, Dictionary(Of String, Double)))
        Dim AllRoundsAndVotes As Dictionary(Of String, Dictionary(Of String, Dictionary(Of String, Double))) = New Dictionary(Of String, Dictionary(Of String, Dictionary(Of String, Double)))
        For Each r As String In GetRoundNameList()
            AllRoundsAndVotes.Add(r, GetVotesByRound(r, OrderByDesc, IncludeEmptyVoteMatches, IncludeCustomSlides))
        Next
        Return AllRoundsAndVotes
    End Function

    ''' <summary>
    ''' Returns match name mapped to (player mapped to total votes) in display order. Custom slides
    ''' at round position 0 come first, then the vote rows of this round in their file order, then
    ''' custom slides at position 1. Within each position, the "Global" slides come before those
    ''' stored for VoteFileName.
    ''' </summary>
    Function GetVotesByRound(ByVal Round As Integer, ByVal OrderByDesc As Boolean, Optional IncludeEmptyVoteMatches As Boolean = False, Optional IncludeCustomSlides As Boolean = False) As Dictionary(Of String, Dictionary(Of String, Double))
        Try
            Dim TempVotes As Dictionary(Of String, Dictionary(Of String, Double)) = New Dictionary(Of String, Dictionary(Of String, Double))

            ' Slide entries carry an empty vote dictionary. Their key, "SVC Custom Slide|" plus
            ' the slide ID, is what identifies them to callers.
            If IncludeCustomSlides Then
                For Each csItem In Controller.DatabaseCustomSlides.GetCustomSlidesByVoteFileAndRoundPosition("Global", Round, 0, True)
                    TempVotes.Add("SVC Custom Slide|" & csItem("ID"), New Dictionary(Of String, Double))
                Next
                If Not String.IsNullOrWhiteSpace(VoteFileName) Then
                    For Each csItem In Controller.DatabaseCustomSlides.GetCustomSlidesByVoteFileAndRoundPosition(VoteFileName, Round, 0, True)
                        TempVotes.Add("SVC Custom Slide|" & csItem("ID"), New Dictionary(Of String, Double))
                    Next
                End If
            End If

            For Each m In FullVotes
                ' Rows holding only a round and a name are skipped unless IncludeEmptyVoteMatches
                ' is set. The matchVotes dictionary is not used.
                If m.Length > 2 Or IncludeEmptyVoteMatches Then
                    Dim matchVotes As New Dictionary(Of String, Double)
                    If m(0) = Round Then
                        Dim matchName As String
                        matchName = m(1)
                        Dim i As Integer = 1
                        ' Repeated match names within a round get a number appended so every key
                        ' is unique. For example, two "Final" rows become "Final" and "Final 2",
                        ' and a third becomes "Final 3".
                        Do While TempVotes.ContainsKey(matchName)
                            i += 1
                            matchName = m(1) & " " & i
                        Loop
                        TempVotes.Add(matchName, New Dictionary(Of String, Double))
                        ' The loop visits each player/vote pair. Pairs with a blank player or a
                        ' blank vote are skipped. A player listed twice in one match has the votes
                        ' added, so Ann,2 and Ann,1 give Ann 3. The vote text is converted to
                        ' Double as it is stored.
                        For c = 1 To m.Length - 2
                            If Not String.IsNullOrEmpty(m(c + 1)) And Not String.IsNullOrEmpty(m(c + 2)) Then
                                If Not TempVotes(matchName).ContainsKey(m(c + 1)) Then
                                    TempVotes(matchName).Add(m(c + 1), m(c + 2))
                                Else
                                    TempVotes(matchName)(m(c + 1)) += m(c + 2)
                                End If
                            End If
                            c += 1 'Increment one extra time to track votes and players so array end is n-2 (ignore first two elements)
                        Next
                        ' The order is kept by rebuilding the dictionary from the sorted pairs,
                        ' because callers such as CalculateLeaderboard and
                        ' ConvertVotesForHiddenVotes read entries by position. LINQ ordering is
                        ' stable, so equal votes keep the order they had in the row.
                        If OrderByDesc Then
                            TempVotes(matchName) = TempVotes(matchName).OrderByDescending(Function(x) x.Value).ToDictionary(Function(x) x.Key, Function(y) y.Value)
                        Else
                            TempVotes(matchName) = TempVotes(matchName).OrderBy(Function(x) x.Value).ToDictionary(Function(x) x.Key, Function(y) y.Value)
                        End If
                    End If
                End If
            Next

            ' Position 1 slides are added after every match, in the same Global-then-file order as
            ' the opening slides.
            If IncludeCustomSlides Then
                For Each csItem In Controller.DatabaseCustomSlides.GetCustomSlidesByVoteFileAndRoundPosition("Global", Round, 1, True)
                    TempVotes.Add("SVC Custom Slide|" & csItem("ID"), New Dictionary(Of String, Double))
                Next
                If Not String.IsNullOrWhiteSpace(VoteFileName) Then
                    For Each csItem In Controller.DatabaseCustomSlides.GetCustomSlidesByVoteFileAndRoundPosition(VoteFileName, Round, 1, True)
                        TempVotes.Add("SVC Custom Slide|" & csItem("ID"), New Dictionary(Of String, Double))
                    Next
                End If
            End If

            Return TempVotes
        Catch ex As Exception
            ' Any failure, such as a duplicate key from the slide queries, is logged and shown,
            ' and the round comes back as an empty dictionary.
            Controller.LogEvent("VoteClass - GetVotesByRound", ex)
            MessageBox.Show("Error: " & ex.Message, "Error")
            Return New Dictionary(Of String, Dictionary(Of String, Double))
        End Try
    End Function

    ''' <summary>
    ''' Wraps one slide group in the same round → entry → votes shape that GetAllVotesByRound
    ''' returns, under the single round key "1". Code that accepts that shape can therefore take a
    ''' slide group in place of vote rounds. Every entry has an empty vote dictionary.
    ''' </summary>
    Function GetSlidesFromCustomSlideGroup(ByVal CustomSlideGroup As String) As Dictionary(Of String, Dictionary(Of String, Dictionary(Of String, Double)))
        Dim AllRoundsAndVotes As Dictionary(Of String, Dictionary(Of String, Dictionary(Of String, Double))) = New Dictionary(Of String, Dictionary(Of String, Dictionary(Of String, Double)))
        Dim TempVotes As New Dictionary(Of String, Dictionary(Of String, Double)) 'Key is "SVC Custom Slide|LocalID"
        For Each csItem In Controller.DatabaseCustomSlides.GetCustomSlidesBySlideGroup(CustomSlideGroup, True)
            TempVotes.Add("SVC Custom Slide|" & csItem("ID"), New Dictionary(Of String, Double))
        Next
        AllRoundsAndVotes.Add("1", TempVotes)
        Return AllRoundsAndVotes
    End Function

    ''' <summary>
    ''' Groups a caller-supplied row array the same way GetVotesByRound groups FullVotes, but adds
    ''' no custom slides. The sort direction comes from Controller.Preferences.DisplayOrder and is
    ''' descending only when that value is exactly "Desc".
    ''' </summary>
    Function GetVotesByRoundCustomFullVotes(ByVal Round As Integer, ByVal CustomFullVotes As Array, Optional IncludeEmptyVoteMatches As Boolean = False) As Dictionary(Of String, Dictionary(Of String, Double))
        Try
            Dim TempVotes As Dictionary(Of String, Dictionary(Of String, Double)) = New Dictionary(Of String, Dictionary(Of String, Double))

            For Each m In CustomFullVotes
                If m.Length > 2 Or IncludeEmptyVoteMatches Then
                    Dim matchVotes As New Dictionary(Of String, Double)
                    If m(0) = Round Then
                        Dim matchName As String
                        matchName = m(1)
                        Dim i As Integer = 1
                        Do While TempVotes.ContainsKey(matchName)
                            i += 1
                            matchName = m(1) & " " & i
                        Loop
                        TempVotes.Add(matchName, New Dictionary(Of String, Double))
                        For c = 1 To m.Length - 2
                            If Not String.IsNullOrEmpty(m(c + 1)) And Not String.IsNullOrEmpty(m(c + 2)) Then
                                If Not TempVotes(matchName).ContainsKey(m(c + 1)) Then
                                    TempVotes(matchName).Add(m(c + 1), m(c + 2))
                                Else
                                    TempVotes(matchName)(m(c + 1)) += m(c + 2)
                                End If
                            End If
                            c += 1 'Increment one extra time to track votes and players so array end is n-2 (ignore first two elements)
                        Next
                        If Controller.Preferences.DisplayOrder = "Desc" Then
                            TempVotes(matchName) = TempVotes(matchName).OrderByDescending(Function(x) x.Value).ToDictionary(Function(x) x.Key, Function(y) y.Value)
                        Else
                            TempVotes(matchName) = TempVotes(matchName).OrderBy(Function(x) x.Value).ToDictionary(Function(x) x.Key, Function(y) y.Value)
                        End If
                    End If
                End If
            Next
            Return TempVotes
        Catch ex As Exception
            Controller.LogEvent("VoteClass - GetVotesByRoundCustomFullVotes", ex)
            MessageBox.Show("Error: " & ex.Message, "Error")
            Return New Dictionary(Of String, Dictionary(Of String, Double))
        End Try
    End Function

    ''' <summary>
    ''' Returns one array for each row of the given round, each beginning with that row's match
    ''' name.
    ''' </summary>
    Function GetVotesByRoundOLD(ByVal Round As Integer) As Array
        Dim AllVotesByRound As New ArrayList

        For Each a In FullVotes
            Dim VotesByRound As New ArrayList
            If a(0) = Round Then
                VotesByRound.Add(a(1))
                For i = 1 To AllVotesByRound.Count - 2
                    VotesByRound.Add(a(i + 1))
                Next
                AllVotesByRound.Add(VotesByRound.ToArray)
            End If
        Next
        Return AllVotesByRound.ToArray

    End Function

    ''' <summary>
    ''' Returns the PlayerTeams dictionary itself, because the assignment discards the new
    ''' dictionary. Changes the caller makes therefore alter this object's data.
    ''' </summary>
    Function GetPlayerTeams() As Dictionary(Of String, String)
        Dim TeamsByPlayer As New Dictionary(Of String, String)
        TeamsByPlayer = PlayerTeams

        Return TeamsByPlayer
    End Function

    ''' <summary>
    ''' Returns TeamList itself when teams are managed, and otherwise a new empty list.
    ''' </summary>
    Function GetAllTeams() As List(Of String)
        Dim allTeams As New List(Of String)
        If ManageTeams Then
            allTeams = TeamList
        End If
        Return allTeams
    End Function

    ''' <summary>
    ''' Returns the internal list, which is sorted and includes every player from the players file
    ''' and the vote rows.
    ''' </summary>
    Function GetAllPlayers() As List(Of String)
        Return FullPlayerList
    End Function

    ''' <summary>
    ''' Returns the internal sorted list of names that appeared in at least one vote pair.
    ''' </summary>
    Function GetAllPlayersWithVotes() As List(Of String)
        Return PlayersWithVotesList
    End Function

    ''' <summary>
    ''' Sums each player's votes over rounds 1 to CompletedRounds. When CompletedMatches is 0 or
    ''' more, it also adds the first CompletedMatches + 1 entries of the following round. The result
    ''' is sorted by total, highest first.
    ''' </summary>
    Function CalculateLeaderboard(ByVal IncludeIneligible As Boolean, ByVal HighlightIneligible As Boolean, Optional ByVal CompletedRounds As Integer = -1, Optional ByVal CompletedMatches As Integer = -1) As Dictionary(Of String, Double)
        Try
            Dim PlayerTotalVotes As New Dictionary(Of String, Double)
            ' A value of -1 means every round. GetTotalRounds() + 1 goes one round past the last,
            ' which adds nothing because this call includes no custom slides and a round without
            ' rows yields an empty dictionary.
            If CompletedRounds = -1 Then
                CompletedRounds = GetTotalRounds() + 1
            End If
            For r As Integer = 1 To CompletedRounds
                ' Empty-vote matches are read but custom slides are not. Zero-vote entries are
                ' skipped, so a player whose votes are all zero gets no entry. Ineligible players
                ' are left out unless IncludeIneligible is set.
                Dim VotesByRound As Dictionary(Of String, Dictionary(Of String, Double)) = GetVotesByRound(r, True, True)
                For Each m In VotesByRound
                    For p = 0 To m.Value.Count - 1
                        If Not m.Value.Values(p) = 0 Then
                            If IncludeIneligible Or Not IneligiblePlayersList.Contains(m.Value.Keys(p)) Then
                                If Not PlayerTotalVotes.ContainsKey(m.Value.Keys(p)) Then
                                    PlayerTotalVotes.Add(m.Value.Keys(p), m.Value.Values(p))
                                Else
                                    PlayerTotalVotes(m.Value.Keys(p)) += m.Value.Values(p)
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            If CompletedMatches > -1 Then
                ' This partial round does include custom slides, so CompletedMatches counts slide
                ' positions too. For example, CompletedRounds 2 and CompletedMatches 1 count all
                ' of rounds 1 and 2 plus the first two entries of round 3; if one of those entries
                ' is a slide, only one match's votes are added. Indexes beyond the entry count are
                ' skipped by the Count check.
                Dim VotesByRound As Dictionary(Of String, Dictionary(Of String, Double)) = GetVotesByRound(CompletedRounds + 1, True, True, True)
                For m = 0 To CompletedMatches
                    If VotesByRound.Count >= m + 1 Then
                        For p = 0 To VotesByRound.Values.ElementAtOrDefault(m).Count - 1
                            If Not VotesByRound.Values(m).Values(p) = 0 Then
                                If IncludeIneligible Or Not IneligiblePlayersList.Contains(VotesByRound.Values(m).Keys(p)) Then
                                    If Not PlayerTotalVotes.ContainsKey(VotesByRound.Values(m).Keys(p)) Then
                                        PlayerTotalVotes.Add(VotesByRound.Values(m).Keys(p), VotesByRound.Values(m).Values(p))
                                    Else
                                        PlayerTotalVotes(VotesByRound.Values(m).Keys(p)) += VotesByRound.Values(m).Values(p)
                                    End If
                                End If
                            End If
                        Next
                    End If
                Next
            End If
            ' A blank-name total, if any, is dropped. The totals are then sorted by name and
            ' afterwards stably by total descending, so ties read alphabetically. For example, Ann
            ' 5, Bob 7 and Cal 5 become Bob 7, Ann 5, Cal 5.
            PlayerTotalVotes.Remove("")
            PlayerTotalVotes = PlayerTotalVotes.OrderBy(Function(kv) kv.Key).ToDictionary(Function(kv) kv.Key, Function(kv) kv.Value)
            Return PlayerTotalVotes.OrderByDescending(Function(kv) kv.Value).ToDictionary(Function(kv) kv.Key, Function(kv) kv.Value)
        Catch ex As Exception
            Controller.LogEvent("VoteClass - CalculateLeaderboard", ex)
            MessageBox.Show("Error: " & ex.Message, "")
            Return New Dictionary(Of String, Double)
        End Try
    End Function

    ''' <summary>
    ''' Works on a copy, so the leaderboard passed in is left unchanged. Names not on the board are
    ''' ignored.
    ''' </summary>
    Function StripIneligiblePlayers(ByVal Leaderboard As Dictionary(Of String, Double)) As Dictionary(Of String, Double)
        Dim NewLeaderboard As Dictionary(Of String, Double) = New Dictionary(Of String, Double)(Leaderboard)
        If IneligiblePlayersList.Count > 0 Then
            For Each p In IneligiblePlayersList
                If NewLeaderboard.ContainsKey(p) Then
                    NewLeaderboard.Remove(p)
                End If
            Next
        End If
        Return NewLeaderboard
    End Function

    ''' <summary>
    ''' Names are stored trimmed, with no duplicate check. A name added twice therefore needs two
    ''' removals, since List.Remove takes out only the first match.
    ''' </summary>
    Sub AddPlayerToIneligibleList(ByVal PlayerName As String)
        IneligiblePlayersList.Add(PlayerName.Trim)
    End Sub

    Sub RemovePlayerFromIneligibleList(ByVal PlayerName As String)
        IneligiblePlayersList.Remove(PlayerName.Trim)
    End Sub

    ''' <summary>
    ''' Returns the live list, which both this class and the caller can change.
    ''' </summary>
    Function GetIneligiblePlayersList() As List(Of String)
        Return IneligiblePlayersList
    End Function

    ''' <summary>
    ''' Returns the larger of two values: the round number on the last row and the count of round
    ''' names. For example, rows for rounds 1, 5 and 2 give the names 1, 5, 2, 3 and 4, so the count
    ''' of 5 wins even though the last row is round 2. With no rows, both values are 0.
    ''' </summary>
    Function GetTotalRounds() As Integer
        Dim LatestRoundDisplayed As Integer
        If FullVotes.Length > 0 Then
            LatestRoundDisplayed = FullVotes(FullVotes.Length - 1)(0)
        Else
            LatestRoundDisplayed = 0
        End If
        Dim LatestRoundAvailable As Integer = GetRoundNameList.Count

        If LatestRoundDisplayed > LatestRoundAvailable Then
            Return LatestRoundDisplayed
        Else
            Return LatestRoundAvailable
        End If
    End Function

    ''' <summary>
    ''' Returns the zero-based index of the last entry in the round, counting custom slides and
    ''' empty-vote matches. A round with nothing in it gives -1 through Count - 1.
    ''' </summary>
    Function GetMatchesInRound(ByVal Round As Integer) As Integer
        Dim VotesByRound As Dictionary(Of String, Dictionary(Of String, Double)) = GetVotesByRound(Round, True, True, True)

        If VotesByRound.Count >= 0 Then
            Return VotesByRound.Count - 1
        Else
            Return -1
        End If
    End Function

    ''' <summary>
    ''' Counts the entries in each round: custom slides at both positions, both "Global" and for
    ''' VoteFileName, plus one for every row in FullVotes, including rows without votes. The
    ''' file-specific queries run even when VoteFileName is empty. A round value from FullVotes that
    ''' is not already a key is added with a count of 1.
    ''' </summary>
    Function GetMatchesInAllRounds(ByVal IncludeCustomSlides As Boolean) As Dictionary(Of String, Integer)
        Dim MatchesPerRound As New Dictionary(Of String, Integer)
        For Each r As String In GetRoundNameList()
            MatchesPerRound.Add(r, 0)
            MatchesPerRound(r) += Controller.DatabaseCustomSlides.GetCustomSlidesByVoteFileAndRoundPosition("Global", r, 0, True).Count
            MatchesPerRound(r) += Controller.DatabaseCustomSlides.GetCustomSlidesByVoteFileAndRoundPosition("Global", r, 1, True).Count
            MatchesPerRound(r) += Controller.DatabaseCustomSlides.GetCustomSlidesByVoteFileAndRoundPosition(VoteFileName, r, 0, True).Count
            MatchesPerRound(r) += Controller.DatabaseCustomSlides.GetCustomSlidesByVoteFileAndRoundPosition(VoteFileName, r, 1, True).Count
        Next
        For Each m In FullVotes
            If MatchesPerRound.ContainsKey(m(0)) Then
                MatchesPerRound(m(0)) += 1
            Else
                MatchesPerRound.Add(m(0), 1)
            End If
        Next
        Return MatchesPerRound
    End Function

    ''' <summary>
    ''' Returns the row array itself.
    ''' </summary>
    Function GetAllVotes() As Array
        Return FullVotes
    End Function

    ''' <summary>
    ''' Converts a zero-based entry position within a round into the row's index in FullVotes,
    ''' counting rows only. For example, with rows for rounds 1, 1, 2 and 1, round 1 position 2
    ''' gives index 3. A position that is not found gives 0, which cannot be told apart from the
    ''' first row.
    ''' </summary>
    Function GetFullVotesMatchID(ByVal Round As Integer, ByVal RoundMatchNumber As Integer) As Integer
        Dim RoundMatchCount As Integer = 0
        Dim FullVotesCount As Integer = 0
        Dim FullVotesMatchNumber As Integer = 0

        For Each i In FullVotes
            If i(0) = Round Then
                If RoundMatchCount = RoundMatchNumber Then
                    FullVotesMatchNumber = FullVotesCount
                End If
                RoundMatchCount += 1
            End If
            FullVotesCount += 1
        Next

        Return FullVotesMatchNumber
    End Function

    ''' <summary>
    ''' This is the same position lookup as GetFullVotesMatchID, run over a caller-supplied row
    ''' array. A missing position again gives 0.
    ''' </summary>
    Function GetFullVotesMatchIDCustomFullVotes(ByVal Round As Integer, ByVal RoundMatchNumber As Integer, ByVal CustomFullVotes As Array) As Integer
        Dim RoundMatchCount As Integer = 0
        Dim FullVotesCount As Integer = 0
        Dim FullVotesMatchNumber As Integer = 0

        For Each i In CustomFullVotes
            If i(0) = Round Then
                If RoundMatchCount = RoundMatchNumber Then
                    FullVotesMatchNumber = FullVotesCount
                End If
                RoundMatchCount += 1
            End If
            FullVotesCount += 1
        Next

        Return FullVotesMatchNumber
    End Function


    ''' <summary>
    ''' Empties everything that was loaded, including the path, the name and the round-name cache.
    ''' Flags are not touched here.
    ''' </summary>
    Sub ClearVotes()
        FullVotes = {}
        SavedRoundNameList.Clear()
        VoteFileLocation = ""
        VoteFileName = ""
        PlayerTeams.Clear()
        TeamList.Clear()
        PlayersWithVotesList.Clear()
        FullPlayerList.Clear()
        IneligiblePlayersList.Clear()
        ManageTeams = False
        ManagePlayers = False
    End Sub

    ''' <summary>
    ''' Builds the round names once per load. Each distinct round text is listed in file order, and
    ''' then any missing whole numbers from 1 up to the highest numeric round are appended at the
    ''' end. The result is cached. While FullVotes is empty the list stays empty and is rebuilt on
    ''' every call.
    ''' </summary>
    Function GetRoundNameList() As ArrayList
        Dim AllRoundNameList As New ArrayList
        Try
            If SavedRoundNameList.Count = 0 Then
                Dim RoundNumberAsString As Integer = -1
                For Each r In FullVotes
                    ' Contains compares the round text as stored, while the highest-round check
                    ' and the 1-to-highest loop use its value. A row round written as "01" would
                    ' therefore appear alongside an added "1".
                    If Not AllRoundNameList.Contains(r(0)) Then
                        AllRoundNameList.Add(r(0))
                        If r(0) > RoundNumberAsString _
                            And IsNumeric(r(0)) Then
                            RoundNumberAsString = r(0)
                        End If
                    End If
                Next
                For round = 1 To RoundNumberAsString
                    If Not AllRoundNameList.Contains(round.ToString) Then
                        AllRoundNameList.Add(round.ToString)
                    End If
                Next
                SavedRoundNameList = AllRoundNameList
            End If
        Catch ex As Exception
            ' On failure, the message is logged and shown, and whatever the cache already holds is
            ' returned.
            Controller.LogEvent("VoteClass - GetRoundNameList", ex.Message)
            MessageBox.Show("Error: " & ex.Message, "Error")
        End Try

        Return SavedRoundNameList
    End Function

    ''' <summary>
    ''' Asks for a save location and then runs the export that matches the chosen filter.
    ''' FilterIndex is 1-based, so 1 is PDF and 2 is CSV. ExtraData carries the round number for the
    ''' "Votes In Round" report.
    ''' </summary>
    Sub ExportData(ByVal FileName As String, ByVal ReportName As String, Optional ByVal ExtraData As String = "")
        Try
            Dim ReportContents As New List(Of String)
            Dim dlg As New Microsoft.Win32.SaveFileDialog
            dlg.FileName = FileName ' Default file name
            dlg.AddExtension = True
            dlg.Filter = "PDF|*.pdf|CSV (Comma delimited)|*.csv"
            Dim ReportType As Nullable(Of Boolean) = dlg.ShowDialog()
            ' ShowDialog returns a Nullable Boolean, and only True continues; cancelling does
            ' nothing.
            If ReportType = True Then
                Try
                    If dlg.FilterIndex = 1 Then 'PDF
                        ExportAsPDF(ReportName, dlg.FileName, ExtraData)
                    ElseIf dlg.FilterIndex = 2 Then 'CSV
                        ExportAsCSV(ReportName, dlg.FileName, ExtraData)
                    End If
                Catch ex As Exception
                    Controller.LogEvent("ModifyVotes - Export Data", ex)
                    MessageBox.Show("An error occured with the Export." & Environment.NewLine & ex.Message)
                End Try
            End If
        Catch ex As Exception
            Controller.LogEvent("VoteClass - Export Data", ex)
            MessageBox.Show("Error: " & ex.Message, "Error")
        End Try
    End Sub

    ''' <summary>
    ''' Writes one line per item of the named report. A report name that matches no case writes an
    ''' empty file and still reports success. Values are joined with commas exactly as they stand.
    ''' </summary>
    Private Sub ExportAsCSV(ByVal ReportName As String, ByVal SaveLocation As String, Optional ByVal ExtraData As String = "")
        Try
            Dim CSVContent As New List(Of String)
            Select Case ReportName
                ' With teams, each line is "Ann,Red", or "Ann," for a player with no team. Without
                ' teams, each line is just the name.
                Case "Players with Votes"
                    If ManageTeams Then
                        For Each p In GetAllPlayersWithVotes()
                            Dim team As String = ""
                            If PlayerHasTeam(p) Then
                                team = PlayerTeams(p)
                            End If
                            CSVContent.Add(p & "," & team)
                        Next
                    Else
                        CSVContent = GetAllPlayersWithVotes()
                    End If
                ' The leaderboard includes ineligible players and keeps CalculateLeaderboard's
                ' order. Lines read "name,team,total" when teams are managed and "name,total"
                ' otherwise.
                Case "Full Leaderboard"
                    Dim lvles As New List(Of String)
                    For Each L In CalculateLeaderboard(True, True)
                        Dim PlayerName As String = L.Key
                        Dim Vote As String = L.Value
                        If ManageTeams Then
                            Dim PlayerTeam As String = ""
                            If PlayerHasTeam(PlayerName) Then
                                PlayerTeam = PlayerTeams(PlayerName)
                            End If
                            CSVContent.Add(PlayerName & "," & PlayerTeam & "," & Vote)
                        Else
                            CSVContent.Add(PlayerName & "," & Vote)
                        End If

                    Next
                Case "All Votes"
                    Dim lvaav As New List(Of String)
                    If ManageTeams Then
                        ' A team column is inserted after each player. For example,
                        ' "1,Final,Ann,3" with Ann on Red becomes "1,Final,Ann,Red,3".
                        For Each line As String() In GetAllVotes()
                            Dim strCSV As String = "" 'Entries are divided into 3's so round,match,player then round,match,player
                            'Get Round, MatchName and player vote
                            strCSV &= line(0) & "," & line(1)
                            'Get Player and Teams from VoteClass in groups of 3
                            'Get Player and Teams
                            If line.Length > 2 Then
                                ' p steps over pairs, so p + 1 is a player and p + 2 is that
                                ' player's vote, as in the vote loader.
                                For p As Integer = 1 To line.Length - 2
                                    strCSV &= "," & line(p + 1)
                                    Dim team As String = ""
                                    If PlayerHasTeam(line(p + 1)) Then
                                        team = PlayerTeams(line(p + 1))
                                    End If
                                    strCSV &= "," & team
                                    strCSV &= "," & line(p + 2)
                                    p += 1 'Will have been increased at start in function so need to increase again so the p + 1 inside function relates to a playername and not vote
                                Next
                            End If
                            CSVContent.Add(strCSV)
                        Next
                    Else
                        ' Without teams, each row is written back exactly as it is stored.
                        For Each line As String() In GetAllVotes()
                            CSVContent.Add(String.Join(",", line))
                        Next
                    End If
                Case "Votes In Round"
                    Dim lvr As New List(Of String)
                    If ManageTeams Then
                        For Each line As String() In GetAllVotes()
                            ' Rows are chosen by comparing the round column with the ExtraData
                            ' text.
                            If line(0) = ExtraData Then
                                Dim strCSV As String = "" 'Entries are divided into 3's so round,match,player then round,match,player
                                'Get Round, MatchName and player vote
                                strCSV &= line(0) & "," & line(1)
                                'Get Player and Teams from VoteClass in groups of 3
                                'Get Player and Teams
                                If line.Length > 2 Then
                                    For p As Integer = 1 To line.Length - 2
                                        strCSV &= "," & line(p + 1)
                                        Dim team As String = ""
                                        If PlayerHasTeam(line(p + 1)) Then
                                            team = PlayerTeams(line(p + 1))
                                        End If
                                        strCSV &= "," & team
                                        strCSV &= "," & line(p + 2)
                                        p += 1 'Will have been increased at start in function so need to increase again so the p + 1 inside function relates to a playername and not vote
                                    Next
                                End If
                                CSVContent.Add(strCSV)
                            End If
                        Next
                    Else
                        For Each line As String() In GetAllVotes()
                            If line(0) = ExtraData Then
                                CSVContent.Add(String.Join(",", line))
                            End If
                        Next
                    End If
            End Select
            ' The whole file is written at once, replacing any file already at that path.
            System.IO.File.WriteAllLines(SaveLocation, CSVContent)
            MessageBox.Show("Export Successful")
        Catch ex As Exception
            Controller.LogEvent("VoteClass - ExportToCSV", ex.Message)
            MessageBox.Show("Error: " & ex.Message, "Error")
        End Try
    End Sub

    ''' <summary>
    ''' Builds a MigraDoc document for the named report, renders it to PDF at SaveLocation and then
    ''' starts that file. Errors at any step are logged and shown, and nothing further is opened.
    ''' </summary>
    Private Sub ExportAsPDF(ByVal ReportName As String, ByVal SaveLocation As String, Optional ByVal ExtraData As String = "")
        Try
            Dim Document As New MigraDoc.DocumentObjectModel.Document()
            Dim Section As MigraDoc.DocumentObjectModel.Section = Document.AddSection()
            ' The values are in points. The top margin leaves room for the three header
            ' paragraphs.
            Document.LastSection.PageSetup.TopMargin = 120
            Document.LastSection.PageSetup.HeaderDistance = 20
            Document.LastSection.PageSetup.FooterDistance = 20

            Dim ParaTopHeader As New MigraDoc.DocumentObjectModel.Paragraph()
            ParaTopHeader.Format.Alignment = ParagraphAlignment.Center
            ParaTopHeader.Format.Font.Size = 10
            ParaTopHeader.AddText("PelveTec")

            Dim ParaHeaderFileName As New MigraDoc.DocumentObjectModel.Paragraph
            ParaHeaderFileName.Format.Font.Size = 20
            ParaHeaderFileName.Format.Alignment = ParagraphAlignment.Center
            ParaHeaderFileName.AddText(VoteFileName)

            ' Its text is added inside the Select Case below, once the report is known.
            Dim ParaHeaderReportName As New MigraDoc.DocumentObjectModel.Paragraph
            ParaHeaderReportName.Format.Font.Size = 18
            ParaHeaderReportName.Format.Alignment = ParagraphAlignment.Center
            'Add contents in Document Write Code

            Dim ParaFooter As New MigraDoc.DocumentObjectModel.Paragraph
            ParaFooter.Format.Font.Size = 14
            ParaFooter.AddPageField()
            ParaFooter.AddText(" of ")
            ParaFooter.AddNumPagesField()

            ' The paragraph named ParaFooter goes into the header and ParaTopHeader goes into the
            ' footer. The result is "n of m" page numbering at the top of each page and the fixed
            ' text at the bottom.
            Section.Headers.Primary.Add(ParaFooter)
            Section.Headers.Primary.Add(ParaHeaderFileName)
            Section.Headers.Primary.Add(ParaHeaderReportName)
            Section.Footers.Primary.Add(ParaTopHeader)

            ' RoundHeading and MatchNameHeading are applied by name through AddFormattedText in
            ' the vote reports. The page-break variant differs only in PageBreakBefore.
            Dim RoundFormat As Style = Document.Styles.AddStyle("RoundHeading", "Normal")
            RoundFormat.Font.Name = "Verdana"
            RoundFormat.Font.Size = 16
            RoundFormat.Font.Bold = True
            RoundFormat.Font.Underline = Underline.Single
            RoundFormat.Font.Color = Colors.Black
            RoundFormat.ParagraphFormat.PageBreakBefore = False
            RoundFormat.ParagraphFormat.SpaceAfter = 10
            RoundFormat.ParagraphFormat.SpaceBefore = 20
            RoundFormat.ParagraphFormat.Alignment = ParagraphAlignment.Center

            RoundFormat = Document.Styles.AddStyle("RoundHeadingPageBreak", "Normal")
            RoundFormat.Font.Name = "Verdana"
            RoundFormat.Font.Size = 16
            RoundFormat.Font.Bold = True
            RoundFormat.Font.Underline = Underline.Single
            RoundFormat.Font.Color = Colors.Black
            RoundFormat.ParagraphFormat.PageBreakBefore = True
            RoundFormat.ParagraphFormat.SpaceAfter = 10
            RoundFormat.ParagraphFormat.SpaceBefore = 20
            RoundFormat.ParagraphFormat.Alignment = ParagraphAlignment.Center

            Dim MatchNameFormat As Style = Document.Styles.AddStyle("MatchNameHeading", "Normal")
            MatchNameFormat.Font.Name = "Verdana"
            MatchNameFormat.Font.Size = 15
            MatchNameFormat.Font.Bold = True
            MatchNameFormat.Font.Color = Colors.Black
            MatchNameFormat.ParagraphFormat.PageBreakBefore = False
            MatchNameFormat.ParagraphFormat.SpaceBefore = 20
            MatchNameFormat.ParagraphFormat.SpaceAfter = 10
            MatchNameFormat.ParagraphFormat.Alignment = ParagraphAlignment.Left

            ' Heading1, Heading2 and Normal are existing document styles changed in place. Normal
            ' sets the font for report lines and table cells.
            Dim VoteFormat As Style = Document.Styles("Heading1")
            VoteFormat.Font.Name = "Verdana"
            VoteFormat.Font.Size = 22
            VoteFormat.Font.Bold = True
            VoteFormat.Font.Color = Colors.Black
            VoteFormat.ParagraphFormat.PageBreakBefore = True
            VoteFormat.ParagraphFormat.SpaceAfter = 10
            VoteFormat.ParagraphFormat.Alignment = ParagraphAlignment.Center

            VoteFormat = Document.Styles("Heading2")
            VoteFormat.Font.Name = "Verdana"
            VoteFormat.Font.Size = 18
            VoteFormat.Font.Bold = True
            VoteFormat.Font.Color = Colors.Black
            VoteFormat.Font.Italic = True
            VoteFormat.ParagraphFormat.PageBreakBefore = False
            VoteFormat.ParagraphFormat.SpaceAfter = 30
            VoteFormat.ParagraphFormat.Alignment = ParagraphAlignment.Center

            VoteFormat = Document.Styles("Normal")
            VoteFormat.Font.Name = "Verdana"
            VoteFormat.Font.Size = 15
            VoteFormat.ParagraphFormat.SpaceBefore = 4
            VoteFormat.ParagraphFormat.SpaceAfter = 4

            Select Case ReportName
                ' One paragraph is added per player, with the team in brackets when there is one,
                ' as in "Ann (Red)".
                Case "Players with Votes"
                    ParaHeaderReportName.AddText("Players with Votes")
                    Dim strContent As String = ""
                    For Each p In GetAllPlayersWithVotes()
                        strContent = p
                        If PlayerHasTeam(p) Then
                            strContent &= " (" & PlayerTeams(p) & ")"
                        End If
                        Section.AddParagraph(strContent)
                    Next
                Case "Full Leaderboard"
                    ParaHeaderReportName.AddText("Full Leaderboard")
                    ' The three columns are rank, name and total, with widths in points.
                    Dim tblLeaderboard As Table = Section.AddTable()
                    tblLeaderboard.Format.Alignment = ParagraphAlignment.Center
                    tblLeaderboard.AddColumn(New MigraDoc.DocumentObjectModel.Unit(40)) 'Ranking
                    tblLeaderboard.AddColumn(New MigraDoc.DocumentObjectModel.Unit(230)) 'Players Name
                    tblLeaderboard.AddColumn(New MigraDoc.DocumentObjectModel.Unit(60)) 'Player Vote
                    Dim RankingList As New List(Of String)
                    ' Ranks count rows, so tied totals get different ranks. For example, Bob 7,
                    ' Ann 5 and Cal 5 are ranked 1, 2 and 3.
                    Dim intRankCount As Integer = 1
                    Dim tblcell As New Cell
                    Dim trow As New Row
                    For Each L In CalculateLeaderboard(True, True)
                        Dim rank As String = intRankCount
                        Dim PlayerName As String = L.Key
                        Dim Vote As String = L.Value
                        If PlayerHasTeam(PlayerName) Then
                            PlayerName &= " (" & PlayerTeams(PlayerName) & ")"
                        End If
                        trow = tblLeaderboard.AddRow()
                        'Rank
                        tblcell = trow(0)
                        tblcell.AddParagraph(rank)
                        tblcell.Format.Font.Bold = True
                        'PlayerName
                        tblcell = trow(1)
                        tblcell.AddParagraph(PlayerName)
                        tblcell.Format.Alignment = ParagraphAlignment.Left
                        'PlayerVote
                        tblcell = trow(2)
                        tblcell.AddParagraph(Vote)
                        intRankCount += 1
                    Next
                Case "All Votes"
                    ParaHeaderReportName.AddText("All Votes")
                    Dim PageBreakCheck As Boolean = False
                    ' The user is asked once, and the answer applies to every round after the
                    ' first.
                    If MessageBox.Show("Page Break After Each Round?", "Page Break", MessageBoxButton.YesNo) = MessageBoxResult.Yes Then
                        PageBreakCheck = True
                    End If
                    ' Each match is kept in its own KeepTogether paragraph, so a match's list is
                    ' not split across pages.
                    Dim ParaVotes As New MigraDoc.DocumentObjectModel.Paragraph()
                    ParaVotes.Format.KeepTogether = True
                    ParaVotes.Format.LineSpacing = 22
                    ParaVotes.Format.LineSpacingRule = LineSpacingRule.Exactly

                    Dim FirstCheck As Boolean = True
                    For Each r In GetAllVotesByRound(True, True)
                        ' The heading is written into the pending paragraph, which is only added
                        ' to the section after the page break. The round title therefore opens the
                        ' new page.
                        If PageBreakCheck And Not FirstCheck Then
                            ParaVotes.AddFormattedText("Round " & r.Key, "RoundHeading")
                            Section.AddPageBreak()
                            ParaVotes.AddLineBreak()
                            ParaVotes.AddLineBreak()
                        Else
                            ParaVotes.AddFormattedText("Round " & r.Key, "RoundHeading")
                            ParaVotes.AddLineBreak()
                            ParaVotes.AddLineBreak()
                        End If
                        FirstCheck = False
                        ' The first match shares a paragraph with the round heading. An empty
                        ' paragraph follows each match to space them apart.
                        For Each m In r.Value
                            ParaVotes.AddFormattedText(m.Key, "MatchNameHeading")
                            ParaVotes.AddLineBreak()
                            For Each v In m.Value
                                Dim PlayerName As String = v.Key
                                ' Each line reads as vote then name, for example "3 - Ann (Red)".
                                ' The Double is shown in its default text form.
                                Dim VotePosition As String = v.Value
                                If PlayerHasTeam(PlayerName) Then
                                    PlayerName &= " (" & PlayerTeams(PlayerName) & ")"
                                End If
                                ParaVotes.AddFormattedText(VotePosition & " - " & PlayerName)
                                ParaVotes.AddLineBreak()
                            Next
                            Section.Add(ParaVotes)
                            ParaVotes = New MigraDoc.DocumentObjectModel.Paragraph()
                            ParaVotes.Format.KeepTogether = True
                            ParaVotes.Format.LineSpacing = 22
                            ParaVotes.Format.LineSpacingRule = LineSpacingRule.Exactly
                            Section.AddParagraph()
                        Next
                        ' Adds the leftover paragraph. It holds the round heading only when the
                        ' round had no entries; otherwise it is empty.
                        Section.Add(ParaVotes)
                        ParaVotes = New MigraDoc.DocumentObjectModel.Paragraph()
                        ParaVotes.Format.KeepTogether = True
                        ParaVotes.Format.LineSpacing = 22
                        ParaVotes.Format.LineSpacingRule = LineSpacingRule.Exactly
                    Next

                Case "Votes In Round"
                    ParaHeaderReportName.AddText("Round " & ExtraData & " Votes")
                    Dim ParaVotes As New MigraDoc.DocumentObjectModel.Paragraph()
                    ParaVotes.Format.KeepTogether = True
                    ParaVotes.Format.LineSpacing = 22
                    ParaVotes.Format.LineSpacingRule = LineSpacingRule.Exactly
                    ' ExtraData is converted to the Integer round number. This view leaves out
                    ' empty-vote matches and custom slides.
                    For Each m In GetVotesByRound(ExtraData, True)
                        ParaVotes.AddFormattedText(m.Key, "MatchNameHeading")
                        ParaVotes.AddLineBreak()
                        For Each v In m.Value
                            Dim PlayerName As String = v.Key
                            Dim VotePosition As String = v.Value
                            If PlayerHasTeam(PlayerName) Then
                                PlayerName &= " (" & PlayerTeams(PlayerName) & ")"
                            End If
                            ParaVotes.AddFormattedText(VotePosition & " - " & PlayerName)
                            ParaVotes.AddLineBreak()
                        Next
                        Section.Add(ParaVotes)
                        ParaVotes = New MigraDoc.DocumentObjectModel.Paragraph()
                        ParaVotes.Format.KeepTogether = True
                        ParaVotes.Format.LineSpacing = 22
                        ParaVotes.Format.LineSpacingRule = LineSpacingRule.Exactly
                        Section.AddParagraph()
                    Next
            End Select

            ' Tells PdfSharp to take fonts such as Verdana from the Windows font folder before
            ' rendering.
            PdfSharp.Fonts.GlobalFontSettings.UseWindowsFontsUnderWindows = True
            Dim pdfRenderer As New PdfDocumentRenderer()
            pdfRenderer.Document = Document
            pdfRenderer.RenderDocument()
            pdfRenderer.PdfDocument.Save(SaveLocation)
            ' Starts the saved PDF once it is written.
            System.Diagnostics.Process.Start(SaveLocation)
        Catch ex As Exception
            Controller.LogEvent("VoteClass - ExportToPDF", ex.Message)
            MessageBox.Show("Error: " & ex.Message, "Error")
        End Try
    End Sub

    ''' <summary>
    ''' Splits every entry's sorted votes in two. The top NumberToShow pairs stay in the rebuilt
    ''' FullVotes, and the rest are returned grouped by round text and entry name. For example, with
    ''' NumberToShow 2 and Ann 5, Bob 3, Cal 1, the new row is round, name, Ann, 5, Bob, 3, and the
    ''' returned entry holds only Cal 1.
    ''' </summary>
    Function ConvertVotesForHiddenVotes(ByVal NumberToShow As Integer) As Dictionary(Of String, Dictionary(Of String, Dictionary(Of String, Double)))
        Dim NewAllRoundsandVotes As New Dictionary(Of String, Dictionary(Of String, Dictionary(Of String, Double)))
        Try
            Dim NewVoteFile As New ArrayList
            For i = 1 To GetTotalRounds()
                Dim NewRoundVotes As New Dictionary(Of String, Dictionary(Of String, Double))
                ' Empty-vote matches and custom slides are included. Slide entries therefore
                ' become rows named by their "SVC Custom Slide|" key with no pairs, and
                ' de-duplicated names such as "Final 2" become row names.
                For Each r In GetVotesByRound(i, True, True, True)
                    Dim AddOneMatchStringArray As New ArrayList
                    Dim NewMatchVotes As New Dictionary(Of String, Double)

                    AddOneMatchStringArray.Add(i.ToString)
                    AddOneMatchStringArray.Add(r.Key)
                    Dim cnt As Integer = 1
                    For Each m In r.Value
                        ' Entries arrive sorted by votes descending, so the first NumberToShow are
                        ' the highest. A NumberToShow of 0 or less moves every pair into the
                        ' returned dictionary.
                        If cnt <= NumberToShow Then
                            AddOneMatchStringArray.Add(m.Key)
                            AddOneMatchStringArray.Add(m.Value)
                        Else
                            NewMatchVotes.Add(m.Key, m.Value)
                        End If
                        cnt += 1
                    Next
                    NewVoteFile.Add(AddOneMatchStringArray.ToArray)
                    NewRoundVotes.Add(r.Key, NewMatchVotes)
                Next
                NewAllRoundsandVotes.Add(i.ToString, NewRoundVotes)
            Next
            ' FullVotes is replaced only if every round converts. The new rows hold Doubles rather
            ' than text, and the round-name cache is left as it was.
            FullVotes = NewVoteFile.ToArray
        Catch ex As Exception
            Controller.LogEvent("VoteClass - ConvertVotesForHiddenVotes", ex)
            MessageBox.Show("Error: " & ex.Message, "Error")
        End Try
        ' On failure, the rounds built so far are returned and FullVotes is unchanged.
        Return NewAllRoundsandVotes
    End Function

    ''' <summary>
    ''' Rebuilds FullVotes so that no row holds more than MaxPlayers pairs. A match with more
    ''' players is cut into consecutive rows named with a suffix, and each row keeps the descending
    ''' vote order.
    ''' </summary>
    Sub ConvertVotesForMaxPlayersPerScreen(ByVal MaxPlayers As Integer)
        Try
            Dim AlessThanB As Boolean = True
            Dim splitvote As New ArrayList
            For rCount = 1 To GetTotalRounds()
                ' Empty-vote matches are kept as rows without pairs. Custom slides are not
                ' included.
                For Each r In GetVotesByRound(rCount, True, True)
                    Dim newmatchvotes As New ArrayList
                    newmatchvotes.Add(rCount.ToString)
                    newmatchvotes.Add(r.Key)
                    Dim p As Integer = 1
                    Dim matchNumber As Integer = 0
                    Dim matchvotes As New Dictionary(Of String, Integer)
                    For Each m In r.Value
                        ' Tracing MaxPlayers 2 with A, B, C, D, E: A and B fill the first row. C
                        ' triggers a flush, starts the row "Final 2" and resets p, and D joins it.
                        ' E starts "Final 3". The rows hold 2, 2 and 1 players.
                        If p <= MaxPlayers Then
                            newmatchvotes.Add(m.Key)
                            newmatchvotes.Add(m.Value)
                        Else
                            matchNumber += 1
                            splitvote.Add(newmatchvotes.ToArray)
                            newmatchvotes = New ArrayList
                            newmatchvotes.Add(rCount.ToString)
                            ' The + is evaluated before the &, so the name is the key plus the
                            ' next number, such as "Final 2" and then "Final 3".
                            newmatchvotes.Add(r.Key & " " & matchNumber + 1)
                            newmatchvotes.Add(m.Key)
                            newmatchvotes.Add(m.Value)
                            p = 1
                        End If
                        p += 1
                    Next
                    ' Flushes the last chunk. With a MaxPlayers of 0 or less, the first player
                    ' forces out a row with no pairs, and every player then gets a row of its own.
                    splitvote.Add(newmatchvotes.ToArray)
                Next
            Next
            ' FullVotes is replaced only if every round converts, and the rows now hold Double
            ' votes.
            FullVotes = splitvote.ToArray
        Catch ex As Exception
            Controller.LogEvent("VoteClass - ConvertVotesForMaxPlayersPerScreen", ex)
            MessageBox.Show("Error: " & ex.Message, "Error")
        End Try
    End Sub


End Class
