' Drives the images and keyboard and mouse input of the vote-count window. Sponsor images are
' planned once per presentation into one list per round, and each round change redraws the header
' and bottom sponsor slots from that plan. Background, logo, player and club-logo images are read
' from the lists held for the current ScheduleIndex. TextBoxRound, the key handler and the
' window's buttons share the round state: CurrentRound, CurrentMatch and RoundVotes. Timers
' debounce key presses, hold input on final results and hide an idle cursor, and they are all
' stopped when the window closes.
Imports System.IO
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Imaging

Partial Public Class VoteCountMultiViewbox
    Inherits Window

#Region "Image Functions"

    ''' <summary>
    ''' Fills the header and the two bottom sponsor slots for CurrentRound from SponsorImageArray,
    ''' which holds one location list per round. Entries are used in order: the bottom slots take
    ''' theirs first and the header takes the next one. For example, with BottomImage "Sponsor" and
    ''' HeaderImage "Sponsor", entry 0 goes to ImageSponsor1, entry 1 to ImageSponsor2 and entry 2
    ''' to ImageHeader. A slot whose entry is missing or blank keeps its previous image.
    ''' </summary>
    Private Sub UpdateSponsorImages()
        Try
            ' InitialiseSponsorImages places an empty list at index 0 before adding one list per
            ' round, so round N is at index N and round 0 is never shown.
            If RoundNames.Contains(CurrentRound.ToString) Then
                If SponsorImageArray.Count >= CurrentRound Then
                    Dim ImageCounter As Integer = 0

                    ' A sponsor-only bottom area uses both sponsor slots. Sponsor with Logo gives
                    ' ImageSponsor1 to the club logo set by InitialiseLogoImages, so the sponsor
                    ' goes in ImageSponsor2.
                    Dim ShowSponsorBackground As Boolean = Controller.Preferences().BottomImage.Contains("Sponsor") And
                            Not Controller.Preferences().BottomImage.Contains("Logo")

                    'If there is a sponsor in the bottom area, and it is the only thing showing
                    If ShowSponsorBackground Then
                        'Show Full Sponsor 1 Image
                        If SponsorImageArray(CurrentRound).Count > 0 Then
                            If Not String.IsNullOrWhiteSpace(SponsorImageArray(CurrentRound)(ImageCounter)) Then
                                ImageSponsor1.Source = ConvertImageURLToImage(SponsorImageArray(CurrentRound)(ImageCounter), 300)
                            End If
                        End If
                        ' The counter moves on even when no image was set, so the header always
                        ' reads the entry after the bottom slots.
                        ImageCounter += 1

                        'If there is a second Image, show the sponsor 2 image
                        If SponsorImageArray(CurrentRound).Count > 1 Then
                            If Not String.IsNullOrWhiteSpace(SponsorImageArray(CurrentRound)(ImageCounter)) Then
                                ImageSponsor2.Source = ConvertImageURLToImage(SponsorImageArray(CurrentRound)(ImageCounter), 300)
                            End If
                        End If
                        ImageCounter += 1

                        'If there is a sponsor and a logo in the bottom area
                    ElseIf Controller.Preferences().BottomImage.Contains("Sponsor") And Controller.Preferences().BottomImage.Contains("Logo") Then

                        'Show Sponsor image
                        If SponsorImageArray(CurrentRound).Count > 0 Then
                            If Not String.IsNullOrWhiteSpace(SponsorImageArray(CurrentRound)(ImageCounter)) Then
                                ImageSponsor2.Source = ConvertImageURLToImage(SponsorImageArray(CurrentRound)(ImageCounter), 300)
                            End If
                        End If
                        ImageCounter += 1

                    End If

                    'Show Header Sponsor Image
                    If Controller.Preferences().HeaderImage = "Sponsor" Then
                        ' This guards the smaller plans built for one or two locations. For
                        ' example, with a single location and a sponsor-only bottom area,
                        ' ImageCounter is 2 here and the list has 1 entry, so the header is left
                        ' alone.
                        If SponsorImageArray(CurrentRound).Count >= ImageCounter + 1 Then
                            If Not String.IsNullOrWhiteSpace(SponsorImageArray(CurrentRound)(ImageCounter)) Then
                                ImageHeader.Source = ConvertImageURLToImage(SponsorImageArray(CurrentRound)(ImageCounter), 300)
                            End If
                        End If
                        ImageCounter += 1
                    End If

                End If
            End If
        Catch ex As Exception
            Controller.LogEvent("VoteCount - UpdateSponsorImages", ex)
        End Try
    End Sub


    ''' <summary>
    ''' Builds SponsorImageArray for the whole presentation from the current schedule's sponsor
    ''' locations, styles the bottom wrapper, then draws the current round. If there are no sponsor
    ''' locations, the wrapper is hidden and nothing is planned.
    ''' </summary>
    Private Sub InitialiseSponsorImages()
        Try
            If SponsorImageLocationList(ScheduleIndex).Count >= 1 Then
                BorderSponsorImageWrapper.Visibility = Visibility.Visible

                ' This is the placeholder for index 0, so that later list indexes match the
                ' 1-based round numbers used by UpdateSponsorImages.
                SponsorImageArray.Add(New List(Of String))

                ' RandomNameList keeps the full starting order. RandomImageList is used up from
                ' the front and refilled from it.
                Dim RandomNameList As New List(Of String)
                Dim RandomImageList As New List(Of String)

                If Controller.Preferences().RandomImageOrderSponsor Then
                    'Get a random list of sponsor image locations
                    RandomImageList = RandomiseArray(SponsorImageLocationList(ScheduleIndex), -1)
                Else
                    RandomImageList.AddRange(SponsorImageLocationList(ScheduleIndex))
                End If

                'Add the random images to the names list as well.
                RandomNameList.AddRange(RandomImageList)


                'If there is a sponsor in the bottom corner, set up the gradient rectangle on the bottom corner
                If Controller.Preferences().BottomImage.Contains("Sponsor") Then
                    ' The gradient runs from the end colour at the top to the start colour at the
                    ' bottom with a thin top border. The flat style uses the start colour
                    ' throughout, with a 5-unit top border in the end colour.
                    If Controller.Preferences().UseGradient Then
                        BorderSponsorImageWrapper.Background = New LinearGradientBrush(Controller.GetThemeColourEnd, Controller.GetThemeColourStart, New Point(0.5, 0), New Point(0.5, 1))
                        BorderSponsorImageWrapper.BorderThickness = New Thickness(0, 1, 0, 0)
                        BorderSponsorImageWrapper.Background.Opacity = 0.85
                    Else
                        BorderSponsorImageWrapper.Background = New LinearGradientBrush(Controller.GetThemeColourStart, Controller.GetThemeColourStart, New Point(0.5, 0), New Point(0.5, 1))
                        BorderSponsorImageWrapper.BorderBrush = New SolidColorBrush(Controller.GetThemeColourEnd)
                        BorderSponsorImageWrapper.BorderThickness = New Thickness(0, 5, 0, 0)
                        BorderSponsorImageWrapper.Background.Opacity = 0.97
                    End If
                End If

                If Controller.Preferences().HeaderImage = "Sponsor" And Not Controller.IsTrialLicence() Then
                End If

                ' With one or two locations, every round gets the same list of one or two entries.
                ' Case 2 catches exactly two, so the later case handles three or more.
                Select Case SponsorImageLocationList(ScheduleIndex).Count

                    Case 0

                    Case 1
                        For i = 0 To Votes.GetTotalRounds - 1
                            Dim ImageLocations As New List(Of String)
                            ImageLocations.Add(RandomImageList(0))
                            SponsorImageArray.Add(ImageLocations)
                        Next

                    Case 2
                        For i = 0 To Votes.GetTotalRounds - 1
                            Dim ImageLocations As New List(Of String)
                            ImageLocations.Add(RandomImageList(0))
                            ImageLocations.Add(RandomImageList(1))
                            SponsorImageArray.Add(ImageLocations)
                        Next

                    ' Each round takes as many locations as there are sponsor slots: 1 for a
                    ' header sponsor, plus 1 for Sponsor with Logo or 2 for Sponsor alone. The
                    ' locations are taken round-robin. For example, with locations A, B, C and two
                    ' slots, round 1 gets A and B, round 2 gets C and then A after a refill, and
                    ' round 3 gets B and C.
                    Case Is >= 2

                        For i = 0 To Votes.GetTotalRounds - 1
                            Dim ImageLocations As New List(Of String)

                            Dim HowManyImages As Integer = 0

                            'Add one if we are going to want an image in the header
                            If Controller.Preferences().HeaderImage.Contains("Sponsor") Then
                                HowManyImages += 1
                            End If

                            If Controller.Preferences().BottomImage.Contains("Sponsor") Then
                                'This is the sponsor logo area
                                If Controller.Preferences().BottomImage.Contains("Logo") Then
                                    HowManyImages += 1
                                Else
                                    HowManyImages += 2
                                End If
                            End If

                            ' When no slot asks for a sponsor, HowManyImages is 0, so each round's
                            ' list stays empty and UpdateSponsorImages shows nothing.
                            For j = 0 To HowManyImages - 1

                                If RandomImageList.Count > 0 Then
                                    ImageLocations.Add(RandomImageList(0))
                                    RandomImageList.RemoveAt(0)
                                Else
                                    ' Refilling from the saved order lets the sequence continue
                                    ' past the end of the list, and slots in the same round can
                                    ' then get the same image.
                                    RandomImageList.AddRange(RandomNameList)
                                    ImageLocations.Add(RandomImageList(0))
                                    RandomImageList.RemoveAt(0)
                                End If
                            Next

                            'Add Images to List
                            SponsorImageArray.Add(ImageLocations)

                        Next


                    Case Else

                End Select


                ' Draws CurrentRound at once, using the plan built above.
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
    ''' Maps each player image's file name without extension to its full path, so images can be
    ''' looked up by name. Two files with the same base name map to the same key.
    ''' </summary>
    Public Sub InitialisePlayerImages()
        PlayerImageList.Clear()
        For Each ImageLocation In PlayerImageLocationList(ScheduleIndex)
            PlayerImageList.Add(Path.GetFileNameWithoutExtension(ImageLocation), ImageLocation)
        Next
    End Sub

    ''' <summary>
    ''' Builds the club logo lookup in the same way, keyed by file name without extension.
    ''' </summary>
    Public Sub InitialiseClubLogoImages()
        ClubLogoImageList.Clear()
        For Each ImageLocation In ClubLogoImageLocationList(ScheduleIndex)
            ClubLogoImageList.Add(Path.GetFileNameWithoutExtension(ImageLocation), ImageLocation)
        Next
    End Sub


    ''' <summary>
    ''' Replaces the schedule's background list in place, so later UpdateBackgroundImage calls walk
    ''' the shuffled order. It must therefore run before the first update.
    ''' </summary>
    Public Sub InitialiseBackgroundImage()
        If Controller.Preferences().RandomImageOrderBackground Then
            BackgroundImageLocationList(ScheduleIndex) = RandomiseArray(BackgroundImageLocationList(ScheduleIndex), -1)
        End If
    End Sub

    ''' <summary>
    ''' Shows the background at CurrentBackgroundIndex and then moves the index on cyclically. With
    ''' three images, successive calls show indexes 0, 1, 2, 0. With one image, index 0 is shown
    ''' every time and the index stays 0.
    ''' </summary>
    Public Sub UpdateBackgroundImage()
        Try
            If BackgroundImageLocationList(ScheduleIndex).Count = 1 Then
                ' A height of 1500 is passed to the image cache here, against 300 for header and
                ' sponsor images.
                GridWrapper.Background = ConvertImageURLToImageBrush(BackgroundImageLocationList(ScheduleIndex)(0), 1500)
                GridWrapper.Background.Opacity = Controller.Preferences().BackgroundOpacity
            ElseIf BackgroundImageLocationList(ScheduleIndex).Count > 1 Then
                GridWrapper.Background = ConvertImageURLToImageBrush(BackgroundImageLocationList(ScheduleIndex)(CurrentBackgroundIndex), 1500)
                GridWrapper.Background.Opacity = Controller.Preferences().BackgroundOpacity
            End If
            ' Wraps to 0 after the last entry, so each call advances the slideshow by one image.
            If (BackgroundImageLocationList(ScheduleIndex).Count - 1) = CurrentBackgroundIndex Then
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
    ''' Uses only the first logo location. It goes in the header when HeaderImage is exactly "Logo"
    ''' and demo mode is off, and in ImageSponsor1 when the bottom area includes "Logo". A missing
    ''' file leaves both slots unchanged.
    ''' </summary>
    Public Sub InitialiseLogoImages()
        Try
            If LogoImageLocationList(ScheduleIndex).Count > 0 Then
                'Set Header Image
                If Controller.Preferences().HeaderImage = "Logo" And Not Controller.IsDemoMode() Then
                    If File.Exists(LogoImageLocationList(ScheduleIndex)(0)) Then
                        ImageHeader.Visibility = Visibility.Visible
                        ImageHeader.Source = ConvertImageURLToImage(LogoImageLocationList(ScheduleIndex)(0), 300)
                    End If
                End If

                'Set Club Logo
                If Controller.Preferences().BottomImage.Contains("Logo") Then
                    BorderSponsorImageWrapper.Visibility = Visibility.Visible
                    If File.Exists(LogoImageLocationList(ScheduleIndex)(0)) Then
                        Dim DrawingBrush As New LinearGradientBrush
                        If Controller.Preferences().UseGradient Then
                            BorderSponsorImageWrapper.Background = New LinearGradientBrush(Controller.GetThemeColourEnd, Controller.GetThemeColourStart, New Point(0.5, 0), New Point(0.5, 1))
                            BorderSponsorImageWrapper.BorderThickness = New Thickness(0, 1, 0, 0)
                        Else
                            BorderSponsorImageWrapper.Background = New LinearGradientBrush(Controller.GetThemeColourStart, Controller.GetThemeColourStart, New Point(0.5, 0), New Point(0.5, 1))
                            BorderSponsorImageWrapper.BorderBrush = New SolidColorBrush(Controller.GetThemeColourEnd)
                            BorderSponsorImageWrapper.BorderThickness = New Thickness(0, 5, 0, 0)
                        End If

                        ' Set after either style branch, so the logo wrapper always ends at 0.8
                        ' opacity. This replaces any opacity set earlier on the wrapper's
                        ' background brush.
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
    ''' Empties the player lookup and the sponsor plan and blanks the three image slots. The club
    ''' logo lookup and the background are kept.
    ''' </summary>
    Private Sub ClearImages()
        PlayerImageList.Clear()
        SponsorImageArray.Clear()

        ImageHeader.Source = Nothing
        ImageSponsor1.Source = Nothing
        ImageSponsor2.Source = Nothing
    End Sub

    ''' <summary>
    ''' UniformToFill covers the whole target and crops the overflow instead of leaving bars. The
    ''' bitmap comes from the controller's cache.
    ''' </summary>
    Private Function ConvertImageURLToImageBrush(ByVal ImageURL As String, Optional ByVal Height As Integer = 0) As ImageBrush
        Dim ImageSource As BitmapImage = Controller.LoadImageIntoCache(ImageURL, Height)
        Dim TextureBrush As New ImageBrush()
        TextureBrush.Stretch = Stretch.UniformToFill
        TextureBrush.ImageSource = ImageSource
        Return TextureBrush
    End Function

    ''' <summary>
    ''' No return type is declared, so the cached BitmapImage is returned as Object and converted
    ''' when assigned to an Image's Source.
    ''' </summary>
    Private Function ConvertImageURLToImage(ByVal ImageURL As String, Optional ByVal Height As Integer = 0)
        Dim ImageSource As BitmapImage = Controller.LoadImageIntoCache(ImageURL, Height)
        Return ImageSource
    End Function


