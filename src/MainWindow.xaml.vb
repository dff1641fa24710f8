Imports System.Text.RegularExpressions
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Interop
Imports System.Security.AccessControl

Partial Public Class VoteCountAnyRatio
    Inherits System.Windows.Window

#Region "Variable Declarations"

    Public CurrentMatchVotes As Dictionary(Of String, Double)

    Public CurrentCustomSlideObject As CustomSlideTemplate

    Public FinalResultsScreenObject As FinalResultsAnyRatio


    Public Event VoteDisplayed As VoteDisplayedEventHandler
    Public Event FinalResultsDisplayed As FinalResultsDisplayedEventHandler

    Public Event NewScheduledPresentationLoaded As NewScheduledPresentationLoadedEventHandler

    Public Event HiddenSlideContentShown As HiddenSlideContentShownEventHandler


#End Region

#Region "Initialise"

    Private Sub VoteCount_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Auto run starts on load only when the preference asks for it, it is not already running,
        ' and no custom slide is active that should pause it. And and Or evaluate every operand.
        If Controller.Preferences.AutoRunStartOnLoad And
            AutoRunActive = False And
            (CustomSlideActive = False Or Controller.Preferences.AutoRunPauseOnCustomSlide = False) Then EnableAutoRun(False, False)
    End Sub

    Private Sub UpdateScheduleList()
        'Sub to update the schedule list in the combobox
        Try
            ' Items are appended without clearing, so combobox indexes match Schedule indexes only
            ' when the list starts empty. SelectionChanged relies on that match.
            For Each PresentationDetails As Dictionary(Of String, String) In Schedule
                'Add each scheduled presentation into the combobox
                Me.ComboBoxPresentationTitle.Items.Add(PresentationDetails("PresentationTitle"))
            Next
        Catch ex As Exception
            Controller.LogEvent("VoteCount - UpdateScheduleList", ex.Message)
            MessageBox.Show("Error: " & ex.Message)
        End Try

    End Sub
    Private Sub ComboBoxPresentationTitle_SelectionChanged(sender As Object, e As Controls.SelectionChangedEventArgs) Handles ComboBoxPresentationTitle.SelectionChanged
        'Procedure Uses information stored in the combobox selected item, combobox selected index and main functions list of dictionaries of presentation information
        'Used to 'change' the voting round which essentially changes the display on the screen

        Try
            ' Until CurrentlyInitialised is set, selection changes are ignored and nothing
            ' reloads.
            If CurrentlyInitialised = True Then
                ClearVoteNames()
                'Update the Schedule index to the newly selected index
                ScheduleIndex = Me.ComboBoxPresentationTitle.SelectedIndex
                ' A cleared selection gives index -1, which throws here and is logged by the
                ' Catch.
                PresentationTitle = Schedule.Item(ScheduleIndex)("PresentationTitle")
                Me.TextBlockPresentationTitle.Text = PresentationTitle
                Me.Title = PresentationTitle & " Presentation"

                InitialisePresentation()

                ' This is raised after InitialisePresentation so that handlers see the new
                ' presentation's state.
                RaiseEvent NewScheduledPresentationLoaded(Me, New EventArgs)
            End If
        Catch ex As Exception
            Controller.LogEvent("VoteCount - ComboBoxPresentationTitle_SelectionChanged", ex.Message)
            MessageBox.Show("Error: " & ex.Message)

        End Try


    End Sub

    Public Sub SetFullScreen(SetFull As Boolean)
        'Sub to set the main window to/return from full screen

        If SetFull = True Then
            ' The style is cleared before maximising so the maximised window has no border or
            ' title bar. Topmost keeps it above other windows.
            Me.WindowStyle = WindowStyle.None
            Me.WindowState = WindowState.Maximized
            Me.Topmost = True
            IsFull = True
        Else
            ' Topmost is dropped first so the window is not left above others once restored.
            Me.Topmost = False
            Me.WindowState = WindowState.Normal
            Me.WindowStyle = WindowStyle.SingleBorderWindow
            IsFull = False
        End If


    End Sub

#End Region

