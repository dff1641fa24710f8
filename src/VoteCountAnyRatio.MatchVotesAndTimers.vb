Partial Public Class VoteCountAnyRatio
    Inherits Window

#Region "Match Votes"

    Private Sub LoadCurrentMatchVotes()
        'Sub to load the current match of the current round into the vote rows, or show it when it is a custom slide
        ClearVoteNames()
        CurrentVoteGetters = 0
        CurrentRevealIndex = 0
        CurrentMatchVotes = New Dictionary(Of String, Double)
        TotalMatchesInRound = RoundVotes.Count

        'One marker per match of the round, the current one filled; clicking one loads that match
        GridMatchMarkers.Children.Clear()
        GridMatchMarkers.ColumnDefinitions.Clear()
        For m As Integer = 0 To TotalMatchesInRound - 1
            Dim ImageMatchMarker As New Ellipse
            ImageMatchMarker.Name = "ImageMatchMarker" & m
            ImageMatchMarker.Width = 12
            ImageMatchMarker.Height = 12
            ImageMatchMarker.Margin = New Thickness(3)
            ImageMatchMarker.Stroke = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
            ImageMatchMarker.Fill = If(m = CurrentMatch, ImageMatchMarker.Stroke, Brushes.Transparent)
            GridMatchMarkers.ColumnDefinitions.Add(New ColumnDefinition())
            Grid.SetColumn(ImageMatchMarker, m)
            AddHandler ImageMatchMarker.MouseLeftButtonUp, AddressOf ImageMatchMarker_Click
            GridMatchMarkers.Children.Add(ImageMatchMarker)
        Next
        'A round without matches leaves the rows empty (TextBoxRound_TextChanged says so)
        If CurrentMatch >= TotalMatchesInRound Then Exit Sub

        CurrentMatchName = RoundVotes.Keys(CurrentMatch)
        TextBlockMatchHeading.Text = "Match " & CurrentMatch + 1 & " of " & TotalMatchesInRound
        ButtonPreviousMatch.IsEnabled = CurrentMatch > 0
        ButtonNextMatch.IsEnabled = CurrentMatch < TotalMatchesInRound - 1

        If CurrentMatchName.StartsWith("SVC Custom Slide|") Then
            'Custom slide: no votes to reveal, so the next Continue moves on (CurrentVoteVisible -1)
            CurrentCustomSlideID = CurrentMatchName.Split("|"c)(1)
            CurrentCustomSlideObject = New CustomSlideTemplate(CurrentCustomSlideID, True)
            ContentControlCustomSlide.Content = CurrentCustomSlideObject
            DockPanelCustomSlide.Visibility = Visibility.Visible
            CustomSlideActive = True
            CurrentVoteVisible = -1
            TextBlockMatchName.Text = CurrentCustomSlideObject.GetSlideTitle
            'A full screen slide takes the header's row too; the next match or InitialisePresentation gives it back
            If Boolean.Parse(Controller.DatabaseCustomSlides.GetCustomSlideBySlideID(CurrentCustomSlideID, True)("FullScreen")) Then RowDefinitionHeader.Height = New GridLength(0)
        Else
            RowDefinitionHeader.Height = New GridLength(0.6, GridUnitType.Star)
            CurrentMatchVotes = RoundVotes.Values(CurrentMatch)
            CurrentVoteGetters = CurrentMatchVotes.Count
            TextBlockMatchName.Text = CurrentMatchName
            If RevealFromTop = False Then CurrentRevealIndex = CurrentVoteGetters - 1

            For i As Integer = 0 To CurrentVoteGetters - 1
                Dim PlayerName As String = CurrentMatchVotes.Keys(i)
                Dim TextBlockVoteTitle As TextBlock = GridVotes.FindName("TextBlock" & i & "VoteTitle")
                Dim TextBlockVoteTitleObscure As TextBlock = GridVotes.FindName("TextBlock" & i & "VoteTitleObscure")
                Dim TextBlockName As TextBlock = GridVotes.FindName("TextBlock" & i & "VotePlayerName")
                Dim TextBlockVoteTotal As TextBlock = GridVotes.FindName("TextBlock" & i & "VotePlayerTotal")
                Dim TextBlockTeamName As TextBlock = GridVotes.FindName("TextBlock" & i & "VoteTeamName")
                Dim ImagePlayerPicture As Image = GridVotes.FindName("Image" & i & "VotePlayerPicture")
                Dim ImageClubLogo As Image = GridVotes.FindName("Image" & i & "VoteClubLogo")

                'The name, total, team and images stay hidden until ShowVote reveals the row
                TextBlockVoteTitle.Text = CurrentMatchVotes(PlayerName) & " Votes"
                TextBlockName.Text = PlayerName
                If VoteTotalsHidden = False Then
                    'The total is the leaderboard total once this match's votes are added
                    If Leaderboard.ContainsKey(PlayerName) Then
                        TextBlockVoteTotal.Text = Leaderboard(PlayerName) + CurrentMatchVotes(PlayerName)
                    Else
                        TextBlockVoteTotal.Text = CurrentMatchVotes(PlayerName)
                    End If
                End If
                If PlayerTeamList.ContainsKey(PlayerName) Then
                    TextBlockTeamName.Text = PlayerTeamList(PlayerName)
                    If Controller.Preferences.ClubLogoMatchVotes And ClubLogoImageList.ContainsKey(PlayerTeamList(PlayerName)) Then
                        ImageClubLogo.Source = ConvertImageURLToImage(ClubLogoImageList(PlayerTeamList(PlayerName)), 300)
                    End If
                End If
                If Controller.Preferences.PlayerImagesMatchVotes And PlayerImageList.ContainsKey(PlayerName) Then
                    ImagePlayerPicture.Source = ConvertImageURLToImage(PlayerImageList(PlayerName), 300)
                End If

                'The vote title is hidden or obscured until the reveal when the preference asks for it
                If Controller.Preferences.VotesBeforeReveal = "Hide" Then
                    TextBlockVoteTitle.Visibility = Visibility.Hidden
                ElseIf Controller.Preferences.VotesBeforeReveal = "Obscure" Then
                    TextBlockVoteTitleObscure.Visibility = Visibility.Visible
                Else
                    TextBlockVoteTitle.Visibility = Visibility.Visible
                End If
            Next
        End If

        TextBlockContinuePresentationText.Text = "Continue" & Environment.NewLine & "(Next Vote)"
        RaiseEvent MatchLoaded(Me, New EventArgs)
    End Sub

    Private Sub ClearVoteNames()
        'Sub to empty and hide every vote row, and close any custom slide, before another match is loaded
        For i As Integer = 0 To GridVotes.RowDefinitions.Count - 1
            Dim TextBlockVoteTitle As TextBlock = GridVotes.FindName("TextBlock" & i & "VoteTitle")
            Dim TextBlockVoteTitleObscure As TextBlock = GridVotes.FindName("TextBlock" & i & "VoteTitleObscure")
            Dim ImagePlayerPicture As Image = GridVotes.FindName("Image" & i & "VotePlayerPicture")
            Dim ImageClubLogo As Image = GridVotes.FindName("Image" & i & "VoteClubLogo")

            TextBlockVoteTitle.Visibility = Visibility.Hidden
            TextBlockVoteTitleObscure.Visibility = Visibility.Collapsed
            For Each VoteTextName As String In {"VotePlayerName", "VotePlayerTotal", "VoteTeamName"}
                Dim VoteText As TextBlock = GridVotes.FindName("TextBlock" & i & VoteTextName)
                VoteText.Text = ""
                VoteText.Visibility = Visibility.Hidden
            Next
            ImagePlayerPicture.Source = Nothing
            ImagePlayerPicture.Visibility = Visibility.Hidden
            ImageClubLogo.Source = Nothing
            ImageClubLogo.Visibility = Visibility.Hidden
        Next
        'ShowVote widens the picture column again for a row that has a picture
        ColumnDefinitionGridVotesPlayerImage.Width = New GridLength(0)
        CurrentVoteVisible = 0

        If CustomSlideActive Then
            DockPanelCustomSlide.Visibility = Visibility.Collapsed
            ContentControlCustomSlide.Content = Nothing
            CustomSlideActive = False
        End If
    End Sub

