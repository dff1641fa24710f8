' Prepares the vote-count window for the schedule entry at ScheduleIndex. On the first call it
' styles the window from the controller's preferences. On every call it stops the timers, closes
' any open overlays, resets the presentation fields and loads either a vote file or a custom slide
' group. For a vote file, the shared Votes object is cleared and validated, optionally capped to a
' player count, and then queried for round names, matches per round and votes per round. GridVotes
' is then rebuilt with one generated row for each vote-getter slot after the first. Any exception
' is logged through the controller and shown in a message box, and the remaining steps of that
' call are skipped.
Imports System.Data.SQLite
Imports Newtonsoft.Json
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports PdfSharp
Imports PdfSharp.Pdf
Imports PdfSharp.Drawing

Partial Public Class VoteCount
    Inherits Window

#Region "Initialise Presentation"

    ''' <summary>
    ''' Can be called again for a different schedule entry: later calls skip the styling block and
    ''' only reset and reload, so ScheduleIndex must already point at the wanted Schedule entry when
    ''' this runs.
    ''' </summary>
    Public Sub InitialisePresentation()
        ' An exception from any step, such as a colour or font string the converters reject, jumps
        ' to the Catch at the end and skips everything after it. If that happens inside the first
        ' block, CurrentlyInitialised is still False, so the next call runs the styling again.
        Try

            ' One-time styling block. The guard also keeps the AddHandler calls below from running
            ' twice; a second AddHandler for the same Tick event would attach the action again,
            ' and each tick would then call it twice.
            If CurrentlyInitialised = False Then
                ' Only set on the first call, so later calls for another schedule entry keep this
                ' title. For example, a PresentationTitle of "Grand Final" gives "Grand Final
                ' Presentation".
                Me.Title = Schedule(ScheduleIndex)("PresentationTitle") & " Presentation"

                ' Trial & Demo checks
                If Me.Controller.IsTrialLicence = False And Me.Controller.IsDemoMode = False Then
                    ' Exactly one of the two header items is collapsed: the trial message when the
                    ' licence is full and demo mode is off, and the header image otherwise.
                    TextBlockTrialMessage.Visibility = Visibility.Collapsed
                Else
                    ImageHeader.Visibility = Visibility.Collapsed
                End If

                ' Set global variables from preference file
                WindowVoteCount.Cursor = Cursors.None
                ' This line can only set ButtonsHidden to True. A False preference leaves whatever
                ' value the field already had, and that value decides the ToggleButtonVisibility
                ' call further down on every run.
                If Me.Controller.Preferences.HideButtons = True Then ButtonsHidden = True
                ' Any value other than "Small" keeps the row heights the layout already defines.
                ' "Small" shrinks the leaderboard extension row to a 0.7 star share and the
                ' sponsor bar row to a 0.6 star share.
                If Me.Controller.Preferences.ImageBarSize = "Small" Then
                    RowDefinitionLeaderboardExtension.Height = New GridLength(0.7, GridUnitType.Star)
                    RowDefinitionSponsorBar.Height = New GridLength(0.6, GridUnitType.Star)
                End If

                ' Initialise timers
                Timer.Interval = TimeSpan.FromMilliseconds(1000)
                ' The main timer, the cursor-hiding timer and the final-results pause timer tick
                ' every second, the key-press timer every 200 ms and the vote animation timer
                ' every 150 ms. TimerAutoRun only gets its handler here; no interval is set for it
                ' in this method.
                AddHandler Timer.Tick, AddressOf TimerAction
                TimerHideCursor.Interval = TimeSpan.FromMilliseconds(1000)
                AddHandler TimerHideCursor.Tick, AddressOf TimerHideCursorAction
                TimerDisableKeyPress.Interval = TimeSpan.FromMilliseconds(200)
                AddHandler TimerDisableKeyPress.Tick, AddressOf TimerDisableKeyPressAction
                TimerPauseOnFinalResults.Interval = TimeSpan.FromMilliseconds(1000)
                AddHandler TimerPauseOnFinalResults.Tick, AddressOf TimerPauseOnFinalResultsAction
                TimerVoteAnimate.Interval = TimeSpan.FromMilliseconds(150)
                AddHandler TimerVoteAnimate.Tick, AddressOf TimerVoteAnimateAction
                AddHandler TimerAutoRun.Tick, AddressOf TimerAutoRunAction

                ' Initialise UI framework
                WindowVoteCount.Background = New SolidColorBrush(ColorConverter.ConvertFromString(Me.Controller.Preferences.ThemeColour2))
                ' Thickness takes left, top, right, bottom, so the four offset preferences inset
                ' the whole content grid from the matching window edges.
                GridWrapper.Margin = New Thickness(Me.Controller.Preferences.OffsetLeft, Me.Controller.Preferences.OffsetTop, Me.Controller.Preferences.OffsetRight, Me.Controller.Preferences.OffsetBottom)
                ' Gradient mode runs the header and match-votes borders from the start colour to
                ' the end colour, and the leaderboard the other way round. The wrapper background
                ' fades vertically from start at the top (0.5, 0) to end at the bottom (0.5, 1).
                If Me.Controller.Preferences.UseGradient = True Then
                    BorderHeaderGradient0.Color = Me.Controller.GetThemeColourStart
                    BorderHeaderGradient1.Color = Me.Controller.GetThemeColourEnd
                    BorderMatchVotesGradient0.Color = Me.Controller.GetThemeColourStart
                    BorderMatchVotesGradient1.Color = Me.Controller.GetThemeColourEnd
                    BorderLeaderboardGradient0.Color = Me.Controller.GetThemeColourEnd
                    BorderLeaderboardGradient1.Color = Me.Controller.GetThemeColourStart
                    GridWrapper.Background = New LinearGradientBrush(Me.Controller.GetThemeColourStart, Me.Controller.GetThemeColourEnd, New Point(0.5, 0), New Point(0.5, 1))
                    ' The opacity is set on the brush rather than on GridWrapper, so only the
                    ' background fades and the text and images inside stay fully opaque.
                    GridWrapper.Background.Opacity = Me.Controller.Preferences.BackgroundOpacity
                Else
                    ' Flat mode gives each gradient pair the start colour twice, which paints a
                    ' solid fill, and draws the end colour as an edge instead. The edge is 5 px on
                    ' the header's bottom, on all sides of the match votes and on the
                    ' leaderboard's left and top.
                    BorderHeaderGradient0.Color = Me.Controller.GetThemeColourStart
                    BorderHeaderGradient1.Color = Me.Controller.GetThemeColourStart
                    BorderHeader.BorderBrush = New SolidColorBrush(Me.Controller.GetThemeColourEnd)
                    BorderHeader.BorderThickness = New Thickness(0, 0, 0, 5)
                    BorderMatchVotesGradient0.Color = Me.Controller.GetThemeColourStart
                    BorderMatchVotesGradient1.Color = Me.Controller.GetThemeColourStart
                    BorderMatchVotes.BorderBrush = New SolidColorBrush(Me.Controller.GetThemeColourEnd)
                    BorderMatchVotes.BorderThickness = New Thickness(5)
                    BorderLeaderboardGradient0.Color = Me.Controller.GetThemeColourStart
                    BorderLeaderboardGradient1.Color = Me.Controller.GetThemeColourStart
                    BorderLeaderboard.BorderBrush = New SolidColorBrush(Me.Controller.GetThemeColourEnd)
                    BorderLeaderboard.BorderThickness = New Thickness(5, 5, 0, 0)
                    ' A gradient with the end colour at both stops paints a single solid colour,
                    ' so the flat background still goes through the same brush type and opacity
                    ' setting as the gradient one.
                    GridWrapper.Background = New LinearGradientBrush(Me.Controller.GetThemeColourEnd, Me.Controller.GetThemeColourEnd, New Point(0.5, 0), New Point(0.5, 1))
                    GridWrapper.Background.Opacity = Me.Controller.Preferences.BackgroundOpacity
                End If
                ' Each element gets its own new brush from the preference string. Team name blocks
                ' use SecondaryTextColour, and every other text element uses TextColour.
                textBoxRound.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Me.Controller.Preferences.TextColour))
                TextBlockRoundHeading.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Me.Controller.Preferences.TextColour))
                TextBlockTotalRounds.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Me.Controller.Preferences.TextColour))
                TextBlockPresentationTitle.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Me.Controller.Preferences.TextColour))
                TextBlockMatchHeading.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Me.Controller.Preferences.TextColour))
                TextBlockMatchName.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Me.Controller.Preferences.TextColour))
                TextBlockTrialMessage.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Me.Controller.Preferences.TextColour))
                TextBlock0VoteTitleObscure.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Me.Controller.Preferences.TextColour))
                TextBlock0VoteTitle.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Me.Controller.Preferences.TextColour))
                TextBlock0VoteTeamName.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Me.Controller.Preferences.SecondaryTextColour))
                TextBlock0VotePlayerName.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Me.Controller.Preferences.TextColour))
                TextBlock0VotePlayerTotal.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Me.Controller.Preferences.TextColour))
                TextBlockLeaderboardHeading.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Me.Controller.Preferences.TextColour))
                TextBlockLeaderboardTeamName1.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Me.Controller.Preferences.SecondaryTextColour))
                TextBlockLeaderboardTeamName2.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Me.Controller.Preferences.SecondaryTextColour))
                TextBlockLeaderboardTeamName3.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Me.Controller.Preferences.SecondaryTextColour))
                TextBlockLeaderboardTeamName4.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Me.Controller.Preferences.SecondaryTextColour))
                TextBlockLeaderboardTeamName5.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Me.Controller.Preferences.SecondaryTextColour))
                TextBlockLeaderboardPlayerName1.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Me.Controller.Preferences.TextColour))
                TextBlockLeaderboardPlayerName2.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Me.Controller.Preferences.TextColour))
                TextBlockLeaderboardPlayerName3.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Me.Controller.Preferences.TextColour))
                TextBlockLeaderboardPlayerName4.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Me.Controller.Preferences.TextColour))
                TextBlockLeaderboardPlayerName5.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Me.Controller.Preferences.TextColour))
                TextBlockLeaderboardPlayerTotal1.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Me.Controller.Preferences.TextColour))
                TextBlockLeaderboardPlayerTotal2.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Me.Controller.Preferences.TextColour))
                TextBlockLeaderboardPlayerTotal3.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Me.Controller.Preferences.TextColour))
                TextBlockLeaderboardPlayerTotal4.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Me.Controller.Preferences.TextColour))
                TextBlockLeaderboardPlayerTotal5.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Me.Controller.Preferences.TextColour))
                HyperlinkCloseFullLeaderboard.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Me.Controller.Preferences.TextColour))

                ' Change font families
                TextBlockRoundHeading.FontFamily = New FontFamily(Me.Controller.Preferences.FontHeadings)
                ' The heading font goes to titles, headings and the vote-title labels. The vote
                ' font goes to the round box, team names, player names and totals, and the
                ' generated rows below follow the same split.
                TextBoxRound.FontFamily = New FontFamily(Me.Controller.Preferences.FontVotes)
                TextBlockTotalRounds.FontFamily = New FontFamily(Me.Controller.Preferences.FontHeadings)
                TextBlockPresentationTitle.FontFamily = New FontFamily(Me.Controller.Preferences.FontHeadings)
                ComboBoxPresentationTitle.FontFamily = New FontFamily(Me.Controller.Preferences.FontHeadings)
                TextBlockMatchHeading.FontFamily = New FontFamily(Me.Controller.Preferences.FontHeadings)
                TextBlockMatchName.FontFamily = New FontFamily(Me.Controller.Preferences.FontHeadings)
                TextBlockTrialMessage.FontFamily = New FontFamily(Me.Controller.Preferences.FontHeadings)
                TextBlockLeaderboardHeading.FontFamily = New FontFamily(Me.Controller.Preferences.FontHeadings)
                TextBlockLeaderboardTeamName1.FontFamily = New FontFamily(Me.Controller.Preferences.FontVotes)
                TextBlockLeaderboardPlayerName1.FontFamily = New FontFamily(Me.Controller.Preferences.FontVotes)
                TextBlockLeaderboardPlayerTotal1.FontFamily = New FontFamily(Me.Controller.Preferences.FontVotes)
                TextBlockLeaderboardTeamName2.FontFamily = New FontFamily(Me.Controller.Preferences.FontVotes)
                TextBlockLeaderboardPlayerName2.FontFamily = New FontFamily(Me.Controller.Preferences.FontVotes)
                TextBlockLeaderboardPlayerTotal2.FontFamily = New FontFamily(Me.Controller.Preferences.FontVotes)
                TextBlockLeaderboardTeamName3.FontFamily = New FontFamily(Me.Controller.Preferences.FontVotes)
                TextBlockLeaderboardPlayerName3.FontFamily = New FontFamily(Me.Controller.Preferences.FontVotes)
                TextBlockLeaderboardPlayerTotal3.FontFamily = New FontFamily(Me.Controller.Preferences.FontVotes)
                TextBlockLeaderboardTeamName4.FontFamily = New FontFamily(Me.Controller.Preferences.FontVotes)
                TextBlockLeaderboardPlayerName4.FontFamily = New FontFamily(Me.Controller.Preferences.FontVotes)
                TextBlockLeaderboardPlayerTotal4.FontFamily = New FontFamily(Me.Controller.Preferences.FontVotes)
                TextBlockLeaderboardTeamName5.FontFamily = New FontFamily(Me.Controller.Preferences.FontVotes)
                TextBlockLeaderboardPlayerName5.FontFamily = New FontFamily(Me.Controller.Preferences.FontVotes)
                TextBlockLeaderboardPlayerTotal5.FontFamily = New FontFamily(Me.Controller.Preferences.FontVotes)
                TextBlock0VoteTitle.FontFamily = New FontFamily(Me.Controller.Preferences.FontHeadings)
                TextBlock0VoteTitleObscure.FontFamily = New FontFamily(Me.Controller.Preferences.FontHeadings)
                TextBlock0VoteTeamName.FontFamily = New FontFamily(Me.Controller.Preferences.FontVotes)
                TextBlock0VotePlayerName.FontFamily = New FontFamily(Me.Controller.Preferences.FontVotes)
                TextBlock0VotePlayerTotal.FontFamily = New FontFamily(Me.Controller.Preferences.FontVotes)

                ' Set initial GUI conditions for animations
                If Me.Controller.Preferences.UseGradient = True Then
                    ' Builds the wrapper background again with the same stops as the colour block
                    ' above: start to end when gradients are on, and the end colour alone when
                    ' they are off, each at BackgroundOpacity.
                    GridWrapper.Background = New LinearGradientBrush(Me.Controller.GetThemeColourStart(), Me.Controller.GetThemeColourEnd(), New Point(0.5, 0), New Point(0.5, 1))
                    GridWrapper.Background.Opacity = Me.Controller.Preferences.BackgroundOpacity
                Else
                    GridWrapper.Background = New LinearGradientBrush(Me.Controller.GetThemeColourEnd(), Me.Controller.GetThemeColourEnd(), New Point(0.5, 0), New Point(0.5, 1))
                    GridWrapper.Background.Opacity = Me.Controller.Preferences.BackgroundOpacity
                End If
                ' With animations on, the row-0 blocker is painted ThemeColour1 with a
                ' ThemeColour2 border, and the full leaderboard panel is pinned to the bottom.
                ' With animations off, the blocker is collapsed so it never covers row 0, and the
                ' panel stretches to fill its space.
                If Me.Controller.Preferences.UseAnimations = True Then
                    Border0VoteBlocker.Background = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.ThemeColour1))
                    Border0VoteBlocker.BorderBrush = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.ThemeColour2))
                    DockPanelFullLeaderboard.VerticalAlignment = VerticalAlignment.Bottom
                Else
                    Border0VoteBlocker.Visibility = Visibility.Collapsed
                    DockPanelFullLeaderboard.VerticalAlignment = VerticalAlignment.Stretch
                End If
            End If

            ' Automatic run
            If AutoRunActive = True Then AutoRunRestart = True

            ' Disable timers
            Timer.Stop()
            ' The timers are stopped before the fields are reset, so no tick left over from the
            ' previous presentation acts on state that is about to be rebuilt. AutoRunRestart, set
            ' just above when autorun was active, is read again at the end of this method.
            TimerDisableKeyPress.Stop()
            TimerHideCursor.Stop()
            TimerPauseOnFinalResults.Stop()

            ' Close menus
            If CustomSlideActive = True Then
                ' The custom slide overlay is closed directly: its panel is collapsed and its flag
                ' cleared, so the checks at the end of the method see it as closed.
                DockPanelCustomSlide.Visibility = Visibility.Collapsed
                CustomSlideActive = False
            End If
            If FullLeaderboardActive = True Then
                ' The full leaderboard is closed by raising its button's Click event, so the
                ' button's own handler does the closing instead of this method repeating that
                ' work.
                ButtonFullLeaderboard.RaiseEvent(New RoutedEventArgs(Primitives.ButtonBase.ClickEvent))
            End If
            If FinalResultsScreenActive = True Then
                ' Clearing ContentControlFinalResults drops whatever final-results content the
                ' last presentation showed before its panel and buttons are collapsed.
                FinalResultsScreenActive = False
                DockPanelFinalResults.Visibility = Visibility.Collapsed
                ViewboxFinalResultsButtons.Visibility = Visibility.Collapsed
                ContentControlFinalResults.Content = Nothing
                ' Continue disables the leaderboard button on the way to the final results.
                ButtonFullLeaderboard.IsEnabled = True
            End If
            ' Applied on every call, so the button state always follows ButtonsHidden, which
            ' includes a True value set from preferences on the first call.
            If ButtonsHidden = True Then
                ToggleButtonVisibility("Hide")
            Else
                ToggleButtonVisibility("Show")
            End If
            WrapPanelRoundWrapper.Visibility = Visibility.Visible
            ' The round wrapper and the header row are reset on every call. A custom slide group
            ' hides the round wrapper again near the end of the method.
            RowDefinitionHeader.Height = New GridLength(0.6, GridUnitType.Star)
            ' Only the exact value "Always" hides the top-5 leaderboard at this point; any other
            ' value leaves it as the toggle last left it.
            If Me.Controller.Preferences.HideLeaderboard = "Always" Then ToggleTop5LeaderboardVisibility("Hide") 'Hide leaderboard on load if required

            ' Reset presentation parameters
            CurrentBackgroundIndex = 0
            TotalRounds = 0
            ' Rounds count from 1 and matches from 0. A valid StartRound on the schedule entry can
            ' replace this round number further down.
            CurrentRound = 1
            CurrentMatch = 0
            CurrentVoteVisible = 0
            ' PlayerTeamList is emptied in place, while the other collections are replaced with
            ' new instances. The custom-slide branch relies on MatchesInAllRounds and RoundNames
            ' being new and empty here.
            Leaderboard = New Dictionary(Of String, Double)
            MaxVoteGetters = 0
            PlayerTeamList.Clear()
            RoundNames = New ArrayList
            MatchesInAllRounds = New Dictionary(Of String, Integer)
            AllVotesByRound = New Dictionary(Of String, Dictionary(Of String, Dictionary(Of String, Double)))
            textBoxRound.Text = ""

            ' Load presentation
            If Schedule(ScheduleIndex)("PresentationType") = "VoteFile" Then
                ' A PresentationType that is neither "VoteFile" nor "CustomSlideGroup" leaves
                ' IsVotesPresentation as the previous call set it.
                IsVotesPresentation = True
            ElseIf Schedule(ScheduleIndex)("PresentationType") = "CustomSlideGroup" Then
                IsVotesPresentation = False
            End If
            ' The shared Votes object is emptied before either branch, so data from the last
            ' presentation cannot leak into the new one.
            Votes.ClearVotes()
            If IsVotesPresentation = True Then

                ' IsVotesPresentation = True

                ' Get Votes from Votes File
                Dim VoteFile As String = ""
                ' The path is resolved in order. In demo mode the name is used as given, without
                ' checking that the file exists. Otherwise the name is tried as a full path, and
                ' then as a .csv inside the project votes folder. If none of these applies,
                ' VoteFile stays empty.
                If String.IsNullOrWhiteSpace(Schedule(ScheduleIndex)("VoteFileName")) = False Then
                    If Me.Controller.IsDemoMode = True Then
                        VoteFile = Schedule(ScheduleIndex)("VoteFileName")
                    ElseIf File.Exists(Schedule(ScheduleIndex)("VoteFileName")) = True Then
                        VoteFile = Schedule(ScheduleIndex)("VoteFileName")
                    ElseIf File.Exists(Me.Controller.Preferences.ProjectFolderVotes & Schedule(ScheduleIndex)("VoteFileName") & ".csv") = True Then
                        ' The folder and the name are joined with no separator added, so
                        ' ProjectFolderVotes must end with one. For example, a folder of
                        ' "C:\Votes\" and a name of "Round1" give "C:\Votes\Round1.csv".
                        VoteFile = Me.Controller.Preferences.ProjectFolderVotes & Schedule(ScheduleIndex)("VoteFileName") & ".csv"
                    End If
                End If
                ' When the schedule entry carries vote data inline, that data and PlayerTeamsRaw
                ' are validated. Votes.VoteFile is assigned only after validation succeeds.
                If String.IsNullOrWhiteSpace(Schedule(ScheduleIndex)("VoteFileData")) = False Then
                    If Votes.ValidateAndGetVotes(Schedule(ScheduleIndex)("VoteFileData"), Schedule(ScheduleIndex)("PlayerTeamsRaw")) = True Then
                        Votes.VoteFile = VoteFile
                    Else
                        ' An invalid file disables Continue and shows a message, but the method
                        ' keeps going. The later steps then work with whatever Votes holds, and a
                        ' total round count of 0 takes the disabled-navigation branch below.
                        ButtonContinuePresentation.IsEnabled = False
                        MessageBox.Show("Vote File Invalid.", "Error")
                    End If
                Else
                    ' Without inline data, the path is set before ValidateAndGetVotes is called
                    ' with empty strings, because the path is the only vote source passed on to
                    ' that call.
                    Votes.VoteFile = VoteFile
                    If Votes.ValidateAndGetVotes("", "") = True Then
                    Else
                        ButtonContinuePresentation.IsEnabled = False
                        MessageBox.Show("Vote File Invalid.", "Error")
                    End If
                End If

                ' Reveal
                If Me.Controller.Preferences.DisplayOrder = "Asc" And Me.Controller.Preferences.RevealOrder = "Desc" Then
                    ' RevealFromTop is cleared when the display order and the reveal order differ
                    ' (one ascending, the other descending). Matching orders, or other values,
                    ' leave the field as the previous call set it.
                    RevealFromTop = False
                ElseIf Me.Controller.Preferences.DisplayOrder = "Desc" And Me.Controller.Preferences.RevealOrder = "Asc" Then
                    RevealFromTop = False
                End If

                ' Store Players with Votes
                For Each Row As Array In Votes.GetAllVotes
                    ' Each row holds (Length - 2) / 2 vote-getters, and the largest count across
                    ' all rows becomes MaxVoteGetters. For example, rows of 8 and 10 elements give
                    ' 3 and 4, so MaxVoteGetters is 4.
                    If (Row.Length - 2) / 2 > MaxVoteGetters Then MaxVoteGetters = CInt((Row.Length - 2) / 2)
                Next
                ' A MaxPlayers of 0 means no cap. For example, with 6 vote-getters and MaxPlayers
                ' 4, the votes are converted for four per screen and MaxVoteGetters becomes 4. A
                ' cap of 6 or more changes nothing.
                If Me.Controller.Preferences.MaxPlayers > 0 And Me.Controller.Preferences.MaxPlayers < MaxVoteGetters Then
                    Votes.ConvertVotesForMaxPlayersPerScreen(Me.Controller.Preferences.MaxPlayers)
                    MaxVoteGetters = Me.Controller.Preferences.MaxPlayers
                End If

                ' Create a sorted array of match votes and current leaderboard after each round
                Dim VotesDescending As Boolean = False
                ' Any DisplayOrder other than "Desc" sorts the votes in ascending order.
                If Me.Controller.Preferences.DisplayOrder = "Desc" Then VotesDescending = True
                RoundNames = Votes.GetRoundNameList()
                MatchesInAllRounds = Votes.GetMatchesInAllRounds(True)
                ' These three lookups run after any conversion above, so round names, matches per
                ' round and votes per round all reflect the capped data.
                AllVotesByRound = Votes.GetAllVotesByRound(VotesDescending, True, True)
                ' StartRound is used only when it is numeric and within 1 to the total number of
                ' rounds. For example, with 5 rounds, "3" starts at round 3, while "0", "7" or an
                ' empty value keep round 1.
                If IsNumeric(Schedule(ScheduleIndex)("StartRound")) Then
                    If CDbl(Schedule(ScheduleIndex)("StartRound")) > 0 And CDbl(Schedule(ScheduleIndex)("StartRound")) <= Votes.GetTotalRounds Then
                        CurrentRound = CInt(Schedule(ScheduleIndex)("StartRound"))
                    End If
                End If

                ' Manage visibility of match markers
                ShowMatchMarkers = False
                ' Match markers are shown only when at least one round has more than one match. A
                ' vote file with one match per round hides them.
                For Each MatchWithVotes As KeyValuePair(Of String, Integer) In MatchesInAllRounds
                    If MatchWithVotes.Value > 1 Then ShowMatchMarkers = True
                Next
                If ShowMatchMarkers = False Then
                    ' Hidden keeps the space the markers and match heading take up in the layout,
                    ' so the rows around them do not move.
                    GridMatchMarkers.Visibility = Visibility.Hidden
                    ViewboxMatchHeading.Visibility = Visibility.Hidden
                Else
                    GridMatchMarkers.Visibility = Visibility.Visible
                End If

                If Votes.GetTotalRounds > 0 Then

                    ' Get Images
                    ClearImages()
                    ' The image lists are built after ClearImages. The background image is
                    ' initialised before UpdateBackgroundImage runs, with CurrentBackgroundIndex
                    ' already reset to 0 above.
                    InitialiseSponsorImages()
                    InitialiseBackgroundImage()
                    UpdateBackgroundImage()
                    InitialisePlayerImages()
                    InitialiseLogoImages()
                    ' When the votes have teams, club logos are loaded and the team name columns
                    ' get 0.25 and 0.2 star shares. Without teams, both columns get zero width and
                    ' disappear from the match votes and the leaderboard.
                    If Votes.HasTeams = True Then
                        InitialiseClubLogoImages()
                        PlayerTeamList = Votes.GetPlayerTeams
                        ColumnDefinitionGridVotesTeamName.Width = New GridLength(0.25, GridUnitType.Star)
                        ColumnDefinitionLeaderboardTeamName.Width = New GridLength(0.2, GridUnitType.Star)
                    Else
                        ColumnDefinitionGridVotesTeamName.Width = New GridLength(0)
                        ColumnDefinitionLeaderboardTeamName.Width = New GridLength(0)
                    End If
                    ' The five leaderboard pictures are collapsed when there are no player images
                    ' or the preference turns them off; nothing in this method makes them visible
                    ' again.
                    If PlayerImageList.Count = 0 Or Me.Controller.Preferences.PlayerImagesLeaderboards = False Then
                        ImageLeaderboardPlayerPicture1.Visibility = Visibility.Collapsed
                        ImageLeaderboardPlayerPicture2.Visibility = Visibility.Collapsed
                        ImageLeaderboardPlayerPicture3.Visibility = Visibility.Collapsed
                        ImageLeaderboardPlayerPicture4.Visibility = Visibility.Collapsed
                        ImageLeaderboardPlayerPicture5.Visibility = Visibility.Collapsed
                    End If

                    ' Set text marker font sizes according to how many names will be displayed in the row
                    Dim FontSize As Integer = 16
                    ' The font size shrinks as more vote-getters share the panel: 1 gives 45, 4
                    ' gives 30 and 8 gives 18. Any count outside 1 to 8, including 0 or 9 and
                    ' more, keeps the default of 16.
                    Select Case MaxVoteGetters - 1
                        Case 0
                            FontSize = 45
                        Case 1
                            FontSize = 40
                        Case 2
                            FontSize = 32
                        Case 3
                            FontSize = 30
                        Case 4
                            FontSize = 26
                        Case 5
                            FontSize = 22
                        Case 6
                            FontSize = 20
                        Case 7
                            FontSize = 18
                    End Select
                    ' Row 0 comes from the layout, so it is sized here. The generated rows take
                    ' the same FontSize in the loop below.
                    TextBlock0VoteTitle.FontSize = FontSize
                    TextBlock0VoteTitleObscure.FontSize = FontSize
                    TextBlock0VoteTeamName.FontSize = FontSize
                    TextBlock0VotePlayerName.FontSize = FontSize
                    TextBlock0VotePlayerTotal.FontSize = FontSize
                    TextBlockVoteTitleForceWidth.FontSize = FontSize
                    TextBlockTeamNameForceWidth.FontSize = FontSize
                    TextBlockPlayerNameForceWidth.FontSize = FontSize
                    TextBlockPlayerTotalForceWidth.FontSize = FontSize

                    ' Enforce a minimum width to the vote names
                    Dim LongestPlayerName As String = ""
                    For Each Player As String In Votes.GetAllPlayersWithVotes
                        ' The comparison is strictly greater, so among names of equal length the
                        ' first one found is kept. An empty player list leaves the name empty.
                        If Player.Count > LongestPlayerName.Count Then LongestPlayerName = Player
                    Next
                    ' The ForceWidth blocks hold sample text at the shared font size: the longest
                    ' name plus two spaces, "00 Votes" and "300". The team version is used only
                    ' when teams exist.
                    TextBlockPlayerNameForceWidth.Text = LongestPlayerName & "  "
                    TextBlockVoteTitleForceWidth.Text = "00 Votes"
                    TextBlockPlayerTotalForceWidth.Text = "300"
                    Dim LongestTeamName As String = ""
                    For Each Team As String In Votes.GetAllTeams
                        If Team.Count > LongestTeamName.Count Then LongestTeamName = Team
                    Next
                    If Votes.HasTeams = True Then
                        TextBlockTeamNameForceWidth.Text = LongestTeamName & " "
                        If ClubLogoImageList.Count > 0 And Me.Controller.Preferences.ClubLogoMatchVotes = True Then
                            ' A MinWidth of 80 matches the 80 px MaxWidth given to the logo and
                            ' picture images in each row below.
                            TextBlockTeamNameForceWidth.MinWidth = 80
                        End If
                    End If
                    If PlayerImageList.Count > 0 And Me.Controller.Preferences.PlayerImagesMatchVotes = True Then TextBlockPlayerPictureForceWidth.MinWidth = 80

                    ' Refresh elements in GridVotes
                    Dim i As Integer = MaxVoteGetters - 1
                    For g As Integer = 1 To GridVotes.RowDefinitions.Count - 1
                        ' Removal always takes index 1 and runs Count - 1 times, with the count
                        ' read once before the loop. Only row 0 from the layout survives; for
                        ' example, 5 rows lead to 4 removals.
                        GridVotes.RowDefinitions.RemoveAt(1)
                    Next
                    ' The elements of the rows an earlier call built go with their rows.
                    For Each OldRowElement As UIElement In GridVotes.Children.OfType(Of UIElement)().Where(Function(Element) Grid.GetRow(Element) > 0).ToList()
                        ' The ToList above copies the matching children first, because removing
                        ' from GridVotes.Children while enumerating it directly would throw.
                        GridVotes.Children.Remove(OldRowElement)
                    Next
                    For x As Integer = 1 To MaxVoteGetters - 1
                        ' Row x is added for each x from 1 to MaxVoteGetters - 1, next to the
                        ' fixed row 0. For example, MaxVoteGetters 4 adds rows 1 to 3, while a
                        ' value of 0 or 1 adds none.
                        GridVotes.RowDefinitions.Add(New RowDefinition)

                        Dim BorderSeparator As New Border
                        Dim StackPanelTotalVotes As New StackPanel
                        Dim TextBlockTotalVotes As New TextBlock
                        Dim TextBlockTotalVotesObscure As New TextBlock
                        Dim ImageVoteClubLogo As New Image
                        Dim ImageVotePlayerPicture As New Image
                        Dim TextBlockVotePlayerName As New TextBlock
                        Dim TextBlockVoteTeamName As New TextBlock
                        Dim TextBlockVotePlayerTotal As New TextBlock
                        Dim GridVotesWrapper As New Grid
                        Dim GridTeamNameWrapper As New Grid
                        Dim GridPlayerNameWrapper As New Grid
                        Dim GridPlayerTotalWrapper As New Grid
                        Dim BorderVoteBlocker As New Border

                        ' Each row's label reads "x Votes", as in "2 Votes" for row 2. The "#
                        ' Votes" block shares its stack panel but starts collapsed.
                        TextBlockTotalVotes.Text = x & " Votes"
                        TextBlockTotalVotesObscure.Text = "# Votes"
                        TextBlockTotalVotesObscure.Visibility = Visibility.Collapsed
                        ' The separator draws a 1 px grey line on the top edge of its row, across
                        ' five columns.
                        BorderSeparator.BorderThickness = New Thickness(0, 1, 0, 0)
                        BorderSeparator.BorderBrush = New SolidColorBrush(Color.FromRgb(122, 122, 122))
                        Grid.SetRow(BorderSeparator, x)
                        Grid.SetColumnSpan(BorderSeparator, 5)
                        GridVotes.Children.Add(BorderSeparator)
                        TextBlockVotePlayerName.VerticalAlignment = VerticalAlignment.Center
                        TextBlockVotePlayerName.HorizontalAlignment = HorizontalAlignment.Left
                        GridVotesWrapper.RowDefinitions.Add(New RowDefinition)
                        GridVotesWrapper.RowDefinitions.Add(New RowDefinition)
                        GridVotesWrapper.RowDefinitions.Add(New RowDefinition)
                        ' Each wrapper has three rows, and its content sits in the middle row. The
                        ' 0.2/0.6/0.2 shares leave a fifth of the height as padding above and
                        ' below, or 0.15 for the player name.
                        GridVotesWrapper.RowDefinitions(0).Height = New GridLength(0.2, GridUnitType.Star)
                        GridVotesWrapper.RowDefinitions(1).Height = New GridLength(0.6, GridUnitType.Star)
                        GridVotesWrapper.RowDefinitions(2).Height = New GridLength(0.2, GridUnitType.Star)
                        GridTeamNameWrapper.RowDefinitions.Add(New RowDefinition)
                        GridTeamNameWrapper.RowDefinitions.Add(New RowDefinition)
                        GridTeamNameWrapper.RowDefinitions.Add(New RowDefinition)
                        GridTeamNameWrapper.RowDefinitions(0).Height = New GridLength(0.2, GridUnitType.Star)
                        GridTeamNameWrapper.RowDefinitions(1).Height = New GridLength(0.6, GridUnitType.Star)
                        GridTeamNameWrapper.RowDefinitions(2).Height = New GridLength(0.2, GridUnitType.Star)
                        GridTeamNameWrapper.ColumnDefinitions.Add(New ColumnDefinition)
                        GridTeamNameWrapper.ColumnDefinitions.Add(New ColumnDefinition)
                        GridTeamNameWrapper.ColumnDefinitions.Add(New ColumnDefinition)
                        ' The team wrapper's first column has zero width and its last takes a
                        ' tenth, so the team name in column 1 gets 90% of the width.
                        GridTeamNameWrapper.ColumnDefinitions(0).Width = New GridLength(0, GridUnitType.Star)
                        GridTeamNameWrapper.ColumnDefinitions(1).Width = New GridLength(0.9, GridUnitType.Star)
                        GridTeamNameWrapper.ColumnDefinitions(2).Width = New GridLength(0.1, GridUnitType.Star)
                        GridPlayerNameWrapper.RowDefinitions.Add(New RowDefinition)
                        GridPlayerNameWrapper.RowDefinitions.Add(New RowDefinition)
                        GridPlayerNameWrapper.RowDefinitions.Add(New RowDefinition)
                        GridPlayerNameWrapper.RowDefinitions(0).Height = New GridLength(0.15, GridUnitType.Star)
                        GridPlayerNameWrapper.RowDefinitions(1).Height = New GridLength(0.7, GridUnitType.Star)
                        GridPlayerNameWrapper.RowDefinitions(2).Height = New GridLength(0.15, GridUnitType.Star)
                        GridPlayerTotalWrapper.RowDefinitions.Add(New RowDefinition)
                        GridPlayerTotalWrapper.RowDefinitions.Add(New RowDefinition)
                        GridPlayerTotalWrapper.RowDefinitions.Add(New RowDefinition)
                        GridPlayerTotalWrapper.RowDefinitions(0).Height = New GridLength(0.2, GridUnitType.Star)
                        GridPlayerTotalWrapper.RowDefinitions(1).Height = New GridLength(0.6, GridUnitType.Star)
                        GridPlayerTotalWrapper.RowDefinitions(2).Height = New GridLength(0.2, GridUnitType.Star)
                        ' These names are the same strings passed to RegisterName below, so a
                        ' row's elements can be found by name using the row number.
                        StackPanelTotalVotes.Name = "StackPanel" & x & "VoteTitle"
                        TextBlockTotalVotes.Name = "TextBlock" & x & "VoteTitle"
                        TextBlockTotalVotesObscure.Name = "TextBlock" & x & "VoteTitleObscure"
                        TextBlockVoteTeamName.Name = "TextBlock" & x & "VoteTeamName"
                        ImageVotePlayerPicture.Name = "Image" & x & "VotePlayerPicture"
                        ImageVoteClubLogo.Name = "Image" & x & "VoteClubLogo"
                        TextBlockVotePlayerName.Name = "TextBlock" & x & "VotePlayerName"
                        TextBlockVotePlayerTotal.Name = "TextBlock" & x & "VotePlayerTotal"
                        TextBlockTotalVotes.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Me.Controller.Preferences.TextColour))
                        TextBlockTotalVotesObscure.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Me.Controller.Preferences.TextColour))
                        TextBlockVoteTeamName.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Me.Controller.Preferences.SecondaryTextColour))
                        TextBlockVotePlayerName.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Me.Controller.Preferences.TextColour))
                        TextBlockVotePlayerTotal.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Me.Controller.Preferences.TextColour))
                        TextBlockVoteTeamName.Opacity = 90
                        TextBlockVotePlayerName.Opacity = 90
                        TextBlockVotePlayerTotal.Opacity = 90
                        TextBlockTotalVotes.FontSize = FontSize
                        TextBlockTotalVotesObscure.FontSize = FontSize
                        TextBlockVoteTeamName.FontSize = FontSize
                        TextBlockVotePlayerName.FontSize = FontSize
                        TextBlockVotePlayerTotal.FontSize = FontSize
                        StackPanelTotalVotes.VerticalAlignment = VerticalAlignment.Center
                        TextBlockTotalVotesObscure.VerticalAlignment = VerticalAlignment.Center
                        TextBlockVoteTeamName.VerticalAlignment = VerticalAlignment.Center
                        TextBlockVotePlayerName.VerticalAlignment = VerticalAlignment.Center
                        TextBlockVotePlayerTotal.VerticalAlignment = VerticalAlignment.Center
                        TextBlockVotePlayerTotal.HorizontalAlignment = HorizontalAlignment.Center
                        ' Player names wrap first and are cut with an ellipsis only when even the
                        ' wrapped text does not fit. Team names are cut with an ellipsis too.
                        TextBlockVotePlayerName.TextWrapping = TextWrapping.Wrap
                        TextBlockTotalVotes.FontWeight = System.Windows.FontWeights.Medium
                        TextBlockTotalVotesObscure.FontWeight = System.Windows.FontWeights.Medium
                        TextBlockVoteTeamName.FontWeight = System.Windows.FontWeights.Medium
                        TextBlockVotePlayerName.FontWeight = System.Windows.FontWeights.Medium
                        TextBlockVotePlayerTotal.FontWeight = System.Windows.FontWeights.Medium
                        TextBlockTotalVotes.FontFamily = New FontFamily(Me.Controller.Preferences.FontHeadings)
                        TextBlockTotalVotesObscure.FontFamily = New FontFamily(Me.Controller.Preferences.FontHeadings)
                        TextBlockVoteTeamName.FontFamily = New FontFamily(Me.Controller.Preferences.FontVotes)
                        TextBlockVotePlayerName.FontFamily = New FontFamily(Me.Controller.Preferences.FontVotes)
                        TextBlockVotePlayerTotal.FontFamily = New FontFamily(Me.Controller.Preferences.FontVotes)
                        TextBlockVotePlayerName.TextTrimming = TextTrimming.CharacterEllipsis
                        TextBlockVoteTeamName.TextTrimming = TextTrimming.CharacterEllipsis
                        TextBlockVoteTeamName.FontStyle = FontStyles.Italic
                        ' The 25 px right margin keeps a wrapped player name clear of the total
                        ' column next to it.
                        StackPanelTotalVotes.Margin = New Thickness(5, 10, 10, 10)
                        TextBlockVotePlayerName.Margin = New Thickness(10, 0, 25, 0)
                        ImageVoteClubLogo.Margin = New Thickness(2, 2, 5, 2)
                        ImageVotePlayerPicture.Margin = New Thickness(2, 2, 5, 2)
                        ImageVoteClubLogo.MaxHeight = 50
                        ImageVoteClubLogo.MaxWidth = 80
                        ImageVotePlayerPicture.MaxHeight = 50
                        ImageVotePlayerPicture.MaxWidth = 80
                        ' A 40 px minimum height leaves room for a logo or picture of up to 50 px
                        ' when either kind of image is enabled for match votes.
                        If Votes.HasTeams = True And ClubLogoImageList.Count > 0 And Me.Controller.Preferences.ClubLogoMatchVotes = True Then
                            StackPanelTotalVotes.MinHeight = 40
                        End If
                        If PlayerImageList.Count > 0 And Me.Controller.Preferences.PlayerImagesMatchVotes = True Then
                            StackPanelTotalVotes.MinHeight = 40
                        End If
                        ' The row blocker is styled like the row-0 blocker: ThemeColour1 fill with
                        ' a ThemeColour2 border, and a 10 px left edge. It is right-aligned from
                        ' column 1 on, and collapsed when animations are off.
                        If Me.Controller.Preferences.UseAnimations = False Then BorderVoteBlocker.Visibility = Visibility.Collapsed
                        BorderVoteBlocker.BorderThickness = New Thickness(10, 2, 0, 2)
                        BorderVoteBlocker.BorderBrush = New SolidColorBrush(ColorConverter.ConvertFromString(Me.Controller.Preferences.ThemeColour2))
                        BorderVoteBlocker.HorizontalAlignment = Windows.HorizontalAlignment.Right
                        BorderVoteBlocker.Background = New SolidColorBrush(ColorConverter.ConvertFromString(Me.Controller.Preferences.ThemeColour1))
                        Grid.SetRow(BorderVoteBlocker, x)
                        Grid.SetColumn(BorderVoteBlocker, 1)
                        Grid.SetColumnSpan(BorderVoteBlocker, 5)
                        Grid.SetRow(GridVotesWrapper, x)
                        Grid.SetRow(ImageVotePlayerPicture, x)
                        Grid.SetRow(ImageVoteClubLogo, x)
                        Grid.SetRow(GridTeamNameWrapper, x)
                        Grid.SetRow(GridPlayerNameWrapper, x)
                        Grid.SetRow(GridPlayerTotalWrapper, x)
                        ' Row columns: 0 holds the vote label, 1 holds the club logo and team name
                        ' together, 2 the player picture, 3 the player name and 4 the total.
                        Grid.SetColumn(GridVotesWrapper, 0)
                        Grid.SetColumn(ImageVoteClubLogo, 1)
                        Grid.SetColumn(GridTeamNameWrapper, 1)
                        Grid.SetColumn(ImageVotePlayerPicture, 2)
                        Grid.SetColumn(GridPlayerNameWrapper, 3)
                        Grid.SetColumn(GridPlayerTotalWrapper, 4)
                        ' Inside each wrapper, the content goes in middle row 1, and the team name
                        ' also in middle column 1.
                        Grid.SetRow(StackPanelTotalVotes, 1)
                        Grid.SetRow(TextBlockVoteTeamName, 1)
                        Grid.SetRow(TextBlockVotePlayerName, 1)
                        Grid.SetRow(TextBlockVotePlayerTotal, 1)
                        Grid.SetColumn(TextBlockVoteTeamName, 1)
                        StackPanelTotalVotes.Children.Add(TextBlockTotalVotes)
                        StackPanelTotalVotes.Children.Add(TextBlockTotalVotesObscure)
                        GridVotesWrapper.Children.Add(StackPanelTotalVotes)
                        GridTeamNameWrapper.Children.Add(TextBlockVoteTeamName)
                        GridPlayerNameWrapper.Children.Add(TextBlockVotePlayerName)
                        GridPlayerTotalWrapper.Children.Add(TextBlockVotePlayerTotal)
                        ' Children added later draw on top of earlier ones at the same z-index, so
                        ' adding the blocker last lets it cover the rest of its row.
                        GridVotes.Children.Add(GridVotesWrapper)
                        GridVotes.Children.Add(GridTeamNameWrapper)
                        GridVotes.Children.Add(ImageVoteClubLogo)
                        GridVotes.Children.Add(ImageVotePlayerPicture)
                        GridVotes.Children.Add(GridPlayerNameWrapper)
                        GridVotes.Children.Add(GridPlayerTotalWrapper)
                        GridVotes.Children.Add(BorderVoteBlocker)
                        ' Registering a name already in this window's name scope throws, so names
                        ' from an earlier call are released first. The check looks at one name
                        ' only, and works because the nine names are always registered together
                        ' below.
                        If FindName("TextBlock" & x & "VoteTitle") IsNot Nothing Then
                            UnregisterName("StackPanel" & x & "VoteTitle")
                            UnregisterName("TextBlock" & x & "VoteTitle")
                            UnregisterName("TextBlock" & x & "VoteTitleObscure")
                            UnregisterName("TextBlock" & x & "VoteTeamName")
                            UnregisterName("TextBlock" & x & "VotePlayerName")
                            UnregisterName("TextBlock" & x & "VotePlayerTotal")
                            UnregisterName("Image" & x & "VoteClubLogo")
                            UnregisterName("Image" & x & "VotePlayerPicture")
                            UnregisterName("Border" & x & "VoteBlocker")
                        End If
                        ' The new row's elements are registered under the same names as before, so
                        ' lookups by name now return the elements of the freshly built row.
                        RegisterName("StackPanel" & x & "VoteTitle", StackPanelTotalVotes)
                        RegisterName("TextBlock" & x & "VoteTitle", TextBlockTotalVotes)
                        RegisterName("TextBlock" & x & "VoteTitleObscure", TextBlockTotalVotesObscure)
                        RegisterName("TextBlock" & x & "VotePlayerName", TextBlockVotePlayerName)
                        RegisterName("TextBlock" & x & "VoteTeamName", TextBlockVoteTeamName)
                        RegisterName("TextBlock" & x & "VotePlayerTotal", TextBlockVotePlayerTotal)
                        RegisterName("Image" & x & "VoteClubLogo", ImageVoteClubLogo)
                        RegisterName("Image" & x & "VotePlayerPicture", ImageVotePlayerPicture)
                        RegisterName("Border" & x & "VoteBlocker", BorderVoteBlocker)
                        i = i - 1
                    Next
                    ' The round box shows the starting round, which may come from StartRound.
                    textBoxRound.Text = CurrentRound
                    If Votes.GetTotalRounds <= 1 Then
                        ' With a single round there is nowhere to move, so next-round and the
                        ' round box are disabled.
                        ButtonNextRound.IsEnabled = False
                        textBoxRound.IsEnabled = False
                    End If
                    If CurrentRound <= 1 Then
                        ' On round 1, moving back a match or a round is disabled.
                        ButtonPreviousMatch.IsEnabled = False
                        ButtonPreviousRound.IsEnabled = False
                    End If
                Else
                    ' A vote file with no rounds disables Continue and every navigation button,
                    ' and the match name shows the reason instead.
                    ButtonContinuePresentation.IsEnabled = False
                    ButtonNextMatch.IsEnabled = False
                    ButtonPreviousMatch.IsEnabled = False
                    ButtonNextRound.IsEnabled = False
                    ButtonPreviousRound.IsEnabled = False
                    TextBlockMatchName.Text = "No Votes In Selected Vote File"
                End If
                TotalRounds = Votes.GetTotalRounds
                ' The total follows the round box, as in "\5" for five rounds. A file with no
                ' rounds shows "\0".
                TextBlockTotalRounds.Text = "\" & TotalRounds

                ' Override final results with Custom Slides if present for this presentation
                Dim CustomSlideBySchedule As New List(Of Dictionary(Of String, String))
                CustomSlideBySchedule.AddRange(Controller.DatabaseCustomSlides.GetCustomSlidesByVoteFileAndRoundPosition("Global", -1, -1, True))
                CustomSlideBySchedule.AddRange(Controller.DatabaseCustomSlides.GetCustomSlidesByVoteFileAndRoundPosition(Schedule(ScheduleIndex)("VoteFileName"), -1, -1, True))
                ' Custom slides are looked up for "Global" and for this vote file's name. If
                ' either search returns anything, the final results are replaced by the custom
                ' slides.
                If CustomSlideBySchedule.Count > 0 Then
                    FinalResultsCustomSlideOverride = True
                Else
                    FinalResultsCustomSlideOverride = False
                End If

                ' Hide votes if specified in Preferences
                If Controller.Preferences.AutoHideTotalsRound <= CurrentRound And Controller.Preferences.AutoHideTotalsRound > 0 Then
                    ' Totals hide from AutoHideTotalsRound on, and a value of 0 turns this off.
                    ' For example, a value of 3 hides totals when starting at round 3 or later.
                    ' Starting at round 2 shows them again if they were hidden.
                    ToggleVoteTotalsVisibility("Hide")
                ElseIf VoteTotalsHidden = True Then
                    ToggleVoteTotalsVisibility("Show")
                End If

                ' Adjust size of GridMatchVotesWrapper
                If Controller.Preferences.BottomImage = "None" Or
                    ((Controller.Preferences.BottomImage.Contains("Sponsor") = False Or SponsorImageLocationList(ScheduleIndex).Count = 0) And
                    (Controller.Preferences.BottomImage.Contains("Logo") = False Or LogoImageLocationList(ScheduleIndex).Count = 0)) Then
                    ' The votes area spans 3 rows when no bottom image will be shown. That happens
                    ' when BottomImage is "None", or when neither a sponsor choice nor a logo
                    ' choice has images for this schedule entry. For example, "Sponsor" with an
                    ' empty sponsor list gives 3; otherwise the area spans 2 rows.
                    Grid.SetRowSpan(GridMatchVotesWrapper, 3)
                Else
                    Grid.SetRowSpan(GridMatchVotesWrapper, 2)
                End If

                ' Show leaderboard if specified in Preferences
                If Me.Controller.Preferences.StartOnLeaderboardMidPresentation = True And CurrentRound > 1 And CustomSlideActive = False Then
                    ' Opening straight on the leaderboard only happens mid-presentation (round 2
                    ' or later) and never while a custom slide is shown.
                    ButtonFullLeaderboard.RaiseEvent(New RoutedEventArgs(Primitives.ButtonBase.ClickEvent))
                End If
            Else

                ' IsVotesPresentation = False

                ' Get the Custom Slide Group
                Dim CustomSlideGroupName As String = Me.Controller.DatabaseCustomSlides.GetCustomSlideGroupNameByGroupID(Schedule(ScheduleIndex)("CustomSlideGroupID"))
                ' A custom slide group is turned into a single round "1". Its match count is the
                ' number of slides in the group, and the round wrapper is hidden because there is
                ' no round to choose.
                AllVotesByRound = Votes.GetSlidesFromCustomSlideGroup(CustomSlideGroupName)
                ' Add cannot collide here because MatchesInAllRounds was replaced with an empty
                ' dictionary in the reset above.
                MatchesInAllRounds.Add("1", Me.Controller.DatabaseCustomSlides.GetCustomSlidesBySlideGroup(CustomSlideGroupName, True).Count)
                RoundNames.Add("1")
                textBoxRound.Text = CurrentRound
                WrapPanelRoundWrapper.Visibility = Visibility.Hidden
            End If

            ' Confirm initialisation
            CurrentlyInitialised = True

            ' Decide whether to restart autorun at the end of the round
            If AutoRunRestart = True And AutoRunActive = False And (CustomSlideActive = False Or Me.Controller.Preferences.AutoRunPauseOnCustomSlide = False) Then
                ' CurrentlyInitialised is set even when the vote file was invalid; only an
                ' exception keeps it False. Autorun restarts only if it was running at the start,
                ' is not running now, and no custom slide is active unless the preference allows
                ' running on custom slides.
                EnableAutoRun(False, False)
                AutoRunRestart = False
            End If

        Catch ex As Exception
            ' The error is logged under this method's name and then shown. Nothing is rethrown, so
            ' the caller sees the call finish normally.
            Me.Controller.LogEvent("VoteCount - InitialisePresentation", ex.Message)
            MessageBox.Show("Error: " & ex.Message)
        End Try

    End Sub

#End Region

End Class
