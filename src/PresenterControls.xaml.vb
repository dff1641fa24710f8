' Mirrors and drives a running presentation window from a separate control panel. Presentations
' register through AddActivePresentation and are listed by title. Linking one through
' InitaliseLinkedPresentation subscribes to its events, so match loads, vote reveals, custom
' slides and mode changes redraw the vote grid, leaderboard, state text and button captions here.
' The panel's buttons act on the linked window by raising click events on its own buttons or
' calling its toggle methods, and each such click starts a 200 ms timer during which further
' clicks are ignored. LinkedPresentationActive is checked before most work, and UnlinkPresentation
' returns the flag and the UI to the unlinked state.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Threading

Public Class PresenterControls
    Public Votes As New VoteClass
    ''' <summary>
    ''' Running presentations keyed by title, with the VoteCount windows stored as Object and read
    ''' back by InitaliseLinkedPresentation. Entries are added by AddActivePresentation, which
    ''' ignores duplicate titles, and removed by ActivePresentationClosed when a presentation raises
    ''' Closed.
    ''' </summary>
    Private ActivePresentationList As New Dictionary(Of String, Object)
    ''' <summary>
    ''' The presentation this panel controls. It starts as a VoteCount built from an empty schedule
    ''' list, and UnlinkPresentation resets it the same way, so reads such as CustomSlideActive in
    ''' DetachCustomSlideVideoHandlers always have an object to read, even when nothing is linked.
    ''' </summary>
    Private LinkedPresentation As VoteCount = New VoteCount(New List(Of Dictionary(Of String, String)))
#Disable Warning BC42105 ' Function doesn't return a value on all code paths
#Disable Warning BC42105 ' Function doesn't return a value on all code paths
    ''' <summary>
    ''' Shared by every PresenterControls instance; used here for LogEvent and for reading
    ''' Preferences when drawing vote previews.
    ''' </summary>
    Private Shared Controller As New Controller 'Creates instance to call controller sub-routines
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
    ''' <summary>
    ''' Set by DisplayCustomSlide when slide content is hidden, so UpdateMatch keeps the locally set
    ''' continue caption instead of copying the presentation's. UpdateMatch, UpdateDisplayedVotes
    ''' and ClearVoteData reset it to False.
    ''' </summary>
    Private OverrideContinueText As Boolean = False
    ''' <summary>
    ''' Gate checked by most methods before doing anything. InitaliseLinkedPresentation sets it True
    ''' and UnlinkPresentation sets it False.
    ''' </summary>
    Private LinkedPresentationActive As Boolean = False
    ''' <summary>
    ''' Title of the linked presentation, used to reselect it in ComboBoxSelectPresentation when
    ''' UpdateActivePresentationList rebuilds the list; empty when unlinked.
    ''' </summary>
    Private LinkedPresentationName As String = ""
    ''' <summary>
    ''' Local preview of the current custom slide shown in ContentControlCustomSlideSample. It is
    ''' only built here for slides without video, and ClearCustomSlide clears it and replaces it
    ''' with an empty template.
    ''' </summary>
    Private CurrentCustomSlideObject As New CustomSlideTemplate
    Public FinalResultsScreenObject As FinalResults
    ''' <summary>
    ''' Debounce for the presenter buttons: started after each forwarded click and stopped by its
    ''' first Tick, so any click arriving while it is enabled is ignored.
    ''' </summary>
    Private TimerDisableKeyPress As New DispatcherTimer

    ''' <summary>
    ''' Puts the panel in its unlinked state: link-dependent panels are collapsed, every
    ''' presentation button is disabled and a red prompt asks for a link.
    ''' InitaliseLinkedPresentation reverses these settings and UnlinkPresentation restores them.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        GridFullLeaderboardControls.Visibility = Visibility.Collapsed
        TextBlockFullLeaderboardHeader.Visibility = Visibility.Collapsed
        ButtonUnlinkPresentation.Visibility = Visibility.Collapsed
        ButtonMinimiseLinkedPresentation.Visibility = Visibility.Collapsed
        ButtonCloseLinkedPresentation.Visibility = Visibility.Collapsed
        ContentControlCustomSlideSample.Visibility = Visibility.Collapsed
        WrapPanelCustomSlideVideoControls.Visibility = Visibility.Collapsed
        TextBlockCurrentMatchHeader.Text = ""
        ButtonNextMatch.IsEnabled = False
        ButtonPreviousMatch.IsEnabled = False
        ButtonNextRound.IsEnabled = False
        ButtonPreviousRound.IsEnabled = False
        ButtonContinue.IsEnabled = False
        ButtonToggleAutoRun.IsEnabled = False
        ButtonToggleCarousel.IsEnabled = False
        ButtonToggleButtons.IsEnabled = False
        ButtonToggleVoteTotalVisibility.IsEnabled = False
        ButtonFullLeaderboard.IsEnabled = False
        ComboBoxPresentationName.IsEnabled = False
        ' This red prompt is the same text UnlinkPresentation writes, so an unlinked panel looks
        ' the same at start-up and after unlinking.
        TextBlockCurrentState.Text = "Link Presentation to use Presenter Controls"
        TextBlockCurrentState.Foreground = Brushes.Red
        TextBlockCurrentState.FontWeight = FontWeights.ExtraBold
        ' 200 ms lockout. A second click 150 ms after the first finds the timer still enabled and
        ' is dropped, while a click after the Tick has stopped the timer is accepted.
        TimerDisableKeyPress.Interval = TimeSpan.FromMilliseconds(200)
        ' EnableKeyPress is the Tick handler. It stops the timer, so each DisableKeyPress produces
        ' at most one Tick.
        AddHandler TimerDisableKeyPress.Tick, AddressOf EnableKeyPress

    End Sub

    ''' <summary>
    ''' Links the panel to the named running presentation. It clears any prior link, takes the
    ''' VoteCount from ActivePresentationList, enables the controls, subscribes to the
    ''' presentation's events and then reads its current state once. Any exception is logged and
    ''' shown in a message box.
    ''' </summary>
    Private Sub InitaliseLinkedPresentation(PresentationName As String)
        Try 'Checks for errors
            ' Must come first. UnlinkPresentation, through ClearVoteData, empties
            ' ComboBoxPresentationName and detaches the video handlers, so relinking does not add
            ' the schedule titles a second time.
            UnlinkPresentation() 'Clears previously linked presentation
            ' An unknown name makes the dictionary lookup throw KeyNotFoundException, which lands
            ' in the Catch. The Object value is converted to VoteCount implicitly.
            LinkedPresentation = ActivePresentationList(PresentationName)
            LinkedPresentationName = LinkedPresentation.PresentationTitle
            ' Set before the Update calls below, because each of them returns without doing
            ' anything while the flag is False.
            LinkedPresentationActive = True
            ButtonUnlinkPresentation.Visibility = Visibility.Visible
            ButtonMinimiseLinkedPresentation.Visibility = Visibility.Visible
            ButtonCloseLinkedPresentation.Visibility = Visibility.Visible
            ' The schedule navigation panel only appears when the schedule has two or more
            ' presentations; with a single entry it stays collapsed.
            If LinkedPresentation.Schedule.Count > 1 Then
                WrapPanelSchedulePresentations.Visibility = Visibility.Visible
            Else
                WrapPanelSchedulePresentations.Visibility = Visibility.Collapsed
            End If
            ' Fills the schedule dropdown with each scheduled presentation's title in schedule
            ' order. ComboBoxPresentationName_SelectionChanged sends a chosen title back to the
            ' presentation.
            For Each PresentationDictionary As Dictionary(Of String, String) In LinkedPresentation.Schedule
                ComboBoxPresentationName.Items.Add(PresentationDictionary("PresentationTitle"))
            Next
            ' The small leaderboard header is shown and the full leaderboard paging controls stay
            ' hidden until UpdateFullLeaderboardSetting finds the full leaderboard open.
            TextBlockFullLeaderboardHeader.Visibility = Visibility.Visible
            GridFullLeaderboardControls.Visibility = Visibility.Collapsed
            ButtonNextMatch.IsEnabled = True
            ButtonPreviousMatch.IsEnabled = True
            ButtonNextRound.IsEnabled = True
            ButtonPreviousRound.IsEnabled = True
            ButtonContinue.IsEnabled = True
            ButtonToggleAutoRun.IsEnabled = True
            ButtonToggleCarousel.IsEnabled = True
            ButtonToggleButtons.IsEnabled = True
            ButtonToggleVoteTotalVisibility.IsEnabled = True
            ButtonFullLeaderboard.IsEnabled = True
            ComboBoxPresentationName.IsEnabled = True
            ' Through these subscriptions the presentation pushes its changes here. The handlers
            ' take no event arguments and read everything they need directly from
            ' LinkedPresentation.
            AddHandler LinkedPresentation.MatchLoaded, AddressOf UpdateMatch 'When a match is loaded on the active presentation
            AddHandler LinkedPresentation.VoteDisplayed, AddressOf UpdateDisplayedVotes 'When a vote is shown on the active presentation
            AddHandler LinkedPresentation.ButtonVisibilityToggled, AddressOf UpdateButtonVisibilitySetting 'When the buttons are toggle on or off in the active presentation
            AddHandler LinkedPresentation.FullLeaderboardDisplayed, AddressOf UpdateFullLeaderboardSetting 'When the full leaderboard is showing or hiding in the active presentation
            AddHandler LinkedPresentation.FinalResultsDisplayed, AddressOf UpdateFinalResultsSetting 'When the final results slide is showing or hiding in the active presentation
            AddHandler LinkedPresentation.VoteTotalsVisibilityToggled, AddressOf UpdateVoteTotalsVisibilitySetting 'When the vote totals and leaderboard are toggles on or off in the active presentation
            AddHandler LinkedPresentation.AutoRunToggled, AddressOf UpdateAutoRunSetting 'When the presentation's autorun changes
            AddHandler LinkedPresentation.CarouselToggled, AddressOf UpdateCarouselSetting 'When the presentation's carousel changes
            ' Lets the panel unlink itself when the linked window closes; UnlinkPresentation
            ' detaches this handler when it drops the link.
            AddHandler LinkedPresentation.Closed, AddressOf LinkedPresentationClosed 'When the active presentation is closed
            AddHandler LinkedPresentation.NewScheduledPresentationLoaded, AddressOf UpdatePresentationSettings 'To get the number of rounds in the schedule
            AddHandler LinkedPresentation.HiddenSlideContentShown, AddressOf ShowHiddenSlideContent 'For showing hidden slide content

            'Sets up current state
            UpdateButtonVisibilitySetting()
            UpdateFullLeaderboardSetting()
            UpdateVoteTotalsVisibilitySetting()
            UpdateAutoRunSetting()
            UpdateCarouselSetting()
            UpdatePresentationSettings()
            ' Schedule total shown beside the current position from UpdateMatchDetails; for
            ' example, a three-entry schedule shows " /3".
            TextBlockTotalSchedulePresentations.Text = " /" & LinkedPresentation.Schedule.Count
            ' Runs last, after the flags and team column widths are set, to draw the current match
            ' details, votes and leaderboard.
            UpdateMatch()
        Catch Ex As Exception
            Controller.LogEvent("PresenterControls - InitaliseLinkedPresentation", Ex) 'Logs error in error log file
            MessageBox.Show(Ex.Message, "Error")
        End Try
    End Sub

    ''' <summary>
    ''' Returns every match, round and state display to its empty form, with " /??" for unknown
    ''' totals, and drops any custom slide preview. UnlinkPresentation calls it after the link flag
    ''' is already False.
    ''' </summary>
    Private Sub ClearVoteData()
        Try 'Checks for errors
            TextBlockCurrentMatchHeader.Text = ""
            TextBlockRound.Text = ""
            TextBlockMatchNumber.Text = ""
            TextBlockSchedulePresentation.Text = ""
            TextBlockTotalRounds.Text = " /??"
            TextBlockTotalMatches.Text = " /??"
            TextBlockTotalSchedulePresentations.Text = " /??"
            TextBlockCurrentState.Text = "Nothing"
            TextBlockCurrentState.FontWeight = FontWeights.ExtraBold
            TextBlockCurrentState.Foreground = Brushes.Red
            ' Clearing the items can raise SelectionChanged;
            ' ComboBoxPresentationName_SelectionChanged does nothing while the link flag is False.
            ComboBoxPresentationName.Items.Clear()
            TextBlockContinuePresentationText.Text = "Continue"
            GridMatchVotes.Children.Clear()
            GridLeaderboard.Children.Clear()
            GridFullLeaderboardControls.Visibility = Visibility.Collapsed
            TextBlockFullLeaderboardHeader.Visibility = Visibility.Collapsed
            ClearCustomSlide()
            OverrideContinueText = False
        Catch Ex As Exception
            Controller.LogEvent("PresenterControls - ClearVoteData", Ex) 'Logs error in error log file
            MessageBox.Show(Ex.Message, "Error")
        End Try
    End Sub

    ''' <summary>
    ''' Applies per-presentation layout and also runs on NewScheduledPresentationLoaded. The team
    ''' name columns in both grids are set to width 0 when the votes have no teams and to 70 px
    ''' otherwise, and the round total and title are refreshed.
    ''' </summary>
    Private Sub UpdatePresentationSettings()
        If LinkedPresentation.Votes.HasTeams = False Then
            ColumnDefinitionGridVotesTeamName.Width = New GridLength(0)
            ColumnDefinitionGridLeaderboardTeamName.Width = New GridLength(0)
        Else
            ColumnDefinitionGridVotesTeamName.Width = New GridLength(70)
            ColumnDefinitionGridLeaderboardTeamName.Width = New GridLength(70)
        End If
        TextBlockTotalRounds.Text = " /" & LinkedPresentation.TotalRounds
        ' Shows the current title in the schedule dropdown.
        ' ComboBoxPresentationName_SelectionChanged skips a title equal to PresentationTitle, so
        ' this sends nothing back.
        ComboBoxPresentationName.Text = LinkedPresentation.PresentationTitle
    End Sub

    ''' <summary>
    ''' Rebuilds ComboBoxSelectPresentation from the keys of ActivePresentationList, with one
    ''' ComboBoxItem per title, then tries to keep the linked presentation selected.
    ''' </summary>
    Private Sub UpdateActivePresentationList()
        Try 'Checks for errors        
            ' Cleared first so the dropdown holds exactly the current keys, with no entries left
            ' over from closed presentations.
            ComboBoxSelectPresentation.Items.Clear() 'Removes all items from dropdown 
            For Each ActivePresentation As KeyValuePair(Of String, Object) In ActivePresentationList 'Loops through each active presentation
                Dim NewPresentationSelectionItem As New ComboBoxItem
                NewPresentationSelectionItem.Content = ActivePresentation.Key
                ComboBoxSelectPresentation.Items.Add(NewPresentationSelectionItem)
            Next
            ComboBoxSelectPresentation.SelectedValue = LinkedPresentationName 'Sets selected value as name
            ' If nothing ended up selected and the list has items, the first title is selected so
            ' ButtonLinkPresentation_Click has a value. With an empty list the selection stays at
            ' -1.
            If ComboBoxSelectPresentation.SelectedIndex = -1 And ComboBoxSelectPresentation.Items.Count > 0 Then
                ComboBoxSelectPresentation.SelectedIndex = 0
            End If
        Catch Ex As Exception
            Controller.LogEvent("PresenterControls - UpdateActivePresentationList", Ex) 'Logs error in error log file
            MessageBox.Show(Ex.Message, "Error")
        End Try
    End Sub

    ''' <summary>
    ''' Handler for MatchLoaded and the final step of linking. It redraws the details and votes,
    ''' then copies the presentation's continue caption unless a hidden custom slide has claimed it.
    ''' </summary>
    Private Sub UpdateMatch()
        If LinkedPresentationActive = True Then
            ' Reset before redrawing, because DisplayCustomSlide, reached through
            ' UpdateMatchVotes, may set it again for the new match.
            OverrideContinueText = False
            ' Order matters: UpdateMatchDetails clears the previous custom slide preview before
            ' UpdateMatchVotes may show the new one.
            UpdateMatchDetails()
            UpdateMatchVotes()
            If OverrideContinueText = False Then
                TextBlockContinuePresentationText.Text = LinkedPresentation.TextBlockContinuePresentationText.Text
            End If
            ' Restores the normal captions that UpdateFinalResultsSetting replaces while the final
            ' results slides are showing.
            ButtonNextMatch.Content = "Next Match"
            ButtonPreviousMatch.Content = "Previous Match"
        End If
    End Sub

    ''' <summary>
    ''' Fills the header fields from the presentation. ScheduleIndex and CurrentMatch are shown
    ''' one-based, so CurrentMatch 0 displays as "1" next to, for example, " /6" from
    ''' TotalMatchesInRound, while CurrentRound is shown as given. It then clears any custom slide
    ''' preview and redraws the leaderboard.
    ''' </summary>
    Private Sub UpdateMatchDetails() 'Updates displayed votes on current match screen
        If LinkedPresentationActive = True Then
            Try 'Checks for errors
                TextBlockSchedulePresentation.Text = LinkedPresentation.ScheduleIndex + 1
                TextBlockCurrentMatchHeader.Text = LinkedPresentation.CurrentMatchName
                TextBlockRound.Text = LinkedPresentation.CurrentRound
                TextBlockMatchNumber.Text = LinkedPresentation.CurrentMatch + 1
                TextBlockTotalMatches.Text = " /" & LinkedPresentation.TotalMatchesInRound
                ClearCustomSlide()
                UpdateLeaderboard()
            Catch Ex As Exception
                Controller.LogEvent("PresenterControls - UpdateMatchDetails", Ex) 'Logs error in error log file
                MessageBox.Show(Ex.Message, "Error")
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Draws the current match into GridMatchVotes. An active custom slide is shown as a preview,
    ''' zero vote getters give a single "No Votes" line, and otherwise there is one four-column row
    ''' per CurrentMatchVotes entry: vote title, team, player and running total. Rows not yet
    ''' revealed are greyed or hidden, depending on the preferences.
    ''' </summary>
    Private Sub UpdateMatchVotes()
        Try 'Checks for errors
            If LinkedPresentationActive = True Then
                Try 'Checks for errors
                    TextBlockCurrentState.Text = "Showing Match Votes"
                    TextBlockCurrentState.Foreground = Brushes.Black
                    TextBlockCurrentState.FontWeight = FontWeights.Normal
                    ' Both the children and the row definitions are cleared so the row count
                    ' matches this match's entries. UpdateDisplayedVotes bounds its lookups by
                    ' RowDefinitions.Count.
                    GridMatchVotes.Children.Clear()
                    GridMatchVotes.RowDefinitions.Clear()
                    ' A custom slide replaces the vote table entirely. The slide ID comes from the
                    ' presentation.
                    If LinkedPresentation.CustomSlideActive = True Then
                        DisplayCustomSlide(LinkedPresentation.CurrentCustomSlideID)
                    Else
                        If LinkedPresentation.CurrentVoteGetters > 0 Then
                            Dim RowCount As Integer = 0
                            Dim VoteControls As New List(Of TextBlock)
                            For Each Vote As KeyValuePair(Of String, Double) In LinkedPresentation.CurrentMatchVotes
                                Dim NewTextBlockTitle As New TextBlock
                                Dim NewTextBlockTeamName As New TextBlock
                                Dim NewTextBlockPlayerName As New TextBlock
                                Dim NewTextBlockPlayerVoteTotal As New TextBlock
                                ' The Double converts to text implicitly, so a value of 3 shows as
                                ' "3 Votes".
                                NewTextBlockTitle.Text = Vote.Value & " Votes"
                                NewTextBlockPlayerName.Text = Vote.Key
                                ' The tool tip carries the full name because CharacterEllipsis
                                ' trimming can cut it short in a narrow column.
                                NewTextBlockPlayerName.ToolTip = Vote.Key
                                NewTextBlockPlayerName.TextTrimming = TextTrimming.CharacterEllipsis
                                NewTextBlockTeamName.TextTrimming = TextTrimming.CharacterEllipsis
                                NewTextBlockTitle.TextTrimming = TextTrimming.CharacterEllipsis
                                ' The running total shown is the leaderboard value plus this
                                ' match's votes; for example, 7 on the leaderboard and 3 here
                                ' shows 10. A player absent from the leaderboard shows only the
                                ' match value.
                                If LinkedPresentation.Leaderboard.ContainsKey(Vote.Key) = True Then
                                    NewTextBlockPlayerVoteTotal.Text =
                                        LinkedPresentation.Leaderboard(Vote.Key) + Vote.Value
                                Else
                                    NewTextBlockPlayerVoteTotal.Text = Vote.Value
                                End If
                                ' A player with no entry in PlayerTeamList gets an empty team
                                ' cell.
                                If LinkedPresentation.PlayerTeamList.ContainsKey(Vote.Key) = True Then
                                    NewTextBlockTeamName.Text = LinkedPresentation.PlayerTeamList(Vote.Key)
                                    NewTextBlockTeamName.ToolTip = LinkedPresentation.PlayerTeamList(Vote.Key)
                                End If
                                NewTextBlockTitle.FontSize = 18
                                NewTextBlockTeamName.FontSize = 18
                                NewTextBlockPlayerName.FontSize = 18
                                NewTextBlockPlayerVoteTotal.FontSize = 18
                                NewTextBlockTeamName.FontStyle = FontStyles.Italic
                                NewTextBlockPlayerVoteTotal.HorizontalAlignment = HorizontalAlignment.Center
                                NewTextBlockPlayerName.Margin = New Thickness(5, 0, 5, 0)
                                ' Each name is a prefix plus the row index, so
                                ' UpdateDisplayedVotes can find the cells for a reveal index by
                                ' name.
                                NewTextBlockTitle.Name = "TextBlockTitle" & RowCount
                                NewTextBlockTeamName.Name = "TextBlockTeamName" & RowCount
                                NewTextBlockPlayerName.Name = "TextBlockPlayerName" & RowCount
                                NewTextBlockPlayerVoteTotal.Name = "TextBlockPlayerTotal" & RowCount
                                ' VB And binds tighter than Or, so this reads: (revealing from top
                                ' and the row is before the reveal index, or revealing from bottom
                                ' and the row is after it) and previews are enabled. With five
                                ' rows, a top reveal and reveal index 2, rows 0 and 1 are drawn
                                ' black and rows 2 to 4 fall to the Else branch.
                                If (LinkedPresentation.RevealFromTop = True And RowCount < LinkedPresentation.CurrentRevealIndex Or LinkedPresentation.RevealFromTop = False And RowCount > LinkedPresentation.CurrentRevealIndex) And Controller.Preferences().PresenterControlsShowVotePreviews = True Then
                                    NewTextBlockTeamName.Foreground = Brushes.Black
                                    NewTextBlockPlayerName.Foreground = Brushes.Black
                                    NewTextBlockPlayerVoteTotal.Foreground = Brushes.Black
                                Else
                                    ' Unrevealed rows are drawn light grey (184, 184, 184) when
                                    ' previews are on. When previews are off, the team, name and
                                    ' total are Hidden, so they keep their space, and only the
                                    ' vote title stays visible.
                                    If Controller.Preferences().PresenterControlsShowVotePreviews = True Then
                                        NewTextBlockTeamName.Foreground = New SolidColorBrush(Color.FromRgb(184, 184, 184))
                                        NewTextBlockPlayerName.Foreground = New SolidColorBrush(Color.FromRgb(184, 184, 184))
                                        NewTextBlockPlayerVoteTotal.Foreground = New SolidColorBrush(Color.FromRgb(184, 184, 184))
                                    Else
                                        NewTextBlockTeamName.Visibility = Visibility.Hidden
                                        NewTextBlockPlayerName.Visibility = Visibility.Hidden
                                        NewTextBlockPlayerVoteTotal.Visibility = Visibility.Hidden
                                    End If
                                End If
                                ' Each row may range from 30 to 50 px in height.
                                Dim NewRow As New RowDefinition
                                NewRow.MinHeight = 30
                                NewRow.MaxHeight = 50
                                GridMatchVotes.RowDefinitions.Add(NewRow)
                                Grid.SetColumn(NewTextBlockTitle, 0)
                                Grid.SetColumn(NewTextBlockTeamName, 1)
                                Grid.SetColumn(NewTextBlockPlayerName, 2)
                                Grid.SetColumn(NewTextBlockPlayerVoteTotal, 3)
                                Grid.SetRow(NewTextBlockTitle, RowCount)
                                Grid.SetRow(NewTextBlockTeamName, RowCount)
                                Grid.SetRow(NewTextBlockPlayerName, RowCount)
                                Grid.SetRow(NewTextBlockPlayerVoteTotal, RowCount)
                                GridMatchVotes.Children.Add(NewTextBlockTitle)
                                GridMatchVotes.Children.Add(NewTextBlockTeamName)
                                GridMatchVotes.Children.Add(NewTextBlockPlayerName)
                                GridMatchVotes.Children.Add(NewTextBlockPlayerVoteTotal)
                                VoteControls.Clear()
                                VoteControls.Add(NewTextBlockTitle)
                                VoteControls.Add(NewTextBlockTeamName)
                                VoteControls.Add(NewTextBlockPlayerName)
                                VoteControls.Add(NewTextBlockPlayerVoteTotal)
                                ' RegisterName throws if the name is already registered in this
                                ' control's namescope, and names from the previous draw stay
                                ' registered after Children.Clear. So any existing set for this
                                ' row index is removed first. Only the title name is checked,
                                ' because the four names are registered and unregistered together
                                ' here.
                                If Not Me.FindName("TextBlockTitle" & RowCount) Is Nothing Then
                                    Me.UnregisterName("TextBlockTitle" & RowCount)
                                    Me.UnregisterName("TextBlockTeamName" & RowCount)
                                    Me.UnregisterName("TextBlockPlayerName" & RowCount)
                                    Me.UnregisterName("TextBlockPlayerTotal" & RowCount)
                                End If
                                Me.RegisterName("TextBlockTitle" & RowCount, NewTextBlockTitle)
                                Me.RegisterName("TextBlockTeamName" & RowCount, NewTextBlockTeamName)
                                Me.RegisterName("TextBlockPlayerName" & RowCount, NewTextBlockPlayerName)
                                Me.RegisterName("TextBlockPlayerTotal" & RowCount, NewTextBlockPlayerVoteTotal)
                                RowCount = RowCount + 1
                            Next
                        Else
                            Dim NoVotesTextBlock As New TextBlock
                            NoVotesTextBlock.Text = "No Votes for Match"
                            ' FontSize is a Double; the string "20" is converted implicitly.
                            NoVotesTextBlock.FontSize = "20"
                            NoVotesTextBlock.HorizontalAlignment = HorizontalAlignment.Center
                            ' Spans all four columns so the message sits across the whole table.
                            Grid.SetColumnSpan(NoVotesTextBlock, 4)
                            GridMatchVotes.Children.Add(NoVotesTextBlock)
                        End If
                    End If
                Catch Ex As Exception
                    Controller.LogEvent("PresenterControls - UpdateMatchVotes", Ex) 'Logs error in error log file
                    MessageBox.Show(Ex.Message, "Error")
                End Try
            End If
        Catch Ex As Exception
            Controller.LogEvent("PresenterControls - UpdateMatchVotes", Ex) 'Logs error in error log file
            MessageBox.Show(Ex.Message, "Error")
        End Try
    End Sub

    ''' <summary>
    ''' Redraws GridLeaderboard with one fixed 30 px row per Leaderboard entry. The rank column is
    ''' the iteration position plus one, so ranks follow the order in which
    ''' LinkedPresentation.Leaderboard enumerates. Cells get their own name prefixes and are
    ''' registered the same way as in UpdateMatchVotes.
    ''' </summary>
    Private Sub UpdateLeaderboard()
        If LinkedPresentationActive = True Then
            Try 'Checks for errors
                GridLeaderboard.Children.Clear()
                GridLeaderboard.RowDefinitions.Clear()
                Dim RowCount As Integer = 0
                For Each Vote As KeyValuePair(Of String, Double) In LinkedPresentation.Leaderboard
                    Dim NewTextBlockTitle As New TextBlock
                    Dim NewTextBlockTeamName As New TextBlock
                    Dim NewTextBlockPlayerName As New TextBlock
                    Dim NewTextBlockPlayerVoteTotal As New TextBlock
                    ' Rank is one-based: the first entry enumerated shows "1".
                    NewTextBlockTitle.Text = RowCount + 1
                    NewTextBlockPlayerName.Text = Vote.Key
                    NewTextBlockPlayerName.ToolTip = Vote.Key
                    NewTextBlockPlayerVoteTotal.Text = Vote.Value
                    NewTextBlockPlayerName.TextTrimming = TextTrimming.CharacterEllipsis
                    NewTextBlockTeamName.TextTrimming = TextTrimming.CharacterEllipsis
                    If LinkedPresentation.PlayerTeamList.ContainsKey(Vote.Key) = True Then
                        NewTextBlockTeamName.Text = LinkedPresentation.PlayerTeamList(Vote.Key)
                        NewTextBlockTeamName.ToolTip = LinkedPresentation.PlayerTeamList(Vote.Key)
                    End If
                    NewTextBlockTitle.Name = "TextBlockLeaderboardTitle" & RowCount
                    NewTextBlockTeamName.Name = "TextBlockLeaderboardTeamName" & RowCount
                    NewTextBlockPlayerName.Name = "TextBlockLeaderboardPlayerName" & RowCount
                    NewTextBlockPlayerVoteTotal.Name = "TextBlockLeaderboardPlayerTotal" & RowCount
                    NewTextBlockTitle.FontSize = 18
                    NewTextBlockTeamName.FontSize = 18
                    NewTextBlockPlayerName.FontSize = 18
                    NewTextBlockPlayerVoteTotal.FontSize = 18
                    NewTextBlockTeamName.FontStyle = FontStyles.Italic
                    NewTextBlockTitle.HorizontalAlignment = HorizontalAlignment.Center
                    NewTextBlockPlayerVoteTotal.HorizontalAlignment = HorizontalAlignment.Center
                    NewTextBlockPlayerName.Margin = New Thickness(10, 0, 5, 0)
                    Dim NewRow As New RowDefinition
                    NewRow.Height = New GridLength(30)
                    GridLeaderboard.RowDefinitions.Add(NewRow)
                    Grid.SetColumn(NewTextBlockTitle, 0)
                    Grid.SetColumn(NewTextBlockTeamName, 1)
                    Grid.SetColumn(NewTextBlockPlayerName, 2)
                    Grid.SetColumn(NewTextBlockPlayerVoteTotal, 3)
                    Grid.SetRow(NewTextBlockTitle, RowCount)
                    Grid.SetRow(NewTextBlockTeamName, RowCount)
                    Grid.SetRow(NewTextBlockPlayerName, RowCount)
                    Grid.SetRow(NewTextBlockPlayerVoteTotal, RowCount)
                    GridLeaderboard.Children.Add(NewTextBlockTitle)
                    GridLeaderboard.Children.Add(NewTextBlockTeamName)
                    GridLeaderboard.Children.Add(NewTextBlockPlayerName)
                    GridLeaderboard.Children.Add(NewTextBlockPlayerVoteTotal)
                    ' Same unregister-then-register step as the match votes grid. The Leaderboard
                    ' prefixes keep the two grids' names from colliding.
                    If Not Me.FindName("TextBlockLeaderboardTitle" & RowCount) Is Nothing Then
                        Me.UnregisterName("TextBlockLeaderboardTitle" & RowCount)
                        Me.UnregisterName("TextBlockLeaderboardTeamName" & RowCount)
                        Me.UnregisterName("TextBlockLeaderboardPlayerName" & RowCount)
                        Me.UnregisterName("TextBlockLeaderboardPlayerTotal" & RowCount)
                    End If
                    Me.RegisterName("TextBlockLeaderboardTitle" & RowCount, NewTextBlockTitle)
                    Me.RegisterName("TextBlockLeaderboardTeamName" & RowCount, NewTextBlockTeamName)
                    Me.RegisterName("TextBlockLeaderboardPlayerName" & RowCount, NewTextBlockPlayerName)
                    Me.RegisterName("TextBlockLeaderboardPlayerTotal" & RowCount, NewTextBlockPlayerVoteTotal)
                    RowCount = RowCount + 1
                Next
            Catch Ex As Exception
                Controller.LogEvent("PresenterControls - UpdateLeaderboard", Ex) 'Logs error in error log file
                MessageBox.Show(Ex.Message, "Error")
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Shows the active custom slide. Without video, a local preview is built from SlideID; with
    ''' video, the video controls are shown and the presentation's player events are wired to
    ''' UpdateCustomSlideVideoControls. If the slide content is hidden, a notice goes into the grid
    ''' and the continue caption is taken over through OverrideContinueText.
    ''' </summary>
    Private Sub DisplayCustomSlide(SlideID As Integer)
        If LinkedPresentationActive = True And LinkedPresentation.CustomSlideActive = True Then
            Try
                If LinkedPresentation.CurrentCustomSlideObject.HasVideo = False Then 'Shows slide here if no video is loaded
                    ' The False argument is passed as given to the CustomSlideTemplate constructor
                    ' for this preview copy; ClearCustomSlide later calls ClearSlide on it.
                    CurrentCustomSlideObject = New CustomSlideTemplate(SlideID, False)
                    ContentControlCustomSlideSample.Content = CurrentCustomSlideObject
                Else
                    WrapPanelCustomSlideVideoControls.Visibility = Visibility.Visible
                    ' Detaching first keeps the handlers from being attached twice when the same
                    ' slide is redrawn. RemoveHandler with a handler that is not attached has no
                    ' effect.
                    DetachCustomSlideVideoHandlers()
                    AddHandler LinkedPresentation.CurrentCustomSlideObject.VideoPlayerObject.VideoPlaying, AddressOf UpdateCustomSlideVideoControls 'For when a video starts playing
                    AddHandler LinkedPresentation.CurrentCustomSlideObject.VideoPlayerObject.VideoPaused, AddressOf UpdateCustomSlideVideoControls 'For when a video starts pauses
                    AddHandler LinkedPresentation.CurrentCustomSlideObject.VideoPlayerObject.VideoEnded, AddressOf UpdateCustomSlideVideoControls 'For when a video ends
                    AddHandler LinkedPresentation.CurrentCustomSlideObject.VideoPlayerObject.VideoLoaded, AddressOf UpdateCustomSlideVideoControls 'For when a video is successfully loaded
                    AddHandler LinkedPresentation.CurrentCustomSlideObject.VideoPlayerObject.VideoFailed, AddressOf UpdateCustomSlideVideoControls 'For when a video fails to load
                End If
                TextBlockCurrentState.Text = "Showing Custom Slide"
                TextBlockCurrentState.Foreground = Brushes.Red
                TextBlockCurrentState.FontWeight = FontWeights.ExtraBold
                ContentControlCustomSlideSample.Visibility = Visibility.Visible
                ' The hidden state is read from the presentation's slide object, not from the
                ' local preview.
                If LinkedPresentation.CurrentCustomSlideObject.IsSlideContentHidden() = True Then
                    Dim NewTextBlockCustomSlideHiddenSlideContent As New TextBlock
                    NewTextBlockCustomSlideHiddenSlideContent.Text = "Slide Content Hidden"
                    NewTextBlockCustomSlideHiddenSlideContent.FontSize = 20
                    NewTextBlockCustomSlideHiddenSlideContent.HorizontalAlignment = HorizontalAlignment.Center
                    Grid.SetColumn(NewTextBlockCustomSlideHiddenSlideContent, 0)
                    Grid.SetColumnSpan(NewTextBlockCustomSlideHiddenSlideContent, 4)
                    Grid.SetRow(NewTextBlockCustomSlideHiddenSlideContent, 0)
                    ' Added to GridMatchVotes, which UpdateMatchVotes has just cleared.
                    ' ShowHiddenSlideContent clears it again when the content is revealed.
                    GridMatchVotes.Children.Add(NewTextBlockCustomSlideHiddenSlideContent)
                    ' Video controls stay hidden while the content is hidden;
                    ' ShowHiddenSlideContent shows them again for video slides.
                    WrapPanelCustomSlideVideoControls.Visibility = Visibility.Collapsed
                    TextBlockContinuePresentationText.Text = "Continue" & Environment.NewLine & "(Show Side Content)"
                    ' Tells UpdateMatch not to overwrite the caption just set.
                    OverrideContinueText = True
                End If
            Catch Ex As Exception
                Controller.LogEvent("PresenterControls - DisplayCustomSlide", Ex) 'Logs error in error log file
                MessageBox.Show(Ex.Message, "Error")
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Drops the custom slide preview. It clears the old template and replaces it with an empty
    ''' one, hides the preview and video panels, and refreshes the video status.
    ''' </summary>
    Private Sub ClearCustomSlide()
        If CurrentCustomSlideObject IsNot Nothing Then
            CurrentCustomSlideObject.ClearSlide()
            CurrentCustomSlideObject = New CustomSlideTemplate
        End If
        ContentControlCustomSlideSample.Visibility = Visibility.Collapsed
        WrapPanelCustomSlideVideoControls.Visibility = Visibility.Collapsed
        ' Refreshes the status text and play/pause caption; this does nothing unless a
        ' presentation is linked and a custom slide is active.
        UpdateCustomSlideVideoControls()
        WrapPanelCustomSlideVideoControls.Visibility = Visibility.Collapsed
    End Sub

    ''' <summary>
    ''' Handler for HiddenSlideContentShown. For a slide without video, it removes the notice and
    ''' reveals the local preview, but only if that preview still reports hidden content. For a
    ''' video slide, it removes the notice and shows the video controls. In both cases the continue
    ''' caption is copied back from the presentation.
    ''' </summary>
    Private Sub ShowHiddenSlideContent()
        If LinkedPresentation.CustomSlideActive = True Then
            If LinkedPresentation.CurrentCustomSlideObject.HasVideo = False Then 'Shows slide here if no video is loaded
                If CurrentCustomSlideObject.IsSlideContentHidden() = True Then
                    GridMatchVotes.Children.Clear()
                    CurrentCustomSlideObject.ShowSlide()
                    TextBlockContinuePresentationText.Text = LinkedPresentation.TextBlockContinuePresentationText.Text
                End If
            Else
                GridMatchVotes.Children.Clear()
                TextBlockContinuePresentationText.Text = LinkedPresentation.TextBlockContinuePresentationText.Text
                WrapPanelCustomSlideVideoControls.Visibility = Visibility.Visible
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sets the status text and play/pause caption from the presentation's video player, checked in
    ''' this order: failed, not loaded, playing, ended, otherwise paused. So a loaded video that is
    ''' neither playing nor ended reads "Video Paused" with a Play button. Nothing changes when
    ''' unlinked or when no custom slide is active.
    ''' </summary>
    Private Sub UpdateCustomSlideVideoControls()
        Try
            If LinkedPresentationActive = True And LinkedPresentation.CustomSlideActive = True Then
                If LinkedPresentation.CurrentCustomSlideObject.HasVideo = True Then
                    If LinkedPresentation.CurrentCustomSlideObject.VideoPlayerObject.MediaFailed = False Then
                        If LinkedPresentation.CurrentCustomSlideObject.VideoPlayerObject.MediaLoaded = True Then
                            If LinkedPresentation.CurrentCustomSlideObject.VideoPlayerObject.MediaPlaying = True Then
                                TextBlockVideoStatus.Text = "Video Playing"
                                ButtonVideoPlayPause.Content = "Pause"
                            ElseIf LinkedPresentation.CurrentCustomSlideObject.VideoPlayerObject.MediaEnded = True Then
                                TextBlockVideoStatus.Text = "Video Ended"
                                ButtonVideoPlayPause.Content = "Play"
                            Else
                                TextBlockVideoStatus.Text = "Video Paused"
                                ButtonVideoPlayPause.Content = "Play"
                            End If
                        Else
                            ' The play/pause caption is left as it was in the not-loaded and
                            ' failed cases.
                            TextBlockVideoStatus.Text = "No Video Loaded"
                        End If
                    Else
                        TextBlockVideoStatus.Text = "Video Failed"
                    End If
                Else
                    TextBlockVideoStatus.Text = "No Video Loaded"
                End If
            End If
        Catch Ex As Exception
            Controller.LogEvent("PresenterControls - UpdateCustomSlideVideoControls", Ex) 'Logs error in error log file
            MessageBox.Show(Ex.Message, "Error")
        End Try
    End Sub

    ''' <summary>
    ''' Forwards play or pause to the presentation's player. The status text here follows through
    ''' the VideoPlaying and VideoPaused handlers attached in DisplayCustomSlide.
    ''' </summary>
    Private Sub ButtonVideoPlayPause_Click(sender As Object, e As RoutedEventArgs) Handles ButtonVideoPlayPause.Click
        LinkedPresentation.CurrentCustomSlideObject.VideoPlayerObject.PlayPauseMedia()
    End Sub

    ''' <summary>
    ''' Handler for VoteDisplayed. It works out from CurrentRevealIndex which vote row was just
    ''' revealed, turns that row black and bold, and returns the previously revealed row to normal
    ''' weight. The leaderboard and continue caption are refreshed first.
    ''' </summary>
    Private Sub UpdateDisplayedVotes() 'Updates displayed votes on current match screen
        Try 'Checks for errors
            Dim IndexToCheck As Integer = -1
            Dim PreviousIndexToCheck As Integer = -1
            ' Top reveal: index 3 means row 2 was just shown and row 1 before it. Bottom reveal:
            ' index 2 means row 3 was just shown and row 4 before it. This matches the rule in
            ' UpdateMatchVotes, which treats rows before the reveal index (top) or after it
            ' (bottom) as revealed.
            If LinkedPresentation.RevealFromTop = True Then
                IndexToCheck = LinkedPresentation.CurrentRevealIndex - 1
                PreviousIndexToCheck = LinkedPresentation.CurrentRevealIndex - 2
            Else
                IndexToCheck = LinkedPresentation.CurrentRevealIndex + 1
                PreviousIndexToCheck = LinkedPresentation.CurrentRevealIndex + 2
            End If
            If LinkedPresentationActive = True Then
                OverrideContinueText = False
                UpdateLeaderboard()
                TextBlockContinuePresentationText.Text = LinkedPresentation.TextBlockContinuePresentationText.Text
                ' Lookups use the names registered in UpdateMatchVotes. If a name is not found,
                ' the property sets below throw, and the Catch logs and shows the error.
                Dim SelectedVoteTitle As TextBlock = GridMatchVotes.FindName("TextBlockTitle" & IndexToCheck)
                Dim SelectedVoteTeam As TextBlock = GridMatchVotes.FindName("TextBlockTeamName" & IndexToCheck)
                Dim SelectedVotePlayerName As TextBlock = GridMatchVotes.FindName("TextBlockPlayerName" & IndexToCheck)
                Dim SelectedVoteVoteTotal As TextBlock = GridMatchVotes.FindName("TextBlockPlayerTotal" & IndexToCheck)
                SelectedVoteTitle.Foreground = Brushes.Black
                SelectedVoteTeam.Foreground = Brushes.Black
                SelectedVotePlayerName.Foreground = Brushes.Black
                SelectedVoteVoteTotal.Foreground = Brushes.Black
                ' Visibility is restored as well, because rows drawn with previews off were Hidden
                ' rather than grey.
                SelectedVoteTeam.Visibility = Visibility.Visible
                SelectedVotePlayerName.Visibility = Visibility.Visible
                SelectedVoteVoteTotal.Visibility = Visibility.Visible
                SelectedVoteTitle.FontWeight = FontWeights.Bold
                SelectedVoteTeam.FontWeight = FontWeights.Bold
                SelectedVotePlayerName.FontWeight = FontWeights.ExtraBold
                SelectedVoteVoteTotal.FontWeight = FontWeights.ExtraBold
                ' The earlier row is only unbolded when it lies inside the current grid. For
                ' example, on the first top reveal PreviousIndexToCheck is -1 and is skipped.
                If PreviousIndexToCheck >= 0 And PreviousIndexToCheck < GridMatchVotes.RowDefinitions.Count Then
                    SelectedVoteTitle = GridMatchVotes.FindName("TextBlockTitle" & PreviousIndexToCheck)
                    SelectedVoteTeam = GridMatchVotes.FindName("TextBlockTeamName" & PreviousIndexToCheck)
                    SelectedVotePlayerName = GridMatchVotes.FindName("TextBlockPlayerName" & PreviousIndexToCheck)
                    SelectedVoteVoteTotal = GridMatchVotes.FindName("TextBlockPlayerTotal" & PreviousIndexToCheck)
                    SelectedVoteTitle.FontWeight = FontWeights.Normal
                    SelectedVoteTeam.FontWeight = FontWeights.Normal
                    SelectedVotePlayerName.FontWeight = FontWeights.Normal
                    SelectedVoteVoteTotal.FontWeight = FontWeights.Normal
                End If
            End If
        Catch Ex As Exception
            Controller.LogEvent("PresenterControls - UpdateDisplayedVotes", Ex) 'Logs error in error log file
            MessageBox.Show(Ex.Message, "Error")
        End Try
    End Sub

    ''' <summary>
    ''' Handler for ButtonVisibilityToggled. The caption offers the opposite of the presentation's
    ''' current button state.
    ''' </summary>
    Private Sub UpdateButtonVisibilitySetting()
        If LinkedPresentationActive = True Then
            If LinkedPresentation.ButtonsHidden = True Then
                ButtonToggleButtons.Content = "Show Buttons"
            Else
                ButtonToggleButtons.Content = "Hide Buttons"
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handler for FullLeaderboardDisplayed, also called after the panel's own full leaderboard
    ''' click. The full leaderboard takes precedence over final results, which take precedence over
    ''' the normal match view. Each case sets the button caption, state text and continue caption,
    ''' and decides whether the leaderboard header or the paging controls are visible.
    ''' </summary>
    Private Sub UpdateFullLeaderboardSetting()
        If LinkedPresentationActive = True Then
            If LinkedPresentation.FullLeaderboardActive = True Then
                ButtonFullLeaderboard.Content = "Hide Full Leaderboard"
                TextBlockCurrentState.Text = "Showing Full Leaderboard"
                ' In this state the caption is set locally instead of being copied from the
                ' presentation.
                TextBlockContinuePresentationText.Text = "Close Full Leaderboard"
                GridFullLeaderboardControls.Visibility = Visibility.Visible
                TextBlockFullLeaderboardHeader.Visibility = Visibility.Collapsed
                TextBlockCurrentState.Foreground = Brushes.Red
                TextBlockCurrentState.FontWeight = FontWeights.ExtraBold
            Else
                If LinkedPresentation.FinalResultsScreenActive = True Then
                    ButtonFullLeaderboard.Content = "Show Full Leaderboard"
                    TextBlockCurrentState.Text = "Showing Final Results"
                    TextBlockContinuePresentationText.Text = LinkedPresentation.TextBlockContinuePresentationText.Text
                    GridFullLeaderboardControls.Visibility = Visibility.Collapsed
                    TextBlockFullLeaderboardHeader.Visibility = Visibility.Collapsed
                    TextBlockCurrentState.Foreground = Brushes.Red
                    TextBlockCurrentState.FontWeight = FontWeights.ExtraBold
                Else
                    ButtonFullLeaderboard.Content = "Show Full Leaderboard"
                    TextBlockCurrentState.Text = "Showing Match Votes"
                    TextBlockContinuePresentationText.Text = LinkedPresentation.TextBlockContinuePresentationText.Text
                    GridFullLeaderboardControls.Visibility = Visibility.Collapsed
                    TextBlockFullLeaderboardHeader.Visibility = Visibility.Visible
                    TextBlockCurrentState.Foreground = Brushes.Black
                    TextBlockCurrentState.FontWeight = FontWeights.Normal
                End If
            End If
            ' Ordering by club is only offered when the votes have teams.
            ' HyperlinkOrderByClub_Click does not check this itself.
            If LinkedPresentation.Votes.HasTeams = True Then
                TextBlockOrderByClub.Visibility = Visibility.Visible
            Else
                TextBlockOrderByClub.Visibility = Visibility.Collapsed
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handler for FinalResultsDisplayed; only the showing case does any work. It clears the match
    ''' grid and header and relabels the match buttons as results-slide buttons.
    ''' ButtonNextMatch_Click and ButtonPreviousMatch_Click follow suit by raising the final results
    ''' buttons, and UpdateMatch restores the match captions.
    ''' </summary>
    Private Sub UpdateFinalResultsSetting()
        If LinkedPresentationActive = True Then
            If LinkedPresentation.FinalResultsScreenActive = True Then
                TextBlockCurrentState.Text = "Showing Final Results"
                TextBlockCurrentState.Foreground = Brushes.Red
                TextBlockCurrentState.FontWeight = FontWeights.ExtraBold
                TextBlockContinuePresentationText.Text = LinkedPresentation.TextBlockContinuePresentationText.Text
                GridMatchVotes.Children.Clear()
                TextBlockCurrentMatchHeader.Text = ""
                ButtonNextMatch.Content = "Next Results Slide"
                ButtonPreviousMatch.Content = "Previous Results Slide"
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handler for VoteTotalsVisibilityToggled. The caption offers the opposite of the current
    ''' state.
    ''' </summary>
    Private Sub UpdateVoteTotalsVisibilitySetting()
        If LinkedPresentationActive = True Then
            If LinkedPresentation.VoteTotalsHidden = True Then
                ButtonToggleVoteTotalVisibility.Content = "Show Vote Totals and Leaderboards"
            Else
                ButtonToggleVoteTotalVisibility.Content = "Hide Vote Totals and Leaderboards"
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handler for AutoRunToggled. Plain autorun (not carousel) disables the carousel button, so
    ''' only one mode can be started from here, and every other state enables it. For example,
    ''' AutoRunActive True with AutoRunCarousel True falls to the Else branch here, while
    ''' UpdateCarouselSetting disables the autorun button.
    ''' </summary>
    Private Sub UpdateAutoRunSetting()
        If LinkedPresentationActive = True Then
            If LinkedPresentation.AutoRunActive = True And LinkedPresentation.AutoRunCarousel = False Then
                ButtonToggleAutoRun.Content = "Disable AutoRun"
                ButtonToggleCarousel.IsEnabled = False
            Else
                ButtonToggleAutoRun.Content = "Enable AutoRun"
                ButtonToggleCarousel.IsEnabled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Mirror of UpdateAutoRunSetting for carousel mode: an active carousel disables the autorun
    ''' button and relabels the carousel button.
    ''' </summary>
    Private Sub UpdateCarouselSetting()
        If LinkedPresentationActive = True Then
            If LinkedPresentation.AutoRunActive = True And LinkedPresentation.AutoRunCarousel = True Then
                ButtonToggleCarousel.Content = "Disable Carousel"
                ButtonToggleAutoRun.IsEnabled = False
            Else
                ButtonToggleCarousel.Content = "Enable Carousel"
                ButtonToggleAutoRun.IsEnabled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Every presenter button here follows the same pattern. It acts only when linked and when the
    ''' debounce timer is idle, forwards the action to the presentation, then starts the timer.
    ''' Continue is forwarded by raising a Click event on the presentation's own continue button, so
    ''' that button's click handling runs as for a direct click.
    ''' </summary>
    Private Sub ButtonContinue_Click(sender As Object, e As RoutedEventArgs) Handles ButtonContinue.Click
        If LinkedPresentationActive = True And TimerDisableKeyPress.IsEnabled = False Then 'Checks for linked presentation
            LinkedPresentation.ButtonContinuePresentation.RaiseEvent(New RoutedEventArgs(Button.ClickEvent)) 'Raises continue button click event
            DisableKeyPress()
        End If
    End Sub

    Private Sub ButtonFullLeaderboard_Click(sender As Object, e As RoutedEventArgs) Handles ButtonFullLeaderboard.Click
        If LinkedPresentationActive = True And TimerDisableKeyPress.IsEnabled = False Then 'Checks for linked presentation
            LinkedPresentation.ButtonFullLeaderboard.RaiseEvent(New RoutedEventArgs(Button.ClickEvent)) 'Raises full leaderboard button click event
            ' Refreshed immediately here rather than waiting for the FullLeaderboardDisplayed
            ' event.
            UpdateFullLeaderboardSetting()
            DisableKeyPress()
        End If
    End Sub

    Private Sub ButtonToggleButtons_Click(sender As Object, e As RoutedEventArgs) Handles ButtonToggleButtons.Click
        If LinkedPresentationActive = True And TimerDisableKeyPress.IsEnabled = False Then 'Checks for linked presentation
            ' The empty string is passed to ToggleButtonVisibility as given; the caption is
            ' refreshed right after.
            LinkedPresentation.ToggleButtonVisibility("")
            UpdateButtonVisibilitySetting()
            DisableKeyPress()
        End If
    End Sub

    Private Sub ButtonToggleVoteTotalVisibility_Click(sender As Object, e As RoutedEventArgs) Handles ButtonToggleVoteTotalVisibility.Click
        If LinkedPresentationActive = True And TimerDisableKeyPress.IsEnabled = False Then 'Checks for linked presentation
            ' No local refresh here; the caption follows through
            ' UpdateVoteTotalsVisibilitySetting, which is attached to VoteTotalsVisibilityToggled.
            LinkedPresentation.ToggleVoteTotalsVisibility("")
            DisableKeyPress()
        End If
    End Sub

    ''' <summary>
    ''' While the final results screen is active, next goes to the presentation's final results
    ''' continue button instead of next match, matching the caption set by
    ''' UpdateFinalResultsSetting.
    ''' </summary>
    Private Sub ButtonNextMatch_Click(sender As Object, e As RoutedEventArgs) Handles ButtonNextMatch.Click
        If LinkedPresentationActive = True And TimerDisableKeyPress.IsEnabled = False Then 'Checks for linked presentation
            If LinkedPresentation.FinalResultsScreenActive = True Then
                LinkedPresentation.ButtonFinalResultsContinue.RaiseEvent(New RoutedEventArgs(Button.ClickEvent))
            Else
                LinkedPresentation.ButtonNextMatch.RaiseEvent(New RoutedEventArgs(Button.ClickEvent)) 'Raises next match button click event
            End If
            DisableKeyPress()
        End If
    End Sub

    ''' <summary>
    ''' Same switch as ButtonNextMatch_Click, using the final results previous button while final
    ''' results are showing.
    ''' </summary>
    Private Sub ButtonPreviousMatch_Click(sender As Object, e As RoutedEventArgs) Handles ButtonPreviousMatch.Click
        If LinkedPresentationActive = True And TimerDisableKeyPress.IsEnabled = False Then 'Checks for linked presentation
            If LinkedPresentation.FinalResultsScreenActive = True Then
                LinkedPresentation.ButtonFinalResultsPrevious.RaiseEvent(New RoutedEventArgs(Button.ClickEvent))
            Else
                LinkedPresentation.ButtonPreviousMatch.RaiseEvent(New RoutedEventArgs(Button.ClickEvent)) 'Raises previous match button click event
            End If
            DisableKeyPress()
        End If
    End Sub

    ''' <summary>
    ''' Round navigation is forwarded by raising the presentation's next round button, then the
    ''' debounce starts.
    ''' </summary>
    Private Sub ButtonNextRound_Click(sender As Object, e As RoutedEventArgs) Handles ButtonNextRound.Click
        If LinkedPresentationActive = True And TimerDisableKeyPress.IsEnabled = False Then 'Checks for linked presentation
            LinkedPresentation.ButtonNextRound.RaiseEvent(New RoutedEventArgs(Button.ClickEvent)) 'Raises next round button click event
            DisableKeyPress()
        End If
    End Sub

    Private Sub ButtonPreviousRound_Click(sender As Object, e As RoutedEventArgs) Handles ButtonPreviousRound.Click
        If LinkedPresentationActive = True And TimerDisableKeyPress.IsEnabled = False Then 'Checks for linked presentation
            LinkedPresentation.ButtonPreviousRound.RaiseEvent(New RoutedEventArgs(Button.ClickEvent)) 'Raises previous round button click event
            DisableKeyPress()
        End If
    End Sub

    ''' <summary>
    ''' Any active autorun, plain or carousel, is switched off; otherwise autorun starts with
    ''' EnableAutoRun(True, False). This differs from ButtonToggleCarousel_Click only in that second
    ''' argument and in which captions it refreshes.
    ''' </summary>
    Private Sub ButtonToggleAutoRun_Click(sender As Object, e As RoutedEventArgs) Handles ButtonToggleAutoRun.Click
        If LinkedPresentationActive = True And TimerDisableKeyPress.IsEnabled = False Then 'Checks for linked presentation
            If LinkedPresentation.AutoRunActive = True Then
                LinkedPresentation.DisableAutoRun()
            Else
                LinkedPresentation.EnableAutoRun(True, False)
            End If
            UpdateAutoRunSetting()
            DisableKeyPress()
        End If
    End Sub

    ''' <summary>
    ''' Same as ButtonToggleAutoRun_Click, except that it starts with EnableAutoRun(True, True) and
    ''' refreshes the carousel captions.
    ''' </summary>
    Private Sub ButtonToggleCarousel_Click(sender As Object, e As RoutedEventArgs) Handles ButtonToggleCarousel.Click
        If LinkedPresentationActive = True And TimerDisableKeyPress.IsEnabled = False Then 'Checks for linked presentation
            If LinkedPresentation.AutoRunActive = True Then
                LinkedPresentation.DisableAutoRun()
            Else
                LinkedPresentation.EnableAutoRun(True, True)
            End If
            UpdateCarouselSetting()
            DisableKeyPress()
        End If
    End Sub

    ''' <summary>
    ''' Closed handler for every registered presentation, linked or not. The list key is read
    ''' late-bound from sender as the PresentationTitle of the first schedule entry. If that key is
    ''' present, the entry is removed and the dropdown rebuilt; otherwise nothing happens. An empty
    ''' schedule makes Schedule(0) throw, which is logged and shown.
    ''' </summary>
    Public Sub ActivePresentationClosed(sender As Object, e As EventArgs)
        Try
            Dim SelectedPresentationName As String = sender.Schedule(0)("PresentationTitle")
            If ActivePresentationList.ContainsKey(SelectedPresentationName) = True Then 'Checks for new presentaiton in active presentation list
                ActivePresentationList.Remove(SelectedPresentationName)
                UpdateActivePresentationList()
            End If
        Catch Ex As Exception
            Controller.LogEvent("PresenterControls - ActivePresentationClosed", Ex) 'Logs error in error log file
            MessageBox.Show(Ex.Message, "Error")
        End Try
    End Sub

    ''' <summary>
    ''' Registers a running presentation under its PresentationTitle. A second presentation with the
    ''' same title is ignored and gets no handler. The Closed subscription is what later removes the
    ''' entry.
    ''' </summary>
    Public Sub AddActivePresentation(Presentation As VoteCount)
        Try 'Checks for errors
            If ActivePresentationList.ContainsKey(Presentation.PresentationTitle) = False Then 'Checks for new presentaiton in active presentation list
                ActivePresentationList.Add(Presentation.PresentationTitle, Presentation)
                AddHandler Presentation.Closed, AddressOf ActivePresentationClosed 'When presentation is closed
                UpdateActivePresentationList()
            End If
        Catch Ex As Exception
            Controller.LogEvent("PresenterControls - AddActivePresentation", Ex) 'Logs error in error log file
            MessageBox.Show(Ex.Message, "Error")
        End Try
    End Sub

    ''' <summary>
    ''' The full leaderboard paging and ordering links call straight into the presentation's
    ''' FullLeaderboardContent; unlike the buttons, they are not debounced.
    ''' </summary>
    Private Sub HyperlinkFullLeaderboardNext_Click(sender As Object, e As RoutedEventArgs) Handles HyperlinkFullLeaderboardNext.Click
        If LinkedPresentationActive = True Then
            LinkedPresentation.FullLeaderboardContent.NextPage()
        End If
    End Sub

    Private Sub HyperlinkFullLeaderboardPrevious_Click(sender As Object, e As RoutedEventArgs) Handles HyperlinkFullLeaderboardPrevious.Click
        If LinkedPresentationActive = True Then
            LinkedPresentation.FullLeaderboardContent.PreviousPage()
        End If
    End Sub

    Private Sub HyperlinkOrderByVotes_Click(sender As Object, e As RoutedEventArgs) Handles HyperlinkOrderByVotes.Click
        If LinkedPresentationActive = True Then
            LinkedPresentation.FullLeaderboardContent.OrderByVotes()
        End If
    End Sub

    Private Sub HyperlinkOrderByName_Click(sender As Object, e As RoutedEventArgs) Handles HyperlinkOrderByName.Click
        If LinkedPresentationActive = True Then
            LinkedPresentation.FullLeaderboardContent.OrderByName()
        End If
    End Sub

    Private Sub HyperlinkOrderByClub_Click(sender As Object, e As RoutedEventArgs) Handles HyperlinkOrderByClub.Click
        If LinkedPresentationActive = True Then
            LinkedPresentation.FullLeaderboardContent.OrderByClub()
        End If
    End Sub

    ''' <summary>
    ''' Links the presentation selected in ComboBoxSelectPresentation. An empty list gives a warning
    ''' first. A selection whose value is not a key of ActivePresentationList gives a "Not Running"
    ''' warning without linking.
    ''' </summary>
    Private Sub ButtonLinkPresentation_Click(sender As Object, e As RoutedEventArgs) Handles ButtonLinkPresentation.Click
        If ActivePresentationList.Count = 0 Then
            MessageBox.Show("No Presentations Running", "Warning")
        Else
            If ActivePresentationList.ContainsKey(ComboBoxSelectPresentation.SelectedValue) = True Then
                InitaliseLinkedPresentation(ComboBoxSelectPresentation.SelectedValue)
            Else
                MessageBox.Show("Selected Presentation Not Running", "Warning")
            End If
        End If
    End Sub

    Private Sub ButtonUnlinkPresentation_Click(sender As Object, e As RoutedEventArgs) Handles ButtonUnlinkPresentation.Click
        If LinkedPresentationActive = True Then
            UnlinkPresentation()
        End If
    End Sub

    ''' <summary>
    ''' Both LinkedPresentationClosed and ActivePresentationClosed are subscribed to this
    ''' presentation's Closed event, so its closing unlinks the panel and removes the list entry.
    ''' </summary>
    Private Sub ButtonCloseLinkedPresentation_Click(sender As Object, e As RoutedEventArgs) Handles ButtonCloseLinkedPresentation.Click
        If LinkedPresentationActive = True Then
            LinkedPresentation.Close()
        End If
    End Sub

    ''' <summary>
    ''' Toggles the presentation window between minimised and normal and flips the caption to match.
    ''' A maximised window counts as not minimised, so it is minimised.
    ''' </summary>
    Private Sub ButtonMinimiseLinkedPresentation_Click(sender As Object, e As RoutedEventArgs) Handles ButtonMinimiseLinkedPresentation.Click
        Try
            If LinkedPresentationActive = True Then
                If LinkedPresentation.WindowState = WindowState.Minimized Then
                    LinkedPresentation.WindowState = WindowState.Normal
                    ButtonMinimiseLinkedPresentation.Content = "Minimise Presentation"
                Else
                    LinkedPresentation.WindowState = WindowState.Minimized
                    ButtonMinimiseLinkedPresentation.Content = "Maximise Presentation"
                End If
            End If
        Catch Ex As Exception
            Controller.LogEvent("PresenterControls - ButtonMinimiseLinkedPresentation_Click", Ex) 'Logs error in error log file
            MessageBox.Show(Ex.Message, "Error")
        End Try
    End Sub

    ''' <summary>
    ''' Returns to the unlinked state. The flag is cleared first, so refresh methods called along
    ''' the way, such as UpdateCustomSlideVideoControls from ClearVoteData, do nothing. Video
    ''' handlers are detached while LinkedPresentation still points at the old presentation, before
    ''' the field is replaced.
    ''' </summary>
    Private Sub UnlinkPresentation()
        Try
            If LinkedPresentationActive = True Then
                LinkedPresentationActive = False
                DetachCustomSlideVideoHandlers()
                RemoveHandler LinkedPresentation.Closed, AddressOf LinkedPresentationClosed
                ' A fresh VoteCount on an empty schedule replaces the old reference, so later
                ' reads do not touch the unlinked presentation.
                LinkedPresentation = New VoteCount(New List(Of Dictionary(Of String, String)))
                LinkedPresentationName = ""
                ' ClearVoteData empties ComboBoxPresentationName; any SelectionChanged this raises
                ' is ignored because the flag is already False.
                ClearVoteData()
                ButtonUnlinkPresentation.Visibility = Visibility.Collapsed
                ButtonMinimiseLinkedPresentation.Visibility = Visibility.Collapsed
                ButtonCloseLinkedPresentation.Visibility = Visibility.Collapsed
                TextBlockCurrentState.Text = "Link Presentation to use Presenter Controls"
                TextBlockCurrentState.Foreground = Brushes.Red
                ButtonNextMatch.IsEnabled = False
                ButtonPreviousMatch.IsEnabled = False
                ButtonNextRound.IsEnabled = False
                ButtonPreviousRound.IsEnabled = False
                ButtonContinue.IsEnabled = False
                ButtonToggleAutoRun.IsEnabled = False
                ButtonToggleCarousel.IsEnabled = False
                ButtonToggleButtons.IsEnabled = False
                ButtonToggleVoteTotalVisibility.IsEnabled = False
                ButtonFullLeaderboard.IsEnabled = False
                ComboBoxPresentationName.IsEnabled = False
            End If
        Catch Ex As Exception
            Controller.LogEvent("PresenterControls - UnlinkPresentation", Ex) 'Logs error in error log file
            MessageBox.Show(Ex.Message, "Error")
        End Try
    End Sub

    ''' <summary>
    ''' Sends a schedule title picked here to the presentation by setting the text of its own title
    ''' combobox. Blank selections, such as those left when the list is emptied, and the title
    ''' already showing are skipped.
    ''' </summary>
    Private Sub ComboBoxPresentationName_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles ComboBoxPresentationName.SelectionChanged
        Try
            If LinkedPresentationActive = True Then
                If Not String.IsNullOrWhiteSpace(ComboBoxPresentationName.SelectedValue) And Not LinkedPresentation.PresentationTitle = ComboBoxPresentationName.SelectedValue Then
                    LinkedPresentation.ComboBoxPresentationTitle.Text = ComboBoxPresentationName.SelectedValue
                End If
            End If
        Catch Ex As Exception
            Controller.LogEvent("PresenterControls - ComboBoxPresentationName_SelectionChanged", Ex) 'Logs error in error log file
            MessageBox.Show(Ex.Message, "Error")
        End Try
    End Sub

    ''' <summary>
    ''' Starts the 200 ms lockout that the button handlers check through IsEnabled.
    ''' </summary>
    Private Sub DisableKeyPress()
        TimerDisableKeyPress.Start()
    End Sub

    ''' <summary>
    ''' Tick handler. Stopping the timer makes IsEnabled False and allows clicks again. Its
    ''' parameterless signature is accepted by AddHandler through VB relaxed delegate conversion.
    ''' </summary>
    Private Sub EnableKeyPress()
        TimerDisableKeyPress.Stop()
    End Sub

    ''' <summary>
    ''' Closed handler attached only to the linked presentation; it drops the link.
    ''' </summary>
    Private Sub LinkedPresentationClosed(sender As Object, e As EventArgs)
        UnlinkPresentation()
    End Sub

    ''' <summary>
    ''' Removes the five video event handlers from the presentation's current video player. It acts
    ''' only when a custom slide with video is active, and AndAlso keeps CurrentCustomSlideObject
    ''' from being read otherwise. Removing a handler that was never attached has no effect, so
    ''' repeated calls do no harm.
    ''' </summary>
    Private Sub DetachCustomSlideVideoHandlers()
        If LinkedPresentation.CustomSlideActive = True AndAlso LinkedPresentation.CurrentCustomSlideObject.HasVideo = True Then
            RemoveHandler LinkedPresentation.CurrentCustomSlideObject.VideoPlayerObject.VideoPlaying, AddressOf UpdateCustomSlideVideoControls
            RemoveHandler LinkedPresentation.CurrentCustomSlideObject.VideoPlayerObject.VideoPaused, AddressOf UpdateCustomSlideVideoControls
            RemoveHandler LinkedPresentation.CurrentCustomSlideObject.VideoPlayerObject.VideoEnded, AddressOf UpdateCustomSlideVideoControls
            RemoveHandler LinkedPresentation.CurrentCustomSlideObject.VideoPlayerObject.VideoLoaded, AddressOf UpdateCustomSlideVideoControls
            RemoveHandler LinkedPresentation.CurrentCustomSlideObject.VideoPlayerObject.VideoFailed, AddressOf UpdateCustomSlideVideoControls
        End If
    End Sub
End Class