#End Region

#Region "Leaderboard"

    Private Sub UpdateLeaderboard(UseCurrentLeaderboard As Boolean)
        'Sub to fill the top five leaderboard. Unless the current totals are used, they are counted again up to the current match
        If UseCurrentLeaderboard = False Then
            'Every earlier round in full, then the matches before the current one in this round
            Leaderboard = Votes.CalculateLeaderboard(True, False, CurrentRound - 1, CurrentMatch - 1)
        End If
        'Hidden totals keep the leaderboard empty (ToggleVoteTotalsVisibility)
        If VoteTotalsHidden Then Exit Sub

        Dim TopPlayers As List(Of KeyValuePair(Of String, Double)) = Leaderboard.OrderBy(Function(Player) Player.Key).OrderByDescending(Function(Player) Player.Value).ToList()
        If PlayerImageList.Count > 0 And Controller.Preferences.PlayerImagesLeaderboards Then
            ColumnDefinitionLeaderboardPlayerImage.Width = New GridLength(0.2, GridUnitType.Star)
        Else
            ColumnDefinitionLeaderboardPlayerImage.Width = New GridLength(0)
        End If

        For Position As Integer = 1 To 5
            Dim TextBlockName As TextBlock = FindName("TextBlockLeaderboardPlayerName" & Position)
            Dim TextBlockTotal As TextBlock = FindName("TextBlockLeaderboardPlayerTotal" & Position)
            Dim TextBlockTeamName As TextBlock = FindName("TextBlockLeaderboardTeamName" & Position)
            Dim ImagePlayerPicture As Image = FindName("ImageLeaderboardPlayerPicture" & Position)
            Dim ImageClubLogo As Image = FindName("ImageLeaderboardClubLogo" & Position)

            TextBlockName.Text = ""
            TextBlockTotal.Text = ""
            TextBlockTeamName.Text = ""
            ImagePlayerPicture.Source = Nothing
            ImageClubLogo.Source = Nothing

            If TopPlayers.Count >= Position Then
                Dim PlayerName As String = TopPlayers(Position - 1).Key
                TextBlockName.Text = PlayerName
                TextBlockTotal.Text = TopPlayers(Position - 1).Value
                If PlayerImageList.ContainsKey(PlayerName) Then
                    ImagePlayerPicture.Source = ConvertImageURLToImage(PlayerImageList(PlayerName), 300)
                End If
                'A club logo takes the place of the team name
                If PlayerTeamList.ContainsKey(PlayerName) Then
                    If Controller.Preferences.ClubLogoLeaderboards And ClubLogoImageList.ContainsKey(PlayerTeamList(PlayerName)) Then
                        ImageClubLogo.Source = ConvertImageURLToImage(ClubLogoImageList(PlayerTeamList(PlayerName)), 300)
                    Else
                        TextBlockTeamName.Text = PlayerTeamList(PlayerName)
                    End If
                End If
            End If
        Next
    End Sub

    Private Sub HighlightLeaderboardItem(PlayerName As String)
        'Sub to mark the player just revealed on the top five leaderboard
        For Position As Integer = 1 To 5
            Dim TextBlockName As TextBlock = FindName("TextBlockLeaderboardPlayerName" & Position)
            Dim TextBlockTotal As TextBlock = FindName("TextBlockLeaderboardPlayerTotal" & Position)
            If TextBlockName.Text = PlayerName Then
                TextBlockName.FontWeight = FontWeights.Bold
                TextBlockTotal.FontWeight = FontWeights.Bold
            Else
                TextBlockName.FontWeight = FontWeights.Normal
                TextBlockTotal.FontWeight = FontWeights.Normal
            End If
        Next
    End Sub

    Private Sub ButtonFullLeaderboard_Click(sender As Object, e As RoutedEventArgs) Handles ButtonFullLeaderboard.Click, ButtonFinalResultsFullLeaderboard.Click, HyperlinkCloseFullLeaderboard.Click
        'Sub to show the full leaderboard over the presentation, or close it when it is showing
        Try
            If AutoRunActive = True And CalledByButton = True Then
                DisableAutoRun()
            End If
            If FullLeaderboardActive = False Then
                FullLeaderboardContent = New FullLeaderboard2(Leaderboard, PlayerTeamList, ClubLogoImageList, Votes.GetIneligiblePlayersList(), Controller.Preferences.FinalResultsHideIneligibleOnFullLeaderboard AndAlso FinalResultsScreenActive, True)
                ContentControlFullLeaderboard.Content = FullLeaderboardContent
                DockPanelFullLeaderboard.Visibility = Visibility.Visible
                FullLeaderboardActive = True
                'Its buttons follow ToggleButtonVisibility; on the final results its close link stays hidden
                If ButtonsHidden Then
                    FullLeaderboardContent.HideButtons()
                ElseIf FinalResultsScreenActive = False Then
                    ViewboxCloseFullLeaderboard.Visibility = Visibility.Visible
                End If
            Else
                FullLeaderboardActive = False
                DockPanelFullLeaderboard.Visibility = Visibility.Collapsed
                ViewboxCloseFullLeaderboard.Visibility = Visibility.Collapsed
                ContentControlFullLeaderboard.Content = Nothing
            End If
            RaiseEvent FullLeaderboardDisplayed(Me, New EventArgs)
        Catch ex As Exception
            Controller.LogEvent("VoteCount - ButtonFullLeaderboard", ex)
            MessageBox.Show("Error: " & ex.Message, "Error")
        End Try
    End Sub

