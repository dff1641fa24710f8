''' <summary>
''' Window hosting one Tutorial, built for the section named at construction.
''' </summary>
Public Class TutorialWindow
    ''' <summary>
    ''' The section name goes to Tutorial unchecked; ContentControlOverlayContent exists only after
    ''' InitializeComponent. ShowAlwaysShowButton shows the section's always-show check box.
    ''' </summary>
    Public Sub New(ByVal TutorialSectionName As String, Optional ShowAlwaysShowButton As Boolean = False)
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        ContentControlOverlayContent.Content = New Tutorial(TutorialSectionName, ShowAlwaysShowButton)
    End Sub
End Class
