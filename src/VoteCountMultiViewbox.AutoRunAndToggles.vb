Imports System.Threading
Imports System.Net.Mail
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports Newtonsoft
Imports Newtonsoft.Json.Linq
Imports MigraDoc.DocumentObjectModel
Imports MigraDoc.Rendering
Imports MigraDoc.DocumentObjectModel.Tables
Imports PdfSharp
Imports PdfSharp.Pdf
Imports System.Data.SQLite

Partial Public Class VoteCountMultiViewbox
    Inherits System.Windows.Window

    ' The video that autorun is waiting on, the handler attached to it, and the autorun mode to
    ' resume in when it ends.
    Private VideoEndMediaElement As MediaElement
    Private VideoEndCarousel As Boolean
    Private VideoEndHandler As RoutedEventHandler = AddressOf RestartAutoRunAfterVideoEnd

#Region "Automatic Presentation Running (AutoRun)"
    Public Sub EnableAutoRun(SkipFirstInterval As Boolean, Optional IsCarousel As Boolean = False)
        AutoRunCarousel = IsCarousel                'Set global variable as the arguments value
        ' Stopping first means a new interval applies from a fresh start and an already running
        ' timer is not left ticking.
        TimerAutoRun.Stop()                         'Stop the timer for a foolproof timer start below
        ' The preference is in seconds.
        TimerAutoRun.Interval = TimeSpan.FromSeconds(Controller.Preferences.AutoRunInterval)        'Load time interval from preferences
        If SkipFirstInterval = True Then            'Boolean for whether to run the timer or the method on the timer before starting the timer
            AutoRunActive = True                    'Set as active since it's being enabled and we aren't running the timer
            ' DoAutoRun may stop and disable AutoRun itself, in which case a toggled event has
            ' fired before the one raised below.
            DoAutoRun()                             'Run the method which advances the presentation once automatically
        Else
            AutoRunActive = True
            TimerAutoRun.Start()
        End If

        If IsCarousel = True Then
            RaiseEvent CarouselToggled(Me, New EventArgs)
        Else
            RaiseEvent AutoRunToggled(Me, New EventArgs)
        End If
    End Sub

    Public Sub DisableAutoRun()

        ' Captured before AutoRunCarousel is cleared below, so the event raised matches the run
        ' that is ending.
        Dim DisabledCarousel As Boolean = False     'Boolean to set if a carousel is ending so the correct events can be invoked

        If AutoRunCarousel = True Then              'If it is a carousel toggle the local boolean
            DisabledCarousel = True
        End If
        AutoRunActive = False                       'Set global booleans False to ensure they are definitely disabled
        AutoRunCarousel = False
        TimerAutoRun.Stop()                         'Stop the timer

        If DisabledCarousel = True Then             'Since it's being deactivated, invoke the correct events based on whether the ending AutoRun is a carousel or live match
            RaiseEvent CarouselToggled(Me, New EventArgs)
        Else
            RaiseEvent AutoRunToggled(Me, New EventArgs)
        End If

    End Sub


    Private Sub DoAutoRun()

        ' These flags let the continue handler tell what triggered it. They are reset below to the
        ' button default once the automatic advance is done.
        CalledByAutoRun = True
        CalledByKeyPress = False
        CalledByButton = False

        ' These checks run after the click event has advanced the slide, so they test the state of
        ' the newly shown slide.
        Dim AllowTimerStart As Boolean = True

        '-----Checks which will affect whether the next slide will be automatically advanced-----

        ButtonContinuePresentation.RaiseEvent(New RoutedEventArgs(Button.ClickEvent))  'Calls the method by raising the continue presentation button clicked event

        If FinalResultsScreenActive = True And
            Controller.Preferences.AutoRunPauseOnFinalResults = True Then        'If final results are currently active and AutoRun is set to pause, don't start the timer
            AllowTimerStart = False
        End If

        If CustomSlideActive = True Then                                        'If the next slide is a custom slide with the handling set in preferences, do not start the timer
            If Controller.Preferences.AutoRunPauseOnCustomSlide = True Then
                AllowTimerStart = False
            ElseIf CurrentCustomSlideObject.HasVideo And
                Not CurrentCustomSlideObject.IsSlideContentHidden() Then
                ' An unfinished video stops the timer and resumes on MediaEnded. A video that has
                ' already ended lets the timer run on.
                If CurrentCustomSlideObject.VideoPlayerObject.MediaEnded = False Then       'If the next slide is a video, pause the timer and set for when the video ends to start the timer again
                    AllowTimerStart = False
                    If VideoEndMediaElement IsNot Nothing Then
                        RemoveHandler VideoEndMediaElement.MediaEnded, VideoEndHandler
                    End If
                    VideoEndMediaElement = CurrentCustomSlideObject.VideoPlayerObject.MediaElementVideo
                    VideoEndCarousel = AutoRunCarousel
                    AddHandler VideoEndMediaElement.MediaEnded, VideoEndHandler
                End If
            End If
        End If

        ' AutoRunActive is checked again because the continue handler may have cleared it while
        ' advancing.
        If AllowTimerStart = True And AutoRunActive = True Then        'If the timer is not being paused and AutoRun is still active then start the timer
            TimerAutoRun.Start()
        Else
            ' A pause fully disables AutoRun and raises the toggled event, so resuming needs
            ' EnableAutoRun again.
            DisableAutoRun()
        End If

        CalledByAutoRun = False
        CalledByButton = True
    End Sub

    Private Sub RestartAutoRunAfterVideoEnd()
        ' This restarts in the autorun mode in use when it paused, skipping the wait so the slide
        ' advances as soon as the video ends.
        Dim EndedMediaElement As MediaElement = VideoEndMediaElement
        If EndedMediaElement Is Nothing Then Return
        RemoveHandler EndedMediaElement.MediaEnded, VideoEndHandler
        VideoEndMediaElement = Nothing
        If CustomSlideActive = True AndAlso CurrentCustomSlideObject.VideoPlayerObject.MediaElementVideo Is EndedMediaElement Then
            EnableAutoRun(True, VideoEndCarousel)                                   'Called when the current slide being shown is a video which stops the carousel, this re-starts the timer when the video ends
        End If
    End Sub
