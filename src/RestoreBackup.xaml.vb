' Lists backup folders as radio buttons and, once one is checked, shows its vote CSV files as
' checkboxes with preview links. The backup name and checked file names are kept in SelectedBackup
' and SelectedBackupVoteFiles by the event handlers, then read by the preview and restore
' handlers. Restore copies each chosen file, plus any player-teams companion file, into the
' project votes folder and asks first if a name already exists there. The action panel stays
' hidden until a backup folder has been chosen and found.
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents

Public Class RestoreBackup
    Dim Controller As New Controller
    ''' <summary>
    ''' Shared by every preview; each preview points VoteFile at the chosen file before validating
    ''' it.
    ''' </summary>
    Public Votes As New VoteClass
    ''' <summary>
    ''' Holds the checked radio button's text, which is appended straight after
    ''' AppDataBackupsLocation with no separator, so that location must end with one.
    ''' </summary>
    Dim SelectedBackup As String = ""
    ''' <summary>
    ''' Holds file names without folder or extension; ".csv" is added back whenever a path is built.
    ''' </summary>
    Dim SelectedBackupVoteFiles As New List(Of String)
    Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        UpdateBackupList()
        StackPanelBackupActions.Visibility = Visibility.Hidden
    End Sub
    Private Sub UpdateBackupList()
        ' Clears earlier selections so a rebuilt list never leaves stale names to restore.
        SelectedBackupVoteFiles.Clear()
        If Directory.Exists(Controller.Preferences.AppDataBackupsLocation) Then
            'Get List of Available Backups
            Dim BackupsList As New List(Of String)
            BackupsList = Directory.GetDirectories(Controller.Preferences.AppDataBackupsLocation).ToList
            BackupsList.Sort()
            ' Sorting then reversing puts folder paths in descending string order.
            BackupsList.Reverse()
            If BackupsList.Count > 0 Then
                'There are Backup To List
                Dim Counter = 0
                Dim FirstBackup = ""
                ' The list is only cleared when at least one backup folder exists.
                StackPanelBackupList.Children.Clear()
                For Each Line In BackupsList
                    Dim FileLine = New DirectoryInfo(Line)
                    Dim NewButton As New RadioButton
                    NewButton.Content = FileLine.Name
                    NewButton.Margin = New Thickness(4)
                    ' The buttons share one parent panel, so WPF makes them mutually exclusive and
                    ' checking one runs SetCurrentBackup.
                    AddHandler NewButton.Checked, AddressOf SetCurrentBackup
                    StackPanelBackupList.Children.Add(NewButton)
                Next
            End If
        Else
            'No Backups Exist. Cannot Restore.
        End If
    End Sub
    Private Sub SetCurrentBackup(sender As Object, e As RoutedEventArgs)
        ' Switching backups drops earlier choices, since the checkboxes below are rebuilt
        ' unchecked.
        SelectedBackupVoteFiles.Clear()
        ' Late-bound access to the radio button's Content; this is the backup folder name.
        SelectedBackup = sender.Content
        StackPanelBackupVoteFileList.Children.Clear()
        If Directory.Exists(Controller.Preferences.AppDataBackupsLocation & SelectedBackup) Then
            Dim BackupFiles() = Directory.GetFiles(Controller.Preferences.AppDataBackupsLocation & SelectedBackup)
            If BackupFiles.Length > 0 Then 'Backup files exist
                Dim counter = 0
                For Each File In BackupFiles
                    ' Player-teams companion files are not listed, because ButtonRestore_Click
                    ' copies each one alongside its vote file.
                    If File.Contains(Controller.Preferences.PlayerTeamsFileAddition & ".csv") = False Then
                        Dim NewCheckBox As New CheckBox
                        NewCheckBox.Content = Path.GetFileNameWithoutExtension(File)
                        NewCheckBox.Margin = New Thickness(4)
                        AddHandler NewCheckBox.Checked, AddressOf BackupVoteFileSelected
                        AddHandler NewCheckBox.Unchecked, AddressOf BackupVoteFileUnselected
                        Dim previewbutton As New Hyperlink
                        Dim previewtext As New TextBlock
                        previewtext.VerticalAlignment = Windows.VerticalAlignment.Center
                        ' The tooltip carries the file name so PreviewVoteFile can rebuild the
                        ' file's path.
                        previewbutton.ToolTip = Path.GetFileNameWithoutExtension(File)
                        previewbutton.Inlines.Add("Preview")
                        AddHandler previewbutton.Click, AddressOf PreviewVoteFile
                        previewtext.Inlines.Add(previewbutton)
                        Dim NewWrapPanel As New WrapPanel
                        NewWrapPanel.Children.Add(NewCheckBox)
                        NewWrapPanel.Children.Add(previewtext)
                        StackPanelBackupVoteFileList.Children.Add(NewWrapPanel)
                    End If
                Next
            End If
            ' Shown whenever the folder exists, even when it holds no listable files.
            StackPanelBackupActions.Visibility = Windows.Visibility.Visible
        End If
    End Sub

    Private Sub PreviewVoteFile(sender As Object, e As RoutedEventArgs)
        If System.IO.File.Exists(Controller.Preferences.AppDataBackupsLocation & SelectedBackup & "\" & sender.ToolTip & ".csv") Then
            Votes.VoteFile = (Controller.Preferences.AppDataBackupsLocation & SelectedBackup & "\" & sender.ToolTip & ".csv")
            ' The summary and contents window appear only when validation returns True; otherwise
            ' nothing is shown here.
            If Votes.ValidateAndGetVotes("", "") Then
                Dim AllTiePlayers As List(Of String) = Votes.GetAllPlayersWithVotes
                Dim ValidationSuccess As String = Votes.GetTotalRounds & " Rounds" & Environment.NewLine
                ValidationSuccess &= Votes.GetAllVotes.Length & " matches" & Environment.NewLine
                ValidationSuccess &= AllTiePlayers.Count & " Players Scoring Votes" & Environment.NewLine
                MessageBox.Show("Results File is Valid." & Environment.NewLine & ValidationSuccess, "Vote File Details")
                Dim popoutwindow = New Window
                Dim votefileview = New TextBox
                ' Each vote row is joined back into comma-separated text, one row per line.
                For Each Line In Votes.GetAllVotes
                    votefileview.Text &= String.Join(",", Line) & Environment.NewLine
                Next
                votefileview.TextWrapping = TextWrapping.NoWrap
                votefileview.AcceptsReturn = True
                votefileview.IsReadOnly = True
                votefileview.FontSize = 16
                votefileview.HorizontalScrollBarVisibility = ScrollBarVisibility.Auto
                votefileview.VerticalScrollBarVisibility = ScrollBarVisibility.Auto
                popoutwindow.Title = "Vote File Contents"
                popoutwindow.Width = 700
                popoutwindow.Height = 450
                popoutwindow.Content = votefileview
                ' ShowDialog blocks until the preview window is closed.
                popoutwindow.ShowDialog()
            End If
        Else
            Controller.LogEvent("RestoreBackup - PreviewVoteFile", "File not found")
            MessageBox.Show("Vote File not found. Please close the window and try again.", "Error")
        End If
    End Sub

    Private Sub ButtonClose_Click(sender As Object, e As RoutedEventArgs) Handles ButtonClose.Click
        Me.Close()
    End Sub
    Private Sub ButtonRestore_Click(sender As Object, e As RoutedEventArgs) Handles ButtonRestore.Click
        If SelectedBackupVoteFiles.Count > 0 Then
            Dim CurrentVoteFiles As New List(Of String)
            ' Full paths are compared at the next check by exact, case-sensitive string equality.
            ' The path built there must therefore match this form exactly.
            CurrentVoteFiles = Directory.GetFiles(Controller.Preferences.ProjectFolderVotes, "*.csv").ToList
            Dim Overwrite = False
            ' Starts True and is cleared by any name clash; only a Yes answer sets it back.
            Dim RestoreFile As Boolean = True
            For Each File In SelectedBackupVoteFiles
                ' For example, selecting "Round1" clashes when ProjectFolderVotes plus
                ' "Round1.csv" is already in the folder.
                If CurrentVoteFiles.Contains(Controller.Preferences.ProjectFolderVotes & File & ".csv") Then
                    Overwrite = True
                    RestoreFile = False
                End If
            Next
            If Overwrite = True Then
                'At least one file will need to be overwritten
                If MessageBox.Show("A vote file with one or more of these names already exists. Would you like to overwrite these files with the backups?", "Overwrite?", MessageBoxButton.YesNo) = MessageBoxResult.Yes Then
                    'User has allowed overwrite
                    RestoreFile = True
                End If
            End If
            If RestoreFile = True Then
                'Restore Files
                Dim RestoreFailed As Boolean = False
                For Each NewFile In SelectedBackupVoteFiles
                    Try
                        ' The source path uses the same backup folder and name that were used when
                        ' the checkboxes were built.
                        Dim Source As String = (Controller.Preferences.AppDataBackupsLocation & SelectedBackup & "\" & NewFile & ".csv")
                        Dim Target As String = (Controller.Preferences.ProjectFolderVotes & NewFile & ".csv")
                        ' Overwrites any existing target, since the user has either confirmed or
                        ' no clash was found.
                        System.IO.File.Copy(Source, Target, True)
                        ' The companion path puts PlayerTeamsFileAddition just before ".csv". It
                        ' is copied only if present in the backup.
                        If File.Exists(Source.Replace(".csv", Controller.Preferences.PlayerTeamsFileAddition & ".csv")) Then
                            System.IO.File.Copy(Source.Replace(".csv", Controller.Preferences.PlayerTeamsFileAddition & ".csv"), Target.Replace(".csv", Controller.Preferences.PlayerTeamsFileAddition & ".csv"), True)
                        End If
                    Catch ex As Exception
                        ' A failed copy does not stop the remaining files. It only suppresses the
                        ' success message below.
                        RestoreFailed = True
                        Controller.LogEvent("RestoreBackup - Restoring", ex)
                        MessageBox.Show("Error: " & ex.Message, "Error")
                    End Try
                Next
                If Not RestoreFailed Then MessageBox.Show("The backup has been successfully restored and can now be accessed from within the program.", "Backup Restored")
            Else
                'Restore Cancelled
                MessageBox.Show("No files have been affected", "Restore Cancelled")
            End If
        Else
            'No Files Selected
            MessageBox.Show("No Backup Files Selected", "Message")
        End If
    End Sub
    Private Sub BackupVoteFileSelected(sender As Object, e As RoutedEventArgs)
        ' Content is the file name without extension, matching how paths are rebuilt during
        ' restore.
        SelectedBackupVoteFiles.Add(sender.Content)
    End Sub
    Private Sub BackupVoteFileUnselected(sender As Object, e As RoutedEventArgs)
        ' Removes the first matching name, undoing the Add made when the box was checked.
        SelectedBackupVoteFiles.Remove(sender.Content)
    End Sub
End Class
