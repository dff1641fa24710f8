' Advances the vote-count presentation window on a timer and switches parts of its display on and
' off. EnableAutoRun arms TimerAutoRun or advances at once. DoAutoRun clicks the continue button
' in code, then either re-arms the timer or turns autorun off: it pauses on final results or
' custom slides, and for an unfinished slide video it hooks MediaEnded so
' RestartAutoRunAfterVideoEnd can resume. The vote-total and button toggles flip a Hidden flag, or
' obey a "Show"/"Hide" override, and raise a change event so listeners can stay in sync.
' AutoRunActive, AutoRunCarousel, the CalledBy flags and the screen-active flags are shared across
' these methods.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Partial Public Class VoteCount
    Inherits Window

    ' The video that autorun is waiting on, the handler attached to it, and the autorun mode to
    ' resume in when it ends.
    Private VideoEndMediaElement As MediaElement
    Private VideoEndCarousel As Boolean
    ''' <summary>
    ''' Kept in one field so every AddHandler and RemoveHandler on a video uses the same delegate;
    ''' VB's relaxed delegate conversion lets the parameterless method serve as a
    ''' RoutedEventHandler.
    ''' </summary>
    Private VideoEndHandler As RoutedEventHandler = AddressOf RestartAutoRunAfterVideoEnd

    ''' <summary>
    ''' ConvertFromString accepts forms such as "#RRGGBB", "#AARRGGBB" or a named colour, and throws
    ''' on a string it cannot parse; its Object result is narrowed to Color implicitly.
    ''' </summary>
    Private Function ConvertHexCodeToColor(ByVal ColorCode As String) As Color
        Return ColorConverter.ConvertFromString(ColorCode)
    End Function

    ''' <summary>
    ''' SkipFirstInterval advances the slide now instead of after one interval; IsCarousel is stored
    ''' so DisableAutoRun later raises the matching event.
    ''' </summary>
    Public Sub EnableAutoRun(ByVal SkipFirstInterval As Boolean, Optional ByVal IsCarousel As Boolean = False)

        AutoRunCarousel = IsCarousel

        ' Setup the timer
        TimerAutoRun.Stop()
        ' Stopping first means a repeat call restarts the countdown from zero; the preference is
        ' in seconds, so a value of 8 gives an 8 second gap between slides.
        TimerAutoRun.Interval = TimeSpan.FromSeconds(Controller.Preferences.AutoRunInterval)

        If SkipFirstInterval = True Then
            ' Must be set before DoAutoRun, which checks AutoRunActive to decide whether to
            ' restart the timer or call DisableAutoRun.
            AutoRunActive = True
            DoAutoRun()
        Else
            AutoRunActive = True
            TimerAutoRun.Start()
        End If

        If IsCarousel = True Then
            RaiseEvent CarouselToggled(Me, New System.EventArgs())
        Else
            RaiseEvent AutoRunToggled(Me, New System.EventArgs())
        End If


    End Sub

    ''' <summary>
    ''' Also called by DoAutoRun whenever autorun pauses, so a pause raises the same toggled event
    ''' as a manual switch-off.
    ''' </summary>
    Public Sub DisableAutoRun()

        ' Disable the autorun timer
        Dim CarouselUnset As Boolean = False
        ' Captured before AutoRunCarousel is cleared so the event matching the mode that was
        ' running is raised.
        If AutoRunCarousel = True Then CarouselUnset = True

        AutoRunActive = False
        AutoRunCarousel = False
        TimerAutoRun.Stop()

        If CarouselUnset = True Then
            RaiseEvent CarouselToggled(Me, New System.EventArgs())
        Else
            RaiseEvent AutoRunToggled(Me, New System.EventArgs())
        End If


    End Sub

    Private Sub DoAutoRun()

        ' Do the automatic running of the presentation

        CalledByAutoRun = True
        ' These flags let the continue button's click handler know the click came from autorun;
        ' they are put back afterwards, with CalledByButton left True as the default source.
        CalledByKeyPress = False
        CalledByButton = False

        Dim AutoRunContinue As Boolean = True

        ' RaiseEvent on the button routes Click through the handlers synchronously, so the screen
        ' flags checked below already describe the slide just advanced to.
        ButtonContinuePresentation.RaiseEvent(New RoutedEventArgs(Primitives.ButtonBase.ClickEvent))

        ' If on the final results screen, don't autorun based on preference
        If FinalResultsScreenActive = True And Controller.Preferences.AutoRunPauseOnFinalResults = True Then
            AutoRunContinue = False
        End If

        ' Same for custom slide (need to run for video)
        If CustomSlideActive = True Then
            If Controller.Preferences.AutoRunPauseOnCustomSlide = True Then
                AutoRunContinue = False
            ElseIf CurrentCustomSlideObject.HasVideo And Not CurrentCustomSlideObject.IsSlideContentHidden() Then
                If CurrentCustomSlideObject.VideoPlayerObject.MediaEnded = False Then
                    AutoRunContinue = False
                    ' Detaching the earlier hook first means only one video is watched at a time
                    ' and an old video ending cannot restart autorun.
                    If VideoEndMediaElement IsNot Nothing Then
                        RemoveHandler VideoEndMediaElement.MediaEnded, VideoEndHandler
                    End If
                    VideoEndMediaElement = CurrentCustomSlideObject.VideoPlayerObject.MediaElementVideo
                    ' Saved here because DisableAutoRun below clears AutoRunCarousel, and the
                    ' resumed run must use the same mode.
                    VideoEndCarousel = AutoRunCarousel
                    AddHandler VideoEndMediaElement.MediaEnded, VideoEndHandler
                End If
            End If
        End If

        ' Any pause reason, or autorun having been switched off, ends the run through
        ' DisableAutoRun instead of re-arming the timer.
        If (AutoRunContinue = True) And AutoRunActive = True Then
            TimerAutoRun.Start()
        Else
            DisableAutoRun()
        End If

        CalledByAutoRun = False
        CalledByButton = True

    End Sub

    ''' <summary>
    ''' Unhooks itself first, so a video ending only resumes autorun once.
    ''' </summary>
    Private Sub RestartAutoRunAfterVideoEnd()
        ' This skips the first interval, so the next slide follows as soon as the video ends.
        ' The carousel mode in use when autorun paused for the video is kept.
        Dim EndedMediaElement As MediaElement = VideoEndMediaElement
        ' Nothing is being watched, for example after DoAutoRun already swapped the watched
        ' element, so there is nothing to resume.
        If EndedMediaElement Is Nothing Then Return
        RemoveHandler EndedMediaElement.MediaEnded, VideoEndHandler
        VideoEndMediaElement = Nothing
        ' Autorun resumes only if the custom slide still shows the same video; if the presentation
        ' has moved on, autorun stays off.
        If CustomSlideActive = True AndAlso CurrentCustomSlideObject.VideoPlayerObject.MediaElementVideo Is EndedMediaElement Then
            EnableAutoRun(True, VideoEndCarousel)
        End If
    End Sub

    ''' <summary>
    ''' With no override the totals flip; when hidden, any override except "Hide" shows them, and
    ''' when shown, any override except "Show" hides them.
    ''' </summary>
    Public Sub ToggleVoteTotalsVisibility(Optional ByVal OverwriteState As String = "")

        ' Toggle the visibility of the vote counts currently displayed

        If (VoteTotalsHidden = True And OverwriteState <> "Hide") Or OverwriteState = "Show" Then

            ' Show vote totals
            VoteTotalsHidden = False

            Dim CurrentVoteCount As TextBlock

            For i = 0 To CurrentMatchVotes.Count - 1
                ' Row i's total is looked up by its generated name, so a TextBlock named
                ' TextBlock{i}VotePlayerTotal must exist for every entry in CurrentMatchVotes.
                CurrentVoteCount = GridVotes.FindName("TextBlock" & i & "VotePlayerTotal")

                ' A row already revealed (above the reveal index from the top, below it from the bottom) is in the leaderboard already
                If (RevealFromTop And i < CurrentRevealIndex) Or (Not RevealFromTop And i > CurrentRevealIndex) Then

                    If Leaderboard.ContainsKey(CurrentMatchVotes.Keys(i)) = True Then
                        CurrentVoteCount.Text = Leaderboard.Item(CurrentMatchVotes.Keys(i))
                    Else
                        ' A player not yet on the leaderboard has only this match's votes to show.
                        CurrentVoteCount.Text = CurrentMatchVotes.Values(i)
                    End If

                    ' Otherwise add the total plus the current total in the leaderboard
                Else

                    If Leaderboard.ContainsKey(CurrentMatchVotes.Keys(i)) = True Then
                        CurrentVoteCount.Text = Leaderboard.Item(CurrentMatchVotes.Keys(i)) + CurrentMatchVotes.Values(i)
                    Else
                        CurrentVoteCount.Text = CurrentMatchVotes.Values(i)
                    End If

                End If
            Next

            ' If voting totals need to be shown, determine if leaderboard needs to be shown too
            If Controller.Preferences().HideLeaderboard = "WhenTotalsHidden" Then
                ' Under the "WhenTotalsHidden" preference the top-5 leaderboard follows the vote
                ' totals, shown here and hidden in the other branch.
                ToggleTop5LeaderboardVisibility("Show")
            End If

            ' Refills the leaderboard text and images that the hide branch blanked.
            UpdateLeaderboard(True)

        Else

            VoteTotalsHidden = True

            ' Blank away the number of votes of the current match

            Dim CurrentVoteCounts As TextBlock

            For i = 0 To CurrentMatchVotes.Count - 1

                CurrentVoteCounts = GridVotes.FindName("TextBlock" & i & "VotePlayerTotal")
                ' Blanking the text keeps each row's layout while hiding the number.
                CurrentVoteCounts.Text = ""

            Next

            ' A zero width collapses the player picture column of the leaderboard.
            ColumnDefinitionLeaderboardPlayerImage.Width = New GridLength(0)

            ' These images are the ones that look up when filling in the image place holder. Need to remove imagesource explicitely to remove image!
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

            If Controller.Preferences().HideLeaderboard = "WhenTotalsHidden" Then
                ToggleTop5LeaderboardVisibility("Hide")
            End If

        End If

        RaiseEvent VoteTotalsVisibilityToggled(Me, New System.EventArgs())

    End Sub

    ''' <summary>
    ''' Unlike the vote totals toggle, only an empty override flips the state; an override other
    ''' than "Show" always hides.
    ''' </summary>
    Public Sub ToggleButtonVisibility(Optional ByVal OverwriteState As String = "")

        If (ButtonsHidden = True And OverwriteState = "") Or OverwriteState = "Show" Then
            ButtonsHidden = False

            ' Unhide buttons straight away if not on the final results or full leaderboard screen, otherwise hide the close button and restore text box colour
            If FullLeaderboardActive = False And FinalResultsScreenActive = False Then
                ' On the normal screen the navigation and continue buttons show, and the round box
                ' looks like an editable box with a white background, border and black text.
                ButtonNextRound.Visibility = Windows.Visibility.Visible
                ButtonPreviousRound.Visibility = Windows.Visibility.Visible
                ButtonNextMatch.Visibility = Windows.Visibility.Visible
                ButtonPreviousMatch.Visibility = Windows.Visibility.Visible
                ' Shown-state proportions are 0.28, 0.28, 0.16 and 0.28 of the header; the hidden
                ' state uses 0.36, 0.12, 0.16 and 0.36, shrinking the row whose heading is
                ' collapsed.
                GridPresentationHeader.RowDefinitions.Item(0).Height = New GridLength(0.28, GridUnitType.Star)
                GridPresentationHeader.RowDefinitions.Item(1).Height = New GridLength(0.28, GridUnitType.Star)
                GridPresentationHeader.RowDefinitions.Item(2).Height = New GridLength(0.16, GridUnitType.Star)
                GridPresentationHeader.RowDefinitions.Item(3).Height = New GridLength(0.28, GridUnitType.Star)
                ViewboxMatchHeading.Visibility = Windows.Visibility.Visible
                TextBoxRound.Background = Brushes.White
                TextBoxRound.BorderThickness = New Thickness(1)
                TextBoxRound.Foreground = New System.Windows.Media.
                     SolidColorBrush(System.Windows.Media.Colors.Black)
                ButtonContinuePresentation.Visibility = Windows.Visibility.Visible
                ButtonFullLeaderboard.Visibility = Windows.Visibility.Visible
            Else
                ' The full leaderboard and final results screens overlay the normal one, so only
                ' their own controls change here and the main buttons keep their state.
                If FullLeaderboardActive = True Then
                    ' On the final results screen the full leaderboard's close button stays
                    ' hidden.
                    If FinalResultsScreenActive = False Then
                        ViewboxCloseFullLeaderboard.Visibility = Windows.Visibility.Visible
                    End If

                    FullLeaderboardContent.ShowButtons()
                    TextBoxRound.Foreground = New System.Windows.Media.
                         SolidColorBrush(System.Windows.Media.Colors.Black)
                    TextBoxRound.Background = Brushes.White
                    TextBoxRound.BorderThickness = New Thickness(1)
                End If

                If FinalResultsScreenActive = True Then
                    ViewboxFinalResultsButtons.Visibility = Windows.Visibility.Visible
                End If

            End If

        Else

            ButtonsHidden = True

            'Hide the buttons straight away if not on the full leaderboard or final results screen
            ' Full leaderboard screen overlays existing screens, so hide the close button on that screen

            If FullLeaderboardActive = False And FinalResultsScreenActive = False Then
                ButtonNextRound.Visibility = Windows.Visibility.Hidden
                ButtonPreviousRound.Visibility = Windows.Visibility.Hidden
                ' When hidden, the round box blends into the background: transparent, borderless
                ' and drawn in the preferred text colour.
                TextBoxRound.Foreground = New System.Windows.Media.
                     SolidColorBrush(ConvertHexCodeToColor(Controller.
                                     Preferences().TextColour))
                ButtonNextMatch.Visibility = Windows.Visibility.Hidden
                ButtonPreviousMatch.Visibility = Windows.Visibility.Hidden
                GridPresentationHeader.RowDefinitions.Item(0).Height = New GridLength(0.36, GridUnitType.Star)
                GridPresentationHeader.RowDefinitions.Item(1).Height = New GridLength(0.12, GridUnitType.Star)
                GridPresentationHeader.RowDefinitions.Item(2).Height = New GridLength(0.16, GridUnitType.Star)
                GridPresentationHeader.RowDefinitions.Item(3).Height = New GridLength(0.36, GridUnitType.Star)
                ViewboxMatchHeading.Visibility = Windows.Visibility.Collapsed
                TextBoxRound.Background = Brushes.Transparent
                TextBoxRound.BorderThickness = New Thickness(0)
                ButtonContinuePresentation.Visibility = Windows.Visibility.Hidden
                ButtonFullLeaderboard.Visibility = Windows.Visibility.Hidden
            Else
                If FullLeaderboardActive = True Then
                    ViewboxCloseFullLeaderboard.Visibility = Windows.Visibility.Collapsed
                    TextBoxRound.Foreground = New System.Windows.Media.
                         SolidColorBrush(ConvertHexCodeToColor(Controller.
                                         Preferences().TextColour))
                    TextBoxRound.Background = Brushes.Transparent
                    TextBoxRound.BorderThickness = New Thickness(0)
                    FullLeaderboardContent.HideButtons()
                End If

                If FinalResultsScreenActive = True Then
                    ViewboxFinalResultsButtons.Visibility = Windows.Visibility.Collapsed
                End If

            End If

        End If

        RaiseEvent ButtonVisibilityToggled(Me, New System.EventArgs())

    End Sub

    ''' <summary>
    ''' Flips the state with no override, shows on "Show" and hides on any other value; unlike the
    ''' other toggles it raises no event.
    ''' </summary>
    Public Sub ToggleTop5LeaderboardVisibility(Optional ByVal OverwriteState As String = "")

        If (Top5LeaderboardHidden = True And OverwriteState = "") Or OverwriteState = "Show" Then
            ' The sponsor image spans one column beside the leaderboard and both columns when the
            ' leaderboard is collapsed, taking over the freed space.
            Grid.SetColumnSpan(BorderSponsorImageWrapper, 1)
            BorderLeaderboard.Visibility = Windows.Visibility.Visible
            Top5LeaderboardHidden = False
        Else
            BorderLeaderboard.Visibility = Windows.Visibility.Collapsed
            Grid.SetColumnSpan(BorderSponsorImageWrapper, 2)
            Top5LeaderboardHidden = True
        End If

    End Sub

    ' Simple procedures to declare properties to access the lists
    Public Property BackgroundImageLocationListProperty() As List(Of List(Of String))
        Get
            ' Returns the list object itself, so changes a caller makes to it act on the list the
            ' window uses.
            Return BackgroundImageLocationList
        End Get
        Set(value As List(Of List(Of String)))
            BackgroundImageLocationList = value
        End Set
    End Property

    Public Property SponsorImageLocationListProperty() As List(Of List(Of String))
        Get
            Return SponsorImageLocationList
        End Get
        Set(value As List(Of List(Of String)))
            SponsorImageLocationList = value
        End Set
    End Property

    Public Property PlayerImageLocationListProperty() As List(Of List(Of String))
        Get
            Return PlayerImageLocationList
        End Get
        Set(value As List(Of List(Of String)))
            PlayerImageLocationList = value
        End Set
    End Property

    Public Property ClubLogoImageLocationListProperty() As List(Of List(Of String))
        Get
            Return ClubLogoImageLocationList
        End Get
        Set(value As List(Of List(Of String)))
            ClubLogoImageLocationList = value
        End Set
    End Property

    Public Property LogoImageLocationListProperty() As List(Of List(Of String))
        Get
            Return LogoImageLocationList
        End Get
        Set(value As List(Of List(Of String)))
            LogoImageLocationList = value
        End Set
    End Property

    Private Sub ButtonFinalResultsClosePresentation_Click(sender As Object, e As RoutedEventArgs) Handles ButtonFinalResultsClosePresentation.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Caps the content height so the window's content never gets narrower than MinimumAspectRatio;
    ''' e.g. at 1000 by 800 the ratio is 1.25, and with a minimum of 1.5 MaxHeight becomes about
    ''' 666.7.
    ''' </summary>
    Private Sub VoteCount_SizeChanged(sender As Object, e As SizeChangedEventArgs) Handles Me.SizeChanged
        Try
            ' Limit the height if the aspect ratio falls below the minimum after sizing
            Dim NewAspectRatio As Double = e.NewSize.Width / e.NewSize.Height

            ' Only width changes move the cap, so resizing only the height leaves the previous
            ' MaxHeight in place.
            If e.WidthChanged = True Then
                If NewAspectRatio < MinimumAspectRatio Then
                    GridWrapper.MaxHeight = e.NewSize.Width / MinimumAspectRatio
                Else
                    GridWrapper.MaxHeight = Double.PositiveInfinity
                End If
            End If

            ' Recorded on every resize, height-only ones included, so CurrentAspectRatio follows
            ' the latest size.
            CurrentAspectRatio = e.NewSize.Width / e.NewSize.Height
        Catch ex As Exception
            ' A failure is logged and shown rather than propagated out of the resize handler.
            Controller.LogEvent("VoteCount - VoteCount_SizeChanged", ex.Message)
            MessageBox.Show("Error: " & ex.Message, "Error")
        End Try
    End Sub

End Class
