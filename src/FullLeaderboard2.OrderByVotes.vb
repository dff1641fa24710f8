' Renders one page of up to ten leaderboard entries, starting at StartingIndex, into ten fixed
' sets of row controls. It also fills a start, end and total range summary and sets the state of
' the previous and next links. Entries are read by position with ElementAt, and each rank comes
' from comparing a total with the one before it, so ranks only come out right when Leaderboard is
' already in total order. CurrentItem carries the shared rank of a run of ties from row to row.
' Each row shows a club logo or a team name, and any exception is logged and reported in a message
' box.
Imports System.Windows
Partial Public Class FullLeaderboard2
    Inherits System.Windows.Controls.UserControl


    ''' <summary>
    ''' Reads StartingIndex, Leaderboard, PlayerTeams, ShowTeamNames and ClubLogoImageList without
    ''' changing any of them; its only effects are on this page's controls. StartingIndex is a
    ''' zero-based position in Leaderboard, while every number shown to the user is one-based.
    ''' </summary>
    Private Sub UpdateLeaderboardOrderByVotes()
        Try

            ' Cleared first so that a range from an earlier page does not remain when the count
            ' check below skips filling these texts.
            TextBlockFullLeaderboardDescStartPlayer.Text = ""
            TextBlockFullLeaderboardDescEndPlayer.Text = ""
            TextBlockFullLeaderboardDescTotalPlayer.Text = ""

            ' Next is disabled when position StartingIndex + 10, the first entry of the following
            ' page, does not exist. With 25 entries, StartingIndex 10 gives 20 > 24, which is
            ' false, so Next is left alone; StartingIndex 20 gives 30 > 24 and disables it.
            ' Neither this check nor the one for Previous ever sets IsEnabled back to True.
            If StartingIndex + 10 > Leaderboard.Count - 1 Then
                HyperlinkFullLeaderboardNext.IsEnabled = False
            End If

            ' Previous is disabled when stepping back ten would go below position 0, which holds
            ' for any StartingIndex from 0 to 9.
            If StartingIndex - 10 < 0 Then
                HyperlinkFullLeaderboardPrevious.IsEnabled = False
            End If

            ' With no entries, the range texts stay empty, and the ten rows below are still blanked
            ' so they do not keep whatever they showed before.
            If Leaderboard.Count > 0 Then
                ' Shown one-based. The Integer becomes text through Visual Basic's implicit
                ' conversion, as with every other number assigned to Text in this method.
                TextBlockFullLeaderboardDescStartPlayer.Text = StartingIndex + 1
                ' The end of the range is capped at the entry count. With 25 entries and
                ' StartingIndex 20, 30 > 25, so the end shows 25. With exactly 30 entries, 30 > 30
                ' is false and the other branch shows the same value, 30.
                If StartingIndex + 10 > Leaderboard.Count Then
                    TextBlockFullLeaderboardDescEndPlayer.Text = Leaderboard.Count
                Else
                    TextBlockFullLeaderboardDescEndPlayer.Text = StartingIndex + 10

                End If
                ' The total is the entry count of Leaderboard, so it includes players on every
                ' page, not only this one.
                TextBlockFullLeaderboardDescTotalPlayer.Text = Leaderboard.Count
            End If

                ' CurrentItem holds the shared rank of the current run of equal totals, so every tied row
                ' below it repeats that number. For example, three equal totals starting at
                ' position 4 show "4", "=4", "=4".
                Dim CurrentItem As Integer = 1


                ' Each of the ten rows is blanked, logo included, before its entry check, so a row
                ' past the end of Leaderboard shows nothing instead of the previous page's player.
                TextBlockFullLeaderboardPlayerOrder0.Text = ""
                TextBlockFullLeaderboardPlayerName0.Text = ""
                TextBlockFullLeaderboardPlayerTotal0.Text = ""
                TextBlockFullLeaderboardTeamName0.Text = ""
                ImageFullLeaderboardClubLogo0.Source = Nothing
                ' Row 0 is compared with the entries before StartingIndex, so on a later page it
                ' shows the shared rank with "=" when its total equals the last row of the
                ' previous page. This row also sets CurrentItem to that rank for this page.
                If Leaderboard.Count - 1 >= (StartingIndex) Then
                    ' Starts from row 0's own one-based position and steps back while the entry
                    ' just before the candidate rank has the same total. For example, with
                    ' StartingIndex 10 and equal totals at positions 8, 9 and 10 but not 7,
                    ' CurrentItem goes 11, 10, 9 and stops, so row 0 shows "=9". The CurrentItem >
                    ' 1 test keeps ElementAt from being asked for position -1.
                    CurrentItem = StartingIndex + 1
                    Do While CurrentItem > 1 AndAlso Leaderboard.ElementAt(CurrentItem - 2).Value = Leaderboard.ElementAt(StartingIndex).Value
                        CurrentItem -= 1
                    Loop
                    ' An unchanged CurrentItem means no earlier entry ties with row 0, so the row
                    ' gets a plain rank. On the first page this always holds, because CurrentItem
                    ' starts at 1 and the loop cannot run.
                    If CurrentItem = StartingIndex + 1 Then
                        TextBlockFullLeaderboardPlayerOrder0.Text = CurrentItem
                    Else
                        TextBlockFullLeaderboardPlayerOrder0.Text = "=" & CurrentItem
                    End If
                    ' Key is shown as the player name and Value as the total; Value is also what
                    ' every tie comparison in this method uses.
                    TextBlockFullLeaderboardPlayerName0.Text = Leaderboard.ElementAt(StartingIndex).Key
                    TextBlockFullLeaderboardPlayerTotal0.Text = Leaderboard.ElementAt(StartingIndex).Value
                    ' The team cell is filled only when team names are enabled and the player has
                    ' a team entry. Because And does not short-circuit, PlayerTeams.ContainsKey
                    ' runs even when ShowTeamNames is False. The PlayerTeams lookups inside are
                    ' reached only after ContainsKey has returned True.
                    If ShowTeamNames And PlayerTeams.ContainsKey(Leaderboard.ElementAt(StartingIndex).Key) Then
                        ' A logo and a team name are never set together. The logo is used when the
                        ' club logo preference is on and ClubLogoImageList has an entry for the
                        ' team. Otherwise the team name text is shown, including when the
                        ' preference is on but no logo is listed. The image comes from
                        ' Controller.LoadImageIntoCache with the argument 300.
                        If Controller.Preferences().ClubLogoLeaderboards() And ClubLogoImageList.ContainsKey(PlayerTeams(Leaderboard.ElementAt(StartingIndex).Key)) Then
                            ImageFullLeaderboardClubLogo0.Source = Controller.LoadImageIntoCache(ClubLogoImageList(PlayerTeams(Leaderboard.ElementAt(StartingIndex).Key)), 300)
                        Else
                            TextBlockFullLeaderboardTeamName0.Text = PlayerTeams(Leaderboard.ElementAt(StartingIndex).Key)
                        End If
                    End If

                End If

                TextBlockFullLeaderboardPlayerOrder1.Text = ""
                TextBlockFullLeaderboardPlayerName1.Text = ""
                TextBlockFullLeaderboardPlayerTotal1.Text = ""
                TextBlockFullLeaderboardTeamName1.Text = ""
                ImageFullLeaderboardClubLogo1.Source = Nothing
                ' Rows 1 to 9 each compare their total with the row directly above. A different
                ' total starts a new run whose rank is the row's own one-based position; an equal
                ' total repeats CurrentItem with "=". With totals 50, 40, 40 from StartingIndex 0,
                ' the rows show "1", "2", "=2".
                If Leaderboard.Count - 1 >= (StartingIndex + 1) Then
                    If Leaderboard.ElementAt(StartingIndex + 1).Value <> Leaderboard.ElementAt(StartingIndex).Value Then
                        ' CurrentItem changes only at the start of a new run, which is how a tie
                        ' spanning several rows keeps the rank of its first row.
                        CurrentItem = StartingIndex + 2
                        TextBlockFullLeaderboardPlayerOrder1.Text = CurrentItem
                    Else
                        TextBlockFullLeaderboardPlayerOrder1.Text = "=" & CurrentItem
                    End If
                    TextBlockFullLeaderboardPlayerName1.Text = Leaderboard.ElementAt(StartingIndex + 1).Key
                    TextBlockFullLeaderboardPlayerTotal1.Text = Leaderboard.ElementAt(StartingIndex + 1).Value
                    If ShowTeamNames And PlayerTeams.ContainsKey(Leaderboard.ElementAt(StartingIndex + 1).Key) Then
                        If Controller.Preferences().ClubLogoLeaderboards() And ClubLogoImageList.ContainsKey(PlayerTeams(Leaderboard.ElementAt(StartingIndex + 1).Key)) Then
                            ImageFullLeaderboardClubLogo1.Source = Controller.LoadImageIntoCache(ClubLogoImageList(PlayerTeams(Leaderboard.ElementAt(StartingIndex + 1).Key)), 300)
                        Else
                            TextBlockFullLeaderboardTeamName1.Text = PlayerTeams(Leaderboard.ElementAt(StartingIndex + 1).Key)
                        End If
                    End If

                End If


                TextBlockFullLeaderboardPlayerOrder2.Text = ""
                TextBlockFullLeaderboardPlayerName2.Text = ""
                TextBlockFullLeaderboardPlayerTotal2.Text = ""
                TextBlockFullLeaderboardTeamName2.Text = ""
                ImageFullLeaderboardClubLogo2.Source = Nothing
                ' When rows 0, 1 and 2 all tie, this row still shows the rank that CurrentItem got
                ' from the backward search for row 0.
                If Leaderboard.Count - 1 >= (StartingIndex + 2) Then
                    If Leaderboard.ElementAt(StartingIndex + 2).Value <> Leaderboard.ElementAt(StartingIndex + 1).Value Then
                        CurrentItem = StartingIndex + 3
                        TextBlockFullLeaderboardPlayerOrder2.Text = CurrentItem
                    Else
                        TextBlockFullLeaderboardPlayerOrder2.Text = "=" & CurrentItem
                    End If
                    TextBlockFullLeaderboardPlayerName2.Text = Leaderboard.ElementAt(StartingIndex + 2).Key
                    TextBlockFullLeaderboardPlayerTotal2.Text = Leaderboard.ElementAt(StartingIndex + 2).Value
                    If ShowTeamNames And PlayerTeams.ContainsKey(Leaderboard.ElementAt(StartingIndex + 2).Key) Then
                        If Controller.Preferences().ClubLogoLeaderboards() And ClubLogoImageList.ContainsKey(PlayerTeams(Leaderboard.ElementAt(StartingIndex + 2).Key)) Then
                            ImageFullLeaderboardClubLogo2.Source = Controller.LoadImageIntoCache(ClubLogoImageList(PlayerTeams(Leaderboard.ElementAt(StartingIndex + 2).Key)), 300)
                        Else
                            TextBlockFullLeaderboardTeamName2.Text = PlayerTeams(Leaderboard.ElementAt(StartingIndex + 2).Key)
                        End If
                    End If


                End If


                TextBlockFullLeaderboardPlayerOrder3.Text = ""
                TextBlockFullLeaderboardPlayerName3.Text = ""
                TextBlockFullLeaderboardPlayerTotal3.Text = ""
                TextBlockFullLeaderboardTeamName3.Text = ""
                ImageFullLeaderboardClubLogo3.Source = Nothing
                ' Same comparison as the rows above, one position further on; the rank written on
                ' a new run here is StartingIndex + 4.
                If Leaderboard.Count - 1 >= (StartingIndex + 3) Then
                    If Leaderboard.ElementAt(StartingIndex + 3).Value <> Leaderboard.ElementAt(StartingIndex + 2).Value Then
                        CurrentItem = StartingIndex + 4
                        TextBlockFullLeaderboardPlayerOrder3.Text = CurrentItem
                    Else
                        TextBlockFullLeaderboardPlayerOrder3.Text = "=" & CurrentItem
                    End If
                    TextBlockFullLeaderboardPlayerName3.Text = Leaderboard.ElementAt(StartingIndex + 3).Key
                    TextBlockFullLeaderboardPlayerTotal3.Text = Leaderboard.ElementAt(StartingIndex + 3).Value
                    If ShowTeamNames And PlayerTeams.ContainsKey(Leaderboard.ElementAt(StartingIndex + 3).Key) Then
                        If Controller.Preferences().ClubLogoLeaderboards() And ClubLogoImageList.ContainsKey(PlayerTeams(Leaderboard.ElementAt(StartingIndex + 3).Key)) Then
                            ImageFullLeaderboardClubLogo3.Source = Controller.LoadImageIntoCache(ClubLogoImageList(PlayerTeams(Leaderboard.ElementAt(StartingIndex + 3).Key)), 300)
                        Else
                            TextBlockFullLeaderboardTeamName3.Text = PlayerTeams(Leaderboard.ElementAt(StartingIndex + 3).Key)
                        End If
                    End If

                End If


                ' Rows 4 to 9 repeat the same block, with the offsets and rank values shifted by
                ' one each time. A change to ranking or team display has to be made in every row
                ' block, row 0 included, or the rows will disagree.
                TextBlockFullLeaderboardPlayerOrder4.Text = ""
                TextBlockFullLeaderboardPlayerName4.Text = ""
                TextBlockFullLeaderboardPlayerTotal4.Text = ""
                TextBlockFullLeaderboardTeamName4.Text = ""
                ImageFullLeaderboardClubLogo4.Source = Nothing
                If Leaderboard.Count - 1 >= (StartingIndex + 4) Then
                    If Leaderboard.ElementAt(StartingIndex + 4).Value <> Leaderboard.ElementAt(StartingIndex + 3).Value Then
                        CurrentItem = StartingIndex + 5
                        TextBlockFullLeaderboardPlayerOrder4.Text = CurrentItem
                    Else
                        TextBlockFullLeaderboardPlayerOrder4.Text = "=" & CurrentItem
                    End If
                    TextBlockFullLeaderboardPlayerName4.Text = Leaderboard.ElementAt(StartingIndex + 4).Key
                    TextBlockFullLeaderboardPlayerTotal4.Text = Leaderboard.ElementAt(StartingIndex + 4).Value
                    If ShowTeamNames And PlayerTeams.ContainsKey(Leaderboard.ElementAt(StartingIndex + 4).Key) Then
                        If Controller.Preferences().ClubLogoLeaderboards() And ClubLogoImageList.ContainsKey(PlayerTeams(Leaderboard.ElementAt(StartingIndex + 4).Key)) Then
                            ImageFullLeaderboardClubLogo4.Source = Controller.LoadImageIntoCache(ClubLogoImageList(PlayerTeams(Leaderboard.ElementAt(StartingIndex + 4).Key)), 300)
                        Else
                            TextBlockFullLeaderboardTeamName4.Text = PlayerTeams(Leaderboard.ElementAt(StartingIndex + 4).Key)
                        End If
                    End If

                End If


                TextBlockFullLeaderboardPlayerOrder5.Text = ""
                TextBlockFullLeaderboardPlayerName5.Text = ""
                TextBlockFullLeaderboardPlayerTotal5.Text = ""
                TextBlockFullLeaderboardTeamName5.Text = ""
                ImageFullLeaderboardClubLogo5.Source = Nothing
                ' Rows whose positions are at or past Leaderboard.Count are skipped entirely, so
                ' ElementAt is never asked for a position that does not exist.
                If Leaderboard.Count - 1 >= (StartingIndex + 5) Then
                    If Leaderboard.ElementAt(StartingIndex + 5).Value <> Leaderboard.ElementAt(StartingIndex + 4).Value Then
                        CurrentItem = StartingIndex + 6
                        TextBlockFullLeaderboardPlayerOrder5.Text = CurrentItem
                    Else
                        TextBlockFullLeaderboardPlayerOrder5.Text = "=" & CurrentItem
                    End If
                    TextBlockFullLeaderboardPlayerName5.Text = Leaderboard.ElementAt(StartingIndex + 5).Key
                    TextBlockFullLeaderboardPlayerTotal5.Text = Leaderboard.ElementAt(StartingIndex + 5).Value
                    If ShowTeamNames And PlayerTeams.ContainsKey(Leaderboard.ElementAt(StartingIndex + 5).Key) Then
                        If Controller.Preferences().ClubLogoLeaderboards() And ClubLogoImageList.ContainsKey(PlayerTeams(Leaderboard.ElementAt(StartingIndex + 5).Key)) Then
                            ImageFullLeaderboardClubLogo5.Source = Controller.LoadImageIntoCache(ClubLogoImageList(PlayerTeams(Leaderboard.ElementAt(StartingIndex + 5).Key)), 300)
                        Else
                            TextBlockFullLeaderboardTeamName5.Text = PlayerTeams(Leaderboard.ElementAt(StartingIndex + 5).Key)
                        End If
                    End If

                End If


                TextBlockFullLeaderboardPlayerOrder6.Text = ""
                TextBlockFullLeaderboardPlayerName6.Text = ""
                TextBlockFullLeaderboardPlayerTotal6.Text = ""
                TextBlockFullLeaderboardTeamName6.Text = ""
                ImageFullLeaderboardClubLogo6.Source = Nothing
                ' A tie run can carry across several blocks. If rows 3 through 6 share a total and
                ' row 3 differs from row 2, rows 4, 5 and 6 all show "=" followed by row 3's rank,
                ' StartingIndex + 4.
                If Leaderboard.Count - 1 >= (StartingIndex + 6) Then
                    If Leaderboard.ElementAt(StartingIndex + 6).Value <> Leaderboard.ElementAt(StartingIndex + 5).Value Then
                        CurrentItem = StartingIndex + 7
                        TextBlockFullLeaderboardPlayerOrder6.Text = CurrentItem
                    Else
                        TextBlockFullLeaderboardPlayerOrder6.Text = "=" & CurrentItem
                    End If
                    TextBlockFullLeaderboardPlayerName6.Text = Leaderboard.ElementAt(StartingIndex + 6).Key
                    TextBlockFullLeaderboardPlayerTotal6.Text = Leaderboard.ElementAt(StartingIndex + 6).Value
                    If ShowTeamNames And PlayerTeams.ContainsKey(Leaderboard.ElementAt(StartingIndex + 6).Key) Then
                        If Controller.Preferences().ClubLogoLeaderboards() And ClubLogoImageList.ContainsKey(PlayerTeams(Leaderboard.ElementAt(StartingIndex + 6).Key)) Then
                            ImageFullLeaderboardClubLogo6.Source = Controller.LoadImageIntoCache(ClubLogoImageList(PlayerTeams(Leaderboard.ElementAt(StartingIndex + 6).Key)), 300)
                        Else
                            TextBlockFullLeaderboardTeamName6.Text = PlayerTeams(Leaderboard.ElementAt(StartingIndex + 6).Key)
                        End If
                    End If

                End If


                TextBlockFullLeaderboardPlayerOrder7.Text = ""
                TextBlockFullLeaderboardPlayerName7.Text = ""
                TextBlockFullLeaderboardPlayerTotal7.Text = ""
                TextBlockFullLeaderboardTeamName7.Text = ""
                ImageFullLeaderboardClubLogo7.Source = Nothing
                If Leaderboard.Count - 1 >= (StartingIndex + 7) Then
                    If Leaderboard.ElementAt(StartingIndex + 7).Value <> Leaderboard.ElementAt(StartingIndex + 6).Value Then
                        CurrentItem = StartingIndex + 8
                        TextBlockFullLeaderboardPlayerOrder7.Text = CurrentItem
                    Else
                        TextBlockFullLeaderboardPlayerOrder7.Text = "=" & CurrentItem
                    End If
                    TextBlockFullLeaderboardPlayerName7.Text = Leaderboard.ElementAt(StartingIndex + 7).Key
                    TextBlockFullLeaderboardPlayerTotal7.Text = Leaderboard.ElementAt(StartingIndex + 7).Value
                    If ShowTeamNames And PlayerTeams.ContainsKey(Leaderboard.ElementAt(StartingIndex + 7).Key) Then
                        If Controller.Preferences().ClubLogoLeaderboards() And ClubLogoImageList.ContainsKey(PlayerTeams(Leaderboard.ElementAt(StartingIndex + 7).Key)) Then
                            ImageFullLeaderboardClubLogo7.Source = Controller.LoadImageIntoCache(ClubLogoImageList(PlayerTeams(Leaderboard.ElementAt(StartingIndex + 7).Key)), 300)
                        Else
                            TextBlockFullLeaderboardTeamName7.Text = PlayerTeams(Leaderboard.ElementAt(StartingIndex + 7).Key)
                        End If
                    End If

                End If

                TextBlockFullLeaderboardPlayerOrder8.Text = ""
                TextBlockFullLeaderboardPlayerName8.Text = ""
                TextBlockFullLeaderboardPlayerTotal8.Text = ""
                TextBlockFullLeaderboardTeamName8.Text = ""
                ImageFullLeaderboardClubLogo8.Source = Nothing
                If Leaderboard.Count - 1 >= (StartingIndex + 8) Then
                    If Leaderboard.ElementAt(StartingIndex + 8).Value <> Leaderboard.ElementAt(StartingIndex + 7).Value Then
                        CurrentItem = StartingIndex + 9
                        TextBlockFullLeaderboardPlayerOrder8.Text = CurrentItem
                    Else
                        TextBlockFullLeaderboardPlayerOrder8.Text = "=" & CurrentItem
                    End If
                    TextBlockFullLeaderboardPlayerName8.Text = Leaderboard.ElementAt(StartingIndex + 8).Key
                    TextBlockFullLeaderboardPlayerTotal8.Text = Leaderboard.ElementAt(StartingIndex + 8).Value
                    If ShowTeamNames And PlayerTeams.ContainsKey(Leaderboard.ElementAt(StartingIndex + 8).Key) Then
                        If Controller.Preferences().ClubLogoLeaderboards() And ClubLogoImageList.ContainsKey(PlayerTeams(Leaderboard.ElementAt(StartingIndex + 8).Key)) Then
                            ImageFullLeaderboardClubLogo8.Source = Controller.LoadImageIntoCache(ClubLogoImageList(PlayerTeams(Leaderboard.ElementAt(StartingIndex + 8).Key)), 300)
                        Else
                            TextBlockFullLeaderboardTeamName8.Text = PlayerTeams(Leaderboard.ElementAt(StartingIndex + 8).Key)
                        End If
                    End If

                End If

                TextBlockFullLeaderboardPlayerOrder9.Text = ""
                TextBlockFullLeaderboardPlayerName9.Text = ""
                TextBlockFullLeaderboardPlayerTotal9.Text = ""
                TextBlockFullLeaderboardTeamName9.Text = ""
                ImageFullLeaderboardClubLogo9.Source = Nothing
                ' Last row on the page. On a final page with fewer than ten entries, this and the
                ' other trailing checks fail and those rows stay blank. On a new run, row 9's rank
                ' is StartingIndex + 10, matching the end of the range shown when the page is
                ' full.
                If Leaderboard.Count - 1 >= (StartingIndex + 9) Then
                    If Leaderboard.ElementAt(StartingIndex + 9).Value <> Leaderboard.ElementAt(StartingIndex + 8).Value Then
                        CurrentItem = StartingIndex + 10
                        TextBlockFullLeaderboardPlayerOrder9.Text = CurrentItem
                    Else
                        TextBlockFullLeaderboardPlayerOrder9.Text = "=" & CurrentItem
                    End If
                    TextBlockFullLeaderboardPlayerName9.Text = Leaderboard.ElementAt(StartingIndex + 9).Key
                    TextBlockFullLeaderboardPlayerTotal9.Text = Leaderboard.ElementAt(StartingIndex + 9).Value
                    If ShowTeamNames And PlayerTeams.ContainsKey(Leaderboard.ElementAt(StartingIndex + 9).Key) Then
                        If Controller.Preferences().ClubLogoLeaderboards() And ClubLogoImageList.ContainsKey(PlayerTeams(Leaderboard.ElementAt(StartingIndex + 9).Key)) Then
                            ImageFullLeaderboardClubLogo9.Source = Controller.LoadImageIntoCache(ClubLogoImageList(PlayerTeams(Leaderboard.ElementAt(StartingIndex + 9).Key)), 300)
                        Else
                            TextBlockFullLeaderboardTeamName9.Text = PlayerTeams(Leaderboard.ElementAt(StartingIndex + 9).Key)
                        End If
                    End If

                End If

        Catch ex As Exception
            ' Any exception stops the update where it happened. Rows already written keep their
            ' new values, and rows not yet reached keep whatever they held. The exception is
            ' logged under the "FullLeaderboard - Update" label.
            Controller.LogEvent("FullLeaderboard - Update", ex)
            ' The exception message is also shown to the user, prefixed with "Error: ".
            MessageBox.Show("Error: " + ex.Message, "Error")

        End Try

    End Sub

End Class
