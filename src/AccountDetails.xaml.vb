' Shows the logged-in user's name and email, lists their connected organisations in a grid, and
' opens the service website on request. The constructor fills the view once. UpdateUserDetails
' builds one row of four text cells for each organisation, sorted by status. Cells turn red near
' or past expiry. Errors are logged through the shared Controller and shown in a message box.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports PelveTec.AuthController

Public Class AccountDetails

    Private Shared Controller As New Controller

    Public Sub New()

        InitializeComponent()

        ' UpdateUserDetails reads LoggedInUser without checking it, so this guard stops it from
        ' running when no user is logged in.
        If AuthController.LoggedInUser IsNot Nothing Then
            UpdateUserDetails()
        End If


    End Sub

    Private Sub UpdateUserDetails()
        Try
            TextBlockName.Text = LoggedInUser.FirstName + " " + LoggedInUser.Surname
            TextBlockEmail.Text = LoggedInUser.Email

            ' load any connections to display
            GridConnections.Children.Clear()
            ' It is incremented at the top of each pass, so the first organisation goes in row 0.
            Dim intRowCounter As Integer = 0
            Dim ConnectedOrgs As List(Of Org) = LoggedInUser.Orgs
            ' The statuses are compared as strings, so organisations with the same status sit next
            ' to each other.
            ConnectedOrgs.Sort(Function(x, y) x.SubscriptionStatus.CompareTo(y.SubscriptionStatus))
            For Each x In ConnectedOrgs
                'Create old school grid
                intRowCounter += 1

                ' declare visual elements
                Dim TextBlockName As New TextBlock
                Dim TextBlockRole As New TextBlock
                Dim TextBlockExpiry As New TextBlock
                Dim TextBlockSubscribe As New TextBlock

                ' These cells are new elements local to the loop; this TextBlockName hides the
                ' page field of the same name set above.
                TextBlockName.Text = x.Name
                TextBlockRole.Text = x.UserRole
                TextBlockExpiry.Text = x.SubscriptionStatus

                ' if there is data use it
                If x.ExpiryDate.Year > 2020 Then
                    ' This is set only when the expiry year is after 2020; otherwise the fourth
                    ' column stays empty.
                    TextBlockSubscribe.Text = x.ExpiryDate
                End If

                TextBlockName.ToolTip = x.Name

                ' set styles
                Const intFontSize As Integer = 20
                TextBlockName.FontSize = intFontSize
                TextBlockRole.FontSize = intFontSize
                TextBlockExpiry.FontSize = intFontSize
                TextBlockSubscribe.FontSize = intFontSize
                TextBlockName.Margin = New Thickness(5)
                TextBlockRole.Margin = New Thickness(5)
                TextBlockExpiry.Margin = New Thickness(5)
                TextBlockSubscribe.Margin = New Thickness(5)
                ' The test is a strict less-than, so 29 days turns the date red and 30 days does
                ' not; the status turns red only for the exact lowercase text "expired".
                If x.DaysUntilExpiry < 30 Then TextBlockSubscribe.Foreground = Brushes.Red
                If x.SubscriptionStatus = "expired" Then TextBlockExpiry.Foreground = Brushes.Red

                ' add the new row
                Grid.SetColumn(TextBlockName, 0)
                Grid.SetColumn(TextBlockRole, 1)
                Grid.SetColumn(TextBlockExpiry, 2)
                Grid.SetColumn(TextBlockSubscribe, 3)
                Grid.SetRow(TextBlockName, intRowCounter - 1)
                Grid.SetRow(TextBlockRole, intRowCounter - 1)
                Grid.SetRow(TextBlockExpiry, intRowCounter - 1)
                Grid.SetRow(TextBlockSubscribe, intRowCounter - 1)

                GridConnections.Children.Add(TextBlockName)
                GridConnections.Children.Add(TextBlockRole)
                GridConnections.Children.Add(TextBlockExpiry)
                GridConnections.Children.Add(TextBlockSubscribe)

                ' add new row and link the elements
                GridConnections.RowDefinitions.Add(New RowDefinition)


            Next
        Catch ex As Exception
            ' An exception ends the loop early, so any rows already added stay on screen.
            Controller.LogEvent("AccountDetails - UpdateUserDetails", ex)
            MessageBox.Show("Error: " + ex.Message, "Error")
        End Try
    End Sub

    Private Sub UpdateStatusMessage(Message As String, Optional IsErrorMessage As Boolean = False)
        TextBlockRequestResponse.Text = Message

        ' Black is set explicitly so that a normal message shown after an error is no longer red.
        If IsErrorMessage Then
            TextBlockRequestResponse.Foreground = Brushes.Red
        Else
            TextBlockRequestResponse.Foreground = Brushes.Black
        End If

    End Sub

    Private Sub HyperlinkVisitWebsite_Click(sender As Object, e As RoutedEventArgs) Handles HyperlinkVisitWebsite.Click

        Try
            ' Finally resets the busy cursor whether or not the browser starts; a failure to start
            ' is ignored.
            Mouse.OverrideCursor = Cursors.AppStarting
            Process.Start("https://app.scoreboard.example?utm_source=application&utm_medium=accountdetails&utm_campaign=visitwebsite")
        Catch
        Finally
            Mouse.OverrideCursor = Nothing
        End Try

    End Sub
End Class
