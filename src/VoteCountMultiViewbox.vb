' Reveals a vote count one match at a time, with a running top 5 leaderboard, custom slides, a
' full leaderboard, a final results screen, and a schedule of presentations to step through.
' LoadCurrentMatchVotes fills hidden vote rows from RoundVotes and ClearVoteNames empties them.
' Each press of the continue button either reveals one row through RevealVoteLine and ShowVote,
' which adds that player's votes to Leaderboard, or moves on by raising the next match, next round
' or leaderboard button's Click event, and after the final round it loads LoadResultsScreen.
' CurrentMatch, CurrentVoteVisible, CurrentRevealIndex and Leaderboard are shared by all these
' steps. Rows and leaderboard lines are found by built names, so those names must match the
' window's layout.
Imports System.Windows.Threading
Imports System.Windows
Imports System.Text.RegularExpressions
Imports System.Windows.Controls
Imports System.Windows.Media.Animation

Partial Public Class VoteCountMultiViewbox
    Inherits System.Windows.Window


    ''' <summary>
    ''' Maps player name to votes for the match on show, and is filled by LoadCurrentMatchVotes. Its
    ''' key order is the row order, so row n shows Keys(n). ShowVote reads it by the revealed
    ''' player's name to add to Leaderboard.
    ''' </summary>
    Public CurrentMatchVotes As Dictionary(Of String, Double)

    ''' <summary>
    ''' Set by LoadCurrentMatchVotes when the match entry is a custom slide. The continue handler
    ''' asks it whether slide content is still hidden and shows that content before moving on.
    ''' </summary>
    Public CurrentCustomSlideObject As CustomSlideTemplate
    ''' <summary>
    ''' Created by LoadResultsScreen. While FinalResultsScreenActive is set, the continue handler
    ''' steps it with LoadNextScreen and reads FinalResultsComplete to choose the next action.
    ''' </summary>
    Public FinalResultsScreenObject As FinalResults

    ''' <summary>
    ''' Raised after each step so listeners can follow the presentation: a revealed row, a results
    ''' screen change, a new scheduled presentation, or a press that only uncovered custom slide
    ''' content.
    ''' </summary>
    Public Event VoteDisplayed As VoteDisplayedEventHandler
    Public Event FinalResultsDisplayed As FinalResultsDisplayedEventHandler
    Public Event NewScheduledPresentationLoaded As NewScheduledPresentationLoadedEventHandler
    Public Event HiddenSlideContentShown As HiddenSlideContentShownEventHandler


    ''' <summary>
    ''' Runs once the window has loaded. The custom slide test uses Or, so a showing custom slide
    ''' holds autorun back only when AutoRunPauseOnCustomSlide is set.
    ''' </summary>
    Private Sub VoteCount_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        If Controller.Preferences.AutoRunStartOnLoad And Not AutoRunActive And (Not CustomSlideActive Or Not Controller.Preferences.AutoRunPauseOnCustomSlide) Then ' autorun not already enabled and not stopped due to custom slide
            EnableAutoRun(False, False) ' Starts with current vote. Does not use carousel.
        End If
    End Sub

    Private Sub UpdateScheduleList()
        Try
            ' Titles are appended in Schedule order, so an item's index in the combo box equals
            ' the presentation's index in Schedule, which the selection handler takes as
            ' ScheduleIndex. Errors are logged and shown rather than thrown.
            For Each Presentation In Schedule
                ComboBoxPresentationTitle.Items.Add(Presentation.Item("PresentationTitle"))
            Next
        Catch ex As Exception
            Controller.LogEvent("VoteCount - UpdateScheduleList", ex.Message)
            MessageBox.Show("Error: " + ex.Message)
        End Try
    End Sub

    Private Sub ComboBoxPresentationTitle_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles ComboBoxPresentationTitle.SelectionChanged
        Try
            ' Selection changes made before CurrentlyInitialised is set are ignored, so they do
            ' not start a presentation load.
            If CurrentlyInitialised Then
                ' Rows are cleared before ScheduleIndex changes and before InitialisePresentation
                ' runs. The event is raised only after that set-up has finished.
                ClearVoteNames()
                ScheduleIndex = ComboBoxPresentationTitle.SelectedIndex
                PresentationTitle = Schedule(ScheduleIndex).Item("PresentationTitle")
                TextBlockPresentationTitle.Text = PresentationTitle
                Title = PresentationTitle + " Presentation"
                InitialisePresentation()
                RaiseEvent NewScheduledPresentationLoaded(Me, New EventArgs)
            End If
        Catch ex As Exception
            Controller.LogEvent("VoteCount - ComboBoxPresentationTitle_SelectionChanged", ex.Message)
            MessageBox.Show("Error: " + ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' The borderless style is set before maximising, and leaving full screen reverses the steps in
    ''' the opposite order. IsFull records the mode that is now in effect.
    ''' </summary>
    Public Sub SetFullScreen(SetFull As Boolean)
        If SetFull Then
            WindowStyle = WindowStyle.None
            WindowState = WindowState.Maximized
            Topmost = True
            IsFull = True
        Else
            Topmost = False
            WindowState = WindowState.Normal
            WindowStyle = WindowStyle.SingleBorderWindow
            IsFull = False
        End If
    End Sub

    ''' <summary>
    ''' Animates a double property from FromValue to ToValue over Milliseconds. BeginAnimation
    ''' replaces any animation already running on that property, so a repeated fade starts again
    ''' from FromValue. Both ends are Integer, so a fractional end such as 0.5 opacity cannot be
    ''' passed.
    ''' </summary>
    Private Sub AnimateControl(ControltoAnimate As UIElement, ControlProperty As DependencyProperty, Milliseconds As Integer, FromValue As Integer, ToValue As Integer)
        Dim MyAnimation As New DoubleAnimation
        MyAnimation.From = FromValue
        MyAnimation.To = ToValue
        MyAnimation.Duration = New Duration(TimeSpan.FromMilliseconds(Milliseconds))
        ControltoAnimate.BeginAnimation(ControlProperty, MyAnimation)
    End Sub

    Private Sub VoteBlockerOpen(RevealIndex As Integer)
        ' Widens the row's blocker over 100 ms from 10 to the width of GridVotes less the title
        ' column. Example: a grid 1000 wide with a title 200 wide gives a width of 10 growing to
        ' 800.
        Controller.AnimateControl(GridVotes.FindName("Border" + RevealIndex.ToString + "VoteBlocker"), FrameworkElement.WidthProperty, 100, 10, GridVotes.ActualWidth - Viewbox0VoteTitle.ActualWidth)
    End Sub

    Private Sub VoteBlockerClose()
        ' ShowVote runs first and moves CurrentRevealIndex on, so the row just shown is one behind
        ' it: index − 1 when revealing from the top, index + 1 from the bottom. Example: from the
        ' bottom at index 2, ShowVote reveals row 2 and sets the index to 1, so Border2VoteBlocker
        ' is the one shrunk back to 10.
        ShowVote(CurrentRevealIndex)
        If RevealFromTop Then
            Controller.AnimateControl(GridVotes.FindName("Border" + (CurrentRevealIndex - 1).ToString + "VoteBlocker"), FrameworkElement.WidthProperty, 100, GridVotes.ActualWidth - Viewbox0VoteTitle.ActualWidth, 10)
        Else
            Controller.AnimateControl(GridVotes.FindName("Border" + (CurrentRevealIndex + 1).ToString + "VoteBlocker"), FrameworkElement.WidthProperty, 100, GridVotes.ActualWidth - Viewbox0VoteTitle.ActualWidth, 10)
        End If
        TimerVoteAnimate.Stop() ' stop (overwrite start from vote reveal sub)
    End Sub


    Private Sub RevealVoteLine()
        ' With animations, the row is shown only once VoteBlockerClose runs ShowVote. Until then
        ' CurrentVoteVisible and CurrentRevealIndex are unchanged, so a press arriving in between
        ' sees the same count.
        If Controller.Preferences.UseAnimations Then ' use animations
            VoteBlockerOpen(CurrentRevealIndex)
            TimerVoteAnimate.Start()
        Else ' no animations
            ShowVote(CurrentRevealIndex)
        End If
    End Sub


    Private Sub ShowVote(RevealIndex As Integer)
        ' Each control is found by name, "TextBlock" or "Image" + row number + part. RevealIndex
        ' must therefore name a row that exists in GridVotes, or FindName gives Nothing and the
        ' property sets below throw.
        Dim TitleTextBlock As TextBlock = GridVotes.FindName("TextBlock" + RevealIndex.ToString + "VoteTitle")
        Dim TitleTextBlockObscure As TextBlock = GridVotes.FindName("TextBlock" + RevealIndex.ToString + "VoteTitleObscure")
        Dim PlayerNameTextBlock As TextBlock = GridVotes.FindName("TextBlock" + RevealIndex.ToString + "VotePlayerName")
        Dim VotesTotalTextBlock As TextBlock = GridVotes.FindName("TextBlock" + RevealIndex.ToString + "VotePlayerTotal")
        Dim TeamNameTextBlock As TextBlock = GridVotes.FindName("TextBlock" + RevealIndex.ToString + "VoteTeamName")
        Dim PlayerImage As Image = GridVotes.FindName("Image" + RevealIndex.ToString + "VotePlayerPicture")
        Dim ClubImage As Image = GridVotes.FindName("Image" + RevealIndex.ToString + "VoteClubLogo")

        PlayerNameTextBlock.Visibility = Windows.Visibility.Visible ' I should have done this when creating the panels (note: detecting name when run through first slide means sometimes "Player Name" is first in list which is not desired behaviour)
        VotesTotalTextBlock.Visibility = Windows.Visibility.Visible
        ' The picture column is widened to a quarter star only when this row has a picture.
        ' ClearVoteNames sets it back to zero for each match.
        If PlayerImage.Source IsNot Nothing Then
            ColumnDefinitionGridVotesPlayerImage.Width = New GridLength(1 / 4, GridUnitType.Star)
            PlayerImage.Visibility = Windows.Visibility.Visible
        End If
        ' With teams, a club logo is shown in place of the team name. Without teams neither is
        ' made visible, though the fades below still run on the hidden controls.
        If Votes.HasTeams Then ' has teams
            If Not ClubImage.Source Is Nothing Then ' has club image
                ClubImage.Visibility = Windows.Visibility.Visible
            Else
                TeamNameTextBlock.Visibility = Windows.Visibility.Visible
            End If
        End If

        ' Under "Hide" the title fades in here. Under "Obscure" the mask is hidden and the title
        ' shown. Any other value already showed the title at load, so nothing changes for it.
        If Controller.Preferences.VotesBeforeReveal = "Hide" Then
            TitleTextBlock.Visibility = Windows.Visibility.Visible
            AnimateControl(TitleTextBlock, FrameworkElement.OpacityProperty, 200, 0, 1)
        ElseIf Controller.Preferences.VotesBeforeReveal = "Obscure" Then
            TitleTextBlockObscure.Visibility = Windows.Visibility.Hidden
            TitleTextBlock.Visibility = Windows.Visibility.Visible
        End If
        AnimateControl(PlayerNameTextBlock, FrameworkElement.OpacityProperty, 200, 0, 1)
        AnimateControl(VotesTotalTextBlock, FrameworkElement.OpacityProperty, 200, 0, 1)
        AnimateControl(TeamNameTextBlock, FrameworkElement.OpacityProperty, 200, 0, 1)
        AnimateControl(PlayerImage, FrameworkElement.OpacityProperty, 200, 0, 1)
        AnimateControl(ClubImage, FrameworkElement.OpacityProperty, 200, 0, 1)
        ' CurrentRevealIndex steps towards the other end of the rows. CurrentVoteVisible counts
        ' rows shown in either direction, and the continue handler picks its branch from that
        ' count.
        If RevealFromTop Then
            CurrentRevealIndex = CurrentRevealIndex + 1
        Else
            CurrentRevealIndex = CurrentRevealIndex - 1
        End If
        CurrentVoteVisible = CurrentVoteVisible + 1

        ' Zero-vote entries are not added, so a player whose only votes are zero never appears on
        ' the leaderboard. Example: a player on 5 who gets 3 here moves to 8, the same total
        ' LoadCurrentMatchVotes wrote into the row.
        If Not CurrentMatchVotes(PlayerNameTextBlock.Text) = 0 Then ' add to leaderboard dictionary
            If Leaderboard.ContainsKey(PlayerNameTextBlock.Text) Then
                Leaderboard(PlayerNameTextBlock.Text) += CurrentMatchVotes(PlayerNameTextBlock.Text)
            Else
                Leaderboard.Add(PlayerNameTextBlock.Text, CurrentMatchVotes(PlayerNameTextBlock.Text))
            End If
        End If
        ' True keeps the votes just added and only re-sorts and redraws the top 5. The revealed
        ' player's line is then made bold.
        UpdateLeaderboard(True)
        HighlightLeaderboardItem(PlayerNameTextBlock.Text)
        RaiseEvent VoteDisplayed(Me, New EventArgs)
    End Sub

    ''' <summary>
    ''' Each press does exactly one step: close the full leaderboard, move the results screen on,
    ''' uncover custom slide content, reveal one vote row, or move to the next match, round, results
    ''' screen or presentation. Moves are made by raising the Click event of the matching button, so
    ''' that button's own checks and loading run.
    ''' </summary>
    Private Sub ButtonContinuePresentation_Click(sender As Object, e As RoutedEventArgs) Handles ButtonContinuePresentation.Click, ButtonFinalResultsContinue.Click ' this is main "next" button. Moves until end of round, match, or presentation
        Try
            If AutoRunActive And CalledByButton Then
                DisableAutoRun()
            End If
            ' The button is switched off while a press is handled and back on at the end or in
            ' Catch. A call that arrives meanwhile, for instance while a message box is open,
            ' therefore does nothing.
            If ButtonContinuePresentation.IsEnabled Then
                If FullLeaderboardActive Or FinalResultsScreenActive Then
                    Dim FinalResultsComplete As Boolean = False ' used to skip actually press full leaderboard button if final result screen complete
                    If FinalResultsScreenActive Then
                        If FinalResultsScreenObject.FinalResultsComplete Then
                            FinalResultsComplete = True
                        End If
                    End If
                    ' With the full leaderboard open, a press closes it by raising the leaderboard
                    ' button, whose handler closes the board when it is open. Once the results
                    ' screens are complete this is skipped, and the press goes on to the next
                    ' presentation or to closing.
                    If FullLeaderboardActive And Not FinalResultsComplete Then ' all results shown. Can show rest of leaderboard
                        ButtonFullLeaderboard.RaiseEvent(New RoutedEventArgs(System.Windows.Controls.Primitives.ButtonBase.ClickEvent))
                    ElseIf FinalResultsScreenActive Then
                        If Not FinalResultsScreenObject.FinalResultsComplete Then 'final results not completed
                            ButtonFinalResultsContinue.Visibility = Windows.Visibility.Hidden
                            ' After the next screen loads, the labels name what the following
                            ' press will do: another results screen, the next presentation, or
                            ' closing when this is the last entry in Schedule.
                            FinalResultsScreenObject.LoadNextScreen() ' load next slide
                            If FinalResultsScreenObject.FinalResultsComplete Then ' no more slides to show
                                If Schedule.Count > ScheduleIndex + 1 Then ' has another presentation in schedule
                                    TextBlockContinuePresentationText.Text = "Continue" + Environment.NewLine + "(Next Presentation)"
                                    ButtonFinalResultsContinue.Content = "Next Presentation"
                                    ButtonFinalResultsContinue.Visibility = Windows.Visibility.Visible
                                Else
                                    TextBlockContinuePresentationText.Text = "Close Presentation"
                                End If
                            Else
                                TextBlockContinuePresentationText.Text = "Continue" + Environment.NewLine + "(Next Results Screen)"
                                ButtonFinalResultsContinue.Content = "Next Results Slide"
                                ButtonFinalResultsContinue.Visibility = Windows.Visibility.Visible
                            End If
                            RaiseEvent FinalResultsDisplayed(Me, New EventArgs)
                        ElseIf Schedule.Count > ScheduleIndex + 1 Then ' next presentation in schedule
                            ' Leaving for the next presentation, or offering to close, waits until
                            ' TimerPauseOnFinalResults has stopped. A press before then changes
                            ' nothing.
                            If Not TimerPauseOnFinalResults.IsEnabled Then ' not waiting to show final results
                                MoveToNextScheduledPresentation() ' move to next scheduled presentation
                            End If
                        ElseIf Schedule.Count = ScheduleIndex + 1 Then
                            If Not TimerPauseOnFinalResults.IsEnabled Then ' not waiting to show final results
                                If AutoRunActive Then
                                    DisableAutoRun()
                                End If
                                If MessageBox.Show("Close Presentation?", "Presentation Ended", MessageBoxButton.YesNo) = MessageBoxResult.Yes Then
                                    Me.Close()
                                End If
                            End If
                        End If
                    End If
                ElseIf RoundNames.Contains(TextBoxRound.Text) Then ' check that round exists first
                    Dim CustomSlideAdvanced As Boolean = False
                    ' When a custom slide still has hidden content, the press only shows that
                    ' content and the vote branch is skipped. One press never both uncovers
                    ' content and advances.
                    If CustomSlideActive Then
                        If CurrentCustomSlideObject.IsSlideContentHidden Then
                            CurrentCustomSlideObject.ShowSlide()
                            CustomSlideAdvanced = True
                            RaiseEvent HiddenSlideContentShown(Me, New EventArgs)
                        End If
                    End If
                    If Not CustomSlideAdvanced Then ' no custom slide content hidden, or control is in line
                        ButtonContinuePresentation.IsEnabled = False
                        ' The branch comes from CurrentVoteVisible compared with
                        ' CurrentVoteGetters. Example with 3 rows: counts 0 and 1 reveal a row and
                        ' say Next Vote, count 2 reveals the last row and names what comes next,
                        ' and count 3 moves on. A match with no rows starts at count 0, which
                        ' equals CurrentVoteGetters, so its first press moves on.
                        Select Case CurrentVoteVisible
                            Case -1 ' final vote has been shown (some -1 are inverted. Last vote is Index 0)
                                ' Gives the same outcomes as the CurrentVoteGetters branch below,
                                ' but also disables the leaderboard button before the results
                                ' screen loads. In carousel autorun, the last match of the round
                                ' loops back to match 0 with a rebuilt leaderboard instead of
                                ' moving to the next round.
                                If AutoRunCarousel And CurrentMatch = MatchesInAllRounds(CurrentRound) - 1 Then ' last match with votes revealed of round
                                    CurrentMatch = 0 ' move to Round 1 Match 1
                                    UpdateLeaderboard(False) ' clear current leaderboard
                                    LoadCurrentMatchVotes() ' move to Round 1 Match 1
                                ElseIf CurrentMatch < MatchesInAllRounds(CurrentRound) - 1 Then ' move to next match of round (Note: Final Match Votes of final round had CurrentMatch >= MatchesInAllRounds(CurrentRound) - 1))
                                    TextBlockContinuePresentationText.Text = "Continue" + Environment.NewLine + "(Next Vote)" ' only change text when ready. The previous match is shown as the slide will not get here until a Next Match button click
                                    ButtonNextMatch.RaiseEvent(New RoutedEventArgs(System.Windows.Controls.Primitives.ButtonBase.ClickEvent)) 'next match
                                ElseIf CurrentRound < Votes.GetTotalRounds Then ' move to next round
                                    TextBlockContinuePresentationText.Text = "Continue" + Environment.NewLine + "(Next Vote)" ' see above
                                    ButtonNextRound.RaiseEvent(New RoutedEventArgs(System.Windows.Controls.Primitives.ButtonBase.ClickEvent)) 'next round
                                Else ' Final match of final round
                                    ' A FinalResultsPlayersToShow of -1 turns the results screen
                                    ' off, and an empty leaderboard also skips it. In either case
                                    ' the press goes to the next presentation or offers to close.
                                    If Leaderboard.Count > 0 And Not Controller.Preferences.FinalResultsPlayersToShow = -1 Then ' only show final results if leaderboard has entries (stops instanly closing if on wrong round) and preference to show is set
                                        ButtonFullLeaderboard.IsEnabled = False ' Can press later to show full leaderboard. Disabled as leads to errors with careless pressing
                                        LoadResultsScreen()
                                        If FinalResultsScreenObject.FinalResultsComplete Then 'special has no screens
                                            If Schedule.Count > ScheduleIndex + 1 Then ' next presentation in schedule
                                                TextBlockContinuePresentationText.Text = "Continue" + Environment.NewLine + "(Next Presentation)"
                                            Else
                                                TextBlockContinuePresentationText.Text = "Close Presentation"
                                            End If

                                        Else ' normal results screen
                                            TextBlockContinuePresentationText.Text = "Continue" + Environment.NewLine + "(Next Results Screen)"
                                        End If
                                        RaiseEvent FinalResultsDisplayed(Me, New EventArgs)
                                    ElseIf Schedule.Count > ScheduleIndex + 1 Then ' next presentation in schedule
                                        MoveToNextScheduledPresentation()
                                    Else ' close presentation
                                        If AutoRunActive Then
                                            DisableAutoRun()
                                        End If
                                        If MessageBox.Show("Close Presentation?", "Presentation Ended", MessageBoxButton.YesNo) = MessageBoxResult.Yes Then
                                            Me.Close()
                                        End If
                                    End If
                                End If
                            Case Is < CurrentVoteGetters - 1
                                RevealVoteLine()
                                TextBlockContinuePresentationText.Text = "Continue" + Environment.NewLine + "(Next Vote)"
                            ' The last row is revealed, and the label already names the step the
                            ' next press takes. It uses the same match and round tests as the
                            ' move-on branch that follows.
                            Case CurrentVoteGetters - 1
                                RevealVoteLine()
                                If CurrentMatch < MatchesInAllRounds(CurrentRound) - 1 Then ' not final match of round
                                    TextBlockContinuePresentationText.Text = "Continue" + Environment.NewLine + "(Next Match)"
                                ElseIf CurrentRound < Votes.GetTotalRounds Then ' not final round
                                    TextBlockContinuePresentationText.Text = "Continue" + Environment.NewLine + "(Next Round)"
                                Else ' end of final round reached
                                    TextBlockContinuePresentationText.Text = "Continue" + Environment.NewLine + "(End of Votes." + Environment.NewLine + "Show Final Results)"
                                End If
                            Case CurrentVoteGetters
                                If AutoRunCarousel And CurrentMatch = MatchesInAllRounds(CurrentRound) - 1 Then ' last match with votes revealed of round
                                    CurrentMatch = 0 ' move to Round 1 Match 1
                                    UpdateLeaderboard(False) ' clear current leaderboard
                                    LoadCurrentMatchVotes() ' move to Round 1 Match 1
                                ElseIf CurrentMatch < MatchesInAllRounds(CurrentRound) - 1 Then ' not final match of round
                                    TextBlockContinuePresentationText.Text = "Continue" + Environment.NewLine + "(Next Vote)" ' leave text change one press earlier than obvious so increases chance of just displaying hidden slide content
                                    ButtonNextMatch.RaiseEvent(New RoutedEventArgs(System.Windows.Controls.Primitives.ButtonBase.ClickEvent)) 'next match
                                ElseIf CurrentRound < Votes.GetTotalRounds Then ' not final round
                                    TextBlockContinuePresentationText.Text = "Continue" + Environment.NewLine + "(Next Vote)" ' leave text change one press earlier than obvious
                                    ButtonNextRound.RaiseEvent(New RoutedEventArgs(System.Windows.Controls.Primitives.ButtonBase.ClickEvent)) 'next round
                                Else ' end of final round and all votes shown (text is changed automatically)
                                    If Leaderboard.Count > 0 And Not Controller.Preferences.FinalResultsPlayersToShow = -1 Then ' only show final results if leaderboard has entries (stops instanly closing if on wrong round)
                                        LoadResultsScreen()
                                        If FinalResultsScreenObject.FinalResultsComplete Then 'special has no screens
                                            If Schedule.Count > ScheduleIndex + 1 Then ' next presentation in schedule
                                                TextBlockContinuePresentationText.Text = "Continue" + Environment.NewLine + "(Next Presentation)"
                                            Else
                                                TextBlockContinuePresentationText.Text = "Close Presentation"
                                            End If
                                        Else ' normal results screen
                                            TextBlockContinuePresentationText.Text = "Continue" + Environment.NewLine + "(Next Results Screen)"
                                        End If
                                        RaiseEvent FinalResultsDisplayed(Me, New EventArgs)
                                    ElseIf Schedule.Count > ScheduleIndex + 1 Then ' next presentation in schedule
                                        MoveToNextScheduledPresentation()
                                    Else
                                        If AutoRunActive Then
                                            DisableAutoRun()
                                        End If
                                        If MessageBox.Show("Close Presentation?", "Presentation Ended", MessageBoxButton.YesNo) = MessageBoxResult.Yes Then
                                            Me.Close()
                                        End If
                                    End If
                                End If
                        End Select
                        TextBoxRound.Focusable = False

                        ButtonContinuePresentation.IsEnabled = True
                    End If
                Else
                    Controller.LogEvent("VoteCount - ButtonContinuePresentation", "Round " + CurrentRound.ToString + " not found")
                    TextBlockContinuePresentationText.Text = "Continue" + Environment.NewLine + "(Next Vote)"
                    ' Jumps to the next round. ButtonNextRound_Click only moves when the following
                    ' round exists in RoundNames.
                    ButtonNextRound.RaiseEvent(New RoutedEventArgs(System.Windows.Controls.Primitives.ButtonBase.ClickEvent)) 'next round
                End If
            End If
        Catch ex As Exception
            Controller.LogEvent("VoteCount - ButtonContinuePresentation", ex)
            MessageBox.Show("Error: " + ex.Message, "Error")
            ' Switched back on here because an exception skips the line that re-enables the
            ' button.
            ButtonContinuePresentation.IsEnabled = True
        End Try
    End Sub

    Private Sub ButtonPreviousRound_Click(sender As Object, e As RoutedEventArgs) Handles ButtonPreviousRound.Click
        Try
            If AutoRunActive And CalledByButton Then ' autorun is active and was manually pressed
                DisableAutoRun()
            End If
            If ButtonPreviousRound.IsEnabled Then
                ' The round number is the text of TextBoxRound, which VB converts for the
                ' arithmetic: "3" - 1 gives 2, and "2" must be in RoundNames before the round
                ' changes.
                If CurrentRound > 1 And RoundNames.Contains((TextBoxRound.Text - 1).ToString) Then
                    ClearVoteNames()
                    TextBoxRound.Text -= 1
                    UpdateSponsorImages()
                    UpdateBackgroundImage()
                    ' When CurrentRound equals AutoHideTotalsRound after the change, vote totals
                    ' are hidden again.
                    If Controller.Preferences.AutoHideTotalsRound = CurrentRound Then
                        ToggleVoteTotalsVisibility("Hide")
                    End If
                End If
            End If
        Catch ex As Exception
            Controller.LogEvent("VoteCount - ButtonPreviousRound", ex)
            MessageBox.Show("Error: " + ex.Message, "Error")
        End Try
    End Sub


    Private Sub ButtonNextRound_Click(sender As Object, e As RoutedEventArgs) Handles ButtonNextRound.Click
        Try
            If AutoRunActive And CalledByButton Then
                DisableAutoRun()
            End If
            If ButtonNextRound.IsEnabled Then
                ' VB's + with a string and a number adds numerically, so "3" + 1 gives 4, not
                ' "31". That new round must also be a known round name.
                If CurrentRound < Votes.GetTotalRounds() And RoundNames.Contains((TextBoxRound.Text + 1).ToString) Then
                    ClearVoteNames()
                    TextBoxRound.Text += 1
                    UpdateSponsorImages()
                    UpdateBackgroundImage()
                    If Controller.Preferences.AutoHideTotalsRound = CurrentRound Then
                        ToggleVoteTotalsVisibility("Hide")
                    End If
                End If
            End If
        Catch ex As Exception
            Controller.LogEvent("VoteCount - ButtonNextRound", ex)
            MessageBox.Show("Error: " + ex.Message, "Error")
        End Try
    End Sub


    Private Sub ButtonPreviousMatch_Click(sender As Object, e As RoutedEventArgs) Handles ButtonPreviousMatch.Click
        Try
            If AutoRunActive And CalledByButton Then ' autorun is active and was manually pressed
                DisableAutoRun()
            End If
            If ButtonPreviousMatch.IsEnabled Then
                ' UpdateLeaderboard(False) rebuilds totals as they stood before the new match, so
                ' going back removes the votes shown for later matches. Example: moving from match
                ' 4 back to match 3 (0-based) drops both matches' votes from the leaderboard.
                If CurrentMatch > 0 And RoundNames.Contains(TextBoxRound.Text) Then
                    ClearVoteNames()
                    CurrentMatch -= 1
                    UpdateLeaderboard(False)
                    LoadCurrentMatchVotes()
                End If
            End If
        Catch ex As Exception
            Controller.LogEvent("VoteCount - ButtonPreviousMatch", ex)
            MessageBox.Show("Error: " + ex.Message, "Error")
        End Try
    End Sub


    Private Sub ButtonNextMatch_Click(sender As Object, e As RoutedEventArgs) Handles ButtonNextMatch.Click
        Try
            If AutoRunActive And CalledByButton Then
                DisableAutoRun()
            End If
            If ButtonNextMatch.IsEnabled Then
                ' Stays below the last match index of the current round, taken from
                ' MatchesInAllRounds, before rebuilding the leaderboard and loading.
                If CurrentMatch < MatchesInAllRounds(CurrentRound) - 1 And RoundNames.Contains(TextBoxRound.Text) Then
                    ClearVoteNames()
                    CurrentMatch += 1
                    UpdateLeaderboard(False)
                    LoadCurrentMatchVotes()
                End If
            End If
        Catch ex As Exception
            Controller.LogEvent("VoteCount - ButtonNextMatch", ex)
            MessageBox.Show("Error: " + ex.Message, "Error")
        End Try
    End Sub


    ''' <summary>
    ''' Reloads the current match from the start: rows cleared, leaderboard rebuilt to the start of
    ''' the match, and rows refilled hidden.
    ''' </summary>
    Private Sub ReloadCurrentMatch()
        Try
            If AutoRunActive And CalledByButton Then
                DisableAutoRun()
            End If
            ClearVoteNames()
            UpdateLeaderboard(False)
            LoadCurrentMatchVotes()
        Catch ex As Exception
            Controller.LogEvent("VoteCount - ReloadCurrentMatch", ex)
            MessageBox.Show("Error: " + ex.Message, "Error")
        End Try
    End Sub


    Private Sub ImageMatchMarker_Click(sender As Object, e As EventArgs)
        If AutoRunActive And CalledByButton Then
            DisableAutoRun()
        End If
        ' Marker names are "ImageMatchMarker" + index, set in LoadCurrentMatchVotes, so stripping
        ' every non-digit leaves the index. "ImageMatchMarker3" gives "3", which becomes
        ' CurrentMatch 3. sender is late-bound, so Name is read at run time.
        CurrentMatch = Regex.Replace(sender.Name, "[^\d]", "")
        ClearVoteNames()
        UpdateLeaderboard(False)
        LoadCurrentMatchVotes()
    End Sub


    Private Sub AddHiddenVotesForMatch()
        ' Shows one message box per player, with name and votes, from the CurrentMatch-th entry of
        ' HiddenVotesByRound for the current round.
        For Each PlayerVotes In HiddenVotesByRound(CurrentRound).Values(CurrentMatch)
            MessageBox.Show(PlayerVotes.Key & " " & PlayerVotes.Value)
        Next
    End Sub

    ''' <summary>
    ''' Loads match CurrentMatch of RoundVotes. A "SVC Custom Slide|ID" entry is shown as that custom
    ''' slide; any other entry fills the vote rows, hidden until ShowVote reveals them line by line.
    ''' </summary>
    Private Sub LoadCurrentMatchVotes()
        ' A custom slide left from the previous match is removed first and CurrentCustomSlideID
        ' reset to -1. The flag and ID are set again only if this match is itself a custom slide.
        ClearVoteNames()
        If CustomSlideActive Then
            DockPanelCustomSlide.Visibility = Visibility.Collapsed
            ContentControlCustomSlide.Content = Nothing
            CustomSlideActive = False
            CurrentCustomSlideID = -1
        End If
        ' The header row is set to 0.6 star on each load. A full-screen custom slide below sets it
        ' to zero.
        RowDefinitionHeader.Height = New GridLength(0.6, GridUnitType.Star)

        TotalMatchesInRound = RoundVotes.Count
        CurrentMatchName = ""
        CurrentMatchVotes = New Dictionary(Of String, Double)
        ' When CurrentMatch is past the end of RoundVotes, the name and dictionary stay empty. No
        ' rows are filled, and the continue handler moves on at the first press.
        If CurrentMatch < RoundVotes.Count Then
            CurrentMatchName = RoundVotes.Keys(CurrentMatch)
            CurrentMatchVotes = RoundVotes.Values(CurrentMatch)
        End If
        CurrentVoteGetters = CurrentMatchVotes.Count
        ' The reveal starts at row 0 from the top or at the last row from the bottom. Example: 4
        ' players revealed from the bottom start at row 3 and go 3, 2, 1, 0.
        CurrentRevealIndex = If(RevealFromTop, 0, CurrentVoteGetters - 1)

        If CurrentMatchName.StartsWith("SVC Custom Slide|") Then
            ' The slide ID is the text after the first "|" of the match name. The heading then
            ' shows the slide's own title instead of that name.
            CurrentCustomSlideID = CurrentMatchName.Split("|")(1)
            CurrentCustomSlideObject = New CustomSlideTemplate(CurrentCustomSlideID, True)
            ContentControlCustomSlide.Content = CurrentCustomSlideObject
            DockPanelCustomSlide.Visibility = Visibility.Visible
            CustomSlideActive = True
            CurrentMatchName = CurrentCustomSlideObject.GetSlideTitle()
            ' A full-screen slide takes the header's row as well (InitialisePresentation restores it).
            If Controller.DatabaseCustomSlides.GetCustomSlideBySlideID(CurrentCustomSlideID, True)("FullScreen") Then RowDefinitionHeader.Height = New GridLength(0)
        Else
            For Row As Integer = 0 To CurrentVoteGetters - 1
                Dim PlayerName As String = CurrentMatchVotes.Keys(Row)
                Dim TeamName As String = If(PlayerTeamList.ContainsKey(PlayerName), PlayerTeamList(PlayerName), "")
                Dim TitleTextBlock As TextBlock = GridVotes.FindName("TextBlock" & Row & "VoteTitle")
                TitleTextBlock.Text = CurrentMatchVotes(PlayerName) & " Votes"
                ' At load, "Obscure" shows the mask and "Hide" leaves the title hidden. Any other
                ' value shows the title now, and ShowVote finishes the reveal for each case.
                If Controller.Preferences.VotesBeforeReveal = "Obscure" Then
                    CType(GridVotes.FindName("TextBlock" & Row & "VoteTitleObscure"), TextBlock).Visibility = Visibility.Visible
                ElseIf Controller.Preferences.VotesBeforeReveal <> "Hide" Then
                    TitleTextBlock.Visibility = Visibility.Visible
                End If
                CType(GridVotes.FindName("TextBlock" & Row & "VotePlayerName"), TextBlock).Text = PlayerName
                CType(GridVotes.FindName("TextBlock" & Row & "VoteTeamName"), TextBlock).Text = TeamName
                ' The total is the player's total once this match's votes are added.
                If Not VoteTotalsHidden Then CType(GridVotes.FindName("TextBlock" & Row & "VotePlayerTotal"), TextBlock).Text = If(Leaderboard.ContainsKey(PlayerName), Leaderboard(PlayerName), 0) + CurrentMatchVotes(PlayerName)
                ' Images are built at 200 here and at 100 on the leaderboard. ShowVote makes a
                ' picture or logo visible only if a source was set.
                If Controller.Preferences.PlayerImagesMatchVotes And PlayerImageList.ContainsKey(PlayerName) Then CType(GridVotes.FindName("Image" & Row & "VotePlayerPicture"), Image).Source = ConvertImageURLToImage(PlayerImageList(PlayerName), 200)
                If Controller.Preferences.ClubLogoMatchVotes And ClubLogoImageList.ContainsKey(TeamName) Then CType(GridVotes.FindName("Image" & Row & "VoteClubLogo"), Image).Source = ConvertImageURLToImage(ClubLogoImageList(TeamName), 200)
            Next
        End If

        TextBlockMatchName.Text = CurrentMatchName
        ' The heading counts from 1 while CurrentMatch counts from 0, so CurrentMatch 0 shows as
        ' "Match 1". Next stays enabled until the last match of RoundVotes.
        TextBlockMatchHeading.Text = "Match " & (CurrentMatch + 1)
        ButtonPreviousMatch.IsEnabled = CurrentMatch > 0
        ButtonNextMatch.IsEnabled = CurrentMatch < TotalMatchesInRound - 1

        ' One marker per match of the round, the current one solid; clicking a marker loads its match.
        GridMatchMarkers.Children.Clear()
        GridMatchMarkers.ColumnDefinitions.Clear()
        For Match As Integer = 0 To TotalMatchesInRound - 1
            Dim Marker As New Image
            ' The name carries the match index that ImageMatchMarker_Click reads back.
            Marker.Name = "ImageMatchMarker" & Match
            Marker.Width = 20
            Marker.Height = 20
            Marker.Margin = New Thickness(3)
            ' Each marker is a circle of radius 10 centred at (10, 10) in the text colour, filling
            ' its 20 by 20 image. Markers are rebuilt on every load, so old handlers go with the
            ' old images.
            Marker.Source = New DrawingImage(New GeometryDrawing(New SolidColorBrush(ConvertHexCodeToColor(Controller.Preferences.TextColour)), Nothing, New EllipseGeometry(New Point(10, 10), 10, 10)))
            If Match <> CurrentMatch Then Marker.Opacity = 0.35
            AddHandler Marker.MouseLeftButtonUp, AddressOf ImageMatchMarker_Click
            GridMatchMarkers.ColumnDefinitions.Add(New ColumnDefinition)
            Grid.SetColumn(Marker, Match)
            GridMatchMarkers.Children.Add(Marker)
        Next

        RaiseEvent MatchLoaded(Me, New EventArgs)
    End Sub


    ''' <summary>
    ''' Empties and hides every vote row and resets the reveal, so a match starts with nothing shown.
    ''' </summary>
    Private Sub ClearVoteNames()
        ' TimerVoteAnimate is stopped first so an animation step left from the previous match does
        ' not run on the cleared rows.
        TimerVoteAnimate.Stop()
        ' Every row up to MaxVoteGetters is cleared, not only the last match's rows. Each named
        ' control from row 0 to MaxVoteGetters - 1 must exist in GridVotes.
        For Row As Integer = 0 To MaxVoteGetters - 1
            For Each Part As String In {"VoteTitle", "VoteTitleObscure", "VotePlayerName", "VoteTeamName", "VotePlayerTotal"}
                Dim PartTextBlock As TextBlock = GridVotes.FindName("TextBlock" & Row & Part)
                PartTextBlock.Visibility = Visibility.Hidden
                ' The mask's text is kept; only its visibility is reset.
                If Part <> "VoteTitleObscure" Then PartTextBlock.Text = ""
            Next
            For Each Part As String In {"VotePlayerPicture", "VoteClubLogo"}
                Dim PartImage As Image = GridVotes.FindName("Image" & Row & Part)
                PartImage.Source = Nothing
                PartImage.Visibility = Visibility.Hidden
            Next
            ' Drops a blocker animation still holding the row covered.
            CType(GridVotes.FindName("Border" & Row & "VoteBlocker"), Border).BeginAnimation(FrameworkElement.WidthProperty, Nothing)
        Next
        ' The picture column collapses until ShowVote reveals a row with a picture. A count of 0
        ' puts the continue handler at its first reveal step, and an empty name bolds no
        ' leaderboard line.
        ColumnDefinitionGridVotesPlayerImage.Width = New GridLength(0)
        CurrentVoteVisible = 0
        HighlightLeaderboardItem("")
    End Sub


    ''' <summary>
    ''' Sorts Leaderboard (most votes first, ties by name) and shows its top 5. With KeepShownVotes
    ''' False it is first worked out again from the vote file up to the match before the current one,
    ''' which drops the votes shown since.
    ''' </summary>
    Private Sub UpdateLeaderboard(KeepShownVotes As Boolean)
        If Not KeepShownVotes Then Leaderboard = Votes.CalculateLeaderboard(True, True, CurrentRound - 1, CurrentMatch - 1)
        ' LINQ ordering is stable, so after sorting by name and then by votes, players with equal
        ' votes keep name order. Example: A 8, B 8, C 10 gives C, A, B. The result goes into a new
        ' dictionary, whose Keys are then read by position.
        Leaderboard = Leaderboard.OrderBy(Function(Player) Player.Key).OrderByDescending(Function(Player) Player.Value).ToDictionary(Function(Player) Player.Key, Function(Player) Player.Value)
        ' While the totals are hidden the top 5 stays empty (see ToggleVoteTotalsVisibility).
        If VoteTotalsHidden Then Exit Sub

        Dim HasPicture As Boolean = False
        For Position As Integer = 1 To 5
            Dim TeamTextBlock As TextBlock = FindName("TextBlockLeaderboardTeamName" & Position)
            Dim ClubLogo As Image = FindName("ImageLeaderboardClubLogo" & Position)
            Dim PlayerPicture As Image = FindName("ImageLeaderboardPlayerPicture" & Position)
            Dim PlayerName As String = ""
            ' Slots beyond the number of players get an empty name, and their total is left blank
            ' rather than looked up, since "" is not a key.
            If Leaderboard.Count >= Position Then PlayerName = Leaderboard.Keys(Position - 1)
            Dim TeamName As String = If(PlayerTeamList.ContainsKey(PlayerName), PlayerTeamList(PlayerName), "")

            CType(FindName("TextBlockLeaderboardPlayerName" & Position), TextBlock).Text = PlayerName
            CType(FindName("TextBlockLeaderboardPlayerTotal" & Position), TextBlock).Text = If(PlayerName = "", "", Leaderboard(PlayerName).ToString)
            TeamTextBlock.Text = TeamName
            ClubLogo.Source = Nothing
            PlayerPicture.Source = Nothing
            ' Both image sources are reset first so a slot never keeps the previous player's
            ' picture. With a club logo, the team text is cleared so only the logo shows.
            If Controller.Preferences.ClubLogoLeaderboards And ClubLogoImageList.ContainsKey(TeamName) Then
                ClubLogo.Source = ConvertImageURLToImage(ClubLogoImageList(TeamName), 100)
                TeamTextBlock.Text = ""
            End If
            If Controller.Preferences.PlayerImagesLeaderboards And PlayerImageList.ContainsKey(PlayerName) Then
                PlayerPicture.Source = ConvertImageURLToImage(PlayerImageList(PlayerName), 100)
                HasPicture = True
            End If
        Next
        ' The picture column is 0.2 star if any of the five slots has a picture, and zero
        ' otherwise.
        ColumnDefinitionLeaderboardPlayerImage.Width = New GridLength(If(HasPicture, 0.2, 0), GridUnitType.Star)
    End Sub


    ''' <summary>
    ''' Shows the player's line of the top 5 leaderboard in bold and the other lines in normal weight.
    ''' </summary>
    Private Sub HighlightLeaderboardItem(PlayerName As String)
        For Position As Integer = 1 To 5
            Dim NameTextBlock As TextBlock = FindName("TextBlockLeaderboardPlayerName" & Position)
            ' An empty name bolds nothing; without that test, empty slots, whose text is "", would
            ' match. A player outside the top 5 also leaves every line normal.
            NameTextBlock.FontWeight = If(PlayerName <> "" And NameTextBlock.Text = PlayerName, FontWeights.Bold, FontWeights.Normal)
            CType(FindName("TextBlockLeaderboardPlayerTotal" & Position), TextBlock).FontWeight = NameTextBlock.FontWeight
        Next
    End Sub


    ''' <summary>
    ''' Shows the final results (FinalResults, without ineligible players) over the presentation. Key
    ''' presses wait for TimerPauseOnFinalResults before they move the results on.
    ''' </summary>
    Private Sub LoadResultsScreen()
        ' Backgrounds are listed per schedule entry, and a missing entry or empty list gives "".
        ' Example: 3 images with CurrentBackgroundIndex 0 give (0 + 3 - 1) Mod 3 = 2, the last
        ' image. Adding Count before subtracting keeps the index from going negative.
        Dim Backgrounds As List(Of String) = If(BackgroundImageLocationList.Count > ScheduleIndex, BackgroundImageLocationList(ScheduleIndex), New List(Of String))
        ' UpdateBackgroundImage has already moved CurrentBackgroundIndex past the image on show.
        Dim BackgroundImage As String = If(Backgrounds.Count > 0, Backgrounds((CurrentBackgroundIndex + Backgrounds.Count - 1) Mod Backgrounds.Count), "")

        ' The results screen gets the leaderboard with ineligible players removed. The full
        ' leaderboard button still works from the whole Leaderboard.
        FinalResultsScreenObject = New FinalResults(PresentationTitle, Schedule(ScheduleIndex)("VoteFileName"), Votes.StripIneligiblePlayers(Leaderboard), PlayerImageList, PlayerTeamList, ClubLogoImageList, BackgroundImage)
        ContentControlFinalResults.Content = FinalResultsScreenObject
        DockPanelFinalResults.Visibility = Visibility.Visible
        FinalResultsScreenActive = True

        ' When the results have no screens at all, the button offers the next presentation only if
        ' another entry follows in Schedule.
        If FinalResultsScreenObject.FinalResultsComplete Then
            ButtonFinalResultsContinue.Content = "Next Presentation"
            ButtonFinalResultsContinue.Visibility = If(Schedule.Count > ScheduleIndex + 1, Visibility.Visible, Visibility.Hidden)
        Else
            ButtonFinalResultsContinue.Content = "Next Results Slide"
            ButtonFinalResultsContinue.Visibility = Visibility.Visible
        End If
        If Not ButtonsHidden Then ViewboxFinalResultsButtons.Visibility = Visibility.Visible
        ' While this timer runs, the continue handler neither leaves for the next presentation nor
        ' offers to close.
        TimerPauseOnFinalResults.Start()
    End Sub


    ''' <summary>
    ''' Returns the items in a random order as a new list, leaving the caller's list as it is. A Count
    ''' of -1 keeps every item; otherwise only the first Count are returned.
    ''' </summary>
    Private Function RandomiseArray(Items As List(Of String), Count As Integer) As List(Of String)
        Dim Generator As New Random
        ' Each item gets a random sort key from one Random, and ToList builds a new list, so Items
        ' is untouched. Example: 5 items with Count 3 run RemoveRange(3, 2) and keep three. Count
        ' 0 returns an empty list, and a Count beyond the list size, or any negative value, keeps
        ' every item.
        Dim Shuffled As List(Of String) = Items.OrderBy(Function(Item) Generator.Next()).ToList()
        If Count > -1 And Count < Shuffled.Count Then Shuffled.RemoveRange(Count, Shuffled.Count - Count)
        Return Shuffled
    End Function


    ''' <summary>
    ''' Vote reveal timer: each tick reveals the next line of the current match until all are shown.
    ''' </summary>
    Private Sub TimerTick_Changed(sender As Object, e As EventArgs)
        If CurrentVoteVisible < CurrentVoteGetters Then
            RevealVoteLine()
        Else
            Timer.Stop()
        End If
    End Sub


    ''' <summary>
    ''' Opens the full leaderboard of the votes shown so far over the presentation, or closes it when
    ''' it is open. A disabled button (ButtonFullLeaderboard during the final results) only closes it.
    ''' </summary>
    Private Sub ButtonFullLeaderboard_Click(sender As Object, e As RoutedEventArgs) Handles ButtonFullLeaderboard.Click, ButtonFinalResultsFullLeaderboard.Click, HyperlinkCloseFullLeaderboard.Click
        Try
            If AutoRunActive And CalledByButton Then
                DisableAutoRun()
            End If
            If FullLeaderboardActive Then
                ' Closing clears the content, so the next open builds a fresh FullLeaderboard2
                ' from the current Leaderboard.
                DockPanelFullLeaderboard.Visibility = Visibility.Collapsed
                ViewboxCloseFullLeaderboard.Visibility = Visibility.Collapsed
                ContentControlFullLeaderboard.Content = Nothing
                FullLeaderboardActive = False
            ElseIf sender.IsEnabled Then
                ' Ineligible players are hidden only on the results screen, and only when
                ' FinalResultsHideIneligibleOnFullLeaderboard is set. Otherwise the board still
                ' receives the ineligible list with hiding off.
                FullLeaderboardContent = New FullLeaderboard2(Leaderboard, PlayerTeamList, ClubLogoImageList, Votes.GetIneligiblePlayersList(), Controller.Preferences.FinalResultsHideIneligibleOnFullLeaderboard AndAlso FinalResultsScreenActive, True)
                ContentControlFullLeaderboard.Content = FullLeaderboardContent
                DockPanelFullLeaderboard.Visibility = Visibility.Visible
                ' With animations the panel (docked to the bottom) slides up over the votes.
                If Controller.Preferences.UseAnimations Then Controller.AnimateControl(DockPanelFullLeaderboard, FrameworkElement.HeightProperty, 300, 0, GridWrapper.ActualHeight - RowDefinitionHeader.ActualHeight)
                FullLeaderboardActive = True
                ' With buttons hidden, the leaderboard's own buttons are hidden too. The close
                ' link is shown only outside the results screen.
                If ButtonsHidden Then
                    FullLeaderboardContent.HideButtons()
                ElseIf Not FinalResultsScreenActive Then
                    ViewboxCloseFullLeaderboard.Visibility = Visibility.Visible
                End If
            Else
                ' A disabled sender with the board closed leaves before the event, so
                ' FullLeaderboardDisplayed fires only when the board opens or closes.
                Exit Sub
            End If
            RaiseEvent FullLeaderboardDisplayed(Me, New EventArgs)
        Catch ex As Exception
            Controller.LogEvent("VoteCount - ButtonFullLeaderboard", ex)
            MessageBox.Show("Error: " + ex.Message, "Error")
        End Try
    End Sub

End Class
