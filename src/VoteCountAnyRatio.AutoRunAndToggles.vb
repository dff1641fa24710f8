' Drives a presentation window's automatic advance (plain auto-run or carousel), toggles the vote
' totals, navigation buttons and top-5 leaderboard, and exposes the image location lists.
' EnableAutoRun sets the timer interval from preferences and then either advances at once through
' DoAutoRun or starts TimerAutoRun. DoAutoRun simulates a click on ButtonContinuePresentation and
' then restarts the timer or calls DisableAutoRun. If it stops because a custom slide's video is
' still playing, it subscribes to that video's MediaEnded, and the handler re-enables auto-run.
' AutoRunActive, AutoRunCarousel, AutoRunVideoElement and AutoRunVideoCarousel are the shared
' state, and each enable, disable or visibility change except the top-5 toggle raises a matching
' event.
Imports System.Collections.Generic
Imports System.IO.Compression
Imports System.Linq
Imports System.Runtime.InteropServices
Imports System.Windows.Threading
Imports Newtonsoft.Json
Imports System
Imports MigraDoc.DocumentObjectModel
Imports MigraDoc.DocumentObjectModel.Styles
Imports MigraDoc.Rendering
Imports MigraDoc.RtfRendering
Imports MigraDoc.DocumentObjectModel.Tables
Imports System.Security.Cryptography
Imports System.Security.Permissions

Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Markup
Imports MigraDoc.DocumentObjectModel.Shapes.Charts
Imports MigraDoc.DocumentObjectModel.Fields

Imports System.Windows.Media.Animation
Imports System.Windows.Interop

Imports System.Windows.Automation
Imports System.Windows.Automation.Peers
Imports System.Windows.Automation.Provider
Imports System.Windows.Controls.Primitives
Imports System.Windows.Controls
Imports System.Net.Mail
Imports System.Windows.Markup.XamlReader
Imports System.Net.Mime.MediaTypeNames

Imports System.Windows.Documents

Partial Public Class VoteCountAnyRatio
    Inherits System.Windows.Window