#End Region

#Region "Active VoteCount Toggles"
    Public Sub ToggleVoteTotalsVisibility(Optional OverwriteState As String = "")
        ' "Show" forces the totals on and "Hide" keeps hidden totals hidden. Any other value flips
        ' the current state.
        If (VoteTotalsHidden = True And OverwriteState <> "Hide") Or OverwriteState = "Show" Then                        'If banner is currently hidden, show it
            VoteTotalsHidden = False

            Dim TextBlockToShow As TextBlock

            For CurrentTextBlock = 0 To CurrentMatchVotes.Count - 1                           'Shows the votes to date (if they were earlier hidden) for every row dependant on the number visible by default

                ' Each row needs a named element "TextBlock<n>VotePlayerTotal" in GridVotes. If
                ' FindName returns Nothing, setting Text throws.
                TextBlockToShow = GridVotes.FindName("TextBlock" & CurrentTextBlock & "VotePlayerTotal")

                ' Rows already revealed (above the reveal index from the top, below it from the
                ' bottom) show only the stored Leaderboard figure. The others add this match's
                ' votes to that figure. For example, a Leaderboard value of 12 with 3 match votes
                ' shows 12 on a revealed row and 15 on another.
                If (RevealFromTop And CurrentTextBlock < CurrentRevealIndex) Or (Not RevealFromTop And CurrentTextBlock > CurrentRevealIndex) Then        'If the row has been revealed, display it
                    If Leaderboard.ContainsKey(CurrentMatchVotes.Keys.ElementAtOrDefault(CurrentTextBlock)) Then
                        TextBlockToShow.Text = Leaderboard(CurrentMatchVotes.Keys.ElementAtOrDefault(CurrentTextBlock))   'Special case since initial votes are stored in .Leaderboard
                    Else
                        ' A player with no Leaderboard entry shows only this match's votes.
                        TextBlockToShow.Text = CurrentMatchVotes.Values.ElementAtOrDefault(CurrentTextBlock)
                    End If

                Else
                    If Leaderboard.ContainsKey(CurrentMatchVotes.Keys.ElementAtOrDefault(CurrentTextBlock)) Then
                        TextBlockToShow.Text = Leaderboard(CurrentMatchVotes.Keys.ElementAtOrDefault(CurrentTextBlock)) + CurrentMatchVotes.Values.ElementAtOrDefault(CurrentTextBlock)  'Special case since initial votes are stored in .Leaderboard
                    Else
                        TextBlockToShow.Text = CurrentMatchVotes.Values.ElementAtOrDefault(CurrentTextBlock)
                    End If
                End If
            Next

            ' The leaderboard follows the totals only with this preference. Otherwise its
            ' visibility is left as it was.
            If Controller.Preferences.HideLeaderboard = "WhenTotalsHidden" Then     'If option selected for leaderboard to be automatically hidden when non-official vote totals are hidden then show it
                ToggleTop5LeaderboardVisibility("Show")
            End If
            ' This runs after the rows are filled so the leaderboard reflects the totals just
            ' shown.
            UpdateLeaderboard(True)                                                 'Updates the initial vote totals for when the match hasn't started yet

        Else                                                                        'If banner is currently shown, hide it
            VoteTotalsHidden = True

            Dim TextBlockToHide As TextBlock

            For CurrentTextBlock = 0 To CurrentMatchVotes.Count - 1                              'Hides vote totals by clearing the text of every row

                TextBlockToHide = GridVotes.FindName("TextBlock" & CurrentTextBlock & "VotePlayerTotal")

                ' Clearing Text keeps the row element in layout, unlike collapsing it.
                TextBlockToHide.Text = ""               'Display nothing instead of total vote count

            Next

            'Clears the player image, club logo and text of the leaderboard so they do not display on the custom slide if a fullscreen leaderboard is active
            ColumnDefinitionLeaderboardPlayerImage.Width = New GridLength(0)
            ImageLeaderboardPlayerPicture1.Source = Nothing
            ImageLeaderboardPlayerPicture2.Source = Nothing
            ImageLeaderboardPlayerPicture3.Source = Nothing
            ImageLeaderboardPlayerPicture4.Source = Nothing
            ImageLeaderboardPlayerPicture5.Source = Nothing

            ImageLeaderboardClubLogo1.Source = Nothing
            ImageLeaderboardClubLogo2.Source = Nothing
            ImageLeaderboardClubLogo3.Source = Nothing
            ImageLeaderboardClubLogo4.Source = Nothing
            ImageLeaderboardClubLogo5.Source = Nothing

            TextBlockLeaderboardPlayerName1.Text = ""
            TextBlockLeaderboardPlayerName2.Text = ""
            TextBlockLeaderboardPlayerName3.Text = ""
            TextBlockLeaderboardPlayerName4.Text = ""
            TextBlockLeaderboardPlayerName5.Text = ""

            TextBlockLeaderboardTeamName1.Text = ""
            TextBlockLeaderboardTeamName2.Text = ""
            TextBlockLeaderboardTeamName3.Text = ""
            TextBlockLeaderboardTeamName4.Text = ""
            TextBlockLeaderboardTeamName5.Text = ""

            TextBlockLeaderboardPlayerTotal1.Text = ""
            TextBlockLeaderboardPlayerTotal2.Text = ""
            TextBlockLeaderboardPlayerTotal3.Text = ""
            TextBlockLeaderboardPlayerTotal4.Text = ""
            TextBlockLeaderboardPlayerTotal5.Text = ""


            If Controller.Preferences.HideLeaderboard = "WhenTotalsHidden" Then     'If option selected for leaderboard to be automatically hidden when non-official vote totals are hidden then hide it
                ToggleTop5LeaderboardVisibility("Hide")
            End If

        End If
        ' This is raised on both branches, so listeners must read VoteTotalsHidden rather than
        ' assume a direction.
        RaiseEvent VoteTotalsVisibilityToggled(Me, New EventArgs)
    End Sub

    Public Sub ToggleButtonVisibility(Optional OverwriteState As String = "")
        ' And binds tighter than Or, so "Show" always shows, "Hide" always hides, and "" toggles
        ' the current state.
        If ButtonsHidden = True And OverwriteState = "" Or OverwriteState = "Show" Then   'If buttons are hidden, make them visible and resize grid to show them

            ButtonsHidden = False
            ' While the full leaderboard or final results are up, the controls beneath them are
            ' not touched.
            If FullLeaderboardActive = False And FinalResultsScreenActive = False Then   'If full leaderboard or final results are active do not show continue presentation etc. behind them

                ButtonNextRound.Visibility = Visibility.Visible
                ButtonPreviousRound.Visibility = Visibility.Visible
                ButtonNextMatch.Visibility = Visibility.Visible
                ButtonPreviousMatch.Visibility = Visibility.Visible
                ' These star heights sum to 1.0 (0.28+0.28+0.16+0.28). The hidden layout also sums
                ' to 1.0 (0.36+0.12+0.16+0.36), giving row 1's space to rows 0 and 3.
                GridPresentationHeader.RowDefinitions(0).Height = New GridLength(0.28, GridUnitType.Star)
                GridPresentationHeader.RowDefinitions(1).Height = New GridLength(0.28, GridUnitType.Star)
                GridPresentationHeader.RowDefinitions(2).Height = New GridLength(0.16, GridUnitType.Star)
                GridPresentationHeader.RowDefinitions(3).Height = New GridLength(0.28, GridUnitType.Star)
                ViewboxMatchHeading.Visibility = Visibility.Visible
                TextBoxRound.Background = Brushes.White
                TextBoxRound.BorderThickness = New Thickness(1)
                TextBoxRound.Foreground = New SolidColorBrush(Media.Colors.Black)
                ButtonContinuePresentation.Visibility = Visibility.Visible
                ButtonFullLeaderboard.Visibility = Visibility.Visible


            ElseIf FullLeaderboardActive = True Then                                      'Else if full leaderboard is active show custom buttons on it
                ' The close button stays hidden when final results sit over the full leaderboard.
                If FinalResultsScreenActive = False Then
                    ViewboxCloseFullLeaderboard.Visibility = Visibility.Visible
                End If
                FullLeaderboardContent.ShowButtons()
                TextBoxRound.Foreground = New SolidColorBrush(Media.Colors.Black)
                TextBoxRound.Background = Brushes.White
                TextBoxRound.BorderThickness = New Thickness(1)

            End If

            ' This is checked separately, so final results buttons follow ButtonsHidden even when
            ' the full leaderboard is also active.
            If FinalResultsScreenActive = True Then                                       'Only show the buttons over the quarter if it is active
                ViewboxFinalResultsButtons.Visibility = Visibility.Visible
            End If


        Else                                                                              'If the buttons are visible, hide them and resize grid to maximise score and presenter space
            ButtonsHidden = True
            If FullLeaderboardActive = False And FinalResultsScreenActive = False Then
                ButtonNextRound.Visibility = Visibility.Hidden
                ButtonPreviousRound.Visibility = Visibility.Hidden
                ' TextColour must be a colour string ColorConverter can parse, or this throws.
                TextBoxRound.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
                ButtonNextMatch.Visibility = Visibility.Hidden
                ButtonPreviousMatch.Visibility = Visibility.Hidden
                GridPresentationHeader.RowDefinitions(0).Height = New GridLength(0.36, GridUnitType.Star)
                GridPresentationHeader.RowDefinitions(1).Height = New GridLength(0.12, GridUnitType.Star)
                GridPresentationHeader.RowDefinitions(2).Height = New GridLength(0.16, GridUnitType.Star)
                GridPresentationHeader.RowDefinitions(3).Height = New GridLength(0.36, GridUnitType.Star)
                ViewboxMatchHeading.Visibility = Visibility.Collapsed
                TextBoxRound.Background = Brushes.Transparent
                TextBoxRound.BorderThickness = New Thickness(0)
                ButtonContinuePresentation.Visibility = Visibility.Hidden
                ButtonFullLeaderboard.Visibility = Visibility.Hidden

            ElseIf FullLeaderboardActive = True Then
                ViewboxCloseFullLeaderboard.Visibility = Visibility.Collapsed
                TextBoxRound.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
                TextBoxRound.Background = Brushes.Transparent
                TextBoxRound.BorderThickness = New Thickness(0)
                FullLeaderboardContent.HideButtons()
            End If

            If FinalResultsScreenActive = True Then
                ViewboxFinalResultsButtons.Visibility = Visibility.Collapsed
            End If
        End If
        RaiseEvent ButtonVisibilityToggled(Me, New EventArgs)
    End Sub

    Public Sub ToggleTop5LeaderboardVisibility(Optional OverwriteState As String = "")
        ' "Show" forces showing, "Hide" keeps a hidden leaderboard hidden, and any other value
        ' flips the current state.
        If (Top5LeaderboardHidden = True And OverwriteState <> "Hide") Or OverwriteState = "Show" Then
            ' With the leaderboard shown the sponsor image takes one column. When the leaderboard
            ' is collapsed it spans both columns.
            Grid.SetColumnSpan(BorderSponsorImageWrapper, 1)            'If hidden show
            BorderLeaderboard.Visibility = Visibility.Visible
            Top5LeaderboardHidden = False
        Else
            BorderLeaderboard.Visibility = Visibility.Collapsed         'If shown hide
            Grid.SetColumnSpan(BorderSponsorImageWrapper, 2)
            Top5LeaderboardHidden = True
        End If
    End Sub

