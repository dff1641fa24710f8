' Prepares the vote-count window for a run-through of the schedule item at ScheduleIndex, and can
' be called again to restart it. A block guarded by CurrentlyInitialised runs on the first call
' only: it attaches the timer handlers and applies theme colours, fonts and layout from
' Controller.Preferences. Each call then stops the timers, closes any custom slide, full
' leaderboard or final results screen, and resets the round, match and vote collections. A vote
' file is then validated through Votes, which supplies the round names, matches and votes that
' fill those collections, and one vote grid row is built for each vote getter beyond the first. A
' custom slide group is instead loaded as a single round named "1". Auto-run is re-enabled at the
' end if it was running when the call began.
Imports System.IO
Imports System.Security
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports System.Windows.Threading


Partial Public Class VoteCountMultiViewbox
    Inherits Window

    ''' <summary>
    ''' Several steps below depend on the order they run in. The vote collections must be reset
    ''' before Votes fills them. Row names must be unregistered before they are registered again.
    ''' Images are loaded only after the rows exist.
    ''' </summary>
    Public Sub InitialisePresentation()

        'On the initialisation to the istances of the presentation ALL variables need to be initialised incase of restart conditions need to be checked. Call this function to prep the start of a run-through process.

        Try

            ' The start-up block runs only until CurrentlyInitialised is set near the end of the
            ' method, so a restart skips it and keeps the handlers, colours and fonts already
            ' applied.
            If CurrentlyInitialised = False Then

                'Run on Start Up
                Title = Me.Schedule(ScheduleIndex)("PresentationTitle") & " Presentation"

                ' A full licence outside demo mode hides the trial message and keeps the header
                ' image. A trial licence or demo mode does the opposite and hides the header
                ' image.
                If Not Controller.IsTrialLicence() And Not Controller.IsDemoMode() Then TextBlockTrialMessage.Visibility = Visibility.Collapsed Else ImageHeader.Visibility = Visibility.Collapsed

                WindowVoteCount.Cursor = Input.Cursors.None



                ' This only ever sets ButtonsHidden; a False preference leaves the field as it
                ' already was.
                If Controller.Preferences.HideButtons = True Then ButtonsHidden = True

                ' A "Small" image bar shrinks the leaderboard extension and sponsor bar rows to
                ' 0.7 and 0.6 star, so the rows sized in other stars get a larger share of the
                ' height.
                If Controller.Preferences.ImageBarSize = "Small" Then RowDefinitionLeaderboardExtension.Height = New GridLength(0.7, GridUnitType.Star) : RowDefinitionSponsorBar.Height = New GridLength(0.6, GridUnitType.Star)

                'Declare In Presentation
                Timer.Interval = TimeSpan.FromMilliseconds(1000)

                ' Handlers are attached inside the start-up block because AddHandler on every
                ' restart would subscribe the same method again, and each tick would then call it
                ' more than once.
                AddHandler Timer.Tick, AddressOf TimerTick_Changed
                AddHandler TimerHideCursor.Tick, AddressOf HideCursor
                AddHandler TimerDisableKeyPress.Tick, AddressOf DisableKeyPress
                AddHandler TimerPauseOnFinalResults.Tick, AddressOf PauseOnFinalResults
                AddHandler TimerVoteAnimate.Tick, AddressOf VoteBlockerClose
                AddHandler TimerAutoRun.Tick, AddressOf DoAutoRun

                ' These intervals are fixed here; TimerAutoRun keeps whatever interval it is given
                ' elsewhere.
                TimerHideCursor.Interval = TimeSpan.FromMilliseconds(1000)
                TimerDisableKeyPress.Interval = TimeSpan.FromMilliseconds(200)
                TimerPauseOnFinalResults.Interval = TimeSpan.FromMilliseconds(1000)
                TimerVoteAnimate.Interval = TimeSpan.FromMilliseconds(150)

                ' ColorConverter.ConvertFromString accepts names or hex strings such as
                ' "#FF202020". A string it cannot parse throws, and the Catch at the end of the
                ' method then stops the rest of the start-up.
                WindowVoteCount.Background = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.ThemeColour2))

                ' The four offsets inset the whole layout from the window edges, in the order
                ' left, top, right, bottom that Thickness expects.
                GridWrapper.Margin = New Thickness(Controller.Preferences.OffsetLeft, Controller.Preferences.OffsetTop, Controller.Preferences.OffsetRight, Controller.Preferences.OffsetBottom)

                ' With gradients, the header and match-votes borders run from the start colour to
                ' the end colour, and the leaderboard runs the other way. The wrapper background
                ' is a vertical gradient from top to bottom.
                If CBool(Controller.Preferences.UseGradient) Then

                    BorderHeaderGradient0.Color = Controller.GetThemeColourStart()
                    BorderHeaderGradient1.Color = Controller.GetThemeColourEnd()
                    BorderMatchVotesGradient0.Color = Controller.GetThemeColourStart()
                    BorderMatchVotesGradient1.Color = Controller.GetThemeColourEnd()
                    BorderLeaderboardGradient0.Color = Controller.GetThemeColourEnd()
                    BorderLeaderboardGradient1.Color = Controller.GetThemeColourStart()
                    GridWrapper.Background = New LinearGradientBrush(Controller.GetThemeColourStart(), Controller.GetThemeColourEnd(), New Point(0.5, 0), New Point(0.5, 1))
                    GridWrapper.Background.Opacity = Controller.Preferences.BackgroundOpacity

                Else

                    ' Without gradients, each panel is filled flat with the start colour and
                    ' outlined in the end colour. The header gets only a 5-pixel bottom edge, the
                    ' match votes get 5 on every side, and the leaderboard gets top and left edges
                    ' only.
                    BorderHeaderGradient0.Color = Controller.GetThemeColourStart()
                    BorderHeaderGradient1.Color = Controller.GetThemeColourStart()
                    BorderHeader.BorderBrush = New SolidColorBrush(Controller.GetThemeColourEnd())
                    BorderHeader.BorderThickness = New Thickness(0, 0, 0, 5)
                    BorderMatchVotesGradient0.Color = Controller.GetThemeColourStart()
                    BorderMatchVotesGradient1.Color = Controller.GetThemeColourStart()
                    BorderMatchVotes.BorderBrush = New SolidColorBrush(Controller.GetThemeColourEnd())
                    BorderMatchVotes.BorderThickness = New Thickness(5)
                    BorderLeaderboardGradient0.Color = Controller.GetThemeColourStart()
                    BorderLeaderboardGradient1.Color = Controller.GetThemeColourStart()
                    BorderLeaderboard.BorderBrush = New SolidColorBrush(Controller.GetThemeColourEnd())
                    BorderLeaderboard.BorderThickness = New Thickness(5, 5, 0, 0)
                    ' A gradient whose two stops are the same end colour paints a solid
                    ' background. The same brush type is still used, so the opacity line below
                    ' works the same way in both branches.
                    GridWrapper.Background = New LinearGradientBrush(Controller.GetThemeColourEnd(), Controller.GetThemeColourEnd(), New Point(0.5, 0), New Point(0.5, 1))
                    GridWrapper.Background.Opacity = Controller.Preferences.BackgroundOpacity

                End If

                ' Team name text uses SecondaryTextColour and all other text uses TextColour. The
                ' same split is applied to the row 0 controls here and to each generated row
                ' further down.
                TextBoxRound.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
                TextBlockRoundHeading.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
                TextBlockTotalRounds.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
                TextBlockPresentationTitle.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
                TextBlockMatchHeading.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
                TextBlockMatchName.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
                TextBlockTrialMessage.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
                TextBlock0VoteTitleObscure.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
                TextBlock0VoteTitle.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
                TextBlock0VoteTeamName.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.SecondaryTextColour))
                TextBlock0VotePlayerName.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
                TextBlock0VotePlayerTotal.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
                TextBlockLeaderboardHeading.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
                TextBlockLeaderboardTeamName1.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.SecondaryTextColour))
                TextBlockLeaderboardTeamName2.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.SecondaryTextColour))
                TextBlockLeaderboardTeamName3.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.SecondaryTextColour))
                TextBlockLeaderboardTeamName4.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.SecondaryTextColour))
                TextBlockLeaderboardTeamName5.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.SecondaryTextColour))
                TextBlockLeaderboardPlayerName1.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
                TextBlockLeaderboardPlayerName2.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
                TextBlockLeaderboardPlayerName3.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
                TextBlockLeaderboardPlayerName4.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
                TextBlockLeaderboardPlayerName5.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
                TextBlockLeaderboardPlayerTotal1.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
                TextBlockLeaderboardPlayerTotal2.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
                TextBlockLeaderboardPlayerTotal3.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
                TextBlockLeaderboardPlayerTotal4.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
                TextBlockLeaderboardPlayerTotal5.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
                HyperlinkCloseFullLeaderboard.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
                ' Headings, titles and the round total take FontHeadings. The round box, names and
                ' totals take FontVotes, and the generated rows repeat this split.
                TextBlockRoundHeading.FontFamily = New Media.FontFamily(Controller.Preferences.FontHeadings)
                TextBoxRound.FontFamily = New Media.FontFamily(Controller.Preferences.FontVotes)
                TextBlockTotalRounds.FontFamily = New Media.FontFamily(Controller.Preferences.FontHeadings)
                TextBlockPresentationTitle.FontFamily = New Media.FontFamily(Controller.Preferences.FontHeadings)
                ComboBoxPresentationTitle.FontFamily = New Media.FontFamily(Controller.Preferences.FontHeadings)
                TextBlockMatchHeading.FontFamily = New Media.FontFamily(Controller.Preferences.FontHeadings)
                TextBlockMatchName.FontFamily = New Media.FontFamily(Controller.Preferences.FontHeadings)
                TextBlockTrialMessage.FontFamily = New Media.FontFamily(Controller.Preferences.FontHeadings)
                TextBlockLeaderboardHeading.FontFamily = New Media.FontFamily(Controller.Preferences.FontHeadings)
                TextBlockLeaderboardTeamName1.FontFamily = New Media.FontFamily(Controller.Preferences.FontVotes)
                TextBlockLeaderboardPlayerName1.FontFamily = New Media.FontFamily(Controller.Preferences.FontVotes)
                TextBlockLeaderboardPlayerTotal1.FontFamily = New Media.FontFamily(Controller.Preferences.FontVotes)
                TextBlockLeaderboardTeamName2.FontFamily = New Media.FontFamily(Controller.Preferences.FontVotes)
                TextBlockLeaderboardPlayerName2.FontFamily = New Media.FontFamily(Controller.Preferences.FontVotes)
                TextBlockLeaderboardPlayerTotal2.FontFamily = New Media.FontFamily(Controller.Preferences.FontVotes)
                TextBlockLeaderboardTeamName3.FontFamily = New Media.FontFamily(Controller.Preferences.FontVotes)
                TextBlockLeaderboardPlayerName3.FontFamily = New Media.FontFamily(Controller.Preferences.FontVotes)
                TextBlockLeaderboardPlayerTotal3.FontFamily = New Media.FontFamily(Controller.Preferences.FontVotes)
                TextBlockLeaderboardTeamName4.FontFamily = New Media.FontFamily(Controller.Preferences.FontVotes)
                TextBlockLeaderboardPlayerName4.FontFamily = New Media.FontFamily(Controller.Preferences.FontVotes)
                TextBlockLeaderboardPlayerTotal4.FontFamily = New Media.FontFamily(Controller.Preferences.FontVotes)
                TextBlockLeaderboardTeamName5.FontFamily = New Media.FontFamily(Controller.Preferences.FontVotes)
                TextBlockLeaderboardPlayerName5.FontFamily = New Media.FontFamily(Controller.Preferences.FontVotes)
                TextBlockLeaderboardPlayerTotal5.FontFamily = New Media.FontFamily(Controller.Preferences.FontVotes)
                TextBlock0VoteTitle.FontFamily = New Media.FontFamily(Controller.Preferences.FontHeadings)
                TextBlock0VoteTitleObscure.FontFamily = New Media.FontFamily(Controller.Preferences.FontHeadings)
                TextBlock0VoteTeamName.FontFamily = New Media.FontFamily(Controller.Preferences.FontVotes)
                TextBlock0VotePlayerName.FontFamily = New Media.FontFamily(Controller.Preferences.FontVotes)
                TextBlock0VotePlayerTotal.FontFamily = New Media.FontFamily(Controller.Preferences.FontVotes)

                If CBool(Controller.Preferences.UseGradient) Then

                    GridWrapper.Background = New LinearGradientBrush(Controller.GetThemeColourStart(), Controller.GetThemeColourEnd(), New Point(0.5, 0), New Point(0.5, 1))
                    GridWrapper.Background.Opacity = Controller.Preferences.BackgroundOpacity

                Else

                    GridWrapper.Background = New LinearGradientBrush(Controller.GetThemeColourEnd(), Controller.GetThemeColourEnd(), New Point(0.5, 0), New Point(0.5, 1))
                    GridWrapper.Background.Opacity = Controller.Preferences.BackgroundOpacity

                End If

                ' With animations on, the row 0 blocker takes the theme colours and the full
                ' leaderboard sits at the bottom of its area. With animations off, the blocker is
                ' collapsed and the leaderboard stretches to fill its area.
                If CBool(Controller.Preferences.UseAnimations) Then

                    Border0VoteBlocker.Background = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.ThemeColour1))
                    Border0VoteBlocker.BorderBrush = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.ThemeColour2))
                    DockPanelFullLeaderboard.VerticalAlignment = VerticalAlignment.Bottom

                Else

                    Border0VoteBlocker.Visibility = Visibility.Collapsed
                    DockPanelFullLeaderboard.VerticalAlignment = VerticalAlignment.Stretch

                End If

            End If

            ' This records that auto-run was on when the restart began. The check at the end of
            ' the method uses the flag to turn auto-run back on once initialisation has finished.
            If AutoRunActive Then AutoRunRestart = True

            ' The running timers are stopped so no tick from the previous run moves the
            ' presentation while its state is being reset.
            Timer.Stop()
            TimerDisableKeyPress.Stop()
            TimerHideCursor.Stop()
            TimerPauseOnFinalResults.Stop()

            ' Collapsing the panel and clearing the flag together keeps the flag in step with what
            ' is shown.
            If CustomSlideActive = True Then DockPanelCustomSlide.Visibility = Visibility.Collapsed : CustomSlideActive = False

            ' Raising Click runs the same handler as a press of the button. It is raised only
            ' while the full leaderboard is showing, so the presentation restarts on the normal
            ' vote view.
            If FullLeaderboardActive = True Then ButtonFullLeaderboard.RaiseEvent(New RoutedEventArgs(Primitives.ButtonBase.ClickEvent))

            ' Clearing ContentControlFinalResults.Content removes the previous run's results from
            ' the visual tree, not just from view.
            If FinalResultsScreenActive = True Then FinalResultsScreenActive = False : DockPanelFinalResults.Visibility = Visibility.Collapsed : ViewboxFinalResultsButtons.Visibility = Visibility.Collapsed : ContentControlFinalResults.Content = Nothing
            ' Continue disables the leaderboard button on the way to the final results.
            ButtonFullLeaderboard.IsEnabled = True

            ' The saved ButtonsHidden choice is applied again on each restart, so the buttons look
            ' the same after restarting as they did before.
            If ButtonsHidden Then ToggleButtonVisibility("Hide") Else ToggleButtonVisibility("Show")

            WrapPanelRoundWrapper.Visibility = Visibility.Visible

            ' The header row is put back to 0.6 star on each run.
            RowDefinitionHeader.Height = New GridLength(0.6, GridUnitType.Star)

            ' With HideLeaderboard set to "Always", the top 5 leaderboard is hidden again on every
            ' restart, not only on the first call.
            If Controller.Preferences.HideLeaderboard = "Always" Then ToggleTop5LeaderboardVisibility("Hide")

            ' Starting again from index 0 means UpdateBackgroundImage further down shows the first
            ' background of the run.
            CurrentBackgroundIndex = 0 'Reset current background Index

            ' CurrentRound starts at 1 and only moves if the schedule's StartRound passes the
            ' range check further down.
            TotalRounds = 0
            CurrentRound = 1
            CurrentMatch = 0
            CurrentVoteVisible = 0
            ' The dictionaries and RoundNames get new instances, but PlayerTeamList is emptied in
            ' place. Anything else that holds a reference to that list sees it empty.
            Leaderboard = New Dictionary(Of String, Double)
            MaxVoteGetters = 0
            PlayerTeamList.Clear()
            RoundNames = New ArrayList
            MatchesInAllRounds = New Dictionary(Of String, Integer)
            AllVotesByRound = New Dictionary(Of String, Dictionary(Of String, Dictionary(Of String, Double)))
            TextBoxRound.Text = ""

            ' The presentation type decides which branch loads the content. A type other than
            ' these two leaves IsVotesPresentation as it was after the previous run.
            If Schedule(ScheduleIndex)("PresentationType") = "VoteFile" Then

                IsVotesPresentation = True

            ElseIf Schedule(ScheduleIndex)("PresentationType") = "CustomSlideGroup" Then

                IsVotesPresentation = False

            End If

            ' Earlier votes are cleared before either branch loads, so a custom slide group never
            ' runs on the previous vote file's data.
            Votes.ClearVotes()

            If IsVotesPresentation = True Then

                ' strVoteFile stays "" when no file is found. In that case Votes.VoteFile is set
                ' to the empty string.
                Dim strVoteFile = ""

                If Not String.IsNullOrWhiteSpace(Schedule(ScheduleIndex)("VoteFileName")) Then

                    ' In demo mode the stored name is used as given, with no check that the file
                    ' exists.
                    If Controller.IsDemoMode() Then

                        strVoteFile = Schedule(ScheduleIndex)("VoteFileName")

                    Else

                        ' An existing full path is tried first. Failing that, the name is treated
                        ' as a bare file name in the project's votes folder. For folder F and name
                        ' "Finals", the path tried is F & "Finals.csv". The folder string is
                        ' joined by plain concatenation, so it must end with a path separator.
                        If File.Exists(Schedule(ScheduleIndex)("VoteFileName")) Then

                            strVoteFile = Schedule(ScheduleIndex)("VoteFileName")

                        ElseIf File.Exists(Controller.Preferences.ProjectFolderVotes & Schedule(ScheduleIndex)("VoteFileName") & ".csv") Then

                            strVoteFile = Controller.Preferences.ProjectFolderVotes & Schedule(ScheduleIndex)("VoteFileName") & ".csv"

                        End If

                    End If

                End If


                ' Vote data stored in the schedule takes priority. It is validated together with
                ' the raw player-team text, and VoteFile is assigned only after validation
                ' succeeds.
                If Not String.IsNullOrWhiteSpace(Schedule(ScheduleIndex)("VoteFileData")) Then

                    If Votes.ValidateAndGetVotes(Schedule(ScheduleIndex)("VoteFileData"), Schedule(ScheduleIndex)("PlayerTeamsRaw")) Then
                        Votes.VoteFile = strVoteFile
                    Else
                        ' A failed validation disables Continue and reports the error, but the
                        ' method goes on. The rest of the initialisation runs on whatever Votes
                        ' then holds.
                        ButtonContinuePresentation.IsEnabled = False
                        MessageBox.Show("Vote File Invalid.", "Error")
                    End If
                Else
                    ' Here VoteFile is assigned before validation, unlike the branch above, and
                    ' both arguments passed are empty strings.
                    Votes.VoteFile = strVoteFile
                    If Votes.ValidateAndGetVotes("", "") Then
                        'Initialise Controls
                    Else
                        ButtonContinuePresentation.IsEnabled = False
                        MessageBox.Show("Vote File Invalid.", "Error")
                    End If
                End If

                'Are Votes Sequential Desc
                If Controller.Preferences.DisplayOrder = "Asc" And Controller.Preferences.RevealOrder = "Desc" Then RevealFromTop = False
                ' Revealing from the top is turned off when the display order and the reveal order
                ' differ. Only the False case is assigned; when the two orders match,
                ' RevealFromTop keeps the value it already holds.
                If Controller.Preferences.DisplayOrder = "Desc" And Controller.Preferences.RevealOrder = "Asc" Then RevealFromTop = False

                ' Each vote array has two leading entries, and the remaining entries are counted
                ' in twos. An array of length 8 gives (8 - 2) / 2 = 3 vote getters. MaxVoteGetters
                ' ends as the largest count found in any array.
                For Each arrName As Array In Votes.GetAllVotes()

                    If (arrName.Length - 2) / 2 > MaxVoteGetters Then MaxVoteGetters = (CInt(arrName.Length - 2) / 2)

                Next

                ' MaxPlayers of 0 means no limit. A limit only changes anything when it is below
                ' the largest count. With a limit of 5 and 7 vote getters, the votes are converted
                ' for 5 players per screen and MaxVoteGetters becomes 5, which sets the number of
                ' rows built below.
                If Controller.Preferences.MaxPlayers > 0 And Controller.Preferences.MaxPlayers < MaxVoteGetters Then

                    Votes.ConvertVotesForMaxPlayersPerScreen(Controller.Preferences.MaxPlayers)

                    MaxVoteGetters = Controller.Preferences.MaxPlayers

                End If


                ' DisplayOrder "Desc" asks Votes for the rounds in descending order; any other
                ' value gives ascending order.
                Dim RoundOrderDesc As Boolean = False
                If Controller.Preferences.DisplayOrder = "Desc" Then RoundOrderDesc = True

                ' The three collections reset earlier are filled from the validated votes here.
                ' The navigation elsewhere in the class reads round names, match counts and vote
                ' lists from them.
                RoundNames = Votes.GetRoundNameList()
                MatchesInAllRounds = Votes.GetMatchesInAllRounds(True)
                AllVotesByRound = Votes.GetAllVotesByRound(RoundOrderDesc, True, True)

                'Determine Start Round
                If IsNumeric(Schedule(ScheduleIndex)("StartRound")) Then

                    ' StartRound must be numeric and lie between 1 and the total round count. With
                    ' 5 rounds, "3" starts on round 3, while "0", "7" or blank text leave
                    ' CurrentRound at 1.
                    If CDbl(Schedule(ScheduleIndex)("StartRound")) > 0 And CDbl(Schedule(ScheduleIndex)("StartRound")) <= Votes.GetTotalRounds() Then

                        CurrentRound = Schedule(ScheduleIndex)("StartRound")

                    End If

                End If


                'Determine to Show Match Vote Markers
                ShowMatchMarkers = False

                ' The match markers and heading are shown only when at least one round has more
                ' than one match. If every round has a single match, both stay hidden.
                For Each item As KeyValuePair(Of String, Integer) In MatchesInAllRounds

                    If item.Value > 1 Then ShowMatchMarkers = True

                Next

                ' The else branch makes only the markers grid visible again. The match heading
                ' keeps whatever visibility it had.
                If Not ShowMatchMarkers Then GridMatchMarkers.Visibility = Visibility.Hidden : ViewboxMatchHeading.Visibility = Visibility.Hidden Else GridMatchMarkers.Visibility = Visibility.Visible

                ' Rows and images are built only when there is at least one round; otherwise the
                ' else branch disables navigation.
                If (Votes.GetTotalRounds() > 0) Then

                    Dim intTextBlockSize As Integer = 16

                    ' The font size shrinks as vote getters are added: 1 getter gives 45, 4 give
                    ' 30 and 8 give 18. Any other count, 0 or more than 8, keeps the default of
                    ' 16.
                    Select Case MaxVoteGetters - 1
                        Case 0
                            intTextBlockSize = 45
                        Case 1
                            intTextBlockSize = 40
                        Case 2
                            intTextBlockSize = 32
                        Case 3
                            intTextBlockSize = 30
                        Case 4
                            intTextBlockSize = 26
                        Case 5
                            intTextBlockSize = 22
                        Case 6
                            intTextBlockSize = 20
                        Case 7
                            intTextBlockSize = 18
                    End Select

                    ' Row 0 exists in the markup, so only its font sizes are set here; its other
                    ' controls were styled in the start-up block.
                    TextBlock0VoteTitle.FontSize = intTextBlockSize
                    TextBlock0VoteTitleObscure.FontSize = intTextBlockSize
                    TextBlock0VotePlayerName.FontSize = intTextBlockSize
                    TextBlock0VotePlayerTotal.FontSize = intTextBlockSize

                    Dim intSizeCount As Integer = MaxVoteGetters - 1

                    ' The loop count is fixed at the start, and each pass removes index 1, so
                    ' every row definition after the first is removed. Five definitions give four
                    ' removals and leave only row 0.
                    For iVoteBlankGridRow As Integer = 1 To GridVotes.RowDefinitions.Count - 1

                        GridVotes.RowDefinitions.RemoveAt(1)

                    Next
                    ' The elements of the rows an earlier call built go with their rows.
                    For Each OldRowElement As UIElement In GridVotes.Children.OfType(Of UIElement)().Where(Function(Element) Grid.GetRow(Element) > 0).ToList()
                        ' The children are copied with ToList before removal, because removing
                        ' from GridVotes.Children while enumerating it directly would fail. Row 0
                        ' and its elements stay.
                        GridVotes.Children.Remove(OldRowElement)
                    Next

                    ' Rows 1 to MaxVoteGetters - 1 are added, so together with row 0 there is one
                    ' row per vote getter. Three vote getters add rows 1 and 2.
                    For iVoteGridRow As Integer = 1 To MaxVoteGetters - 1

                        GridVotes.RowDefinitions.Add(New RowDefinition)

                        Dim BorderVoteBlocker As New Border
                        Dim TextBlockVoteTitle As New TextBlock
                        Dim TextBlockVoteTitleObscure As New TextBlock
                        Dim ImageVotePlayerPicture As New Image
                        Dim ImageVoteClubLogo As New Image
                        Dim TextBlockVotePlayerName As New TextBlock
                        Dim TextBlockVoteTeamName As New TextBlock
                        Dim TextBlockVotePlayerTotal As New TextBlock
                        Dim ViewboxVoteTitle As New Viewbox
                        Dim ViewboxVoteTitleObscure As New Viewbox
                        Dim ViewboxVoteTeamName As New Viewbox
                        Dim ViewboxVotePlayerName As New Viewbox
                        Dim ViewboxVotePlayerTotal As New Viewbox
                        Dim GridVoteRow As New Grid
                        Dim GridVoteNameRow As New Grid
                        Dim GridVoteTitleRow As New Grid
                        Dim GridVoteTotalRow As New Grid
                        Dim BorderVoteHighlight As New Border

                        ' Each row's title starts as "N Votes" for its row number. The "# Votes"
                        ' copy starts collapsed and is shown elsewhere in place of the real title.
                        TextBlockVoteTitle.Text = iVoteGridRow & " Votes"
                        TextBlockVoteTitleObscure.Text = "# Votes"
                        TextBlockVoteTitleObscure.Visibility = Visibility.Collapsed
                        ' A 1-pixel grey top edge spanning all five columns draws a separator line
                        ' above each generated row.
                        BorderVoteBlocker.BorderThickness = New Thickness(0, 1, 0, 0)
                        BorderVoteBlocker.BorderBrush = New SolidColorBrush(Color.FromRgb(122, 122, 122))

                        Grid.SetRow(BorderVoteBlocker, iVoteGridRow)
                        Grid.SetColumnSpan(BorderVoteBlocker, 5)
                        GridVotes.Children.Add(BorderVoteBlocker)

                        ViewboxVotePlayerName.VerticalAlignment = VerticalAlignment.Center
                        ViewboxVotePlayerName.HorizontalAlignment = HorizontalAlignment.Left

                        ' Each inner grid splits its row into a middle band with a thin margin
                        ' above and below, 0.2/0.6/0.2 or 0.15/0.7/0.15. Only the middle row holds
                        ' content, which keeps the text clear of the separator lines.
                        GridVoteRow.RowDefinitions.Add(New RowDefinition)
                        GridVoteRow.RowDefinitions.Add(New RowDefinition)
                        GridVoteRow.RowDefinitions.Add(New RowDefinition)
                        GridVoteRow.RowDefinitions(0).Height = New GridLength(0.2, GridUnitType.Star)
                        GridVoteRow.RowDefinitions(1).Height = New GridLength(0.6, GridUnitType.Star)
                        GridVoteRow.RowDefinitions(2).Height = New GridLength(0.2, GridUnitType.Star)

                        GridVoteNameRow.RowDefinitions.Add(New RowDefinition)
                        GridVoteNameRow.RowDefinitions.Add(New RowDefinition)
                        GridVoteNameRow.RowDefinitions.Add(New RowDefinition)
                        GridVoteNameRow.RowDefinitions(0).Height = New GridLength(0.2, GridUnitType.Star)
                        GridVoteNameRow.RowDefinitions(1).Height = New GridLength(0.6, GridUnitType.Star)
                        GridVoteNameRow.RowDefinitions(2).Height = New GridLength(0.2, GridUnitType.Star)
                        ' Column 0 has zero width, so the team name takes 0.9 of the column and a
                        ' 0.1 gap is left on its right.
                        GridVoteNameRow.ColumnDefinitions.Add(New ColumnDefinition)
                        GridVoteNameRow.ColumnDefinitions.Add(New ColumnDefinition)
                        GridVoteNameRow.ColumnDefinitions.Add(New ColumnDefinition)
                        GridVoteNameRow.ColumnDefinitions(0).Width = New GridLength(0, GridUnitType.Star)
                        GridVoteNameRow.ColumnDefinitions(1).Width = New GridLength(0.9, GridUnitType.Star)
                        GridVoteNameRow.ColumnDefinitions(2).Width = New GridLength(0.1, GridUnitType.Star)

                        GridVoteTitleRow.RowDefinitions.Add(New RowDefinition)
                        GridVoteTitleRow.RowDefinitions.Add(New RowDefinition)
                        GridVoteTitleRow.RowDefinitions.Add(New RowDefinition)
                        GridVoteTitleRow.RowDefinitions(0).Height = New GridLength(0.15, GridUnitType.Star)
                        GridVoteTitleRow.RowDefinitions(1).Height = New GridLength(0.7, GridUnitType.Star)
                        GridVoteTitleRow.RowDefinitions(2).Height = New GridLength(0.15, GridUnitType.Star)

                        GridVoteTotalRow.RowDefinitions.Add(New RowDefinition)
                        GridVoteTotalRow.RowDefinitions.Add(New RowDefinition)
                        GridVoteTotalRow.RowDefinitions.Add(New RowDefinition)
                        GridVoteTotalRow.RowDefinitions(0).Height = New GridLength(0.2, GridUnitType.Star)
                        GridVoteTotalRow.RowDefinitions(1).Height = New GridLength(0.6, GridUnitType.Star)
                        GridVoteTotalRow.RowDefinitions(2).Height = New GridLength(0.2, GridUnitType.Star)

                        ' These Name values match the strings used with RegisterName below, so the
                        ' name stored on each element and the one FindName resolves in the
                        ' window's scope agree.
                        TextBlockVoteTitle.Name = "TextBlock" & iVoteGridRow & "VoteTitle"
                        TextBlockVoteTitleObscure.Name = "TextBlock" & iVoteGridRow & "VoteTitleObscure"
                        TextBlockVoteTeamName.Name = "TextBlock" & iVoteGridRow & "VoteTeamName"
                        ImageVotePlayerPicture.Name = "Image" & iVoteGridRow & "VotePlayerPicture"
                        ImageVoteClubLogo.Name = "Image" & iVoteGridRow & "VoteClubLogo"
                        TextBlockVotePlayerName.Name = "TextBlock" & iVoteGridRow & "VotePlayerName"
                        TextBlockVotePlayerTotal.Name = "TextBlock" & iVoteGridRow & "VotePlayerTotal"

                        TextBlockVoteTitle.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
                        TextBlockVoteTitleObscure.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
                        TextBlockVoteTeamName.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.SecondaryTextColour))
                        TextBlockVotePlayerName.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
                        TextBlockVotePlayerTotal.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))

                        TextBlockVoteTeamName.Opacity = 90
                        TextBlockVotePlayerName.Opacity = 90
                        TextBlockVotePlayerTotal.Opacity = 90

                        ' Every text block in the row uses the size chosen above, so all rows line
                        ' up with row 0.
                        TextBlockVoteTitle.FontSize = intTextBlockSize
                        TextBlockVoteTitleObscure.FontSize = intTextBlockSize
                        TextBlockVoteTeamName.FontSize = intTextBlockSize
                        TextBlockVotePlayerName.FontSize = intTextBlockSize
                        TextBlockVotePlayerTotal.FontSize = intTextBlockSize

                        TextBlockVoteTitle.VerticalAlignment = VerticalAlignment.Center
                        TextBlockVoteTitleObscure.VerticalAlignment = VerticalAlignment.Center
                        TextBlockVoteTeamName.VerticalAlignment = VerticalAlignment.Center
                        TextBlockVotePlayerName.VerticalAlignment = VerticalAlignment.Center
                        TextBlockVotePlayerTotal.VerticalAlignment = VerticalAlignment.Center
                        TextBlockVotePlayerTotal.HorizontalAlignment = HorizontalAlignment.Center

                        TextBlockVoteTitle.FontWeight = FontWeights.Medium
                        TextBlockVoteTitleObscure.FontWeight = FontWeights.Medium
                        TextBlockVoteTeamName.FontWeight = FontWeights.Medium
                        TextBlockVotePlayerName.FontWeight = FontWeights.Medium
                        TextBlockVotePlayerTotal.FontWeight = FontWeights.Medium

                        TextBlockVoteTitle.FontFamily = New Media.FontFamily(Controller.Preferences.FontHeadings)
                        TextBlockVoteTitleObscure.FontFamily = New Media.FontFamily(Controller.Preferences.FontHeadings)
                        TextBlockVoteTeamName.FontFamily = New Media.FontFamily(Controller.Preferences.FontVotes)
                        TextBlockVotePlayerName.FontFamily = New Media.FontFamily(Controller.Preferences.FontVotes)
                        TextBlockVotePlayerTotal.FontFamily = New Media.FontFamily(Controller.Preferences.FontVotes)

                        ' Long player and team names end in an ellipsis instead of running into
                        ' the next column.
                        TextBlockVotePlayerName.TextTrimming = TextTrimming.CharacterEllipsis
                        TextBlockVoteTeamName.TextTrimming = TextTrimming.CharacterEllipsis
                        TextBlockVoteTeamName.FontStyle = FontStyles.Italic

                        TextBlockVoteTitle.Padding = New Thickness(5, 0, 30, 0)
                        TextBlockVoteTitleObscure.Padding = New Thickness(5, 0, 30, 0)
                        ImageVoteClubLogo.Margin = New Thickness(2, 2, 5, 2)
                        ImageVotePlayerPicture.Margin = New Thickness(2, 2, 5, 2)

                        ' With animations off, the highlight border is collapsed from the start,
                        ' just as the row 0 blocker is in the start-up block.
                        If Not Controller.Preferences.UseAnimations Then BorderVoteHighlight.Visibility = Visibility.Collapsed

                        ' The thick left edge in ThemeColour2 and the ThemeColour1 fill follow the
                        ' row 0 blocker's colours. Because it is right-aligned across columns 1 to
                        ' 4, a change to its width uncovers the row from the left.
                        BorderVoteHighlight.BorderThickness = New Thickness(10, 2, 0, 2)
                        BorderVoteHighlight.BorderBrush = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.ThemeColour2))
                        BorderVoteHighlight.HorizontalAlignment = HorizontalAlignment.Right
                        BorderVoteHighlight.Background = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.ThemeColour1))


                        Grid.SetRow(BorderVoteHighlight, iVoteGridRow)
                        Grid.SetColumn(BorderVoteHighlight, 1)
                        Grid.SetColumnSpan(BorderVoteHighlight, 4)

                        Grid.SetRow(GridVoteRow, iVoteGridRow)
                        Grid.SetRow(ImageVotePlayerPicture, iVoteGridRow)
                        Grid.SetRow(ImageVoteClubLogo, iVoteGridRow)
                        Grid.SetRow(GridVoteNameRow, iVoteGridRow)
                        Grid.SetRow(GridVoteTitleRow, iVoteGridRow)
                        Grid.SetRow(GridVoteTotalRow, iVoteGridRow)

                        ' Within GridVotes the columns hold, in order, the vote title, the club
                        ' logo with the team name, the player picture, the player name and the
                        ' total. The grid named GridVoteTitleRow holds the player name, not the
                        ' title.
                        Grid.SetColumn(GridVoteRow, 0)
                        Grid.SetColumn(ImageVoteClubLogo, 1)
                        Grid.SetColumn(GridVoteNameRow, 1)
                        Grid.SetColumn(ImageVotePlayerPicture, 2)
                        Grid.SetColumn(GridVoteTitleRow, 3)
                        Grid.SetColumn(GridVoteTotalRow, 4)

                        Grid.SetRow(ViewboxVoteTitle, 1)
                        Grid.SetRow(ViewboxVoteTitleObscure, 1)
                        Grid.SetRow(ViewboxVoteTeamName, 1)
                        Grid.SetRow(ViewboxVotePlayerName, 1)
                        Grid.SetRow(ViewboxVotePlayerTotal, 1)

                        Grid.SetColumn(ViewboxVoteTeamName, 1)

                        ViewboxVoteTitle.Child = TextBlockVoteTitle
                        ViewboxVoteTitleObscure.Child = TextBlockVoteTitleObscure
                        ViewboxVotePlayerName.Child = TextBlockVotePlayerName
                        ViewboxVotePlayerTotal.Child = TextBlockVotePlayerTotal
                        ViewboxVoteTeamName.Child = TextBlockVoteTeamName

                        GridVoteRow.Children.Add(ViewboxVoteTitle)
                        GridVoteRow.Children.Add(ViewboxVoteTitleObscure)
                        GridVoteNameRow.Children.Add(ViewboxVoteTeamName)
                        GridVoteTitleRow.Children.Add(ViewboxVotePlayerName)
                        GridVoteTotalRow.Children.Add(ViewboxVotePlayerTotal)

                        ' The highlight border is added last, so it is drawn on top of the row's
                        ' other elements in the same cells.
                        GridVotes.Children.Add(GridVoteRow)
                        GridVotes.Children.Add(GridVoteNameRow)
                        GridVotes.Children.Add(ImageVoteClubLogo)
                        GridVotes.Children.Add(ImageVotePlayerPicture)
                        GridVotes.Children.Add(GridVoteTitleRow)
                        GridVotes.Children.Add(GridVoteTotalRow)

                        GridVotes.Children.Add(BorderVoteHighlight)

                        ' Names registered by an earlier call remain in the window's name scope,
                        ' and RegisterName throws if a name is already registered. Only the
                        ' VoteTitle name is checked, so all of a row's names are assumed to be
                        ' registered together.
                        If Not Me.FindName("TextBlock" & iVoteGridRow & "VoteTitle") Is Nothing Then

                            UnregisterName("TextBlock" & iVoteGridRow & "VoteTitle")
                            UnregisterName("TextBlock" & iVoteGridRow & "VoteTitleObscure")
                            UnregisterName("TextBlock" & iVoteGridRow & "VoteTeamName")
                            UnregisterName("TextBlock" & iVoteGridRow & "VotePlayerName")
                            UnregisterName("ViewBox" & iVoteGridRow & "VoteTitle")
                            UnregisterName("ViewBox" & iVoteGridRow & "VoteTitleObscure")
                            UnregisterName("ViewBox" & iVoteGridRow & "VotePlayerName")
                            UnregisterName("ViewBox" & iVoteGridRow & "VotePlayerTotal")
                            UnregisterName("ViewBox" & iVoteGridRow & "VoteTeamName")
                            UnregisterName("TextBlock" & iVoteGridRow & "VotePlayerTotal")
                            UnregisterName("Image" & iVoteGridRow & "VoteClubLogo")
                            UnregisterName("Image" & iVoteGridRow & "VotePlayerPicture")
                            UnregisterName("Border" & iVoteGridRow & "VoteBlocker")

                        End If


                        RegisterName("TextBlock" & iVoteGridRow & "VoteTitle", TextBlockVoteTitle)
                        RegisterName("TextBlock" & iVoteGridRow & "VoteTitleObscure", TextBlockVoteTitleObscure)
                        RegisterName("TextBlock" & iVoteGridRow & "VotePlayerName", TextBlockVotePlayerName)
                        RegisterName("TextBlock" & iVoteGridRow & "VoteTeamName", TextBlockVoteTeamName)
                        RegisterName("ViewBox" & iVoteGridRow & "VoteTitle", ViewboxVoteTitle)
                        RegisterName("ViewBox" & iVoteGridRow & "VoteTitleObscure", ViewboxVoteTitleObscure)
                        RegisterName("ViewBox" & iVoteGridRow & "VoteTeamName", ViewboxVoteTeamName)
                        RegisterName("ViewBox" & iVoteGridRow & "VotePlayerName", ViewboxVotePlayerName)
                        RegisterName("ViewBox" & iVoteGridRow & "VotePlayerTotal", ViewboxVotePlayerTotal)
                        RegisterName("TextBlock" & iVoteGridRow & "VotePlayerTotal", TextBlockVotePlayerTotal)
                        RegisterName("Image" & iVoteGridRow & "VoteClubLogo", ImageVoteClubLogo)
                        RegisterName("Image" & iVoteGridRow & "VotePlayerPicture", ImageVotePlayerPicture)
                        ' The highlight border, not the grey separator border, is registered under
                        ' the VoteBlocker name, so a lookup of "Border" & N & "VoteBlocker"
                        ' returns the highlight.
                        RegisterName("Border" & iVoteGridRow & "VoteBlocker", BorderVoteHighlight)

                        intSizeCount -= 1

                    Next

                    ' Images from the previous run are cleared before the new sets are loaded. The
                    ' background is shown right after loading, starting from the index reset
                    ' earlier.
                    ClearImages()
                    InitialiseSponsorImages()
                    InitialiseBackgroundImage()
                    UpdateBackgroundImage()
                    InitialisePlayerImages()
                    InitialiseLogoImages()

                    ' Team columns are sized only when the votes carry teams, and a zero width
                    ' hides them otherwise. Club logos and the player-team list are loaded only in
                    ' that case.
                    If Votes.HasTeams Then

                        InitialiseClubLogoImages()
                        PlayerTeamList = Votes.GetPlayerTeams()
                        ColumnDefinitionGridVotesTeamName.Width = New GridLength(0.25, GridUnitType.Star)
                        ColumnDefinitionLeaderboardTeamName.Width = New GridLength(0.2, GridUnitType.Star)

                    Else
                        ColumnDefinitionGridVotesTeamName.Width = New GridLength(0)
                        ColumnDefinitionLeaderboardTeamName.Width = New GridLength(0)
                    End If

                    ' Leaderboard pictures are collapsed when there are no player images or the
                    ' preference turns them off. This step only ever collapses them.
                    If PlayerImageList.Count = 0 Or Not Controller.Preferences.PlayerImagesLeaderboards Then

                        ImageLeaderboardPlayerPicture1.Visibility = Visibility.Collapsed
                        ImageLeaderboardPlayerPicture2.Visibility = Visibility.Collapsed
                        ImageLeaderboardPlayerPicture3.Visibility = Visibility.Collapsed
                        ImageLeaderboardPlayerPicture4.Visibility = Visibility.Collapsed
                        ImageLeaderboardPlayerPicture5.Visibility = Visibility.Collapsed

                    End If

                    TextBoxRound.Text = CurrentRound

                    ' These buttons are only disabled here. A single round blocks next-round
                    ' navigation and editing of the round box, and starting on round 1 blocks
                    ' going back.
                    If Votes.GetTotalRounds() <= 1 Then

                        ButtonNextRound.IsEnabled = False
                        TextBoxRound.IsEnabled = False


                    End If

                    If CurrentRound <= 1 Then

                        ButtonPreviousMatch.IsEnabled = False
                        ButtonPreviousRound.IsEnabled = False

                    End If

                Else

                    ' With no rounds, every navigation button is disabled and the match name line
                    ' says why.
                    ButtonContinuePresentation.IsEnabled = False
                    ButtonNextMatch.IsEnabled = False
                    ButtonPreviousMatch.IsEnabled = False
                    ButtonNextRound.IsEnabled = False
                    ButtonPreviousRound.IsEnabled = False
                    TextBlockMatchName.Text = "No Votes In Selected Vote File"

                End If

                TotalRounds = Votes.GetTotalRounds()

                ' The total is shown after a backslash, so 5 rounds displays as "\5" beside the
                ' round box.
                TextBlockTotalRounds.Text = "\" & TotalRounds

                'Get Screen-wide Slides
                Dim listCustomSlides As New List(Of Dictionary(Of String, String))

                ' Global slides and slides for this vote file are both fetched with -1 for both
                ' position arguments. Finding any of them sets FinalResultsCustomSlideOverride.
                listCustomSlides.AddRange(Controller.DatabaseCustomSlides().GetCustomSlidesByVoteFileAndRoundPosition("Global", -1, -1, True)) 'Only add the Global custom slides that are not attached to custom slide group or vote file

                'Get custom slides attached to ALL Vote files
                listCustomSlides.AddRange(Controller.DatabaseCustomSlides().GetCustomSlidesByVoteFileAndRoundPosition(Schedule(ScheduleIndex)("VoteFileName"), -1, -1, True))

                If listCustomSlides.Count > 0 Then

                    FinalResultsCustomSlideOverride = True

                Else

                    FinalResultsCustomSlideOverride = False

                End If

                ' AutoHideTotalsRound of 0 turns auto-hiding off. With a setting of 3, starting on
                ' round 3 or later hides the totals; otherwise totals left hidden by a previous
                ' run are shown again.
                If Controller.Preferences.AutoHideTotalsRound <= CurrentRound And Controller.Preferences.AutoHideTotalsRound > 0 Then

                    ToggleVoteTotalsVisibility("Hide")

                ElseIf VoteTotalsHidden = True Then

                    ToggleVoteTotalsVisibility("Show")

                End If

                ' The votes area spans 3 rows, covering the bottom bar's row, when BottomImage is
                ' "None" or no requested image type has images for this schedule item. For
                ' example, "Sponsor" with no sponsor images gives a span of 3, and a span of 2
                ' leaves the bar visible.
                If Controller.Preferences.BottomImage = "None" Or ((Not Controller.Preferences.BottomImage.Contains("Sponsor") Or SponsorImageLocationList(ScheduleIndex).Count = 0) And (Not Controller.Preferences.BottomImage.Contains("Logo") Or LogoImageLocationList(ScheduleIndex).Count = 0)) Then

                    Grid.SetRowSpan(GridMatchVotesWrapper, 3)

                Else

                    Grid.SetRowSpan(GridMatchVotesWrapper, 2)

                End If

                ' A run that starts beyond round 1 can open on the full leaderboard. Raising Click
                ' runs the same handler as a press of the button.
                If Controller.Preferences.StartOnLeaderboardMidPresentation And CurrentRound > 1 And Not CustomSlideActive Then ButtonFullLeaderboard.RaiseEvent(New RoutedEventArgs(Primitives.ButtonBase.ClickEvent))

            Else 'Custom Slide

                ' A custom slide group is shown as a single round named "1" whose match count is
                ' the group's slide count. The round box is hidden because there are no rounds to
                ' move between.
                Dim strGroupName As String = Controller.DatabaseCustomSlides.GetCustomSlideGroupNameByGroupID(Schedule(ScheduleIndex)("CustomSlideGroupID"))

                AllVotesByRound = Votes.GetSlidesFromCustomSlideGroup(strGroupName)
                ' Add does not collide here because MatchesInAllRounds was replaced with an empty
                ' dictionary earlier in this call.
                MatchesInAllRounds.Add("1", Controller.DatabaseCustomSlides.GetCustomSlidesBySlideGroup(strGroupName, True).Count)
                RoundNames.Add("1")
                TextBoxRound.Text = CurrentRound

                WrapPanelRoundWrapper.Visibility = Visibility.Hidden

            End If

            ' This flag is set only after every step has succeeded. A failure earlier in the
            ' method leaves it unset, and the next call then runs the start-up block again.
            CurrentlyInitialised = True

            ' Auto-run is enabled again only if it was on when the restart began and is not on
            ' now. It also stays off while a custom slide is showing if AutoRunPauseOnCustomSlide
            ' is set.
            If AutoRunRestart And Not AutoRunActive And (Not CustomSlideActive Or Not Controller.Preferences.AutoRunPauseOnCustomSlide) Then

                EnableAutoRun(False, False)
                AutoRunRestart = False

            End If

        Catch ex As Exception

            ' Any exception stops the remaining steps, is logged under this method's name and is
            ' shown to the user. The window is left in whatever state the method had reached.
            Controller.LogEvent("VoteCount - InitialisePresentation", ex.Message)
            MessageBox.Show("Error: " & ex.Message)

        End Try

    End Sub

End Class
