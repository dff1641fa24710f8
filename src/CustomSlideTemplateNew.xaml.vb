' Builds a slide view either from a stored custom slide looked up by ID or from supplied lists of
' text and image paths, then rescales its content whenever the control is resized. For stored
' slides, each text and image element is placed on a canvas at its saved position and size and
' registered by name. A string copy of its layout values goes into one of two lists, which the
' size-change handler uses to find each element by name and scale it against a 300-by-300 design
' size. Supplied elements carry no layout data, so they are stacked in a panel and are not
' rescaled. Colours come from preferences only when the colourise flag is set.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Public Class CustomSlideTemplateNew
    ''' <summary>
    ''' Supplies preferences, database reads, image loading and event logging to every method in
    ''' this class.
    ''' </summary>
    Private Controller As Controller = New Controller
    ''' <summary>
    ''' Set from the stored slide's Hidden value and read back through IsSlideContentHidden;
    ''' ShowSlide and HideSlide only change this flag.
    ''' </summary>
    Private SlideContentHidden As Boolean = False
    Private SlideTitle As String = ""
    ''' <summary>
    ''' One entry per stored image that was actually added, holding unscaled Height, Width, PosLeft,
    ''' PosTop and the registered Name, all as strings.
    ''' </summary>
    Dim GlobalImageElements As List(Of Dictionary(Of String, String)) = New List(Of Dictionary(Of String, String))
    ''' <summary>
    ''' Same as the image list but for stored text elements, with FontSize added so resizing can
    ''' scale the text as well.
    ''' </summary>
    Dim GlobalTextElements As List(Of Dictionary(Of String, String)) = New List(Of Dictionary(Of String, String))
    ''' <summary>
    ''' Collects controls built by UpdateCustomSlideManually until PutElementsOnSlide stacks them
    ''' onto the canvas.
    ''' </summary>
    Private ManualElements As New List(Of UIElement)

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Sub New(SlideID As Integer, Optional Colourise As Boolean = False)
        InitializeComponent()
        UpdateCustomSlideBySlideID(SlideID, Colourise)
    End Sub

    Public Sub New(TextElements As List(Of String), ImageElements As List(Of String), SlideTitle As String, FullScreen As Boolean, ImageFillType As String, Optional Colourise As Boolean = False)
        InitializeComponent()
        UpdateCustomSlideManually(TextElements, ImageElements, SlideTitle, FullScreen, ImageFillType, Colourise)
    End Sub

    ''' <summary>
    ''' The title is kept only for GetSlideTitle; the heading row is collapsed to zero height, so it
    ''' never appears on this slide.
    ''' </summary>
    Public Sub UpdateCustomSlideManually(TextElements As List(Of String), ImageElements As List(Of String), SlideTitle As String, FullScreen As Boolean, ImageFillType As String, Optional Colourise As Boolean = False)
        Me.SlideTitle = SlideTitle
        If Colourise Then ApplyCustomColours()

        RowDefinitionHeading.Height = New GridLength(0)

        For Each TextItem As String In TextElements
            Dim TextBlock As New TextBlock
            TextBlock.TextAlignment = TextAlignment.Center
            TextBlock.TextWrapping = TextWrapping.Wrap
            TextBlock.Text = TextItem
            TextBlock.FontFamily = New FontFamily(Controller.Preferences().FontVotes)
            ManualElements.Add(TextBlock)
        Next

        For Each ImageItem As String In ImageElements
            ' Paths that do not exist are skipped without error, so only existing files produce an
            ' Image.
            If IO.File.Exists(ImageItem) Then
                Dim Image As New Image
                ' Only the exact string "UniformToFill" crops the image to fill; any other value
                ' keeps the Image's default uniform stretch and adds a 10-unit margin instead.
                If ImageFillType = "UniformToFill" Then
                    Image.Stretch = Stretch.UniformToFill
                Else
                    Image.Margin = New Thickness(10)
                End If
                Dim bmImage As Imaging.BitmapImage = Controller.LoadImageIntoCache(ImageItem, 1200)
                Image.Source = bmImage
                ManualElements.Add(Image)
            End If
        Next

        PutElementsOnSlide()
    End Sub

    ''' <summary>
    ''' Reads the slide record, then its text and image elements; any failure in lookup, parsing or
    ''' conversion is logged and shown in a message box, leaving elements added before the failure
    ''' in place.
    ''' </summary>
    Public Sub UpdateCustomSlideBySlideID(SlideID As Integer, Optional Colourise As Boolean = False)
        Try
            Dim Slide As Dictionary(Of String, String) = Controller.DatabaseCustomSlides().GetCustomSlideBySlideID(SlideID, True)
            Dim SlideTextElements As List(Of Dictionary(Of String, String)) = Controller.DatabaseCustomSlides().GetSlideTextElements(SlideID)
            Dim SlideImageElements As List(Of Dictionary(Of String, String)) = Controller.DatabaseCustomSlides().GetSlideImageElements(SlideID)

            ' An empty record means no slide matched the ID, and nothing is drawn or changed.
            If Slide.Count > 0 Then
                If Colourise Then ApplyCustomColours()

                ' CBool accepts "True" or "False" text; any other stored value throws and ends the
                ' load through the Catch.
                SlideContentHidden = CBool(Slide("Hidden"))

                ' When HideTitle is true, SlideTitle keeps its empty default, so GetSlideTitle
                ' returns "".
                If Not Boolean.Parse(Slide("HideTitle")) Then SlideTitle = Slide("SlideTitle")

                'Set our slide title
                If Boolean.Parse(Slide("FullScreen")) = True And Boolean.Parse(Slide("HideTitle")) = False Then
                    TextBlockHeading.Text = SlideTitle
                    TextBlockHeading.FontFamily = New FontFamily(Controller.Preferences().FontHeadings)
                Else
                    ' Any other combination collapses the heading row; for example, FullScreen
                    ' False with HideTitle False still records the title for GetSlideTitle but
                    ' does not display it.
                    RowDefinitionHeading.Height = New GridLength(0)
                End If


                If SlideContentHidden Then
                    HideSlide()
                Else
                    ShowSlide()
                End If

                For Each TextSlideElement As Dictionary(Of String, String) In SlideTextElements
                    Dim SlideElement As New TextBlock
                    SlideElement.TextAlignment = TextAlignment.Center
                    SlideElement.TextWrapping = TextWrapping.Wrap
                    SlideElement.Text = TextSlideElement("SlideText")
                    SlideElement.FontFamily = New FontFamily(Controller.Preferences().FontVotes)
                    ' The "Text" prefix keeps the name from starting with a digit, which WPF names
                    ' do not allow; a duplicate ID would make RegisterName throw.
                    SlideElement.Name = "Text" & TextSlideElement("ID")

                    'Set the position of element
                    SlideElement.FontSize = TextSlideElement("FontSize")
                    ' Stored strings are converted implicitly to numbers; a non-numeric value
                    ' throws and stops the load.
                    SlideElement.Height = TextSlideElement("Height")
                    SlideElement.Width = TextSlideElement("Width")
                    Canvas.SetLeft(SlideElement, TextSlideElement("PosLeft"))
                    Canvas.SetTop(SlideElement, TextSlideElement("PosTop"))
                    ' Registration lets FindName in the size-change handler retrieve this element
                    ' from its stored Name.
                    RegisterName(SlideElement.Name, SlideElement)

                    'Create a copy of all our elements
                    Dim CopiedElement As New Dictionary(Of String, String)
                    ' The copy keeps the original design values, so each resize scales from them
                    ' instead of compounding on sizes already scaled by an earlier resize.
                    CopiedElement.Add("Height", TextSlideElement("Height"))
                    CopiedElement.Add("Width", TextSlideElement("Width"))
                    CopiedElement.Add("PosLeft", TextSlideElement("PosLeft"))
                    CopiedElement.Add("PosTop", TextSlideElement("PosTop"))
                    CopiedElement.Add("FontSize", TextSlideElement("FontSize"))
                    CopiedElement.Add("Name", SlideElement.Name)
                    GlobalTextElements.Add(CopiedElement)

                    CanvasContent.Children.Add(SlideElement)
                Next

                For Each ImageSlideElement As Dictionary(Of String, String) In SlideImageElements
                    ' The full path is the media-folder preference joined directly to ImageName;
                    ' missing files get no control and no layout entry, so the resize loop never
                    ' looks them up.
                    If IO.File.Exists(Controller.Preferences().ProjectFolderMediaCustomSlides & ImageSlideElement("ImageName")) Then
                        Dim SlideElement As New Image
                        SlideElement.Name = "Image" & ImageSlideElement("ID")
                        ' The fill type is a slide-level setting and applies to every image on the
                        ' slide.
                        If Slide("ImageFillType") = "UniformToFill" Then
                            SlideElement.Stretch = Stretch.UniformToFill
                        Else
                            SlideElement.Margin = New Thickness(10)
                        End If

                        Dim bmImage As Imaging.BitmapImage = Controller.LoadImageIntoCache(Controller.Preferences().ProjectFolderMediaCustomSlides & ImageSlideElement("ImageName"), 1200)
                        SlideElement.Source = bmImage
                        SlideElement.Height = CDbl(ImageSlideElement("Height"))
                        SlideElement.Width = CDbl(ImageSlideElement("Width"))
                        Canvas.SetLeft(SlideElement, ImageSlideElement("PosLeft"))
                        Canvas.SetTop(SlideElement, ImageSlideElement("PosTop"))
                        RegisterName(SlideElement.Name, SlideElement)

                        Dim CopiedElement As New Dictionary(Of String, String)
                        CopiedElement.Add("Height", ImageSlideElement("Height"))
                        CopiedElement.Add("Width", ImageSlideElement("Width"))
                        CopiedElement.Add("PosLeft", ImageSlideElement("PosLeft"))
                        CopiedElement.Add("PosTop", ImageSlideElement("PosTop"))
                        CopiedElement.Add("Name", SlideElement.Name)
                        GlobalImageElements.Add(CopiedElement)

                        CanvasContent.Children.Add(SlideElement)
                    End If
                Next

            End If
        Catch ex As Exception
            Controller.LogEvent("CustomSlideTemplate - UpdateCustomSlide", ex.Message)
            MessageBox.Show("Error: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The panel sits at the canvas origin, and these controls are not in the layout lists, so
    ''' resizing leaves them unchanged.
    ''' </summary>
    Private Sub PutElementsOnSlide()
        ' Elements supplied directly have no stored position, so they are stacked from the top.
        Dim StackPanelElements As New StackPanel
        For Each Element In ManualElements
            StackPanelElements.Children.Add(Element)
        Next
        CanvasContent.Children.Add(StackPanelElements)
    End Sub

    Public Sub ShowSlide()
        SlideContentHidden = False
    End Sub

    Public Sub HideSlide()
        SlideContentHidden = True
    End Sub

    Public Function IsSlideContentHidden()
        Return SlideContentHidden
    End Function

    Public Function GetSlideTitle()
        Return SlideTitle
    End Function

    Private Sub ApplyCustomColours()
        ' When UseGradient is false, both gradient stops use the start colour, which gives a flat
        ' fill with the same brush type; opacity is applied the same way in either branch.
        If CBool(Controller.Preferences().UseGradient) Then
            GridCustomSlides.Background = New LinearGradientBrush(Controller.GetThemeColourStart(), Controller.GetThemeColourEnd(), New Point(0.5, 0), New Point(0.5, 1))
            If Controller.Preferences().OpacityOnSlideBackgrounds = True Then
                GridCustomSlides.Background.Opacity = Controller.Preferences().BackgroundOpacity
            End If
        Else
            GridCustomSlides.Background = New LinearGradientBrush(Controller.GetThemeColourStart(), Controller.GetThemeColourStart(), New Point(0.5, 0), New Point(0.5, 1))
            If Controller.Preferences().OpacityOnSlideBackgrounds = True Then
                GridCustomSlides.Background.Opacity = Controller.Preferences().BackgroundOpacity
            End If
        End If
        ' The TextColour preference is parsed by ColorConverter; an unparseable value throws here.
        Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences().TextColour))
    End Sub

    Private Sub CustomSlideTemplateNew_SizeChanged(sender As Object, e As SizeChangedEventArgs) Handles Me.SizeChanged
        ' The layout is designed against 300 by 300. For a new size of 600 by 450, ScaleX is 2,
        ' ScaleY is 1.5 and the font factor is 1.75, so a stored FontSize of 12 becomes 21 and
        ' PosLeft 40 becomes 80.
        Dim ScaleX As Double = e.NewSize.Width / 300
        Dim ScaleY As Double = e.NewSize.Height / 300
        Dim ScaleFontSize As Double = (ScaleX + ScaleY) / 2


        'Update text elements
        TextBlockElement1.Text = ScaleX
        ' The fixed elements declared in the markup use hard-coded design values, which are scaled
        ' in the same way as the stored ones.
        TextBlockElement1.FontSize = 12 * ScaleFontSize
        Canvas.SetLeft(TextBlockElement1, 133 * ScaleX)
        Canvas.SetTop(TextBlockElement1, 98 * ScaleY)
        TextBlockElement2.FontSize = 12 * ScaleFontSize
        TextBlockElement2.Height = 50 * ScaleY
        TextBlockElement2.Width = 150 * ScaleX
        Canvas.SetLeft(TextBlockElement2, 5 * ScaleX)
        Canvas.SetTop(TextBlockElement2, 145 * ScaleY)

        ImageElement1.Height = 65 * ScaleY
        ImageElement1.Width = 129 * ScaleX
        Canvas.SetLeft(ImageElement1, 165 * ScaleX)

        'Update dynamic elements which are stored in global elements lists (due to DB being disconnected from UI)
        For Each NewImageSize As Dictionary(Of String, String) In GlobalImageElements
            ' FindName returns the element registered during loading, and the result is cast to
            ' Image.
            Dim ControlElement As Image = FindName(NewImageSize("Name"))

            ' The stored strings are multiplied as numbers, so the original design size times the
            ' current scale sets the new size.
            ControlElement.Height = NewImageSize("Height") * ScaleY
            ControlElement.Width = NewImageSize("Width") * ScaleX
            Canvas.SetLeft(ControlElement, NewImageSize("PosLeft") * ScaleX)
            Canvas.SetTop(ControlElement, NewImageSize("PosTop") * ScaleY)
        Next

        For Each NewTextSize As Dictionary(Of String, String) In GlobalTextElements
            ' Text elements are found by their registered name in the same way as images, then
            ' cast to TextBlock.
            Dim ControlElement As TextBlock = FindName(NewTextSize("Name"))

            ControlElement.Height = NewTextSize("Height") * ScaleY
            ControlElement.Width = NewTextSize("Width") * ScaleX
            ' Font size uses the average of the two axis scales, so text grows evenly even when
            ' the control is stretched more in one direction.
            ControlElement.FontSize = NewTextSize("FontSize") * ScaleFontSize
            Canvas.SetLeft(ControlElement, NewTextSize("PosLeft") * ScaleX)
            Canvas.SetTop(ControlElement, NewTextSize("PosTop") * ScaleY)
        Next

    End Sub

End Class
