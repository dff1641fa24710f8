' Builds and shows the images on the vote count window: sponsor images for each round, player and
' club logo lookups, a rotating background and the event logo. InitialiseSponsorImages fills
' SponsorImageArray so that index N holds the sponsor paths for round N, and UpdateSponsorImages
' reads the current round's entry into the header and bottom image slots. InitialiseLogoImages
' puts the logo into ImageSponsor1, so sponsors shift to ImageSponsor2 when the bottom preference
' holds both "Sponsor" and "Logo". The same partial class also handles round entry in
' TextBoxRound, keyboard shortcuts with a debounce timer, and hiding the idle mouse cursor.
Imports System.Windows.Controls.Primitives
Imports MigraDoc.DocumentObjectModel
Imports MigraDoc.Rendering
Imports PdfSharp
Imports System.IO
Imports System.Threading
Imports System.Windows.Threading
Imports System.ComponentModel

Partial Public Class VoteCount
    Inherits Window

    ''' <summary>
    ''' Copies the current round's sponsor paths into the image controls in a fixed slot order:
    ''' bottom slots first, then the header. CurrentImage is advanced even when a slot is left
    ''' empty, so the header always takes the path after the bottom slots. For example, with bottom
    ''' "Sponsor", header "Sponsor" and the round list [a,b,c], a goes to ImageSponsor1, b to
    ''' ImageSponsor2 and c to the header.
    ''' </summary>
    Private Sub UpdateSponsorImages()
        Try
            If RoundNames.Contains(CurrentRound.ToString) Then
                ' SponsorImageArray has a placeholder at index 0, so round N is read from index N.
                If SponsorImageArray.Count >= CurrentRound Then
                    Dim CurrentImage As Integer = 0
                    ' Without a logo, both bottom slots take sponsor images.
                    If Controller.Preferences.BottomImage.Contains("Sponsor") And Not Controller.Preferences.BottomImage.Contains("Logo") Then
                        If SponsorImageArray(CurrentRound).Count > 0 Then
                            If Not String.IsNullOrWhiteSpace(SponsorImageArray(CurrentRound)(CurrentImage)) Then ImageSponsor1.Source = ConvertImageURLToImage(SponsorImageArray(CurrentRound)(CurrentImage), 300)
                        End If
                        CurrentImage += 1
                        If SponsorImageArray(CurrentRound).Count > 1 Then
                            If Not String.IsNullOrWhiteSpace(SponsorImageArray(CurrentRound)(CurrentImage)) Then ImageSponsor2.Source = ConvertImageURLToImage(SponsorImageArray(CurrentRound)(CurrentImage), 300)
                        End If
                        CurrentImage += 1
                    ElseIf Controller.Preferences.BottomImage.Contains("Sponsor") And Controller.Preferences.BottomImage.Contains("Logo") Then
                        If SponsorImageArray(CurrentRound).Count > 0 Then
                            If Not String.IsNullOrWhiteSpace(SponsorImageArray(CurrentRound)(CurrentImage)) Then ImageSponsor2.Source = ConvertImageURLToImage(SponsorImageArray(CurrentRound)(CurrentImage), 300)
                        End If
                        CurrentImage += 1
                    End If
                    If Controller.Preferences.HeaderImage = "Sponsor" Then
                        ' The header is filled only if the round list has an entry at
                        ' CurrentImage. A single-image list can never reach the header when bottom
                        ' slots come first.
                        If SponsorImageArray(CurrentRound).Count >= CurrentImage + 1 Then
                            If Not String.IsNullOrWhiteSpace(SponsorImageArray(CurrentRound)(CurrentImage)) Then ImageHeader.Source = ConvertImageURLToImage(SponsorImageArray(CurrentRound)(CurrentImage), 300)
                        End If
                        CurrentImage += 1
                    End If
                End If
            End If

        Catch ex As Exception
            ' Logs the whole exception and shows nothing to the user, because this runs on every
            ' round change.
            Controller.LogEvent("VoteCount - UpdateSponsorImages", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Builds one sponsor list per round from the schedule's sponsor paths, styles the bottom bar,
    ''' and then shows the first set. SponsorImageArray must be empty before this runs, as after
    ''' ClearImages, or the placeholder and round lists are appended after stale entries.
    ''' </summary>
    Private Sub InitialiseSponsorImages()
        Try
            If SponsorImageLocationList(ScheduleIndex).Count >= 1 Then
                BorderSponsorImageWrapper.Visibility = Visibility.Visible
                ' Empty placeholder at index 0, so the round number can be used directly as the
                ' index.
                SponsorImageArray.Add(New List(Of String))
                Dim SponsorImageArrayTemp As List(Of String) = New List(Of String)
                Dim SponsorImageArrayTempRandomised As List(Of String) = New List(Of String)
                If Controller.Preferences.RandomImageOrderSponsor Then SponsorImageArrayTempRandomised = RandomiseArray(SponsorImageLocationList(ScheduleIndex), -1) Else SponsorImageArrayTempRandomised.AddRange(SponsorImageLocationList(ScheduleIndex))
                ' Keeps an untouched copy of the ordered list, used below to refill the working
                ' list once it runs out.
                SponsorImageArrayTemp.AddRange(SponsorImageArrayTempRandomised)

                If Controller.Preferences.BottomImage.Contains("Sponsor") Then

                    ' The gradient runs from the theme end colour to the start colour. Without a
                    ' gradient, a flat start colour is used with a 5-unit top border in the end
                    ' colour.
                    If Controller.Preferences.UseGradient Then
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

                If Controller.Preferences.HeaderImage = "Sponsor" And Not Controller.IsTrialLicence Then

                End If

                Select Case SponsorImageLocationList(ScheduleIndex).Count
                    Case 0

                    ' This case is never reached here, because the outer If needs at least one
                    ' path.
                    Case 1
                        ' With one image, every round gets that same image. UpdateSponsorImages
                        ' then fills only the first slot in the order.
                        For i As Integer = 0 To Votes.GetTotalRounds() - 1
                            Dim SponsorImage As New List(Of String)
                            SponsorImage.Add(SponsorImageArrayTempRandomised.Item(0))
                            SponsorImageArray.Add(SponsorImage)
                        Next
                    Case 2
                        ' With two images, every round gets both in the same order, whatever the
                        ' slot preferences are.
                        For i As Integer = 0 To Votes.GetTotalRounds() - 1
                            Dim SponsorImage As New List(Of String)
                            SponsorImage.Add(SponsorImageArrayTempRandomised.Item(0))
                            SponsorImage.Add(SponsorImageArrayTempRandomised.Item(1))
                            SponsorImageArray.Add(SponsorImage)
                        Next
                    ' Case 2 is matched first, so this branch handles three or more images.
                    Case Is >= 2
                        For i As Integer = 0 To Votes.GetTotalRounds() - 1
                            Dim SponsorImage As New List(Of String)

                            ' Counts the sponsor slots on screen. The header takes one, and the
                            ' bottom takes one beside a logo or two on its own. If no slot uses
                            ' sponsors, every round gets an empty list.
                            Dim PerScreen As Integer = 0
                            If Controller.Preferences.HeaderImage.Contains("Sponsor") Then PerScreen += 1
                            If Controller.Preferences.BottomImage.Contains("Sponsor") Then
                                If Controller.Preferences.BottomImage.Contains("Logo") Then
                                    PerScreen += 1
                                Else
                                    PerScreen += 2
                                End If
                            End If

                            ' Hands out images round-robin across rounds and refills from the copy
                            ' when the list runs dry. For example, with [a,b,c,d] and three slots,
                            ' round 1 gets a,b,c, round 2 gets d,a,b and round 3 gets c,d,a.
                            For u As Integer = 0 To PerScreen - 1
                                If SponsorImageArrayTempRandomised.Count > 0 Then
                                    SponsorImage.Add(SponsorImageArrayTempRandomised.Item(0))
                                    SponsorImageArrayTempRandomised.RemoveAt(0)
                                Else
                                    SponsorImageArrayTempRandomised.AddRange(SponsorImageArrayTemp)
                                    SponsorImage.Add(SponsorImageArrayTempRandomised.Item(0))
                                    SponsorImageArrayTempRandomised.RemoveAt(0)
                                End If
                            Next

                            SponsorImageArray.Add(SponsorImage)
                        Next
                End Select
                UpdateSponsorImages()
            Else
                ' With no sponsor paths, the bottom bar is hidden. InitialiseLogoImages can still
                ' make it visible for a logo.
                BorderSponsorImageWrapper.Visibility = Visibility.Hidden
            End If
        Catch ex As Exception
            Controller.LogEvent("VoteCount - InitialiseSponsorImages", ex.Message)
            MessageBox.Show("Error: " & ex.Message, "Error Loading Sponsor Images")
        End Try
    End Sub
    ''' <summary>
    ''' Maps player names to their image paths, using file names without the extension. Only players
    ''' who have votes are included, and only when at least one player-image display option is on.
    ''' Otherwise the map stays empty after the Clear.
    ''' </summary>
    Public Sub InitialisePlayerImages()
        PlayerImageList.Clear()
        If Controller.Preferences.PlayerImagesFinalResults Or Controller.Preferences.PlayerImagesLeaderboards Or Controller.Preferences.PlayerImagesMatchVotes Then
            For Each PlayerName As String In PlayerImageLocationList(ScheduleIndex)
                Dim PlayerImageName As String = Path.GetFileNameWithoutExtension(PlayerName)
                If Votes.GetAllPlayersWithVotes.Contains(PlayerImageName) Then
                    PlayerImageList.Add(PlayerImageName, PlayerName)
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Maps team names to club logo paths, using file names without the extension, for teams in the
    ''' vote data. No preference gates this, unlike player images.
    ''' </summary>
    Public Sub InitialiseClubLogoImages()
        ClubLogoImageList.Clear()
        For Each PlayerName As String In ClubLogoImageLocationList(ScheduleIndex)
            Dim PlayerImageName As String = Path.GetFileNameWithoutExtension(PlayerName)
            If Votes.GetAllTeams.Contains(PlayerImageName) Then ClubLogoImageList.Add(PlayerImageName, PlayerName)
        Next
    End Sub
    Public Sub InitialiseBackgroundImage()
        ' Shuffles the schedule's background list in place once, so the rotation in
        ' UpdateBackgroundImage follows the shuffled order.
        If Controller.Preferences.RandomImageOrderBackground Then BackgroundImageLocationList(ScheduleIndex) = RandomiseArray(BackgroundImageLocationList(ScheduleIndex), -1)
    End Sub
    ''' <summary>
    ''' Shows a background from the schedule's list and then advances the rotation index for the
    ''' next call.
    ''' </summary>
    Public Sub UpdateBackgroundImage()
        Try
            If BackgroundImageLocationList(ScheduleIndex).Count = 1 Then
                ' Loaded at height 1500, larger than the 300 used for header and sponsor images,
                ' because it fills the whole grid.
                GridWrapper.Background = ConvertImageURLToImageBrush(BackgroundImageLocationList(ScheduleIndex)(0), 1500)
                GridWrapper.Background.Opacity = Controller.Preferences.BackgroundOpacity
            ElseIf BackgroundImageLocationList(ScheduleIndex).Count > 1 Then
                GridWrapper.Background = ConvertImageURLToImageBrush(BackgroundImageLocationList(ScheduleIndex)(CurrentBackgroundIndex), 1500)
                GridWrapper.Background.Opacity = Controller.Preferences.BackgroundOpacity
            End If
            ' Wraps to 0 after the last image. With three images, index 2 is shown and the index
            ' becomes 0. With one image, the index stays 0.
            If BackgroundImageLocationList(ScheduleIndex).Count - 1 = CurrentBackgroundIndex Then CurrentBackgroundIndex = 0 Else CurrentBackgroundIndex += 1
        Catch ex As Exception
            Controller.LogEvent("VoteCount - UpdateBackgroundImages", ex.Message)
            MessageBox.Show("Error: " & ex.Message, "Error Loading Background Images")
        End Try
    End Sub
    ''' <summary>
    ''' Uses only the first logo path. The header logo also needs HeaderImage to equal "Logo"
    ''' exactly, no demo mode and the file to exist on disk.
    ''' </summary>
    Public Sub InitialiseLogoImages()
        Try
            If LogoImageLocationList(ScheduleIndex).Count > 0 Then

                'Logo on header
                If Controller.Preferences.HeaderImage = "Logo" And Not Controller.IsDemoMode Then
                    If File.Exists(LogoImageLocationList(ScheduleIndex)(0)) Then
                        ImageHeader.Visibility = Visibility.Visible
                        ImageHeader.Source = ConvertImageURLToImage(LogoImageLocationList(ScheduleIndex)(0), 300)
                    End If
                End If

                'Logo on Sponsor 
                If Controller.Preferences.BottomImage.Contains("Logo") Then
                    ' The bar is made visible even if the logo file is missing, but it is styled
                    ' and filled only when the file exists.
                    BorderSponsorImageWrapper.Visibility = Visibility.Visible
                    If File.Exists(LogoImageLocationList(ScheduleIndex)(0)) Then
                        Dim LogoBrush As New LinearGradientBrush
                        If Controller.Preferences.UseGradient Then
                            BorderSponsorImageWrapper.Background = New LinearGradientBrush(Controller.GetThemeColourEnd, Controller.GetThemeColourStart, New Point(0.5, 0), New Point(0.5, 1))
                            BorderSponsorImageWrapper.BorderThickness = New Thickness(0, 1, 0, 0)
                        Else
                            BorderSponsorImageWrapper.Background = New LinearGradientBrush(Controller.GetThemeColourStart, Controller.GetThemeColourStart, New Point(0.5, 0), New Point(0.5, 1))
                            BorderSponsorImageWrapper.BorderBrush = New SolidColorBrush(Controller.GetThemeColourEnd)
                            BorderSponsorImageWrapper.BorderThickness = New Thickness(0, 5, 0, 0)
                        End If
                        ' Sets opacity 0.8, while the sponsor setup uses 0.85 or 0.97. Whichever
                        ' of the two methods runs later decides the bar's look.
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
    ''' Empties the player map and the per-round sponsor lists and blanks the three image slots.
    ''' InitialiseSponsorImages must run again to rebuild the index-0 placeholder before
    ''' UpdateSponsorImages can find a round.
    ''' </summary>
    Private Sub ClearImages()
        PlayerImageList.Clear()
        SponsorImageArray.Clear()
        ImageHeader.Source = Nothing
        ImageSponsor1.Source = Nothing
        ImageSponsor2.Source = Nothing
    End Sub
    ''' <summary>
    ''' Gets the bitmap from the controller's cache at the requested height and wraps it in a brush.
    ''' UniformToFill covers the whole area and crops any overflow instead of leaving bars.
    ''' </summary>
    Private Function ConvertImageURLToImageBrush(ByVal ImageURL As String, Optional Height As Integer = 0) As ImageBrush
        Dim BitmapImageResult As BitmapImage = Controller.LoadImageIntoCache(ImageURL, Height)
        Dim BrushImageResult As New ImageBrush
        BrushImageResult.Stretch = Stretch.UniformToFill
        BrushImageResult.ImageSource = BitmapImageResult
        Return BrushImageResult
    End Function
    ''' <summary>
    ''' Returns the cached bitmap as Object so it can be assigned straight to an Image's Source.
    ''' </summary>
    Private Function ConvertImageURLToImage(ByVal ImageURL As String, Optional Height As Integer = 0) As Object
        Dim BitmapImageResult As BitmapImage = Controller.LoadImageIntoCache(ImageURL, Height)
        Return BitmapImageResult
    End Function

    Private Sub TextBoxRound_MouseLeftButtonUp(sender As Object, e As MouseButtonEventArgs) Handles TextBoxRound.MouseLeftButtonUp
        ' Focusable is turned off when Enter is pressed inside the box, so a click must turn it
        ' back on.
        TextBoxRound.Focusable = True
        TextBoxRound.Focus()
    End Sub
    ''' <summary>
    ''' Jumps the presentation to the typed round. Text is read late-bound from sender and converted
    ''' implicitly to the round number.
    ''' </summary>
    Private Sub TextBoxRound_TextChanged(sender As Object, e As EventArgs) Handles TextBoxRound.TextChanged
        Try
            If IsNumeric(sender.Text) Then
                ' A round counts as valid only if it is named and has at least one match in
                ' AllVotesByRound.
                If RoundNames.Contains(sender.Text) AndAlso AllVotesByRound(sender.Text).Count > 0 Then
                    Dim ThisRound As Integer = sender.Text
                    CurrentRound = ThisRound
                    ' Starts at the first match, so Previous Match is disabled and Next Match is
                    ' enabled below.
                    CurrentMatch = 0
                    RoundVotes = AllVotesByRound(CurrentRound)
                    ClearVoteNames()
                    UpdateLeaderboard(False)
                    LoadCurrentMatchVotes()
                    ButtonContinuePresentation.IsEnabled = True
                    ButtonNextRound.IsEnabled = True
                    ButtonPreviousRound.IsEnabled = True
                    ' At the last round Next Round is disabled, and at round 1 or below Previous
                    ' Round is disabled.
                    If CurrentRound >= Votes.GetTotalRounds Then ButtonNextRound.IsEnabled = False
                    If CurrentRound <= 1 Then ButtonPreviousRound.IsEnabled = False
                    ButtonNextMatch.IsEnabled = True
                    ButtonPreviousMatch.IsEnabled = False
                Else
                    ' A numeric round with no votes still becomes CurrentRound, with an empty vote
                    ' set, so the match view shows nothing.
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
                    ' Inside 1..GetTotalRounds the round buttons and Continue stay usable, so the
                    ' presenter can step past an empty round. For example, with 10 rounds, typing
                    ' 3 with no votes enables them, while typing 12 leaves all disabled.
                    If sender.Text > 0 And sender.Text <= Votes.GetTotalRounds Then
                        ButtonPreviousRound.IsEnabled = True
                        ButtonNextRound.IsEnabled = True
                        ButtonContinuePresentation.IsEnabled = True
                    End If
                End If
            Else
                ' Blank text only disables the navigation. Any other non-numeric text also clears
                ' the vote names and shows a message.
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
    ''' Stopping this timer ends the window in which Main_KeyDown ignores most keys.
    ''' </summary>
    Private Sub DisableKeyPress()
        TimerDisableKeyPress.Stop()
    End Sub
    ''' <summary>
    ''' Stopping this timer lets the leaderboard and final results keys in Main_KeyDown respond
    ''' again.
    ''' </summary>
    Private Sub PauseOnFinalResults()
        TimerPauseOnFinalResults.Stop()
    End Sub
    ''' <summary>
    ''' Stops every timer and auto-run, so no tick runs against the closing window.
    ''' </summary>
    Private Sub VoteCount_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        Timer.Stop()
        DisableAutoRun()
        TimerDisableKeyPress.Stop()
        TimerHideCursor.Stop()
        TimerPauseOnFinalResults.Stop()
    End Sub
    ''' <summary>
    ''' Handles KeyUp, despite the name. The three Called flags tell the button handlers this action
    ''' came from the keyboard, and they are reset at the end to the button default.
    ''' </summary>
    Private Sub Main_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyUp
        CalledByKeyPress = True
        CalledByButton = False
        CalledByAutoRun = False
        If e.Key = Key.Escape Then Me.Close()
        ' And binds tighter than Or, so this is Ctrl+F or F11 alone, either of which toggles full
        ' screen.
        If My.Computer.Keyboard.CtrlKeyDown And e.Key = Key.F Or e.Key = Key.F11 Then If IsFull Then SetFullScreen(False) Else SetFullScreen(True)
        If e.Key = Key.L Then
            If CustomSlideActive Then
                'Ignore if custom slide is active. 
            Else
                ' L does nothing on a final results screen that shows zero players, unless a
                ' custom slide overrides it.
                If FinalResultsScreenActive And Controller.Preferences.FinalResultsPlayersToShow = 0 And Not FinalResultsCustomSlideOverride Then

                Else
                    ButtonFullLeaderboard.RaiseEvent(New RoutedEventArgs(Primitives.ButtonBase.ClickEvent))
                End If
            End If
        End If
        ' B is handled outside the debounce, so button visibility can be toggled at any time.
        If e.Key = Key.B Then ToggleButtonVisibility("")
        ' While the debounce timer runs, the navigation keys below are ignored. Any key that gets
        ' through restarts the timer at the end.
        If Not TimerDisableKeyPress.IsEnabled Then
            If Not FullLeaderboardActive And Not FinalResultsScreenActive Then
                If e.Key = Key.H Then ToggleVoteTotalsVisibility("")
                ' Advancing by key is blocked during auto-run. If the round box has focus, focus
                ' is moved to Continue first, so Enter both leaves the box and advances.
                If (e.Key = Key.Enter Or e.Key = Key.Space Or e.Key = Key.Pagedown) And Not AutoRunActive Then
                    If Not TextBoxRound.IsFocused Then
                        If ButtonContinuePresentation.IsEnabled Then ButtonContinuePresentation.RaiseEvent(New RoutedEventArgs(ButtonBase.ClickEvent))
                    Else
                        TextBoxRound.Focusable = False
                        ButtonContinuePresentation.Focus()
                        ButtonContinuePresentation.RaiseEvent(New RoutedEventArgs(ButtonBase.ClickEvent))
                    End If
                End If
                ' Plain arrows step matches left and right and rounds down and up. Ctrl with Up or
                ' Down moves between scheduled presentations instead.
                If e.Key = Key.Left Then ButtonPreviousMatch.RaiseEvent(New RoutedEventArgs(ButtonBase.ClickEvent))
                If e.Key = Key.Right Then ButtonNextMatch.RaiseEvent(New RoutedEventArgs(ButtonBase.ClickEvent))
                If Not My.Computer.Keyboard.CtrlKeyDown And e.Key = Key.Down Then ButtonPreviousRound.RaiseEvent(New RoutedEventArgs(ButtonBase.ClickEvent))
                If Not My.Computer.Keyboard.CtrlKeyDown And e.Key = Key.Up Then ButtonNextRound.RaiseEvent(New RoutedEventArgs(ButtonBase.ClickEvent))


                If My.Computer.Keyboard.CtrlKeyDown And e.Key = Key.R Then
                    TextBoxRound.Focusable = True
                    TextBoxRound.Focus()
                    TextBoxRound.SelectAll()
                End If
                If My.Computer.Keyboard.CtrlKeyDown And e.Key = Key.Up Then MoveToNextScheduledPresentation()
                If My.Computer.Keyboard.CtrlKeyDown And e.Key = Key.Down Then MoveToPreviousScheduledPresentation()

                ' PageUp first rewinds the current match if any vote is showing. Otherwise it goes
                ' back one match, or one round when at the first match.
                If e.Key = Key.PageUp Then
                    If CurrentVoteVisible > 0 Then
                        ReloadCurrentMatch()
                    Else
                        If CurrentMatch > 0 Then
                            ButtonPreviousMatch.RaiseEvent(New RoutedEventArgs(ButtonBase.ClickEvent))
                        ElseIf CurrentRound > 0 Then
                            ButtonPreviousRound.RaiseEvent(New RoutedEventArgs(ButtonBase.ClickEvent))
                        End If
                    End If

                End If
            End If
            If CustomSlideActive Then
                If e.Key = Key.P Then
                    If CurrentCustomSlideObject.VideoPlayerObject.IsLoaded Then
                        CurrentCustomSlideObject.VideoPlayerObject.PlayPauseMedia()
                    End If
                End If
            End If
            ' The pause timer blocks paging and sorting for a while after final results are shown.
            If FullLeaderboardActive And Not TimerPauseOnFinalResults.IsEnabled Then
                If e.Key = Key.Left Then FullLeaderboardContent.PreviousPage()
                If e.Key = Key.Right Then FullLeaderboardContent.NextPage()
                If e.Key = Key.V Then FullLeaderboardContent.OrderByVotes()
                If e.Key = Key.C Then FullLeaderboardContent.OrderByClub()
                If e.Key = Key.N Then FullLeaderboardContent.OrderByName()
                If e.Key = Key.Enter Or e.Key = Key.Space Or e.Key = Key.Pagedown Then ButtonContinuePresentation.RaiseEvent(New RoutedEventArgs(ButtonBase.ClickEvent))
            ElseIf FinalResultsScreenActive And Not TimerPauseOnFinalResults.IsEnabled Then
                If e.Key = Key.Enter Or e.Key = Key.Space Or e.Key = Key.Pagedown Or e.Key = Key.Right Then ButtonContinuePresentation.RaiseEvent(New RoutedEventArgs(ButtonBase.ClickEvent))
                If e.Key = Key.Left Or e.Key = Key.PageUp Then FinalResultsScreenObject.LoadPreviousScreen()
            End If
            TimerDisableKeyPress.Start()
        End If
        ' Ctrl+A and Ctrl+C both start auto-run, with a different second argument. Any other key
        ' except Ctrl, B and H stops it, so toggling buttons or totals does not interrupt
        ' auto-run. C also sorts by club when the full leaderboard is open.
        If My.Computer.Keyboard.CtrlKeyDown And e.Key = Key.A Then
            EnableAutoRun(True, False)
        ElseIf My.Computer.Keyboard.CtrlKeyDown And e.Key = Key.C Then
            EnableAutoRun(True, True)
        Else
            If e.Key <> Key.LeftCtrl And e.Key <> Key.RightCtrl And e.Key <> Key.B And e.Key <> Key.H Then
                If AutoRunActive Then DisableAutoRun()
            End If
        End If
        CalledByKeyPress = False
        CalledByButton = True
    End Sub
    ''' <summary>
    ''' Each mouse move shows the arrow and restarts the hide timer, so the cursor disappears only
    ''' after the mouse has been idle for the timer's interval.
    ''' </summary>
    Private Sub GridWrapper_MouseMove(sender As Object, e As MouseEventArgs) Handles WindowVoteCount.PreviewMouseMove
        If TimerHideCursor.IsEnabled Then
            TimerHideCursor.Stop()
            WindowVoteCount.Cursor = Cursors.Arrow
            TimerHideCursor.Start()
        Else
            TimerHideCursor.Start()
        End If
    End Sub
    ''' <summary>
    ''' Hides the cursor over the window and stops the timer, so it does not fire again until the
    ''' mouse moves.
    ''' </summary>
    Private Sub HideCursor()
        WindowVoteCount.Cursor = Cursors.None
        TimerHideCursor.Stop()
    End Sub
End Class
