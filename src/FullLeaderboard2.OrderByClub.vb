' Fills one page of the club-ordered leaderboard: up to ten rows of player name, total, rank and
' either a club logo or a team name, written into fixed text blocks and images. CurrentClubIndex
' and StartingIndex are class-level state, and this method both reads and corrects them. When the
' offset runs past either end of the current club's entries, it moves to the neighbouring club and
' resets the offset to 0. It then writes the page range, the club counter and the state of the
' paging links before filling the rows. Ranks tie when totals are equal, and a tied row is shown
' as "=" plus the shared rank. Option Strict Off lets the code assign Integer and Double values
' straight to Text properties through Visual Basic's implicit string conversion.
Option Strict Off

Imports System.Data.SQLite
Imports System.Windows

Imports MigraDoc.DocumentObjectModel
Imports MigraDoc.DocumentObjectModel.Styles
Imports MigraDoc.Rendering
Imports MigraDoc.RtfRendering
Imports MigraDoc.DocumentObjectModel.Tables

Imports Newtonsoft.Json


Partial Public Class FullLeaderboard2
    Inherits System.Windows.Controls.UserControl

    ''' <summary>
    ''' Reads ClubLeaderboards, ClubList, PlayerTeams, ClubLogoImageList, ShowTeamNames and the
    ''' controller preferences, and writes back CurrentClubIndex and StartingIndex when paging
    ''' crosses a club boundary. Ranks follow the dictionary's enumeration order as read by
    ''' ElementAt, so each club's dictionary must already hold its players in ranked order.
    ''' </summary>
    Private Sub UpdateLeaderboardOrderByClub()

        ' The whole render sits in one Try, so any failed lookup or index below ends in the Catch.
        ' Rows written before the failure stay on screen.
        Try
            ' The range labels are blanked first so that a club with no entries shows empty range
            ' text rather than the previous page's numbers.
            TextBlockFullLeaderboardDescStartPlayer.Text = ""
            TextBlockFullLeaderboardDescEndPlayer.Text = ""
            TextBlockFullLeaderboardDescTotalPlayer.Text = ""


            ' Each club name in ClubList keys its own player-to-total dictionary in
            ' ClubLeaderboards. The index is read before any boundary correction, and the lookup
            ' is repeated below if the index changes.
            Dim CurrentLeaderboard As Dictionary(Of String, Double) = ClubLeaderboards.Item(ClubList(CurrentClubIndex))

            ' A negative offset means paging went back past the first row of this club. The view
            ' moves to the previous club at offset 0, which is that club's first page, not its
            ' last.
            If StartingIndex < 0 Then
                If CurrentClubIndex >= 1 Then
                    CurrentClubIndex = CurrentClubIndex - 1
                    StartingIndex = 0
                    CurrentLeaderboard = ClubLeaderboards.Item(ClubList(CurrentClubIndex))
                End If
            End If

            ' An offset beyond the last entry moves to the next club at offset 0. With 25 entries,
            ' offset 20 stays, showing rows 21 to 25, but offset 30 moves on. An empty club has
            ' Count - 1 = -1, so even offset 0 exceeds it, and the view steps to the next club
            ' whenever one exists.
            If StartingIndex > CurrentLeaderboard.Count - 1 Then
                If CurrentClubIndex < ClubList.Count - 1 Then
                    CurrentClubIndex = CurrentClubIndex + 1
                    StartingIndex = 0
                    CurrentLeaderboard = ClubLeaderboards.Item(ClubList(CurrentClubIndex))
                End If
            End If

            ' The club counter is shown 1-based, so index 0 displays as club 1 of ClubList.Count.
            TextBlockFullLeaderboardTeamDescCurrentTeam.Text = CurrentClubIndex + 1
            TextBlockFullLeaderboardTeamDescTotalTeam.Text = ClubList.Count

            ' Next is switched off only on the last club when no row lies beyond this page. With
            ' 20 entries and offset 10, 20 > 19, so it is disabled. With 21 entries, 20 > 20 is
            ' false, so it stays available for the page holding row 21. This method only ever
            ' switches the link off.
            If StartingIndex + 10 > CurrentLeaderboard.Count - 1 And CurrentClubIndex >= ClubList.Count - 1 Then
                HyperlinkFullLeaderboardNext.IsEnabled = False
            End If

            ' Previous is switched off only on the first club when the offset is below 10, for
            ' example offset 5 in club index 0.
            If StartingIndex - 10 < 0 And CurrentClubIndex <= 0 Then
                HyperlinkFullLeaderboardPrevious.IsEnabled = False
            End If

            ' CurrentRank carries from one row to the next. Each slot either keeps it for a tie or
            ' replaces it with its own 1-based position.
            Dim CurrentRank As Integer = 1

            ' The range and total are written only when the club has entries. Otherwise they keep
            ' the blanks set at the top.
            If CurrentLeaderboard.Count > 0 Then

                ' With 25 entries and offset 20, the range reads 21, then 25 (because 30 > 25 caps
                ' the end at Count), and the total reads 25.
                TextBlockFullLeaderboardDescStartPlayer.Text = StartingIndex + 1
                If StartingIndex + 10 > CurrentLeaderboard.Count Then
                    TextBlockFullLeaderboardDescEndPlayer.Text = CurrentLeaderboard.Count
                Else
                    TextBlockFullLeaderboardDescEndPlayer.Text = StartingIndex + 10
                End If

                TextBlockFullLeaderboardDescTotalPlayer.Text = CurrentLeaderboard.Count
            End If


                ' Each of the ten slots is cleared before it is filled. A short last page then
                ' shows blanks instead of rows left over from the previous page.
                TextBlockFullLeaderboardPlayerOrder0.Text = ""
                TextBlockFullLeaderboardPlayerName0.Text = ""
                TextBlockFullLeaderboardPlayerTotal0.Text = ""
                TextBlockFullLeaderboardTeamName0.Text = ""
                ImageFullLeaderboardClubLogo0.Source = Nothing
                If CurrentLeaderboard.Count - 1 >= StartingIndex Then
                    ' The first row of a page is compared with the rows before StartingIndex,
                    ' so it shows the shared rank with "=" when its total equals the last row of
                    ' the previous page, and sets CurrentRank to that rank.
                    CurrentRank = StartingIndex + 1
                    ' This walks back through the rows before the page while they have the same
                    ' total. If indices 8, 9 and 10 all hold 50, index 7 holds a different total
                    ' and the offset is 10, CurrentRank goes 11 to 10 to 9 and the row shows "=9".
                    ' On a Dictionary each ElementAt call enumerates from the start, so a long run
                    ' of ties costs one scan per step.
                    Do While CurrentRank > 1 AndAlso CurrentLeaderboard.ElementAt(CurrentRank - 2).Value = CurrentLeaderboard.ElementAt(StartingIndex).Value
                        CurrentRank -= 1
                    Loop
                    ' An unchanged rank means no earlier row shares this total. The first row of a
                    ' tie group that begins on this page therefore shows a plain rank, and only
                    ' the rows after it get "=".
                    If CurrentRank = StartingIndex + 1 Then
                        TextBlockFullLeaderboardPlayerOrder0.Text = CurrentRank
                    Else
                        TextBlockFullLeaderboardPlayerOrder0.Text = "=" & CurrentRank
                    End If
                    ' Key is the player name and Value is the total. The Double is turned into
                    ' text by the implicit conversion.
                    TextBlockFullLeaderboardPlayerName0.Text = CurrentLeaderboard.ElementAt(StartingIndex).Key
                    TextBlockFullLeaderboardPlayerTotal0.Text = CurrentLeaderboard.ElementAt(StartingIndex).Value

                    ' The team column is filled only when team names are switched on and the
                    ' player has a team. `And` evaluates both sides, which is harmless here
                    ' because ContainsKey has no side effects.
                    If ShowTeamNames And PlayerTeams.ContainsKey(CurrentLeaderboard.ElementAt(StartingIndex).Key) Then
                        ' The player's team value is also the key into ClubLogoImageList. A logo
                        ' is used only when the preference is on and that team has an entry.
                        ' Otherwise the team name is written as text, so a row never gets both.
                        If Controller.Preferences.ClubLogoLeaderboards And ClubLogoImageList.ContainsKey(PlayerTeams(CurrentLeaderboard.ElementAt(StartingIndex).Key)) Then
                            ' The image source comes from the controller's image cache loader,
                            ' given the team's entry in ClubLogoImageList.
                            ImageFullLeaderboardClubLogo0.Source = Controller.LoadImageIntoCache(ClubLogoImageList(PlayerTeams(CurrentLeaderboard.ElementAt(StartingIndex).Key)), 300)
                        Else
                            TextBlockFullLeaderboardTeamName0.Text = PlayerTeams(CurrentLeaderboard.ElementAt(StartingIndex).Key)
                        End If
                    End If
                End If

                TextBlockFullLeaderboardPlayerOrder1.Text = ""
                TextBlockFullLeaderboardPlayerName1.Text = ""
                TextBlockFullLeaderboardPlayerTotal1.Text = ""
                TextBlockFullLeaderboardTeamName1.Text = ""
                ImageFullLeaderboardClubLogo1.Source = Nothing
                ' Slot 1 exists only if the club has an entry at offset + 1. From here on, each
                ' slot compares its total with the slot directly above it.
                If CurrentLeaderboard.Count - 1 >= StartingIndex + 1 Then
                    ' Totals are compared for exact Double equality. A different total sets the
                    ' rank to the slot's own position, which skips the ranks used by a tie. Totals
                    ' 90, 80, 80, 70 from offset 0 show 1, 2, =2, 4.
                    If CurrentLeaderboard.ElementAt(StartingIndex + 1).Value <> CurrentLeaderboard.ElementAt(StartingIndex).Value Then
                        CurrentRank = StartingIndex + 2
                        TextBlockFullLeaderboardPlayerOrder1.Text = CurrentRank
                    Else
                        ' An equal total reuses the rank left by the slot above, whether that rank
                        ' was set there or carried further up.
                        TextBlockFullLeaderboardPlayerOrder1.Text = "=" & CurrentRank
                    End If

                    TextBlockFullLeaderboardPlayerName1.Text = CurrentLeaderboard.ElementAt(StartingIndex + 1).Key
                    TextBlockFullLeaderboardPlayerTotal1.Text = CurrentLeaderboard.ElementAt(StartingIndex + 1).Value

                    If ShowTeamNames And PlayerTeams.ContainsKey(CurrentLeaderboard.ElementAt(StartingIndex + 1).Key) Then
                        If Controller.Preferences.ClubLogoLeaderboards And ClubLogoImageList.ContainsKey(PlayerTeams(CurrentLeaderboard.ElementAt(StartingIndex + 1).Key)) Then
                            ImageFullLeaderboardClubLogo1.Source = Controller.LoadImageIntoCache(ClubLogoImageList(PlayerTeams(CurrentLeaderboard.ElementAt(StartingIndex + 1).Key)), 300)
                        Else
                            TextBlockFullLeaderboardTeamName1.Text = PlayerTeams(CurrentLeaderboard.ElementAt(StartingIndex + 1).Key)
                        End If
                    End If

                End If

                ' Slot 2 follows the same pattern at offset + 2, compared with the entry at offset
                ' + 1.
                TextBlockFullLeaderboardPlayerOrder2.Text = ""
                TextBlockFullLeaderboardPlayerName2.Text = ""
                TextBlockFullLeaderboardPlayerTotal2.Text = ""
                TextBlockFullLeaderboardTeamName2.Text = ""
                ImageFullLeaderboardClubLogo2.Source = Nothing
                If CurrentLeaderboard.Count - 1 >= StartingIndex + 2 Then
                    ' In the 90, 80, 80, 70 example, this is the second 80. It equals the slot
                    ' above, so it shows "=2".
                    If CurrentLeaderboard.ElementAt(StartingIndex + 2).Value <> CurrentLeaderboard.ElementAt(StartingIndex + 1).Value Then
                        CurrentRank = StartingIndex + 3
                        TextBlockFullLeaderboardPlayerOrder2.Text = CurrentRank
                    Else
                        TextBlockFullLeaderboardPlayerOrder2.Text = "=" & CurrentRank
                    End If

                    TextBlockFullLeaderboardPlayerName2.Text = CurrentLeaderboard.ElementAt(StartingIndex + 2).Key
                    TextBlockFullLeaderboardPlayerTotal2.Text = CurrentLeaderboard.ElementAt(StartingIndex + 2).Value

                    If ShowTeamNames And PlayerTeams.ContainsKey(CurrentLeaderboard.ElementAt(StartingIndex + 2).Key) Then
                        If Controller.Preferences.ClubLogoLeaderboards And ClubLogoImageList.ContainsKey(PlayerTeams(CurrentLeaderboard.ElementAt(StartingIndex + 2).Key)) Then
                            ImageFullLeaderboardClubLogo2.Source = Controller.LoadImageIntoCache(ClubLogoImageList(PlayerTeams(CurrentLeaderboard.ElementAt(StartingIndex + 2).Key)), 300)
                        Else
                            TextBlockFullLeaderboardTeamName2.Text = PlayerTeams(CurrentLeaderboard.ElementAt(StartingIndex + 2).Key)
                        End If
                    End If
                End If

                ' Slot 3 handles offset + 3. In the same example, 70 differs from 80, so the rank
                ' jumps to 4.
                TextBlockFullLeaderboardPlayerOrder3.Text = ""
                TextBlockFullLeaderboardPlayerName3.Text = ""
                TextBlockFullLeaderboardPlayerTotal3.Text = ""
                TextBlockFullLeaderboardTeamName3.Text = ""
                ImageFullLeaderboardClubLogo3.Source = Nothing
                If CurrentLeaderboard.Count - 1 >= StartingIndex + 3 Then
                    If CurrentLeaderboard.ElementAt(StartingIndex + 3).Value <> CurrentLeaderboard.ElementAt(StartingIndex + 2).Value Then
                        CurrentRank = StartingIndex + 4
                        TextBlockFullLeaderboardPlayerOrder3.Text = CurrentRank
                    Else
                        TextBlockFullLeaderboardPlayerOrder3.Text = "=" & CurrentRank
                    End If

                    TextBlockFullLeaderboardPlayerName3.Text = CurrentLeaderboard.ElementAt(StartingIndex + 3).Key
                    TextBlockFullLeaderboardPlayerTotal3.Text = CurrentLeaderboard.ElementAt(StartingIndex + 3).Value

                    If ShowTeamNames And PlayerTeams.ContainsKey(CurrentLeaderboard.ElementAt(StartingIndex + 3).Key) Then
                        If Controller.Preferences.ClubLogoLeaderboards And ClubLogoImageList.ContainsKey(PlayerTeams(CurrentLeaderboard.ElementAt(StartingIndex + 3).Key)) Then
                            ImageFullLeaderboardClubLogo3.Source = Controller.LoadImageIntoCache(ClubLogoImageList(PlayerTeams(CurrentLeaderboard.ElementAt(StartingIndex + 3).Key)), 300)
                        Else
                            TextBlockFullLeaderboardTeamName3.Text = PlayerTeams(CurrentLeaderboard.ElementAt(StartingIndex + 3).Key)
                        End If
                    End If
                End If

                ' Slot 4 handles offset + 4, ranked against offset + 3.
                TextBlockFullLeaderboardPlayerOrder4.Text = ""
                TextBlockFullLeaderboardPlayerName4.Text = ""
                TextBlockFullLeaderboardPlayerTotal4.Text = ""
                TextBlockFullLeaderboardTeamName4.Text = ""
                ImageFullLeaderboardClubLogo4.Source = Nothing
                If CurrentLeaderboard.Count - 1 >= StartingIndex + 4 Then
                    If CurrentLeaderboard.ElementAt(StartingIndex + 4).Value <> CurrentLeaderboard.ElementAt(StartingIndex + 3).Value Then
                        CurrentRank = StartingIndex + 5
                        TextBlockFullLeaderboardPlayerOrder4.Text = CurrentRank
                    Else
                        TextBlockFullLeaderboardPlayerOrder4.Text = "=" & CurrentRank
                    End If

                    TextBlockFullLeaderboardPlayerName4.Text = CurrentLeaderboard.ElementAt(StartingIndex + 4).Key
                    TextBlockFullLeaderboardPlayerTotal4.Text = CurrentLeaderboard.ElementAt(StartingIndex + 4).Value

                    If ShowTeamNames And PlayerTeams.ContainsKey(CurrentLeaderboard.ElementAt(StartingIndex + 4).Key) Then
                        If Controller.Preferences.ClubLogoLeaderboards And ClubLogoImageList.ContainsKey(PlayerTeams(CurrentLeaderboard.ElementAt(StartingIndex + 4).Key)) Then
                            ImageFullLeaderboardClubLogo4.Source = Controller.LoadImageIntoCache(ClubLogoImageList(PlayerTeams(CurrentLeaderboard.ElementAt(StartingIndex + 4).Key)), 300)
                        Else
                            TextBlockFullLeaderboardTeamName4.Text = PlayerTeams(CurrentLeaderboard.ElementAt(StartingIndex + 4).Key)
                        End If
                    End If
                End If


                ' Slot 5 handles offset + 5, ranked against offset + 4.
                TextBlockFullLeaderboardPlayerOrder5.Text = ""
                TextBlockFullLeaderboardPlayerName5.Text = ""
                TextBlockFullLeaderboardPlayerTotal5.Text = ""
                TextBlockFullLeaderboardTeamName5.Text = ""
                ImageFullLeaderboardClubLogo5.Source = Nothing
                If CurrentLeaderboard.Count - 1 >= StartingIndex + 5 Then
                    If CurrentLeaderboard.ElementAt(StartingIndex + 5).Value <> CurrentLeaderboard.ElementAt(StartingIndex + 4).Value Then
                        CurrentRank = StartingIndex + 6
                        TextBlockFullLeaderboardPlayerOrder5.Text = CurrentRank
                    Else
                        TextBlockFullLeaderboardPlayerOrder5.Text = "=" & CurrentRank
                    End If

                    TextBlockFullLeaderboardPlayerName5.Text = CurrentLeaderboard.ElementAt(StartingIndex + 5).Key
                    TextBlockFullLeaderboardPlayerTotal5.Text = CurrentLeaderboard.ElementAt(StartingIndex + 5).Value

                    If ShowTeamNames And PlayerTeams.ContainsKey(CurrentLeaderboard.ElementAt(StartingIndex + 5).Key) Then
                        If Controller.Preferences.ClubLogoLeaderboards And ClubLogoImageList.ContainsKey(PlayerTeams(CurrentLeaderboard.ElementAt(StartingIndex + 5).Key)) Then
                            ImageFullLeaderboardClubLogo5.Source = Controller.LoadImageIntoCache(ClubLogoImageList(PlayerTeams(CurrentLeaderboard.ElementAt(StartingIndex + 5).Key)), 300)
                        Else
                            TextBlockFullLeaderboardTeamName5.Text = PlayerTeams(CurrentLeaderboard.ElementAt(StartingIndex + 5).Key)
                        End If
                    End If
                End If

                ' Slot 6 handles offset + 6, ranked against offset + 5.
                TextBlockFullLeaderboardPlayerOrder6.Text = ""
                TextBlockFullLeaderboardPlayerName6.Text = ""
                TextBlockFullLeaderboardPlayerTotal6.Text = ""
                TextBlockFullLeaderboardTeamName6.Text = ""
                ImageFullLeaderboardClubLogo6.Source = Nothing
                If CurrentLeaderboard.Count - 1 >= StartingIndex + 6 Then
                    If CurrentLeaderboard.ElementAt(StartingIndex + 6).Value <> CurrentLeaderboard.ElementAt(StartingIndex + 5).Value Then
                        CurrentRank = StartingIndex + 7
                        TextBlockFullLeaderboardPlayerOrder6.Text = CurrentRank
                    Else
                        TextBlockFullLeaderboardPlayerOrder6.Text = "=" & CurrentRank
                    End If

                    TextBlockFullLeaderboardPlayerName6.Text = CurrentLeaderboard.ElementAt(StartingIndex + 6).Key
                    TextBlockFullLeaderboardPlayerTotal6.Text = CurrentLeaderboard.ElementAt(StartingIndex + 6).Value

                    If ShowTeamNames And PlayerTeams.ContainsKey(CurrentLeaderboard.ElementAt(StartingIndex + 6).Key) Then
                        If Controller.Preferences.ClubLogoLeaderboards And ClubLogoImageList.ContainsKey(PlayerTeams(CurrentLeaderboard.ElementAt(StartingIndex + 6).Key)) Then
                            ImageFullLeaderboardClubLogo6.Source = Controller.LoadImageIntoCache(ClubLogoImageList(PlayerTeams(CurrentLeaderboard.ElementAt(StartingIndex + 6).Key)), 300)
                        Else
                            TextBlockFullLeaderboardTeamName6.Text = PlayerTeams(CurrentLeaderboard.ElementAt(StartingIndex + 6).Key)
                        End If
                    End If
                End If

                ' Slot 7 handles offset + 7, ranked against offset + 6.
                TextBlockFullLeaderboardPlayerOrder7.Text = ""
                TextBlockFullLeaderboardPlayerName7.Text = ""
                TextBlockFullLeaderboardPlayerTotal7.Text = ""
                TextBlockFullLeaderboardTeamName7.Text = ""
                ImageFullLeaderboardClubLogo7.Source = Nothing
                If CurrentLeaderboard.Count - 1 >= StartingIndex + 7 Then
                    If CurrentLeaderboard.ElementAt(StartingIndex + 7).Value <> CurrentLeaderboard.ElementAt(StartingIndex + 6).Value Then
                        CurrentRank = StartingIndex + 8
                        TextBlockFullLeaderboardPlayerOrder7.Text = CurrentRank
                    Else
                        TextBlockFullLeaderboardPlayerOrder7.Text = "=" & CurrentRank
                    End If

                    TextBlockFullLeaderboardPlayerName7.Text = CurrentLeaderboard.ElementAt(StartingIndex + 7).Key
                    TextBlockFullLeaderboardPlayerTotal7.Text = CurrentLeaderboard.ElementAt(StartingIndex + 7).Value

                    If ShowTeamNames And PlayerTeams.ContainsKey(CurrentLeaderboard.ElementAt(StartingIndex + 7).Key) Then
                        If Controller.Preferences.ClubLogoLeaderboards And ClubLogoImageList.ContainsKey(PlayerTeams(CurrentLeaderboard.ElementAt(StartingIndex + 7).Key)) Then
                            ImageFullLeaderboardClubLogo7.Source = Controller.LoadImageIntoCache(ClubLogoImageList(PlayerTeams(CurrentLeaderboard.ElementAt(StartingIndex + 7).Key)), 300)
                        Else
                            TextBlockFullLeaderboardTeamName7.Text = PlayerTeams(CurrentLeaderboard.ElementAt(StartingIndex + 7).Key)
                        End If
                    End If
                End If

                ' Slot 8 handles offset + 8, ranked against offset + 7.
                TextBlockFullLeaderboardPlayerOrder8.Text = ""
                TextBlockFullLeaderboardPlayerName8.Text = ""
                TextBlockFullLeaderboardPlayerTotal8.Text = ""
                TextBlockFullLeaderboardTeamName8.Text = ""
                ImageFullLeaderboardClubLogo8.Source = Nothing
                If CurrentLeaderboard.Count - 1 >= StartingIndex + 8 Then
                    If CurrentLeaderboard.ElementAt(StartingIndex + 8).Value <> CurrentLeaderboard.ElementAt(StartingIndex + 7).Value Then
                        CurrentRank = StartingIndex + 9
                        TextBlockFullLeaderboardPlayerOrder8.Text = CurrentRank
                    Else
                        TextBlockFullLeaderboardPlayerOrder8.Text = "=" & CurrentRank
                    End If

                    TextBlockFullLeaderboardPlayerName8.Text = CurrentLeaderboard.ElementAt(StartingIndex + 8).Key
                    TextBlockFullLeaderboardPlayerTotal8.Text = CurrentLeaderboard.ElementAt(StartingIndex + 8).Value

                    If ShowTeamNames And PlayerTeams.ContainsKey(CurrentLeaderboard.ElementAt(StartingIndex + 8).Key) Then
                        If Controller.Preferences.ClubLogoLeaderboards And ClubLogoImageList.ContainsKey(PlayerTeams(CurrentLeaderboard.ElementAt(StartingIndex + 8).Key)) Then
                            ImageFullLeaderboardClubLogo8.Source = Controller.LoadImageIntoCache(ClubLogoImageList(PlayerTeams(CurrentLeaderboard.ElementAt(StartingIndex + 8).Key)), 300)
                        Else
                            TextBlockFullLeaderboardTeamName8.Text = PlayerTeams(CurrentLeaderboard.ElementAt(StartingIndex + 8).Key)
                        End If
                    End If
                End If

                ' Slot 9 is the last. Ten slots match the step of 10 used in the paging and range
                ' checks above.
                TextBlockFullLeaderboardPlayerOrder9.Text = ""
                TextBlockFullLeaderboardPlayerName9.Text = ""
                TextBlockFullLeaderboardPlayerTotal9.Text = ""
                TextBlockFullLeaderboardTeamName9.Text = ""
                ImageFullLeaderboardClubLogo9.Source = Nothing
                If CurrentLeaderboard.Count - 1 >= StartingIndex + 9 Then
                    If CurrentLeaderboard.ElementAt(StartingIndex + 9).Value <> CurrentLeaderboard.ElementAt(StartingIndex + 8).Value Then
                        ' A distinct total in the last slot gets rank offset + 10, which is also
                        ' the page's end value when the page is full.
                        CurrentRank = StartingIndex + 10
                        TextBlockFullLeaderboardPlayerOrder9.Text = CurrentRank
                    Else
                        TextBlockFullLeaderboardPlayerOrder9.Text = "=" & CurrentRank
                    End If

                    TextBlockFullLeaderboardPlayerName9.Text = CurrentLeaderboard.ElementAt(StartingIndex + 9).Key
                    TextBlockFullLeaderboardPlayerTotal9.Text = CurrentLeaderboard.ElementAt(StartingIndex + 9).Value

                    If ShowTeamNames And PlayerTeams.ContainsKey(CurrentLeaderboard.ElementAt(StartingIndex + 9).Key) Then
                        If Controller.Preferences.ClubLogoLeaderboards And ClubLogoImageList.ContainsKey(PlayerTeams(CurrentLeaderboard.ElementAt(StartingIndex + 9).Key)) Then
                            ImageFullLeaderboardClubLogo9.Source = Controller.LoadImageIntoCache(ClubLogoImageList(PlayerTeams(CurrentLeaderboard.ElementAt(StartingIndex + 9).Key)), 300)
                        Else
                            TextBlockFullLeaderboardTeamName9.Text = PlayerTeams(CurrentLeaderboard.ElementAt(StartingIndex + 9).Key)
                        End If
                    End If
                End If

        Catch ex As Exception
            ' Errors are logged with a fixed context label and the exception before the user sees
            ' them.
            Controller.LogEvent("FullLeaderboard - Update", ex)
            ' This is the WPF MessageBox from System.Windows. It shows only the exception message
            ' and blocks until it is closed.
            MessageBox.Show("Error: " & ex.Message, "Error")
        End Try
    End Sub

End Class