#End Region

#Region "Final Results"

    Private Sub LoadResultsScreen()
        'Sub to show the final results over the presentation after the last vote of the last round
        Dim BackgroundImage As String = ""
        If BackgroundImageLocationList(ScheduleIndex).Count > 0 Then
            BackgroundImage = BackgroundImageLocationList(ScheduleIndex)(0)
        End If
        'Ineligible players take no place in the results, which are read highest total first
        Dim FinalLeaderboard As Dictionary(Of String, Double) = Votes.StripIneligiblePlayers(Leaderboard).OrderBy(Function(Player) Player.Key).OrderByDescending(Function(Player) Player.Value).ToDictionary(Function(Player) Player.Key, Function(Player) Player.Value)

        FinalResultsScreenObject = New FinalResultsAnyRatio(PresentationTitle, Schedule(ScheduleIndex)("VoteFileName"), FinalLeaderboard, PlayerImageList, PlayerTeamList, ClubLogoImageList, BackgroundImage)
        ContentControlFinalResults.Content = FinalResultsScreenObject
        DockPanelFinalResults.Visibility = Visibility.Visible
        FinalResultsScreenActive = True

        If ButtonsHidden = False Then
            ViewboxFinalResultsButtons.Visibility = Visibility.Visible
        End If
        If FinalResultsScreenObject.FinalResultsComplete = False Then
            ButtonFinalResultsContinue.Content = "Next Results Slide"
            ButtonFinalResultsContinue.Visibility = Visibility.Visible
        ElseIf Schedule.Count > ScheduleIndex + 1 Then
            ButtonFinalResultsContinue.Content = "Next Presentation"
            ButtonFinalResultsContinue.Visibility = Visibility.Visible
        Else
            ButtonFinalResultsContinue.Visibility = Visibility.Collapsed
        End If

        'Continue and the keys wait for this timer before moving past the results
        TimerPauseOnFinalResults.Start()
    End Sub