#End Region

    ''' <summary>
    ''' The Enter handling in Main_KeyDown makes the round box unfocusable so that keys stop going
    ''' into it. Clicking the box makes it focusable again before focusing it.
    ''' </summary>
    Private Sub TextBoxRound_MouseLeftButtonUp(ByVal sender As Object, ByVal e As Input.MouseButtonEventArgs) Handles TextBoxRound.MouseLeftButtonUp
        TextBoxRound.Focusable = True
        TextBoxRound.Focus()
    End Sub

    ''' <summary>
    ''' sender is late-bound, so .Text is resolved at run time. A numeric round with votes resets to
    ''' its first match and enables navigation within limits. For example, with 5 rounds, entering 5
    ''' disables Next Round and entering 1 disables Previous Round.
    ''' </summary>
    Private Sub TextBoxRound_TextChanged(sender As Object, e As EventArgs) Handles TextBoxRound.TextChanged
        Try
            If IsNumeric(sender.Text) Then
                ' The round must be one of RoundNames and have at least one match in
                ' AllVotesByRound. Otherwise the else branch shows an empty round.
                If RoundNames.Contains(sender.Text) AndAlso AllVotesByRound(sender.Text).Count > 0 Then
                    Dim Round As Integer = sender.Text

                    CurrentRound = Round
                    CurrentMatch = 0
                    RoundVotes = AllVotesByRound(CurrentRound)
                    ClearVoteNames()
                    UpdateLeaderboard(False)
                    LoadCurrentMatchVotes()

                    ButtonContinuePresentation.IsEnabled = True

                    ButtonNextRound.IsEnabled = True
                    ButtonPreviousRound.IsEnabled = True

                    If CurrentRound >= Votes.GetTotalRounds() Then ButtonNextRound.IsEnabled = False
                    If CurrentRound <= 1 Then ButtonPreviousRound.IsEnabled = False

                    ButtonNextMatch.IsEnabled = True
                    ButtonPreviousMatch.IsEnabled = False

                Else

                    ' Numeric but without matches: CurrentRound is still set and RoundVotes is
                    ' emptied, so match loading finds nothing. Entering 3 of 5 rounds re-enables
                    ' round navigation and Continue, while entering 9 leaves them disabled.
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

                    If sender.Text > 0 And sender.Text <= Votes.GetTotalRounds Then
                        ButtonPreviousRound.IsEnabled = True
                        ButtonNextRound.IsEnabled = True
                        ButtonContinuePresentation.IsEnabled = True
                    End If

                End If
            Else
                ' An empty box disables navigation without clearing the displayed votes, so
                ' partial typing keeps what is on screen. Non-numeric text clears it and shows a
                ' message.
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
    ''' Stopping the timer ends the key lockout, because Main_KeyDown handles navigation keys only
    ''' while TimerDisableKeyPress is stopped.
    ''' </summary>
    Private Sub DisableKeyPress()
        'Used to Disable Key Press Action while automated countdown is running
        TimerDisableKeyPress.Stop()
    End Sub

    ''' <summary>
    ''' Once stopped, the full leaderboard and final results screens accept keys again.
    ''' </summary>
    Private Sub PauseOnFinalResults()
        TimerPauseOnFinalResults.Stop()
    End Sub

    ''' <summary>
    ''' Stops every timer and auto-run so that no tick touches the window after it closes.
    ''' </summary>
    Private Sub VoteCount_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        Timer.Stop()
        DisableAutoRun()
        TimerDisableKeyPress.Stop()
        TimerHideCursor.Stop()
        TimerPauseOnFinalResults.Stop()
    End Sub

    ''' <summary>
    ''' Runs on key release, not key press. The flags tell the button handlers raised below that a
    ''' key started them, and they are set back to the button defaults at the end.
    ''' </summary>
    Private Sub Main_KeyDown(ByVal sender As Object, ByVal e As Input.KeyEventArgs) Handles Me.KeyUp
        CalledByKeyPress = True
        CalledByButton = False
        CalledByAutoRun = False

        ' Close is requested, but the rest of the handler still runs for this key.
        If e.Key = Input.Key.Escape Then
            Me.Close()
        End If

        ' And binds tighter than Or, so this matches Ctrl+F, or F11 with or without Ctrl.
        If My.Computer.Keyboard.CtrlKeyDown And e.Key = Input.Key.F Or e.Key = Input.Key.F11 Then
            If IsFull Then
                SetFullScreen(False)
            Else
                SetFullScreen(True)
            End If
        End If

        ' L is ignored during custom slides, and on a final results screen that shows zero players
        ' unless the custom slide override is set.
        If e.Key = Input.Key.L And Not CustomSlideActive And Not (FinalResultsScreenActive And Controller.Preferences().FinalResultsPlayersToShow = 0 And Not FinalResultsCustomSlideOverride) Then
            ButtonFullLeaderboard.RaiseEvent(New RoutedEventArgs(Button.ClickEvent))
        End If

        If e.Key = Input.Key.B Then
            ToggleButtonVisibility("")
        End If

        ' Only keys below this point are debounced. Escape, fullscreen, L and B always act.
        If Not TimerDisableKeyPress.IsEnabled Then

            ' Arrows, H and Enter mean match and round navigation only on the normal vote screen.
            ' The leaderboard and final screens give them their own meanings further down.
            If Not FullLeaderboardActive And Not FinalResultsScreenActive Then
                If e.Key = Input.Key.H Then
                    ToggleVoteTotalsVisibility("")
                End If


                ' Key.Next is PageDown. If the round box has focus, it is made unfocusable and
                ' focus moves to Continue, so the key acts on the presentation and later keys are
                ' not typed into the box.
                If (e.Key = Input.Key.Enter Or e.Key = Input.Key.Space Or e.Key = Input.Key.Next) And Not AutoRunActive Then
                    If Not TextBoxRound.IsFocused Then
                        If ButtonContinuePresentation.IsEnabled Then
                            ButtonContinuePresentation.RaiseEvent(New RoutedEventArgs(Button.ClickEvent))
                        End If
                    Else
                        TextBoxRound.Focusable = False

                        ButtonContinuePresentation.Focus()
                        ButtonContinuePresentation.RaiseEvent(New RoutedEventArgs(Button.ClickEvent))
                    End If
                End If

                If e.Key = Input.Key.Left Then
                    ButtonPreviousMatch.RaiseEvent(New RoutedEventArgs(Button.ClickEvent))
                End If

                If e.Key = Input.Key.Right Then
                    ButtonNextMatch.RaiseEvent(New RoutedEventArgs(Button.ClickEvent))
                End If

                ' Up and Down without Ctrl step rounds. With Ctrl held they step scheduled
                ' presentations instead, below.
                If Not My.Computer.Keyboard.CtrlKeyDown And e.Key = Input.Key.Down Then
                    ButtonPreviousRound.RaiseEvent(New RoutedEventArgs(Button.ClickEvent))
                End If

                If Not My.Computer.Keyboard.CtrlKeyDown And e.Key = Input.Key.Up Then
                    ButtonNextRound.RaiseEvent(New RoutedEventArgs(Button.ClickEvent))
                End If

                If My.Computer.Keyboard.CtrlKeyDown And e.Key = Input.Key.R Then
                    TextBoxRound.Focusable = True
                    TextBoxRound.Focus()
                    TextBoxRound.SelectAll()
                End If

                If My.Computer.Keyboard.CtrlKeyDown And e.Key = Input.Key.Up Then
                    MoveToNextScheduledPresentation()
                End If

                If My.Computer.Keyboard.CtrlKeyDown And e.Key = Input.Key.Down Then
                    MoveToPreviousScheduledPresentation()
                End If

                ' If any vote of the current match has been revealed, PageUp restarts that match.
                ' Otherwise it goes back one match, or back one round when at the first match.
                If e.Key = Input.Key.PageUp Then
                    If CurrentVoteVisible > 0 Then
                        ReloadCurrentMatch()
                    Else
                        If CurrentMatch > 0 Then
                            ButtonPreviousMatch.RaiseEvent(New RoutedEventArgs(Button.ClickEvent))
                        ElseIf CurrentRound > 0 Then
                            ButtonPreviousRound.RaiseEvent(New RoutedEventArgs(Button.ClickEvent))
                        End If
                    End If
                End If
            End If

            ' Play or pause applies only when the custom slide's video player has loaded.
            If CustomSlideActive Then
                If e.Key = Input.Key.P Then
                    If CurrentCustomSlideObject.VideoPlayerObject.IsLoaded Then
                        CurrentCustomSlideObject.VideoPlayerObject.PlayPauseMedia()
                    End If
                End If
            End If

            If FullLeaderboardActive And Not TimerPauseOnFinalResults.IsEnabled() Then

                If e.Key = Input.Key.Left Then
                    'Paging Back
                    FullLeaderboardContent.PreviousPage()
                End If

                If e.Key = Input.Key.Right Then
                    'Paging Forward
                    FullLeaderboardContent.NextPage()
                End If

                If e.Key = Input.Key.V Then
                    FullLeaderboardContent.OrderByVotes()
                End If

                If e.Key = Input.Key.C Then
                    FullLeaderboardContent.OrderByClub()
                End If

                If e.Key = Input.Key.N Then
                    FullLeaderboardContent.OrderByName()
                End If

                If e.Key = Input.Key.Enter Or e.Key = Input.Key.Space Or e.Key = Input.Key.Next Then
                    ButtonContinuePresentation.RaiseEvent(New RoutedEventArgs(Button.ClickEvent))
                End If

            ElseIf FinalResultsScreenActive And Not TimerPauseOnFinalResults.IsEnabled Then

                If e.Key = Input.Key.Enter Or e.Key = Input.Key.Space Or e.Key = Input.Key.Next Then
                    ButtonContinuePresentation.RaiseEvent(New RoutedEventArgs(Button.ClickEvent))
                End If

            End If

            ' Any key that reaches here starts the lockout, whether or not it matched, until
            ' DisableKeyPress stops the timer.
            TimerDisableKeyPress.Start()
        End If


        ' Ctrl+A and Ctrl+C start auto-run with different second arguments. Any other key except
        ' Ctrl, B or H stops a running auto-run, so those keys can be used during it.
        If My.Computer.Keyboard.CtrlKeyDown And e.Key = Input.Key.A Then
            EnableAutoRun(True, False)
        ElseIf My.Computer.Keyboard.CtrlKeyDown And e.Key = Input.Key.C Then
            EnableAutoRun(True, True)
        ElseIf e.Key <> Input.Key.LeftCtrl And e.Key <> Input.Key.RightCtrl And e.Key <> Input.Key.B And e.Key <> Input.Key.H And AutoRunActive Then
            DisableAutoRun()


        End If

        CalledByKeyPress = False
        CalledByButton = True
    End Sub


    ''' <summary>
    ''' Handles the window's PreviewMouseMove, so movement over any child restarts the idle timer.
    ''' HideCursor runs when the timer completes.
    ''' </summary>
    Private Sub GridWrapper_MouseMove(ByVal sender As Object, ByVal e As Input.MouseEventArgs) Handles WindowVoteCount.PreviewMouseMove
        If TimerHideCursor.IsEnabled Then
            TimerHideCursor.Stop()
            WindowVoteCount.Cursor = System.Windows.Input.Cursors.Arrow
            TimerHideCursor.Start()
        Else
            TimerHideCursor.Start()
        End If
    End Sub

    ''' <summary>
    ''' Stopping the timer here means the next mouse move takes the else branch in
    ''' GridWrapper_MouseMove.
    ''' </summary>
    Private Sub HideCursor()
        WindowVoteCount.Cursor = System.Windows.Input.Cursors.None
        TimerHideCursor.Stop()
    End Sub

    ''' <summary>
    ''' Accepts any string ColorConverter understands, such as "#RRGGBB", "#AARRGGBB" or a named
    ''' colour, and throws on text it cannot parse.
    ''' </summary>
    Private Function ConvertHexCodeToColor(ByVal ColorCode As String) As Color
        Dim rtnColor As Color = ColorConverter.ConvertFromString(ColorCode)
        Return rtnColor
    End Function


End Class
