' Lets the user edit one division's fixture: its rounds and the ordered match names in each round.
' The fixture is kept in FullVotes as rows whose first field is the round number and whose second
' field is the match name. The constructor loads these rows through VoteClass, fills the round
' combo box and draws the selected round. Delete, move and add-match change FullVotes and redraw
' through UpdateMatchVoteView, which builds each row number into its control names; the click
' handlers parse that number back out to find the FullVotes entry. MatchNameBeingEdited keeps the
' rename, delete, move and add-match handlers inactive while a name is being typed. Nothing
' reaches the CSV file until SaveVotes runs, from the Save button or from the closing prompt.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media

Public Class EditFixture
    ''' <summary>
    ''' Supplies logging, the demo-mode check, preferences and demo file text for this window.
    ''' </summary>
    Private Controller As New Controller
    ''' <summary>
    ''' Holds the loaded fixture. Its CustomFullVotes helpers receive the local FullVotes array and
    ''' a round, and their results are used as indexes into FullVotes or as the round's match
    ''' dictionary.
    ''' </summary>
    Public Votes As New VoteClass
    ''' <summary>
    ''' Base file name of the division, joined with the votes folder and ".csv" for both loading and
    ''' saving. It stays empty when the constructor gets a blank name, and then nothing is loaded.
    ''' </summary>
    Private Division As String = ""
    ''' <summary>
    ''' True while a match name text box is open for typing. Rename and add-match set it; only
    ''' committing a non-blank name clears it.
    ''' </summary>
    Private MatchNameBeingEdited As Boolean = False
    ''' <summary>
    ''' Round shown in the grid, 1-based, matching the Content of the selected combo box item.
    ''' </summary>
    Private CurrentRound As Integer = 0
    Private CurrentFullVotesMatchIDEditing As Integer = -1
    ''' <summary>
    ''' Set by every row action, even one that ends up changing nothing, and by committing a name.
    ''' Only a completed SaveVotes clears it, and the Closing handler reads it.
    ''' </summary>
    Private UnsavedEdits As Boolean = False
    ''' <summary>
    ''' Highest round number, read from the round field of the last FullVotes row, so the rows are
    ''' expected to be in round order.
    ''' </summary>
    Private TotalRounds As Integer = 0
    ''' <summary>
    ''' Working copy of the fixture rows as String arrays: index 0 holds the round number as text
    ''' and index 1 the match name. It stays Nothing if the constructor skipped loading.
    ''' </summary>
    Private FullVotes As ArrayList
    ''' <summary>
    ''' Maps each match name to its vote dictionary for CurrentRound and is rebuilt from FullVotes.
    ''' Its enumeration order gives the grid row order, and lookups by name decide whether a match
    ''' has votes.
    ''' </summary>
    Private RoundVotes As New Dictionary(Of String, Dictionary(Of String, Double))

    Public Sub New(VoteFile As String)
        InitializeComponent()
        ' A blank file name leaves the window empty and FullVotes Nothing, and Add Round then does
        ' nothing.
        If Not String.IsNullOrWhiteSpace(VoteFile) Then
            Division = VoteFile
            TextBlockDivisionName.Text = Division
            Try
                ' Votes must load before FullVotes is copied from them. The round list must also
                ' exist before drawing, because UpdateMatchVoteView draws nothing while no round
                ' is selected.
                UpdateVotes()
                ' This is a new ArrayList, so inserting, removing and swapping rows here leaves
                ' the list returned by GetAllVotes unchanged.
                FullVotes = New ArrayList(Votes.GetAllVotes())
                UpdateRoundComboBox()
                ' Filling the combo box already selected a round and redrew the grid through
                ' SelectionChanged. This call draws again now that CurrentRound has been set to 1.
                UpdateMatchVoteView()
            Catch ex As Exception
                Controller.LogEvent("EditFixture - Initialise. Fill Rounds ComboBox", ex)
                MessageBox.Show("Error: " & ex.Message, "Error")
            End Try
        End If
    End Sub

    Private Sub UpdateRoundComboBox()
        If FullVotes.Count > 0 Then
            ' Example: if the last row is {"3","Final"}, TotalRounds becomes 3, because the text
            ' converts to Integer implicitly.
            TotalRounds = FullVotes(FullVotes.Count - 1)(0)
        Else
            TotalRounds = 0
        End If
        ' The list is rebuilt only when the round count changes, for example after Add Round, so
        ' an ordinary redraw keeps the current selection.
        If ComboBoxRoundList.Items.Count <> TotalRounds Then
            Dim CurrentIndex As Integer = 0
            ' Remembers the selection so the same position is selected again after the rebuild,
            ' when that position still exists.
            If ComboBoxRoundList.SelectedIndex >= 0 Then
                CurrentIndex = ComboBoxRoundList.SelectedIndex
            End If

            ' Clearing empties the list, so the SelectionChanged raised here finds no items and
            ' does nothing.
            ComboBoxRoundList.Items.Clear()
            For i = 1 To TotalRounds
                Dim NewComboItem As New ComboBoxItem
                ' Content holds the Integer round number, which selection reads back directly as
                ' CurrentRound.
                NewComboItem.Content = i
                ComboBoxRoundList.Items.Add(NewComboItem)
            Next
            If ComboBoxRoundList.Items.Count >= CurrentIndex + 1 Then
                ' Setting SelectedIndex raises SelectionChanged, which sets CurrentRound and
                ' redraws the grid.
                ComboBoxRoundList.SelectedIndex = CurrentIndex
            End If

            ' This runs after any redraw raised above, so CurrentRound ends as 1 here.
            CurrentRound = 1
        End If
    End Sub

    Private Sub ComboBoxRoundList_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles ComboBoxRoundList.SelectionChanged
        Try
            ' Skips the events raised while the list is empty, such as during Clear.
            If ComboBoxRoundList.Items.Count > 0 Then
                ' With ComboBoxItem children and no SelectedValuePath, SelectedValue is the item
                ' itself, so its Content gives the round number.
                CurrentRound = TryCast(ComboBoxRoundList.SelectedValue, ComboBoxItem).Content
                UpdateMatchVoteView()
            End If
        Catch ex As Exception
            Controller.LogEvent("EditFixture - RoundListChanged", ex)
            MessageBox.Show("Error: " & ex.Message, "Error")
        End Try
    End Sub

    Private Sub ButtonRename_Click(sender As Object, e As EventArgs)
        Try
            ' Only one name may be edited at a time, so clicks made during an edit are ignored.
            If MatchNameBeingEdited = False Then
                UnsavedEdits = True
                MatchNameBeingEdited = True
                ' "ButtonRename" is 12 characters, so Substring(12) yields the row number. For
                ' example, "ButtonRename2" gives "2", which finds the "TextBoxMatchName2"
                ' registered by UpdateMatchVoteView.
                Dim TextBoxMatchName As TextBox = CType(FindName("TextBoxMatchName" & sender.Name.Substring(12)), TextBox)
                ' The box stays editable until LostFocus or KeyDown commits a non-blank name.
                TextBoxMatchName.IsReadOnly = False
                TextBoxMatchName.BorderThickness = New Thickness(1)
                TextBoxMatchName.Background = Brushes.White
                TextBoxMatchName.Focus()
                TextBoxMatchName.SelectAll()
            End If
        Catch ex As Exception
            Controller.LogEvent("EditFixture - Rename", ex)
            MessageBox.Show("Error: " & ex.Message, "Error")
        End Try
    End Sub

    Private Sub ButtonDelete_Click(sender As Object, e As EventArgs)
        Try
            If MatchNameBeingEdited = False Then
                UnsavedEdits = True
                Dim Remove As Boolean = True
                Dim TextBoxMatchName As TextBox = CType(FindName("TextBoxMatchName" & sender.Name.Substring(12)), TextBox)
                ' RoundVotes is keyed by match name, so the name shown in this row's text box
                ' selects its vote dictionary. If that dictionary has any entries, the user must
                ' confirm the deletion.
                If RoundVotes(TextBoxMatchName.Text).Count > 0 Then
                    If MessageBox.Show("This match has votes entered for it. Deleting this match will permanently delete these votes as well." & Environment.NewLine & "Would you still like to delete this match?", "Confirm deletion", MessageBoxButton.YesNo) <> MessageBoxResult.Yes Then
                        Remove = False
                    End If
                End If
                If Remove = True Then
                    ' Maps the round and row number to a FullVotes position. Removing that row
                    ' drops the match and its votes from the working copy; the file changes only
                    ' on save.
                    Dim ReferenceToDelete As Integer = Votes.GetFullVotesMatchIDCustomFullVotes(CurrentRound, sender.Name.Substring(12), FullVotes.ToArray)
                    FullVotes.RemoveAt(ReferenceToDelete)
                    UpdateMatchVoteView()
                End If
            End If
        Catch ex As Exception
            Controller.LogEvent("EditFixture - Delete Match", ex)
            MessageBox.Show("Error: " & ex.Message, "Error")
        End Try
    End Sub

    Private Sub ButtonMoveUp_Click(sender As Object, e As EventArgs)
        Try
            If MatchNameBeingEdited = False Then
                UnsavedEdits = True
                ' Row 0 is the round's first match and cannot move up. The text suffix is compared
                ' with 0 numerically.
                If Not sender.Name.Substring(12) = 0 Then
                    ' Swaps the row with the FullVotes entry just before it. For rows after the
                    ' first, that entry is the previous match of the same round when the round's
                    ' rows sit together.
                    Dim ReferenceToMove As Integer = Votes.GetFullVotesMatchIDCustomFullVotes(CurrentRound, sender.Name.Substring(12), FullVotes.ToArray)
                    Dim TempMove() As String = FullVotes(ReferenceToMove - 1)
                    FullVotes(ReferenceToMove - 1) = FullVotes(ReferenceToMove)
                    FullVotes(ReferenceToMove) = TempMove
                    UpdateMatchVoteView()
                End If
            End If
        Catch ex As Exception
            Controller.LogEvent("ButtonMoveUp_Click", ex)
            MessageBox.Show("Error: " & ex.Message, "Error")
        End Try
    End Sub

    Private Sub ButtonMoveDown_Click(sender As Object, e As EventArgs)
        Try
            If MatchNameBeingEdited = False Then
                UnsavedEdits = True
                ' "ButtonMoveDown" is 14 characters. The last row, RoundVotes.Count - 1, cannot
                ' move down: with 4 matches, row 3 is left alone.
                If Not sender.Name.Substring(14) = RoundVotes.Count - 1 Then
                    Dim ReferenceToMove As Integer = Votes.GetFullVotesMatchIDCustomFullVotes(CurrentRound, sender.Name.Substring(14), FullVotes.ToArray)
                    ' Swaps with the following FullVotes entry, then redraws so the new order
                    ' shows.
                    Dim TempMove() As String = FullVotes(ReferenceToMove + 1)
                    FullVotes(ReferenceToMove + 1) = FullVotes(ReferenceToMove)
                    FullVotes(ReferenceToMove) = TempMove
                    UpdateMatchVoteView()
                End If
            End If
        Catch ex As Exception
            Controller.LogEvent("ButtonMoveDown_Click", ex)
            MessageBox.Show("Error: " & ex.Message, "Error")
        End Try
    End Sub

    Private Sub ButtonAddMatch_Click(sender As Object, e As EventArgs)
        Try
            If MatchNameBeingEdited = False Then
                UnsavedEdits = True
                If CurrentRound <= TotalRounds Then
                    ' The add button's suffix is the number of match rows, so subtracting 1 gives
                    ' the round's last row. For example, with 3 matches "ButtonAddMatch3" locates
                    ' row 2, and the new blank row goes after it.
                    Dim ReferenceToInsert As Integer = Votes.GetFullVotesMatchIDCustomFullVotes(CurrentRound, sender.Name.Substring(14) - 1, FullVotes.ToArray)
                    FullVotes.Insert(ReferenceToInsert + 1, {CurrentRound.ToString, ""}) 'This inserts the value below the currently hovered row.
                Else
                    FullVotes.Add({CurrentRound.ToString, ""}) 'This adds a new round at the bottom
                End If
                ' The redraw puts the new blank row at the index the button carried, so the text
                ' box with that suffix is the new match.
                UpdateMatchVoteView()
                Dim TextBoxMatchName As TextBox = CType(FindName("TextBoxMatchName" & sender.Name.Substring(14)), TextBox)
                TextBoxMatchName.IsReadOnly = False
                TextBoxMatchName.BorderThickness = New Thickness(1)
                TextBoxMatchName.Background = Brushes.White
                TextBoxMatchName.Focus()
                TextBoxMatchName.SelectAll()
                ' Set only after the redraw. The blank name stays in edit mode until a non-blank
                ' name is committed, and SaveVotes skips rows whose name is blank.
                MatchNameBeingEdited = True

            End If
        Catch ex As Exception
            Controller.LogEvent("EditFixture - Add Match", ex)
            MessageBox.Show("Error: " & ex.Message, "Error")
        End Try

    End Sub

    Private Sub TextBoxMatchName_LostFocus(sender As Object, e As EventArgs)
        Try
            ' A blank name is not committed: the box stays editable and MatchNameBeingEdited stays
            ' True, so the row buttons stay inactive.
            If Not String.IsNullOrWhiteSpace(sender.Text) Then
                sender.Select(0, 0) 'This prevents the highlight after this event has been completed.
                ' "TextBoxMatchName" is 16 characters. The suffix row is mapped to its FullVotes
                ' position, and field 1, the match name, is overwritten in place.
                FullVotes(Votes.GetFullVotesMatchIDCustomFullVotes(CurrentRound, sender.Name.Substring(16), FullVotes.ToArray))(1) = sender.Text
                ' Refreshing RoundVotes keeps its keys in step with the new name, so a later
                ' Delete can find this match by the text shown. The grid itself is not redrawn.
                RoundVotes = Votes.GetVotesByRoundCustomFullVotes(CurrentRound, FullVotes.ToArray, True)
                sender.IsReadOnly = True
                sender.BorderThickness = New Thickness(0)
                sender.Background = Brushes.Transparent
                MatchNameBeingEdited = False
                UnsavedEdits = True
            Else
            End If
        Catch ex As Exception
            Controller.LogEvent("EditFixture - TextBoxMatchName_LostFocus", ex)
            MessageBox.Show("Error: " & ex.Message, "Error")
        End Try
    End Sub

    Private Sub TextBoxMatchName_KeyDown(sender As Object, e As KeyEventArgs)
        Try
            ' In WPF, Key.Enter and Key.Return are the same value. Tab and Escape also commit the
            ' edit rather than cancel it.
            If e.Key = Key.Enter Or e.Key = Key.Return Or e.Key = Key.Tab Or e.Key = Key.Escape Then
                ' Repeats the commit steps of TextBoxMatchName_LostFocus, so both paths leave the
                ' same state.
                If Not String.IsNullOrWhiteSpace(sender.Text) Then
                    sender.Select(0, 0) 'This prevents the highlight after this event has been completed.
                    FullVotes(Votes.GetFullVotesMatchIDCustomFullVotes(CurrentRound, sender.Name.Substring(16), FullVotes.ToArray))(1) = sender.Text
                    RoundVotes = Votes.GetVotesByRoundCustomFullVotes(CurrentRound, FullVotes.ToArray, True)
                    sender.IsReadOnly = True
                    sender.BorderThickness = New Thickness(0)
                    sender.Background = Brushes.Transparent
                    MatchNameBeingEdited = False
                    UnsavedEdits = True
                Else
                End If
            End If
        Catch ex As Exception
            Controller.LogEvent("EditFixture - TextBoxMatchName_KeyDown", ex)
            MessageBox.Show("Error: " & ex.Message, "Error")
        End Try
    End Sub

    Private Sub UpdateMatchVoteView()
        Try
            ' Removes every row control; the rows and the Add Match button are rebuilt below.
            GridVoteEntry.Children.Clear()
            ' Nothing is drawn until a round is selected, for example during construction before
            ' the combo box is filled.
            If ComboBoxRoundList.SelectedIndex >= 0 Then
                Dim currentrow As Integer = -1 'When no rows are added, this is the best way to reference the row it is on.
                ' Rebuilds RoundVotes from the working copy so the grid shows unsaved edits.
                RoundVotes = Votes.GetVotesByRoundCustomFullVotes(CurrentRound, FullVotes.ToArray, True)
                If RoundVotes.Count > 0 Then

                    For Each item In RoundVotes
                        currentrow += 1
                        GridVoteEntry.RowDefinitions.Add(New RowDefinition())
                        ' Row definitions are addressed by index, so the height of 40 is set on
                        ' the definition at this row number.
                        GridVoteEntry.RowDefinitions(currentrow).Height = New GridLength(40)


                        Dim TextBoxMatchName As New TextBox
                        Dim ButtonRename As New Button
                        Dim ButtonDelete As New Button
                        Dim ButtonMoveUp As New Button
                        Dim ButtonMoveDown As New Button

                        Dim TextBlockHasMatchVotes As New TextBlock

                        ' Every control name ends in the row number, and the handlers strip the
                        ' fixed prefix to recover it. Changing a prefix therefore means changing
                        ' the matching Substring length too.
                        TextBoxMatchName.Name = "TextBoxMatchName" & CType(currentrow, String)
                        ButtonRename.Name = "ButtonRename" & CType(currentrow, String)
                        ButtonDelete.Name = "ButtonDelete" & CType(currentrow, String)
                        ButtonMoveUp.Name = "ButtonMoveUp" & CType(currentrow, String)
                        ButtonMoveDown.Name = "ButtonMoveDown" & CType(currentrow, String)
                        TextBlockHasMatchVotes.Name = "TextBlockHasMatchVotes" & CType(currentrow, String)

                        TextBoxMatchName.FontSize = 20
                        ButtonRename.FontSize = 12
                        ButtonDelete.FontSize = 12
                        ButtonMoveUp.FontSize = 12
                        ButtonMoveDown.FontSize = 12

                        TextBlockHasMatchVotes.FontSize = 16

                        ButtonRename.Margin = New Thickness(5)
                        ButtonDelete.Margin = New Thickness(5)
                        ButtonMoveUp.Margin = New Thickness(5)
                        ButtonMoveDown.Margin = New Thickness(5)

                        TextBoxMatchName.VerticalAlignment = VerticalAlignment.Center
                        TextBlockHasMatchVotes.VerticalAlignment = VerticalAlignment.Center

                        AddHandler ButtonRename.Click, AddressOf ButtonRename_Click
                        AddHandler ButtonDelete.Click, AddressOf ButtonDelete_Click
                        AddHandler ButtonMoveUp.Click, AddressOf ButtonMoveUp_Click
                        AddHandler ButtonMoveDown.Click, AddressOf ButtonMoveDown_Click
                        ' Both handlers commit the edited name: losing focus does, and so does
                        ' pressing Enter, Return, Tab or Escape.
                        AddHandler TextBoxMatchName.LostFocus, AddressOf TextBoxMatchName_LostFocus
                        AddHandler TextBoxMatchName.KeyDown, AddressOf TextBoxMatchName_KeyDown

                        ' The tooltip repeats the match name so a name wider than the column can
                        ' still be read.
                        TextBoxMatchName.Text = item.Key
                        TextBoxMatchName.ToolTip = item.Key
                        ButtonRename.Content = "Rename"
                        ButtonDelete.Content = "Delete"
                        ButtonMoveUp.Content = "Move Up"
                        ButtonMoveDown.Content = "Move Down"
                        TextBoxMatchName.BorderThickness = New Thickness(0)
                        TextBoxMatchName.Background = Brushes.Transparent
                        TextBoxMatchName.IsReadOnly = True
                        TextBoxMatchName.IsReadOnlyCaretVisible = False
                        Dim WindowName As String = ""
                        ' The middle column shows Yes when the match's vote dictionary has any
                        ' entries.
                        If item.Value.Count > 0 Then
                            TextBlockHasMatchVotes.Text = "Yes"
                        Else
                            TextBlockHasMatchVotes.Text = "No"
                        End If

                        Dim WrapPanelButtons As New WrapPanel
                        WrapPanelButtons.Children.Add(ButtonRename)
                        WrapPanelButtons.Children.Add(ButtonDelete)
                        WrapPanelButtons.Children.Add(ButtonMoveUp)
                        WrapPanelButtons.Children.Add(ButtonMoveDown)
                        WrapPanelButtons.VerticalAlignment = VerticalAlignment.Center

                        Grid.SetRow(TextBoxMatchName, currentrow)
                        Grid.SetRow(WrapPanelButtons, currentrow)
                        Grid.SetRow(TextBlockHasMatchVotes, currentrow)

                        ' Columns: 0 holds the name, 1 the votes indicator and 2 the buttons.
                        Grid.SetColumn(TextBoxMatchName, 0)
                        Grid.SetColumn(WrapPanelButtons, 2)
                        Grid.SetColumn(TextBlockHasMatchVotes, 1)

                        GridVoteEntry.Children.Add(TextBoxMatchName)
                        GridVoteEntry.Children.Add(TextBlockHasMatchVotes)
                        GridVoteEntry.Children.Add(WrapPanelButtons)


                        ' RegisterName throws when a name is already registered in the window's
                        ' name scope, so names left from an earlier redraw are removed first. Only
                        ' the text box name is checked, which relies on all six names of a row
                        ' being registered together.
                        If GridVoteEntry.FindName("TextBoxMatchName" & CType(currentrow, String)) IsNot Nothing Then
                            UnregisterName("TextBoxMatchName" & CType(currentrow, String))
                            UnregisterName("ButtonRename" & CType(currentrow, String))
                            UnregisterName("ButtonDelete" & CType(currentrow, String))
                            UnregisterName("ButtonMoveUp" & CType(currentrow, String))
                            UnregisterName("ButtonMoveDown" & CType(currentrow, String))
                            UnregisterName("TextBlockHasMatchVotes" & CType(currentrow, String))
                        End If


                        ' Registering makes FindName on the window return these controls, which
                        ' the rename, delete, add-match and add-round code depends on.
                        RegisterName("TextBoxMatchName" & CType(currentrow, String), TextBoxMatchName)
                        RegisterName("ButtonRename" & CType(currentrow, String), ButtonRename)
                        RegisterName("ButtonDelete" & CType(currentrow, String), ButtonDelete)
                        RegisterName("ButtonMoveUp" & CType(currentrow, String), ButtonMoveUp)
                        RegisterName("ButtonMoveDown" & CType(currentrow, String), ButtonMoveDown)
                        RegisterName("TextBlockHasMatchVotes" & CType(currentrow, String), TextBlockHasMatchVotes)
                    Next
                End If

                'Add the add match button
                GridVoteEntry.RowDefinitions.Add(New RowDefinition())
                ' With no matches, currentrow is still -1, so the Add Match button lands in row 0
                ' and is named ButtonAddMatch0.
                GridVoteEntry.RowDefinitions(currentrow + 1).Height = New GridLength(40)

                Dim ButtonAddMatch As New Button
                ' The suffix equals the number of match rows drawn, which ButtonAddMatch_Click
                ' uses to find where to insert.
                ButtonAddMatch.Name = "ButtonAddMatch" & CType(currentrow + 1, String)

                ButtonAddMatch.FontSize = 12

                ButtonAddMatch.Margin = New Thickness(5)
                ButtonAddMatch.VerticalAlignment = VerticalAlignment.Center
                ButtonAddMatch.HorizontalAlignment = HorizontalAlignment.Left

                ButtonAddMatch.Content = "Add Match"

                Grid.SetRow(ButtonAddMatch, currentrow + 1)
                Grid.SetColumn(ButtonAddMatch, 0)

                AddHandler ButtonAddMatch.Click, AddressOf Me.ButtonAddMatch_Click

                GridVoteEntry.Children.Add(ButtonAddMatch)
            End If
        Catch ex As Exception
            Controller.LogEvent("EditFixture - UpdateMatchVoteView", ex)
            MessageBox.Show("Error: " & ex.Message, "Error")
        End Try
    End Sub

    Private Sub UpdateVotes()
        If Not String.IsNullOrWhiteSpace(Division) Then
            If Controller.IsDemoMode() Then
                ' Demo mode shows the sample's fixture, as ModifyPlayerList does.
                Dim demoFiles As Dictionary(Of String, String) = Controller.GetDemoVoteFileText(Division)
                Votes.ValidateAndGetVotes(demoFiles.Item("VoteFileText"), demoFiles.Item("PlayerFileText"))
                Return
            End If
            ' The path is the votes folder plus the division plus ".csv", the same path SaveVotes
            ' writes. It is assigned before ValidateAndGetVotes runs.
            Votes.VoteFile = Controller.Preferences.ProjectFolderVotes & Division & ".csv"
            Votes.ValidateAndGetVotes("", "")
        End If
    End Sub

    Private Sub SaveVotes()
        ' Demo mode writes nothing.
        If Controller.IsDemoMode() Then UnsavedEdits = False : Return
        ' Same path that UpdateVotes loads from. This StreamWriter constructor overwrites any
        ' existing file.
        Dim FullPath As String = Controller.Preferences.ProjectFolderVotes & Division & ".csv"
        Dim sw As System.IO.StreamWriter = Nothing
        Try
            sw = New System.IO.StreamWriter(FullPath)
            For Each line As String() In FullVotes
                ' Rows with a blank match name are dropped, for example a match that was added but
                ' never named.
                If Not String.IsNullOrWhiteSpace(line(1)) Then
                    ' Fields are joined with commas exactly as stored, so {"2","Semi"} becomes
                    ' "2,Semi".
                    sw.WriteLine(String.Join(",", line))
                End If
            Next
            ' Cleared only after every row was written. After an exception the flag stays set,
            ' which the Closing handler uses to keep the window open.
            UnsavedEdits = False
            sw.Close()
        Catch ex As Exception
            ' Closes the writer on failure so the file is released.
            If sw IsNot Nothing Then sw.Close()
            Controller.LogEvent("EditFixture - SaveVotes", ex)
            MessageBox.Show("Error: " & ex.Message, "Error")
        End Try
    End Sub

    Private Sub ButtonSave_Click(sender As Object, e As RoutedEventArgs) Handles ButtonSave.Click
        ' Close raises EditFixture_Closing. After a successful save UnsavedEdits is False and no
        ' prompt appears; after a failed save the user is asked again.
        SaveVotes()
        Me.Close()
    End Sub

    Private Sub EditFixture_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        Try
            If UnsavedEdits = True Then
                ' Answering No discards the edits. A failed save keeps the window open.
                If MessageBox.Show("Would you like to save your changes?", "Exit", MessageBoxButton.YesNo) = MessageBoxResult.Yes Then
                    SaveVotes()
                    If UnsavedEdits = True Then e.Cancel = True
                End If
            End If
        Catch ex As Exception
            Controller.LogEvent("EditFixture - Closing", ex)
            MessageBox.Show("Error: " & ex.Message, "Error")
        End Try
    End Sub

    Private Sub ButtonAddRound_Click(sender As Object, e As RoutedEventArgs) Handles ButtonAddRound.Click
        ' FullVotes is Nothing when the window opened without a division or loading failed, so
        ' there is nothing to add to.
        If FullVotes Is Nothing Then Exit Sub
        If MessageBox.Show("Create Round " & TotalRounds + 1 & "?", "Confirm", MessageBoxButton.YesNo) = MessageBoxResult.Yes Then
            ' The new round starts with one placeholder match so it shows up. Because this row is
            ' last, TotalRounds then reads its round number.
            Dim NewVote() As String = New String() {(TotalRounds + 1).ToString, "Match Name"}
            FullVotes.Add(NewVote)
            UpdateRoundComboBox()
            ' Selecting the last item raises SelectionChanged, which draws the new round; its only
            ' match gets the name TextBoxMatchName0.
            ComboBoxRoundList.SelectedIndex = ComboBoxRoundList.Items.Count - 1

            ' Opens the placeholder name for editing. MatchNameBeingEdited and UnsavedEdits are
            ' not set here; the name is committed through the usual LostFocus or KeyDown path.
            Dim TextBoxMatchName As TextBox = CType(FindName("TextBoxMatchName0"), TextBox)
            TextBoxMatchName.IsReadOnly = False
            TextBoxMatchName.BorderThickness = New Thickness(1)
            TextBoxMatchName.Background = Brushes.White
            TextBoxMatchName.Focus()
            TextBoxMatchName.SelectAll()
        End If
    End Sub
End Class
