' Pages through a leaderboard ten entries at a time and switches its ordering between club, votes
' and name. The public methods forward to the matching hyperlinks only while those links are
' enabled. Each click handler updates the shared StartingIndex, OrderBy and link states, then
' calls UpdateLeaderboard to redraw. Ordering by votes or name rebuilds the Leaderboard dictionary
' in the new order, while club ordering resets CurrentClubIndex instead.
Imports System.Windows
Imports System.Windows.Media.Animation
Imports MigraDoc.DocumentObjectModel
Imports MigraDoc.Rendering
Imports PdfSharp.Drawing
Imports PdfSharp.Pdf


Partial Public Class FullLeaderboard2
    Inherits System.Windows.Controls.UserControl


    Private Sub HyperlinkFullLeaderboardNext_Click(sender As Object, e As RoutedEventArgs) Handles HyperlinkFullLeaderboardNext.Click

        StartingIndex = StartingIndex + 10
        ' Both links are turned back on first, so only the boundary check below decides which one
        ' stays off.
        HyperlinkFullLeaderboardNext.IsEnabled = True
        HyperlinkFullLeaderboardPrevious.IsEnabled = True

        ' Only the Votes and Name orderings disable Next here. Example: with 25 entries,
        ' StartingIndex moves from 10 to 20, and 20 + 10 = 30 >= 25, so Next is disabled on the
        ' page showing entries 20 to 24.
        If OrderBy = "Votes" Or OrderBy = "Name" Then
            If (StartingIndex + 10) >= Leaderboard.Count Then
                HyperlinkFullLeaderboardNext.IsEnabled = False
            End If
        End If


        Me.UpdateLeaderboard()
    End Sub

    Private Sub HyperlinkFullLeaderboardPrevious_Click(sender As Object, e As RoutedEventArgs) Handles HyperlinkFullLeaderboardPrevious.Click

        StartingIndex = StartingIndex - 10
        HyperlinkFullLeaderboardNext.IsEnabled = True
        HyperlinkFullLeaderboardPrevious.IsEnabled = True

        If OrderBy = "Votes" Or OrderBy = "Name" Then
            ' The check uses the new index minus 10. Moving from 10 to 0 gives -10 < 0, so
            ' Previous is disabled on the first page.
            If (StartingIndex - 10) < 0 Then
                HyperlinkFullLeaderboardPrevious.IsEnabled = False
            End If
        End If


        Me.UpdateLeaderboard()
    End Sub

    Public Sub NextPage()
        ' A disabled link blocks the page change, keeping programmatic paging within the same
        ' limits as mouse clicks.
        If HyperlinkFullLeaderboardNext.IsEnabled = True Then
            HyperlinkFullLeaderboardNext.DoClick()
        End If
    End Sub

    Public Sub PreviousPage()
        If HyperlinkFullLeaderboardPrevious.IsEnabled = True Then
            HyperlinkFullLeaderboardPrevious.DoClick()
        End If
    End Sub

    Public Sub OrderByClub()
        If HyperlinkOrderByClub.IsEnabled = True Then
            HyperlinkOrderByClub.DoClick()
        End If
    End Sub
    Public Sub OrderByVotes()
        If HyperlinkOrderByVotes.IsEnabled = True Then
            HyperlinkOrderByVotes.DoClick()
        End If
    End Sub
    Public Sub OrderByName()
        If HyperlinkOrderByName.IsEnabled = True Then
            HyperlinkOrderByName.DoClick()
        End If
    End Sub

    Public Sub HideButtons()
        ' Hidden rather than Collapsed, so the panel keeps its layout space.
        WrapPanelButtons.Visibility = Windows.Visibility.Hidden
    End Sub
    Public Sub ShowButtons()
        WrapPanelButtons.Visibility = Windows.Visibility.Visible
    End Sub

    Private Sub HyperlinkOrderByClub_Click(sender As Object, e As RoutedEventArgs) Handles HyperlinkOrderByClub.Click

        ' Clicking the ordering already in use does nothing, so the current page is kept.
        If OrderBy <> "Club" Then
            HyperlinkFullLeaderboardNext.IsEnabled = True
            HyperlinkFullLeaderboardPrevious.IsEnabled = True

            TextBlockFullLeaderboardTeamDesc.Visibility = Windows.Visibility.Visible

            StartingIndex = 0
            CurrentClubIndex = 0
            OrderBy = "Club"


            Me.UpdateLeaderboard()
        End If

    End Sub
    Private Sub HyperlinkOrderByVotes_Click(sender As Object, e As RoutedEventArgs) Handles HyperlinkOrderByVotes.Click
        If OrderBy <> "Votes" Then
            HyperlinkFullLeaderboardNext.IsEnabled = True
            HyperlinkFullLeaderboardPrevious.IsEnabled = True

            TextBlockFullLeaderboardTeamDesc.Visibility = Windows.Visibility.Hidden

            StartingIndex = 0

            OrderBy = "Votes"

            ' Sorted by value, descending, so the highest vote counts come first.
            Leaderboard = (From Item In Leaderboard Order By Item.Value Descending Select Item).ToDictionary(Function(a) a.Key, Function(b) b.Value)

            Me.UpdateLeaderboard()
        End If
    End Sub

    Private Sub HyperlinkOrderByName_Click(sender As Object, e As RoutedEventArgs) Handles HyperlinkOrderByName.Click
        If OrderBy <> "Name" Then
            HyperlinkFullLeaderboardNext.IsEnabled = True
            HyperlinkFullLeaderboardPrevious.IsEnabled = True

            TextBlockFullLeaderboardTeamDesc.Visibility = Windows.Visibility.Hidden

            StartingIndex = 0

            OrderBy = "Name"

            ' Sorted by key in ascending order.
            Leaderboard = (From Item In Leaderboard Order By Item.Key Select Item).ToDictionary(Function(a) a.Key, Function(b) b.Value)

            Me.UpdateLeaderboard()
        End If


    End Sub

End Class