#End Region

#Region "Images"

    Private Function RandomiseArray(ImageList As List(Of String), Count As Integer) As List(Of String)
        'Returns a shuffled copy of the list: all of it when Count is -1, otherwise its first Count items
        Dim Randomiser As New Random()
        Dim RandomList As List(Of String) = ImageList.OrderBy(Function(Item) Randomiser.Next()).ToList()
        If Count > -1 And Count < RandomList.Count Then
            RandomList = RandomList.GetRange(0, Count)
        End If
        Return RandomList
    End Function

#End Region

#Region "Timer Ticks"

    Private Sub VoteReveal_Tick(sender As Object, e As EventArgs)
        'Reveals the next vote of the match each tick, and stops once none is left
        If CurrentVoteVisible > -1 And CurrentVoteVisible < CurrentVoteGetters Then
            RevealVoteLine()
        Else
            Timer.Stop()
        End If
    End Sub

    Private Sub VoteCount_HideCursor_Tick(sender As Object, e As EventArgs)
        HideCursor()
    End Sub

    Private Sub DisableKeyPress_Tick(sender As Object, e As EventArgs)
        DisableKeyPress()
    End Sub

    Private Sub TimerPauseOnFinalResults_Tick(sender As Object, e As EventArgs)
        PauseOnFinalResults()
    End Sub

    Private Sub TimerVoteAnimate_OnTick(sender As Object, e As EventArgs)
        VoteBlockerClose()
    End Sub

    Private Sub SlideTimer_Tick(sender As Object, e As EventArgs)
        DoAutoRun()
    End Sub

#End Region

End Class
