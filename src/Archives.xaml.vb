' Shows a window for browsing, previewing, restoring and deleting archived vote files. Each
' subfolder of the archive folder is an archive group, and checking a group lists its files. Two
' fields carry the user's choice between handlers: SelectedArchive holds the checked group's
' folder name, and SelectedArchiveVoteFiles holds the checked file names without extension. Both
' are reset whenever either list is rebuilt. Paths are built by plain string concatenation, so the
' archive folder setting is expected to end with a path separator.
Imports System.IO
Imports Microsoft.Win32
Imports System.Windows
Imports System.Windows.Controls

Public Class Archives
    ''' <summary>
    ''' Supplies the folder settings, logging and file-name validation used by every handler below.
    ''' </summary>
    Private Controller As New Controller
    ''' <summary>
    ''' A single VoteClass is shared by preview, leaderboard and export. Each of them sets VoteFile
    ''' and calls ValidateAndGetVotes again before reading, so data from an earlier file is
    ''' replaced.
    ''' </summary>
    Public Votes As New VoteClass
    ''' <summary>
    ''' Holds only the group folder's name, not its path. An empty string means no group is
    ''' selected, and the delete and leaderboard checks test for that.
    ''' </summary>
    Private SelectedArchive As String = ""
    ''' <summary>
    ''' Filled and emptied by the Checked and Unchecked handlers. The file radios share one
    ''' GroupName, so the list normally holds a single name, and the handlers read item 0.
    ''' </summary>
    Private SelectedArchiveVoteFiles As New List(Of String)

    Sub New()
        InitializeComponent()

        UpdateArchiveList()

        ' Hidden until UpdateArchiveVoteFileList finds the selected group's folder, so the action
        ' buttons cannot run before a group is chosen.
        StackPanelArchiveActions.Visibility = Visibility.Hidden
    End Sub

    ''' <summary>
    ''' Rebuilds the group list from disk and clears every selection. Callers use it after creating
    ''' or deleting a group, so no stale group name survives.
    ''' </summary>
    Private Sub UpdateArchiveList()
        SelectedArchiveVoteFiles.Clear()
        StackPanelArchiveList.Children.Clear()
        StackPanelArchiveVoteFileList.Children.Clear()
        SelectedArchive = ""

        If Directory.Exists(Controller.Preferences.ProjectFolderVoteArchives) Then
            Dim ArchiveGroups As New List(Of String)
            ' GetDirectories returns full paths. Only the last folder name is shown on the radio
            ' and later used as SelectedArchive.
            ArchiveGroups = Directory.GetDirectories(Controller.Preferences.ProjectFolderVoteArchives).ToList
            ArchiveGroups.Sort()
            ' Sorting and then reversing puts the groups in descending order, so a group named
            ' "2023" is listed above "2022".
            ArchiveGroups.Reverse()

            If ArchiveGroups.Count > 0 Then
                Dim x As Integer = 0
                Dim CurrentGroup As String = ""

                For Each group In ArchiveGroups
                    Dim dirInfo As New DirectoryInfo(group)

                    Dim radio As New RadioButton()
                    radio.Content = dirInfo.Name
                    radio.Margin = New Thickness(4)

                    ' These radios have no GroupName, but they share one parent panel, so checking
                    ' a group unchecks the previous one.
                    AddHandler radio.Checked, AddressOf SetCurrentArchive
                    StackPanelArchiveList.Children.Add(radio)
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Content is read through late binding on sender. It is the group folder name set when the
    ''' list was built.
    ''' </summary>
    Private Sub SetCurrentArchive(ByVal sender As Object, ByVal e As RoutedEventArgs)
        SelectedArchiveVoteFiles.Clear()
        SelectedArchive = sender.Content

        UpdateArchiveVoteFileList()
    End Sub

    ''' <summary>
    ''' Lists every file in the selected group except the player-teams companion files. Those are
    ''' found by the PlayerTeamsFileAddition suffix before ".csv", and they are handled together
    ''' with their main file during restore and delete.
    ''' </summary>
    Private Sub UpdateArchiveVoteFileList()
        SelectedArchiveVoteFiles.Clear()
        StackPanelArchiveVoteFileList.Children.Clear()

        If Directory.Exists(Controller.Preferences.ProjectFolderVoteArchives & SelectedArchive) Then
            Dim VoteFiles As String() = Directory.GetFiles(Controller.Preferences.ProjectFolderVoteArchives & SelectedArchive)

            If VoteFiles.Length > 0 Then
                Dim x As Integer = 0

                For Each VoteFile In VoteFiles
                    ' The companion is skipped here because restore and delete copy or remove it
                    ' next to its main vote file.
                    If Not VoteFile.Contains(Controller.Preferences.PlayerTeamsFileAddition & ".csv") Then
                        Dim radio As New RadioButton()
                        ' The extension is dropped here. Every handler adds ".csv" back when it
                        ' rebuilds the path.
                        radio.Content = Path.GetFileNameWithoutExtension(VoteFile)
                        radio.Margin = New Thickness(4)
                        AddHandler radio.Checked, AddressOf ArchiveVoteFileSelected
                        AddHandler radio.Unchecked, AddressOf ArchiveVoteFileUnselected
                        ' The preview link carries the file name in its ToolTip for PreviewVoteFile.
                        Dim PreviewLink As New Hyperlink With {.ToolTip = radio.Content}
                        PreviewLink.Inlines.Add("Preview")
                        AddHandler PreviewLink.Click, AddressOf PreviewVoteFile
                        Dim PreviewText As New TextBlock With {.VerticalAlignment = VerticalAlignment.Center}
                        PreviewText.Inlines.Add(PreviewLink)
                        ' The shared GroupName keeps the radios mutually exclusive even though
                        ' each one sits in its own WrapPanel.
                        radio.GroupName = "ArchiveVoteFiles"
                        Dim VoteFilePanel As New WrapPanel
                        VoteFilePanel.Children.Add(radio)
                        VoteFilePanel.Children.Add(PreviewText)
                        StackPanelArchiveVoteFileList.Children.Add(VoteFilePanel)
                    End If
                Next
            End If

            ' The panel is shown whenever the group folder exists, even if it holds no vote files.
            StackPanelArchiveActions.Visibility = Visibility.Visible
        End If
    End Sub

    ''' <summary>
    ''' The file is picked from the link's ToolTip, not from SelectedArchiveVoteFiles, so a preview
    ''' works without checking the radio. The message box only appears after validation succeeds.
    ''' </summary>
    Private Sub PreviewVoteFile(sender As Object, e As RoutedEventArgs)
        Votes.VoteFile = Controller.Preferences.ProjectFolderVoteArchives & SelectedArchive & "\" & sender.ToolTip & ".csv"

        If Votes.ValidateAndGetVotes("", "") = True Then
            Dim Players = Votes.GetAllPlayersWithVotes()

            Dim msg As String = Votes.GetTotalRounds & " Rounds" & Environment.NewLine
            msg &= Votes.GetAllVotes.Length & " Matches" & Environment.NewLine
            msg &= Players.Count & " Players Scoring Votes" & Environment.NewLine

            MessageBox.Show("Results File is Valid." & Environment.NewLine & msg, "Vote File Details")

            Dim win As New Window
            Dim tb As New TextBox

            ' Each row returned by GetAllVotes is joined back into one comma-separated line, so
            ' the window shows the file's data rows as parsed.
            For Each leg As String() In Votes.GetAllVotes
                tb.Text &= String.Join(",", leg) & Environment.NewLine
            Next

            tb.TextWrapping = TextWrapping.NoWrap
            tb.AcceptsReturn = True
            tb.IsReadOnly = True
            tb.FontSize = 16
            tb.HorizontalScrollBarVisibility = ScrollBarVisibility.Auto
            tb.VerticalScrollBarVisibility = ScrollBarVisibility.Auto

            win.Title = "Vote File Contents"
            win.Width = 700
            win.Height = 450
            win.Content = tb

            win.ShowDialog()
        End If
    End Sub

    Private Sub ButtonClose_Click(sender As Object, e As RoutedEventArgs) Handles ButtonClose.Click
        Close()
    End Sub

    ''' <summary>
    ''' Copies each selected archived file into the votes folder under the name "group - file.csv".
    ''' For example, group "2023" and file "Final" give "2023 - Final.csv".
    ''' </summary>
    Private Sub ButtonRestore_Click(sender As Object, e As RoutedEventArgs) Handles ButtonRestore.Click
        If SelectedArchiveVoteFiles.Count > 0 Then
            Dim CurrentVoteFiles As New List(Of String)
            ' GetFiles returns full paths, so the Contains check below must build the same full
            ' path string to find a match.
            CurrentVoteFiles = Directory.GetFiles(Controller.Preferences.ProjectFolderVotes, "*.csv").ToList

            Dim proceed As Boolean = False
            ' If any name clashes, doRestore turns false, and only a Yes in the prompt turns it
            ' back on. The prompt names only the first selected file.
            Dim doRestore As Boolean = True

            For Each VoteFile In SelectedArchiveVoteFiles
                If CurrentVoteFiles.Contains(Controller.Preferences.ProjectFolderVotes & SelectedArchive & " - " & VoteFile & ".csv") Then
                    proceed = True
                    doRestore = False
                End If
            Next

            If proceed = True Then
                If MessageBox.Show("A vote file with the name '" & SelectedArchive & " - " & SelectedArchiveVoteFiles(0) & "' already exists. Would you like to overwrite these files with the archived file?", "Overwrite?", MessageBoxButton.YesNo) = MessageBoxResult.Yes Then
                    doRestore = True
                End If
            End If

            If doRestore = True Then
                Dim RestoreFailed As Boolean = False
                For Each VoteFile In SelectedArchiveVoteFiles
                    Try
                        Dim SourceFile = Controller.Preferences.ProjectFolderVoteArchives & SelectedArchive & "\" & VoteFile & ".csv"
                        Dim DestFile = Controller.Preferences.ProjectFolderVotes & SelectedArchive & " - " & VoteFile & ".csv"
                        ' The overwrite flag is true because the user has either confirmed the
                        ' overwrite or no file with that name exists.
                        File.Copy(SourceFile, DestFile, True)

                        'copy the players file if it exists
                        If File.Exists(SourceFile.Replace(".csv", Controller.Preferences.PlayerTeamsFileAddition & ".csv")) Then
                            ' The companion file is renamed the same way, with the suffix placed
                            ' before ".csv". A restored vote file therefore keeps its player-teams
                            ' file beside it.
                            File.Copy(SourceFile.Replace(".csv", Controller.Preferences.PlayerTeamsFileAddition & ".csv"), DestFile.Replace(".csv", Controller.Preferences.PlayerTeamsFileAddition & ".csv"), True)
                        End If
                    Catch ex As Exception
                        ' A failure is reported for the file that failed, and the loop goes on
                        ' with the rest. Only the success message is suppressed.
                        RestoreFailed = True
                        Controller.LogEvent("RestoreArchive - Restoring", ex)
                        MessageBox.Show("Error: " & ex.Message, "Error")
                    End Try
                Next

                ' Rebuilding the list clears SelectedArchiveVoteFiles, so the user must select a
                ' file again before the next action.
                UpdateArchiveVoteFileList()

                If Not RestoreFailed Then MessageBox.Show("The archived file has been successfully restored and can now be accessed from within the program.", "Archive Restored")
            Else
                MessageBox.Show("No files have been affected", "Restore Cancelled")
            End If
        Else
            MessageBox.Show("No Archive Files Selected", "Message")
        End If
    End Sub

    Private Sub ArchiveVoteFileSelected(ByVal sender As Object, ByVal e As RoutedEventArgs)
        ' Late-bound Content is the file name without extension.
        SelectedArchiveVoteFiles.Add(sender.Content)
    End Sub

    Private Sub ArchiveVoteFileUnselected(ByVal sender As Object, ByVal e As RoutedEventArgs)
        SelectedArchiveVoteFiles.Remove(sender.Content)
    End Sub

    Private Sub ButtonNewArchiveGroup_Click(sender As Object, e As RoutedEventArgs) Handles ButtonNewArchiveGroup.Click
        If Directory.Exists(Controller.Preferences.ProjectFolderVotes) Then
            ' The example year is one less than the current year, so in 2025 the prompt suggests
            ' "2024". A cancelled or blank entry fails the whitespace check below, and nothing is
            ' created or shown.
            Dim ArchiveGroupName As String = InputBox("Please enter the name for this Archive Group (eg. " & Date.Today.Year - 1 & ")", "Enter Archive Group Name", "", -1, -1).Trim

            Try
                Dim NoErrors As Boolean = False

                If Not String.IsNullOrWhiteSpace(ArchiveGroupName) Then
                    NoErrors = True

                    ' Both checks run. Either one can clear NoErrors, and the folder is created
                    ' only if neither does.
                    If Not Controller.IsValidFileName(ArchiveGroupName) Then
                        NoErrors = False
                        Controller.LogEvent("CreateVotesFile - CreateFile", "Invalid Filename '" & ArchiveGroupName & "'")
                        MessageBox.Show(ArchiveGroupName & " contains invalid characters and was not created." & Environment.NewLine, "Invalid Name")
                    End If

                    If Directory.Exists(Controller.Preferences.ProjectFolderVoteArchives & ArchiveGroupName & "\") Then
                        MessageBox.Show("An archive with this name already exists. Please choose a different name.", "Archive Group Already Exists")
                        NoErrors = False
                    End If
                End If

                If NoErrors = True Then
                    Directory.CreateDirectory(Controller.Preferences.ProjectFolderVoteArchives & ArchiveGroupName & "\")
                    UpdateArchiveList()
                End If
            Catch ex As Exception
                Controller.LogEvent("Archives - New Archive Group", ex)
                MessageBox.Show("Error: " & ex.Message, "Error")
            End Try
        Else
            MessageBox.Show("Project Folder doesn't exist.")
        End If
    End Sub

    Private Sub ButtonDeleteArchiveGroup_Click(sender As Object, e As RoutedEventArgs) Handles ButtonDeleteArchiveGroup.Click
        Try
            ' And does not short-circuit, so Directory.Exists is called even when no group is
            ' selected. The result is still False in that case.
            If Not String.IsNullOrWhiteSpace(SelectedArchive) And Directory.Exists(Controller.Preferences.ProjectFolderVoteArchives & SelectedArchive & "\") Then
                If MessageBox.Show("Are you sure you would like to permenantly delete the '" & SelectedArchive & "' Archive? All vote files within the Archive will be permanently deleted as well.", "Confirm Deletion", MessageBoxButton.YesNo) = MessageBoxResult.Yes Then
                    ' The recursive flag deletes every vote file and companion file inside the
                    ' group. The list rebuild then clears SelectedArchive.
                    Directory.Delete(Controller.Preferences.ProjectFolderVoteArchives & SelectedArchive & "\", True)
                    UpdateArchiveList()
                End If
            Else
                MessageBox.Show("Please select an Archive Group from the list on the above.", "No Archive Selected")
            End If
        Catch ex As Exception
            Controller.LogEvent("Archives - Delete", ex)
            MessageBox.Show("Error: " & ex.Message, "Error")
        End Try
    End Sub

    Private Sub ButtonLeaderboard_Click(sender As Object, e As RoutedEventArgs) Handles ButtonLeaderboard.Click
        If SelectedArchiveVoteFiles.Count > 0 And Not String.IsNullOrWhiteSpace(SelectedArchive) Then
            ' The leaderboard uses the first selected file, loaded from the archive group folder
            ' and not from the live votes folder.
            Votes.VoteFile = Controller.Preferences.ProjectFolderVoteArchives & SelectedArchive & "\" & SelectedArchiveVoteFiles(0) & ".csv"

            If Votes.ValidateAndGetVotes("", "") = True Then
                Dim d As New Dialog
                Dim cc As New ContentControl
                Dim fulllead As New FullLeaderboard2(Votes.CalculateLeaderboard(True, True, -1, -1), Votes.GetPlayerTeams, New Dictionary(Of String, String), New List(Of String), False, False)
                d.Width = 600
                d.Height = 400
                d.DTitle = SelectedArchiveVoteFiles(0) & " Leaderboard"
                cc.Content = fulllead
                d.Content = cc
                d.ShowDialog()
            End If
        Else
            MessageBox.Show("Please select a vote file first.", "Message")
        End If
    End Sub

    Private Sub ButtonDelete_Click(sender As Object, e As RoutedEventArgs) Handles ButtonDelete.Click
        If SelectedArchiveVoteFiles.Count > 0 And Not String.IsNullOrWhiteSpace(SelectedArchive) Then
            Dim VoteFile = Controller.Preferences.ProjectFolderVoteArchives & SelectedArchive & "\" & SelectedArchiveVoteFiles(0) & ".csv"

            If File.Exists(VoteFile) Then
                If MessageBox.Show("Are you sure you want to permanently delete this Archived vote file?", "Confirm Deletion", MessageBoxButton.YesNo) = MessageBoxResult.Yes Then
                    ' The main file is removed first. Its player-teams companion is then deleted
                    ' only if it exists.
                    File.Delete(Controller.Preferences.ProjectFolderVoteArchives & SelectedArchive & "\" & SelectedArchiveVoteFiles(0) & ".csv")

                    VoteFile = Controller.Preferences.ProjectFolderVoteArchives & SelectedArchive & "\" & SelectedArchiveVoteFiles(0) & Controller.Preferences.PlayerTeamsFileAddition & ".csv"

                    If File.Exists(VoteFile) Then
                        File.Delete(Controller.Preferences.ProjectFolderVoteArchives & SelectedArchive & "\" & SelectedArchiveVoteFiles(0) & Controller.Preferences.PlayerTeamsFileAddition & ".csv")
                    End If

                    ' The list is rebuilt so that the deleted file's radio and its entry in
                    ' SelectedArchiveVoteFiles are gone.
                    UpdateArchiveVoteFileList()
                End If
            End If
        Else
            MessageBox.Show("Please select a vote file first.", "Message")
        End If
    End Sub

    ''' <summary>
    ''' One handler serves all three export items. The menu Header ("Players with Votes", "Full
    ''' Leaderboard" or "All Votes") is passed as ExportData's report name and is also the last part
    ''' of the name. For example, group "2023", file "Final" and All Votes gives "2023 - Final - All
    ''' Votes". Renaming a Header in the XAML changes what is passed.
    ''' </summary>
    Private Sub MenuItemExportLeaderboard_Click(sender As Object, e As RoutedEventArgs) Handles MenuItemExportPlayers.Click, MenuItemExportLeaderboard.Click, MenuItemExportAllVotes.Click
        If SelectedArchiveVoteFiles.Count > 0 And Not String.IsNullOrWhiteSpace(SelectedArchive) Then
            ' The archived file is loaded and validated before export, so ExportData works from
            ' this file's data and not from whatever Votes held before.
            Votes.VoteFile = Controller.Preferences.ProjectFolderVoteArchives & SelectedArchive & "\" & SelectedArchiveVoteFiles(0) & ".csv"

            If Votes.ValidateAndGetVotes("", "") = True Then
                Votes.ExportData(SelectedArchive & " - " & SelectedArchiveVoteFiles(0) & " - " & sender.Header, sender.Header, "")
            End If
        Else
            MessageBox.Show("Please select a vote file first.", "Message")
        End If
    End Sub
End Class