#Region "Reveal Controls"
#Region "Animation Controls"

    ''' <summary>
    ''' The Integer values are widened to Double. BeginAnimation replaces any running animation on
    ''' the property, and by default the end value is held, so later direct sets of that property do
    ''' not show while the animation holds it.
    ''' </summary>
    Private Sub AnimateControl(ControltoAnimate As UIElement, ControlProperty As DependencyProperty, Milliseconds As Integer, FromValue As Integer, ToValue As Integer)
        'Sub to animate any control and one of its properties, from one value to another over specified milliseconds
        Dim ControlAnimation As New System.Windows.Media.Animation.DoubleAnimation
        ControlAnimation.From = FromValue
        ControlAnimation.To = ToValue
        ControlAnimation.Duration = New Duration(TimeSpan.FromMilliseconds(Milliseconds))

        ControltoAnimate.BeginAnimation(ControlProperty, ControlAnimation)


    End Sub

    ''' <summary>
    ''' The blocker grows from 10 to the grid width minus the title column, so a 1200 wide grid with
    ''' a 300 wide title gives 900. It is found by the name "Border" &amp; index &amp;
    ''' "VoteBlocker".
    ''' </summary>
    Private Sub VoteBlockerOpen(RevealIndex As Integer)
        'Sub to open up the voterow blocker
        Controller.AnimateControl(GridVotes.FindName("Border" & RevealIndex & "VoteBlocker"), FrameworkElement.WidthProperty, 100, 10, GridVotes.ActualWidth - Viewbox0VoteTitle.ActualWidth)

    End Sub

    Private Sub VoteBlockerClose()

        ' ShowVote steps CurrentRevealIndex before the blocker is closed, so the row just revealed
        ' is CurrentRevealIndex - 1 when revealing from the top and CurrentRevealIndex + 1 when
        ' revealing from the bottom.
        ShowVote(CurrentRevealIndex)
        'Reset the animation properties for either thetopdown or bottomup animation
        If RevealFromTop = True Then
            'Showing from top so reveal will be at index+1
            Controller.AnimateControl(GridVotes.FindName("Border" & CurrentRevealIndex - 1 & "VoteBlocker"), FrameworkElement.WidthProperty, 100, GridVotes.ActualWidth - Viewbox0VoteTitle.ActualWidth, 10)
        Else
            'Showing from bottom so next reveal will be at index-1
            Controller.AnimateControl(GridVotes.FindName("Border" & CurrentRevealIndex + 1 & "VoteBlocker"), FrameworkElement.WidthProperty, 100, GridVotes.ActualWidth - Viewbox0VoteTitle.ActualWidth, 10)
        End If
        ' Stopping the timer here keeps it from running again until RevealVoteLine starts it for
        ' the next line.
        TimerVoteAnimate.Stop()


    End Sub
    Private Sub RevealVoteLine()

        ' With animations on, ShowVote is not called here, so the index step, the visible count
        ' and the leaderboard update all wait until VoteBlockerClose runs.
        If Controller.Preferences.UseAnimations = True Then
            'Sub to reveal the next vote in the line, either from the top or bottom
            'Close down the vote blocker for the current reveal index
            VoteBlockerOpen(CurrentRevealIndex)
            'Wait for a short while for the blocker gridlength to animate
            TimerVoteAnimate.Start()

        Else
            ShowVote(CurrentRevealIndex)
        End If

    End Sub

    ''' <summary>
    ''' Every element is found by an index-based name and used without a null check, so all seven
    ''' named elements must exist for each reveal index.
    ''' </summary>
    Private Sub ShowVote(RevealIndex As Integer)
        Dim TextBlockVoteTitle As TextBlock = GridVotes.FindName("TextBlock" & RevealIndex & "VoteTitle")
        Dim TextBlockVoteTitleObscure As TextBlock = GridVotes.FindName("TextBlock" & RevealIndex & "VoteTitleObscure")
        Dim TextBlockName As TextBlock = GridVotes.FindName("TextBlock" & RevealIndex & "VotePlayerName")
        Dim TextBlockVoteTotal As TextBlock = GridVotes.FindName("TextBlock" & RevealIndex & "VotePlayerTotal")
        Dim TextBlockTeamName As TextBlock = GridVotes.FindName("TextBlock" & RevealIndex & "VoteTeamName")
        Dim ImagePlayerPicture As Image = GridVotes.FindName("Image" & RevealIndex & "VotePlayerPicture")
        Dim ImageClubLogo As Image = GridVotes.FindName("Image" & RevealIndex & "VoteClubLogo")


        'After the vote has been revealed and animated, if they are obscured - fade out the obscured vote title 
        'and fade in the proper vote title - the name then animates itself fading + moving up
        TextBlockName.Visibility = Visibility.Visible
        TextBlockVoteTotal.Visibility = Visibility.Visible

        ' The picture column widens to 0.25 star only for a row that has a picture, and it is not
        ' narrowed here.
        If ImagePlayerPicture.Source Is Nothing = False Then
            ColumnDefinitionGridVotesPlayerImage.Width = New GridLength(0.25, GridUnitType.Star)
            ImagePlayerPicture.Visibility = Visibility.Visible


        End If
        ' A club logo takes the place of the team name text, and neither is shown without teams.
        If Votes.HasTeams = True Then
            If ImageClubLogo.Source Is Nothing = False Then
                ImageClubLogo.Visibility = Visibility.Visible
            Else
                TextBlockTeamName.Visibility = Visibility.Visible
            End If
        End If

        ' "Hide" fades the real title in, while "Obscure" swaps the placeholder title for the real
        ' one with no fade. Other values leave the title as it is.
        If Controller.Preferences.VotesBeforeReveal = "Hide" Then
            TextBlockVoteTitle.Visibility = Visibility.Visible
            AnimateControl(TextBlockVoteTitle, FrameworkElement.OpacityProperty, 200, 0, 1)
        ElseIf Controller.Preferences.VotesBeforeReveal = "Obscure" Then
            TextBlockVoteTitleObscure.Visibility = Visibility.Collapsed
            TextBlockVoteTitle.Visibility = Visibility.Visible

        End If


        AnimateControl(TextBlockName, FrameworkElement.OpacityProperty, 200, 0, 1)
        AnimateControl(TextBlockVoteTotal, FrameworkElement.OpacityProperty, 200, 0, 1)
        AnimateControl(TextBlockTeamName, FrameworkElement.OpacityProperty, 200, 0, 1)
        AnimateControl(ImagePlayerPicture, FrameworkElement.OpacityProperty, 200, 0, 1)
        AnimateControl(ImageClubLogo, FrameworkElement.OpacityProperty, 200, 0, 1)


        'Decide which end to reveal from, then increase or decrease the index accordingly
        If RevealFromTop = True Then
            ' The index is stepped after the row is shown, so the next reveal moves one row toward
            ' the other end.
            CurrentRevealIndex += 1
        Else
            CurrentRevealIndex -= 1
        End If
        CurrentVoteVisible += 1

        ' TextBlockName.Text must be a key of CurrentMatchVotes, or this throws
        ' KeyNotFoundException. Zero votes are never added, so a player with only zero votes never
        ' enters Leaderboard. For example, if Leaderboard holds 5 for a player and this match
        ' gives 3, the total becomes 8.
        If CurrentMatchVotes(TextBlockName.Text) <> 0 Then
            'Add the visible votes to the leaderboard

            If Leaderboard.ContainsKey(TextBlockName.Text) = True Then
                Leaderboard(TextBlockName.Text) += CurrentMatchVotes(TextBlockName.Text)
            Else
                Leaderboard.Add(TextBlockName.Text, CurrentMatchVotes(TextBlockName.Text))
            End If

        End If


        'Update the leaderboard with the newly shown votes
        UpdateLeaderboard(True)


        HighlightLeaderboardItem(TextBlockName.Text)

        RaiseEvent VoteDisplayed(Me, New EventArgs)


    End Sub

    Private Sub ButtonContinuePresentation_Click(sender As Object, e As RoutedEventArgs) Handles ButtonContinuePresentation.Click, ButtonFinalResultsContinue.Click
        'Sub to reveal the next vote/match/round or the leaderboard screen if that is the end of the final round
        Try
            If AutoRunActive = True And CalledByButton = True Then
                DisableAutoRun()
            End If
            ' RaiseEvent on a button runs this handler even when the button is disabled, so this
            ' check is what blocks it. Clicks on ButtonFinalResultsContinue also act only while
            ' ButtonContinuePresentation is enabled.
            If ButtonContinuePresentation.IsEnabled = True Then
                If FullLeaderboardActive = True Or FinalResultsScreenActive = True Then
                    'Revealing the final results so it is on the final games leaderboard screen
                    'Or on the FinalResults custom user page

                    Dim FinalResultsCompleted As Boolean = False
                    If FinalResultsScreenActive = True Then
                        If FinalResultsScreenObject.FinalResultsComplete = True Then
                            FinalResultsCompleted = True
                        End If

                    End If
                    If FullLeaderboardActive = True And FinalResultsCompleted = False Then
                        Me.ButtonFullLeaderboard.RaiseEvent(New RoutedEventArgs(Button.ClickEvent))
                    ElseIf FinalResultsScreenActive = True Then
                        If FinalResultsScreenObject.FinalResultsComplete = False Then
                            'Hide the Continue Final Results Button
                            ButtonFinalResultsContinue.Visibility = Visibility.Collapsed

                            'Load the next final results screen
                            FinalResultsScreenObject.LoadNextScreen()

                            'Update the presentation text depending on the screen shown
                            If FinalResultsScreenObject.FinalResultsComplete = True Then
                                'Display button to move to next scheduled presentation
                                If Schedule.Count > ScheduleIndex + 1 Then
                                    TextBlockContinuePresentationText.Text = "Continue" & Environment.NewLine & "(Next Presentation)"
                                    ButtonFinalResultsContinue.Content = "Next Presentation"
                                    ButtonFinalResultsContinue.Visibility = Visibility.Visible
                                Else
                                    'No more presentations available in schedule
                                    TextBlockContinuePresentationText.Text = "Close Presentation"
                                End If
                            Else
                                TextBlockContinuePresentationText.Text = "Continue" & Environment.NewLine & "(Next Results Screen)"
                                ButtonFinalResultsContinue.Content = "Next Results Slide"
                                ButtonFinalResultsContinue.Visibility = Visibility.Visible
                            End If

                            RaiseEvent FinalResultsDisplayed(Me, New EventArgs)
                        Else
                            'Close the final results window
                            If Schedule.Count > ScheduleIndex + 1 Then
                                'Then get the next scheduled presentation start screen
                                If TimerPauseOnFinalResults.IsEnabled = False Then
                                    MoveToNextScheduledPresentation()
                                End If
                            ElseIf Schedule.Count = ScheduleIndex + 1 Then
                                If TimerPauseOnFinalResults.IsEnabled = False Then
                                    If AutoRunActive = True Then DisableAutoRun()
                                    If MessageBox.Show("Close Presentation?", "Presentation Ended", MessageBoxButton.YesNo) = MessageBoxResult.Yes Then
                                        Me.Close()
                                    End If
                                End If

                            End If

                        End If

                    End If
                ElseIf RoundNames.Contains(TextBoxRound.Text) = True Then
                    Dim SlideButtonClicked As Boolean = False

                    ' A custom slide with hidden content uses this click to show that content, and
                    ' the votes only advance on the next click.
                    If CustomSlideActive = True Then
                        If CurrentCustomSlideObject.IsSlideContentHidden = True Then
                            CurrentCustomSlideObject.ShowSlide()
                            SlideButtonClicked = True
                            RaiseEvent HiddenSlideContentShown(Me, New EventArgs)
                        End If

                    End If

                    If SlideButtonClicked = False Then
                        ' The button stays disabled for the whole step and is re-enabled after the
                        ' Select Case. The Catch does not re-enable it, so an exception before
                        ' that point leaves it disabled.
                        ButtonContinuePresentation.IsEnabled = False

                        ' Case -1 must stay first, because -1 also satisfies "Is <
                        ' CurrentVoteGetters - 1" and Select Case takes the first match. With 3
                        ' vote getters, counts 0 and 1 reveal a line, 2 reveals the last line and
                        ' labels the next step, and 3 moves on. With no vote getters, 0 equals
                        ' CurrentVoteGetters and the presentation moves on at once. A count above
                        ' CurrentVoteGetters matches no case and only re-enables the button.
                        Select Case CurrentVoteVisible
                            Case -1
                                'No votes loaded

                                'Move to first match of next round - carousel mode
                                If AutoRunCarousel = True And CurrentMatch = MatchesInAllRounds(CurrentRound) - 1 Then
                                    CurrentMatch = 0
                                    UpdateLeaderboard(False)
                                    LoadCurrentMatchVotes()


                                ElseIf CurrentMatch < MatchesInAllRounds(CurrentRound) - 1 Then
                                    'Move onto the next match code - so load first vote
                                    TextBlockContinuePresentationText.Text = "Continue" & Environment.NewLine & "(Next Vote)"
                                    ' Raising Click runs ButtonNextMatch_Click, which repeats its
                                    ' own enabled and range checks.
                                    Me.ButtonNextMatch.RaiseEvent(New RoutedEventArgs(Button.ClickEvent))
                                ElseIf CurrentRound < Votes.GetTotalRounds Then
                                    'Move onto the next round code - so load first vote
                                    TextBlockContinuePresentationText.Text = "Continue" & Environment.NewLine & "(Next Vote)"
                                    Me.ButtonNextRound.RaiseEvent(New RoutedEventArgs(Button.ClickEvent))
                                ElseIf Leaderboard.Count > 0 And Controller.Preferences.FinalResultsPlayersToShow <> -1 Then
                                    ButtonFullLeaderboard.IsEnabled = False

                                    'Seems to be the end of the line (won't let this happen if there is no leaderboard)
                                    LoadResultsScreen()

                                    ' LoadResultsScreen can leave the results already complete, in
                                    ' which case the label goes straight to the next presentation
                                    ' or to close.
                                    If FinalResultsScreenObject.FinalResultsComplete = True Then
                                        'Display button to move to next scheduled presentation
                                        If Schedule.Count > ScheduleIndex + 1 Then
                                            TextBlockContinuePresentationText.Text = "Continue" & Environment.NewLine & "(Next Presentation)"
                                        Else
                                            'No more presentations available in schedule
                                            TextBlockContinuePresentationText.Text = "Close Presentation"
                                        End If
                                    Else
                                        TextBlockContinuePresentationText.Text = "Continue" & Environment.NewLine & "(Next Results Screen)"
                                    End If
                                    RaiseEvent FinalResultsDisplayed(Me, New EventArgs)

                                Else
                                    'Look for next scheduled presentation
                                    If Schedule.Count > ScheduleIndex + 1 Then
                                        'Then get the next scheduled presentation start screen
                                        MoveToNextScheduledPresentation()
                                    Else
                                        If AutoRunActive = True Then DisableAutoRun()

                                        If MessageBox.Show("Close Presentation?", "Presentation Ended", MessageBoxButton.YesNo) = MessageBoxResult.Yes Then
                                            Me.Close()
                                        End If
                                    End If

                                End If

                            Case Is < CurrentVoteGetters - 1
                                'If there are votes remaining that aren't visible then display the next vote
                                RevealVoteLine()


                                TextBlockContinuePresentationText.Text = "Continue" & Environment.NewLine & "(Next Vote)"


                            Case = CurrentVoteGetters - 1
                                RevealVoteLine()

                                If CurrentMatch < MatchesInAllRounds(CurrentRound) - 1 Then
                                    TextBlockContinuePresentationText.Text = "Continue" & Environment.NewLine & "(Next Match)"
                                ElseIf CurrentRound < Votes.GetTotalRounds Then
                                    TextBlockContinuePresentationText.Text = "Continue" & Environment.NewLine & "(Next Round)"
                                Else
                                    TextBlockContinuePresentationText.Text = "Continue" & Environment.NewLine & "(End of Votes." & Environment.NewLine & "Show Final Results)"
                                End If

                            Case = CurrentVoteGetters
                                'No more visible votes but this is the last match, last round, so up load the leaderboard screen
                                'After the last vote has been revealed (TOP)
                                If AutoRunCarousel = True And CurrentMatch = MatchesInAllRounds(CurrentRound) - 1 Then
                                    CurrentMatch = 0
                                    UpdateLeaderboard(False)
                                    LoadCurrentMatchVotes()

                                ElseIf CurrentMatch < MatchesInAllRounds(CurrentRound) - 1 Then
                                    'Move onto the next match code
                                    TextBlockContinuePresentationText.Text = "Continue" & Environment.NewLine & "(Next Vote)"
                                    Me.ButtonNextMatch.RaiseEvent(New RoutedEventArgs(Button.ClickEvent))
                                ElseIf CurrentRound < Votes.GetTotalRounds Then
                                    'Move onto the next round code
                                    TextBlockContinuePresentationText.Text = "Continue" & Environment.NewLine & "(Next Vote)"
                                    Me.ButtonNextRound.RaiseEvent(New RoutedEventArgs(Button.ClickEvent))
                                ElseIf Leaderboard.Count > 0 And Controller.Preferences.FinalResultsPlayersToShow <> -1 Then
                                    'Seems to be the end of the line
                                    LoadResultsScreen()

                                    If FinalResultsScreenObject.FinalResultsComplete = True Then
                                        'Display button to move to next scheduled presentation
                                        If Schedule.Count > ScheduleIndex + 1 Then
                                            TextBlockContinuePresentationText.Text = "Continue" & Environment.NewLine & "(Next Presentation)"
                                        Else
                                            'No more presentations available in schedule
                                            TextBlockContinuePresentationText.Text = "Close Presentation"
                                        End If
                                    Else
                                        TextBlockContinuePresentationText.Text = "Continue" & Environment.NewLine & "(Next Results Screen)"
                                    End If
                                    RaiseEvent FinalResultsDisplayed(Me, New EventArgs)
                                Else
                                    'Look for next scheduled presentation
                                    If Schedule.Count > ScheduleIndex + 1 Then
                                        'Then get the next scheduled presentation start screen
                                        MoveToNextScheduledPresentation()
                                    Else
                                        If AutoRunActive = True Then DisableAutoRun()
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
                    'Round Name is not in the list - problem with presentation round selection
                    Controller.LogEvent("VoteCount - ButtonContinuePresentation", "Round " & CurrentRound & " not found")
                    TextBlockContinuePresentationText.Text = "Continue" & Environment.NewLine & "(Next Vote)"

                    ' ButtonNextRound_Click checks that Text + 1 is also a round name, so if it is
                    ' not, nothing changes.
                    Me.ButtonNextRound.RaiseEvent(New RoutedEventArgs(Button.ClickEvent))
                End If
            End If
        Catch ex As Exception
            Controller.LogEvent("VoteCount - ButtonContinuePresentation", ex)
            MessageBox.Show("Error: " & ex.Message, "Error")
            ButtonContinuePresentation.IsEnabled = True
        End Try

    End Sub

    Private Sub ButtonPreviousRound_Click(sender As Object, e As RoutedEventArgs) Handles ButtonPreviousRound.Click
        'Sub to reveal the previous round, clearing the currently visible votes and loading in blank names
        Try
            If AutoRunActive = True And CalledByButton = True Then
                DisableAutoRun()
            End If
            If ButtonPreviousRound.IsEnabled = True Then
                ' TextBoxRound.Text is converted to a number by late binding, and non-numeric text
                ' throws and is caught below. CurrentRound is not assigned here, yet the
                ' AutoHideTotalsRound check reads it after the text change.
                If CurrentRound > 1 And RoundNames.Contains((TextBoxRound.Text - 1).ToString) = True Then
                    'There is a previous round
                    'Clear the current round votes
                    ClearVoteNames()

                    'Load the previous round votes
                    TextBoxRound.Text -= 1
                    UpdateSponsorImages()
                    UpdateBackgroundImage()
                    If Controller.Preferences.AutoHideTotalsRound = CurrentRound Then
                        ToggleVoteTotalsVisibility("Hide")
                    End If
                End If
            End If
        Catch ex As Exception
            Controller.LogEvent("VoteCount - ButtonPreviousRound", ex)
            MessageBox.Show("Error: " & ex.Message, "Error")
        End Try


    End Sub

    Private Sub ButtonNextRound_Click(sender As Object, e As RoutedEventArgs) Handles ButtonNextRound.Click
        'Sub to reveal the next round, clearing the currently visible votes and loading in blank names
        Try
            If AutoRunActive = True And CalledByButton = True Then
                DisableAutoRun()
            End If
            If ButtonNextRound.IsEnabled = True Then
                If CurrentRound < Votes.GetTotalRounds And RoundNames.Contains((TextBoxRound.Text + 1).ToString) = True Then
                    'There is next round
                    'Clear the current round votes
                    ClearVoteNames()

                    'Load the next 'round' votes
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
            MessageBox.Show("Error: " & ex.Message, "Error")
        End Try

    End Sub

    Private Sub ButtonPreviousMatch_Click(sender As Object, e As RoutedEventArgs) Handles ButtonPreviousMatch.Click
        'Sub to reveal the previous match in the round, clearing the current match visible votes and loading in blank names
        Try
            If AutoRunActive = True And CalledByButton = True Then
                DisableAutoRun()
            End If
            If ButtonPreviousMatch.IsEnabled = True Then
                If CurrentMatch > 0 And RoundNames.Contains(TextBoxRound.Text) = True Then
                    'There are earlier matches to be seen
                    'Clear the current match votes, but not the round votes
                    ClearVoteNames()

                    'Load the earlier match votes
                    CurrentMatch -= 1
                    ' Every match change follows the same order: clear the rows, change
                    ' CurrentMatch, call UpdateLeaderboard(False), then load the match.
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
        'Sub to reveal the next match in the round, clearing the current match visible votes and loading in blank names
        Try
            If AutoRunActive = True And CalledByButton = True Then
                DisableAutoRun()
            End If
            If ButtonNextMatch.IsEnabled = True Then
                ' MatchesInAllRounds is keyed by round, and CurrentRound is converted to its
                ' string form for the lookup. CurrentMatch is zero-based, so with 4 matches it
                ' runs from 0 to 3.
                If CurrentMatch < MatchesInAllRounds(CurrentRound) - 1 And RoundNames.Contains(TextBoxRound.Text) = True Then
                    'There are further matches to be seen
                    'Clear the current match votes, but not the round votes
                    ClearVoteNames()

                    'Load the next match votes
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

    Private Sub ReloadCurrentMatch()
        'Load the current match again, useful for sorting out any weird problems
        Try
            If AutoRunActive = True And CalledByButton = True Then
                DisableAutoRun()
            End If
            ClearVoteNames()
            UpdateLeaderboard(False)
            LoadCurrentMatchVotes()
        Catch ex As Exception
            Controller.LogEvent("VoteCount - ReloadCurrentMatch", ex)
            MessageBox.Show("Error: " & ex.Message, "Error")
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the button handlers, this has no Try, so errors are not logged here.
    ''' </summary>
    Private Sub ImageMatchMarker_Click(sender As Object, e As EventArgs)
        'Sub to set the current match according to the imagematchmarker clicked

        'First disable the auto run (only if this sub is triggered by a button click)
        If AutoRunActive = True And CalledByButton = True Then
            DisableAutoRun()
        End If

        'Then take the name of the image marker, get the match number and set the currentmatch accordingly
        CurrentMatch = Regex.Replace(sender.Name, "[^\d]", "")

        'Clear the current votes on the screen
        ClearVoteNames()

        'Finally load the current match votes
        UpdateLeaderboard(False)
        LoadCurrentMatchVotes()
    End Sub

#End Region
#End Region
#Region "Hidden Vote Functionality"

    Private Sub AddHiddenVotesForMatch()

        For Each Person As KeyValuePair(Of String, Double) In HiddenVotesByRound(CurrentRound).Values(CurrentMatch)
            MessageBox.Show(Person.Key & " " & Person.Value)
        Next
    End Sub


#End Region


End Class
