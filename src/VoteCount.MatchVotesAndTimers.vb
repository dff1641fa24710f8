Partial Public Class VoteCount
    Inherits System.Windows.Window

    ''' <summary>
    ''' Shows match CurrentMatch of the current round: row i of GridVotes holds entry i of
    ''' CurrentMatchVotes, which is RoundVotes (GetVotesByRound's result in the display order) at
    ''' that position, as ToggleVoteTotalsVisibility and the presenter controls read it. A custom
    ''' slide entry ("SVC Custom Slide|" and its ID) is shown in place of the votes.
    ''' </summary>
    Private Sub LoadCurrentMatchVotes()
        ClearVoteNames()
        TotalMatchesInRound = RoundVotes.Count
        CurrentMatchVotes = New Dictionary(Of String, Double)
        CurrentMatchName = ""
        If CurrentMatch < RoundVotes.Count Then
            CurrentMatchVotes = RoundVotes.Values(CurrentMatch)
            CurrentMatchName = RoundVotes.Keys(CurrentMatch)
        End If
        CurrentVoteGetters = CurrentMatchVotes.Count
        If RevealFromTop = True Then CurrentRevealIndex = 0 Else CurrentRevealIndex = CurrentVoteGetters - 1

        If CurrentMatchName.StartsWith("SVC Custom Slide|") Then
            CurrentCustomSlideID = CInt(CurrentMatchName.Split("|"c)(1))
            CurrentCustomSlideObject = New CustomSlideTemplate(CurrentCustomSlideID, True)
            ContentControlCustomSlide.Content = CurrentCustomSlideObject
            DockPanelCustomSlide.Visibility = Visibility.Visible
            GridMatchVotesWrapper.Visibility = Visibility.Hidden
            CustomSlideActive = True
            CurrentMatchName = CurrentCustomSlideObject.GetSlideTitle()
            ' A full screen slide takes the header's row too. InitialisePresentation gives it back.
            If Boolean.Parse(Controller.DatabaseCustomSlides.GetCustomSlideBySlideID(CurrentCustomSlideID, True)("FullScreen")) Then RowDefinitionHeader.Height = New GridLength(0)
            ' Nothing to reveal: the next Continue moves on.
            CurrentVoteVisible = -1
        Else
            DockPanelCustomSlide.Visibility = Visibility.Collapsed
            ContentControlCustomSlide.Content = Nothing
            GridMatchVotesWrapper.Visibility = Visibility.Visible
            CustomSlideActive = False
            RowDefinitionHeader.Height = New GridLength(0.6, GridUnitType.Star)
            For i As Integer = 0 To CurrentMatchVotes.Count - 1
                Dim PlayerName As String = CurrentMatchVotes.Keys(i)
                Dim TextBlockVoteTitle As TextBlock = GridVotes.FindName("TextBlock" & i & "VoteTitle")
                Dim TextBlockVoteTitleObscure As TextBlock = GridVotes.FindName("TextBlock" & i & "VoteTitleObscure")
                Dim TextBlockPlayerTotal As TextBlock = GridVotes.FindName("TextBlock" & i & "VotePlayerTotal")
                Dim ImageClubLogo As Image = GridVotes.FindName("Image" & i & "VoteClubLogo")
                Dim ImagePlayerPicture As Image = GridVotes.FindName("Image" & i & "VotePlayerPicture")
                TextBlockVoteTitle.Text = CurrentMatchVotes.Values(i) & " Votes"
                CType(GridVotes.FindName("TextBlock" & i & "VotePlayerName"), TextBlock).Text = PlayerName
                ' The total shown is the player's total after this match, as in
                ' ToggleVoteTotalsVisibility.
                If VoteTotalsHidden = False Then
                    If Leaderboard.ContainsKey(PlayerName) Then TextBlockPlayerTotal.Text = Leaderboard(PlayerName) + CurrentMatchVotes.Values(i) Else TextBlockPlayerTotal.Text = CurrentMatchVotes.Values(i)
                End If
                If PlayerTeamList.ContainsKey(PlayerName) Then
                    CType(GridVotes.FindName("TextBlock" & i & "VoteTeamName"), TextBlock).Text = PlayerTeamList(PlayerName)
                    If Controller.Preferences.ClubLogoMatchVotes And ClubLogoImageList.ContainsKey(PlayerTeamList(PlayerName)) Then ImageClubLogo.Source = ConvertImageURLToImage(ClubLogoImageList(PlayerTeamList(PlayerName)), 100)
                End If
                If Controller.Preferences.PlayerImagesMatchVotes And PlayerImageList.ContainsKey(PlayerName) Then ImagePlayerPicture.Source = ConvertImageURLToImage(PlayerImageList(PlayerName), 100)
                ' ShowVote brings the title in on reveal.
                If Controller.Preferences.VotesBeforeReveal = "Hide" Then
                    TextBlockVoteTitle.Visibility = Visibility.Hidden
                ElseIf Controller.Preferences.VotesBeforeReveal = "Obscure" Then
                    TextBlockVoteTitle.Visibility = Visibility.Collapsed
                    TextBlockVoteTitleObscure.Visibility = Visibility.Visible
                End If
            Next
        End If

        ' One marker per match of the round; a click on one loads that match.
        GridMatchMarkers.Children.Clear()
        GridMatchMarkers.ColumnDefinitions.Clear()
        For m As Integer = 0 To RoundVotes.Count - 1
            Dim ImageMatchMarker As New Image With {.Name = "ImageMatchMarker" & m, .Margin = New Thickness(2)}
            If m = CurrentMatch Then ImageMatchMarker.Source = FindResource("ImageMatchMarkerCurrent") Else ImageMatchMarker.Source = FindResource("ImageMatchMarker")
            AddHandler ImageMatchMarker.MouseLeftButtonUp, AddressOf ImageMatchMarker_Click
            GridMatchMarkers.ColumnDefinitions.Add(New ColumnDefinition)
            Grid.SetColumn(ImageMatchMarker, m)
            Grid.SetRowSpan(ImageMatchMarker, 3)
            GridMatchMarkers.Children.Add(ImageMatchMarker)
        Next

        TextBlockMatchName.Text = CurrentMatchName
        TextBlockMatchHeading.Text = "Match " & (CurrentMatch + 1) & "/" & TotalMatchesInRound
        ButtonPreviousMatch.IsEnabled = CurrentMatch > 0
        ButtonNextMatch.IsEnabled = CurrentMatch < RoundVotes.Count - 1

        RaiseEvent MatchLoaded(Me, New EventArgs)
    End Sub

    ''' <summary>
    ''' Empties every vote row and hides what a reveal shows, ready for the next match.
    ''' </summary>
    Private Sub ClearVoteNames()
        For i As Integer = 0 To GridVotes.RowDefinitions.Count - 1
            Dim TextBlockVoteTitle As TextBlock = GridVotes.FindName("TextBlock" & i & "VoteTitle")
            If TextBlockVoteTitle Is Nothing Then Continue For
            TextBlockVoteTitle.Text = ""
            TextBlockVoteTitle.Visibility = Visibility.Visible
            CType(GridVotes.FindName("TextBlock" & i & "VoteTitleObscure"), TextBlock).Visibility = Visibility.Collapsed
            For Each ElementName As String In {"VotePlayerName", "VotePlayerTotal", "VoteTeamName"}
                Dim TextBlockVoteElement As TextBlock = GridVotes.FindName("TextBlock" & i & ElementName)
                TextBlockVoteElement.Text = ""
                TextBlockVoteElement.Visibility = Visibility.Hidden
            Next
            For Each ElementName As String In {"VotePlayerPicture", "VoteClubLogo"}
                Dim ImageVoteElement As Image = GridVotes.FindName("Image" & i & ElementName)
                ImageVoteElement.Source = Nothing
                ImageVoteElement.Visibility = Visibility.Hidden
            Next
        Next
        CurrentVoteVisible = 0
    End Sub

    ''' <summary>
    ''' False recalculates Leaderboard from every match before the current one, after the round or
    ''' match has moved; True keeps Leaderboard as ShowVote has just added to it. Then the top five
    ''' are shown, unless the totals are hidden.
    ''' </summary>
    Private Sub UpdateLeaderboard(ByVal VotesAlreadyAdded As Boolean)
        If VotesAlreadyAdded = False Then Leaderboard = Votes.CalculateLeaderboard(True, True, CurrentRound - 1, CurrentMatch - 1)
        If VoteTotalsHidden = True Then Exit Sub

        Dim ShowPlayerImages As Boolean = PlayerImageList.Count > 0 And Controller.Preferences.PlayerImagesLeaderboards
        If ShowPlayerImages Then ColumnDefinitionLeaderboardPlayerImage.Width = New GridLength(2, GridUnitType.Star) Else ColumnDefinitionLeaderboardPlayerImage.Width = New GridLength(0)
        ' Highest total first, ties by name, as CalculateLeaderboard orders them.
        Dim TopFive As List(Of KeyValuePair(Of String, Double)) = Leaderboard.OrderBy(Function(Player) Player.Key).OrderByDescending(Function(Player) Player.Value).Take(5).ToList()
        For i As Integer = 1 To 5
            Dim TextBlockPlayerName As TextBlock = FindName("TextBlockLeaderboardPlayerName" & i)
            Dim TextBlockPlayerTotal As TextBlock = FindName("TextBlockLeaderboardPlayerTotal" & i)
            Dim TextBlockTeamName As TextBlock = FindName("TextBlockLeaderboardTeamName" & i)
            Dim ImagePlayerPicture As Image = FindName("ImageLeaderboardPlayerPicture" & i)
            Dim ImageClubLogo As Image = FindName("ImageLeaderboardClubLogo" & i)
            TextBlockPlayerName.Text = ""
            TextBlockPlayerTotal.Text = ""
            TextBlockTeamName.Text = ""
            ImagePlayerPicture.Source = Nothing
            ImageClubLogo.Source = Nothing
            If i <= TopFive.Count Then
                Dim Player As KeyValuePair(Of String, Double) = TopFive(i - 1)
                TextBlockPlayerName.Text = Player.Key
                TextBlockPlayerTotal.Text = Player.Value
                If ShowPlayerImages And PlayerImageList.ContainsKey(Player.Key) Then ImagePlayerPicture.Source = ConvertImageURLToImage(PlayerImageList(Player.Key), 100)
                ' A club logo stands in place of the team name.
                If PlayerTeamList.ContainsKey(Player.Key) Then
                    If Controller.Preferences.ClubLogoLeaderboards And ClubLogoImageList.ContainsKey(PlayerTeamList(Player.Key)) Then
                        ImageClubLogo.Source = ConvertImageURLToImage(ClubLogoImageList(PlayerTeamList(Player.Key)), 100)
                    Else
                        TextBlockTeamName.Text = PlayerTeamList(Player.Key)
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Draws the top five row of the player just revealed in bold and the other rows normal.
    ''' </summary>
    Private Sub HighlightLeaderboardItem(ByVal PlayerName As String)
        For i As Integer = 1 To 5
            Dim TextBlockPlayerName As TextBlock = FindName("TextBlockLeaderboardPlayerName" & i)
            Dim Weight As FontWeight = If(TextBlockPlayerName.Text = PlayerName, FontWeights.Bold, FontWeights.Normal)
            TextBlockPlayerName.FontWeight = Weight
            CType(FindName("TextBlockLeaderboardPlayerTotal" & i), TextBlock).FontWeight = Weight
        Next
    End Sub

    ''' <summary>
    ''' Shows the final results of the eligible players over the whole window. Continue is ignored
    ''' until TimerPauseOnFinalResults has ticked once.
    ''' </summary>
    Private Sub LoadResultsScreen()
        Dim BackgroundImage As String = ""
        If BackgroundImageLocationList(ScheduleIndex).Count > 0 Then BackgroundImage = BackgroundImageLocationList(ScheduleIndex)(0)
        Dim FinalLeaderboard As Dictionary(Of String, Double) = Votes.StripIneligiblePlayers(Leaderboard).OrderBy(Function(Player) Player.Key).OrderByDescending(Function(Player) Player.Value).ToDictionary(Function(Player) Player.Key, Function(Player) Player.Value)
        FinalResultsScreenObject = New FinalResults(PresentationTitle, Schedule(ScheduleIndex)("VoteFileName"), FinalLeaderboard, PlayerImageList, PlayerTeamList, ClubLogoImageList, BackgroundImage)
        ContentControlFinalResults.Content = FinalResultsScreenObject
        DockPanelFinalResults.Visibility = Visibility.Visible
        If ButtonsHidden = False Then ViewboxFinalResultsButtons.Visibility = Visibility.Visible
        ButtonFinalResultsContinue.Content = "Next Slide"
        ButtonFinalResultsContinue.IsEnabled = True
        FinalResultsScreenActive = True
        TimerPauseOnFinalResults.Start()
    End Sub

    ''' <summary>
    ''' Returns the entries in a random order as a new list; the list passed in is left as it was.
    ''' NumberToReturn -1 returns every entry.
    ''' </summary>
    Private Function RandomiseArray(ByVal ArrayToRandomise As List(Of String), ByVal NumberToReturn As Integer) As List(Of String)
        Dim Randomiser As New Random
        Dim RandomisedArray As List(Of String) = ArrayToRandomise.OrderBy(Function(Item) Randomiser.Next()).ToList()
        If NumberToReturn > -1 Then Return RandomisedArray.Take(NumberToReturn).ToList()
        Return RandomisedArray
    End Function

    ''' <summary>
    ''' Opens the full leaderboard of the votes shown so far, or closes it when it is open.
    ''' </summary>
    Private Sub ButtonFullLeaderboard_Click(sender As Object, e As RoutedEventArgs) Handles ButtonFullLeaderboard.Click, ButtonFinalResultsFullLeaderboard.Click, HyperlinkCloseFullLeaderboard.Click
        If AutoRunActive = True And CalledByButton = True Then DisableAutoRun()
        If FullLeaderboardActive = False Then
            FullLeaderboardContent = New FullLeaderboard2(Leaderboard, PlayerTeamList, ClubLogoImageList, Votes.GetIneligiblePlayersList, Controller.Preferences.FinalResultsHideIneligibleOnFullLeaderboard AndAlso FinalResultsScreenActive, True)
            ContentControlFullLeaderboard.Content = FullLeaderboardContent
            DockPanelFullLeaderboard.Visibility = Visibility.Visible
            ' As ToggleButtonVisibility: no close link over the final results or while buttons are hidden.
            If ButtonsHidden = True Or FinalResultsScreenActive = True Then ViewboxCloseFullLeaderboard.Visibility = Visibility.Collapsed Else ViewboxCloseFullLeaderboard.Visibility = Visibility.Visible
            If ButtonsHidden = True Then FullLeaderboardContent.HideButtons()
            FullLeaderboardActive = True
        Else
            DockPanelFullLeaderboard.Visibility = Visibility.Collapsed
            ContentControlFullLeaderboard.Content = Nothing
            FullLeaderboardActive = False
        End If
        RaiseEvent FullLeaderboardDisplayed(Me, New EventArgs)
    End Sub

    ''' <summary>
    ''' The round box takes digits only.
    ''' </summary>
    Private Sub NumberValidationTextBox(sender As Object, e As TextCompositionEventArgs)
        e.Handled = Text.RegularExpressions.Regex.IsMatch(e.Text, "[^0-9]+")
    End Sub

#Region "Timer ticks"

    ''' <summary>
    ''' Nothing starts this timer; a tick stops it.
    ''' </summary>
    Private Sub TimerAction(sender As Object, e As EventArgs)
        Timer.Stop()
    End Sub

    Private Sub TimerHideCursorAction(sender As Object, e As EventArgs)
        HideCursor()
    End Sub

    Private Sub TimerDisableKeyPressAction(sender As Object, e As EventArgs)
        DisableKeyPress()
    End Sub

    Private Sub TimerPauseOnFinalResultsAction(sender As Object, e As EventArgs)
        PauseOnFinalResults()
    End Sub

    Private Sub TimerVoteAnimateAction(sender As Object, e As EventArgs)
        VoteBlockerClose()
    End Sub

    Private Sub TimerAutoRunAction(sender As Object, e As EventArgs)
        DoAutoRun()
    End Sub

#End Region

End Class