#Region "Carousel, AutoRun & Background Image/Video"
    ''' <summary>
    ''' Holds the video whose MediaEnded handler is attached while auto-run waits for it to finish.
    ''' It is Nothing when no wait is pending.
    ''' </summary>
    Private AutoRunVideoElement As MediaElement = Nothing
    ''' <summary>
    ''' Remembers whether the stopped run was a carousel, because DisableAutoRun clears
    ''' AutoRunCarousel before the video ends.
    ''' </summary>
    Private AutoRunVideoCarousel As Boolean = False

    ''' <summary>
    ''' Detaches the MediaEnded handler and forgets the video, so a later end of that video cannot
    ''' restart auto-run. Enable and disable both call this first, which keeps at most one
    ''' subscription alive.
    ''' </summary>
    Private Sub StopWaitingForVideoEnd()
        If AutoRunVideoElement IsNot Nothing Then
            RemoveHandler AutoRunVideoElement.MediaEnded, AddressOf AutoRunVideoEnded
            AutoRunVideoElement = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Unsubscribes before restarting, so one video end triggers exactly one restart.
    ''' </summary>
    Private Sub AutoRunVideoEnded(sender As Object, e As RoutedEventArgs)
        StopWaitingForVideoEnd()
        RestartAutoRunAfterVideoEnd()
    End Sub

    ''' <summary>
    ''' Clears any pending video wait first, so a manual enable is not followed by a second restart
    ''' when the video ends. The timer is stopped before its interval is changed, and the interval
    ''' is the preference value in seconds. AutoRunActive is set before DoAutoRun runs because
    ''' DoAutoRun reads it to decide whether to restart the timer. When SkipFirstInterval is True
    ''' and DoAutoRun stops at once, listeners receive the disable event before this method's enable
    ''' event.
    ''' </summary>
    Public Sub EnableAutoRun(SkipFirstInterval As Boolean, Optional IsCarousel As Boolean = False)

        StopWaitingForVideoEnd()
        Me.AutoRunCarousel = IsCarousel

        TimerAutoRun.Stop()
        TimerAutoRun.Interval = System.TimeSpan.FromSeconds(Controller.Preferences().AutoRunInterval)
        If SkipFirstInterval = True Then
            Me.AutoRunActive = True
            DoAutoRun()
        Else
            Me.AutoRunActive = True
            TimerAutoRun.Start()
        End If
        If IsCarousel = True Then
            RaiseEvent CarouselToggled(Me, New EventArgs())
        Else
            RaiseEvent AutoRunToggled(Me, New EventArgs())
        End If
    End Sub
    ''' <summary>
    ''' The carousel flag is captured before it is cleared, so the event raised matches the mode
    ''' that was actually running.
    ''' </summary>
    Public Sub DisableAutoRun()
        StopWaitingForVideoEnd()
        Dim CarouselActive As Boolean = False
        If Me.AutoRunCarousel = True Then
            CarouselActive = True
        End If

        Me.AutoRunActive = False
        Me.AutoRunCarousel = False

        TimerAutoRun.Stop()
        If CarouselActive = True Then
            RaiseEvent CarouselToggled(Me, New EventArgs())
        Else
            RaiseEvent AutoRunToggled(Me, New EventArgs())
        End If
    End Sub
    ''' <summary>
    ''' Marks the advance as coming from auto-run for the duration of the simulated click.
    ''' Afterwards it sets CalledByButton back to True, not to its previous value.
    ''' </summary>
    Private Sub DoAutoRun()
        Me.CalledByAutoRun = True
        Me.CalledByKeyPress = False

        Me.CalledByButton = False

        Dim nextSlide As Boolean = True
        Dim videoToWaitFor As MediaElement = Nothing
        ' RaiseEvent on a WPF element runs the Click handlers synchronously, so the slide state
        ' checked below is the state after advancing.
        ButtonContinuePresentation.RaiseEvent(New RoutedEventArgs(ButtonBase.ClickEvent))

        If FinalResultsScreenActive = True And Controller.Preferences.AutoRunPauseOnFinalResults = True Then
            nextSlide = False
        End If

        ' On a custom slide, auto-run stops either because preferences pause there or because a
        ' visible video has not finished. Only the second case records a video to wait for.
        If Me.CustomSlideActive = True Then
            If Controller.Preferences.AutoRunPauseOnCustomSlide = True Then
                nextSlide = False
            Else
                'This tests if the content page has an video before we leave and the video has not finished.
                If CurrentCustomSlideObject.HasVideo And Not CurrentCustomSlideObject.IsSlideContentHidden() Then
                    If CurrentCustomSlideObject.VideoPlayerObject.MediaEnded = False Then
                        nextSlide = False
                        videoToWaitFor = CurrentCustomSlideObject.VideoPlayerObject.MediaElementVideo
                    End If
                End If
            End If
        End If

        ' The timer restarts only when advancing is allowed and AutoRunActive is still True after
        ' the click, rather than assuming it.
        If nextSlide = True And Me.AutoRunActive = True Then
            TimerAutoRun.Start()
        Else
            ' resumeAfterVideo and wasCarousel are read before DisableAutoRun clears both flags.
            ' The handler is attached after DisableAutoRun because that call runs
            ' StopWaitingForVideoEnd, which would otherwise detach it immediately. For example, a
            ' carousel stopping on a playing video raises CarouselToggled now. When the video
            ' ends, EnableAutoRun(True, True) advances immediately and raises CarouselToggled
            ' again.
            Dim resumeAfterVideo As Boolean = videoToWaitFor IsNot Nothing And Me.AutoRunActive = True
            Dim wasCarousel As Boolean = Me.AutoRunCarousel
            DisableAutoRun()
            If resumeAfterVideo = True Then
                AutoRunVideoCarousel = wasCarousel
                AutoRunVideoElement = videoToWaitFor
                AddHandler AutoRunVideoElement.MediaEnded, AddressOf AutoRunVideoEnded
            End If
        End If
        Me.CalledByAutoRun = False
        Me.CalledByButton = True
    End Sub
    ''' <summary>
    ''' Skips the first interval, since the video's running time has already served as the pause.
    ''' </summary>
    Private Sub RestartAutoRunAfterVideoEnd()
        EnableAutoRun(True, AutoRunVideoCarousel)
    End Sub
#End Region

#Region "Toggle Visibility"

    ''' <summary>
    ''' Each row's TextBlock is found by the name "TextBlock{index}VotePlayerTotal", paired with
    ''' CurrentMatchVotes entries by position, so the number of named blocks must match the vote
    ''' count. Showing ends with UpdateLeaderboard(True), which repopulates the top-5 panel that the
    ''' hide branch blanked.
    ''' </summary>
    Public Sub ToggleVoteTotalsVisibility(Optional OverwriteState As String = "")
        ' "Show" forces the totals on and "Hide" keeps hidden totals hidden. Any other value flips
        ' the current state.
        If (VoteTotalsHidden = True And OverwriteState <> "Hide") Or OverwriteState = "Show" Then
            VoteTotalsHidden = False

            Dim VoteCounter As Integer
            For VoteCounter = 0 To 0 + CurrentMatchVotes.Count - 1

                Dim VoteTotal As TextBlock = GridVotes.FindName("TextBlock" & VoteCounter & "VotePlayerTotal")

                ' Rows already revealed (above the reveal index from the top, below it from the
                ' bottom) show the leaderboard total as it stands. Rows not yet revealed show the
                ' leaderboard total plus this match's votes. A player missing from the leaderboard
                ' shows only this match's votes.
                If (RevealFromTop And VoteCounter < CurrentRevealIndex) Or (Not RevealFromTop And VoteCounter > CurrentRevealIndex) Then
                    If Leaderboard.ContainsKey(CurrentMatchVotes.Keys(VoteCounter)) = True Then
                        VoteTotal.Text = Leaderboard(CurrentMatchVotes.Keys(VoteCounter))
                    Else
                        VoteTotal.Text = CurrentMatchVotes.Values(VoteCounter)
                    End If
                Else
                    If Leaderboard.ContainsKey(CurrentMatchVotes.Keys(VoteCounter)) = True Then
                        VoteTotal.Text = Leaderboard(CurrentMatchVotes.Keys(VoteCounter)) + CurrentMatchVotes.Values(VoteCounter)
                    Else
                        VoteTotal.Text = CurrentMatchVotes.Values(VoteCounter)
                    End If
                End If
            Next

            ' With the "WhenTotalsHidden" preference, the top-5 panel follows the totals: it is
            ' shown here and hidden in the other branch.
            If Controller.Preferences.HideLeaderboard = "WhenTotalsHidden" Then
                ToggleTop5LeaderboardVisibility("Show")
            End If

            UpdateLeaderboard(True)
        Else
            VoteTotalsHidden = True

            Dim VoteCounter As Integer
            For VoteCounter = 0 To 0 + CurrentMatchVotes.Count - 1
                Dim VoteTotal As TextBlock = GridVotes.FindName("TextBlock" & VoteCounter & "VotePlayerTotal")
                VoteTotal.Text = ""
            Next

            ' Hiding blanks every row total, collapses the player-image column and clears all five
            ' leaderboard rows, including pictures, logos, names, teams and totals.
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


            If Controller.Preferences.HideLeaderboard = "WhenTotalsHidden" Then
                ToggleTop5LeaderboardVisibility("Hide")
            End If
        End If
        ' Raised after both branches, so listeners cannot tell from the event alone which way the
        ' totals went.
        RaiseEvent VoteTotalsVisibilityToggled(Me, New EventArgs())
    End Sub

    ''' <summary>
    ''' Unlike the other toggles, only an empty OverwriteState flips the buttons from hidden back to
    ''' shown. "Hide" or any value other than "Show" hides them, even when they are already hidden.
    ''' </summary>
    Public Sub ToggleButtonVisibility(Optional OverwriteState As String = "")
        If (ButtonsHidden = True And OverwriteState = "") Or OverwriteState = "Show" Then
            ButtonsHidden = False
            ' The normal presentation view is changed only when neither the full leaderboard nor
            ' the final results screen is active. Otherwise only that overlay's own controls
            ' change.
            If FullLeaderboardActive = False And FinalResultsScreenActive = False Then
                ButtonNextRound.Visibility = Visibility.Visible
                ButtonPreviousRound.Visibility = Visibility.Visible

                ButtonNextMatch.Visibility = Visibility.Visible
                ButtonPreviousMatch.Visibility = Visibility.Visible

                ' The four header rows are star-sized and sum to 1.0 in both states. Hiding moves
                ' 0.16 from row 1 (0.28 to 0.12) into rows 0 and 3 (0.28 to 0.36 each), while row
                ' 2 stays 0.16.
                GridPresentationHeader.RowDefinitions(0).Height = New GridLength(0.28, GridUnitType.Star)
                GridPresentationHeader.RowDefinitions(1).Height = New GridLength(0.28, GridUnitType.Star)
                GridPresentationHeader.RowDefinitions(2).Height = New GridLength(0.16, GridUnitType.Star)
                GridPresentationHeader.RowDefinitions(3).Height = New GridLength(0.28, GridUnitType.Star)

                ViewboxMatchHeading.Visibility = Visibility.Visible
                TextBoxRound.Background = Brushes.White
                TextBoxRound.BorderThickness = New Thickness(1)
                TextBoxRound.Foreground = New SolidColorBrush(System.Windows.Media.Colors.Black)

                ButtonContinuePresentation.Visibility = Visibility.Visible
                ButtonFullLeaderboard.Visibility = Visibility.Visible
            Else
                ' Both overlays can be active together, and the close-leaderboard button is shown
                ' only when final results are not also on screen.
                If FullLeaderboardActive = True Then
                    If FinalResultsScreenActive = False Then
                        ViewboxCloseFullLeaderboard.Visibility = Visibility.Visible
                    End If
                    FullLeaderboardContent.ShowButtons()
                    TextBoxRound.Foreground = New SolidColorBrush(System.Windows.Media.Colors.Black)
                    TextBoxRound.Background = Brushes.White
                    TextBoxRound.BorderThickness = New Thickness(1)
                End If
                If FinalResultsScreenActive = True Then
                    ViewboxFinalResultsButtons.Visibility = Visibility.Visible
                End If
            End If

        Else
            ButtonsHidden = True

            If FullLeaderboardActive = False And FinalResultsScreenActive = False Then
                ButtonNextRound.Visibility = Visibility.Hidden
                ButtonPreviousRound.Visibility = Visibility.Hidden

                ' Hidden buttons make the round box blend in, with a transparent background, no
                ' border and text in the preferred colour. ColorConverter.ConvertFromString throws
                ' if the TextColour preference is not a valid colour string.
                TextBoxRound.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences().TextColour))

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
            Else
                If FullLeaderboardActive = True Then
                    ' Mirrors the show branch for the full leaderboard, but here the close button
                    ' is collapsed regardless of the final results screen.
                    ViewboxCloseFullLeaderboard.Visibility = Visibility.Collapsed
                    TextBoxRound.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences().TextColour))
                    TextBoxRound.Background = Brushes.Transparent
                    TextBoxRound.BorderThickness = New Thickness(0)
                    FullLeaderboardContent.HideButtons()
                End If
                If FinalResultsScreenActive = True Then
                    ViewboxFinalResultsButtons.Visibility = Visibility.Collapsed
                End If
            End If


        End If
        RaiseEvent ButtonVisibilityToggled(Me, New EventArgs())
    End Sub

    ''' <summary>
    ''' The sponsor image spans one grid column while the leaderboard is visible and two while it is
    ''' collapsed, taking over the freed space. This toggle raises no event.
    ''' </summary>
    Public Sub ToggleTop5LeaderboardVisibility(Optional OverwriteState As String = "")
        ' "Show" forces showing, "Hide" forces hiding, and any other value flips the current state.
        If (Top5LeaderboardHidden = True And OverwriteState <> "Hide") Or OverwriteState = "Show" Then
            Grid.SetColumnSpan(BorderSponsorImageWrapper, 1)
            BorderLeaderboard.Visibility = Visibility.Visible
            Top5LeaderboardHidden = False
        Else
            BorderLeaderboard.Visibility = Visibility.Collapsed
            Grid.SetColumnSpan(BorderSponsorImageWrapper, 2)
            Top5LeaderboardHidden = True
        End If
    End Sub

#End Region

#Region "Background Image/Video"

    ''' <summary>
    ''' Each of these properties returns and stores the backing list reference itself, so callers
    ''' that modify a returned list change the window's own list.
    ''' </summary>
    Public Property BackgroundImageLocationListProperty As List(Of List(Of String))
        Get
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

    ''' <summary>
    ''' Closes the whole presentation window from the final results screen.
    ''' </summary>
    Private Sub ButtonFinalResultsClosePresentation_Click(sender As Object, e As RoutedEventArgs) Handles ButtonFinalResultsClosePresentation.Click
        Me.Close()
    End Sub

End Class
