''' <summary>
''' The Schedule tab. Creates and deletes schedules and adds, edits, re-orders and deletes their
''' items through DatabaseControllerSchedule: each item a vote file or a slide group, with its
''' title, start round and image groups.
''' </summary>
Public Class ScheduleSettings

    ''' <summary>
    ''' The lists, preferences and every save or delete on this tab go through this Controller
    ''' instance's Preferences and database members.
    ''' </summary>
    Private Controller As New Controller
    ''' <summary>
    ''' The item in the editor, -1 for a new item not yet saved.
    ''' </summary>
    Dim ScheduleItemID As Integer = -1
    ''' <summary>
    ''' True until the lists are first filled (they need a project folder) and while they refill.
    ''' </summary>
    Dim Loading As Boolean = True

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' The tab's content loads each time the tab opens, so vote files, slide groups and image
    ''' groups made elsewhere show.
    ''' </summary>
    Private Sub ScheduleSettings_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Without an existing project folder the lists are never filled and Loading stays True, so
        ' UpdateItemList returns at once and selection changes here do nothing.
        If IO.Directory.Exists(Controller.Preferences.ProjectFolder) Then UpdateLists()
    End Sub

    ''' <summary>
    ''' SelectSchedule names the schedule to select after the refill, and Nothing keeps the current
    ''' one. For example, after adding "Final", UpdateLists("Final") selects it; after a delete the
    ''' old name is gone and the first schedule is selected instead.
    ''' </summary>
    Private Sub UpdateLists(Optional SelectSchedule As String = Nothing)
        Try
            ' Clearing and refilling ComboBoxSchedule raises SelectionChanged; Loading makes
            ' UpdateItemList ignore those, so the item list is filled once, at the end.
            Loading = True
            ' Read before Clear, because clearing the box drops its selection.
            If SelectSchedule Is Nothing Then SelectSchedule = ComboBoxSchedule.SelectedItem
            ComboBoxSchedule.Items.Clear()
            For Each ScheduleName In Controller.DatabaseSchedule.GetScheduleNames
                ComboBoxSchedule.Items.Add(ScheduleName)
            Next
            ' IndexOf gives -1 for a name that is not listed, which leaves nothing selected.
            ComboBoxSchedule.SelectedIndex = ComboBoxSchedule.Items.IndexOf(SelectSchedule)
            ' Falls back to the first schedule; with no schedules at all the index stays -1 and
            ' the item list stays empty.
            If ComboBoxSchedule.SelectedIndex < 0 And ComboBoxSchedule.Items.Count > 0 Then ComboBoxSchedule.SelectedIndex = 0
            ComboBoxVoteFile.Items.Clear()
            For Each VoteFileName In Controller.VoteFileList
                ComboBoxVoteFile.Items.Add(VoteFileName)
            Next
            ComboBoxSlideGroup.Items.Clear()
            For Each GroupName In Controller.DatabaseCustomSlides.GetCustomSlideGroups
                ComboBoxSlideGroup.Items.Add(GroupName)
            Next
            ' Each image-group box lists the groups found under its own media folder from the
            ' preferences.
            FillImageGroupList(ComboBoxImageGroupBackground, Controller.Preferences.ProjectFolderMediaBackground)
            FillImageGroupList(ComboBoxImageGroupSponsor, Controller.Preferences.ProjectFolderMediaSponsor)
            FillImageGroupList(ComboBoxImageGroupPlayer, Controller.Preferences.ProjectFolderMediaPlayer)
            FillImageGroupList(ComboBoxImageGroupClubLogo, Controller.Preferences.ProjectFolderMediaClubLogo)
            ' Loading must be cleared before UpdateItemList, or it would return without filling
            ' the items.
            Loading = False
            UpdateItemList()
        Catch ex As Exception
            ' If a step throws, Loading is left True, so UpdateItemList ignores selection changes
            ' until a later UpdateLists gets through.
            Controller.LogEvent("ScheduleSettings - UpdateLists", ex)
            MessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    Private Sub FillImageGroupList(Box As ComboBox, Folder As String)
        Box.Items.Clear()
        For Each Group In PresentationImages.GetImageGroups(Folder)
            Box.Items.Add(Group)
        Next
    End Sub

    ''' <summary>
    ''' Lists the items of the chosen schedule in order and selects the item in the editor again, or
    ''' starts a new one when it is gone.
    ''' </summary>
    Private Sub UpdateItemList()
        If Loading Then Return
        ' The editor's ID is copied before the list is cleared so the same row can be selected
        ' again once the list is rebuilt.
        Dim CurrentItemID As Integer = ScheduleItemID
        ListBoxScheduleItems.Items.Clear()
        If ComboBoxSchedule.SelectedIndex >= 0 Then
            ' Rows come back in schedule order as dictionaries of column name to text, so list
            ' positions match the order MoveScheduleItem renumbers.
            For Each ScheduleItem In Controller.DatabaseSchedule.GetScheduleItemsByScheduleName(ComboBoxSchedule.SelectedItem, False)
                Dim Source As String = ScheduleItem("VoteFileName")
                ' A slide-group row stores only a group ID, so its name is looked up. An item
                ' titled "Week 1" from vote file A shows as "Week 1 (A)", and from slide group B
                ' as "Week 1 (Slide group B)".
                If ScheduleItem("PresentationType") = "CustomSlideGroup" Then Source = "Slide group " & Controller.DatabaseCustomSlides.GetCustomSlideGroupNameByGroupID(ScheduleItem("CustomSlideGroupID"))
                ' Tag keeps the whole row, which LoadScheduleItem and MoveScheduleItem read back.
                ListBoxScheduleItems.Items.Add(New ListBoxItem With {.Content = ScheduleItem("PresentationTitle") & " (" & Source & ")", .Tag = ScheduleItem})
            Next
        End If
        For Each Item As ListBoxItem In ListBoxScheduleItems.Items
            ' Selecting the row raises SelectionChanged, which reloads the editor from the fresh
            ' row. An ID of -1 never matches a row.
            If Item.Tag("ID") = CurrentItemID Then ListBoxScheduleItems.SelectedItem = Item
        Next
        ' No match, as after a delete, a schedule change or with a new unsaved item, resets the
        ' editor to a blank new item.
        If ListBoxScheduleItems.SelectedIndex < 0 Then NewScheduleItem()
    End Sub

    Private Sub NewScheduleItem()
        ' The selection is cleared first; the SelectionChanged handler ignores Nothing, so it does
        ' not refill the editor.
        ListBoxScheduleItems.SelectedIndex = -1
        ScheduleItemID = -1
        RadioButtonVoteFile.IsChecked = True
        ComboBoxVoteFile.SelectedIndex = If(ComboBoxVoteFile.Items.Count > 0, 0, -1)
        ComboBoxSlideGroup.SelectedIndex = If(ComboBoxSlideGroup.Items.Count > 0, 0, -1)
        TextBoxPresentationTitle.Text = ""
        TextBoxStartRound.Text = "1"
        ComboBoxImageGroupBackground.SelectedItem = Controller.Preferences.ImageGroupBackground
        ComboBoxImageGroupSponsor.SelectedItem = Controller.Preferences.ImageGroupSponsor
        ComboBoxImageGroupPlayer.SelectedItem = Controller.Preferences.ImageGroupPlayer
        ComboBoxImageGroupClubLogo.SelectedItem = Controller.Preferences.ImageGroupClubLogo
    End Sub

    ''' <summary>
    ''' A blank image group is "Default", as the schedule validation reads it.
    ''' </summary>
    Private Sub LoadScheduleItem(ScheduleItem As Dictionary(Of String, String))
        ' The row holds text, so the ID is converted to Integer here; the value -1 is kept for
        ' unsaved items.
        ScheduleItemID = ScheduleItem("ID")
        If ScheduleItem("PresentationType") = "CustomSlideGroup" Then
            RadioButtonSlideGroup.IsChecked = True
            ' The row stores the group's ID, but the combo box lists names, so the name is looked
            ' up to select it.
            ComboBoxSlideGroup.SelectedItem = Controller.DatabaseCustomSlides.GetCustomSlideGroupNameByGroupID(ScheduleItem("CustomSlideGroupID"))
        Else
            RadioButtonVoteFile.IsChecked = True
            ComboBoxVoteFile.SelectedItem = ScheduleItem("VoteFileName")
        End If
        TextBoxPresentationTitle.Text = ScheduleItem("PresentationTitle")
        ' Shown as stored; the save handler reads it back only when it is numeric.
        TextBoxStartRound.Text = ScheduleItem("StartRound")
        ComboBoxImageGroupBackground.SelectedItem = If(ScheduleItem("ImageGroupBackground") = "", "Default", ScheduleItem("ImageGroupBackground"))
        ComboBoxImageGroupSponsor.SelectedItem = If(ScheduleItem("ImageGroupSponsor") = "", "Default", ScheduleItem("ImageGroupSponsor"))
        ComboBoxImageGroupPlayer.SelectedItem = If(ScheduleItem("ImageGroupPlayer") = "", "Default", ScheduleItem("ImageGroupPlayer"))
        ComboBoxImageGroupClubLogo.SelectedItem = If(ScheduleItem("ImageGroupClubLogo") = "", "Default", ScheduleItem("ImageGroupClubLogo"))
    End Sub

    Private Sub ComboBoxSchedule_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles ComboBoxSchedule.SelectionChanged
        ' A different schedule rarely holds the item in the editor, so UpdateItemList usually
        ' starts a new item.
        UpdateItemList()
    End Sub

    Private Sub ListBoxScheduleItems_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles ListBoxScheduleItems.SelectionChanged
        If ListBoxScheduleItems.SelectedItem IsNot Nothing Then LoadScheduleItem(ListBoxScheduleItems.SelectedItem.Tag)
    End Sub

    Private Sub ButtonNewScheduleItem_Click(sender As Object, e As RoutedEventArgs) Handles ButtonNewScheduleItem.Click
        NewScheduleItem()
    End Sub

    ''' <summary>
    ''' A new item goes last in the schedule. A blank title takes the vote file's or group's name; a
    ''' slide group always starts at round 1.
    ''' </summary>
    Private Sub ButtonSaveScheduleItem_Click(sender As Object, e As RoutedEventArgs) Handles ButtonSaveScheduleItem.Click
        Try
            If ComboBoxSchedule.SelectedIndex < 0 Then
                MessageBox.Show("Add a schedule first.", "Schedule")
                Return
            End If
            Dim ScheduleName As String = ComboBoxSchedule.SelectedItem
            Dim PresentationType As String = "VoteFile"
            Dim VoteFileName As String = ""
            Dim SlideGroupName As String = ""
            ' StartRound stays 1 for a slide group and for start-round text that is not numeric.
            Dim StartRound As Integer = 1
            If RadioButtonSlideGroup.IsChecked Then
                PresentationType = "CustomSlideGroup"
                SlideGroupName = ComboBoxSlideGroup.SelectedItem
            Else
                VoteFileName = ComboBoxVoteFile.SelectedItem
                ' IsNumeric also accepts decimals, which the conversion to Integer rounds, so
                ' "2.7" becomes 3; a number too large for Integer throws and is caught below.
                If IsNumeric(TextBoxStartRound.Text) Then StartRound = TextBoxStartRound.Text
            End If
            ' A combo box with nothing selected gives Nothing, which & treats as empty, so this
            ' catches a missing choice of either kind.
            If String.IsNullOrWhiteSpace(VoteFileName & SlideGroupName) Then
                MessageBox.Show("Select a vote file or slide group.", "Schedule")
                Return
            End If
            ' Only one of the two names is filled, so the concatenation is just that name.
            Dim PresentationTitle As String = If(String.IsNullOrWhiteSpace(TextBoxPresentationTitle.Text), VoteFileName & SlideGroupName, TextBoxPresentationTitle.Text)
            With Controller.DatabaseSchedule
                If ScheduleItemID < 0 Then
                    ' The last order number plus one puts the new item after every existing item
                    ' of this schedule.
                    Dim NewItemID As Integer = .AddScheduleItem(PresentationType, PresentationTitle, VoteFileName, SlideGroupName, ComboBoxImageGroupBackground.SelectedItem, ComboBoxImageGroupSponsor.SelectedItem, ComboBoxImageGroupPlayer.SelectedItem, ComboBoxImageGroupClubLogo.SelectedItem, StartRound, ScheduleName, .GetLastOrderNumberScheduleItem(ScheduleName) + 1)
                    ' Keeping the new ID lets UpdateItemList select the saved row, so the next
                    ' save edits it instead of adding a second copy.
                    If NewItemID > 0 Then ScheduleItemID = NewItemID
                Else
                    ' No order number is passed, so editing an item leaves its place in the
                    ' schedule unchanged.
                    .EditScheduleItem(ScheduleItemID, PresentationType, PresentationTitle, VoteFileName, SlideGroupName, ComboBoxImageGroupBackground.SelectedItem, ComboBoxImageGroupSponsor.SelectedItem, ComboBoxImageGroupPlayer.SelectedItem, ComboBoxImageGroupClubLogo.SelectedItem, StartRound, ScheduleName)
                End If
            End With
            UpdateItemList()
        Catch ex As Exception
            Controller.LogEvent("ScheduleSettings - Save Item", ex)
            MessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    Private Sub ButtonDeleteScheduleItem_Click(sender As Object, e As RoutedEventArgs) Handles ButtonDeleteScheduleItem.Click
        ' An unsaved new item has nothing in the database to delete.
        If ScheduleItemID < 0 Then Return
        Controller.DatabaseSchedule.DeleteScheduleItem(ScheduleItemID)
        ' Reset so the refreshed list matches no row and the editor starts a new item.
        ScheduleItemID = -1
        UpdateItemList()
    End Sub

    Private Sub ButtonMoveScheduleItemUp_Click(sender As Object, e As RoutedEventArgs) Handles ButtonMoveScheduleItemUp.Click
        ' -1 moves the item one place towards the start of the schedule, and 1 moves it one place
        ' towards the end.
        MoveScheduleItem(-1)
    End Sub

    Private Sub ButtonMoveScheduleItemDown_Click(sender As Object, e As RoutedEventArgs) Handles ButtonMoveScheduleItemDown.Click
        MoveScheduleItem(1)
    End Sub

    ''' <summary>
    ''' Swaps the selected item with its neighbour, then numbers the schedule 0, 1, 2... in its new
    ''' order.
    ''' </summary>
    Private Sub MoveScheduleItem(Offset As Integer)
        Dim Index As Integer = ListBoxScheduleItems.SelectedIndex
        ' Nothing moves without a selection or past either end; with 3 items, moving index 2 down
        ' gives 3, which is not below the count.
        If Index < 0 Or Index + Offset < 0 Or Index + Offset >= ListBoxScheduleItems.Items.Count Then Return
        ' The rows are taken from the Tags in the order they are listed now.
        Dim Items As List(Of Dictionary(Of String, String)) = ListBoxScheduleItems.Items.Cast(Of ListBoxItem).Select(Function(Item) CType(Item.Tag, Dictionary(Of String, String))).ToList
        Dim MovedItem As Dictionary(Of String, String) = Items(Index)
        Items(Index) = Items(Index + Offset)
        Items(Index + Offset) = MovedItem
        ' Every item is renumbered, not just the two swapped, so the stored order numbers become 0
        ' to count-1 with no gaps. With A, B, C, moving C up stores A=0, C=1, B=2.
        For OrderNumber As Integer = 0 To Items.Count - 1
            Controller.DatabaseSchedule.EditScheduleItemOrderNumber(Items(OrderNumber)("ID"), OrderNumber)
        Next
        ' ScheduleItemID is unchanged, so the moved item is selected again and repeated clicks
        ' keep moving it.
        UpdateItemList()
    End Sub

#Region " Schedules "
    Private Sub ButtonAddSchedule_Click(sender As Object, e As RoutedEventArgs) Handles ButtonAddSchedule.Click
        ' Trimmed so a name of only spaces counts as empty.
        Dim ScheduleName As String = TextBoxScheduleName.Text.Trim
        If ScheduleName = "" Then
            MessageBox.Show("Enter a name for the schedule.", "Schedule")
            Return
        End If
        ' A result above zero counts as added; otherwise the text box and lists stay as they are.
        If Controller.DatabaseSchedule.AddSchedule(ScheduleName) > 0 Then
            TextBoxScheduleName.Text = ""
            UpdateLists(ScheduleName)
            ' UpdateScheduleList on PresentationMainCC is called as well, so it refreshes with the
            ' new schedule.
            PresentationMainCC.UpdateScheduleList()
        End If
    End Sub

    ''' <summary>
    ''' The items go first: they are found through the schedule's name.
    ''' </summary>
    Private Sub ButtonDeleteSchedule_Click(sender As Object, e As RoutedEventArgs) Handles ButtonDeleteSchedule.Click
        If ComboBoxSchedule.SelectedIndex < 0 Then Return
        Dim ScheduleName As String = ComboBoxSchedule.SelectedItem
        ' Any answer but Yes leaves the schedule and its items in place.
        If MessageBox.Show("Delete the schedule """ & ScheduleName & """?", "Schedule", MessageBoxButton.YesNo) <> MessageBoxResult.Yes Then Return
        Controller.DatabaseSchedule.DeleteScheduleItemsByScheduleName(ScheduleName)
        Controller.DatabaseSchedule.DeleteSchedule(ScheduleName)
        ' With no name given, the deleted schedule is no longer listed, so the first remaining
        ' schedule is selected.
        UpdateLists()
        PresentationMainCC.UpdateScheduleList()
    End Sub
#End Region

End Class
