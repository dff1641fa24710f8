' A WPF slide control builds its content either from a stored custom-slide record looked up by ID
' through Controller's database accessors, or from text, image and video lists passed in directly.
' Both update routines fill three element lists, then PutElementsOnSlide lays them out. The first
' video fills the whole grid through a VideoPlayer; otherwise text blocks and images go into
' DockPanel1 or the four Viewboxes, depending on how many of each there are. SlideContentHidden is
' shared by the loader, the layout step and ShowSlide/HideSlide. The update routines only append
' to the lists, so a second update on the same instance adds to the earlier elements.
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Media.Animation
Imports System.Windows.Media.Imaging

Public Class CustomSlideTemplate

    ''' <summary>
    ''' Supplies preferences (media folder, fonts, colours), the custom-slide database calls, the
    ''' image cache loader and event logging used throughout the class.
    ''' </summary>
    Private Controller As New Controller
    ''' <summary>
    ''' Set from the stored record's Hidden field and toggled by ShowSlide/HideSlide;
    ''' PutElementsOnSlide reads it through IsSlideContentHidden to pick the VideoPlayer constructor
    ''' flag.
    ''' </summary>
    Private SlideContentHidden As Boolean = False
    ''' <summary>
    ''' Assigned only in UpdateCustomSlideBySlideID when the stored HideTitle is false; otherwise
    ''' GetSlideTitle returns the empty string.
    ''' </summary>
    Private SlideTitle As String = ""
    ''' <summary>
    ''' Replaced by a new player in PutElementsOnSlide when a video is present; ShowSlide uses it to
    ''' resume playback.
    ''' </summary>
    Public VideoPlayerObject As New VideoPlayer
    Public HasVideo As Boolean = False
    ''' <summary>
    ''' Filled by the update routines and consumed by index in PutElementsOnSlide, so list order
    ''' decides which Viewbox each element lands in.
    ''' </summary>
    Private GlobalImageElements As New List(Of System.Windows.Controls.Image)
    ''' <summary>
    ''' Holds full or as-given video paths; only the first entry is ever played.
    ''' </summary>
    Private GlobalVideoElements As New List(Of String)
    Private GlobalTextElements As New List(Of System.Windows.Controls.TextBlock)


    ''' <summary>
    ''' Designer constructor: leaves the slide empty until one of the update routines is called.
    ''' </summary>
    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
    End Sub


    ' CustomSlideTemplate will auto populate with stored Templates for anything that would use that Style by passing a SlideID.
    Public Sub New(SlideID As Integer, Optional Colourise As Boolean = False)
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        UpdateCustomSlideBySlideID(SlideID, Colourise)
    End Sub


    ' CustomSlideTemplate will auto populate if passed all the required elements
    Public Sub New(TextElements As List(Of String), ImageElements As List(Of String), VideoElements As List(Of String), SlideTitle As String, FullScreen As Boolean, ImageFillType As String, Optional Colourise As Boolean = False)
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        UpdateCustomSlideManually(TextElements, ImageElements, VideoElements, SlideTitle, FullScreen, ImageFillType, Colourise)
    End Sub


    ''' <summary>
    ''' Resolves each video name against the custom-slides media folder, then builds text and image
    ''' elements only when there is no video, and finally lays everything out. Image paths are
    ''' checked as given, not against the media folder. The title parameter shadows the field and is
    ''' never shown, because the heading row is collapsed here.
    ''' </summary>
    Public Sub UpdateCustomSlideManually(TextElements As List(Of String), ImageElements As List(Of String), VideoElements As List(Of String), SlideTitle As String, FullScreen As Boolean, ImageFillType As String, Optional Colourise As Boolean = False)
        ' Runs before layout so the background and foreground are in place before elements are
        ' added.
        If Colourise = True Then
            ApplyCustomColours()
        End If

        ' Set the Heading Row Height
        RowDefinitionHeading.Height = New GridLength(0)

        ' Load and Prepare the Videos to go on Slide
        For Each Item In VideoElements
            ' Plain string concatenation, so the folder preference must supply any trailing
            ' separator. For example, "intro.mp4" becomes the folder path plus "intro.mp4" if that
            ' file exists; otherwise the name is kept unchanged as a path.
            If System.IO.File.Exists(Controller.Preferences().ProjectFolderMediaCustomSlides + Item) Then
                GlobalVideoElements.Add(Controller.Preferences().ProjectFolderMediaCustomSlides + Item)
            Else
                GlobalVideoElements.Add(Item)
            End If
        Next

        ' If there are no Videos
        If GlobalVideoElements.Count = 0 Then
            ' Prepare the Text to go on Slide
            For Each Item In TextElements
                Dim TextBlock As New TextBlock
                TextBlock.TextAlignment = TextAlignment.Center
                TextBlock.TextWrapping = TextWrapping.Wrap
                TextBlock.Text = Item
                ' Body text uses the FontVotes preference; headings use FontHeadings elsewhere.
                TextBlock.FontFamily = New System.Windows.Media.FontFamily(Controller.Preferences().FontVotes)
                GlobalTextElements.Add(TextBlock)
            Next

            ' Load and Prepare the Images to go on Slide
            For Each Item In ImageElements
                ' Images whose file is missing are dropped without notice, which lowers the
                ' element count and so changes which layout case applies.
                If System.IO.File.Exists(Item) Then
                    Dim SlideImage As New System.Windows.Controls.Image

                    ' "UniformToFill" crops to fill, "Fill" stretches, and any other value keeps
                    ' the Image default stretch (Uniform in WPF) with a 10-unit margin instead.
                    If ImageFillType = "UniformToFill" Then
                        SlideImage.Stretch = System.Windows.Media.Stretch.UniformToFill
                    ElseIf ImageFillType = "Fill" Then
                        SlideImage.Stretch = System.Windows.Media.Stretch.Fill
                    Else
                        SlideImage.Margin = New Thickness(10)
                    End If

                    ' The bitmap comes from Controller's cache helper rather than being decoded
                    ' here.
                    Dim BitmapImage As BitmapImage = Controller.LoadImageIntoCache(Item, 1200)
                    SlideImage.Source = BitmapImage
                    GlobalImageElements.Add(SlideImage)
                End If
            Next
        End If

        ' Runs even when every list is empty; in that case the layout places nothing.
        PutElementsOnSlide()
    End Sub


    ''' <summary>
    ''' Reads the slide record plus its text, image and video rows, then mirrors the manual routine
    ''' but takes fill type, title and visibility from the record. An empty record dictionary leaves
    ''' the slide untouched. Any failure, including a Boolean.Parse on a value that is not "True" or
    ''' "False", is logged and shown in a message box, with the lists possibly part-filled.
    ''' </summary>
    Public Sub UpdateCustomSlideBySlideID(SlideID As Integer, Optional Colourise As Boolean = False)
        Try
            Dim SlideDictionary As Dictionary(Of String, String) = Controller.DatabaseCustomSlides().GetCustomSlideBySlideID(SlideID, True)
            Dim SlideText As List(Of Dictionary(Of String, String)) = Controller.DatabaseCustomSlides().GetSlideTextElements(SlideID)
            Dim SlideImages As List(Of Dictionary(Of String, String)) = Controller.DatabaseCustomSlides().GetSlideImageElements(SlideID)
            Dim SlideVideos As List(Of Dictionary(Of String, String)) = Controller.DatabaseCustomSlides().GetSlideVideoElements(SlideID)


            ' Colours, title, visibility and layout all apply only when a matching slide record
            ' was found.
            If SlideDictionary.Count > 0 Then
                If Colourise = True Then
                    ApplyCustomColours()
                End If

                ' The string field is converted to Boolean implicitly, so it must hold a value
                ' such as "True" or "False".
                SlideContentHidden = SlideDictionary("Hidden")

                ' Set the Slide Heading Text and Font
                If Not Boolean.Parse(SlideDictionary("HideTitle")) Then
                    SlideTitle = SlideDictionary("SlideTitle")
                End If

                ' The heading appears only when FullScreen is true and HideTitle is false. For
                ' example, FullScreen "True" with HideTitle "False" shows the title in the
                ' FontHeadings font; any other combination collapses the heading row.
                If Boolean.Parse(SlideDictionary("FullScreen")) And Not Boolean.Parse(SlideDictionary("HideTitle")) Then
                    TextBlockHeading.Text = SlideTitle
                    TextBlockHeading.FontFamily = New System.Windows.Media.FontFamily(Controller.Preferences().FontHeadings)
                Else
                    ' Set the Heading Row Height
                    RowDefinitionHeading.Height = New GridLength(0)
                End If

                ' Hide or Show Slides based on their Hidden Property
                If SlideContentHidden = True Then
                    ' Called before elements are placed. ShowSlide acts only when the flag is
                    ' already true, so for a visible slide this call changes nothing.
                    HideSlide()
                Else
                    ShowSlide()
                End If

                ' Load and Prepare the Videos to go on Slide
                For Each Item In SlideVideos
                    ' Unlike the manual path, the video name is always prefixed with the media
                    ' folder and not checked for existence.
                    GlobalVideoElements.Add(Controller.Preferences().ProjectFolderMediaCustomSlides + Item("VideoName"))
                Next

                ' If there are no Videos
                If SlideVideos.Count = 0 Then
                    ' Prepare the Text to go on the Slide
                    For Each Item In SlideText
                        Dim TextBlock As New TextBlock
                        TextBlock.TextAlignment = TextAlignment.Center
                        TextBlock.TextWrapping = TextWrapping.Wrap
                        TextBlock.Text = Item("SlideText")
                        TextBlock.FontFamily = New System.Windows.Media.FontFamily(Controller.Preferences().FontVotes)
                        GlobalTextElements.Add(TextBlock)
                    Next

                    ' Load and Prepare the Images to go on Slide
                    For Each Item In SlideImages
                        ' Image names are resolved inside the custom-slides media folder, and
                        ' missing files are skipped.
                        If System.IO.File.Exists(Controller.Preferences().ProjectFolderMediaCustomSlides + Item("ImageName")) Then
                            Dim SlideImage As New System.Windows.Controls.Image

                            ' The fill type comes from the slide record, with the same three-way
                            ' choice as the manual path.
                            If SlideDictionary("ImageFillType") = "UniformToFill" Then
                                SlideImage.Stretch = System.Windows.Media.Stretch.UniformToFill
                            ElseIf SlideDictionary("ImageFillType") = "Fill" Then
                                SlideImage.Stretch = System.Windows.Media.Stretch.Fill
                            Else
                                SlideImage.Margin = New Thickness(10)
                            End If

                            Dim BitmapImage As BitmapImage = Controller.LoadImageIntoCache(Controller.Preferences().ProjectFolderMediaCustomSlides + Item("ImageName"), 1200)
                            SlideImage.Source = BitmapImage
                            GlobalImageElements.Add(SlideImage)
                        End If
                    Next
                End If

                ' Layout runs only inside the found-record branch.
                PutElementsOnSlide()
            End If
        Catch ex As Exception : Controller.LogEvent("CustomSlideTemplate - UpdateCustomSlide", ex.Message) : MessageBox.Show("Error: " + ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' With a video, only the first one is shown, spanning the grid. Otherwise it sizes the text
    ''' blocks by length and places elements by their combined count. Totals of 1 to 4 each have
    ''' arrangements, and any other total places nothing. Text that shares the slide is narrowed to
    ''' 75%. The fixed width sets where text wraps before the Viewbox scales it.
    ''' </summary>
    Private Sub PutElementsOnSlide()
        Try
            ' If Videos, pop them into the Slide first. Otherwise, loop the Text and Images.
            If GlobalVideoElements.Count > 0 Then
                ' Public flag that callers can read after layout to know a video was placed.
                HasVideo = True

                ' Make sure we span the whole screen
                Grid.SetRowSpan(DockPanel1, 2)
                Grid.SetColumnSpan(DockPanel1, 2)

                ' Create the Video and add it to the Panel
                If IsSlideContentHidden() Then
                    ' The second argument mirrors the current hidden state, so a slide loaded
                    ' hidden creates its player with True.
                    VideoPlayerObject = New VideoPlayer(GlobalVideoElements(0), True)
                Else
                    VideoPlayerObject = New VideoPlayer(GlobalVideoElements(0), False)
                End If

                Dim ContentControlVideo As New System.Windows.Controls.ContentControl
                ContentControlVideo.Content = VideoPlayerObject
                DockPanel1.Children.Add(ContentControlVideo)
            Else
                ' No Video
                HasVideo = False

                For i = 0 To GlobalTextElements.Count - 1
                    GlobalTextElements(i).VerticalAlignment = VerticalAlignment.Center

                    ' Set the Text Width for loading the Slide
                    If GlobalTextElements(i).Text.Count > 1400 Then
                        ' Widths step by character count: over 1400 gives 500, over 500 gives 350,
                        ' over 300 gives 300, otherwise 200. A 600-character text gets 350, and
                        ' 262.5 once scaled by 0.75 in a shared layout.
                        GlobalTextElements(i).Width = 500
                    ElseIf GlobalTextElements(i).Text.Count > 500 Then
                        GlobalTextElements(i).Width = 350
                    ElseIf GlobalTextElements(i).Text.Count > 300 Then
                        GlobalTextElements(i).Width = 300
                    Else
                        GlobalTextElements(i).Width = 200
                    End If
                Next

                ' A single image goes into DockPanel1 spanning two rows and columns; a single text
                ' goes into Viewbox1 with the same span.
                If GlobalImageElements.Count + GlobalTextElements.Count = 1 Then
                    ' MAKE UP 1
                    If GlobalImageElements.Count = 1 Then
                        ' If just One Image or Text Element is present, put it in the Middle of the Page at Size 2 Row and Column Span.
                        Grid.SetRowSpan(DockPanel1, 2)
                        Grid.SetColumnSpan(DockPanel1, 2)
                        DockPanel1.Children.Add(GlobalImageElements(0))
                    ElseIf GlobalTextElements.Count = 1 Then
                        Grid.SetRowSpan(Viewbox1, 2)
                        Grid.SetColumnSpan(Viewbox1, 2)
                        Viewbox1.Child = GlobalTextElements(0)
                    End If
                ElseIf GlobalImageElements.Count + GlobalTextElements.Count = 2 Then
                    ' MAKE UP 2
                    If GlobalImageElements.Count = 1 And GlobalTextElements.Count = 1 Then
                        ' If two Elements are present, put them in Column 1 and 3 and Row 2
                        GridCustomSlides.RowDefinitions(1).Height = New GridLength(0.7, GridUnitType.Star)
                        GridCustomSlides.RowDefinitions(2).Height = New GridLength(0.3, GridUnitType.Star)

                        Grid.SetColumnSpan(Viewbox1, 2)
                        Grid.SetColumnSpan(Viewbox3, 2)
                        GlobalTextElements(0).Width = GlobalTextElements(0).Width * 0.75
                        Viewbox1.Child = GlobalImageElements(0)
                        Viewbox3.Child = GlobalTextElements(0)
                    ElseIf GlobalImageElements.Count = 2 Then
                        ' If two Elements are present, put them in Column 1 and 2 and Row 2 Span 2
                        Grid.SetRowSpan(Viewbox1, 2)
                        ' Two images or two texts sit side by side, each Viewbox spanning two
                        ' rows.
                        Grid.SetRowSpan(Viewbox2, 2)
                        Viewbox1.Child = GlobalImageElements(0)
                        Viewbox2.Child = GlobalImageElements(1)
                    ElseIf GlobalTextElements.Count = 2 Then
                        ' If two Elements are present, put them in Column 1 and 2 and Row 2 Span 2
                        Grid.SetRowSpan(Viewbox1, 2)
                        Grid.SetRowSpan(Viewbox2, 2)
                        GlobalTextElements(0).Width = GlobalTextElements(0).Width * 0.75
                        GlobalTextElements(1).Width = GlobalTextElements(1).Width * 0.75
                        Viewbox1.Child = GlobalTextElements(0)
                        Viewbox2.Child = GlobalTextElements(1)
                    End If
                ElseIf GlobalImageElements.Count + GlobalTextElements.Count = 3 Then
                    ' MAKE UP 3
                    Grid.SetColumnSpan(Viewbox3, 2)
                    If GlobalImageElements.Count = 2 And GlobalTextElements.Count = 1 Then
                        ' If three Elements are present, put them in Column 1 and 2 Row 1 and Column 1 Span 2 Row 2
                        Viewbox1.Child = GlobalImageElements(0)
                        Viewbox2.Child = GlobalImageElements(1)
                        Viewbox3.Child = GlobalTextElements(0)
                    ElseIf GlobalImageElements.Count = 1 And GlobalTextElements.Count = 2 Then
                        ' If three Elements are present, put them in Column 1 and 2 Row 1 and Column 1 Span 2 Row 2
                        GlobalTextElements(0).Width = GlobalTextElements(0).Width * 0.75
                        GlobalTextElements(1).Width = GlobalTextElements(1).Width * 0.75
                        Viewbox1.Child = GlobalTextElements(0)
                        Viewbox2.Child = GlobalTextElements(1)
                        Viewbox3.Child = GlobalImageElements(0)
                    ElseIf GlobalImageElements.Count = 3 Then
                        Viewbox1.Child = GlobalImageElements(0)
                        Viewbox2.Child = GlobalImageElements(1)
                        Viewbox3.Child = GlobalImageElements(2)
                    ElseIf GlobalTextElements.Count = 3 Then
                        GlobalTextElements(0).Width = GlobalTextElements(0).Width * 0.75
                        GlobalTextElements(1).Width = GlobalTextElements(1).Width * 0.75
                        GlobalTextElements(2).Width = GlobalTextElements(2).Width * 0.75
                        Viewbox1.Child = GlobalTextElements(0)
                        Viewbox2.Child = GlobalTextElements(1)
                        Viewbox3.Child = GlobalTextElements(2)
                    End If
                ElseIf GlobalImageElements.Count + GlobalTextElements.Count = 4 Then
                    ' MAKE UP 4
                    If GlobalImageElements.Count = 2 And GlobalTextElements.Count = 2 Then
                        ' If four Elements are present, put them in each Viewbox
                        GlobalTextElements(0).Width = GlobalTextElements(0).Width * 0.75
                        GlobalTextElements(1).Width = GlobalTextElements(1).Width * 0.75
                        Viewbox1.Child = GlobalImageElements(0)
                        Viewbox2.Child = GlobalImageElements(1)
                        Viewbox3.Child = GlobalTextElements(0)
                        Viewbox4.Child = GlobalTextElements(1)
                    ElseIf GlobalImageElements.Count = 1 And GlobalTextElements.Count = 3 Then
                        GlobalTextElements(0).Width = GlobalTextElements(0).Width * 0.75
                        GlobalTextElements(1).Width = GlobalTextElements(1).Width * 0.75
                        GlobalTextElements(2).Width = GlobalTextElements(2).Width * 0.75
                        Viewbox1.Child = GlobalImageElements(0)
                        Viewbox2.Child = GlobalTextElements(0)
                        Viewbox3.Child = GlobalTextElements(1)
                        Viewbox4.Child = GlobalTextElements(2)
                    ElseIf GlobalImageElements.Count = 3 And GlobalTextElements.Count = 1 Then
                        GlobalTextElements(0).Width = GlobalTextElements(0).Width * 0.75
                        Viewbox1.Child = GlobalImageElements(0)
                        Viewbox2.Child = GlobalImageElements(1)
                        Viewbox3.Child = GlobalImageElements(2)
                        Viewbox4.Child = GlobalTextElements(0)
                    ElseIf GlobalImageElements.Count = 4 Then
                        Viewbox1.Child = GlobalImageElements(0)
                        Viewbox2.Child = GlobalImageElements(1)
                        Viewbox3.Child = GlobalImageElements(2)
                        Viewbox4.Child = GlobalImageElements(3)
                    ElseIf GlobalTextElements.Count = 4 Then
                        GlobalTextElements(0).Width = GlobalTextElements(0).Width * 0.75
                        GlobalTextElements(1).Width = GlobalTextElements(1).Width * 0.75
                        GlobalTextElements(2).Width = GlobalTextElements(2).Width * 0.75
                        GlobalTextElements(3).Width = GlobalTextElements(3).Width * 0.75
                        Viewbox1.Child = GlobalTextElements(0)
                        Viewbox2.Child = GlobalTextElements(1)
                        Viewbox3.Child = GlobalTextElements(2)
                        Viewbox4.Child = GlobalTextElements(3)
                    End If
                End If
            End If
        Catch ex As Exception : Controller.LogEvent("CustomSlideTemplate - PutElementsOnSlide", ex.Message) : MessageBox.Show("Error: " + ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Acts only when the content is currently hidden: it restores the panels, clears the flag and
    ''' starts the video if the player has loaded and is not already playing. The heading is not
    ''' touched by either ShowSlide or HideSlide.
    ''' </summary>
    Public Sub ShowSlide()
        If SlideContentHidden = True Then
            DockPanel1.Visibility = Visibility.Visible
            Viewbox1.Visibility = Visibility.Visible
            Viewbox2.Visibility = Visibility.Visible
            Viewbox3.Visibility = Visibility.Visible
            Viewbox4.Visibility = Visibility.Visible
            SlideContentHidden = False

            ' Play Video if there is one on Show
            If GlobalVideoElements.Count > 0 Then
                ' Before the player has loaded, no playback is started here.
                If VideoPlayerObject.IsLoaded Then
                    If VideoPlayerObject.MediaPlaying = False Then
                        VideoPlayerObject.PlayMedia()
                    End If
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Hides all content containers unconditionally and sets the flag. It does not stop a playing
    ''' video.
    ''' </summary>
    Public Sub HideSlide()
        DockPanel1.Visibility = Visibility.Hidden
        Viewbox1.Visibility = Visibility.Hidden
        Viewbox2.Visibility = Visibility.Hidden
        Viewbox3.Visibility = Visibility.Hidden
        Viewbox4.Visibility = Visibility.Hidden
        SlideContentHidden = True
    End Sub


    ''' <summary>
    ''' Has no As clause, so it returns Object holding the Boolean flag.
    ''' </summary>
    Public Function IsSlideContentHidden()
        Return SlideContentHidden
    End Function


    ''' <summary>
    ''' Also returns Object; the value is empty unless the by-ID load set a visible title.
    ''' </summary>
    Public Function GetSlideTitle()
        Return SlideTitle
    End Function


    ''' <summary>
    ''' Paints a vertical gradient from the theme start colour to the theme end colour. When
    ''' gradients are off, both stops use the start colour, which gives a solid fill. Opacity is
    ''' applied only when the preference asks for it.
    ''' </summary>
    Private Sub ApplyCustomColours()
        If Controller.Preferences().UseGradient Then
            GridCustomSlides.Background = New System.Windows.Media.LinearGradientBrush(Controller.GetThemeColourStart(), Controller.GetThemeColourEnd(), New Point(0.5, 0), New Point(0.5, 1))
            If Controller.Preferences().OpacityOnSlideBackgrounds Then
                GridCustomSlides.Background.Opacity = Controller.Preferences().BackgroundOpacity
            End If
        Else
            GridCustomSlides.Background = New System.Windows.Media.LinearGradientBrush(Controller.GetThemeColourStart(), Controller.GetThemeColourStart(), New Point(0.5, 0), New Point(0.5, 1))
            If Controller.Preferences().OpacityOnSlideBackgrounds Then
                GridCustomSlides.Background.Opacity = Controller.Preferences().BackgroundOpacity
            End If
        End If
        ' ColorConverter parses the TextColour preference string and throws on an unrecognised
        ' value. That exception is caught only on the by-ID path.
        Me.Foreground = New System.Windows.Media.SolidColorBrush(System.Windows.Media.ColorConverter.ConvertFromString(Controller.Preferences().TextColour))
    End Sub


    ''' <summary>
    ''' Removes only DockPanel1's children, that is a video or a lone image; Viewbox children and
    ''' the element lists stay as they are.
    ''' </summary>
    Public Sub ClearSlide()
        DockPanel1.Children.Clear()
    End Sub

End Class
