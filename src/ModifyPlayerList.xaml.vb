' Backs a WPF player-list screen for one vote file. It builds a grid row per player from the
' shared vote data and lets the user assign short team names, rename or delete players, and toggle
' their eligibility. It can also import player names from another vote file, an archived one or
' typed text. Edits follow one path: change PlayerTeams or the ineligible list in memory, write
' the player-team CSV through SavePlayerTeams (or the vote CSV through UpdatePlayerNameInVotes),
' then call UpdatePlayerList to reload Votes and rebuild every row. Controls are made in code and
' registered by name on this element, with the row index built into each name, so later handlers
' reach them through FindName. VoteFile should be set before the element loads, or the Loaded
' rebuild finds no file and only shows a message.
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Imaging

Partial Public Class ModifyPlayerList
    ''' <summary>
    ''' Supplies preferences, demo-mode checks, logging and the vote file list used throughout.
    ''' </summary>
    Private Controller As New Controller
    ''' <summary>
    ''' Shared, so every instance of this class reads and writes the same vote data. Import and
    ''' reload both replace its contents by pointing VoteFile at another file and validating again.
    ''' </summary>
    Private Shared Votes As New VoteClass
    ''' <summary>
    ''' Vote file base name without folder or extension. The code prefixes the votes folder and
    ''' appends '.csv' or the player-team suffix; an empty value means no division was chosen.
    ''' </summary>
    Private CurrentVoteFile As String = ""
    ''' <summary>
    ''' Player names in row order. A row's index is the number at the end of its control names, so
    ''' RenamePlayer, DeletePlayer and MarkPlayerAsIneligible map a clicked button back to a player
    ''' through this list.
    ''' </summary>
    Private AllPlayers As New List(Of String)
    ''' <summary>
    ''' Players that appear in at least one vote. Their rows get no Delete button, and renaming them
    ''' rewrites the vote file.
    ''' </summary>
    Private AllPlayersWithVotes As New List(Of String)
    Private AllTeams As New List(Of String)
    ''' <summary>
    ''' Player name mapped to short team name. It is filled from Votes and edited in place before
    ''' SavePlayerTeams writes it out.
    ''' </summary>
    Private PlayerTeams As New Generic.Dictionary(Of String, String)
    ''' <summary>
    ''' True while the team combo boxes are unlocked; ButtonEditTeams_Click toggles it.
    ''' </summary>
    Private IsEditingTeams As Boolean = False
    Private TeamComboBoxControls As New List(Of ComboBox)
    ''' <summary>
    ''' Collects the Delete, Rename and Eligible buttons made by UpdatePlayerList so that edit mode
    ''' can lock them together.
    ''' </summary>
    Private ActionButtonControls As New List(Of Button)

    ''' <summary>
    ''' Demo mode disables team editing from the start; row buttons are disabled separately as the
    ''' rows are built.
    ''' </summary>
    Sub New()

        InitializeComponent()

        If Controller.IsDemoMode() Then
            ButtonEditTeams.IsEnabled = False
        End If

    End Sub

    ''' <summary>
    ''' Builds the rows once the element is loaded, using whatever VoteFile was set beforehand.
    ''' </summary>
    Private Sub ModifyPlayerList_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        UpdatePlayerList()
    End Sub

    ''' <summary>
    ''' Setting this does not rebuild the rows by itself; the next UpdatePlayerList call uses the
    ''' new name.
    ''' </summary>
    Public Property VoteFile() As String
        Get
            Return CurrentVoteFile
        End Get
        Set(value As String)
            CurrentVoteFile = value
        End Set
    End Property

