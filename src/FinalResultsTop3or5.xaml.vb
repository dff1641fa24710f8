' Fills a WPF final-results view with the top three or top five entries of a score dictionary.
' Each entry shows a name, a score, an optional player photo, and either a club logo or a club
' name. The constructor stores the caller's four dictionaries, hides the draw row and applies
' colours and fonts from Controller.Preferences; LoadLeaderboard is then called with 3 or 5 to
' fill the matching layout. The player name is the key that links the dictionaries, except that
' ClubLogoImageList is keyed by the team name that PlayerTeamList gives for a player. When the
' first two scores are equal, the second entry goes into a draw row beside the winner and every
' later entry moves down one slot. Photo and logo grid columns are collapsed to zero width when
' nothing would fill them.
Imports System.Windows
Imports System.Windows.Media

Public Class FInalResultsTop3or5
    ''' <summary>
    ''' Every preference read in this class (image and logo switches, colours, font) comes through
    ''' this instance, and so does LoadImageIntoCache.
    ''' </summary>
    Dim Controller As New Controller
    ''' <summary>
    ''' Maps player name to score, read by position with ElementAt in enumeration order; index 0 is
    ''' treated as the winner and each later index fills the next slot.
    ''' </summary>
    Dim Leaderboard As New Dictionary(Of String, Double)
    ''' <summary>
    ''' Maps player name to team name; a blank or whitespace team counts as no team (see
    ''' PlayerHasTeam).
    ''' </summary>
    Dim PlayerTeamList As New Dictionary(Of String, String)
    ''' <summary>
    ''' Keyed by team name, not player name, so a logo is reached through PlayerTeamList first.
    ''' </summary>
    Dim ClubLogoImageList As New Dictionary(Of String, String)
    ''' <summary>
    ''' Maps player name to the string handed to Controller.LoadImageIntoCache for that player's
    ''' photo.
    ''' </summary>
    Dim PLayerImageList As New Dictionary(Of String, String)

    ''' <summary>
    ''' Only 3 and 5 do anything; any other value leaves the view as the constructor set it up.
    ''' </summary>
    Public Sub LoadLeaderboard(NumToDisplay As Integer)
        If NumToDisplay = 3 Then
            LoadTop3()
        ElseIf NumToDisplay = 5 Then
            LoadTop5()
        End If
    End Sub
    ''' <summary>
    ''' The fields are replaced with the caller's dictionary objects, so later changes the caller
    ''' makes to them are seen by a later LoadLeaderboard call.
    ''' </summary>
    Public Sub New(ByVal Leaderboard As Dictionary(Of String, Double), PlayerTeamList As Dictionary(Of String, String), ClubLogoImageList As Dictionary(Of String, String), PLayerImageList As Dictionary(Of String, String))
        InitializeComponent()
        Me.Leaderboard = Leaderboard
        Me.PlayerTeamList = PlayerTeamList
        Me.ClubLogoImageList = ClubLogoImageList
        Me.PLayerImageList = PLayerImageList
        ' The draw row starts hidden and is only given a star height when the first two scores are
        ' equal.
        RowDefinitionFinalResults1Draw.Height = New GridLength(0)

        ' Styling is applied here, before any load, so all five slots and the draw row are styled
        ' whichever layout is chosen later.
        Colourise()
    End Sub
    ''' <summary>
    ''' Fills the winner slot, an optional draw slot and slots 2 and 3, after deciding which photo
    ''' and logo columns stay visible.
    ''' </summary>
    Private Sub LoadTop3()
        Dim NoImagesExist As Boolean = False
        Dim NoLogosExist As Boolean = False

        If Leaderboard.Count >= 1 Then
            ' NoImagesExist is set True when at least one of the first three players, or the fourth
            ' after a tie, has an entry in PLayerImageList. A True value keeps the photo columns open.
            If PLayerImageList.ContainsKey(Leaderboard.ElementAt(0).Key) Then
                NoImagesExist = True
            End If
        End If
        If Leaderboard.Count >= 2 Then
            If PLayerImageList.ContainsKey(Leaderboard.ElementAt(1).Key) Then
                NoImagesExist = True
            End If
        End If
        If Leaderboard.Count >= 3 Then
            If PLayerImageList.ContainsKey(Leaderboard.ElementAt(2).Key) Then
                NoImagesExist = True
            End If
        End If
        ' After a tie the second entry moves into the draw row, so the fourth entry (index 3)
        ' reaches slot 3 and its photo also counts.
        If Leaderboard.Count >= 4 AndAlso Leaderboard.ElementAt(0).Value = Leaderboard.ElementAt(1).Value Then
            If PLayerImageList.ContainsKey(Leaderboard.ElementAt(3).Key) Then
                NoImagesExist = True
            End If
        End If


        ' In the three-slot layout the winner's photo column is collapsed here too, together with
        ' the runners-up photo columns, when no checked entry has a photo or the preference is
        ' off.
        If NoImagesExist = False Or Controller.Preferences.PlayerImagesFinalResults = False Then
            ColumnDefinitionFinalResults1Image2.Width = New GridLength(0)
            ColumnDefinitionImage2Rest1.Width = New GridLength(0)
            ColumnDefinitionImage2Rest2.Width = New GridLength(0)
        End If
        ' NoLogosExist becomes True if at least one player in PlayerTeamList has a non-blank team,
        ' across all players and not just the displayed ones; with an empty or all-blank list,
        ' both runners-up logo columns are collapsed.
        If PlayerTeamList.Count = 0 Then
            ColumnDefinitionImage1Rest1.Width = New GridLength(0)
            ColumnDefinitionImage1Rest2.Width = New GridLength(0)
        End If
        If PlayerTeamList.Count > 0 Then
            For Each player In PlayerTeamList
                If Not String.IsNullOrWhiteSpace(player.Value) Then
                    NoLogosExist = True
                End If
            Next
        End If
        If NoLogosExist = False Then
            ColumnDefinitionImage1Rest1.Width = New GridLength(0)
            ColumnDefinitionImage1Rest2.Width = New GridLength(0)
        End If
        ' RowCount holds the Leaderboard index of the next entry to place; each step runs only
        ' when that index exists, so a board with fewer entries leaves the later slots empty.
        Dim RowCount As Integer = 0

        ' This layout gives the winner 60% and the runners-up area 40% of the height, and hides
        ' the RowDefinitionPlayerRest2 row; LoadTop5 leaves these rows at their markup heights.
        RowDefinitionsPlayerWinner.Height = New GridLength(0.6, GridUnitType.Star)
        RowDefinitionsPlayerRestWrapper.Height = New GridLength(0.4, GridUnitType.Star)
        RowDefinitionPlayerRest2.Height = New GridLength(0)
        If Leaderboard.Count >= RowCount + 1 Then
            TextBlockFinalResults1PlayerName.Text = Leaderboard.ElementAt(RowCount).Key
            ' The Double score is converted implicitly to text, so 12 shows as "12" and 7.5 as
            ' "7.5".
            TextBlockFinalResults1PlayerScore.Text = Leaderboard.ElementAt(RowCount).Value
            ' The photo is loaded only when the preference is on and this player has an entry;
            ' otherwise the Source is left unset, which the tie step below relies on.
            If Controller.Preferences.PlayerImagesFinalResults And PLayerImageList.ContainsKey(Leaderboard.ElementAt(RowCount).Key) Then
                ImageFinalResults1Image2.Source = Controller.LoadImageIntoCache(PLayerImageList(Leaderboard.ElementAt(RowCount).Key), 300)
            End If
            ' A logo is shown only when the logo preference is on and the player's team has a
            ' ClubLogoImageList entry; if not, the team name is written as text instead.
            If NoLogosExist And PlayerHasTeam(Leaderboard.ElementAt(RowCount).Key) Then
                If Controller.Preferences.ClubLogoFinalResults And ClubLogoImageList.ContainsKey(PlayerTeamList(Leaderboard.ElementAt(RowCount).Key)) Then
                    ImageFinalResults1Image1.Source = Controller.LoadImageIntoCache(ClubLogoImageList(PlayerTeamList(Leaderboard.ElementAt(RowCount).Key)), 300)
                Else
                    TextBlockFinalResults1ClubName.Text = PlayerTeamList(Leaderboard.ElementAt(RowCount).Key)
                End If
            Else
                ' Only the winner's logo column is collapsed per entry, when no player has a team
                ' at all or the winner has none.
                ColumnDefinitionFinalResults1Image1.Width = New GridLength(0)
            End If

            ' Advancing to index 1 here makes the draw check below see the second entry.
            RowCount += 1
        End If
        If Leaderboard.Count >= RowCount + 1 Then
            ' Only the first two scores are compared. Example: scores 9, 9, 6, 4 put index 0 in
            ' slot 1, index 1 in the draw row, index 2 in slot 2 and index 3 in slot 3; with 9, 8,
            ' 6, 4 the draw row stays hidden and index 3 is never shown.
            If Leaderboard.ElementAt(0).Value = Leaderboard.ElementAt(1).Value Then
                ' A one-star height makes the draw row visible; it stays at zero from the
                ' constructor when there is no tie.
                RowDefinitionFinalResults1Draw.Height = New GridLength(1, GridUnitType.Star)
                TextBlockFinalResults1DrawPlayerName.Text = Leaderboard.ElementAt(RowCount).Key
                TextBlockFinalResults1DrawPlayerScore.Text = Leaderboard.ElementAt(RowCount).Value
                If Controller.Preferences.PlayerImagesFinalResults And PLayerImageList.ContainsKey(Leaderboard.ElementAt(RowCount).Key) Then
                    ImageFinalResults1DrawImage2.Source = Controller.LoadImageIntoCache(PLayerImageList(Leaderboard.ElementAt(RowCount).Key), 300)
                End If
                ' Unlike the winner step, no column is collapsed here when the drawn player has no
                ' team, because the draw row shares the winner's logo column.
                If NoLogosExist And PlayerHasTeam(Leaderboard.ElementAt(RowCount).Key) Then
                    If Controller.Preferences.ClubLogoFinalResults And ClubLogoImageList.ContainsKey(PlayerTeamList(Leaderboard.ElementAt(RowCount).Key)) Then
                        ImageFinalResults1DrawImage1.Source = Controller.LoadImageIntoCache(ClubLogoImageList(PlayerTeamList(Leaderboard.ElementAt(RowCount).Key)), 300)
                    Else
                        TextBlockFinalResults1DrawClubName.Text = PlayerTeamList(Leaderboard.ElementAt(RowCount).Key)
                    End If
                End If
                ' The shared winner photo column is removed only when neither the winner nor the
                ' drawn entry received a photo above.
                If IsNothing(ImageFinalResults1Image2.Source) And IsNothing(ImageFinalResults1DrawImage2.Source) Then
                    ColumnDefinitionFinalResults1Image2.Width = New GridLength(0)
                End If
                ' Without a tie RowCount stays 1, so slot 2 takes the second entry instead of the
                ' third.
                RowCount += 1
            End If
        End If
        ' Slot 2 takes index 1 without a tie or index 2 after one.
        If Leaderboard.Count >= RowCount + 1 Then
            TextBlockFinalResults2PlayerName.Text = Leaderboard.ElementAt(RowCount).Key
            TextBlockFinalResults2PlayerScore.Text = Leaderboard.ElementAt(RowCount).Value
            If Controller.Preferences.PlayerImagesFinalResults And PLayerImageList.ContainsKey(Leaderboard.ElementAt(RowCount).Key) Then
                ImageFinalResults2Image2.Source = Controller.LoadImageIntoCache(PLayerImageList(Leaderboard.ElementAt(RowCount).Key), 300)
            End If
            If NoLogosExist And PlayerHasTeam(Leaderboard.ElementAt(RowCount).Key) Then
                If Controller.Preferences.ClubLogoFinalResults And ClubLogoImageList.ContainsKey(PlayerTeamList(Leaderboard.ElementAt(RowCount).Key)) Then
                    ImageFinalResults2Image1.Source = Controller.LoadImageIntoCache(ClubLogoImageList(PlayerTeamList(Leaderboard.ElementAt(RowCount).Key)), 300)
                Else
                    TextBlockFinalResults2ClubName.Text = PlayerTeamList(Leaderboard.ElementAt(RowCount).Key)
                End If
            End If
            RowCount += 1
        End If
        ' Slot 3 is the last slot in this layout, so RowCount is not advanced afterwards.
        If Leaderboard.Count >= RowCount + 1 Then
            TextBlockFinalResults3PlayerName.Text = Leaderboard.ElementAt(RowCount).Key
            TextBlockFinalResults3PlayerScore.Text = Leaderboard.ElementAt(RowCount).Value
            If Controller.Preferences.PlayerImagesFinalResults And PLayerImageList.ContainsKey(Leaderboard.ElementAt(RowCount).Key) Then
                ImageFinalResults3Image2.Source = Controller.LoadImageIntoCache(PLayerImageList(Leaderboard.ElementAt(RowCount).Key), 300)
            End If

            ' Runners-up without a team get neither logo nor name, and their column is not
            ' collapsed per entry.
            If NoLogosExist And PlayerHasTeam(Leaderboard.ElementAt(RowCount).Key) Then
                If Controller.Preferences.ClubLogoFinalResults And ClubLogoImageList.ContainsKey(PlayerTeamList(Leaderboard.ElementAt(RowCount).Key)) Then
                    ImageFinalResults3Image1.Source = Controller.LoadImageIntoCache(ClubLogoImageList(PlayerTeamList(Leaderboard.ElementAt(RowCount).Key)), 300)
                Else
                    TextBlockFinalResults3ClubName.Text = PlayerTeamList(Leaderboard.ElementAt(RowCount).Key)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same flow as LoadTop3 with slots 4 and 5 added, except that the winner's photo column is
    ''' decided at the winner and draw steps instead of with the runners-up columns.
    ''' </summary>
    Private Sub LoadTop5()
        ' Here NoImagesExist only controls the two runners-up photo columns.
        Dim NoImagesExist As Boolean = False
        Dim NoLogosExist As Boolean = False

        ' Only entries 2 to 5, and entry 6 after a tie, are checked here, since these decide the runners-up photo columns.
        ' The winner's photo column is handled on its own at the winner step.
        If Leaderboard.Count >= 2 Then
            If PLayerImageList.ContainsKey(Leaderboard.ElementAt(1).Key) Then
                NoImagesExist = True
            End If
        End If
        If Leaderboard.Count >= 3 Then
            If PLayerImageList.ContainsKey(Leaderboard.ElementAt(2).Key) Then
                NoImagesExist = True
            End If
        End If
        If Leaderboard.Count >= 4 Then
            If PLayerImageList.ContainsKey(Leaderboard.ElementAt(3).Key) Then
                NoImagesExist = True
            End If
        End If
        If Leaderboard.Count >= 5 Then
            If PLayerImageList.ContainsKey(Leaderboard.ElementAt(4).Key) Then
                NoImagesExist = True
            End If
        End If
        If Leaderboard.Count >= 6 AndAlso Leaderboard.ElementAt(0).Value = Leaderboard.ElementAt(1).Value Then
            If PLayerImageList.ContainsKey(Leaderboard.ElementAt(5).Key) Then
                NoImagesExist = True
            End If
        End If

        ' The winner photo column (ColumnDefinitionFinalResults1Image2) is left alone here, unlike
        ' in LoadTop3.
        If NoImagesExist = False Or Controller.Preferences.PlayerImagesFinalResults = False Then
            ColumnDefinitionImage2Rest1.Width = New GridLength(0)
            ColumnDefinitionImage2Rest2.Width = New GridLength(0)
        End If
        ' Same logo-column rule as in LoadTop3: any non-blank team anywhere keeps the runners-up
        ' logo columns open.
        If PlayerTeamList.Count = 0 Then
            ColumnDefinitionImage1Rest1.Width = New GridLength(0)
            ColumnDefinitionImage1Rest2.Width = New GridLength(0)
        End If
        If PlayerTeamList.Count > 0 Then
            For Each player In PlayerTeamList
                If Not String.IsNullOrWhiteSpace(player.Value) Then
                    NoLogosExist = True
                End If
            Next
        End If
        If NoLogosExist = False Then
            ColumnDefinitionImage1Rest1.Width = New GridLength(0)
            ColumnDefinitionImage1Rest2.Width = New GridLength(0)
        End If
        ' RowCount is the index of the next Leaderboard entry to place, advancing by one per
        ' filled slot.
        Dim RowCount As Integer = 0
        ' The winner step also decides the winner photo column when there is no tie; the ElseIf
        ' below checks Count < 2 first, so ElementAt(1) is never read on a one-entry board.
        If Leaderboard.Count >= RowCount + 1 Then
            TextBlockFinalResults1PlayerName.Text = Leaderboard.ElementAt(RowCount).Key
            TextBlockFinalResults1PlayerScore.Text = Leaderboard.ElementAt(RowCount).Value
            If Controller.Preferences.PlayerImagesFinalResults And PLayerImageList.ContainsKey(Leaderboard.ElementAt(RowCount).Key) Then
                ImageFinalResults1Image2.Source = Controller.LoadImageIntoCache(PLayerImageList(Leaderboard.ElementAt(RowCount).Key), 300)
            ElseIf Leaderboard.Count < 2 OrElse Leaderboard.ElementAt(0).Value <> Leaderboard.ElementAt(1).Value Then
                ' Without a tie, the winner's photo column is collapsed here as soon as the
                ' winner has no photo or the preference is off; on a tie the draw step decides.
                ColumnDefinitionFinalResults1Image2.Width = New GridLength(0)
            End If
            ' Logo or club name follows the same rule as in LoadTop3; the winner's logo column is
            ' collapsed when no team exists anywhere or the winner has none.
            If NoLogosExist And PlayerHasTeam(Leaderboard.ElementAt(RowCount).Key) Then
                If Controller.Preferences.ClubLogoFinalResults And ClubLogoImageList.ContainsKey(PlayerTeamList(Leaderboard.ElementAt(RowCount).Key)) Then
                    ImageFinalResults1Image1.Source = Controller.LoadImageIntoCache(ClubLogoImageList(PlayerTeamList(Leaderboard.ElementAt(RowCount).Key)), 300)
                Else
                    TextBlockFinalResults1ClubName.Text = PlayerTeamList(Leaderboard.ElementAt(RowCount).Key)
                End If
            Else
                ' This only affects the winner row and the draw row that shares its columns.
                ColumnDefinitionFinalResults1Image1.Width = New GridLength(0)
            End If
            RowCount += 1
        End If
        ' Reached with RowCount = 1, so at least two entries exist before ElementAt(1) is read in
        ' the tie check.
        If Leaderboard.Count >= RowCount + 1 Then
            If Leaderboard.ElementAt(0).Value = Leaderboard.ElementAt(1).Value Then
                RowDefinitionFinalResults1Draw.Height = New GridLength(1, GridUnitType.Star)
                TextBlockFinalResults1DrawPlayerName.Text = Leaderboard.ElementAt(RowCount).Key
                TextBlockFinalResults1DrawPlayerScore.Text = Leaderboard.ElementAt(RowCount).Value
                If Controller.Preferences.PlayerImagesFinalResults And PLayerImageList.ContainsKey(Leaderboard.ElementAt(RowCount).Key) Then
                    ImageFinalResults1DrawImage2.Source = Controller.LoadImageIntoCache(PLayerImageList(Leaderboard.ElementAt(RowCount).Key), 300)
                End If
                If NoLogosExist And PlayerHasTeam(Leaderboard.ElementAt(RowCount).Key) Then
                    If Controller.Preferences.ClubLogoFinalResults And ClubLogoImageList.ContainsKey(PlayerTeamList(Leaderboard.ElementAt(RowCount).Key)) Then
                        ImageFinalResults1DrawImage1.Source = Controller.LoadImageIntoCache(ClubLogoImageList(PlayerTeamList(Leaderboard.ElementAt(RowCount).Key)), 300)
                    Else
                        TextBlockFinalResults1DrawClubName.Text = PlayerTeamList(Leaderboard.ElementAt(RowCount).Key)
                    End If
                End If
                ' On a tie the winner step skipped collapsing, so here the column goes only if
                ' both entries lack a photo; for example a winner with no photo and a drawn player
                ' with one keeps the column.
                If IsNothing(ImageFinalResults1Image2.Source) And IsNothing(ImageFinalResults1DrawImage2.Source) Then
                    ColumnDefinitionFinalResults1Image2.Width = New GridLength(0)
                End If
                RowCount += 1
            End If
        End If
        ' Slot 2 takes index 1 without a tie or index 2 after one; each later slot is shifted the
        ' same way.
        If Leaderboard.Count >= RowCount + 1 Then
            TextBlockFinalResults2PlayerName.Text = Leaderboard.ElementAt(RowCount).Key
            TextBlockFinalResults2PlayerScore.Text = Leaderboard.ElementAt(RowCount).Value
            If Controller.Preferences.PlayerImagesFinalResults And PLayerImageList.ContainsKey(Leaderboard.ElementAt(RowCount).Key) Then
                ImageFinalResults2Image2.Source = Controller.LoadImageIntoCache(PLayerImageList(Leaderboard.ElementAt(RowCount).Key), 300)
            End If
            If NoLogosExist And PlayerHasTeam(Leaderboard.ElementAt(RowCount).Key) Then
                If Controller.Preferences.ClubLogoFinalResults And ClubLogoImageList.ContainsKey(PlayerTeamList(Leaderboard.ElementAt(RowCount).Key)) Then
                    ImageFinalResults2Image1.Source = Controller.LoadImageIntoCache(ClubLogoImageList(PlayerTeamList(Leaderboard.ElementAt(RowCount).Key)), 300)
                Else
                    TextBlockFinalResults2ClubName.Text = PlayerTeamList(Leaderboard.ElementAt(RowCount).Key)
                End If
            End If
            RowCount += 1
        End If
        ' Example with scores 10, 10, 8, 7, 5, 3: slots 3, 4 and 5 take indexes 3, 4 and 5, so the
        ' sixth entry is shown.
        If Leaderboard.Count >= RowCount + 1 Then
            TextBlockFinalResults3PlayerName.Text = Leaderboard.ElementAt(RowCount).Key
            TextBlockFinalResults3PlayerScore.Text = Leaderboard.ElementAt(RowCount).Value
            If Controller.Preferences.PlayerImagesFinalResults And PLayerImageList.ContainsKey(Leaderboard.ElementAt(RowCount).Key) Then
                ImageFinalResults3Image2.Source = Controller.LoadImageIntoCache(PLayerImageList(Leaderboard.ElementAt(RowCount).Key), 300)
            End If
            If NoLogosExist And PlayerHasTeam(Leaderboard.ElementAt(RowCount).Key) Then
                If Controller.Preferences.ClubLogoFinalResults And ClubLogoImageList.ContainsKey(PlayerTeamList(Leaderboard.ElementAt(RowCount).Key)) Then
                    ImageFinalResults3Image1.Source = Controller.LoadImageIntoCache(ClubLogoImageList(PlayerTeamList(Leaderboard.ElementAt(RowCount).Key)), 300)
                Else
                    TextBlockFinalResults3ClubName.Text = PlayerTeamList(Leaderboard.ElementAt(RowCount).Key)
                End If
            End If
            RowCount += 1
        End If
        ' Slot 4 takes index 3 without a tie or index 4 after one.
        If Leaderboard.Count >= RowCount + 1 Then
            TextBlockFinalResults4PlayerName.Text = Leaderboard.ElementAt(RowCount).Key
            TextBlockFinalResults4PlayerScore.Text = Leaderboard.ElementAt(RowCount).Value
            If Controller.Preferences.PlayerImagesFinalResults And PLayerImageList.ContainsKey(Leaderboard.ElementAt(RowCount).Key) Then
                ImageFinalResults4Image2.Source = Controller.LoadImageIntoCache(PLayerImageList(Leaderboard.ElementAt(RowCount).Key), 300)
            End If
            If NoLogosExist And PlayerHasTeam(Leaderboard.ElementAt(RowCount).Key) Then
                If Controller.Preferences.ClubLogoFinalResults And ClubLogoImageList.ContainsKey(PlayerTeamList(Leaderboard.ElementAt(RowCount).Key)) Then
                    ImageFinalResults4Image1.Source = Controller.LoadImageIntoCache(ClubLogoImageList(PlayerTeamList(Leaderboard.ElementAt(RowCount).Key)), 300)
                Else
                    TextBlockFinalResults4ClubName.Text = PlayerTeamList(Leaderboard.ElementAt(RowCount).Key)
                End If
            End If
            RowCount += 1
        End If
        ' Last slot of this layout, so RowCount is not advanced afterwards.
        If Leaderboard.Count >= RowCount + 1 Then
            TextBlockFinalResults5PlayerName.Text = Leaderboard.ElementAt(RowCount).Key
            TextBlockFinalResults5PlayerScore.Text = Leaderboard.ElementAt(RowCount).Value
            If Controller.Preferences.PlayerImagesFinalResults And PLayerImageList.ContainsKey(Leaderboard.ElementAt(RowCount).Key) Then
                ImageFinalResults5Image2.Source = Controller.LoadImageIntoCache(PLayerImageList(Leaderboard.ElementAt(RowCount).Key), 300)
            End If
            ' As in the other runners-up slots, a player without a team leaves this slot's logo
            ' and club name empty.
            If NoLogosExist And PlayerHasTeam(Leaderboard.ElementAt(RowCount).Key) Then
                If Controller.Preferences.ClubLogoFinalResults And ClubLogoImageList.ContainsKey(PlayerTeamList(Leaderboard.ElementAt(RowCount).Key)) Then
                    ImageFinalResults5Image1.Source = Controller.LoadImageIntoCache(ClubLogoImageList(PlayerTeamList(Leaderboard.ElementAt(RowCount).Key)), 300)
                Else
                    TextBlockFinalResults5ClubName.Text = PlayerTeamList(Leaderboard.ElementAt(RowCount).Key)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns True only when the player is in PlayerTeamList and the stored team is non-blank; a
    ''' missing key, "" or "   " all give False. The load methods check this before indexing
    ''' PlayerTeamList by player, so a missing key is never read there.
    ''' </summary>
    Public Function PlayerHasTeam(ByVal Player As String) As Boolean
        Dim returnBool As Boolean = False
        If PlayerTeamList.ContainsKey(Player) Then
            ' Whitespace-only team names count as no team, in line with how NoLogosExist is
            ' computed in the load methods.
            If Not String.IsNullOrWhiteSpace(PlayerTeamList(Player)) Then
                returnBool = True
            End If
        End If
        Return returnBool
    End Function

    ''' <summary>
    ''' Club names take SecondaryTextColour and player names and scores take TextColour; both are
    ''' colour strings parsed by ColorConverter, such as "#FFFFFFFF" or a named colour like "White".
    ''' </summary>
    Private Sub Colourise()
        TextBlockFinalResults1ClubName.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.SecondaryTextColour))
        TextBlockFinalResults1DrawClubName.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.SecondaryTextColour))

        TextBlockFinalResults1DrawPlayerName.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
        TextBlockFinalResults1DrawPlayerScore.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))

        TextBlockFinalResults1PlayerName.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
        TextBlockFinalResults1PlayerScore.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
        TextBlockFinalResults2ClubName.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.SecondaryTextColour))
        TextBlockFinalResults2PlayerName.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
        TextBlockFinalResults2PlayerScore.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
        TextBlockFinalResults3ClubName.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.SecondaryTextColour))
        TextBlockFinalResults3PlayerName.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
        TextBlockFinalResults3PlayerScore.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
        TextBlockFinalResults4ClubName.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.SecondaryTextColour))
        TextBlockFinalResults4PlayerName.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
        TextBlockFinalResults4PlayerScore.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
        TextBlockFinalResults5ClubName.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.SecondaryTextColour))
        TextBlockFinalResults5PlayerName.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
        TextBlockFinalResults5PlayerScore.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))

        ' One font, FontVotes, is applied to every text block, club names included.
        TextBlockFinalResults1ClubName.FontFamily = New FontFamily(Controller.Preferences.FontVotes)
        TextBlockFinalResults1DrawClubName.FontFamily = New FontFamily(Controller.Preferences.FontVotes)
        TextBlockFinalResults1DrawPlayerName.FontFamily = New FontFamily(Controller.Preferences.FontVotes)
        TextBlockFinalResults1DrawPlayerScore.FontFamily = New FontFamily(Controller.Preferences.FontVotes)
        TextBlockFinalResults1PlayerName.FontFamily = New FontFamily(Controller.Preferences.FontVotes)
        TextBlockFinalResults1PlayerScore.FontFamily = New FontFamily(Controller.Preferences.FontVotes)
        TextBlockFinalResults2ClubName.FontFamily = New FontFamily(Controller.Preferences.FontVotes)
        TextBlockFinalResults2PlayerName.FontFamily = New FontFamily(Controller.Preferences.FontVotes)
        TextBlockFinalResults2PlayerScore.FontFamily = New FontFamily(Controller.Preferences.FontVotes)
        TextBlockFinalResults3ClubName.FontFamily = New FontFamily(Controller.Preferences.FontVotes)
        TextBlockFinalResults3PlayerName.FontFamily = New FontFamily(Controller.Preferences.FontVotes)
        TextBlockFinalResults3PlayerScore.FontFamily = New FontFamily(Controller.Preferences.FontVotes)
        TextBlockFinalResults4ClubName.FontFamily = New FontFamily(Controller.Preferences.FontVotes)
        TextBlockFinalResults4PlayerName.FontFamily = New FontFamily(Controller.Preferences.FontVotes)
        TextBlockFinalResults4PlayerScore.FontFamily = New FontFamily(Controller.Preferences.FontVotes)
        TextBlockFinalResults5ClubName.FontFamily = New FontFamily(Controller.Preferences.FontVotes)
        TextBlockFinalResults5PlayerName.FontFamily = New FontFamily(Controller.Preferences.FontVotes)
        TextBlockFinalResults5PlayerScore.FontFamily = New FontFamily(Controller.Preferences.FontVotes)
    End Sub

End Class
