' Shows a vote's final results as a sequence of screens that callers step through with
' LoadNextScreen. The constructor stores the leaderboard, team, image and logo dictionaries. If
' any global or vote-file custom slides exist, those slides become the screens. Otherwise
' UpdateLeaderboard either gives each rank its own screen, grouping tied players onto one screen,
' or picks a single summary view. Each screen is rendered into ContentControlResults by a
' FinalResultsSinglePlayer or FInalResultsTop3or5 control, with the title bar updated to match.
' CurrentScreenIndex, TotalScreens, ContentHidden and FinalResultsComplete are the shared state: a
' hidden screen needs a second LoadNextScreen call to reveal it.
Imports System.Text.RegularExpressions
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Public Class FinalResultsAnyRatio
    ''' <summary>
    ''' Maps player name to score. The code treats its enumeration order as the ranking, with index
    ''' 0 shown as the winner, and finds ties by comparing neighbouring values. The constructor
    ''' replaces this empty instance with the caller's dictionary.
    ''' </summary>
    Dim Leaderboard As New Dictionary(Of String, Double)
    Dim Controller As New Controller
    ''' <summary>
    ''' Selects the view kind. 1 is one rank or tie group, 2 is the top two together, 3 is the top
    ''' three and 5 is the top five. Preference values that the Select Case blocks do not handle
    ''' leave the previous value, starting from 3.
    ''' </summary>
    Dim NumToDisplay As Integer = 3
    ''' <summary>
    ''' Each entry's "ID" value is read by LoadCustomSlide to fetch the full slide.
    ''' </summary>
    Dim FinalResultsCustomSlides As New List(Of Dictionary(Of String, String))
    Dim CurrentCustomSlideObject As CustomSlideTemplate
    ''' <summary>
    ''' Tells LoadNextScreen whether to step through custom slides or leaderboard screens.
    ''' </summary>
    Public CustomSlideActive As Boolean = False
    ''' <summary>
    ''' True while the current screen is loaded but not yet revealed, so the next LoadNextScreen
    ''' call reveals it instead of advancing.
    ''' </summary>
    Public ContentHidden As Boolean = False
    Dim VoteFileName As String = ""
    Dim PresentationName As String = ""
    ''' <summary>
    ''' Both stay at -1 until the constructor chooses the custom-slide path or the leaderboard path.
    ''' </summary>
    Public TotalScreens As Integer = -1
    Public CurrentScreenIndex As Integer = -1
    Public FinalResultsComplete As Boolean = False
    ''' <summary>
    ''' Holds one entry per leaderboard screen, with 0-based inclusive "start" and "end" indices and
    ''' a player count in "num". After UpdateLeaderboard reverses the list, the lowest-ranked group
    ''' comes first and the winner comes last.
    ''' </summary>
    Dim MultiScreenPlayerIndex As New List(Of Dictionary(Of String, Integer))

    Dim PlayerTeamList As New Dictionary(Of String, String)
    Dim PlayerImageList As New Dictionary(Of String, String)
    Dim ClubLogoImageList As New Dictionary(Of String, String)
    ''' <summary>
    ''' Colourise runs before the Try block, so an invalid colour or font preference is not caught
    ''' by the handler below.
    ''' </summary>
    Sub New(ByVal Title As String, ByVal VoteFileName As String, ByVal FinalLeaderboard As Dictionary(Of String, Double), ByVal PlayerImages As Dictionary(Of String, String), ByVal PlayerTeams As Dictionary(Of String, String), ByVal ClubLogos As Dictionary(Of String, String), ByVal BackgroundImage As String)
        InitializeComponent()
        PresentationName = Title
        Me.VoteFileName = VoteFileName
        TextBlockPresentionTitle.Text = PresentationName
        Colourise(BackgroundImage)


        Try
            Leaderboard = FinalLeaderboard
            PlayerImageList = PlayerImages
            ClubLogoImageList = ClubLogos
            PlayerTeamList = PlayerTeams
            'Get any custom slides
            FinalResultsCustomSlides.AddRange(Controller.DatabaseCustomSlides().GetCustomSlidesByVoteFileAndRoundPosition("Global", -1, -1, True))
            ' Global slides are added before this vote file's slides, so they play first.
            FinalResultsCustomSlides.AddRange(Controller.DatabaseCustomSlides().GetCustomSlidesByVoteFileAndRoundPosition(Me.VoteFileName, -1, -1, True))
            ' On this path TotalScreens counts only the custom slides, and UpdateLeaderboard is
            ' not called.
            If FinalResultsCustomSlides.Count > 0 Then
                TotalScreens = FinalResultsCustomSlides.Count
                CurrentScreenIndex = 0
                CustomSlideActive = True
                LoadCustomSlide(CurrentScreenIndex)
            Else
                'No custom slides
                CurrentScreenIndex = 0
                UpdateLeaderboard()
            End If


        Catch ex As Exception
            ' On failure the error is logged and shown, and the window stays open with whatever
            ' state was reached.
            Controller.LogEvent("FinalResults - New", ex)
            MessageBox.Show("Error: " + ex.Message, "Error")

        End Try


    End Sub

    ''' <summary>
    ''' Multi-screen mode builds MultiScreenPlayerIndex and opens its first screen. Otherwise one
    ''' summary screen is shown. An empty leaderboard shows nothing but still marks the results
    ''' complete.
    ''' </summary>
    Private Sub UpdateLeaderboard()

        If Leaderboard.Count > 0 Then

            'Work out total screens
            ' get total screens from preferences
            If Controller.Preferences().FinalResultsMultiScreen Then
                TotalScreens = Controller.Preferences().FinalResultsPlayersToShow

                ' if totalscreens > total players, or All (0), set it to be total players
                Dim total_screens_original As Integer = TotalScreens
                Dim adjusted_total_screens As Boolean = False
                ' A value of 0 means show everyone, and any value above the player count is
                ' clamped. For example, 8 with 5 players becomes 5.
                If TotalScreens > Leaderboard.Count Or TotalScreens < 1 Then
                    Console.WriteLine("Total Screens (" & total_screens_original & ") greater then total players (" & Leaderboard.Count & "). Adjusting Total Screens to " & Leaderboard.Count)
                    TotalScreens = Leaderboard.Count
                    total_screens_original = Leaderboard.Count
                End If
                'check for drawn position. if drawn, then group them together. 
                For a = 1 To TotalScreens - 1
                    ' Each tied neighbour pair within the first TotalScreens entries removes one
                    ' screen. With scores 10, 8, 8, 5, 3 and TotalScreens 4, the pair at indices 1
                    ' and 2 lowers it to 3.
                    If Leaderboard.ElementAt(a - 1).Value = Leaderboard.ElementAt(a).Value Then
                        Console.WriteLine("Draw at position " & a & ". Lowering Total Screens")
                        total_screens_original = total_screens_original - 1
                        adjusted_total_screens = True
                    End If
                Next
                If adjusted_total_screens Then
                    Console.WriteLine("Adjusting Total Screens. Was " & TotalScreens & ", now " & total_screens_original)
                    TotalScreens = total_screens_original
                End If

                Dim player_num As Integer = 0
                ' Continuing that example: the 10 becomes group 0-0, the two 8s become group 1-2
                ' (num 2) and the 5 becomes group 3-3. Each group's scan starts right after the
                ' previous group's end.
                For a = 1 To TotalScreens
                    Dim playerindexdict As New Dictionary(Of String, Integer)
                    playerindexdict.Add("start", player_num)

                    If Leaderboard.Count - 1 >= player_num + 1 Then
                        Try
                            ' When a tie runs to the last entry, ElementAt(player_num + 1) throws.
                            ' The catch then ends the scan with player_num on the last tied
                            ' player.
                            While Leaderboard.ElementAt(player_num).Value = Leaderboard.ElementAt(player_num + 1).Value
                                player_num = player_num + 1
                            End While
                        Catch nullex As Exception
                            Console.WriteLine("Out of range error when finding draws. Skipping.")

                        End Try
                    End If
                    playerindexdict.Add("end", player_num)
                    ' The range is inclusive, so start 1 and end 2 give num 2.
                    playerindexdict.Add("num", playerindexdict("end") - playerindexdict("start") + 1)
                    MultiScreenPlayerIndex.Add(playerindexdict)
                    player_num = player_num + 1
                    Console.WriteLine(playerindexdict("start") & " - " & playerindexdict("end") & " = " & playerindexdict("num") & " player/s")
                Next
                ' Reversing puts the lowest-ranked group at screen 0, so the reveal counts down
                ' and ends on the winner.
                MultiScreenPlayerIndex.Reverse()

                CurrentScreenIndex = 0
                LoadMultiScreen(CurrentScreenIndex)
            Else
                ' Completion is set before LoadSingleScreen, which clears it again if the
                ' leaderboard starts hidden.
                TotalScreens = 1
                FinalResultsComplete = True
                LoadSingleScreen()

            End If
        Else
            TotalScreens = 1
            FinalResultsComplete = True
        End If

    End Sub
    ''' <summary>
    ''' A call either reveals a hidden screen or advances to the next one, never both. For example,
    ''' with TotalScreens 3 and index 2 hidden, the call reveals and completes, and any later calls
    ''' do nothing.
    ''' </summary>
    Public Sub LoadNextScreen()

        ' The ContentHidden check lets the last screen still be revealed after the index has
        ' reached its end.
        If CurrentScreenIndex < TotalScreens - 1 Or ContentHidden Then
            If ContentHidden Then
                If CustomSlideActive Then
                    CurrentCustomSlideObject.ShowSlide()
                Else
                    ShowLeaderboard()
                End If

                ' Completion is reached only when the revealed screen is the last one.
                If CurrentScreenIndex = TotalScreens - 1 Then
                    FinalResultsComplete = True
                End If
                ContentHidden = False


            Else
                CurrentScreenIndex = CurrentScreenIndex + 1
                If CustomSlideActive Then
                    LoadCustomSlide(CurrentScreenIndex)
                Else
                    LoadMultiScreen(CurrentScreenIndex)

                End If

            End If
        Else
            'End of slides. Do nothing
            Return
        End If
    End Sub

    Private Sub HideLeaderboard()
        DockPanelResults.Visibility = System.Windows.Visibility.Hidden
        ' Clearing completion means a hidden last screen is not treated as finished until
        ' LoadNextScreen reveals it.
        FinalResultsComplete = False
        ContentHidden = True
    End Sub
    Private Sub ShowLeaderboard()
        DockPanelResults.Visibility = System.Windows.Visibility.Visible
        ContentHidden = False

    End Sub
    ''' <summary>
    ''' The slide's flags set the header rows and the hidden state before the slide control is
    ''' created and placed in ContentControlResults.
    ''' </summary>
    Private Sub LoadCustomSlide(ByVal ScreenIndex As Integer)
        Dim slideID As Integer = CInt(FinalResultsCustomSlides(ScreenIndex)("ID"))
        Dim slide As Dictionary(Of String, String) = Controller.DatabaseCustomSlides.GetCustomSlideBySlideID(slideID, True)
        ' The slide dictionary holds strings, so VB converts the "FullScreen", "HideTitle" and
        ' "Hidden" values to Boolean. Text that cannot be converted throws here.
        If slide("FullScreen") Then
            'Hide the top bit
            RowDefinitionPresentationTitle.Height = New GridLength(0)
            RowDefinitionButtons.Height = New GridLength(0)
        Else
            ' Only the title row is collapsed here; the buttons row comes back after a full-screen slide.
            RowDefinitionButtons.Height = New GridLength(50)
            If slide("HideTitle") Then
                'Hide the top bit
                RowDefinitionPresentationTitle.Height = New GridLength(0)
            Else
                ' A star height sizes the title row in proportion to the grid's other star rows,
                ' rather than using a fixed pixel value.
                RowDefinitionPresentationTitle.Height = New GridLength(0.15, GridUnitType.Star)

            End If
        End If


        ' A hidden slide is revealed by the next LoadNextScreen call through ShowSlide on
        ' CurrentCustomSlideObject.
        If slide("Hidden") Then
            ContentHidden = True


        Else
            ContentHidden = False

        End If
        ' The slide title replaces the presentation title in the title bar while the slide is
        ' shown.
        CurrentCustomSlideObject = New CustomSlideTemplate(slideID, True)
        ContentControlResults.Content = CurrentCustomSlideObject
        TextBlockPresentionTitle.Text = CurrentCustomSlideObject.GetSlideTitle
        CustomSlideActive = True
        ' The last custom slide completes the results only if it is not hidden.
        If CurrentScreenIndex = TotalScreens - 1 And ContentHidden = False Then
            FinalResultsComplete = True
        End If

    End Sub


    ''' <summary>
    ''' Shows the group that MultiScreenPlayerIndex holds at ScreenIndex. The
    ''' FinalResultsTitleBeforeReveal preference decides whether the group starts hidden.
    ''' </summary>
    Public Sub LoadMultiScreen(ByVal ScreenIndex As Integer)
        Try

            If ScreenIndex <= TotalScreens And ScreenIndex >= 0 Then
                CurrentScreenIndex = ScreenIndex
                If Controller.Preferences().FinalResultsTitleBeforeReveal Then
                    HideLeaderboard()
                Else
                    ShowLeaderboard()
                End If
                ' A group with one player gets the single-player view. A tie group passes its
                ' start and end so every tied player is shown.
                NumToDisplay = CInt(MultiScreenPlayerIndex(ScreenIndex)("num"))

                If NumToDisplay = 1 Then
                    ShowSinglePlayer(CInt(MultiScreenPlayerIndex(ScreenIndex)("start")))
                ElseIf NumToDisplay > 1 Then
                    ShowEqualPlayers(CInt(MultiScreenPlayerIndex(ScreenIndex)("start")), CInt(MultiScreenPlayerIndex(ScreenIndex)("end")))

                End If
            End If

            If CurrentScreenIndex = TotalScreens - 1 And ContentHidden = False Then
                FinalResultsComplete = True
            End If


        Catch ex As Exception
            ' Completion is still set here so a render error on the last screen does not stop the
            ' sequence from ending.
            If CurrentScreenIndex = TotalScreens - 1 And ContentHidden = False Then
                FinalResultsComplete = True
            End If

            Controller.LogEvent("FinalResults - LoadMultiScreen", ex)
            MessageBox.Show("Error: " + ex.Message, "Error")
        End Try
    End Sub

    ''' <summary>
    ''' Picks one summary view from the FinalResultsPlayersToShow preference, widening the view when
    ''' ties cross the cut-off.
    ''' </summary>
    Private Sub LoadSingleScreen()
        Try
            If Controller.Preferences().FinalResultsTitleBeforeReveal Then
                HideLeaderboard()
            Else
                ShowLeaderboard()
            End If


            If Leaderboard.Count >= 4 Then
                Select Case Controller.Preferences().FinalResultsPlayersToShow
                    Case 1
                        ' With 4 or more players and a preference of 1: scores 9, 9, 9, 9 give 5,
                        ' and scores 9, 9, 9, 6 give 3. Scores 9, 9, 7, 6 give 1, which the
                        ' display step below turns into a two-player tie view.
                        If Leaderboard.ElementAt(0).Value <> Leaderboard.ElementAt(1).Value Then
                            NumToDisplay = 1
                        Else
                            If Leaderboard.ElementAt(0).Value = Leaderboard.ElementAt(3).Value Then
                                NumToDisplay = 5
                            ElseIf Leaderboard.ElementAt(0).Value = Leaderboard.ElementAt(2).Value Then
                                NumToDisplay = 3
                            Else
                                NumToDisplay = 1

                            End If

                        End If
                    Case 2
                        ' Preference 2 keeps the top-two view when second and third place differ.
                        ' If second ties with fourth, the top five is shown; otherwise the tie
                        ' moves to the top three.
                        If Leaderboard.ElementAt(1).Value <> Leaderboard.ElementAt(2).Value Then
                            NumToDisplay = 2
                        Else
                            If Leaderboard.ElementAt(1).Value = Leaderboard.ElementAt(3).Value Then
                                NumToDisplay = 5
                            ElseIf Leaderboard.ElementAt(1).Value = Leaderboard.ElementAt(2).Value Then
                                NumToDisplay = 3
                            Else
                                NumToDisplay = 1

                            End If
                        End If
                    Case 3
                        ' Preference 3 widens to the top five when third and fourth place are
                        ' tied.
                        If Leaderboard.ElementAt(2).Value <> Leaderboard.ElementAt(3).Value Then
                            NumToDisplay = 3
                        Else
                            NumToDisplay = 5

                        End If
                    Case 5
                        NumToDisplay = 5

                End Select

            ElseIf Leaderboard.Count = 1 Then
                NumToDisplay = 1
            Else
                ' With 2 or 3 players, a preference of 1 becomes the top three when first place is
                ' tied, and preferences 3 and 5 both show the top three.
                Select Case Controller.Preferences().FinalResultsPlayersToShow
                    Case 1
                        If Leaderboard.ElementAt(0).Value <> Leaderboard.ElementAt(1).Value Then
                            NumToDisplay = 1
                        Else
                            NumToDisplay = 3
                        End If
                    Case 3
                        NumToDisplay = 3
                    Case 5
                        NumToDisplay = 3

                End Select


            End If

            Select Case NumToDisplay
                Case 1
                    ' OrElse stops ElementAt(1) from being evaluated on a one-player leaderboard.
                    ' When the top two are tied, both are shown as equals.
                    If Leaderboard.Count = 1 OrElse Leaderboard.ElementAt(0).Value <> Leaderboard.ElementAt(1).Value Then
                        ShowSinglePlayer(0)
                    Else
                        ShowEqualPlayers(0, 1)

                    End If
                Case 2
                    ShowDualPlayers(0, 1)
                Case 3
                    ShowTop3()
                Case 5
                    ShowTop5()
            End Select


        Catch ex As Exception
            Controller.LogEvent("FinalResults - LoadSingleScreen", ex)
            MessageBox.Show("Error: " + ex.Message, "Error")
        End Try
    End Sub
    ''' <summary>
    ''' The title bar text is rebuilt from PresentationName each time, which replaces any title a
    ''' custom slide set.
    ''' </summary>
    Private Sub UpdatePresentationTitle(Optional ByVal LeaderboardIndex As Integer = -1)
        Dim append_to_title As String = ""
        If LeaderboardIndex > -1 Then
            ' The suffix comes from the last digit: 2 and 22 give "2nd place", "22nd place", 4 "4th place",
            ' and 11 to 13 take "th" ("12th place"). The argument is a 1-based position, and -1 shows "Results".
            Dim pos As String = LeaderboardIndex.ToString
            Dim last As String = If((LeaderboardIndex Mod 100) \ 10 = 1, "", pos.Substring(pos.Length - 1))
            If pos = "1" Then
                append_to_title = "Winner"
            ElseIf last = "1" Then
                append_to_title = LeaderboardIndex & "st place"
            ElseIf last = "2" Then
                append_to_title = LeaderboardIndex & "nd place"
            ElseIf last = "3" Then
                append_to_title = LeaderboardIndex & "rd place"
            Else
                append_to_title = LeaderboardIndex & "th place"
            End If
            TextBlockPresentionTitle.Text = PresentationName + " | " + append_to_title
        Else
            TextBlockPresentionTitle.Text = PresentationName + " | Results"
        End If
    End Sub
    Private Sub ShowSinglePlayer(ByVal LeaderboardIndex As Integer)
        ' The 0-based index is passed as a 1-based position, so index 0 shows "Winner".
        UpdatePresentationTitle(LeaderboardIndex + 1)

        Dim single_result_control As New FinalResultsSinglePlayer(Leaderboard, PlayerTeamList, ClubLogoImageList, PlayerImageList)
        single_result_control.LoadLeaderboard(LeaderboardIndex)
        ContentControlResults.Content = single_result_control

    End Sub
    Private Sub ShowEqualPlayers(ByVal LeaderboardIndexStart As Integer, ByVal LeaderboardIndexEnd As Integer)

        ' A tie group is titled by its best position. For example, start index 1 gives "2nd
        ' place".
        UpdatePresentationTitle(LeaderboardIndexStart + 1)

        Dim single_result_control As New FinalResultsSinglePlayer(Leaderboard, PlayerTeamList, ClubLogoImageList, PlayerImageList)
        single_result_control.LoadLeaderboard(LeaderboardIndexStart, LeaderboardIndexEnd)
        ContentControlResults.Content = single_result_control

    End Sub
    Private Sub ShowDualPlayers(ByVal LeaderboardIndexStart As Integer, ByVal LeaderboardIndexEnd As Integer)

        ' Group views with no single position take the generic "Results" suffix.
        UpdatePresentationTitle()

        Dim single_result_control As New FinalResultsSinglePlayer(Leaderboard, PlayerTeamList, ClubLogoImageList, PlayerImageList)
        single_result_control.LoadLeaderboard(LeaderboardIndexStart, LeaderboardIndexEnd)
        ContentControlResults.Content = single_result_control
    End Sub

    Private Sub ShowTop3()
        UpdatePresentationTitle()
        Dim top_three_control As New FInalResultsTop3or5(Leaderboard, PlayerTeamList, ClubLogoImageList, PlayerImageList)
        ' The argument sets how many leading entries the control shows: 3 here and 5 in ShowTop5.
        top_three_control.LoadLeaderboard(3)
        ContentControlResults.Content = top_three_control


    End Sub
    Private Sub ShowTop5()
        UpdatePresentationTitle()
        Dim top_five_control As New FInalResultsTop3or5(Leaderboard, PlayerTeamList, ClubLogoImageList, PlayerImageList)
        top_five_control.LoadLeaderboard(5)
        ContentControlResults.Content = top_five_control

    End Sub
    ''' <summary>
    ''' Applies the preference text colour and heading font to the title. It then sets either an
    ''' image background on the window or a theme-colour brush on the wrapper grid.
    ''' </summary>
    Private Sub Colourise(ByVal BackgroundImage As String)
        TextBlockPresentionTitle.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences().TextColour))
        TextBlockPresentionTitle.FontFamily = New FontFamily(Controller.Preferences().FontHeadings)

        ' The image is used only when the path is not blank, the file exists and the
        ' FinalResultsShowBackgroundImage preference is on. Otherwise the theme colours apply.
        Dim image_setting_background As Boolean = (Not String.IsNullOrWhiteSpace(BackgroundImage) And IO.File.Exists(BackgroundImage) And Controller.Preferences().FinalResultsShowBackgroundImage)
        If image_setting_background Then
            Dim BackgroundImageFinal As BitmapImage = Controller.LoadImageIntoCache(BackgroundImage, 1500)
            Dim myBrush As New ImageBrush()
            myBrush.Stretch = Stretch.UniformToFill
            myBrush.ImageSource = BackgroundImageFinal
            Me.Background = myBrush

            If Controller.Preferences().UseGradient Then
            Else

            End If

        Else
            If Controller.Preferences().UseGradient Then
                ' The gradient runs top to bottom from the end theme colour to the start colour.
                ' BackgroundOpacity is applied only when OpacityOnSlideBackgrounds is on.
                GridFinalResultsWrapper.Background = New LinearGradientBrush(Controller.GetThemeColourEnd, Controller.GetThemeColourStart, New Point(0.5, 0), New Point(0.5, 1))
                If Controller.Preferences().OpacityOnSlideBackgrounds Then
                    GridFinalResultsWrapper.Background.Opacity = Controller.Preferences().BackgroundOpacity
                End If
            Else
                ' Using the start colour for both stops gives a flat fill. A 5-unit border in the
                ' end colour is added instead.
                GridFinalResultsWrapper.Background = New LinearGradientBrush(Controller.GetThemeColourStart, Controller.GetThemeColourStart, New Point(0.5, 0), New Point(0.5, 1))
                Me.BorderBrush = New SolidColorBrush(Controller.GetThemeColourEnd())
                Me.BorderThickness = New Thickness(5, 5, 5, 5)

                If Controller.Preferences().OpacityOnSlideBackgrounds Then
                    GridFinalResultsWrapper.Background.Opacity = Controller.Preferences().BackgroundOpacity
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Returns true only when the player has an entry in PlayerTeamList and that entry is not null,
    ''' empty or whitespace.
    ''' </summary>
    Public Function PlayerHasTeam(ByVal Player As String) As Boolean
        Dim hasteam As Boolean = False
        If PlayerTeamList.ContainsKey(Player) Then
            If Not String.IsNullOrWhiteSpace(PlayerTeamList(Player)) Then
                hasteam = True
            End If
        End If


        Return hasteam


    End Function


End Class