#Region "Assign Players"
    ''' <summary>
    ''' Validates the team text in every row, asks for confirmation where needed, then copies the
    ''' trimmed team names into PlayerTeams and saves. The checks run in a fixed order. A name over
    ''' four characters blocks the save outright. Otherwise a blank team asks whether to continue,
    ''' and only once that is accepted does a new team name ask again. Example with known teams AB
    ''' and CD and row entries 'AB', '' and 'XYZ': both blank and new are flagged, Yes to the first
    ''' leads to the second prompt, and Yes there saves.
    ''' </summary>
    Private Sub AssignPlayersToTeams()
        Try
            ' Rows are looked up by index up to the player count in Votes, matching the names
            ' UpdatePlayerList gave the controls when it built them.
            Dim playerCount As Integer = Votes.GetAllPlayers.Count
            Dim teamList As List(Of String) = Votes.GetAllTeams
            Dim missingTeamFound As Boolean = False
            Dim newTeamFound As Boolean = False
            Dim teamNameTooLong As Boolean = False
            Dim playerNameBox As String, playerTeamNameBox As String
            For i = 0 To playerCount - 1
                ' FindName returns Object, so .Text is resolved late; both controls are found
                ' through the names registered for this row.
                playerNameBox = Me.FindName("TextBlockPlayerName" & i).Text
                playerTeamNameBox = Me.FindName("ComboBoxTeamName" & i).Text
                If String.IsNullOrWhiteSpace(playerTeamNameBox) Then missingTeamFound = True
                ' A non-blank entry that is not among the teams already in the vote data counts as
                ' a new team.
                If Not (teamList.Contains(playerTeamNameBox)) And Not String.IsNullOrWhiteSpace(playerTeamNameBox) Then newTeamFound = True
                ' Count here is the number of characters in the untrimmed text, so ' ABCD' with a
                ' leading space (5 characters) is also rejected.
                If playerTeamNameBox.Count > 4 Then teamNameTooLong = True
            Next
            If teamNameTooLong Then
                MessageBox.Show("Short Team Name must be not be longer then 4 characters", "Warning")
            End If

            ' Answering No leaves missingTeamFound set, which skips the new-team prompt and the
            ' save as well.
            If missingTeamFound And Not teamNameTooLong Then
                Dim dialogResult As MessageBoxResult = MessageBox.Show("One or more players have not been assigned a team. Continue with save?", "Confirm", MessageBoxButton.YesNo)
                If dialogResult = MessageBoxResult.Yes Then
                    missingTeamFound = False
                End If
            End If

            If newTeamFound And Not missingTeamFound And Not teamNameTooLong Then
                Dim dialogResult As MessageBoxResult = MessageBox.Show("One or more new teams have been entered. Continue with save?", "Confirm", MessageBoxButton.YesNo)
                If dialogResult = MessageBoxResult.Yes Then
                    newTeamFound = False
                End If
            End If

            ' Becomes true when at least one row still has a team after trimming.
            Dim updatePlayerTeams As Boolean = False
            If Not missingTeamFound And Not newTeamFound And Not teamNameTooLong Then
                Dim newTeamName As String
                Dim newTeamNameBox As String
                For i = 0 To playerCount - 1
                    newTeamName = Me.FindName("TextBlockPlayerName" & i).Text.Trim
                    newTeamNameBox = Me.FindName("ComboBoxTeamName" & i).Text.Trim
                    If Not String.IsNullOrWhiteSpace(newTeamNameBox) Then updatePlayerTeams = True
                    ' Only players already keyed in PlayerTeams are updated; names absent from it
                    ' are not added here.
                    If PlayerTeams.ContainsKey(newTeamName) Then PlayerTeams(newTeamName) = newTeamNameBox
                Next
                ' Saving also runs when Votes reports a player list, so clearing every team still
                ' rewrites the file.
                If Votes.HasPlayerList = True Or updatePlayerTeams = True Then
                    SavePlayerTeams()
                End If
            End If

        Catch ex As Exception
            Controller.LogEvent("ModifyPlayerList - AssignPlayersToTeams", ex)
            MessageBox.Show("Error: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Reloads Votes from the current vote file (or the demo text) and rebuilds one grid row per
    ''' player: number, name, team combo box, status image and action buttons. The in-memory lists
    ''' are cleared first so nothing from the previous file or edit carries over. The edit handlers
    ''' call this after saving so the rows show what was just reloaded.
    ''' </summary>
    Private Sub UpdatePlayerList()
        Try
            GridPlayerList.Children.Clear()
            GridPlayerList.RowDefinitions.Clear()
            TeamComboBoxControls.Clear()
            AllPlayersWithVotes.Clear()

            AllPlayers.Clear()
            AllTeams.Clear()
            PlayerTeams.Clear()

            ' Without a vote file nothing is loaded, the grid stays empty and the user is told to
            ' pick a division.
            If Not String.IsNullOrWhiteSpace(CurrentVoteFile) Then

                ' Outside demo mode Votes reads the CSV at votes folder + name + '.csv'. In demo
                ' mode the vote and player texts come from Controller, and VoteFile is set to the
                ' bare name only afterwards.
                If Not Controller.IsDemoMode() Then
                    Votes.VoteFile = Controller.Preferences().ProjectFolderVotes & CurrentVoteFile & ".csv"
                    Votes.ValidateAndGetVotes("", "")
                Else
                    Dim demoFiles As Generic.Dictionary(Of String, String) = Controller.GetDemoVoteFileText(CurrentVoteFile)
                    Votes.ValidateAndGetVotes(demoFiles.Item("VoteFileText"), demoFiles.Item("PlayerFileText"))
                    Votes.VoteFile = CurrentVoteFile
                End If

                ' These four collections come from the freshly validated Votes and replace the
                ' ones cleared above.
                AllPlayersWithVotes = Votes.GetAllPlayersWithVotes()
                AllPlayers = Votes.GetAllPlayers()
                AllTeams = Votes.GetAllTeams()
                PlayerTeams = Votes.GetPlayerTeams()

                ' Row index, shared by the grid row, the suffix of every control name and the
                ' position in AllPlayers.
                Dim count As Integer = 0
                For Each player As String In AllPlayers
                    GridPlayerList.RowDefinitions.Add(New RowDefinition())
                    Dim textBlockPlayerCount As New TextBlock
                    textBlockPlayerCount.Name = "TextBlockPlayerCount" & count
                    ' Displayed numbers start at 1 while control names use the 0-based index: the
                    ' third player shows 3, but its controls end in 2.
                    textBlockPlayerCount.Text = count + 1
                    textBlockPlayerCount.ToolTip = count + 1
                    textBlockPlayerCount.Margin = New Thickness(5)
                    textBlockPlayerCount.Height = 30
                    textBlockPlayerCount.TextTrimming = TextTrimming.CharacterEllipsis
                    textBlockPlayerCount.VerticalAlignment = VerticalAlignment.Center
                    textBlockPlayerCount.FontSize = 18


                    Dim textBlockPlayer As New TextBlock
                    textBlockPlayer.Name = "TextBlockPlayerName" & count
                    textBlockPlayer.Text = player
                    textBlockPlayer.ToolTip = player
                    textBlockPlayer.Margin = New Thickness(5)
                    textBlockPlayer.Height = 30
                    textBlockPlayer.TextTrimming = TextTrimming.CharacterEllipsis
                    textBlockPlayer.VerticalAlignment = VerticalAlignment.Center
                    textBlockPlayer.HorizontalAlignment = HorizontalAlignment.Right
                    textBlockPlayer.FontSize = 18

                    Dim comboBoxTeamName As New ComboBox
                    comboBoxTeamName.Name = "ComboBoxTeamName" & count
                    comboBoxTeamName.Margin = New Thickness(5)
                    comboBoxTeamName.Height = 30
                    comboBoxTeamName.VerticalAlignment = VerticalAlignment.Center
                    comboBoxTeamName.FontSize = 18
                    comboBoxTeamName.IsTextSearchEnabled = True
                    comboBoxTeamName.IsEditable = True
                    ' Combo boxes start locked; ButtonEditTeams_Click unlocks them through
                    ' TeamComboBoxControls.
                    comboBoxTeamName.IsEnabled = False

                    ' Every known team is offered in each row, and the box is editable so a new
                    ' team can be typed in.
                    For Each team As String In AllTeams
                        Dim teamComboboxItem As New ComboBoxItem
                        teamComboboxItem.Content = team
                        comboBoxTeamName.Items.Add(teamComboboxItem)
                    Next

                    ' Pre-fills the row's existing team when Votes reports one for this player.
                    If Votes.PlayerHasTeam(player, Nothing) Then comboBoxTeamName.Text = PlayerTeams.Item(player)

                    Dim wrapPanelActionButtons As New WrapPanel
                    wrapPanelActionButtons.VerticalAlignment = VerticalAlignment.Center

                    '---
                    Dim buttonEligibleIneligible As New Button
                    buttonEligibleIneligible.Name = "ButtonPlayerEligible" & count
                    buttonEligibleIneligible.Margin = New Thickness(2, 2, 2, 2)
                    ' The button's name carries the row index, which the handler parses back to
                    ' find the player.
                    AddHandler buttonEligibleIneligible.Click, AddressOf MarkPlayerAsIneligible
                    wrapPanelActionButtons.Children.Add(buttonEligibleIneligible)
                    If Controller.IsDemoMode() Then
                        buttonEligibleIneligible.IsEnabled = False
                    End If
                    Dim buttonRename As New Button
                    buttonRename.Content = "Rename"
                    buttonRename.Name = "ButtonRenamePlayer" & count
                    buttonRename.Margin = New Thickness(2, 2, 2, 2)
                    AddHandler buttonRename.Click, AddressOf RenamePlayer
                    wrapPanelActionButtons.Children.Add(buttonRename)
                    If Controller.IsDemoMode() Then
                        buttonRename.IsEnabled = False
                    End If
                    ' Status image: by default it has no source and the tooltip 'No Votes'. It
                    ' turns green when the player has votes and red when the player is ineligible;
                    ' the ineligible check comes last, so it overrides the other two.
                    Dim imagePlayerStatus As New Image
                    imagePlayerStatus.Name = "ImagePlayerStatus" & count
                    imagePlayerStatus.Margin = New Thickness(2)
                    imagePlayerStatus.Height = 20
                    imagePlayerStatus.Width = 20
                    imagePlayerStatus.ToolTip = "Player Has No Votes"
                    imagePlayerStatus.HorizontalAlignment = HorizontalAlignment.Center
                    Grid.SetRow(imagePlayerStatus, count)
                    Grid.SetColumn(imagePlayerStatus, 3)
                    GridPlayerList.Children.Add(imagePlayerStatus)
                    ' Only players without votes can be deleted, so the Delete button exists just
                    ' on those rows.
                    If Not AllPlayersWithVotes.Contains(player) Then
                        Dim buttonDelete As New Button
                        buttonDelete.Content = "Delete"
                        buttonDelete.Name = "ButtonDeletePlayer" & count
                        buttonDelete.Margin = New Thickness(2, 2, 2, 2)
                        AddHandler buttonDelete.Click, AddressOf DeletePlayer
                        wrapPanelActionButtons.Children.Add(buttonDelete)
                        ActionButtonControls.Add(buttonDelete)
                        If Controller.IsDemoMode() Then
                            buttonDelete.IsEnabled = False
                        End If
                    Else
                        imagePlayerStatus.Source = New BitmapImage(New Uri("img\document_green.png", UriKind.Relative))
                        imagePlayerStatus.ToolTip = "Player Has Votes"
                    End If

                    ' The button label shows the current state; clicking it toggles that state in
                    ' MarkPlayerAsIneligible.
                    If Votes.GetIneligiblePlayersList.Contains(player) Then
                        imagePlayerStatus.Source = New BitmapImage(New Uri("img\document_red.png", UriKind.Relative))
                        imagePlayerStatus.ToolTip = "Player is Ineligible"
                        buttonEligibleIneligible.Content = "Ineligible"
                    Else
                        buttonEligibleIneligible.Content = "Eligible"
                    End If

                    Grid.SetRow(textBlockPlayerCount, count)
                    Grid.SetRow(textBlockPlayer, count)
                    Grid.SetRow(comboBoxTeamName, count)
                    Grid.SetRow(wrapPanelActionButtons, count)

                    Grid.SetColumn(textBlockPlayerCount, 0)
                    Grid.SetColumn(textBlockPlayer, 1)
                    Grid.SetColumn(comboBoxTeamName, 2)
                    Grid.SetColumn(wrapPanelActionButtons, 4)

                    GridPlayerList.Children.Add(textBlockPlayerCount)
                    GridPlayerList.Children.Add(textBlockPlayer)
                    GridPlayerList.Children.Add(comboBoxTeamName)
                    GridPlayerList.Children.Add(wrapPanelActionButtons)

                    ' RegisterName throws when a name is already taken, so names left from an
                    ' earlier build of this row are released first. The player-name text block
                    ' stands in for all five names because the five are registered together below.
                    If Me.FindName(textBlockPlayer.Name) IsNot Nothing Then
                        Me.UnregisterName(textBlockPlayerCount.Name)
                        Me.UnregisterName(textBlockPlayer.Name)
                        Me.UnregisterName(comboBoxTeamName.Name)
                        Me.UnregisterName(buttonEligibleIneligible.Name)
                        Me.UnregisterName(imagePlayerStatus.Name)
                    End If

                    ' Registering on this element is what lets FindName in AssignPlayersToTeams
                    ' reach controls created in code.
                    Me.RegisterName(textBlockPlayerCount.Name, textBlockPlayerCount)
                    Me.RegisterName(textBlockPlayer.Name, textBlockPlayer)
                    Me.RegisterName(comboBoxTeamName.Name, comboBoxTeamName)
                    Me.RegisterName(buttonEligibleIneligible.Name, buttonEligibleIneligible)
                    Me.RegisterName(imagePlayerStatus.Name, imagePlayerStatus)

                    TeamComboBoxControls.Add(comboBoxTeamName)
                    ' Added so Edit Teams can disable Rename and Eligible during team editing.
                    ActionButtonControls.Add(buttonRename)
                    ActionButtonControls.Add(buttonEligibleIneligible)
                    count = count + 1
                Next
            Else
                ' Reached when no vote file is set; the event is logged and the user is prompted
                ' to choose a division.
                Controller.LogEvent("ModifyPlayerList - Assign Teams", "Division Not Selected")
                MessageBox.Show(Environment.NewLine & "Ensure you selected a division and there is valid data in the votes file.")
            End If

        Catch ex As Exception
            Controller.LogEvent("ModifyPlayerList - ButtonAssignTeams_Click", ex)
            MessageBox.Show("Error: " & ex.Message)
        End Try
    End Sub
#End Region

#Region "Import Players"
    ''' <summary>
    ''' Selections made in the import dialog and read by CopyImportPlayers; the type is 'Current',
    ''' 'Archived' or 'TextEntry'.
    ''' </summary>
    Private ImportSelectedVoteFileType As String = ""
    Private ImportSelectedArchiveName As String = ""
    Private ImportSelectedArchivedVoteFileName As String = ""
    Private ImportSelectedCurrentVoteFileName As String = ""
    ''' <summary>
    ''' Builds the import dialog in code. Three radio buttons pick the source, and a scrolling panel
    ''' holds the matching chooser: other vote files, an archive group with its files, or a text
    ''' box. The Import Names button runs CopyImportPlayers. The dialog is modal, and closing it
    ''' reloads the player list.
    ''' </summary>
    Private Sub HyperlinkImportPlayerNames_Click(sender As Object, e As RoutedEventArgs) Handles HyperlinkImportPlayerNames.Click
        Try
            If Not String.IsNullOrWhiteSpace(CurrentVoteFile) Then
                Dim gridContainer As New Grid
                gridContainer.Margin = New Thickness(5)
                gridContainer.RowDefinitions.Add(New RowDefinition)
                gridContainer.RowDefinitions.Add(New RowDefinition)
                gridContainer.RowDefinitions.Add(New RowDefinition)
                gridContainer.RowDefinitions.Add(New RowDefinition)
                ' Row 2 keeps the default star height, so the scrolling chooser takes whatever
                ' space is left in the fixed 500-pixel window.
                gridContainer.RowDefinitions(0).Height = New GridLength(100)
                gridContainer.RowDefinitions(1).Height = New GridLength(50)
                gridContainer.RowDefinitions(3).Height = New GridLength(50)

                Dim textBlockDesc As New TextBlock
                textBlockDesc.TextWrapping = TextWrapping.Wrap
                textBlockDesc.FontSize = 15
                textBlockDesc.Text = "Select an option below to import players from a separate vote file or import your own player list." & Environment.NewLine
                textBlockDesc.Text = textBlockDesc.Text & "This will not assign votes to anyone, it will just make the players be selectable when adding votes and is entirely optionally as you can still add new players when entering votes."

                Dim radioCurrent As New RadioButton
                radioCurrent.Content = "Current Vote File"
                radioCurrent.FontSize = 17
                radioCurrent.VerticalContentAlignment = VerticalAlignment.Center
                radioCurrent.Margin = New Thickness(0, 5, 10, 5)
                Dim radioArchived As New RadioButton
                radioArchived.Content = "Archived Vote File"
                radioArchived.FontSize = 17
                radioArchived.VerticalContentAlignment = VerticalAlignment.Center
                radioArchived.Margin = New Thickness(10, 5, 0, 5)
                Dim radioTextEntry As New RadioButton
                radioTextEntry.Content = "Text Entry"
                radioTextEntry.FontSize = 17
                radioTextEntry.VerticalContentAlignment = VerticalAlignment.Center
                radioTextEntry.Margin = New Thickness(10, 5, 0, 5)
                Dim wrapMain As New WrapPanel
                wrapMain.Children.Add(radioCurrent)
                wrapMain.Children.Add(radioArchived)
                wrapMain.Children.Add(radioTextEntry)
                wrapMain.HorizontalAlignment = HorizontalAlignment.Center
                wrapMain.VerticalAlignment = VerticalAlignment.Center

                ' All three radios share one handler, which tells them apart by their Content
                ' text.
                AddHandler radioCurrent.Checked, AddressOf SelectImportVoteFileType
                AddHandler radioArchived.Checked, AddressOf SelectImportVoteFileType
                AddHandler radioTextEntry.Checked, AddressOf SelectImportVoteFileType

                Dim buttonImportNames As New Button
                If Controller.IsDemoMode() Then
                    buttonImportNames.Content = "Import Names (Disabled in Demo Mode)"
                    buttonImportNames.IsEnabled = False
                Else
                    buttonImportNames.Content = "Import Names"
                End If
                buttonImportNames.VerticalAlignment = VerticalAlignment.Center
                buttonImportNames.HorizontalAlignment = HorizontalAlignment.Center

                AddHandler buttonImportNames.Click, AddressOf CopyImportPlayers

                'current vote name list
                Dim scrollPlayerList As New ScrollViewer
                Dim dockPlayerList As New DockPanel
                dockPlayerList.Margin = New Thickness(10)

                ' Adds a radio button for every vote file except the one being edited, so a file
                ' cannot import from itself.
                Dim allVoteFiles As List(Of String) = New List(Of String)
                allVoteFiles = Controller.VoteFileList
                Dim stackVoteFile As New StackPanel
                Dim radioVoteFile As New RadioButton
                For Each voteFileName As String In allVoteFiles
                    If Not voteFileName = CurrentVoteFile Then
                        radioVoteFile = New RadioButton
                        radioVoteFile.Content = voteFileName
                        radioVoteFile.FontSize = 16
                        radioVoteFile.VerticalContentAlignment = VerticalAlignment.Center
                        AddHandler radioVoteFile.Checked, AddressOf SelectImportCurrentVoteFile
                        stackVoteFile.Children.Add(radioVoteFile)
                    End If
                Next
                dockPlayerList.Children.Add(stackVoteFile)


                Dim stackArchives As New StackPanel

                Dim radioCurrentVoteArchive As New RadioButton
                Dim comboboxVoteArchives As New ComboBox
                ' Selections from an earlier opening are reset so a stale file choice cannot be
                ' imported.
                ImportSelectedArchiveName = ""
                ImportSelectedCurrentVoteFileName = ""
                ImportSelectedArchivedVoteFileName = ""
                If Directory.Exists(Controller.Preferences().ProjectFolderVoteArchives) Then
                    Dim archivalGroups As New List(Of String)
                    ' Archive groups are the subfolders of the archive folder. They are sorted by
                    ' path and then reversed, so they are listed in descending order, e.g. B
                    ' before A.
                    archivalGroups = Directory.GetDirectories(Controller.Preferences().ProjectFolderVoteArchives).ToList
                    archivalGroups.Sort()
                    archivalGroups.Reverse()
                    If archivalGroups.Count > 0 Then
                        Dim x As Integer = 0
                        Dim selectionText As String = ""
                        For Each archiveGroupFolder As String In archivalGroups
                            Dim archiveGroup As New IO.DirectoryInfo(archiveGroupFolder)
                            Dim comboItem As New Controls.ComboBoxItem
                            comboItem.Content = archiveGroup.Name
                            ' Each selection fills the archive stack with the files of the chosen
                            ' group.
                            AddHandler comboboxVoteArchives.SelectionChanged, AddressOf SelectImportArchiveGroup
                            comboboxVoteArchives.Items.Add(comboItem)
                        Next

                    End If
                Else
                End If
                comboboxVoteArchives.FontSize = 16
                comboboxVoteArchives.Margin = New Thickness(0, 0, 0, 20)
                ' Docked at the top, so the archive file list fills the space below it in the dock
                ' panel.
                comboboxVoteArchives.SetValue(DockPanel.DockProperty, Dock.Top)

                dockPlayerList.Children.Add(comboboxVoteArchives)
                dockPlayerList.Children.Add(stackArchives)

                Dim textBoxTextListEntry As New TextBox
                Dim stackTextEntry As New StackPanel
                Dim textBlockTextEntryDesc As New TextBlock
                textBlockTextEntryDesc.Name = "TextBlockTextEntryDesc"
                textBlockTextEntryDesc.Text = "One Name per Line"
                textBlockTextEntryDesc.FontSize = 16
                textBlockTextEntryDesc.Margin = New Thickness(5)
                textBlockTextEntryDesc.SetValue(DockPanel.DockProperty, Dock.Top)
                textBoxTextListEntry.AcceptsReturn = True
                ' These names matter: SelectImportVoteFileType and CopyImportPlayers find the text
                ' box and its label through them.
                textBoxTextListEntry.Name = "TextBoxTextEntryPlayerList"
                textBoxTextListEntry.FontSize = 20

                dockPlayerList.Children.Add(textBlockTextEntryDesc)
                dockPlayerList.Children.Add(textBoxTextListEntry)

                scrollPlayerList.VerticalScrollBarVisibility = ScrollBarVisibility.Auto
                scrollPlayerList.Content = dockPlayerList

                Grid.SetRow(textBlockDesc, 0)
                Grid.SetRow(wrapMain, 1)
                Grid.SetRow(scrollPlayerList, 2)
                Grid.SetRow(buttonImportNames, 3)

                ' The names remain from an earlier opening of the dialog, and RegisterName would
                ' throw on duplicates, so the whole set is released first; one name is checked on
                ' behalf of all of them.
                If Not Me.FindName("RadioButtonTypeCurrentVoteFile") Is Nothing Then
                    Me.UnregisterName("RadioButtonTypeCurrentVoteFile")
                    Me.UnregisterName("RadioButtonTypeArchivedVoteFile")
                    Me.UnregisterName("RadioButtonTypeTextEntry")
                    Me.UnregisterName("StackPanelCurrentVoteFile")
                    Me.UnregisterName("StackPanelArchivedVoteFile")
                    Me.UnregisterName("ComboBoxArchivedVoteFile")
                    Me.UnregisterName("TextBoxTextEntryPlayerList")
                    Me.UnregisterName("TextBlockTextEntryDesc")
                    Me.UnregisterName("DialogImportNames")
                End If
                Me.RegisterName("RadioButtonTypeCurrentVoteFile", radioCurrent)
                Me.RegisterName("RadioButtonTypeArchivedVoteFile", radioArchived)
                Me.RegisterName("RadioButtonTypeTextEntry", radioTextEntry)
                Me.RegisterName("StackPanelCurrentVoteFile", stackVoteFile)
                Me.RegisterName("StackPanelArchivedVoteFile", stackArchives)
                Me.RegisterName("ComboBoxArchivedVoteFile", comboboxVoteArchives)
                Me.RegisterName("TextBlockTextEntryDesc", textBlockTextEntryDesc)
                Me.RegisterName("TextBoxTextEntryPlayerList", textBoxTextListEntry)

                gridContainer.Children.Add(textBlockDesc)
                gridContainer.Children.Add(wrapMain)
                gridContainer.Children.Add(scrollPlayerList)
                gridContainer.Children.Add(buttonImportNames)

                Dim dialogImportPlayerNames As New Window
                dialogImportPlayerNames.Height = 500
                dialogImportPlayerNames.Width = 500
                dialogImportPlayerNames.Title = "Import Player Names"
                ' This is checked only after the names are registered because it fires
                ' SelectImportVoteFileType, which uses FindName to show the current-file chooser
                ' and hide the others.
                radioCurrent.IsChecked = True
                ' UpdatePlayerList reloads Votes from the current vote file, replacing the source
                ' file that CopyImportPlayers loaded into the shared Votes.
                AddHandler dialogImportPlayerNames.Closed, AddressOf UpdatePlayerList
                ' Registered so CopyImportPlayers can find and close the dialog after a successful
                ' import.
                Me.RegisterName("DialogImportNames", dialogImportPlayerNames)
                dialogImportPlayerNames.Content = gridContainer
                dialogImportPlayerNames.ShowDialog()
            Else
                Controller.LogEvent("ModifyPlayerList - Import Player Name", "Division Not Selected")
                MessageBox.Show(Environment.NewLine & "Ensure you selected a division and there is valid data in the votes file.")
            End If

        Catch ex As Exception
            Controller.LogEvent("ModifyPlayerList - HyperlinkImportPlayerNames_Click", ex)
            MessageBox.Show("Error: " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Records which other current vote file was checked; sender is late-bound.
    ''' </summary>
    Private Sub SelectImportCurrentVoteFile(sender As Object, e As RoutedEventArgs)
        If sender.IsChecked Then ImportSelectedCurrentVoteFileName = sender.Content
    End Sub

    ''' <summary>
    ''' Records which file inside the chosen archive group was checked.
    ''' </summary>
    Private Sub SelectImportArchivedVoteFile(sender As Object, e As RoutedEventArgs)
        If sender.IsChecked Then ImportSelectedArchivedVoteFileName = sender.Content
    End Sub

    ''' <summary>
    ''' Switches the dialog to the chooser for the checked source by matching its Content text:
    ''' 'Current Vote File' contains 'Current', 'Archived Vote File' contains 'Archived' and 'Text
    ''' Entry' contains 'Text'. It shows that chooser, collapses the others and bolds the selected
    ''' radio.
    ''' </summary>
    Private Sub SelectImportVoteFileType(sender As Object, e As RoutedEventArgs)
        Try
            If sender.Content.Contains("Current") Then
                'current function
                ImportSelectedVoteFileType = "Current"
                Me.FindName("StackPanelCurrentVoteFile").Visibility = Visibility.Visible
                Me.FindName("StackPanelArchivedVoteFile").Visibility = Visibility.Collapsed
                Me.FindName("ComboBoxArchivedVoteFile").Visibility = Visibility.Collapsed
                Me.FindName("TextBlockTextEntryDesc").Visibility = Visibility.Collapsed
                Me.FindName("TextBoxTextEntryPlayerList").Visibility = Visibility.Collapsed
                Me.FindName("RadioButtonTypeCurrentVoteFile").FontWeight = FontWeights.Bold
                Me.FindName("RadioButtonTypeArchivedVoteFile").FontWeight = FontWeights.Normal
                Me.FindName("RadioButtonTypeTextEntry").FontWeight = FontWeights.Normal
            ElseIf sender.Content.Contains("Archived") Then
                ImportSelectedVoteFileType = "Archived"
                Me.FindName("StackPanelCurrentVoteFile").Visibility = Visibility.Collapsed
                Me.FindName("StackPanelArchivedVoteFile").Visibility = Visibility.Visible
                Me.FindName("ComboBoxArchivedVoteFile").Visibility = Visibility.Visible
                Me.FindName("TextBlockTextEntryDesc").Visibility = Visibility.Collapsed
                Me.FindName("TextBoxTextEntryPlayerList").Visibility = Visibility.Collapsed
                Me.FindName("RadioButtonTypeCurrentVoteFile").FontWeight = FontWeights.Normal
                Me.FindName("RadioButtonTypeArchivedVoteFile").FontWeight = FontWeights.Bold
                Me.FindName("RadioButtonTypeTextEntry").FontWeight = FontWeights.Normal
            ElseIf sender.Content.Contains("Text") Then
                ImportSelectedVoteFileType = "TextEntry"
                Me.FindName("StackPanelCurrentVoteFile").Visibility = Visibility.Collapsed
                Me.FindName("StackPanelArchivedVoteFile").Visibility = Visibility.Collapsed
                Me.FindName("ComboBoxArchivedVoteFile").Visibility = Visibility.Collapsed
                Me.FindName("TextBlockTextEntryDesc").Visibility = Visibility.Visible
                Me.FindName("TextBoxTextEntryPlayerList").Visibility = Visibility.Visible
                Me.FindName("RadioButtonTypeCurrentVoteFile").FontWeight = FontWeights.Normal
                Me.FindName("RadioButtonTypeArchivedVoteFile").FontWeight = FontWeights.Normal
                Me.FindName("RadioButtonTypeTextEntry").FontWeight = FontWeights.Bold
            End If
        Catch ex As Exception
            Controller.LogEvent("ModifyPlayerList - SelectImportVoteFileType", ex)
            MessageBox.Show("Error: " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Handles a new archive group in the combo box. The group's folder path is the archive folder
    ''' preference followed directly by the group name, so that preference must end with a
    ''' separator. One radio button is listed per file, shown without its extension, skipping
    ''' player-team files whose names contain the team-file suffix plus '.csv'.
    ''' </summary>
    Private Sub SelectImportArchiveGroup(sender As Object, e As RoutedEventArgs)
        ImportSelectedArchiveName = sender.SelectedItem.Content
        If IO.Directory.Exists(Controller.Preferences().ProjectFolderVoteArchives & ImportSelectedArchiveName) Then

            ' Files listed for a previously chosen group are removed first.
            Me.FindName("StackPanelArchivedVoteFile").Children.Clear()
            Dim allVoteFiles As String() = IO.Directory.GetFiles(Controller.Preferences().ProjectFolderVoteArchives & ImportSelectedArchiveName)
            If allVoteFiles.Length > 0 Then
                Dim count As Integer = 0
                For Each voteFilePath As String In allVoteFiles
                    If Not voteFilePath.Contains(Controller.Preferences().PlayerTeamsFileAddition & ".csv") Then
                        Dim archiveName As New RadioButton()
                        archiveName.Content = IO.Path.GetFileNameWithoutExtension(voteFilePath)
                        archiveName.FontSize = 16
                        archiveName.VerticalContentAlignment = VerticalAlignment.Center
                        archiveName.Margin = New Thickness(4)
                        AddHandler archiveName.Checked, AddressOf SelectImportArchivedVoteFile
                        Me.FindName("StackPanelArchivedVoteFile").Children.Add(archiveName)
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Merges imported player names into the current file's player-team list and writes it. A
    ''' snapshot of the current teams is taken before Votes is cleared and loaded with the source
    ''' file. Each imported name is then added if new, with the source team or a blank one, or has
    ''' its team updated if the source gives one. Example: current Ann→AB and an import of Ann→CD
    ''' plus Bob with no team give Ann→CD (1 updated) and Bob→blank (1 added).
    ''' </summary>
    Private Sub CopyImportPlayers()
        Try
            'First Test for an ineligible player and warning they need to be remarked.
            Dim proceed As Boolean = True
            ' The file written below holds only name and team, so any ineligible marks would be
            ' lost; the user confirms first.
            If Votes.GetIneligiblePlayersList.Count > 0 Then
                proceed = False
                If MessageBox.Show("Any ineligible players you had set will need to be marked again. Continue?", "Warning", MessageBoxButton.YesNo) = MessageBoxResult.Yes Then
                    proceed = True
                End If
            End If
            If proceed Then
                Dim voteFileSource As String = ""
                Dim currentPlayerTeams As New Generic.Dictionary(Of String, String)
                Dim dataToImport As New Generic.Dictionary(Of String, String)
                ' Copied entry by entry so the snapshot stands apart from Votes, which is cleared
                ' and reloaded next.
                For Each storeCurrentPlayerTeam As KeyValuePair(Of String, String) In Votes.GetPlayerTeams
                    currentPlayerTeams.Add(storeCurrentPlayerTeam.Key, storeCurrentPlayerTeam.Value)
                Next

                ' From here on Votes holds the source file rather than the current one, until
                ' UpdatePlayerList reloads it when the dialog closes.
                Votes.ClearVotes()

                Dim importPlayerTeams As New Generic.Dictionary(Of String, String)
                Dim importPlayers As New List(Of String)
                ' A source type with no file chosen matches no branch, which leaves importPlayers
                ' empty and ends in 'No Players Found'.
                If ImportSelectedVoteFileType = "Current" And Not String.IsNullOrWhiteSpace(ImportSelectedCurrentVoteFileName) Then
                    If IO.File.Exists(Controller.Preferences().ProjectFolderVotes & ImportSelectedCurrentVoteFileName & ".csv") Then

                        voteFileSource = Controller.Preferences().ProjectFolderVotes & ImportSelectedCurrentVoteFileName & ".csv"
                        Votes.VoteFile = voteFileSource
                        Votes.ValidateAndGetVotes("", "")

                        importPlayerTeams = Votes.GetPlayerTeams()
                        importPlayers = Votes.GetAllPlayers()
                    End If
                ElseIf ImportSelectedVoteFileType = "Archived" And Not String.IsNullOrWhiteSpace(ImportSelectedArchiveName) And Not String.IsNullOrWhiteSpace(ImportSelectedArchivedVoteFileName) Then
                    ' Archived files sit in the group subfolder, joined to it with a backslash.
                    If IO.File.Exists(Controller.Preferences().ProjectFolderVoteArchives & ImportSelectedArchiveName & "\" & ImportSelectedArchivedVoteFileName & ".csv") Then

                        voteFileSource = Controller.Preferences().ProjectFolderVoteArchives & ImportSelectedArchiveName & "\" & ImportSelectedArchivedVoteFileName & ".csv"
                        Votes.VoteFile = voteFileSource
                        Votes.ValidateAndGetVotes("", "")

                        importPlayerTeams = Votes.GetPlayerTeams()
                        importPlayers = Votes.GetAllPlayers()
                    End If
                ElseIf ImportSelectedVoteFileType = "TextEntry" Then
                    ' Typed names carry no teams, so importPlayerTeams stays empty: new names get
                    ' a blank team and existing ones are left as they are.
                    importPlayers.AddRange(Me.FindName("TextBoxTextEntryPlayerList").Text.Split(Environment.NewLine))
                End If

                Dim importCount As Integer = 0
                Dim updateCount As Integer = 0
                If importPlayers.Count > 0 Then
                    For Each player As String In importPlayers
                        ' Trimming and skipping blanks drops empty lines and any stray whitespace
                        ' left around a name by the split.
                        player = player.Trim
                        If String.IsNullOrWhiteSpace(player) Then Continue For
                        If Not currentPlayerTeams.ContainsKey(player) Then
                            If importPlayerTeams.ContainsKey(player) Then
                                currentPlayerTeams.Add(player, importPlayerTeams(player))
                            Else
                                currentPlayerTeams.Add(player, "")
                            End If
                            importCount = importCount + 1
                        ElseIf importPlayerTeams.ContainsKey(player) Then
                            currentPlayerTeams.Item(player) = importPlayerTeams.Item(player)
                            updateCount = updateCount + 1
                        End If
                    Next

                    Dim playerTeamsExport As String = ""
                    For Each player As KeyValuePair(Of String, String) In currentPlayerTeams
                        ' One 'name,team' line per player, including current players that were
                        ' absent from the import.
                        playerTeamsExport = playerTeamsExport & player.Key & "," & player.Value & Environment.NewLine
                    Next
                    If Not String.IsNullOrWhiteSpace(playerTeamsExport) Then
                        ' Overwrites the player-team file of the vote file being edited, whose
                        ' path is the votes folder, vote file name, team-file suffix and '.csv'.
                        File.WriteAllText(Controller.Preferences().ProjectFolderVotes & CurrentVoteFile & Controller.Preferences().PlayerTeamsFileAddition & ".csv", playerTeamsExport)

                        Dim messageResult As String = ""
                        messageResult = importCount & " Players Added" & Environment.NewLine
                        messageResult = messageResult & updateCount & " Players Updated"
                        MessageBox.Show(messageResult, "Pre Fill Complete")
                        ' Closing the dialog fires its Closed handler, which rebuilds the list.
                        Dim importDialog As Window = Me.FindName("DialogImportNames")
                        If Not importDialog Is Nothing Then importDialog.Close()
                    Else
                        MessageBox.Show("No Players Found", "Message")
                    End If
                Else
                    MessageBox.Show("No Players Found", "Message")
                End If
            End If
        Catch ex As Exception
            Controller.LogEvent("ModifyVotes - CopyImportPlayers", ex)
            MessageBox.Show("Error: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Writes PlayerTeams to the current vote file's player-team CSV, one 'name,team' line per
    ''' player. When any player is ineligible, every line gets two more fields: ',,False' for
    ''' players in the ineligible list and ',,True' for the rest. Example: with Bob ineligible, the
    ''' lines are 'Ann,AB,,True' and 'Bob,CD,,False'. An empty PlayerTeams deletes the file instead.
    ''' </summary>
    Private Sub SavePlayerTeams()
        Try
            Dim filePath As String = Controller.Preferences().ProjectFolderVotes & CurrentVoteFile & Controller.Preferences().PlayerTeamsFileAddition & ".csv"
            If PlayerTeams.Count > 0 Then
                ' StreamWriter replaces any existing content of the file.
                Dim fileWriter As New StreamWriter(filePath)
                For Each player As KeyValuePair(Of String, String) In PlayerTeams
                    Dim additional As String = ""
                    If Votes.GetIneligiblePlayersList.Count > 0 Then
                        Dim isEligible As Boolean = Votes.GetIneligiblePlayersList.Contains(player.Key)
                        If isEligible Then
                            additional = ",,False"
                        Else
                            additional = ",,True"
                        End If
                    End If

                    fileWriter.WriteLine(player.Key & "," & player.Value & additional)
                Next
                fileWriter.Close()
            Else
                ' File.Delete does not throw when the file is absent, so an empty list with no
                ' file on disk simply ends here.
                File.Delete(filePath)
            End If

        Catch ex As Exception
            Controller.LogEvent("ModifyVotes - SavePlayerTeams", ex)
            MessageBox.Show("Error: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Renames the player of the clicked row. The row index is the digits left in the button name,
    ''' e.g. 'ButtonRenamePlayer12' gives 12. If the player has votes, the user confirms and the
    ''' vote file is rewritten first. The team entry then moves to the new name, the ineligible mark
    ''' follows it, and the list is reloaded.
    ''' </summary>
    Private Sub RenamePlayer(sender As Object, e As RoutedEventArgs)
        Try
            Dim playerNumber As Integer = -1
            Dim playerName As String = ""
            If Integer.TryParse(Regex.Replace(sender.Name, "[^0-9]", ""), playerNumber) Then
                ' Bounds check: index 12 needs at least 13 players.
                If playerNumber > -1 And AllPlayers.Count >= playerNumber + 1 Then
                    'player name found
                    playerName = AllPlayers(playerNumber)

                End If
            End If
            If Not String.IsNullOrWhiteSpace(playerName) Then
                Dim newPlayerName As String = InputBox("Rename '" & playerName & "'?" & Environment.NewLine & "Enter new name:", "Rename Player", playerName)
                ' Blank input, which is also what InputBox returns on Cancel, or an unchanged name
                ' aborts the rename.
                If Not String.IsNullOrWhiteSpace(newPlayerName) And Not newPlayerName = playerName Then
                    Dim proceed As Boolean = True
                    ' Players without votes skip this confirmation, so proceed stays true and only
                    ' the team list changes.
                    If AllPlayersWithVotes.Contains(playerName) Then
                        proceed = False
                        Dim dialogResult As MessageBoxResult = MessageBox.Show("Find all vote entries for '" & playerName & "' and replace them with '" & newPlayerName & "'?", "Confirm", MessageBoxButton.YesNo)
                        If dialogResult = MessageBoxResult.Yes Then
                            proceed = True
                            ' Merging into another player's existing votes needs a second Yes.
                            If AllPlayersWithVotes.Contains(newPlayerName) Then
                                Dim dialogDuplicateResult As MessageBoxResult = MessageBox.Show(newPlayerName & " already has votes. This will combine all votes of these two players." & Environment.NewLine & "Would you like to continue?", "Confirm", MessageBoxButton.YesNo)
                                If dialogDuplicateResult = MessageBoxResult.No Then proceed = False
                            End If
                            If proceed Then UpdatePlayerNameInVotes(playerName, newPlayerName)
                        End If
                    End If
                    ' The team map is touched only when the old name has an entry and Votes
                    ' reports a player list; a declined vote rewrite leaves proceed false and
                    ' changes nothing.
                    If PlayerTeams.ContainsKey(playerName) And Votes.HasPlayerList And proceed Then
                        If PlayerTeams.ContainsKey(newPlayerName) Then
                            'this means that the new name is already in the list and the old name is going to be removed as the name will be changed
                            PlayerTeams.Remove(playerName)
                        Else
                            'this process will add the new player with the team of the old player, and then remove the old player
                            PlayerTeams.Add(newPlayerName, PlayerTeams.Item(playerName))
                            ' This branch moves the old team to the new name. When the new name
                            ' already had an entry, the branch above only removes the old entry,
                            ' so the new name's existing team wins.
                            PlayerTeams.Remove(playerName)
                        End If
                        ' The new name keeps an ineligible mark.
                        If Votes.GetIneligiblePlayersList.Contains(playerName) Then Votes.RemovePlayerFromIneligibleList(playerName) : Votes.AddPlayerToIneligibleList(newPlayerName)
                        'update file
                        SavePlayerTeams()
                    End If
                    ' Runs even when only the votes changed, so both files are reloaded into the
                    ' rows.
                    UpdatePlayerList()
                Else
                    MessageBox.Show("Player name not changed", "Message")
                End If
            Else
                MessageBox.Show("Player Not Found", "Message")
            End If
        Catch ex As Exception
            Controller.LogEvent("ModifyVotes - RenamePlayer", ex)
            MessageBox.Show("Error: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Removes a player without votes from the player-team file, finding the player through the row
    ''' index in the button name as RenamePlayer does. Players with votes are refused with a
    ''' message, and removing a name absent from PlayerTeams changes nothing.
    ''' </summary>
    Private Sub DeletePlayer(sender As Object, e As RoutedEventArgs)
        Try
            Dim playerNumber As Integer = -1
            Dim playerName As String = ""
            If Integer.TryParse(Regex.Replace(sender.Name, "[^0-9]", ""), playerNumber) Then
                If playerNumber > -1 And AllPlayers.Count >= playerNumber + 1 Then
                    'player name found
                    playerName = AllPlayers(playerNumber)
                End If
            End If
            If Not String.IsNullOrWhiteSpace(playerName) Then
                If Not AllPlayersWithVotes.Contains(playerName) Then
                    If MessageBox.Show("Delete '" & playerName & "' from player list?" & Environment.NewLine & "This player has no votes.", "Confirmation", MessageBoxButton.YesNo) = MessageBoxResult.Yes Then
                        PlayerTeams.Remove(playerName)
                        SavePlayerTeams()
                        UpdatePlayerList()
                    End If
                Else
                    MessageBox.Show("'" & playerName & "' has votes assigned so cannot be removed." & Environment.NewLine & "Remove players votes first.", "Message")
                End If
            Else
                MessageBox.Show("Player Not Found", "Message")
            End If
        Catch ex As Exception
            Controller.LogEvent("ModifyVotes - DeletePlayer", ex)
            MessageBox.Show("Error: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Toggles the clicked row's player in the shared ineligible list. It then saves, so
    ''' SavePlayerTeams writes the flag fields, and rebuilds the rows so the button label and status
    ''' image show the new state.
    ''' </summary>
    Private Sub MarkPlayerAsIneligible(sender As Object, e As RoutedEventArgs)
        Try
            Dim playerNumber As Integer = -1
            Dim playerName As String = ""
            If Integer.TryParse(Regex.Replace(sender.Name, "[^0-9]", ""), playerNumber) Then
                If playerNumber > -1 And AllPlayers.Count >= playerNumber + 1 Then
                    'player name found
                    playerName = AllPlayers(playerNumber)
                End If
            End If
            If Not String.IsNullOrWhiteSpace(playerName) Then
                If Votes.GetIneligiblePlayersList.Contains(playerName) Then
                    Votes.RemovePlayerFromIneligibleList(playerName)
                Else
                    Votes.AddPlayerToIneligibleList(playerName)
                End If
                SavePlayerTeams()
                UpdatePlayerList()
            End If

        Catch ex As Exception
            Controller.LogEvent("ModifyVotes - MarkPlayerAsIneligible", ex)
            MessageBox.Show("Error: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Replaces every exact match of OriginalName with NewName in the vote rows held by Votes, then
    ''' rewrites the whole vote CSV by comma-joining each row. Only columns from index 2 on are
    ''' compared; renaming Ann in a row {x, y, 'Ann', 'Bob'} changes index 2 alone. Nothing is
    ''' written when no entry matches, and the number of changed entries is reported.
    ''' </summary>
    Private Sub UpdatePlayerNameInVotes(OriginalName As String, NewName As String)
        Try

            If Not String.IsNullOrWhiteSpace(OriginalName) And Not String.IsNullOrWhiteSpace(NewName) Then
                ' Rows are edited in place through late binding; each row is a string array, which
                ' the write loop below relies on.
                Dim allVotes As Array = Votes.GetAllVotes
                Dim count As Integer = 0
                For row = 0 To allVotes.Length - 1
                    For voteCategory = 0 To allVotes(row).Length - 1
                        If voteCategory > 1 Then
                            If OriginalName = allVotes(row)(voteCategory) Then
                                allVotes(row)(voteCategory) = NewName
                                count = count + 1
                            End If
                        End If
                    Next

                Next
                If count > 0 Then
                    Dim voteFilePath As String = Controller.Preferences().ProjectFolderVotes & CurrentVoteFile & ".csv"
                    Dim DataFile As StreamWriter
                    DataFile = New StreamWriter(voteFilePath)
                    Try
                        For Each line As String() In allVotes
                            DataFile.WriteLine(String.Join(",", line))
                        Next
                        DataFile.Close()
                    Catch ex As Exception
                        DataFile.Close()
                        Controller.LogEvent("ModifyVotes - UpdatePlayerName. Writing.", ex)
                        MessageBox.Show("Error: " & ex.Message, "Error")
                    End Try
                    ' Picks the singular or plural wording for the count of changed entries.
                    If count = 1 Then
                        MessageBox.Show(count & " entry has been updated")
                    Else
                        MessageBox.Show(count & " entries have been updated")
                    End If
                End If
            Else
                MessageBox.Show("Names have not been entered", "Warning")
            End If
        Catch ex As Exception
            Controller.LogEvent("ModifyVotes - UpdatePlayerName", ex)
            MessageBox.Show("Error: " & ex.Message, "Error")
        End Try
    End Sub


#End Region


    ''' <summary>
    ''' Toggles team editing. Entering it unlocks every team combo box and locks all action buttons.
    ''' Leaving it validates and saves through AssignPlayersToTeams, then rebuilds the rows, which
    ''' come back with locked combo boxes, and unlocks the action buttons again.
    ''' </summary>
    Private Sub ButtonEditTeams_Click(sender As Object, e As RoutedEventArgs) Handles ButtonEditTeams.Click

        If IsEditingTeams Then
            AssignPlayersToTeams()
            UpdatePlayerList()
            For Each actionButton As Button In ActionButtonControls
                actionButton.IsEnabled = True
            Next
            ButtonEditTeams.Content = "Edit Teams"
            IsEditingTeams = False
        Else
            For Each teamName As ComboBox In TeamComboBoxControls
                teamName.IsEnabled = True
            Next
            ' Rename, Delete and Eligible all end in UpdatePlayerList, which would discard unsaved
            ' team text, so they are disabled while editing.
            For Each actionButton As Button In ActionButtonControls
                actionButton.IsEnabled = False
            Next
            ButtonEditTeams.Content = "Save Teams"
            IsEditingTeams = True

        End If

    End Sub
End Class
