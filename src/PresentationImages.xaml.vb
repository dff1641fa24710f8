Imports System.IO

''' <summary>
''' The Images tab. Per image kind the user picks an image group: a sub-folder of the kind's media
''' folder, "Default" (the folder itself) or "*None" (no images). The Temp lists hold the image
''' files of the chosen groups and are what a started presentation shows. The groups of the four
''' kinds a schedule item also holds are kept in the preferences; the logo group is not stored.
''' </summary>
Public Class PresentationImages

    Private Controller As New Controller
    Public TempBackgroundImagesList As New List(Of String)
    Public TempSponsorImagesList As New List(Of String)
    Public TempPlayerImagesList As New List(Of String)
    Public TempClubLogoImagesList As New List(Of String)
    Public TempLogoImagesList As New List(Of String)
    Dim FullPlayerList As New List(Of String)
    Dim FullTeamList As New List(Of String)
    Dim Loading As Boolean = False

    Public Sub New()
        InitializeComponent()
        UpdateImageGroupLists()
    End Sub

    Public WriteOnly Property SetFullPlayerList As List(Of String)
        Set(value As List(Of String))
            FullPlayerList = value
            UpdatePlayerAndTeamLists()
        End Set
    End Property

    Public WriteOnly Property SetFullTeamList As List(Of String)
        Set(value As List(Of String))
            FullTeamList = value
            UpdatePlayerAndTeamLists()
        End Set
    End Property

    Public WriteOnly Property SetDivisionName As String
        Set(value As String)
            TextBlockDivisionName.Text = value
        End Set
    End Property

    ''' <summary>
    ''' "Default", "*None", then the sub-folders of Folder.
    ''' </summary>
    Public Shared Function GetImageGroups(Folder As String) As List(Of String)
        Dim Groups As New List(Of String) From {"Default", "*None"}
        If Directory.Exists(Folder) Then
            For Each SubFolder In Directory.GetDirectories(Folder)
                Groups.Add(Path.GetFileName(SubFolder))
            Next
        End If
        Return Groups
    End Function

    ''' <summary>
    ''' The image files of a group, found the way the schedule path of PresentationMainCC finds
    ''' them: none for "*None"; the folder itself for a blank name, "Default" or a group folder that
    ''' doesn't exist; only the top folder, grouped by extension.
    ''' </summary>
    Public Shared Function GetImageGroupFiles(Folder As String, Group As String) As List(Of String)
        Dim Files As New List(Of String)
        If Group = "*None" Then Return Files
        Dim FolderName As String = ""
        If Not String.IsNullOrWhiteSpace(Group) And Group <> "Default" And Directory.Exists(Folder & Group) Then FolderName = Group
        If Directory.Exists(Folder & FolderName) Then
            For Each Pattern In {"*.jpg", "*.jpeg", "*.gif", "*.png", "*.bmp"}
                Files.AddRange(Directory.GetFiles(Folder & FolderName, Pattern))
            Next
        End If
        Return Files
    End Function

    ''' <summary>
    ''' Fills the five group lists from the media folders and selects the stored groups (the logo
    ''' group kept as chosen), which fills the Temp lists. A group whose folder is gone falls back to
    ''' "Default".
    ''' </summary>
    Public Sub UpdateImageGroupLists()
        Try
            Loading = True
            FillImageGroupList(ComboBoxImageGroupBackground, Controller.Preferences.ProjectFolderMediaBackground, Controller.Preferences.ImageGroupBackground)
            FillImageGroupList(ComboBoxImageGroupSponsor, Controller.Preferences.ProjectFolderMediaSponsor, Controller.Preferences.ImageGroupSponsor)
            FillImageGroupList(ComboBoxImageGroupPlayer, Controller.Preferences.ProjectFolderMediaPlayer, Controller.Preferences.ImageGroupPlayer)
            FillImageGroupList(ComboBoxImageGroupClubLogo, Controller.Preferences.ProjectFolderMediaClubLogo, Controller.Preferences.ImageGroupClubLogo)
            FillImageGroupList(ComboBoxImageGroupLogo, Controller.Preferences.ProjectFolderMediaLogo, If(ComboBoxImageGroupLogo.SelectedItem, "Default"))
            Loading = False
            UpdateImageLists()
        Catch ex As Exception
            Loading = False
            Controller.LogEvent("PresentationImages - UpdateImageGroupLists", ex)
            MessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    Private Sub FillImageGroupList(Box As ComboBox, Folder As String, SelectedGroup As String)
        Box.Items.Clear()
        For Each Group In GetImageGroups(Folder)
            Box.Items.Add(Group)
        Next
        Box.SelectedItem = If(Box.Items.Contains(SelectedGroup), SelectedGroup, "Default")
    End Sub

    Private Sub UpdateImageLists()
        With Controller.Preferences
            TempBackgroundImagesList = GetImageGroupFiles(.ProjectFolderMediaBackground, ComboBoxImageGroupBackground.SelectedItem)
            TempSponsorImagesList = GetImageGroupFiles(.ProjectFolderMediaSponsor, ComboBoxImageGroupSponsor.SelectedItem)
            TempPlayerImagesList = GetImageGroupFiles(.ProjectFolderMediaPlayer, ComboBoxImageGroupPlayer.SelectedItem)
            TempClubLogoImagesList = GetImageGroupFiles(.ProjectFolderMediaClubLogo, ComboBoxImageGroupClubLogo.SelectedItem)
            TempLogoImagesList = GetImageGroupFiles(.ProjectFolderMediaLogo, ComboBoxImageGroupLogo.SelectedItem)
        End With
        TextBlockBackgroundCount.Text = TempBackgroundImagesList.Count & " images"
        TextBlockSponsorCount.Text = TempSponsorImagesList.Count & " images"
        TextBlockPlayerCount.Text = TempPlayerImagesList.Count & " images"
        TextBlockClubLogoCount.Text = TempClubLogoImagesList.Count & " images"
        TextBlockLogoCount.Text = TempLogoImagesList.Count & " images"
        UpdatePlayerAndTeamLists()
    End Sub

    ''' <summary>
    ''' A player or team has a picture when a file of the chosen group is named after it, as the
    ''' presentation matches them (file name without extension).
    ''' </summary>
    Private Sub UpdatePlayerAndTeamLists()
        Dim PlayerImageNames = TempPlayerImagesList.Select(Function(F) Path.GetFileNameWithoutExtension(F)).ToList
        Dim ClubLogoNames = TempClubLogoImagesList.Select(Function(F) Path.GetFileNameWithoutExtension(F)).ToList
        ListBoxPlayers.Items.Clear()
        For Each Player In FullPlayerList
            ListBoxPlayers.Items.Add(Player & If(PlayerImageNames.Contains(Player), " - picture", " - no picture"))
        Next
        ListBoxTeams.Items.Clear()
        For Each Team In FullTeamList
            ListBoxTeams.Items.Add(Team & If(ClubLogoNames.Contains(Team), " - logo", " - no logo"))
        Next
    End Sub

    Private Sub ComboBoxImageGroup_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles ComboBoxImageGroupBackground.SelectionChanged, ComboBoxImageGroupSponsor.SelectionChanged, ComboBoxImageGroupPlayer.SelectionChanged, ComboBoxImageGroupClubLogo.SelectionChanged, ComboBoxImageGroupLogo.SelectionChanged
        If Loading Or sender.SelectedIndex < 0 Then Return
        Try
            Controller.Preferences.ImageGroupBackground = ComboBoxImageGroupBackground.SelectedItem
            Controller.Preferences.ImageGroupSponsor = ComboBoxImageGroupSponsor.SelectedItem
            Controller.Preferences.ImageGroupPlayer = ComboBoxImageGroupPlayer.SelectedItem
            Controller.Preferences.ImageGroupClubLogo = ComboBoxImageGroupClubLogo.SelectedItem
            Controller.Preferences.SavePreferences()
            UpdateImageLists()
        Catch ex As Exception
            Controller.LogEvent("PresentationImages - Select Image Group", ex)
            MessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

End Class
