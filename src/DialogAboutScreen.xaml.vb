Imports System.Data.SQLite
Imports System.Drawing.Printing
Imports System.Net.Http
Imports PdfSharp.Drawing
Imports PdfSharp.Pdf
Imports MigraDoc.DocumentObjectModel
Imports MigraDoc.DocumentObjectModel.Styles

Public Class DialogAboutScreen

    Public Sub New()
        InitializeComponent()

        ' The version shown comes from the application's assembly information rather than a
        ' hard-coded value.
        TextBlockVersion.Text = My.Application.Info.Version.ToString
        ' The leading space separates the year from the text before it, and the year is read once,
        ' when the dialog is built.
        TextBlockYear.Text = " " & Today.Year
    End Sub

    Private Sub HyperlinkWebsiteLink_Click(sender As Object, e As RoutedEventArgs) Handles HyperlinkWebsiteLink.Click
        Try
            ' Shows a busy cursor while the default browser launches; any launch failure is
            ' ignored.
            Mouse.OverrideCursor = Cursors.AppStarting
            Process.Start("http://www.product-website.example/?utm_source=application&utm_medium=aboutscreen&utm_campaign=website")
        Catch ex As Exception

        Finally
            ' Reset in Finally so the busy cursor is cleared even when the browser fails to start.
            Mouse.OverrideCursor = Nothing
        End Try

    End Sub
End Class