#End Region


#Region "Image Lists"

    'These properties give the windows access to the images added FROM the presentation setup or fullscreen leaderboard respectively
    Public Property BackgroundImageLocationListProperty As List(Of List(Of String))
        Get
            ' The getters return the stored list itself and the setters store the caller's
            ' reference, so changes made on either side are shared.
            Return BackgroundImageLocationList
        End Get
        Set(value As List(Of List(Of String)))
            BackgroundImageLocationList = value
        End Set
    End Property

    Public Property SponsorImageLocationListProperty As List(Of List(Of String))
        Get
            Return SponsorImageLocationList
        End Get
        Set(value As List(Of List(Of String)))
            SponsorImageLocationList = value
        End Set
    End Property

    Public Property PlayerImageLocationListProperty As List(Of List(Of String))
        Get
            Return PlayerImageLocationList
        End Get
        Set(value As List(Of List(Of String)))
            PlayerImageLocationList = value
        End Set
    End Property

    Public Property ClubLogoImageLocationListProperty As List(Of List(Of String))
        Get
            Return ClubLogoImageLocationList
        End Get
        Set(value As List(Of List(Of String)))
            ClubLogoImageLocationList = value
        End Set
    End Property

    Public Property LogoImageLocationListProperty As List(Of List(Of String))
        Get
            Return LogoImageLocationList
        End Get
        Set(value As List(Of List(Of String)))
            LogoImageLocationList = value
        End Set
    End Property

