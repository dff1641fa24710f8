' Handles two hyperlink clicks by passing a fixed web address to Process.Start, with the
' app-starting cursor shown while it launches. Both handlers follow the same order: override the
' cursor, launch, ignore any exception, then clear the override.
Imports System.Windows

Public Class TutorialAccount
    Private Sub HyperlinkSupportPage_Click(sender As Object, e As RoutedEventArgs) Handles HyperlinkSupportPage.Click
        Try
            System.Windows.Input.Mouse.OverrideCursor = System.Windows.Input.Cursors.AppStarting
            Process.Start("http://vendor.example/dev-blog/2024/07/21/into-the-cloud/?utm_source=application&utm_medium=tutorialaccount&utm_campaign=inthecloud")
        Catch
        Finally
            ' Clearing in Finally runs even when Process.Start throws, so the busy cursor never
            ' stays stuck over the whole application.
            System.Windows.Input.Mouse.OverrideCursor = Nothing
        End Try

    End Sub

    Private Sub HyperlinkCustomerPortal_Click(sender As Object, e As RoutedEventArgs) Handles HyperlinkCustomerPortal.Click
        Try
            System.Windows.Input.Mouse.OverrideCursor = System.Windows.Input.Cursors.AppStarting
            Process.Start("https://app.vendor.example/?utm_source=application&utm_medium=tutorialaccount&utm_campaign=customerportal")
        Catch
        Finally
            System.Windows.Input.Mouse.OverrideCursor = Nothing
        End Try
    End Sub
End Class
