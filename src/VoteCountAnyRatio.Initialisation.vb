' Prepares the vote-count window for the presentation chosen by Schedule(ScheduleIndex), and can
' be called again to reset it. A first-run block, guarded by CurrentlyInitialised, attaches the
' timer handlers and applies theme colours, fonts and margins from Controller.Preferences. Every
' call then stops the running timers, closes any custom slide, full leaderboard or final results
' view, and resets round, match and leaderboard state. A vote-file presentation loads votes from
' data stored in the schedule or from a file, splits them to fit the per-screen player limit, and
' rebuilds the rows of GridVotes as named controls. A custom slide group loads as a single round,
' and auto-run noted on entry can be re-enabled at the end.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Threading
Imports System.Data.SQLite
Imports System.Threading
Imports System.Xml


Imports System.Windows.Media
Imports System.IO

Partial Public Class VoteCountAnyRatio
    Inherits Window

#Region "Presentation Initialisation"

    ''' <summary>
    ''' Builds or resets the presentation from the current schedule entry, reading its string keys
    ''' such as PresentationType, VoteFileName, VoteFileData, PlayerTeamsRaw, StartRound and
    ''' CustomSlideGroupID. It can run repeatedly: styling happens once, while the reset and data
    ''' loading happen on each call.
    ''' </summary>
    Public Sub InitialisePresentation()

        ' Everything sits in one Try, so a failure at any step, such as an unparseable colour
        ' string or a name already registered, skips the remaining steps and goes to the Catch,
        ' leaving the window partly set up.
        Try
            ' Only First Time Presentation Run
            If Not CurrentlyInitialised Then

                ' A PresentationTitle of Grand Final, for example, gives the window title Grand
                ' Final Presentation.
                Title = Schedule(ScheduleIndex)("PresentationTitle") & " Presentation"

                ' Display Trial Message Or Trial Image
                If Not Controller.IsTrialLicence And Not Controller.IsDemoMode() Then
                    ' Exactly one of the two header items is collapsed: a full licence outside
                    ' demo mode hides the trial message, while a trial licence or demo mode hides
                    ' the header image.
                    TextBlockTrialMessage.Visibility = Windows.Visibility.Collapsed
                Else
                    ImageHeader.Visibility = Windows.Visibility.Collapsed
                End If

                ' Set Cursor To None
                WindowVoteCount.Cursor = Input.Cursors.None

                ' The preference can only switch ButtonsHidden on here; the flag is then read by
                ' the reset below on every call.
                If Controller.Preferences.HideButtons Then
                    ButtonsHidden = True
                End If

                ' Set Row Extension For Player & Sponsor Images
                If Controller.Preferences.ImageBarSize = "Small" Then
                    ' Only the value Small changes these star heights; any other value keeps the
                    ' heights from markup.
                    RowDefinitionLeaderboardExtension.Height = New GridLength(0.7, GridUnitType.Star)
                    RowDefinitionSponsorBar.Height = New GridLength(0.6, GridUnitType.Star)
                End If

                ' Vote Reveal Timer. Ticks Every 1 second
                Timer.Interval = TimeSpan.FromMilliseconds(1000)
                ' Handlers are attached inside the first-run block so each is attached once;
                ' attaching again on a re-initialise would make a handler run twice per tick.
                AddHandler Timer.Tick, AddressOf VoteReveal_Tick


                ' Hide Cursor Timer. Ticks Every 1 Second, Once Counted Down From X Mins Set In Preferences.
                TimerHideCursor.Interval = TimeSpan.FromMilliseconds(1000)
                AddHandler TimerHideCursor.Tick, AddressOf VoteCount_HideCursor_Tick


                ' Disable Key Press Timer. 
                ' Used To Disable Keypress On Vote Reveal To Prevent Second Keypress Being Made Immediatly After First
                TimerDisableKeyPress.Interval = TimeSpan.FromMilliseconds(200)
                AddHandler TimerDisableKeyPress.Tick, AddressOf DisableKeyPress_Tick


                ' Time Delay for On Final Results Display
                TimerPauseOnFinalResults.Interval = TimeSpan.FromMilliseconds(1000)
                ' The final-results pause timer ticks each second, and the reset below stops it on
                ' every call.
                AddHandler TimerPauseOnFinalResults.Tick, AddressOf TimerPauseOnFinalResults_Tick


                ' Custom Controls - Vote Count Reveal Animation Timer
                TimerVoteAnimate.Interval = TimeSpan.FromMilliseconds(150)
                ' At 150 ms this ticks far more often than the one-second reveal timer, driving
                ' the stepwise reveal animation.
                AddHandler TimerVoteAnimate.Tick, AddressOf TimerVoteAnimate_OnTick


                ' Timer Used For Image Fit And Slideshow Mode
                AddHandler TimerAutoRun.Tick, AddressOf SlideTimer_Tick


                ' Set Background Colour Before Running Animations
                WindowVoteCount.Background = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.ThemeColour2))


                ' Set Grid Margin. Allowing White Space Around The Image And Leaderboard 
                GridWrapper.Margin = New Thickness(Controller.Preferences.OffsetLeft, Controller.Preferences.OffsetTop, Controller.Preferences.OffsetRight, Controller.Preferences.OffsetBottom)


                ' Colours (Needs Loaded First Time After Saved Colour Themes)
                If Controller.Preferences.UseGradient Then

                    ' If Using Colour Gradients
                    BorderHeaderGradient0.Color = Controller.GetThemeColourStart()
                    ' Header and match-votes panels run from start to end colour, while the
                    ' leaderboard stops are reversed (end then start), shading it the opposite
                    ' way.
                    BorderHeaderGradient1.Color = Controller.GetThemeColourEnd()

                    BorderMatchVotesGradient0.Color = Controller.GetThemeColourStart()
                    BorderMatchVotesGradient1.Color = Controller.GetThemeColourEnd()

                    BorderLeaderboardGradient0.Color = Controller.GetThemeColourEnd()
                    BorderLeaderboardGradient1.Color = Controller.GetThemeColourStart()

                    ' Points (0.5,0) to (0.5,1) make a vertical gradient, start colour at the top
                    ' to end colour at the bottom; Opacity is set on the brush, so only the
                    ' background fades, not the grid's children.
                    GridWrapper.Background = New LinearGradientBrush(Controller.GetThemeColourStart(), Controller.GetThemeColourEnd(), New Point(0.5, 0), New Point(0.5, 1))
                    GridWrapper.Background.Opacity = Controller.Preferences.BackgroundOpacity

                Else
                    ' If Using Solid Colours, Use Main Colour
                    BorderHeaderGradient0.Color = Controller.GetThemeColourStart()
                    ' With solid colours both gradient stops get the start colour so each fill is
                    ' flat, and the end colour moves to a 5-pixel border: the bottom edge only for
                    ' the header, all four sides for match votes, left and top for the
                    ' leaderboard.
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

                    ' Both stops use the end colour, so the background is flat while keeping the
                    ' same brush type as the gradient branch.
                    GridWrapper.Background = New LinearGradientBrush(Controller.GetThemeColourEnd(), Controller.GetThemeColourEnd(), New Point(0.5, 0), New Point(0.5, 1))
                    GridWrapper.Background.Opacity = Controller.Preferences.BackgroundOpacity
                End If

                ' Main text uses TextColour; team-name blocks, here and in each built row, use
                ' SecondaryTextColour instead.
                TextBoxRound.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
                TextBlockRoundHeading.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
                TextBlockTotalRounds.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
                TextBlockPresentationTitle.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
                TextBlockMatchHeading.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
                TextBlockMatchName.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
                TextBlockTrialMessage.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))

                ' These row-0 vote controls come from markup; the rows 1 and up built further down
                ' get the same colour and font settings in code.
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

                ' Set Font Families
                TextBlockRoundHeading.FontFamily = New FontFamily(Controller.Preferences.FontHeadings)
                TextBoxRound.FontFamily = New FontFamily(Controller.Preferences.FontVotes)
                TextBlockTotalRounds.FontFamily = New FontFamily(Controller.Preferences.FontHeadings)

                TextBlockPresentationTitle.FontFamily = New FontFamily(Controller.Preferences.FontHeadings)
                ComboBoxPresentationTitle.FontFamily = New FontFamily(Controller.Preferences.FontHeadings)

                TextBlockMatchHeading.FontFamily = New FontFamily(Controller.Preferences.FontHeadings)
                TextBlockMatchName.FontFamily = New FontFamily(Controller.Preferences.FontHeadings)

                TextBlockTrialMessage.FontFamily = New FontFamily(Controller.Preferences.FontHeadings)

                TextBlockLeaderboardHeading.FontFamily = New FontFamily(Controller.Preferences.FontHeadings)
                TextBlockLeaderboardTeamName1.FontFamily = New FontFamily(Controller.Preferences.FontVotes)
                TextBlockLeaderboardPlayerName1.FontFamily = New FontFamily(Controller.Preferences.FontVotes)
                TextBlockLeaderboardPlayerTotal1.FontFamily = New FontFamily(Controller.Preferences.FontVotes)
                TextBlockLeaderboardTeamName2.FontFamily = New FontFamily(Controller.Preferences.FontVotes)
                TextBlockLeaderboardPlayerName2.FontFamily = New FontFamily(Controller.Preferences.FontVotes)
                TextBlockLeaderboardPlayerTotal2.FontFamily = New FontFamily(Controller.Preferences.FontVotes)
                TextBlockLeaderboardTeamName3.FontFamily = New FontFamily(Controller.Preferences.FontVotes)
                TextBlockLeaderboardPlayerName3.FontFamily = New FontFamily(Controller.Preferences.FontVotes)
                TextBlockLeaderboardPlayerTotal3.FontFamily = New FontFamily(Controller.Preferences.FontVotes)
                TextBlockLeaderboardTeamName4.FontFamily = New FontFamily(Controller.Preferences.FontVotes)
                TextBlockLeaderboardPlayerName4.FontFamily = New FontFamily(Controller.Preferences.FontVotes)
                TextBlockLeaderboardPlayerTotal4.FontFamily = New FontFamily(Controller.Preferences.FontVotes)
                TextBlockLeaderboardTeamName5.FontFamily = New FontFamily(Controller.Preferences.FontVotes)
                TextBlockLeaderboardPlayerName5.FontFamily = New FontFamily(Controller.Preferences.FontVotes)
                TextBlockLeaderboardPlayerTotal5.FontFamily = New FontFamily(Controller.Preferences.FontVotes)

                TextBlock0VoteTitle.FontFamily = New FontFamily(Controller.Preferences.FontHeadings)
                TextBlock0VoteTitleObscure.FontFamily = New FontFamily(Controller.Preferences.FontHeadings)
                TextBlock0VoteTeamName.FontFamily = New FontFamily(Controller.Preferences.FontVotes)
                TextBlock0VotePlayerName.FontFamily = New FontFamily(Controller.Preferences.FontVotes)
                TextBlock0VotePlayerTotal.FontFamily = New FontFamily(Controller.Preferences.FontVotes)

                If Controller.Preferences.UseGradient Then
                    GridWrapper.Background = New LinearGradientBrush(Controller.GetThemeColourStart(), Controller.GetThemeColourEnd(), New Point(0.5, 0), New Point(0.5, 1))
                    GridWrapper.Background.Opacity = Controller.Preferences.BackgroundOpacity
                Else
                    GridWrapper.Background = New LinearGradientBrush(Controller.GetThemeColourEnd(), Controller.GetThemeColourEnd(), New Point(0.5, 0), New Point(0.5, 1))
                    GridWrapper.Background.Opacity = Controller.Preferences.BackgroundOpacity
                End If

                ' Animation Colours, Key Press Block Border
                If Controller.Preferences.UseAnimations Then
                    ' With animations on, the row-0 blocker takes ThemeColour1 as fill and
                    ' ThemeColour2 as border, matching the per-row blockers built below, and the
                    ' full leaderboard docks at the bottom; with them off the blocker is collapsed
                    ' and the leaderboard stretches to fill.
                    Border0VoteBlocker.Background = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.ThemeColour1))
                    Border0VoteBlocker.BorderBrush = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.ThemeColour2))
                    DockPanelFullLeaderboard.VerticalAlignment = Windows.VerticalAlignment.Bottom
                Else
                    Border0VoteBlocker.Visibility = Windows.Visibility.Collapsed
                    DockPanelFullLeaderboard.VerticalAlignment = Windows.VerticalAlignment.Stretch
                End If

            End If


            ' Stop Any In Progress Timers And Reset Display (If First Time Running Will Load Defaults)

            ' If AutoTimer (AutoHideTotal, AutoHideTotalMatch, Autoplay) Is On - Then Stop, Preserving Timing State
            If AutoRunActive Then
                ' Auto-run state is noted before the reset so the block at the end can re-enable
                ' it; AutoRunRestart is cleared again once EnableAutoRun has run.
                AutoRunRestart = True
            End If

            ' The reveal, key-press, hide-cursor and final-results timers are stopped so none of
            ' them ticks against the state being reset below; TimerVoteAnimate and TimerAutoRun
            ' are not among those stopped.
            Timer.Stop()
            TimerDisableKeyPress.Stop()
            TimerHideCursor.Stop()
            TimerPauseOnFinalResults.Stop()


            ' Hide Custom Image Slide
            If CustomSlideActive Then
                ' Clearing CustomSlideActive here also feeds the start-on-leaderboard and auto-run
                ' checks near the end of this method.
                DockPanelCustomSlide.Visibility = Windows.Visibility.Collapsed
                CustomSlideActive = False
            End If

            ' Hide Full Leaderboard
            If FullLeaderboardActive Then
                ' Raising the button's Click event runs its own handler instead of repeating the
                ' close steps here; this relies on that handler toggling the leaderboard off while
                ' FullLeaderboardActive is true.
                ButtonFullLeaderboard.RaiseEvent(New RoutedEventArgs(Primitives.ButtonBase.ClickEvent))
            End If


            ' Hide Final Results Controls
            If FinalResultsScreenActive Then
                ' Clearing ContentControlFinalResults.Content drops the final results view built
                ' for the previous run.
                FinalResultsScreenActive = False
                DockPanelFinalResults.Visibility = Windows.Visibility.Collapsed
                ViewboxFinalResultsButtons.Visibility = Windows.Visibility.Collapsed
                ContentControlFinalResults.Content = Nothing
                ' Continue disables the leaderboard button on the way to the final results.
                ButtonFullLeaderboard.IsEnabled = True
            End If


            ' Show/Hide Buttons
            If ButtonsHidden Then
                ' This runs on every call, so button visibility is reapplied from ButtonsHidden
                ' after each reset.
                ToggleButtonVisibility("Hide")
            Else
                ToggleButtonVisibility("Show")
            End If

            ' If Round/Match Titles Hidden, Show Them
            WrapPanelRoundWrapper.Visibility = Windows.Visibility.Visible
            ' The header row goes back to 0.6 star on every call, undoing any height change made
            ' while round and match titles were hidden.
            RowDefinitionHeader.Height = New GridLength(0.6, GridUnitType.Star)

            ' Hide Leaderboard If Always
            If Controller.Preferences.HideLeaderboard = "Always" Then
                ' Only the Always setting is acted on; other values leave the top-5 leaderboard as
                ' it was.
                ToggleTop5LeaderboardVisibility("Hide")
            End If

            ' Set All Presentation Variables To Default
            CurrentBackgroundIndex = 0
            ' CurrentRound starts at 1 and may be moved by StartRound below; CurrentMatch and
            ' CurrentVoteVisible restart from 0.
            TotalRounds = 0
            CurrentRound = 1
            CurrentMatch = 0
            CurrentVoteVisible = 0
            ' A new dictionary drops the totals accumulated in the previous run.
            Leaderboard = New Dictionary(Of String, Double)
            MaxVoteGetters = 0

            ' PlayerTeamList is cleared in place while the other collections are replaced with new
            ' objects; MatchesInAllRounds must be empty before the custom-slide branch adds key 1,
            ' since Dictionary.Add throws on a duplicate key.
            PlayerTeamList.Clear()
            RoundNames = New ArrayList()
            MatchesInAllRounds = New Dictionary(Of String, Integer)
            AllVotesByRound = New Dictionary(Of String, Dictionary(Of String, Dictionary(Of String, Double)))


            ' Reset Round Textbox
            TextBoxRound.Text = ""

            ' Vote File Presentation
            If Schedule(ScheduleIndex)("PresentationType") = "VoteFile" Then
                ' Any PresentationType other than these two leaves IsVotesPresentation at its
                ' previous value.
                IsVotesPresentation = True

                ' Custom Slide Group Presentation
            ElseIf Schedule(ScheduleIndex)("PresentationType") = "CustomSlideGroup" Then
                IsVotesPresentation = False
            End If


            ' Setup Presentation - Only First Time Opening Or Re-Initialising
            ' =================================================================================================================================================

            ' Vote File Presentation
            ' ----------------------

            ' Clear Vote List - Add Votes Later From Schedule.Xml Or File
            Votes.ClearVotes()


            If IsVotesPresentation Then

                ' Resolution order: in demo mode the name is taken as given with no file check;
                ' otherwise the name as a full path if it exists, then ProjectFolderVotes + name +
                ' .csv. A name Round Votes gives ProjectFolderVotes & Round Votes.csv, joined
                ' directly, so the folder string must end with a separator. If nothing matches,
                ' VoteFileName stays empty.
                Dim VoteFileName As String = ""
                If Not String.IsNullOrWhiteSpace(Schedule(ScheduleIndex)("VoteFileName")) Then
                    If Controller.IsDemoMode() Then
                        VoteFileName = Schedule(ScheduleIndex)("VoteFileName")
                    ElseIf IO.File.Exists(Schedule(ScheduleIndex)("VoteFileName")) Then
                        VoteFileName = Schedule(ScheduleIndex)("VoteFileName")
                    ElseIf IO.File.Exists(Controller.Preferences.ProjectFolderVotes & Schedule(ScheduleIndex)("VoteFileName") & ".csv") Then
                        VoteFileName = Controller.Preferences.ProjectFolderVotes & Schedule(ScheduleIndex)("VoteFileName") & ".csv"
                    End If
                End If


                ' Get Votes From Schedule XML
                ' ----------------------------------------

                If Not String.IsNullOrWhiteSpace(Schedule(ScheduleIndex)("VoteFileData")) Then


                    ' Votes stored in the schedule are parsed together with the schedule's raw
                    ' player-team text, and VoteFile is recorded only when that succeeds. On
                    ' failure Continue is disabled and a message shown, but the method carries on
                    ' with whatever Votes then holds.
                    If Votes.ValidateAndGetVotes(Schedule(ScheduleIndex)("VoteFileData"), Schedule(ScheduleIndex)("PlayerTeamsRaw")) Then

                        Votes.VoteFile = VoteFileName

                    Else
                        ' Vote File Invalid
                        ButtonContinuePresentation.IsEnabled = False
                        MessageBox.Show("Vote File Invalid.", "Error")
                    End If


                ' Get Votes From File
                ' --------------------
                Else

                    ' VoteFile is assigned before ValidateAndGetVotes because this call passes
                    ' empty data and team text, leaving the file path as the only source.
                    Votes.VoteFile = VoteFileName

                    ' The success branch is empty; only failure needs handling here.
                    If Votes.ValidateAndGetVotes("", "") Then
                    Else
                        ' Vote File Invalid
                        ButtonContinuePresentation.IsEnabled = False
                        MessageBox.Show("Vote File Invalid.", "Error")
                    End If

                End If


                ' Get Vote Options And Set Max Number
                ' -----------------------------------

                ' List Direction Determines Whether Votes Are Revealed From Top Or From Bottom
                If Controller.Preferences.DisplayOrder = "Asc" And Controller.Preferences.RevealOrder = "Desc" Then RevealFromTop = False
                ' Matching display and reveal orders (Asc/Asc or Desc/Desc) leave RevealFromTop
                ' unchanged; a mismatch sets it False.
                If Controller.Preferences.DisplayOrder = "Desc" And Controller.Preferences.RevealOrder = "Asc" Then RevealFromTop = False

                ' Find Highest Vote Number
                For Each Vote As Array In Votes.GetAllVotes()
                    ' Elements after the first two are counted in pairs: an array of length 8
                    ' gives (8 - 2) / 2 = 3. MaxVoteGetters, reset to 0 above, ends as the largest
                    ' such count across all votes.
                    If (Vote.Length - 2) / 2 > MaxVoteGetters Then MaxVoteGetters = (Vote.Length - 2) / 2
                Next

                ' Multi Vote Splitting
                If Controller.Preferences.MaxPlayers > 0 And Controller.Preferences.MaxPlayers < MaxVoteGetters Then
                    ' Applies only when MaxPlayers is set and smaller than the largest count: with
                    ' MaxPlayers 5 and a vote of 8 getters the votes are converted and
                    ' MaxVoteGetters becomes 5, so five rows are built with font size 26. The
                    ' round names, match counts and per-round votes are read after this, so they
                    ' reflect the converted votes.
                    Votes.ConvertVotesForMaxPlayersPerScreen(Controller.Preferences.MaxPlayers)

                    MaxVoteGetters = Controller.Preferences.MaxPlayers
                End If

                Dim DescendingOrder As Boolean = False
                ' DisplayOrder Desc sorts the per-round vote lists descending; any other value
                ' gives ascending.
                If Controller.Preferences.DisplayOrder = "Desc" Then DescendingOrder = True

                RoundNames = Votes.GetRoundNameList()
                MatchesInAllRounds = Votes.GetMatchesInAllRounds(True)
                AllVotesByRound = Votes.GetAllVotesByRound(DescendingOrder, True, True)

                ' Set Start Round
                If IsNumeric(Schedule(ScheduleIndex)("StartRound")) Then
                    ' StartRound is used only when numeric and between 1 and the total rounds;
                    ' with 3 rounds, a StartRound of 4 or 0 keeps CurrentRound at 1.
                    If Schedule(ScheduleIndex)("StartRound") > 0 And Schedule(ScheduleIndex)("StartRound") <= Votes.GetTotalRounds() Then
                        CurrentRound = Schedule(ScheduleIndex)("StartRound")
                    End If
                End If

                ' Determine If Multiple Matches In Round And Show Match Title
                ShowMatchMarkers = False

                For Each Match As KeyValuePair(Of String, Integer) In MatchesInAllRounds
                    ' Any round with more than one match turns the match markers on for the whole
                    ' presentation; match counts 1, 1, 2 show them.
                    If Match.Value > 1 Then ShowMatchMarkers = True
                Next

                If ShowMatchMarkers = False Then
                    ' Hidden rather than Collapsed keeps the markers' layout space, so the header
                    ' layout stays the same either way.
                    GridMatchMarkers.Visibility = Windows.Visibility.Hidden
                    ViewboxMatchHeading.Visibility = Windows.Visibility.Hidden
                Else
                    GridMatchMarkers.Visibility = Windows.Visibility.Visible
                    ViewboxMatchHeading.Visibility = Windows.Visibility.Visible
                End If


                ' Setup Presentation Votes Display Grid
                ' =====================================

                If Votes.GetTotalRounds() > 0 Then

                    ' Setup Presentation Votes Display Grid
                    ' -------------------------------------


                    ' Get Base Font Size
                    Dim VoteBaseFontSize As Integer = 16

                    ' Fewer vote rows get larger text: 1 getter gives 45, 8 give 18, and 0 or more
                    ' than 8 fall through to the default 16.
                    Select Case MaxVoteGetters
                        Case 1
                            VoteBaseFontSize = 45
                        Case 2
                            VoteBaseFontSize = 40
                        Case 3
                            VoteBaseFontSize = 32
                        Case 4
                            VoteBaseFontSize = 30
                        Case 5
                            VoteBaseFontSize = 26
                        Case 6
                            VoteBaseFontSize = 22
                        Case 7
                            VoteBaseFontSize = 20
                        Case 8
                            VoteBaseFontSize = 18
                    End Select

                    ' Row 0 comes from markup, so its sizes are set directly here; the loop below
                    ' applies the same size to each built row.
                    TextBlock0VoteTitle.FontSize = VoteBaseFontSize
                    TextBlock0VoteTitleObscure.FontSize = VoteBaseFontSize
                    TextBlock0VotePlayerName.FontSize = VoteBaseFontSize
                    TextBlock0VotePlayerTotal.FontSize = VoteBaseFontSize


                    ' Create New Grid And Vote Controls Based On Entries XML
                    ' ------------------------------------------------------


                    ' Get Number Of Vote Boxes (Maximum Amount Of Voters Or Most Voters In A Round)

                    ' Set Grid Rows
                    Dim VoteBoxRowBuffer As Integer = MaxVoteGetters - 1

                    ' Clear All Grid Row Definitions But The Heading
                    For g As Integer = 1 To GridVotes.RowDefinitions.Count - 1
                        ' The For bound is fixed when the loop starts, and index 1 is removed on
                        ' each pass as later rows shift up; with 4 rows it runs 3 times and leaves
                        ' only heading row 0.
                        GridVotes.RowDefinitions.RemoveAt(1)
                    Next
                    ' The controls built for the previous presentation's rows go with them
                    For Each OldRowControl As UIElement In GridVotes.Children.OfType(Of UIElement).Where(Function(c) Grid.GetRow(c) > 0).ToList()
                        ' ToList copies the matches first, since removing from Children while
                        ' enumerating it would fail. Controls with no row set report row 0 and
                        ' stay, along with the row-0 template controls.
                        GridVotes.Children.Remove(OldRowControl)
                    Next

                    ' Create Row Definitions Based On Number Of Votes
                    For i As Integer = 1 To MaxVoteGetters - 1
                        ' Add Row Definition
                        GridVotes.RowDefinitions.Add(New RowDefinition())


                        ' Rows 1 to MaxVoteGetters - 1 are built here, row 0 being the markup
                        ' template, so MaxVoteGetters 4 gives rows 1, 2 and 3; with 0 or 1 the
                        ' loop doesn't run and only row 0 remains. Each pass makes a fresh
                        ' separator, label, obscured label, team name, player name, total, two
                        ' images and a blocker.
                        Dim BorderVoteBox As New Border
                        Dim TextBlockVoteLabel As New TextBlock
                        Dim TextBlockVoteLabelObscure As New TextBlock
                        Dim TextBlockTeamName As New TextBlock
                        Dim ImageVotePlayerPicture As New Image
                        Dim ImageVoteClubLogo As New Image
                        Dim TextBlockPlayerName As New TextBlock
                        Dim TextBlockAmount As New TextBlock

                        Dim ViewBoxVoteLabel As New Viewbox
                        Dim ViewBoxVoteLabelObscure As New Viewbox
                        Dim ViewBoxVoteTeamName As New Viewbox
                        Dim ViewBoxVotePlayerName As New Viewbox
                        Dim ViewBoxVotePlayerTotal As New Viewbox

                        Dim GridInner As New Grid
                        Dim GridInnerLeft As New Grid
                        Dim GridInnerRight As New Grid
                        Dim GridInnerCenter As New Grid

                        Dim BorderVoteBlocker As New Border

                        TextBlockVoteLabel.Text = i & " Votes"
                        ' The obscured label starts collapsed and shares the label's cell, row 1
                        ' of GridInner, so either can be shown in the same place.
                        TextBlockVoteLabelObscure.Text = "# Votes"
                        TextBlockVoteLabelObscure.Visibility = Windows.Visibility.Collapsed

                        ' Left Separator Border
                        BorderVoteBox.BorderThickness = New Thickness(0, 1, 0, 0)
                        ' A 1-pixel grey top border across all five columns separates each built
                        ' row from the one above.
                        BorderVoteBox.BorderBrush = New SolidColorBrush(Color.FromRgb(122, 122, 122))
                        Grid.SetRow(BorderVoteBox, i)
                        Grid.SetColumnSpan(BorderVoteBox, 5)
                        GridVotes.Children.Add(BorderVoteBox)

                        ' Add Row And Column Definitions
                        ViewBoxVotePlayerName.VerticalAlignment = VerticalAlignment.Center
                        ViewBoxVotePlayerName.HorizontalAlignment = HorizontalAlignment.Left

                        GridInner.RowDefinitions.Add(New RowDefinition())
                        GridInner.RowDefinitions.Add(New RowDefinition())
                        GridInner.RowDefinitions.Add(New RowDefinition())

                        ' Star rows of 0.2/0.6/0.2 keep the content in the middle 60% of the row
                        ' height; each viewbox is placed in row 1 of its inner grid.
                        GridInner.RowDefinitions(0).Height = New GridLength(0.2, GridUnitType.Star)
                        GridInner.RowDefinitions(1).Height = New GridLength(0.6, GridUnitType.Star)
                        GridInner.RowDefinitions(2).Height = New GridLength(0.2, GridUnitType.Star)

                        GridInnerCenter.RowDefinitions.Add(New RowDefinition())
                        GridInnerCenter.RowDefinitions.Add(New RowDefinition())
                        GridInnerCenter.RowDefinitions.Add(New RowDefinition())

                        GridInnerCenter.RowDefinitions(0).Height = New GridLength(0.2, GridUnitType.Star)
                        GridInnerCenter.RowDefinitions(1).Height = New GridLength(0.6, GridUnitType.Star)
                        GridInnerCenter.RowDefinitions(2).Height = New GridLength(0.2, GridUnitType.Star)

                        GridInnerCenter.ColumnDefinitions.Add(New ColumnDefinition())
                        GridInnerCenter.ColumnDefinitions.Add(New ColumnDefinition())
                        GridInnerCenter.ColumnDefinitions.Add(New ColumnDefinition())

                        ' Column 0 has zero width, so the team-name viewbox in column 1 takes 90%
                        ' of the cell and column 2 leaves 10% as spacing.
                        GridInnerCenter.ColumnDefinitions(0).Width = New GridLength(0, GridUnitType.Star)
                        GridInnerCenter.ColumnDefinitions(1).Width = New GridLength(0.9, GridUnitType.Star)
                        GridInnerCenter.ColumnDefinitions(2).Width = New GridLength(0.1, GridUnitType.Star)

                        GridInnerLeft.RowDefinitions.Add(New RowDefinition())
                        GridInnerLeft.RowDefinitions.Add(New RowDefinition())
                        GridInnerLeft.RowDefinitions.Add(New RowDefinition())

                        ' The player-name grid uses 0.15/0.7/0.15, giving player names 70% of the
                        ' row height against 60% for the other fields.
                        GridInnerLeft.RowDefinitions(0).Height = New GridLength(0.15, GridUnitType.Star)
                        GridInnerLeft.RowDefinitions(1).Height = New GridLength(0.7, GridUnitType.Star)
                        GridInnerLeft.RowDefinitions(2).Height = New GridLength(0.15, GridUnitType.Star)

                        GridInnerRight.RowDefinitions.Add(New RowDefinition())
                        GridInnerRight.RowDefinitions.Add(New RowDefinition())
                        GridInnerRight.RowDefinitions.Add(New RowDefinition())

                        GridInnerRight.RowDefinitions(0).Height = New GridLength(0.2, GridUnitType.Star)
                        GridInnerRight.RowDefinitions(1).Height = New GridLength(0.6, GridUnitType.Star)
                        GridInnerRight.RowDefinitions(2).Height = New GridLength(0.2, GridUnitType.Star)


                        ' Register Label Name
                        TextBlockVoteLabel.Name = "TextBlock" & i & "VoteTitle"
                        TextBlockVoteLabelObscure.Name = "TextBlock" & i & "VoteTitleObscure"
                        TextBlockTeamName.Name = "TextBlock" & i & "VoteTeamName"
                        ImageVoteClubLogo.Name = "Image" & i & "VotePlayerPicture"
                        ImageVotePlayerPicture.Name = "Image" & i & "VoteClubLogo"
                        TextBlockPlayerName.Name = "TextBlock" & i & "VotePlayerName"
                        TextBlockAmount.Name = "TextBlock" & i & "VotePlayerTotal"


                        ' Colours For New Boxes And Placeholder
                        TextBlockVoteLabel.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
                        TextBlockVoteLabelObscure.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
                        TextBlockTeamName.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.SecondaryTextColour))
                        TextBlockPlayerName.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
                        TextBlockAmount.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
                        TextBlockTeamName.Opacity = 90
                        TextBlockPlayerName.Opacity = 90
                        TextBlockAmount.Opacity = 90


                        ' Font Sizes For All Vote Fields
                        TextBlockVoteLabel.FontSize = VoteBaseFontSize
                        TextBlockVoteLabelObscure.FontSize = VoteBaseFontSize
                        TextBlockTeamName.FontSize = VoteBaseFontSize
                        TextBlockPlayerName.FontSize = VoteBaseFontSize
                        TextBlockAmount.FontSize = VoteBaseFontSize

                        ' Select Position For Text Block
                        TextBlockVoteLabel.VerticalAlignment = VerticalAlignment.Center
                        TextBlockVoteLabelObscure.VerticalAlignment = VerticalAlignment.Center
                        TextBlockTeamName.VerticalAlignment = VerticalAlignment.Center
                        TextBlockPlayerName.VerticalAlignment = VerticalAlignment.Center
                        TextBlockAmount.VerticalAlignment = VerticalAlignment.Center
                        ' Only the total is centred horizontally; the other fields keep the
                        ' default alignment within their viewboxes.
                        TextBlockAmount.HorizontalAlignment = HorizontalAlignment.Center

                        ' Vote Seperation
                        TextBlockVoteLabel.FontWeight = FontWeights.Medium
                        TextBlockVoteLabelObscure.FontWeight = FontWeights.Medium
                        TextBlockTeamName.FontWeight = FontWeights.Medium
                        TextBlockPlayerName.FontWeight = FontWeights.Medium
                        TextBlockAmount.FontWeight = FontWeights.Medium

                        ' Set Fonts
                        TextBlockVoteLabel.FontFamily = New FontFamily(Controller.Preferences.FontHeadings)
                        TextBlockVoteLabelObscure.FontFamily = New FontFamily(Controller.Preferences.FontHeadings)
                        TextBlockTeamName.FontFamily = New FontFamily(Controller.Preferences.FontVotes)
                        TextBlockPlayerName.FontFamily = New FontFamily(Controller.Preferences.FontVotes)
                        TextBlockAmount.FontFamily = New FontFamily(Controller.Preferences.FontVotes)

                        ' Long player and team names are cut with an ellipsis rather than
                        ' wrapping.
                        TextBlockPlayerName.TextTrimming = TextTrimming.CharacterEllipsis
                        TextBlockTeamName.TextTrimming = TextTrimming.CharacterEllipsis
                        TextBlockTeamName.FontStyle = FontStyles.Italic

                        ' The 30-unit right padding spaces the vote label from the columns to its
                        ' right.
                        TextBlockVoteLabel.Padding = New Thickness(5, 0, 30, 0)
                        TextBlockVoteLabelObscure.Padding = New Thickness(5, 0, 30, 0)


                        ' Add Margin To Images
                        ImageVoteClubLogo.Margin = New Thickness(2, 2, 5, 2)
                        ImageVotePlayerPicture.Margin = New Thickness(2, 2, 5, 2)


                        ' Add Vote Blocking Grid
                        'Put On Top Of Vote Labels
                        ' Default Hidden After Showing All Votes, Not Animated
                        'Top Border Just Bottom Of Last Vote Control
                        ' Use Name To Find

                        If Not Controller.Preferences.UseAnimations Then BorderVoteBlocker.Visibility = Windows.Visibility.Collapsed

                        ' The blocker covers columns 1 to 4 of its row, right-aligned, leaving the
                        ' vote label in column 0 uncovered; with animations off it was collapsed
                        ' just above. Its 10-unit left edge in ThemeColour2 over a ThemeColour1
                        ' fill matches the row-0 blocker.
                        BorderVoteBlocker.BorderThickness = New Thickness(10, 2, 0, 2)
                        BorderVoteBlocker.BorderBrush = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.ThemeColour2))
                        BorderVoteBlocker.HorizontalAlignment = HorizontalAlignment.Right
                        BorderVoteBlocker.Background = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.ThemeColour1))
                        Grid.SetRow(BorderVoteBlocker, i)
                        Grid.SetColumn(BorderVoteBlocker, 1)
                        Grid.SetColumnSpan(BorderVoteBlocker, 4)

                        ' Set Grid Row
                        Grid.SetRow(GridInner, i)
                        ' Column layout per row: 0 the labels, 1 ImageVotePlayerPicture plus the
                        ' team-name grid, 2 ImageVoteClubLogo, 3 the player name, 4 the total.
                        Grid.SetRow(ImageVotePlayerPicture, i)
                        Grid.SetRow(ImageVoteClubLogo, i)
                        Grid.SetRow(GridInnerCenter, i)
                        Grid.SetRow(GridInnerLeft, i)
                        Grid.SetRow(GridInnerRight, i)

                        ' Set Grid Column
                        Grid.SetColumn(GridInner, 0)
                        Grid.SetColumn(ImageVotePlayerPicture, 1)
                        Grid.SetColumn(GridInnerCenter, 1)
                        Grid.SetColumn(ImageVoteClubLogo, 2)
                        Grid.SetColumn(GridInnerLeft, 3)
                        Grid.SetColumn(GridInnerRight, 4)

                        ' These row and column numbers are positions inside each viewbox's inner
                        ' grid, not in GridVotes.
                        Grid.SetRow(ViewBoxVoteLabel, 1)
                        Grid.SetRow(ViewBoxVoteLabelObscure, 1)
                        Grid.SetRow(ViewBoxVoteTeamName, 1)
                        Grid.SetRow(ViewBoxVotePlayerName, 1)
                        Grid.SetRow(ViewBoxVotePlayerTotal, 1)

                        Grid.SetColumn(ViewBoxVoteTeamName, 1)

                        ' Add Controls To Grid
                        ViewBoxVoteLabel.Child = TextBlockVoteLabel
                        ' Each text block sits in a Viewbox, which scales it to fit the cell, so
                        ' VoteBaseFontSize sets proportions between fields more than the final
                        ' drawn size.
                        ViewBoxVoteLabelObscure.Child = TextBlockVoteLabelObscure
                        ViewBoxVotePlayerName.Child = TextBlockPlayerName
                        ViewBoxVotePlayerTotal.Child = TextBlockAmount
                        ViewBoxVoteTeamName.Child = TextBlockTeamName

                        ' Add Controls To Inner Grids And Inner Grids To Outer Grid
                        GridInner.Children.Add(ViewBoxVoteLabel)
                        GridInner.Children.Add(ViewBoxVoteLabelObscure)
                        GridInnerCenter.Children.Add(ViewBoxVoteTeamName)
                        GridInnerLeft.Children.Add(ViewBoxVotePlayerName)
                        GridInnerRight.Children.Add(ViewBoxVotePlayerTotal)

                        ' Add Grids To GridVotes
                        GridVotes.Children.Add(GridInner)
                        GridVotes.Children.Add(GridInnerCenter)
                        GridVotes.Children.Add(ImageVotePlayerPicture)
                        GridVotes.Children.Add(ImageVoteClubLogo)
                        GridVotes.Children.Add(GridInnerLeft)
                        GridVotes.Children.Add(GridInnerRight)
                        GridVotes.Children.Add(BorderVoteBlocker)


                        ' Unregister Name If Already Exists
                        If FindName("TextBlock" & i & "VoteTitle") IsNot Nothing Then
                            UnregisterName("TextBlock" & i & "VoteTitle")
                            UnregisterName("TextBlock" & i & "VoteTitleObscure")
                            UnregisterName("TextBlock" & i & "VoteTeamName")
                            UnregisterName("TextBlock" & i & "VotePlayerName")

                            UnregisterName("ViewBox" & i & "VoteTitle")
                            UnregisterName("ViewBox" & i & "VoteTitleObscure")
                            UnregisterName("ViewBox" & i & "VotePlayerName")
                            UnregisterName("ViewBox" & i & "VotePlayerTotal")
                            UnregisterName("ViewBox" & i & "VoteTeamName")

                            UnregisterName("TextBlock" & i & "VotePlayerTotal")

                            UnregisterName("Image" & i & "VoteClubLogo")
                            UnregisterName("Image" & i & "VotePlayerPicture")

                            UnregisterName("Border" & i & "VoteBlocker")
                        End If

                        ' Register Name
                        RegisterName("TextBlock" & i & "VoteTitle", TextBlockVoteLabel)
                        RegisterName("TextBlock" & i & "VoteTitleObscure", TextBlockVoteLabelObscure)
                        RegisterName("TextBlock" & i & "VotePlayerName", TextBlockPlayerName)
                        RegisterName("TextBlock" & i & "VoteTeamName", TextBlockTeamName)

                        RegisterName("ViewBox" & i & "VoteTitle", ViewBoxVoteLabel)
                        RegisterName("ViewBox" & i & "VoteTitleObscure", ViewBoxVoteLabelObscure)
                        RegisterName("ViewBox" & i & "VoteTeamName", ViewBoxVoteTeamName)
                        RegisterName("ViewBox" & i & "VotePlayerName", ViewBoxVotePlayerName)
                        RegisterName("ViewBox" & i & "VotePlayerTotal", ViewBoxVotePlayerTotal)

                        RegisterName("TextBlock" & i & "VotePlayerTotal", TextBlockAmount)

                        ' Image i VoteClubLogo resolves to the column-1 image and Image i
                        ' VotePlayerPicture to the column-2 image, matching the Name properties
                        ' set above.
                        RegisterName("Image" & i & "VoteClubLogo", ImageVotePlayerPicture)
                        RegisterName("Image" & i & "VotePlayerPicture", ImageVoteClubLogo)
                        RegisterName("Border" & i & "VoteBlocker", BorderVoteBlocker)

                        VoteBoxRowBuffer = VoteBoxRowBuffer - 1

                    Next


                    ' Setup Final Images
                    ClearImages()
                    InitialiseSponsorImages()
                    InitialiseBackgroundImage()
                    UpdateBackgroundImage()
                    InitialisePlayerImages()
                    InitialiseLogoImages()


                    ' If Teams Present Setup Team Display
                    If Votes.HasTeams Then
                        ' With teams, club logos and the player-team list are loaded and the
                        ' team-name columns get 0.25 and 0.2 star; without, both columns get zero
                        ' width, so the team controls stay in the tree but take no space.
                        InitialiseClubLogoImages()

                        ' Get Player Teams
                        PlayerTeamList = Votes.GetPlayerTeams()

                        ColumnDefinitionGridVotesTeamName.Width = New GridLength(0.25, GridUnitType.Star)
                        ColumnDefinitionLeaderboardTeamName.Width = New GridLength(0.2, GridUnitType.Star)
                    Else
                        ColumnDefinitionGridVotesTeamName.Width = New GridLength(0)
                        ColumnDefinitionLeaderboardTeamName.Width = New GridLength(0)
                    End If

                    ' Hide leaderboard player images if non exist
                    If PlayerImageList.Count = 0 Or Not Controller.Preferences.PlayerImagesLeaderboards Then
                        ' Or evaluates both sides; the five leaderboard pictures show only when
                        ' player images exist and the leaderboard preference allows them.
                        ImageLeaderboardPlayerPicture1.Visibility = Windows.Visibility.Collapsed
                        ImageLeaderboardPlayerPicture2.Visibility = Windows.Visibility.Collapsed
                        ImageLeaderboardPlayerPicture3.Visibility = Windows.Visibility.Collapsed
                        ImageLeaderboardPlayerPicture4.Visibility = Windows.Visibility.Collapsed
                        ImageLeaderboardPlayerPicture5.Visibility = Windows.Visibility.Collapsed
                    Else
                        ImageLeaderboardPlayerPicture1.Visibility = Windows.Visibility.Visible
                        ImageLeaderboardPlayerPicture2.Visibility = Windows.Visibility.Visible
                        ImageLeaderboardPlayerPicture3.Visibility = Windows.Visibility.Visible
                        ImageLeaderboardPlayerPicture4.Visibility = Windows.Visibility.Visible
                        ImageLeaderboardPlayerPicture5.Visibility = Windows.Visibility.Visible
                    End If

                    ' Reset Round Textbox
                    TextBoxRound.Text = CurrentRound

                    ' If Vote Count = 1 then Disable Navigation Buttons
                    If Votes.GetTotalRounds() <= 1 Then
                        ' With one round or fewer there is nothing to step to, so the next-round
                        ' button and round box are disabled.
                        ButtonNextRound.IsEnabled = False
                        TextBoxRound.IsEnabled = False
                    End If

                    If CurrentRound <= 1 Then
                        ' Starting at round 1 leaves no earlier round or match, so both back
                        ' buttons are disabled.
                        ButtonPreviousMatch.IsEnabled = False
                        ButtonPreviousRound.IsEnabled = False
                    End If

                Else

                    ' No Votes in selected vote file
                    ButtonContinuePresentation.IsEnabled = False
                    ' With zero rounds every navigation button is disabled and the message takes
                    ' the match-name slot.
                    ButtonNextMatch.IsEnabled = False
                    ButtonPreviousMatch.IsEnabled = False
                    ButtonNextRound.IsEnabled = False
                    ButtonPreviousRound.IsEnabled = False
                    TextBlockMatchName.Text = "No Votes In Selected Vote File"

                End If

                ' Get Number Of Total Rounds And Set Presentation Textbox
                ' -------------------------------------------------------
                TotalRounds = Votes.GetTotalRounds
                ' The total shows after a backslash next to the round box, so 12 rounds displays
                ' \12.
                TextBlockTotalRounds.Text = "\" & TotalRounds

                ' Check For Global/Vote File Custom Slides Override
                Dim CustomSlidesByVoteFileAndRoundPosition As New List(Of Dictionary(Of String, String))
                ' Global custom slides and those tied to this vote file are gathered together, and
                ' any result at all sets FinalResultsCustomSlideOverride.
                CustomSlidesByVoteFileAndRoundPosition.AddRange(Controller.DatabaseCustomSlides.GetCustomSlidesByVoteFileAndRoundPosition("Global", -1, -1, True))
                CustomSlidesByVoteFileAndRoundPosition.AddRange(Controller.DatabaseCustomSlides.GetCustomSlidesByVoteFileAndRoundPosition(Schedule(ScheduleIndex)("VoteFileName"), -1, -1, True))

                If CustomSlidesByVoteFileAndRoundPosition.Count > 0 Then
                    FinalResultsCustomSlideOverride = True
                Else
                    FinalResultsCustomSlideOverride = False
                End If


                ' If Auto Hide Vote Total Round Preference Set And <= Current Total Round 
                ' Over Ride Total Preferences As Can Change During Presentation
                ' If Auto Hide Preference Before Current Round, Show Votes For Backtracking

                If Controller.Preferences.AutoHideTotalsRound <= CurrentRound And
                    Controller.Preferences.AutoHideTotalsRound > 0 Then
                    ' An AutoHideTotalsRound of 0 turns this off. With it at 5, starting in round
                    ' 7 hides totals, while starting in round 3 shows them again if they were
                    ' hidden, so stepping back to earlier rounds shows totals.
                    ToggleVoteTotalsVisibility("Hide")
                ElseIf VoteTotalsHidden Then
                    ToggleVoteTotalsVisibility("Show")
                End If

                ' If Final Bar Image Is Set To None Then Show Votes For Last Round
                If Controller.Preferences.BottomImage = "None" Or ((Not Controller.Preferences.BottomImage.Contains("Sponsor") Or SponsorImageLocationList(ScheduleIndex).Count = 0) And
                                                                    (Not Controller.Preferences.BottomImage.Contains("Logo") Or LogoImageLocationList(ScheduleIndex).Count = 0)) Then
                    ' The match-votes wrapper spans 3 rows, over the bottom bar row, when no
                    ' bottom image will show: BottomImage is None, or there is neither a Sponsor
                    ' setting with sponsor images for this schedule entry nor a Logo setting with
                    ' logo images. BottomImage Sponsor with an empty sponsor list spans 3; with
                    ' two sponsor images it spans 2.
                    Grid.SetRowSpan(GridMatchVotesWrapper, 3)
                Else
                    Grid.SetRowSpan(GridMatchVotesWrapper, 2)
                End If

                If Controller.Preferences.StartOnLeaderboardMidPresentation And CurrentRound > 1 And Not CustomSlideActive Then
                    ' Starting past round 1 with this preference opens the full leaderboard at
                    ' once by raising the button's Click event.
                    ButtonFullLeaderboard.RaiseEvent(New RoutedEventArgs(Primitives.ButtonBase.ClickEvent))
                End If


                ' Custom Slide Group Presentation
                ' -------------------------------
            Else

                ' Get Custom Slide Group Name From Schedule
                Dim CustomSlideGroupName As String = Controller.DatabaseCustomSlides.GetCustomSlideGroupNameByGroupID(Schedule(ScheduleIndex)("CustomSlideGroupID"))
                ' A custom slide group is treated as one round named 1 whose match count is the
                ' number of slides in the group, so a group of 6 slides gives the entry 1 -> 6.
                ' The group name is looked up from the schedule's group ID first.
                AllVotesByRound = Votes.GetSlidesFromCustomSlideGroup(CustomSlideGroupName)

                MatchesInAllRounds.Add("1", Controller.DatabaseCustomSlides.GetCustomSlidesBySlideGroup(CustomSlideGroupName, True).Count)
                RoundNames.Add("1")

                ' Reset Round Textbox
                TextBoxRound.Text = CurrentRound

                ' The round selector is hidden because this branch only ever has one round.
                WrapPanelRoundWrapper.Visibility = Windows.Visibility.Hidden
            End If

            ' This is set only after the body completes, so an exception before this point leaves
            ' the first-run block to run again on the next call.
            CurrentlyInitialised = True

            ' Enable Auto Run - Set Timings First Time, Otherwise Just Start
            If AutoRunRestart And Not AutoRunActive And (Not CustomSlideActive Or Not Controller.Preferences.AutoRunPauseOnCustomSlide) Then
                ' Auto-run restarts only when it was flagged on entry, is not active now, and no
                ' custom slide is showing that should pause it; the flag is then cleared so a
                ' later call doesn't restart it unprompted.
                EnableAutoRun(False, False)
                AutoRunRestart = False
            End If


        Catch AutoIniPres As Exception
            ' Errors are logged with the method's context string and shown to the user; the
            ' presentation stays in whatever partial state it had reached.
            Controller.LogEvent("VoteCount - InitialisePresentation", AutoIniPres.Message)
            MessageBox.Show("Error: " & AutoIniPres.Message)
        End Try

    End Sub

#End Region


End Class
