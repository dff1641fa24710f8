' Drives the vote-count window's navigation: moving between scheduled presentations, rounds and
' matches, and revealing one vote line per Continue press. The Continue handler is the central
' state machine. It reads CurrentVoteVisible against CurrentVoteGetters to decide whether to
' reveal another line, advance to the next match or round, open the final-results screens, or move
' on to the next scheduled presentation. A reveal either goes straight to ShowVote or first widens
' a blocker border and starts TimerVoteAnimate, and VoteBlockerClose later finishes it. ShowVote
' adds the revealed player's votes for the current match into Leaderboard and raises
' VoteDisplayed. Navigation buttons are often triggered in code by raising their Click event, so
' the same IsEnabled and auto-run checks apply to those calls too.
Imports Newtonsoft.Json.Linq
Imports System.Data.SQLite
Imports System.Windows
Imports System.Windows.Controls

Partial Public Class VoteCount
    Inherits System.Windows.Window

    Private Sub VoteCount_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Auto-run starts only if the preference asks for it, it is not already running, and
        ' either no custom slide is showing or custom slides are set not to pause it. VB's And/Or
        ' evaluate every operand.
        If Controller.Preferences.AutoRunStartOnLoad = True And AutoRunActive = False And (CustomSlideActive = False Or Controller.Preferences.AutoRunPauseOnCustomSlide = False) Then EnableAutoRun(False, False)
    End Sub
    ''' <summary>
    ''' Items are appended without clearing the list, so each call adds every title again. Combo box
    ''' positions line up with Schedule positions only when the list started empty, and the
    ''' selection handler relies on that alignment.
    ''' </summary>
    Private Sub UpdateScheduleList()
        Try
            For Each ScheduleEntry As Dictionary(Of String, String) In Schedule
                ComboBoxPresentationTitle.Items.Add(ScheduleEntry("PresentationTitle"))
            Next
        Catch ex As Exception
            Controller.LogEvent("VoteCount - UpdateScheduleList", ex.Message)
            MessageBox.Show("Error: " & ex.Message)
        End Try
    End Sub
    Private Sub ComboBoxPresentationTitle_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles ComboBoxPresentationTitle.SelectionChanged
        Try
            ' Selections are ignored until CurrentlyInitialised is True. After that, a selection
            ' clears the vote lines and loads the chosen schedule entry as the current
            ' presentation.
            If CurrentlyInitialised = True Then
                ClearVoteNames()
                ' The selected combo index is used directly as the Schedule index, so a title at
                ' position 2 loads Schedule(2). An index with no entry throws and is reported by
                ' the Catch.
                ScheduleIndex = ComboBoxPresentationTitle.SelectedIndex
                PresentationTitle = Schedule(ScheduleIndex)("PresentationTitle")
                TextBlockPresentationTitle.Text = PresentationTitle
                Title = PresentationTitle & " Presentation"
                InitialisePresentation()
                RaiseEvent NewScheduledPresentationLoaded(Me, New EventArgs)
            End If
        Catch ex As Exception
            Controller.LogEvent("VoteCount - ComboBoxPresentationTitle_SelectionChanged", ex.Message)
            MessageBox.Show("Error: " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' IsFull records the mode so other code can read it without inspecting the window properties.
    ''' </summary>
    Public Sub SetFullScreen(SetFull As Boolean)
        If SetFull = True Then
            ' Removing the border before maximising lets the maximised window fill the screen
            ' without a title bar. Topmost keeps it above other windows.
            Me.WindowStyle = WindowStyle.None
            Me.WindowState = WindowState.Maximized
            Me.Topmost = True
            IsFull = True
        Else
            ' Restoring reverses the full-screen steps: it drops Topmost, then returns to a
            ' normal-sized window with a standard border.
            Me.Topmost = False
            Me.WindowState = WindowState.Normal
            Me.WindowStyle = WindowStyle.SingleBorderWindow
            IsFull = False
        End If

    End Sub
    ''' <summary>
    ''' The integer From/To values widen to Double for the animation. BeginAnimation replaces any
    ''' animation already running on that property, and the property keeps the final value once the
    ''' animation ends.
    ''' </summary>
    Private Sub AnimateControl(ControltoAnimate As UIElement, ControlProperty As DependencyProperty, Milliseconds As Integer, FromValue As Integer, ToValue As Integer)
        Dim DoubleAnimation As New Media.Animation.DoubleAnimation With {.From = FromValue, .To = ToValue, .Duration = New Duration(TimeSpan.FromMilliseconds(Milliseconds))}
        ControltoAnimate.BeginAnimation(ControlProperty, DoubleAnimation)
    End Sub
    ''' <summary>
    ''' Widens the blocker border of the given line from 10 to the space left beside the title
    ''' column. For example, a 1000-wide grid with a 200-wide title column gives 1000 - 200 - 30 =
    ''' 770, over 100 ms.
    ''' </summary>
    Private Sub VoteBlockerOpen(RevealIndex As Integer)
        Controller.AnimateControl(GridVotes.FindName("Border" & RevealIndex & "VoteBlocker"), WidthProperty, 100, 10, GridVotes.ActualWidth - StackPanel0VoteTitle.ActualWidth - 30)
    End Sub
    ''' <summary>
    ''' ShowVote runs first and moves CurrentRevealIndex one step in the reveal direction, so the
    ''' index is stepped back to reach the border that was just opened. Revealing from the top with
    ''' index 2 opens Border2; ShowVote makes the index 3, and 3 - 1 closes Border2 again.
    ''' </summary>
    Private Sub VoteBlockerClose()
        ShowVote(CurrentRevealIndex)
        If RevealFromTop = True Then
            Controller.AnimateControl(GridVotes.FindName("Border" & CurrentRevealIndex - 1 & "VoteBlocker"), WidthProperty, 100, GridVotes.ActualWidth - StackPanel0VoteTitle.ActualWidth - 30, 10)
        Else
            Controller.AnimateControl(GridVotes.FindName("Border" & CurrentRevealIndex + 1 & "VoteBlocker"), WidthProperty, 100, GridVotes.ActualWidth - StackPanel0VoteTitle.ActualWidth - 30, 10)
        End If
        ' Stopping the timer keeps this close step from repeating for the same line.
        TimerVoteAnimate.Stop()
    End Sub
    ''' <summary>
    ''' With animations on, the reveal is split: the blocker opens now, and the vote is shown when
    ''' VoteBlockerClose runs. The index and CurrentVoteVisible only advance at that later point.
    ''' </summary>
    Private Sub RevealVoteLine()
        If Controller.Preferences.UseAnimations = True Then
            VoteBlockerOpen(CurrentRevealIndex)
            TimerVoteAnimate.Start()
        Else
            ShowVote(CurrentRevealIndex)
        End If
    End Sub
    ''' <summary>
    ''' Controls are found by name from the line index, e.g. index 4 gives
    ''' "TextBlock4VotePlayerName". A missing control leaves Nothing and the next member access
    ''' throws.
    ''' </summary>
    Private Sub ShowVote(RevealIndex As Integer)
        'Reveal the next vote
        Dim TextBlockVoteTitle As TextBlock = GridVotes.FindName("TextBlock" & RevealIndex & "VoteTitle")
        Dim TextBlockVoteTitleObscure As TextBlock = GridVotes.FindName("TextBlock" & RevealIndex & "VoteTitleObscure")
        Dim TextBlockPlayerName As TextBlock = GridVotes.FindName("TextBlock" & RevealIndex & "VotePlayerName")
        Dim TextBlockPlayerVoteTotal As TextBlock = GridVotes.FindName("TextBlock" & RevealIndex & "VotePlayerTotal")
        Dim TextBlockTeamName As TextBlock = GridVotes.FindName("TextBlock" & RevealIndex & "VoteTeamName")
        Dim ImagePlayerImage As Image = GridVotes.FindName("Image" & RevealIndex & "VotePlayerPicture")
        Dim ImageTeamLogo As Image = GridVotes.FindName("Image" & RevealIndex & "VoteClubLogo")
        TextBlockPlayerName.Visibility = Visibility.Visible
        TextBlockPlayerVoteTotal.Visibility = Visibility.Visible
        If Not ImagePlayerImage.Source Is Nothing Then
            ' The player-image column is given a quarter-star width only when this line has a
            ' picture; otherwise its width is left as it was.
            ColumnDefinitionGridVotesPlayerImage.Width = New GridLength(0.25, GridUnitType.Star)
            ImagePlayerImage.Visibility = Visibility.Visible
        End If
        If Votes.HasTeams = True Then
            ' When votes have teams, the club logo is shown if one is loaded; otherwise the team
            ' name text is shown.
            If Not ImageTeamLogo.Source Is Nothing Then ImageTeamLogo.Visibility = Visibility.Visible Else TextBlockTeamName.Visibility = Visibility.Visible
        End If
        ' "Hide" keeps the title invisible until now and fades it in. "Obscure" swaps the
        ' placeholder text for the real title without a fade. Any other value leaves both as they
        ' were.
        If Controller.Preferences.VotesBeforeReveal = "Hide" Then
            TextBlockVoteTitle.Visibility = Visibility.Visible
            AnimateControl(TextBlockVoteTitle, OpacityProperty, 200, 0, 1)
        ElseIf Controller.Preferences.VotesBeforeReveal = "Obscure" Then
            TextBlockVoteTitleObscure.Visibility = Visibility.Collapsed
            TextBlockVoteTitle.Visibility = Visibility.Visible
        End If
        ' Every field fades from 0 to 1 over 200 ms, including ones that stay collapsed; the fade
        ' has no visible effect on those.
        AnimateControl(TextBlockPlayerName, OpacityProperty, 200, 0, 1)
        AnimateControl(TextBlockPlayerVoteTotal, OpacityProperty, 200, 0, 1)
        AnimateControl(TextBlockTeamName, OpacityProperty, 200, 0, 1)
        AnimateControl(ImagePlayerImage, OpacityProperty, 200, 0, 1)
        AnimateControl(ImageTeamLogo, OpacityProperty, 200, 0, 1)
        ' The reveal direction decides which way the index moves: up from the top, or down from
        ' the bottom. CurrentVoteVisible always counts up and is what the Continue handler's
        ' Select Case compares against.
        If RevealFromTop = True Then CurrentRevealIndex += 1 Else CurrentRevealIndex -= 1
        CurrentVoteVisible += 1
        ' Zero-vote entries are skipped, so a player with no votes is never added to Leaderboard.
        ' Otherwise this match's votes are added to an existing total or start a new one; for
        ' example, a total of 5 plus 3 here gives 8.
        If CurrentMatchVotes(TextBlockPlayerName.Text) <> 0 Then
            If Leaderboard.ContainsKey(TextBlockPlayerName.Text) Then
                Leaderboard(TextBlockPlayerName.Text) += CurrentMatchVotes(TextBlockPlayerName.Text)
            Else
                Leaderboard.Add(TextBlockPlayerName.Text, CurrentMatchVotes(TextBlockPlayerName.Text))
            End If
        End If

        UpdateLeaderboard(True)
        HighlightLeaderboardItem(TextBlockPlayerName.Text)

        RaiseEvent VoteDisplayed(Me, New EventArgs)
    End Sub
    Private Sub ButtonContinuePresentation_Click(sender As Object, e As RoutedEventArgs) Handles ButtonContinuePresentation.Click, ButtonFinalResultsContinue.Click
        'Shows the next vote point on the page.
        Try
            ' A press made by the user turns auto-run off. The check uses CalledByButton, so a
            ' click raised in code does not turn it off unless that flag is set.
            If AutoRunActive = True And CalledByButton = True Then DisableAutoRun()
            If ButtonContinuePresentation.IsEnabled = True Then
                ' While the full leaderboard or the final-results screens are showing, Continue
                ' works through those screens instead of vote lines.
                If FullLeaderboardActive = True Or FinalResultsScreenActive = True Then
                    Dim LastScreen As Boolean = False
                    If FinalResultsScreenActive = True Then
                        If FinalResultsScreenObject.FinalResultsComplete = True Then LastScreen = True
                    End If
                    ' On the full leaderboard, the leaderboard button's Click is raised; the
                    ' final-results branch is used only when its last screen has already been
                    ' reached.
                    If FullLeaderboardActive = True And LastScreen = False Then
                        ButtonFullLeaderboard.RaiseEvent(New RoutedEventArgs(Primitives.ButtonBase.ClickEvent))
                    ElseIf FinalResultsScreenActive = True Then
                        ButtonFinalResultsContinue.IsEnabled = True
                        ButtonFinalResultsPrevious.IsEnabled = True
                        ' Each press loads the next results screen. After loading, the labels say
                        ' whether another results screen, another presentation, or the closing
                        ' prompt comes next. On the last presentation the final-results Continue
                        ' button is disabled.
                        If FinalResultsScreenObject.FinalResultsComplete = False Then
                            FinalResultsScreenObject.LoadNextScreen()
                            If FinalResultsScreenObject.FinalResultsComplete = True Then
                                If Schedule.Count > ScheduleIndex + 1 Then
                                    TextBlockContinuePresentationText.Text = "Continue" & Environment.NewLine & "(Next Presentation)"
                                    ButtonFinalResultsContinue.Content = "Next Presentation"
                                Else
                                    TextBlockContinuePresentationText.Text = "Close Presentation"
                                    ButtonFinalResultsContinue.IsEnabled = False
                                End If
                            Else
                                TextBlockContinuePresentationText.Text = "Continue" & Environment.NewLine & "(Next Results Screen)"
                                ButtonFinalResultsContinue.Content = "Next Slide"
                            End If
                            RaiseEvent FinalResultsDisplayed(Me, New EventArgs)
                        Else
                            ' Once the results are complete, the next presentation loads only
                            ' while TimerPauseOnFinalResults is not running. On the last schedule
                            ' entry the user is asked whether to close.
                            If Schedule.Count > ScheduleIndex + 1 And TimerPauseOnFinalResults.IsEnabled = False Then
                                MoveToNextScheduledPresentation()
                            ElseIf Schedule.Count = ScheduleIndex + 1 Then
                                If TimerPauseOnFinalResults.IsEnabled = False Then
                                    If AutoRunActive = True Then DisableAutoRun()
                                    If MessageBox.Show("Close Presentation?", "Presentation Ended", MessageBoxButton.YesNo) = MessageBoxResult.Yes Then
                                        Close()
                                    End If
                                End If
                            End If
                        End If
                    End If
                ElseIf RoundNames.Contains(TextBoxRound.Text) Then
                    ' A custom slide with hidden content uses up one press to show that content,
                    ' and no vote line is revealed on that press.
                    Dim SlideContentShown As Boolean = False
                    If CustomSlideActive = True Then
                        If CurrentCustomSlideObject.IsSlideContentHidden = True Then
                            CurrentCustomSlideObject.ShowSlide()
                            SlideContentShown = True
                            RaiseEvent HiddenSlideContentShown(Me, New EventArgs)
                        End If
                    End If
                    If SlideContentShown = False Then
                        ' The button is disabled while the step runs and enabled again afterwards,
                        ' so a press that arrives during the step fails the IsEnabled check.
                        ButtonContinuePresentation.IsEnabled = False
                        ' Case -1 is checked first, so it wins even when CurrentVoteGetters is 0
                        ' and -1 would also equal CurrentVoteGetters - 1. For example, with 3 vote
                        ' getters: values 0 and 1 reveal a line with "(Next Vote)", 2 reveals the
                        ' last line and names the next step, and 3 advances.
                        Select Case CurrentVoteVisible
                            Case -1
                                ' In carousel auto-run, the last match wraps back to match 0 of
                                ' the same round instead of moving on to the next round.
                                If AutoRunCarousel = True And CurrentMatch = MatchesInAllRounds(CurrentRound) - 1 Then
                                    CurrentMatch = 0
                                    UpdateLeaderboard(False)
                                    LoadCurrentMatchVotes()
                                ElseIf CurrentMatch < MatchesInAllRounds(CurrentRound) - 1 Then
                                    TextBlockContinuePresentationText.Text = "Continue" & Environment.NewLine & "(Next Vote)"
                                    ButtonNextMatch.RaiseEvent(New RoutedEventArgs(Primitives.ButtonBase.ClickEvent))
                                ElseIf CurrentRound < Votes.GetTotalRounds() Then
                                    TextBlockContinuePresentationText.Text = "Continue" & Environment.NewLine & "(Next Vote)"
                                    ButtonNextRound.RaiseEvent(New RoutedEventArgs(Primitives.ButtonBase.ClickEvent))
                                ElseIf Leaderboard.Count > 0 And Controller.Preferences.FinalResultsPlayersToShow <> -1 Then
                                    ButtonFullLeaderboard.IsEnabled = False
                                    LoadResultsScreen()
                                    If FinalResultsScreenObject.FinalResultsComplete = True Then
                                        If Schedule.Count > ScheduleIndex + 1 Then
                                            TextBlockContinuePresentationText.Text = "Continue" & Environment.NewLine & "(Next Presentation)"
                                        Else
                                            TextBlockContinuePresentationText.Text = "Close Presentation"
                                        End If
                                    Else
                                        TextBlockContinuePresentationText.Text = "Continue" & Environment.NewLine & "(Next Results Screen)"
                                    End If
                                    RaiseEvent FinalResultsDisplayed(Me, New EventArgs)
                                Else
                                    If Schedule.Count > ScheduleIndex + 1 Then
                                        MoveToNextScheduledPresentation()
                                    Else
                                        If AutoRunActive = True Then DisableAutoRun()
                                        If MessageBox.Show("Close Presentation?", "Presentation Ended", MessageBoxButton.YesNo) = MessageBoxResult.Yes Then
                                            Close()
                                        End If
                                    End If
                                End If
                            Case Is < (CurrentVoteGetters - 1)
                                RevealVoteLine()
                                TextBlockContinuePresentationText.Text = "Continue" & Environment.NewLine & "(Next Vote)"
                            Case (CurrentVoteGetters - 1)
                                RevealVoteLine()
                                ' After the last line is revealed, the label announces whatever
                                ' the next press will do, using the same match, round and final
                                ' order as the advance branches.
                                If CurrentMatch < MatchesInAllRounds(CurrentRound) - 1 Then
                                    TextBlockContinuePresentationText.Text = "Continue" & Environment.NewLine & "(Next Match)"
                                ElseIf CurrentRound < Votes.GetTotalRounds() Then
                                    TextBlockContinuePresentationText.Text = "Continue" & Environment.NewLine & "(Next Round)"
                                Else
                                    TextBlockContinuePresentationText.Text = "Continue" & Environment.NewLine & "(End of Votes." & Environment.NewLine & "Show Final Results)"
                                End If
                            ' All lines are visible, so this press advances. It follows the same
                            ' order as Case -1, but it does not disable the full-leaderboard
                            ' button before showing the results.
                            Case CurrentVoteGetters
                                If AutoRunCarousel = True And CurrentMatch = MatchesInAllRounds(CurrentRound) - 1 Then
                                    CurrentMatch = 0
                                    UpdateLeaderboard(False)
                                    LoadCurrentMatchVotes()
                                ElseIf CurrentMatch < MatchesInAllRounds(CurrentRound) - 1 Then
                                    TextBlockContinuePresentationText.Text = "Continue" & Environment.NewLine & "(Next Vote)"
                                    ButtonNextMatch.RaiseEvent(New RoutedEventArgs(Primitives.ButtonBase.ClickEvent))
                                ElseIf CurrentRound < Votes.GetTotalRounds Then
                                    TextBlockContinuePresentationText.Text = "Continue" & Environment.NewLine & "(Next Vote)"
                                    ButtonNextRound.RaiseEvent(New RoutedEventArgs(Primitives.ButtonBase.ClickEvent))
                                ElseIf Leaderboard.Count > 0 And Controller.Preferences.FinalResultsPlayersToShow <> -1 Then
                                    LoadResultsScreen()
                                    If FinalResultsScreenObject.FinalResultsComplete = True Then
                                        If Schedule.Count > ScheduleIndex + 1 Then
                                            TextBlockContinuePresentationText.Text = "Continue" & Environment.NewLine & "(Next Presentation)"
                                        Else
                                            TextBlockContinuePresentationText.Text = "Close Presentation"
                                        End If
                                    Else
                                        TextBlockContinuePresentationText.Text = "Continue" & Environment.NewLine & "(Next Results Screen)"
                                    End If
                                    RaiseEvent FinalResultsDisplayed(Me, New EventArgs)
                                Else
                                    If Schedule.Count > ScheduleIndex + 1 Then
                                        MoveToNextScheduledPresentation()
                                    Else
                                        If AutoRunActive = True Then DisableAutoRun()
                                        If MessageBox.Show("Close Presentation?", "Presentation Ended", MessageBoxButton.YesNo) = MessageBoxResult.Yes Then
                                            Close()
                                        End If
                                    End If
                                End If
                        End Select
                        TextBoxRound.Focusable = False
                        ButtonContinuePresentation.IsEnabled = True
                    End If
                Else
                    ' A round number missing from RoundNames is logged and skipped by trying the
                    ' next round.
                    Controller.LogEvent("VoteCount - ButtonContinuePresentation", "Round " & CurrentRound & " not found")
                    TextBlockContinuePresentationText.Text = "Continue" & Environment.NewLine & "(Next Vote)"
                    ButtonNextRound.RaiseEvent(New RoutedEventArgs(Primitives.ButtonBase.ClickEvent))
                End If
            End If
        Catch ex As Exception
            Controller.LogEvent("VoteCount - ButtonContinuePresentation", ex)
            MessageBox.Show("Error: " & ex.Message, "Error")
            ' After an error the button is enabled again so the presentation can continue.
            ButtonContinuePresentation.IsEnabled = True
        End Try
    End Sub
    ''' <summary>
    ''' Going back always leaves at least one later screen, so the labels return to "Next Results
    ''' Screen" and Continue is enabled again.
    ''' </summary>
    Private Sub ButtonFinalResultsPrevious_Click(sender As Object, e As RoutedEventArgs) Handles ButtonFinalResultsPrevious.Click
        FinalResultsScreenObject.LoadPreviousScreen()
        TextBlockContinuePresentationText.Text = "Continue" & Environment.NewLine & "(Next Results Screen)"
        ButtonFinalResultsContinue.Content = "Next Slide"
        ButtonFinalResultsContinue.IsEnabled = True
    End Sub
    Private Sub ButtonPreviousRound_Click(sender As Object, e As RoutedEventArgs) Handles ButtonPreviousRound.Click
        Try
            If AutoRunActive = True And CalledByButton = True Then DisableAutoRun()
            If ButtonPreviousRound.IsEnabled = True Then
                ' TextBoxRound.Text is converted to a number late-bound. For example, "3" - 1
                ' gives 2, and "2" must be in RoundNames before the round changes.
                If CurrentRound > 1 And RoundNames.Contains((TextBoxRound.Text - 1).ToString) Then
                    ClearVoteNames()
                    TextBoxRound.Text -= 1
                    UpdateSponsorImages()
                    UpdateBackgroundImage()
                    ' The auto-hide check compares the preference with CurrentRound after the
                    ' round text has changed.
                    If Controller.Preferences.AutoHideTotalsRound = CurrentRound Then ToggleVoteTotalsVisibility("Hide")
                End If
            End If
        Catch ex As Exception
            Controller.LogEvent("VoteCount - ButtonPreviousRound", ex)
            MessageBox.Show("Error: " & ex.Message, "Error")
        End Try
    End Sub
    Private Sub ButtonNextRound_Click(sender As Object, e As RoutedEventArgs) Handles ButtonNextRound.Click
        Try
            If AutoRunActive = True And CalledByButton = True Then DisableAutoRun()
            If ButtonNextRound.IsEnabled = True Then
                ' Moves forward only when the current round is below the total and the next number
                ' exists in RoundNames; otherwise the press does nothing.
                If CurrentRound < Votes.GetTotalRounds() And RoundNames.Contains((TextBoxRound.Text + 1).ToString) Then
                    ClearVoteNames()
                    TextBoxRound.Text += 1
                    UpdateSponsorImages()
                    UpdateBackgroundImage()
                    If Controller.Preferences.AutoHideTotalsRound = CurrentRound Then ToggleVoteTotalsVisibility("Hide")
                End If
            End If
        Catch ex As Exception
            Controller.LogEvent("VoteCount - ButtonNextRound", ex)
            MessageBox.Show("Error: " & ex.Message, "Error")
        End Try
    End Sub
    Private Sub ButtonPreviousMatch_Click(sender As Object, e As RoutedEventArgs) Handles ButtonPreviousMatch.Click
        Try
            If AutoRunActive = True And CalledByButton = True Then DisableAutoRun()
            If ButtonPreviousMatch.IsEnabled = True Then
                ' Every match change follows the same order: clear the vote lines, set
                ' CurrentMatch, rebuild the leaderboard without animation, then load that match's
                ' votes.
                If CurrentMatch > 0 And RoundNames.Contains(TextBoxRound.Text) Then
                    ClearVoteNames()
                    CurrentMatch -= 1
                    UpdateLeaderboard(False)
                    LoadCurrentMatchVotes()
                End If
            End If
        Catch ex As Exception
            Controller.LogEvent("VoteCount - ButtonPreviousMatch", ex)
            MessageBox.Show("Error: " & ex.Message, "Error")
        End Try
    End Sub
    Private Sub ButtonNextMatch_Click(sender As Object, e As RoutedEventArgs) Handles ButtonNextMatch.Click
        Try
            If AutoRunActive = True And CalledByButton = True Then DisableAutoRun()
            If ButtonNextMatch.IsEnabled = True Then
                ' The last match has index MatchesInAllRounds(CurrentRound) - 1, so 5 matches
                ' allow moving forward up to index 4.
                If CurrentMatch < MatchesInAllRounds(CurrentRound) - 1 And RoundNames.Contains(TextBoxRound.Text) Then
                    ClearVoteNames()
                    CurrentMatch += 1
                    UpdateLeaderboard(False)
                    LoadCurrentMatchVotes()
                End If
            End If
        Catch ex As Exception
            Controller.LogEvent("VoteCount - ButtonNextMatch", ex)
            MessageBox.Show("Error: " & ex.Message, "Error")
        End Try
    End Sub
    ''' <summary>
    ''' Repeats the match-change sequence without changing CurrentMatch, so the current match starts
    ''' again with no lines revealed.
    ''' </summary>
    Private Sub ReloadCurrentMatch()
        Try
            If AutoRunActive = True And CalledByButton = True Then DisableAutoRun()
            ClearVoteNames()
            UpdateLeaderboard(False)
            LoadCurrentMatchVotes()
        Catch ex As Exception
            Controller.LogEvent("VoteCount - ReloadCurrentMatch", ex)
            MessageBox.Show("Error: " & ex.Message, "Error")
        End Try
    End Sub

    Private Sub ImageMatchMarker_Click(sender As Object, e As EventArgs)
        If AutoRunActive = True And CalledByButton = True Then DisableAutoRun()
        ' The match index comes from the digits in the sender's name, e.g. "ImageMatchMarker4"
        ' gives 4. A name with no digits makes CInt("") throw, and this handler has no Catch.
        CurrentMatch = CInt(Text.RegularExpressions.Regex.Replace(sender.Name, "[^\d]", ""))
        ClearVoteNames()
        UpdateLeaderboard(False)
        LoadCurrentMatchVotes()
    End Sub

    Private Sub AddHiddenVotesForMatch()
        For Each MatchName As KeyValuePair(Of String, Double) In HiddenVotesByRound(CurrentRound).Values(CurrentMatch)
            MessageBox.Show(MatchName.Key & " " & MatchName.Value)

        Next
    End Sub
End Class
