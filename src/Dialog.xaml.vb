' Stores a message, window title and heading through three properties, and copies them into the
' window only when it loads, so callers set them before showing it.
Imports System.Media

Public Class Dialog
    Private DialogText As String = ""
    Private DialogTitle As String = "Message"
    Private DialogHeading As String = ""

    ''' <summary>
    ''' Copies the stored fields into the controls; a property set after this runs stays in its
    ''' field until Loaded fires again.
    ''' </summary>
    Private Sub Dialog_Load(sender As Object, e As EventArgs) Handles Me.Loaded
        TextBoxMessageText.Text = DialogText
        Title = DialogTitle
        TextBlockMessageHeading.Text = DialogHeading
    End Sub

    Public Property Message As String
        Get
            Return DialogText
        End Get
        Set(value As String)
            DialogText = value
        End Set
    End Property
    Public Property DTitle As String
        Get
            Return DialogTitle
        End Get
        Set(value As String)
            DialogTitle = value
        End Set
    End Property
    Public Property Heading As String
        Get
            Return DialogHeading
        End Get
        Set(value As String)
            DialogHeading = value
        End Set
    End Property

End Class
