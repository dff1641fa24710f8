' Loads the current schedule's sponsor, logo, player, club-logo and background images into the
' vote-count window, and turns keyboard, mouse and round-box input into presentation actions.
' Every per-schedule image list is indexed by ScheduleIndex, and every picture is fetched through
' Controller.LoadImageIntoCache. InitialiseSponsorImages works out the sponsor images for every
' round up front into SponsorImageArray, indexed by round number. UpdateSponsorImages then copies
' the current round's entries into the header and bottom image slots. Most keys are turned into
' raised Click events on the window's buttons, and TimerDisableKeyPress gates them so a key cannot
' fire again until that timer stops.
Imports System
Imports System.Data.SQLite
Imports System.IO
Imports System.Threading
Imports System.Windows.Threading
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Markup
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports System.Windows.Media.Imaging
Imports Newtonsoft.Json


Partial Public Class VoteCountAnyRatio
    Inherits Window

#Region "Image Functions"

    ''' <summary>
    ''' Entries of the current round's list are used in a fixed order: bottom slots first, then the
    ''' header. ImageCount advances even when an entry is blank, so each position always feeds the
    ''' same slot. Example: bottom "Sponsor" and header "Sponsor" use entries 0 and 1 for
    ''' ImageSponsor1 and ImageSponsor2, and entry 2 for ImageHeader.
    ''' </summary>
    Private Sub UpdateSponsorImages()
        Try
            Dim ImageCount As Integer
            If RoundNames.Contains(CurrentRound.ToString) Then
                ' SponsorImageArray holds an empty placeholder at index 0, so CurrentRound indexes
                ' it directly. Any index error that still occurs is caught and logged below,
                ' without a message box.
                If SponsorImageArray.Count >= CurrentRound Then
                    ImageCount = 0
                    ' With "Logo" also in the preference, ImageSponsor1 is left to the logo set by
                    ' InitialiseLogoImages, and only ImageSponsor2 takes a sponsor.
                    If Controller.Preferences.BottomImage.Contains("Sponsor") And (Not Controller.Preferences.BottomImage.Contains("Logo")) Then
                        'Sponsor
                        If SponsorImageArray(CurrentRound).Count > 0 Then
                            If Not String.IsNullOrWhiteSpace(SponsorImageArray(CurrentRound)(ImageCount)) Then
                                ImageSponsor1.Source = ConvertImageURLToImage(SponsorImageArray(CurrentRound)(ImageCount), 300)
                            End If
                        End If
                        ImageCount += 1
                        If SponsorImageArray(CurrentRound).Count > 1 Then
                            If Not String.IsNullOrWhiteSpace(SponsorImageArray(CurrentRound)(ImageCount)) Then
                                ImageSponsor2.Source = ConvertImageURLToImage(SponsorImageArray(CurrentRound)(ImageCount), 300)
                            End If
                        End If
                        ImageCount += 1
                    ElseIf Controller.Preferences.BottomImage.Contains("Sponsor") And Controller.Preferences.BottomImage.Contains("Logo") Then
                        'Logo & Sponsor
                        If SponsorImageArray(CurrentRound).Count > 0 Then
                            If Not String.IsNullOrWhiteSpace(SponsorImageArray(CurrentRound)(ImageCount)) Then
                                ImageSponsor2.Source = ConvertImageURLToImage(SponsorImageArray(CurrentRound)(ImageCount), 300)
                            End If
                        End If
                        ImageCount += 1
                    End If

                    If Controller.Preferences.HeaderImage = "Sponsor" Then
                        ' This checks that index ImageCount exists, because rounds built by the
                        ' one- or two-image cases may hold fewer entries than there are slots.
                        If SponsorImageArray(CurrentRound).Count >= ImageCount + 1 Then
                            If Not String.IsNullOrWhiteSpace(SponsorImageArray(CurrentRound)(ImageCount)) Then
                                ImageHeader.Source = ConvertImageURLToImage(SponsorImageArray(CurrentRound)(ImageCount), 300)
                            End If
                        End If
                        ImageCount += 1
                    End If
                End If
            End If
        Catch ex As Exception
            Controller.LogEvent("VoteCount - UpdateSponsorImages", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Expects SponsorImageArray to be empty on entry, which ClearImages ensures, so the
    ''' placeholder added below lands at index 0. The per-round lists then follow at indices 1 to
    ''' GetTotalRounds, one per round.
    ''' </summary>
    Private Sub InitialiseSponsorImages()
        Try
            Dim CurrentImageList As List(Of String)
            Dim SponsorImages As List(Of String)

            If SponsorImageLocationList(ScheduleIndex).Count >= 1 Then
                BorderSponsorImageWrapper.Visibility = Visibility.Visible
                ' This is the placeholder for index 0, so round N's images sit at
                ' SponsorImageArray(N).
                SponsorImageArray.Add(New List(Of String))
                CurrentImageList = New List(Of String)
                SponsorImages = New List(Of String)
                If Controller.Preferences.RandomImageOrderSponsor Then
                    SponsorImages = RandomiseArray(SponsorImageLocationList(ScheduleIndex), -1)
                Else
                    SponsorImages.AddRange(SponsorImageLocationList(ScheduleIndex))
                End If
                ' CurrentImageList keeps the full ordered set, so the working queue SponsorImages
                ' can be refilled when it runs dry in the three-or-more case.
                CurrentImageList.AddRange(SponsorImages)

                'Set Gradient
                If Controller.Preferences.BottomImage.Contains("Sponsor") Then
                    If Controller.Preferences.UseGradient Then
                        ' The gradient style runs from the end colour to the start colour, top to
                        ' bottom, with a 1-pixel top border. The flat style below uses the start
                        ' colour with a 5-pixel top border in the end colour, and is nearly
                        ' opaque.
                        BorderSponsorImageWrapper.Background = New LinearGradientBrush(Controller.GetThemeColourEnd(), Controller.GetThemeColourStart, New Point(0.5, 0), New Point(0.5, 1))
                        BorderSponsorImageWrapper.BorderThickness = New Thickness(0, 1, 0, 0)
                        BorderSponsorImageWrapper.Background.Opacity = 0.85
                    Else
                        BorderSponsorImageWrapper.Background = New LinearGradientBrush(Controller.GetThemeColourStart, Controller.GetThemeColourStart, New Point(0.5, 0), New Point(0.5, 1))
                        BorderSponsorImageWrapper.BorderBrush = New SolidColorBrush(Controller.GetThemeColourEnd)
                        BorderSponsorImageWrapper.BorderThickness = New Thickness(0, 5, 0, 0)
                        BorderSponsorImageWrapper.Background.Opacity = 0.97
                    End If
                End If

                If Controller.Preferences.HeaderImage = "Sponsor" And Not Controller.IsTrialLicence() Then
                End If

                ' Select Case takes the first matching branch. Exactly two images therefore go to
                ' Case 2, and Case Is >= 2 handles only three or more.
                Select Case SponsorImageLocationList(ScheduleIndex).Count

                    Case 0

                    Case 1
                        ' With a single image, every round gets that same image, and
                        ' UpdateSponsorImages leaves any further slots unchanged.
                        For i = 0 To Votes.GetTotalRounds() - 1
                            Dim TempImages As List(Of String) = New List(Of String)
                            TempImages.Add(SponsorImages(0))
                            SponsorImageArray.Add(TempImages)
                        Next
                    Case 2
                        For i = 0 To Votes.GetTotalRounds() - 1
                            Dim TempImages As List(Of String) = New List(Of String)
                            TempImages.Add(SponsorImages(0))
                            TempImages.Add(SponsorImages(1))
                            SponsorImageArray.Add(TempImages)
                        Next
                    ' Each round takes as many images as there are sponsor slots (header plus one
                    ' or two bottom slots) from the front of the queue, and refills the queue from
                    ' CurrentImageList when it empties. This rotates the sponsors across rounds.
                    ' Example: with images A, B, C and two slots, round 1 gets A,B, round 2 gets
                    ' C,A, round 3 gets B,C, and round 4 gets A,B.
                    Case Is >= 2
                        For i = 0 To Votes.GetTotalRounds() - 1

                            Dim TempImages As List(Of String) = New List(Of String)

                            Dim NumberOfSponsorImages = 0
                            If Controller.Preferences.HeaderImage.Contains("Sponsor") Then
                                NumberOfSponsorImages += 1
                            End If
                            If Controller.Preferences.BottomImage.Contains("Sponsor") Then
                                If Controller.Preferences.BottomImage.Contains("Logo") Then
                                    NumberOfSponsorImages += 1
                                Else
                                    NumberOfSponsorImages += 2
                                End If
                            End If

                            For j = 0 To NumberOfSponsorImages - 1
                                If SponsorImages.Count > 0 Then
                                    TempImages.Add(SponsorImages(0))
                                    SponsorImages.RemoveAt(0)
                                Else
                                    SponsorImages.AddRange(CurrentImageList)
                                    TempImages.Add(SponsorImages(0))
                                    SponsorImages.RemoveAt(0)
                                End If
                            Next
                            SponsorImageArray.Add(TempImages)
                        Next
                End Select

                ' Shows the current round's sponsors straight away, instead of waiting for the
                ' next round change.
                UpdateSponsorImages()
            Else
                BorderSponsorImageWrapper.Visibility = Visibility.Hidden
            End If

        Catch ex As Exception
            Controller.LogEvent("VoteCount - InitialiseSponsorImages", ex.Message)
            MessageBox.Show("Error: " & ex.Message, "Error Loading Sponsor Images")
        End Try
    End Sub

    ''' <summary>
    ''' Maps each file name without its extension to the full path, so lookups use the bare name.
    ''' Files sharing a name in different folders or with different extensions map to the same key.
    ''' The list is cleared first so that reinitialising does not meet keys left from before.
    ''' </summary>
    Public Sub InitialisePlayerImages()
        PlayerImageList.Clear()
        For Each playerimage In PlayerImageLocationList(ScheduleIndex)
            PlayerImageList.Add(Path.GetFileNameWithoutExtension(playerimage), playerimage)
        Next
    End Sub

    ''' <summary>
    ''' Same file-name-to-path mapping as InitialisePlayerImages, applied to the club logos of the
    ''' current schedule.
    ''' </summary>
    Public Sub InitialiseClubLogoImages()
        ClubLogoImageList.Clear()
        For Each logoimage In ClubLogoImageLocationList(ScheduleIndex)
            ClubLogoImageList.Add(Path.GetFileNameWithoutExtension(logoimage), logoimage)
        Next
    End Sub

    ''' <summary>
    ''' Shuffles only when the preference is set, and replaces the schedule's list, so
    ''' UpdateBackgroundImage then cycles through the shuffled order.
    ''' </summary>
    Public Sub InitialiseBackgroundImage()
        If Controller.Preferences.RandomImageOrderBackground Then
            BackgroundImageLocationList(ScheduleIndex) = RandomiseArray(BackgroundImageLocationList(ScheduleIndex), -1)
        End If
    End Sub

    ''' <summary>
    ''' Each call shows one background and moves CurrentBackgroundIndex on, wrapping at the end.
    ''' Example: with three images the index goes 0, 1, 2, 0. With one image, index 0 is always
    ''' used. With an empty list, no background is assigned. The value 1500 is passed as the Height
    ''' argument, compared with 300 for the header and sponsor images.
    ''' </summary>
    Public Sub UpdateBackgroundImage()
        Try
            If BackgroundImageLocationList(ScheduleIndex).Count = 1 Then
                GridWrapper.Background = ConvertImageURLToImageBrush(BackgroundImageLocationList(ScheduleIndex)(0), 1500)
                ' The opacity is applied to the brush itself, so only the picture fades and the
                ' grid's content does not.
                GridWrapper.Background.Opacity = Controller.Preferences.BackgroundOpacity
            ElseIf BackgroundImageLocationList(ScheduleIndex).Count > 1 Then
                GridWrapper.Background = ConvertImageURLToImageBrush(BackgroundImageLocationList(ScheduleIndex)(CurrentBackgroundIndex), 1500)
                GridWrapper.Background.Opacity = Controller.Preferences.BackgroundOpacity
            End If

            If BackgroundImageLocationList(ScheduleIndex).Count - 1 = CurrentBackgroundIndex Then
                CurrentBackgroundIndex = 0
            Else
                CurrentBackgroundIndex += 1
            End If
        Catch ex As Exception
            Controller.LogEvent("VoteCount - UpdateBackgroundImages", ex.Message)
            MessageBox.Show("Error: " & ex.Message, "Error Loading Background Images")
        End Try
    End Sub

    ''' <summary>
    ''' Only the first logo of the schedule is used. The header shows it only when HeaderImage is
    ''' exactly "Logo" and the demo mode is off. The bottom slot ImageSponsor1 shows it whenever
    ''' BottomImage contains "Logo".
    ''' </summary>
    Public Sub InitialiseLogoImages()
        Try
            If LogoImageLocationList(ScheduleIndex).Count > 0 Then
                If Controller.Preferences.HeaderImage = "Logo" And Not Controller.IsDemoMode Then
                    If IO.File.Exists(LogoImageLocationList(ScheduleIndex)(0)) Then
                        ImageHeader.Visibility = Visibility.Visible
                        ImageHeader.Source = ConvertImageURLToImage(LogoImageLocationList(ScheduleIndex)(0), 300)
                    End If
                End If
                If Controller.Preferences.BottomImage.Contains("Logo") Then
                    ' The wrapper is made visible before the file check, so it shows even if the
                    ' logo file is missing.
                    BorderSponsorImageWrapper.Visibility = Visibility.Visible
                    If IO.File.Exists(LogoImageLocationList(ScheduleIndex)(0)) Then
                        Dim GradientBrush As LinearGradientBrush = New LinearGradientBrush
                        If Controller.Preferences.UseGradient Then
                            ' This assigns the same wrapper background that
                            ' InitialiseSponsorImages sets. Whichever of the two runs last decides
                            ' the final styling, and here opacity is 0.8 in both branches.
                            BorderSponsorImageWrapper.Background = New LinearGradientBrush(Controller.GetThemeColourEnd(), Controller.GetThemeColourStart, New Point(0.5, 0), New Point(0.5, 1))
                            BorderSponsorImageWrapper.BorderThickness = New Thickness(0, 1, 0, 0)
                        Else
                            BorderSponsorImageWrapper.Background = New LinearGradientBrush(Controller.GetThemeColourStart, Controller.GetThemeColourStart, New Point(0.5, 0), New Point(0.5, 1))
                            BorderSponsorImageWrapper.BorderBrush = New SolidColorBrush(Controller.GetThemeColourEnd)
                            BorderSponsorImageWrapper.BorderThickness = New Thickness(0, 5, 0, 0)
                        End If
                        BorderSponsorImageWrapper.Background.Opacity = 0.8
                        ImageSponsor1.Source = ConvertImageURLToImage(LogoImageLocationList(ScheduleIndex)(0), 300)
                    End If
                End If
            End If

        Catch ex As Exception
            Controller.LogEvent("VoteCount - InitialiseLogoImages", ex.Message)
            MessageBox.Show("Error: " & ex.Message, "Error Loading Logo Images")
        End Try
    End Sub

    ''' <summary>
    ''' Resets the player name lookup and the per-round sponsor lists, and blanks the three image
    ''' slots, so InitialiseSponsorImages can rebuild from index 0.
    ''' </summary>
    Private Sub ClearImages()
        PlayerImageList.Clear()
        SponsorImageArray.Clear()
        ImageHeader.Source = Nothing
        ImageSponsor1.Source = Nothing
        ImageSponsor2.Source = Nothing
    End Sub


    ''' <summary>
    ''' UniformToFill keeps the picture's aspect ratio and crops whatever overflows, so the
    ''' background always covers the whole grid.
    ''' </summary>
    Private Function ConvertImageURLToImageBrush(ImageURL As String, Optional Height As Integer = 0) As ImageBrush
        Dim Bitmap As BitmapImage = Controller.LoadImageIntoCache(ImageURL, Height)
        Dim Brush As New ImageBrush()
        Brush.Stretch = Stretch.UniformToFill
        Brush.ImageSource = Bitmap
        Return Brush
    End Function

    ''' <summary>
    ''' The function has no As clause, so it returns Object, and its callers assign the BitmapImage
    ''' to Image.Source through late binding.
    ''' </summary>
    Private Function ConvertImageURLToImage(ImageURL As String, Optional Height As Integer = 0)

        Dim Bitmap As BitmapImage = Controller.LoadImageIntoCache(ImageURL, Height)

        Return Bitmap
    End Function

#End Region

#Region "Events"

    ''' <summary>
    ''' Clicking makes the round box focusable again. It is set back to non-focusable when Enter
    ''' moves focus to ButtonContinuePresentation.
    ''' </summary>
    Private Sub TextBoxRound_MouseLeftButtonUp(sender As Object, e As MouseButtonEventArgs) Handles TextBoxRound.MouseLeftButtonUp
        TextBoxRound.Focusable = True
        TextBoxRound.Focus()
    End Sub

    ''' <summary>
    ''' sender is late-bound, so its Text is read and converted at run time. A round with votes is
    ''' loaded from match 0, with the navigation buttons limited at the first and last rounds. A
    ''' numeric round without votes clears the view, but still allows round stepping when it lies
    ''' between 1 and GetTotalRounds. Example: "3" of 5 rounds with no votes shows "No Matches In
    ''' Selected Round", with both round buttons enabled.
    ''' </summary>
    Private Sub TextBoxRound_TextChanged(sender As Object, e As EventArgs) Handles TextBoxRound.TextChanged
        Try
            If IsNumeric(sender.Text) Then
                ' AndAlso makes sure AllVotesByRound is indexed only for a round listed in
                ' RoundNames.
                If RoundNames.Contains(sender.Text) AndAlso AllVotesByRound(sender.Text).Count > 0 Then
                    Dim RoundNumber As Integer = sender.Text
                    CurrentRound = RoundNumber
                    CurrentMatch = 0
                    RoundVotes = AllVotesByRound(CurrentRound)
                    ClearVoteNames()
                    UpdateLeaderboard(False)
                    LoadCurrentMatchVotes()
                    ButtonContinuePresentation.IsEnabled = True
                    ButtonNextRound.IsEnabled = True
                    ButtonPreviousRound.IsEnabled = True

                    If CurrentRound >= Votes.GetTotalRounds() Then
                        ButtonNextRound.IsEnabled = False
                    End If
                    If CurrentRound <= 1 Then
                        ButtonPreviousRound.IsEnabled = False
                    End If
                    ButtonNextMatch.IsEnabled = True
                    ' A freshly loaded round starts at match 0, so there is no previous match to
                    ' step back to.
                    ButtonPreviousMatch.IsEnabled = False
                Else
                    ClearVoteNames()
                    RoundVotes = New Dictionary(Of String, Dictionary(Of String, Double))
                    CurrentRound = sender.Text
                    LoadCurrentMatchVotes()
                    TextBlockMatchName.Text = "No Matches In Selected Round"
                    ButtonNextMatch.IsEnabled = False
                    ButtonPreviousMatch.IsEnabled = False
                    ButtonNextRound.IsEnabled = False
                    ButtonPreviousRound.IsEnabled = False
                    ButtonContinuePresentation.IsEnabled = False

                    If sender.Text > 0 And sender.Text <= Votes.GetTotalRounds() Then
                        ButtonPreviousRound.IsEnabled = True
                        ButtonNextRound.IsEnabled = True
                        ButtonContinuePresentation.IsEnabled = True
                    End If
                End If
            Else
                ' An empty box disables everything quietly, so clearing the box while typing does
                ' not flash "Not Valid Round".
                If String.IsNullOrWhiteSpace(TextBoxRound.Text) Then
                    ButtonNextMatch.IsEnabled = False
                    ButtonPreviousMatch.IsEnabled = False
                    ButtonNextRound.IsEnabled = False
                    ButtonPreviousRound.IsEnabled = False
                    ButtonContinuePresentation.IsEnabled = False
                Else
                    ClearVoteNames()
                    TextBlockMatchName.Text = "Not Valid Round"
                    ButtonNextMatch.IsEnabled = False
                    ButtonPreviousMatch.IsEnabled = False
                    ButtonNextRound.IsEnabled = False
                    ButtonPreviousRound.IsEnabled = False
                    ButtonContinuePresentation.IsEnabled = False
                End If
            End If
        Catch ex As Exception
            Controller.LogEvent("VoteCount - RoundTextBoxChanged", ex.Message)
            MessageBox.Show("Error: " & ex.Message, "Error")
        End Try
    End Sub

    ''' <summary>
    ''' Once the timer is stopped, TimerDisableKeyPress.IsEnabled reads False and Main_KeyDown
    ''' accepts navigation keys again.
    ''' </summary>
    Private Sub DisableKeyPress()
        TimerDisableKeyPress.Stop()
    End Sub

    ''' <summary>
    ''' Stopping the timer allows the leaderboard and final-results keys in Main_KeyDown again,
    ''' since both check that TimerPauseOnFinalResults is not enabled.
    ''' </summary>
    Private Sub PauseOnFinalResults()
        TimerPauseOnFinalResults.Stop()
    End Sub

    ''' <summary>
    ''' Stops every timer and the auto-run when the window closes, so none of them keep firing
    ''' against it.
    ''' </summary>
    Private Sub VoteCount_Closing(sender As Object, e As ComponentModel.CancelEventArgs) Handles Me.Closing
        Timer.Stop()
        DisableAutoRun()
        TimerDisableKeyPress.Stop()
        TimerHideCursor.Stop()
        TimerPauseOnFinalResults.Stop()
    End Sub

    ''' <summary>
    ''' This runs on KeyUp. The CalledBy flags let the handlers raised through RaiseEvent tell that
    ''' a key triggered them, and they are set back to the button origin at the end.
    ''' </summary>
    Private Sub Main_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyUp
        CalledByKeyPress = True
        CalledByButton = False
        CalledByAutoRun = False

        If e.Key = Key.Escape Then 'Exit
            Me.Close()
        End If
        ' And binds tighter than Or, so this reads as (Ctrl+F) or F11.
        If My.Computer.Keyboard.CtrlKeyDown And e.Key = Key.F Or e.Key = Key.F11 Then 'Fullscreen
            If IsFull Then
                SetFullScreen(False)
            Else
                SetFullScreen(True)
            End If
        End If

        ' L opens the full leaderboard unless a custom slide is showing, or the final-results
        ' screen shows no players and has no custom-slide override.
        If e.Key = Key.L And Not CustomSlideActive And Not (FinalResultsScreenActive And Controller.Preferences.FinalResultsPlayersToShow = 0 And FinalResultsCustomSlideOverride = False) Then
            ButtonFullLeaderboard.RaiseEvent(New RoutedEventArgs(System.Windows.Controls.Primitives.ButtonBase.ClickEvent))
        End If


        If e.Key = Key.B Then
            ToggleButtonVisibility("")
        End If

        ' Keys below this point work only while the debounce timer is stopped. Starting it at the
        ' end blocks further presses until DisableKeyPress stops it, whereas Escape, fullscreen, L
        ' and B above always work.
        If TimerDisableKeyPress.IsEnabled = False Then
            If Not FullLeaderboardActive And Not FinalResultsScreenActive Then
                If e.Key = Key.H Then 'Vote total
                    ToggleVoteTotalsVisibility("")
                End If
                'Navigation
                If (e.Key = Key.Return Or e.Key = Key.Space Or e.Key = Key.Next) And Not AutoRunActive Then 'Next Vote
                    If Not TextBoxRound.IsFocused Then
                        If ButtonContinuePresentation.IsEnabled Then
                            ButtonContinuePresentation.RaiseEvent(New RoutedEventArgs(System.Windows.Controls.Primitives.ButtonBase.ClickEvent))
                        End If
                    Else
                        ' When the round box has focus, Enter takes focus away from it, so later
                        ' arrow and space keys drive the presentation rather than the text.
                        TextBoxRound.Focusable = False
                        ButtonContinuePresentation.Focus()
                        ButtonContinuePresentation.RaiseEvent(New RoutedEventArgs(System.Windows.Controls.Primitives.ButtonBase.ClickEvent))
                    End If
                End If

                If e.Key = Key.Left Then 'Previous Match
                    ButtonPreviousMatch.RaiseEvent(New RoutedEventArgs(System.Windows.Controls.Primitives.ButtonBase.ClickEvent))
                End If
                If e.Key = Key.Right Then 'Next Match
                    ButtonNextMatch.RaiseEvent(New RoutedEventArgs(System.Windows.Controls.Primitives.ButtonBase.ClickEvent))
                End If
                If Not My.Computer.Keyboard.CtrlKeyDown And e.Key = Key.Down Then 'Previous Round
                    ButtonPreviousRound.RaiseEvent(New RoutedEventArgs(System.Windows.Controls.Primitives.ButtonBase.ClickEvent))
                End If
                If Not My.Computer.Keyboard.CtrlKeyDown And e.Key = Key.Up Then 'Next Round
                    ButtonNextRound.RaiseEvent(New RoutedEventArgs(System.Windows.Controls.Primitives.ButtonBase.ClickEvent))
                End If
                If My.Computer.Keyboard.CtrlKeyDown And e.Key = Key.R Then 'Select Round
                    TextBoxRound.Focusable = True
                    TextBoxRound.Focus()
                    TextBoxRound.SelectAll()
                End If

                If My.Computer.Keyboard.CtrlKeyDown And e.Key = Key.Up Then 'Next Vote Presentation
                    MoveToNextScheduledPresentation()
                End If
                If My.Computer.Keyboard.CtrlKeyDown And e.Key = Key.Down Then 'Previous Vote Presentation
                    MoveToPreviousScheduledPresentation()
                End If

                ' PageUp first rewinds the current match when any vote is showing. Otherwise it
                ' steps to the previous match, and at match 0 it steps to the previous round.
                If e.Key = Key.PageUp Then
                    If CurrentVoteVisible > 0 Then
                        ReloadCurrentMatch()
                    Else
                        If CurrentMatch > 0 Then
                            ButtonPreviousMatch.RaiseEvent(New RoutedEventArgs(System.Windows.Controls.Primitives.ButtonBase.ClickEvent))
                        Else
                            If CurrentRound > 0 Then
                                ButtonPreviousRound.RaiseEvent(New RoutedEventArgs(System.Windows.Controls.Primitives.ButtonBase.ClickEvent))
                            End If
                        End If
                    End If
                End If
            End If


            If CustomSlideActive Then 'Current Custom Slide
                If e.Key = Key.P Then 'Movie Play/Pause
                    If CurrentCustomSlideObject.VideoPlayerObject.IsLoaded Then
                        CurrentCustomSlideObject.VideoPlayerObject.PlayPauseMedia()
                    End If
                End If
            End If

            If FullLeaderboardActive And Not TimerPauseOnFinalResults.IsEnabled Then
                If e.Key = Key.Left Then 'Previous Leaderboard Page
                    FullLeaderboardContent.PreviousPage()
                End If
                If e.Key = Key.Right Then 'Next Leaderboard Page
                    FullLeaderboardContent.NextPage()
                End If
                If e.Key = Key.V Then 'Sort by Vote
                    FullLeaderboardContent.OrderByVotes()
                End If
                If e.Key = Key.C Then 'Sort by Club
                    FullLeaderboardContent.OrderByClub()
                End If
                If e.Key = Key.N Then 'Sort by Name
                    FullLeaderboardContent.OrderByName()
                End If
                If e.Key = Key.Return Or e.Key = Key.Space Or e.Key = Key.Next Then 'Continue Presentation
                    ButtonContinuePresentation.RaiseEvent(New RoutedEventArgs(System.Windows.Controls.Primitives.ButtonBase.ClickEvent))
                End If

            ElseIf FinalResultsScreenActive And Not TimerPauseOnFinalResults.IsEnabled Then
                If e.Key = Key.Return Or e.Key = Key.Space Or e.Key = Key.Next Then 'Continue Presentation
                    ButtonContinuePresentation.RaiseEvent(New RoutedEventArgs(System.Windows.Controls.Primitives.ButtonBase.ClickEvent))
                End If
            End If

            TimerDisableKeyPress.Start()
        End If

        If My.Computer.Keyboard.CtrlKeyDown And e.Key = Key.A Then 'Toggle autorun
            EnableAutoRun(True, False)
        ElseIf My.Computer.Keyboard.CtrlKeyDown And e.Key = Key.C Then 'Toggle autorun
            EnableAutoRun(True, True)
        ElseIf Not e.Key = Key.LeftCtrl And Not e.Key = Key.RightCtrl And Not e.Key = Key.B And Not e.Key = Key.H And AutoRunActive Then
            DisableAutoRun()
        End If

        CalledByKeyPress = False
        CalledByButton = True
    End Sub

    ''' <summary>
    ''' Each movement while the timer is running restarts the countdown, so HideCursor fires only
    ''' after the mouse has been still for a full timer interval.
    ''' </summary>
    Private Sub GridWrapper_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles WindowVoteCount.PreviewMouseMove
        If TimerHideCursor.IsEnabled = True Then
            TimerHideCursor.Stop()
            WindowVoteCount.Cursor = Cursors.Arrow
            TimerHideCursor.Start()
        Else
            TimerHideCursor.Start()
        End If
    End Sub

    Private Sub HideCursor()
        WindowVoteCount.Cursor = Cursors.None
        TimerHideCursor.Stop()
    End Sub

#End Region

    ''' <summary>
    ''' ColorConverter accepts hex codes and named colours and returns Object, which CType casts to
    ''' Color. Example: "#FF336699" gives alpha 255, red 51, green 102, blue 153.
    ''' </summary>
    Private Function ConvertHexCodeToColor(ByVal ColorCode As String) As Color
        Dim ConvertedColor = CType(ColorConverter.ConvertFromString(ColorCode), Color)
        Return ConvertedColor
    End Function

End Class
