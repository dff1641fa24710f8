' Shows a newer release passed to the constructor, which picks the download link, fills both
' version fields and the release notes, and ticks the skip box when that version matches the
' stored skip preference. The link and version kept here are later used by the link click, which
' opens the download page, and by the checkbox, which writes the skip preference.
Imports System.Data.SQLite
Imports System.Drawing.Printing
Imports System.Net.Http
Imports PdfSharp.Drawing
Imports PdfSharp.Pdf
Imports MigraDoc.DocumentObjectModel
Imports MigraDoc.DocumentObjectModel.Styles

Public Class DialogCheckForUpdates
    Private Controller As New Controller
    Private DownloadLink As String = "http://product-website.example/download/"
    Private LatestVersionGlobal As String = ""
    Public Sub New(NewVersionInfo As VersionInfo)

        InitializeComponent()
        ' Any setup failure is logged and shown, and later lines are skipped.
        Try
            ' Get Download Link if exists
            If Not String.IsNullOrWhiteSpace(NewVersionInfo.Custom_Download_Link) And Uri.IsWellFormedUriString(NewVersionInfo.Custom_Download_Link, UriKind.Absolute) Then
                Dim CustomUri As New Uri(NewVersionInfo.Custom_Download_Link)
                If CustomUri.Scheme = Uri.UriSchemeHttp Or CustomUri.Scheme = Uri.UriSchemeHttps Then
                    DownloadLink = NewVersionInfo.Custom_Download_Link
                End If
            End If

            LatestVersionGlobal = NewVersionInfo.Version_Number
            TextBlockLatestVersion.Text = LatestVersionGlobal
            TextBlockInstalledVersion.Text = My.Application.Info.Version.ToString
            ' Text builder for version info
            Dim ReleaseNotes As String = ""

            ' Check if a release date is present
            If NewVersionInfo.Release_Date.Year > 2015 Then
                ' A date in 2015 or earlier, such as an unset date in year 1, is treated as
                ' missing and this line is left out.
                ReleaseNotes = ReleaseNotes & "Release Date: " & NewVersionInfo.Release_Date.ToLongDateString & Environment.NewLine & Environment.NewLine
            End If
            ' Check if important information is present
            If Not String.IsNullOrWhiteSpace(NewVersionInfo.Important_Notes) Then
                ReleaseNotes = ReleaseNotes & "IMPORTANT INFORMATION:" & Environment.NewLine
                ReleaseNotes = ReleaseNotes & NewVersionInfo.Important_Notes.ToUpper & Environment.NewLine & Environment.NewLine
            End If
            ' Merge basic version info
            ReleaseNotes = ReleaseNotes & "Release Notes" & Environment.NewLine
            ReleaseNotes = ReleaseNotes & NewVersionInfo.Release_Notes

            ' Build version info 
            TextBoxReleaseNotes.Clear()
            TextBoxReleaseNotes.Text = ReleaseNotes

            ' Check if auto-skip update is enabled
            If Not NewVersionInfo.Version_Number = Nothing Then
                ' The box reopens ticked for a version the user already chose to skip.
                If NewVersionInfo.Version_Number = Controller.Preferences.AutoUpdateSkipVersion Then
                    CheckBoxAutoUpdateSkipVersion.IsChecked = True
                End If
            End If
        Catch ex As Exception
            Controller.LogEvent("DialogNewVersion - Initialise", ex.Message)
            MessageBox.Show(ex.Message, "Error")
        End Try

    End Sub

    Private Sub HyperlinkDownload_Click(sender As Object, e As RoutedEventArgs) Handles HyperlinkDownload.Click
        Try

            Mouse.OverrideCursor = Cursors.AppStarting
            ' The version follows the campaign value directly, so version 2.1 gives
            ' campaign=newupdate2.1.
            Dim UTM As String = "?utm_source=application&utm_medium=checkforupdates&utm_campaign=newupdate" & LatestVersionGlobal
            ' Any failure to open the URL is swallowed, and Finally still resets the cursor.
            Process.Start(DownloadLink & UTM)
        Catch ex As Exception

        Finally
            Mouse.OverrideCursor = Nothing
        End Try

    End Sub

    Private Sub CheckBoxAutoUpdateSkipVersion_Click(sender As Object, e As RoutedEventArgs) Handles CheckBoxAutoUpdateSkipVersion.Click
        If CheckBoxAutoUpdateSkipVersion.IsChecked Then
            Controller.Preferences.AutoUpdateSkipVersion = LatestVersionGlobal
        Else
            ' Unticking stores -1 in place of the version, so the constructor's comparison no
            ' longer matches.
            Controller.Preferences.AutoUpdateSkipVersion = "-1"
        End If
    End Sub
End Class
