Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Imaging

''' <summary>
''' Each screen is either a custom slide or a leaderboard screen. LoadNextScreen and
''' LoadPreviousScreen move CurrentScreenIndex through TotalScreens. ContentHidden means the current
''' screen is loaded but not yet revealed.
''' </summary>
Public Class FinalResults
    Inherits UserControl

    ' Lists
    Private Leaderboard As New Dictionary(Of String, Double)
    Private Controller As New Controller
    Private NumToDisplay As Integer = 3
    Private FinalResultsCustomSlides As New List(Of Dictionary(Of String, String))

    ' Custom Slide Object
    Private CurrentCustomSlideObject As CustomSlideTemplate

    ' Trackers
    Public CustomSlideActive As Boolean = False
    Public ContentHidden As Boolean = False
    Dim VoteFileName As String = ""
    Dim PresentationName As String = ""
    Public TotalScreens As Integer = -1
    ''' <summary>
    ''' Stays -1 until the constructor sets it to 0.
    ''' </summary>
    Public CurrentScreenIndex As Integer = -1 ' Before reveal
    Public FinalResultsComplete As Boolean = False
    Private MultiScreenPlayerIndex As New List(Of Dictionary(Of String, Integer))


    ' Teams
    Private PlayerTeamList As New Dictionary(Of String, String)
    Private PlayerImageList As New Dictionary(Of String, String)
    Private ClubLogoImageList As New Dictionary(Of String, String)


    Public Sub New(Title As String, VoteFileName As String, FinalLeaderboard As Dictionary(Of String, Double), PlayerImages As Dictionary(Of String, String), PlayerTeams As Dictionary(Of String, String), ClubLogos As Dictionary(Of String, String), BackgroundImage As String)
        ' This call is required by the designer.
        InitializeComponent()
        PresentationName = Title
        Me.VoteFileName = VoteFileName
        TextBlockPresentionTitle.Text = PresentationName

        ' Add any initialization after the InitializeComponent() call.
        Colourise(BackgroundImage)

        Try
            Leaderboard = FinalLeaderboard
            PlayerImageList = PlayerImages
            ClubLogoImageList = ClubLogos
            PlayerTeamList = PlayerTeams

            ' Get custom slides
            FinalResultsCustomSlides.AddRange(Controller.DatabaseCustomSlides().GetCustomSlidesByVoteFileAndRoundPosition("Global", -1, -1, True))
            FinalResultsCustomSlides.AddRange(Controller.DatabaseCustomSlides().GetCustomSlidesByVoteFileAndRoundPosition(Me.VoteFileName, -1, -1, True))

            ' With custom slides, TotalScreens counts slides only and the leaderboard is not built
            ' here.
            If FinalResultsCustomSlides.Count > 0 Then
                ' Has custom slides, Load first or first unhidden
                TotalScreens = FinalResultsCustomSlides.Count
                CurrentScreenIndex = 0 ' Set Index to zero and not one as after loading, there not be further reveal - Just goto next screen. 
                CustomSlideActive = True
                LoadCustomSlide(CurrentScreenIndex)
            Else
                CurrentScreenIndex = 0  ' Set Index to zero and not one as after loading, there not be further reveal - Just goto next screen. 
                UpdateLeaderboard()
            End If
        Catch ex As Exception
            Controller.LogEvent("FinalResults - New", ex)
            MessageBox.Show("Error: " + ex.Message, "Error")
        End Try


    End Sub

    Private Sub UpdateLeaderboard()
        ' Check setting, if multiscreen calculate modulus for steps and show first 
        If Leaderboard.Count > 0 Then
            If Controller.Preferences().FinalResultsMultiScreen Then
                ' Set total screens to preference
                Dim total As Integer
                TotalScreens = (Controller.Preferences().FinalResultsPlayersToShow)

                ' ### DRAWS DETECTION #################################################################
                ' Players To show must have draws checked
                total = TotalScreens
                Dim IsDraw As Boolean = False
                ' Capped to the player count so the ElementAt calls below stay in range. All (0)
                ' shows every player.
                If total > Leaderboard.Count Or total < 1 Then
                    Console.WriteLine("Total Screens (" & total & ") greater then total players (" & Leaderboard.Count & "). Adjusting Total Screens to " & Leaderboard.Count)
                    TotalScreens = Leaderboard.Count
                    total = Leaderboard.Count
                End If

                ' Each adjacent equal pair within the first TotalScreens entries merges two
                ' placings onto one screen. Example: values 10, 8, 8, 5 with three to show. The 8
                ' = 8 pair lowers total from 3 to 2.
                For i As Integer = 1 To TotalScreens - 1
                    If Leaderboard.ElementAt(i - 1).Value = Leaderboard.ElementAt(i).Value Then
                        Console.WriteLine("Draw at position " & i & ". Lowering Total Screens")
                        total -= 1
                        IsDraw = True
                    End If
                Next

                ' Adjust Screens
                If IsDraw Then
                    Console.WriteLine("Adjusting Total Screens. Was " & TotalScreens & ", now " & total)
                    TotalScreens = total
                End If

                ' Builds one start/end range per screen, stretching end across a run of equal
                ' values. Continuing the example, the ranges are 0–0 (num 1) and 1–2 (num 2).
                Dim index As Integer = 0
                For i As Integer = 1 To TotalScreens
                    Dim x As New Dictionary(Of String, Integer)
                    x.Add("start", index)
                    If Leaderboard.Count - 1 >= index + 1 Then
                        ' When a run of equal values reaches the last entry, ElementAt(index + 1)
                        ' throws, and the catch leaves end at the last index.
                        Try
                            Do Until Leaderboard.ElementAt(index).Value <> Leaderboard.ElementAt(index + 1).Value
                                index += 1
                            Loop
                        Catch ex As Exception
                            Console.WriteLine("Out of range error when finding draws. Skipping.")
                        End Try
                    End If
                    x.Add("end", index)

                    ' work out the number of results on the screen 1 = single result. 2>= = equal results to show
                    x.Add("num", (x("end") - x("start")) + 1)

                    ' Add to array
                    MultiScreenPlayerIndex.Add(x)

                    index += 1
                    Console.WriteLine(x.Item("start") & " - " & x.Item("end") & " = " & x.Item("num") & " player/s")
                Next

                ' Reversed so the lowest placing shows first and the champion last.
                MultiScreenPlayerIndex.Reverse()

                ' Load First one
                CurrentScreenIndex = 0
                LoadMultiScreen(CurrentScreenIndex)
            Else
                ' Single screen. 
                ' Set Total Screens to 1 Number of screens
                TotalScreens = 1
                ' The single screen is both first and last, so it counts as complete at once; a
                ' hidden leaderboard still needs one reveal.
                FinalResultsComplete = True

                ' Leaderboard Qty - single screen
                LoadSingleScreen()
            End If
        Else
            ' No players exist. Set to zero. export controls for screeens > -1 

            TotalScreens = 1
            FinalResultsComplete = True
        End If
    End Sub

    Public Sub LoadNextScreen()
        ' Multiscreen, Single Screen, Custom Slides, no randomisation

        If CurrentScreenIndex < (TotalScreens - 1) Or ContentHidden = True Then
            If ContentHidden Then
                If CustomSlideActive Then CurrentCustomSlideObject.ShowSlide() Else ShowLeaderboard()
                If CurrentScreenIndex = TotalScreens - 1 Then FinalResultsComplete = True
                ContentHidden = False
            Else
                ' Go to next Screen 
                CurrentScreenIndex += 1

                If CustomSlideActive Then
                    LoadCustomSlide(CurrentScreenIndex)
                Else
                    ' Just go to the next screen. No multiscreen / Reveal process. Reveal is showing the LB
                    LoadMultiScreen(CurrentScreenIndex)

                End If

            End If

        Else
            ' Final Revealed compelted, show all (Screens > -1)
            ' Nothing left. Export controls screens > -1
        End If
    End Sub

    Public Sub LoadPreviousScreen()
        ' No multi or single screen handling. No randomisation or any screens reveal exist between multiscreens
        ' Load previous screen or single screen / LB without playing score ups (not a thing)

        ' First Screen, Go back to Custom Slide (or hide LB if required)
        ' If current screen is not 0, go back until hit zero
        If CurrentScreenIndex > 0 Then
            FinalResultsComplete = False

            ' LeaderBoard Back Location One - Hide LB if hidden at start of showing
            If (Controller.Preferences().FinalResultsTitleBeforeReveal And Not ContentHidden) And Not CustomSlideActive Then
                HideLeaderboard()
            Else
                ' If back in history, always go back to making sure visible
                CurrentScreenIndex -= 1
                If CustomSlideActive Then
                    LoadCustomSlide(CurrentScreenIndex)
                Else
                    LoadMultiScreen(CurrentScreenIndex)
                End If
            End If
        Else
            ' Current screen index is Zero
            If CustomSlideActive Then
                LoadCustomSlide(CurrentScreenIndex)
                ' Hide custom slide handled in the template
            Else
                ' LeaderBoard Back Location One - Hide LB if hidden at start of showing
                If (Controller.Preferences().FinalResultsTitleBeforeReveal And Not ContentHidden) Then
                    HideLeaderboard()
                    FinalResultsComplete = False
                End If
            End If
        End If
    End Sub

    Private Sub HideLeaderboard()
        DockPanelResults.Visibility = Visibility.Hidden
        FinalResultsComplete = False
        ContentHidden = True
    End Sub
    Private Sub ShowLeaderboard()
        DockPanelResults.Visibility = Visibility.Visible
        ContentHidden = False
    End Sub

    Private Sub LoadCustomSlide(ScreenIndex As Integer)
        ' Get Custom Slides Object
        ' Get Title, Fullscreen on off. 
        ' Get Title and load back button
        ' No Title, load title
        Dim SlideID As Integer = CInt(FinalResultsCustomSlides(ScreenIndex).Item("ID"))
        Dim slide As Dictionary(Of String, String) = Controller.DatabaseCustomSlides.GetCustomSlideBySlideID(SlideID, True)

        ' Show Title / Buttons
        If slide.Item("FullScreen") Then
            RowDefinitionPresentationTitle.Height = New GridLength(0)
            RowDefinitionButtons.Height = New GridLength(0)
        Else
            ' Not fullsceen
            ' TITLE.  If hide title go height zero, else 0.15 
            RowDefinitionButtons.Height = New GridLength(50)
            If slide.Item("HideTitle") Then
                RowDefinitionPresentationTitle.Height = New GridLength(0)
            Else
                RowDefinitionPresentationTitle.Height = New GridLength(0.15, GridUnitType.Star) ' 15% of the screen
            End If
        End If

        If slide.Item("Hidden") Then
            ' Custom slide starts hidden. 
            ContentHidden = True
        Else
            ' Custom slides start shown
            ContentHidden = False
        End If

        ' Add custom slide to grid
        CurrentCustomSlideObject = New CustomSlideTemplate(SlideID, False)
        ContentControlResults.Content = CurrentCustomSlideObject
        TextBlockPresentionTitle.Text = CurrentCustomSlideObject.GetSlideTitle()

        ' Set trackers to true
        CustomSlideActive = True

        ' A slide that starts hidden is not complete until it is revealed through LoadNextScreen.
        If CurrentScreenIndex = TotalScreens - 1 And Not ContentHidden Then
            FinalResultsComplete = True
        Else
            FinalResultsComplete = False
        End If
    End Sub

    Public Sub LoadMultiScreen(ScreenIndex As Integer)
        Try
            If ScreenIndex <= TotalScreens And ScreenIndex >= 0 Then
                CurrentScreenIndex = ScreenIndex
                ' Each placing screen starts hidden when the title should show before the reveal.
                If Controller.Preferences().FinalResultsTitleBeforeReveal Then
                    HideLeaderboard()
                Else
                    ShowLeaderboard()
                End If

                ' num picks the view: 1 shows one player, more shows the start-to-end range as
                ' equal players.
                NumToDisplay = MultiScreenPlayerIndex.Item(ScreenIndex).Item("num")
                If NumToDisplay = 1 Then
                    ShowSinglePlayer(MultiScreenPlayerIndex.Item(ScreenIndex).Item("start"))
                ElseIf NumToDisplay > 1 Then
                    ShowEqualPlayers(MultiScreenPlayerIndex.Item(ScreenIndex).Item("start"), MultiScreenPlayerIndex.Item(ScreenIndex).Item("end"))
                End If
            End If

            If CurrentScreenIndex = TotalScreens - 1 And Not ContentHidden Then
                FinalResultsComplete = True
            End If

        Catch ex As Exception
            ' Completion is still flagged on error so the last screen can finish.
            If CurrentScreenIndex = TotalScreens - 1 And Not ContentHidden Then
                FinalResultsComplete = True
            End If

            Controller.LogEvent("FinalResults - LoadMultiScreen", ex)
            MessageBox.Show("Error: " + ex.Message, "Error")
        End Try
    End Sub

    Private Sub LoadSingleScreen()
        Try
            If Controller.Preferences().FinalResultsTitleBeforeReveal Then
                HideLeaderboard()
            Else
                ShowLeaderboard()
            End If

            ' NumToDisplay sets how many players the single screen shows, widening when ties cross
            ' the preferred cut-off. Example with one to show and values 9, 9, 9, 4: the first
            ' equals the third but not the fourth, so three are shown.
            If Leaderboard.Count >= 4 Then
                Select Case Controller.preferences.FinalResultsPlayersToShow
                    Case 1
                        If (Leaderboard.ElementAt(0).Value <> Leaderboard.ElementAt(1).Value) Then
                            ' One player only
                            NumToDisplay = 1
                        ElseIf Leaderboard.ElementAt(0).Value = Leaderboard.ElementAt(3).Value Then
                            ' Draw
                            NumToDisplay = 5
                        ElseIf Leaderboard.ElementAt(0).Value = Leaderboard.ElementAt(2).Value Then
                            ' Draw
                            NumToDisplay = 3
                        Else
                            ' more players than top three, limited numbers allowed to view
                            NumToDisplay = 1
                        End If
                    Case 2
                        If (Leaderboard.ElementAt(1).Value <> Leaderboard.ElementAt(2).Value) Then
                            ' One player only
                            NumToDisplay = 2
                        ElseIf Leaderboard.ElementAt(1).Value = Leaderboard.ElementAt(3).Value Then
                            ' Draw
                            NumToDisplay = 5
                        ElseIf Leaderboard.ElementAt(1).Value = Leaderboard.ElementAt(2).Value Then
                            ' Draw
                            NumToDisplay = 3
                        Else
                            ' more players than top three, limited numbers allowed to view
                            NumToDisplay = 1
                        End If
                    Case 3
                        If (Leaderboard.ElementAt(2).Value <> Leaderboard.ElementAt(3).Value) Then
                            ' One player only
                            NumToDisplay = 3
                        Else
                            ' Draw
                            NumToDisplay = 5
                        End If
                    ' Any other preference value leaves NumToDisplay unchanged, which is 3 on
                    ' first load.
                    Case 5
                        ' More than five
                        NumToDisplay = 5
                End Select
            Else
                If Leaderboard.Count = 1 Then
                    NumToDisplay = 1
                Else
                    Select Case Controller.Preferences().FinalResultsPlayersToShow
                        Case 1
                            ' Single, or if first two equal, draw
                            If (Leaderboard.ElementAt(0).Value <> Leaderboard.ElementAt(1).Value) Then
                                ' One player only
                                NumToDisplay = 1
                            Else
                                ' Draw
                                NumToDisplay = 3
                            End If
                        Case 3
                            ' more than 4, only show 3. 
                            NumToDisplay = 3
                        Case 5
                            ' more than 4, only show 3. 
                            NumToDisplay = 3
                    End Select
                End If
            End If

            ' Show everything up to the number now. 
            Select Case NumToDisplay
                Case 1
                    ' Single Entry or Even play (If equal, go to showduals)
                    If Leaderboard.Count = 1 OrElse Leaderboard.ElementAt(0).Value <> Leaderboard.ElementAt(1).Value Then
                        ShowSinglePlayer(0)
                    Else
                        ShowEqualPlayers(0, 1)
                    End If
                Case 2
                    ' Two displayed. 
                    ShowDualPlayers(0, 1)
                Case 3
                    ' Top Three
                    ShowTop3()
                Case 5
                    ' Top Five
                    ShowTop5()

            End Select
        Catch ex As Exception
            Controller.LogEvent("FinalResults - LoadSingleScreen", ex)
            MessageBox.Show("Error: " + ex.Message, "Error")
        End Try
    End Sub
    Private Sub UpdatePresentationTitle(Optional LeaderboardIndex As Integer = -1)
        Dim f As String = ""
        If LeaderboardIndex > -1 Then
            ' Uses the whole 1-based position: 1 gives Champion, 2 Runner-Up; others take the suffix of
            ' their last digit ("3rd", "21st", "22nd place"), and 11 to 13 take "th" ("11th place").
            Dim str As String = LeaderboardIndex.ToString
            Dim last As String = If((LeaderboardIndex Mod 100) \ 10 = 1, "", str.Substring(str.Length - 1))
            If str = "1" Then
                f = "Champion"
            ElseIf str = "2" Then
                f = "Runner-Up"
            ElseIf last = "1" Then
                f = LeaderboardIndex & "st place"
            ElseIf last = "2" Then
                f = LeaderboardIndex & "nd place"
            ElseIf last = "3" Then
                f = LeaderboardIndex & "rd place"
            Else
                f = LeaderboardIndex & "th place"
            End If
            TextBlockPresentionTitle.Text = PresentationName & " | " & f
        Else
            TextBlockPresentionTitle.Text = PresentationName & " | Results"
        End If
    End Sub

    ' ###############################################################
    ' Single Screen results
    ' ###############################################################
    Private Sub ShowSinglePlayer(LeaderboardIndex As Integer)
        ' The title takes the 1-based position, so index 0 shows Champion.
        UpdatePresentationTitle(LeaderboardIndex + 1)
        Dim [single] As New FinalResultsSinglePlayer(Leaderboard, PlayerTeamList, ClubLogoImageList, PlayerImageList)
        [single].LoadLeaderboard(LeaderboardIndex)
        ContentControlResults.Content = [single]
    End Sub
    Private Sub ShowEqualPlayers(LeaderboardIndexStart As Integer, LeaderboardIndexEnd As Integer)
        UpdatePresentationTitle(LeaderboardIndexStart + 1)
        Dim [single] As New FinalResultsSinglePlayer(Leaderboard, PlayerTeamList, ClubLogoImageList, PlayerImageList)
        [single].LoadLeaderboard(LeaderboardIndexStart, LeaderboardIndexEnd)
        ContentControlResults.Content = [single]
    End Sub

    Private Sub ShowDualPlayers(LeaderboardIndexStart As Integer, LeaderboardIndexEnd As Integer)
        ' Dual, top-three and top-five screens keep the generic Results title.
        UpdatePresentationTitle()
        Dim two As New FinalResultsSinglePlayer(Leaderboard, PlayerTeamList, ClubLogoImageList, PlayerImageList)
        two.LoadLeaderboard(LeaderboardIndexStart, LeaderboardIndexEnd)
        ContentControlResults.Content = two
    End Sub

    Private Sub ShowTop3()
        UpdatePresentationTitle()
        Dim three As New FInalResultsTop3or5(Leaderboard, PlayerTeamList, ClubLogoImageList, PlayerImageList)
        three.LoadLeaderboard(3)
        ContentControlResults.Content = three
    End Sub


    Private Sub ShowTop5()
        UpdatePresentationTitle()
        Dim five As New FInalResultsTop3or5(Leaderboard, PlayerTeamList, ClubLogoImageList, PlayerImageList)
        five.LoadLeaderboard(5)
        ContentControlResults.Content = five
    End Sub
    Private Sub Colourise(BackgroundImage As String)
        ' Presentation Title
        TextBlockPresentionTitle.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.preferences.TextColour))
        TextBlockPresentionTitle.FontFamily = New FontFamily(Controller.Preferences().FontHeadings)

        ' Set background
        ' background image
        If Not String.IsNullOrWhiteSpace(BackgroundImage) And File.Exists(BackgroundImage) And Controller.Preferences().FinalResultsShowBackgroundImage Then
            Dim src As BitmapImage = Controller.LoadImageIntoCache(BackgroundImage, 1500)
            Dim bg As New ImageBrush With {
                .Stretch = Stretch.UniformToFill,
                .ImageSource = src
            }
            Me.Background = bg

            If Controller.preferences.UseGradient Then
            Else

            End If
        Else
            ' Background gradient

            If Controller.preferences.UseGradient Then
                ' The gradient runs top to bottom from the end colour to the start colour.
                GridFinalResultsWrapper.Background = New LinearGradientBrush(Controller.GetThemeColourEnd(), Controller.GetThemeColourStart(), New Point(0.5, 0), New Point(0.5, 1))
                If Controller.preferences.OpacityOnSlideBackgrounds Then
                    GridFinalResultsWrapper.Background.Opacity = Controller.preferences.BackgroundOpacity
                End If
            Else
                ' The start colour at both stops gives a flat fill, and the end colour becomes a
                ' 5-pixel border.
                GridFinalResultsWrapper.Background = New LinearGradientBrush(Controller.GetThemeColourStart, Controller.GetThemeColourStart(), New Point(0.5, 0), New Point(0.5, 1))
                Me.BorderBrush = New SolidColorBrush(Controller.GetThemeColourEnd())
                Me.BorderThickness = New Thickness(5, 5, 5, 5)
                If Controller.preferences.OpacityOnSlideBackgrounds Then
                    GridFinalResultsWrapper.Background.Opacity = Controller.preferences.BackgroundOpacity
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' True only when the player has a non-blank team entry.
    ''' </summary>
    Public Function PlayerHasTeam(Player As String) As Boolean
        Dim found As Boolean = False
        If PlayerTeamList.ContainsKey(Player) Then
            If Not String.IsNullOrWhiteSpace(PlayerTeamList.Item(Player)) Then
                found = True
            End If
        End If
        Return found
    End Function
End Class
