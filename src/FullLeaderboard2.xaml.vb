Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Documents
Imports System.Windows.Input
Imports System.Windows.Media.Animation
Partial Public Class FullLeaderboard2
    Inherits UserControl

    'Holds the layout of the leaderboard.
    Private Leaderboard As New Dictionary(Of String, Double)
    ''' <summary>
    ''' Keeps the caller's names and order, without the "**" marks or the vote sort.
    ''' </summary>
    Private OriginalLeaderboard As New Dictionary(Of String, Double)

    'Holds the instance of Controller.
    Private Controller As New Controller

    'Holds the starting index for the player to display on the grid.
    Private StartingIndex As Integer = 0

    'Holds the current club index to display the players.
    Private CurrentClubIndex As Integer = 0

    'Holds the list of players and their teams.
    Private PlayerTeams As New Dictionary(Of String, String)

    'Holds the list of club logo images.
    Private ClubLogoImageList As New Dictionary(Of String, String)

    'Holds whether or not to show the team names.
    Private ShowTeamNames As Boolean = False

    'Holds how to order the leaderboard.
    Private OrderBy As String = "Votes"

    'Holds the leaderboards for the teams.
    Private ClubLeaderboards As New Dictionary(Of String, Dictionary(Of String, Double))

    'Holds the list of clubs
    Private ClubList As New List(Of String)


    'Initialises the control.
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
    End Sub

    ''' <summary>
    ''' Builds the leaderboard from the caller's data. The vote and team dictionaries are copied
    ''' before renaming, so the caller's copies keep the plain names.
    ''' </summary>
    Public Sub New(SetLeaderboard As Dictionary(Of String, Double), PlayerTeamList As Dictionary(Of String, String), ClubImageList As Dictionary(Of String, String), IneligiblePlayers As List(Of String), HideIneligible As Boolean, Optional ShowPresentationColours As Boolean = False)

        'Initialises the elements of the control.
        InitializeComponent()

        For Each Player In SetLeaderboard
            OriginalLeaderboard.Add(Player.Key, Player.Value)
        Next

        'Saves the list of players and their corresponding teams.
        PlayerTeams = New Dictionary(Of String, String)(PlayerTeamList)

        'Copies the leaderboard and marks the players that are ineligible, or leaves them out with HideIneligible.
        Leaderboard = New Dictionary(Of String, Double)(SetLeaderboard)
        ' This is the caller's own dictionary, not a copy, so later changes by the caller show
        ' here.
        ClubLogoImageList = ClubImageList
        ClubList.Clear()

        For Each Player In IneligiblePlayers

            'Renames the player.
            If Leaderboard.ContainsKey(Player) Then
                ' Add comes before Remove so the votes are read while the old key still exists.
                ' Add throws if a name ending in "**" is already present.
                If Not HideIneligible Then Leaderboard.Add(Player & "**", Leaderboard(Player))
                Leaderboard.Remove(Player)
            End If

            ' The team map is renamed as well, so the marked name still finds its club below.
            If PlayerTeams.ContainsKey(Player) Then
                PlayerTeams.Add(Player & "**", PlayerTeams(Player))
                PlayerTeams.Remove(Player)
            End If

        Next

        ' Rebuilds the dictionary from most to fewest votes. The club leaderboards are filled in
        ' this order, so each one is also in vote order.
        Leaderboard = Leaderboard.OrderByDescending(Function(Player) Player.Value).ToDictionary(Function(Player) Player.Key, Function(Player) Player.Value)

        If PlayerTeams.Count > 0 Then

            'Create the club leaderboards.
            For Each Player As KeyValuePair(Of String, Double) In Leaderboard

                'Checks if the player is in a club.
                If PlayerTeams.ContainsKey(Player.Key) Then
                    Dim PlayerName As String = Player.Key
                    Dim Team As String = PlayerTeams(PlayerName)

                    ' Players with a blank team join no club and add nothing to ClubList.
                    If String.IsNullOrWhiteSpace(Team) = False Then

                        'Checks if the club has been added to the club leaderboards.
                        If ClubLeaderboards.ContainsKey(Team) = False Then

                            ClubLeaderboards.Add(Team, New Dictionary(Of String, Double))
                            ClubLeaderboards(Team).Add(Player.Key, Player.Value)

                            'Add the team to the club list.
                            ClubList.Add(Team)
                            ' Only set when at least one real club exists; otherwise the logo
                            ' column is collapsed below.
                            ShowTeamNames = True
                        Else
                            ClubLeaderboards(Team).Add(Player.Key, Player.Value)
                        End If
                    End If
                End If
            Next

            'Sort the list of clubs alphabetically.
            ClubList.Sort()

        Else

            'There aren't any clubs so disable the "Order By Club" button.
            TextBlockOrderByClub.Visibility = Visibility.Collapsed
            HyperlinkOrderByClub.IsEnabled = False
        End If

        'Disables the separate club headers to display the player's club with the player.
        TextBlockFullLeaderboardTeamDesc.Visibility = Visibility.Collapsed

        FormatLeaderboard(ShowPresentationColours)

        If ShowTeamNames = False Then
            ColumnDefinitionClubLogoImage.Width = New GridLength(0)
        End If
        ColumnDefinitionPlayerImage.Width = New GridLength(0)

        'Tries to update the leaderboard.
        Try
            ' Update errors are logged and shown rather than thrown, so the control is still
            ' created.
            UpdateLeaderboard()
        Catch ex As Exception

            'Sends the error to be logged.
            Controller.LogEvent("FullLeaderboard - Update", ex)

            'Shows the error.
            MessageBox.Show("Error: " & ex.Message, "Error")
        End Try
    End Sub

End Class