#End Region
    Private Sub ButtonFinalResultsClosePresentation_Click(sender As Object, e As RoutedEventArgs) Handles ButtonFinalResultsClosePresentation.Click
        Close()
    End Sub

    Private Sub VoteCount_SizeChanged(sender As Object, e As SizeChangedEventArgs) Handles Me.SizeChanged

        Try
            ' Double division does not throw. A zero height gives Infinity, and a zero size gives
            ' NaN, which fails the comparison below and leaves the height uncapped.
            Dim NewNewSize As Double = e.NewSize.Width / e.NewSize.Height

            ' MaxHeight is recomputed only when the width changes. A height-only change keeps the
            ' previous cap.
            If e.WidthChanged Then         'Resizes the presentation to be smaller for any aspect ratio less than the minimum
                If NewNewSize < MinimumAspectRatio Then
                    ' The height is capped so width/height never falls below the minimum. For
                    ' example, with a minimum of 16/9 and width 1600 the cap is 900.
                    GridWrapper.MaxHeight = e.NewSize.Width / MinimumAspectRatio
                Else
                    GridWrapper.MaxHeight = Double.PositiveInfinity
                End If
            End If

            ' This is updated on every resize, including height-only changes.
            CurrentAspectRatio = e.NewSize.Width / e.NewSize.Height

        Catch ex As Exception
            ' Errors are logged and shown, not rethrown, so resizing continues.
            Controller.LogEvent("VoteCount - VoteCount_SizeChanged", ex.Message)
            MessageBox.Show("Error: " & ex.Message, "Error")
        End Try

    End Sub

End Class
