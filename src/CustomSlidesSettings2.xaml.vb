Imports Microsoft.Win32

''' <summary>
''' The Custom Slides tab. Lists the slides of a vote file ("Global" for every vote file) or of a
''' slide group, and creates, edits, re-orders and deletes them and the slide groups through
''' DatabaseControllerCustomSlides. Images and videos are copied into Media\Custom Slides by the
''' database class, so they can be added once the slide is saved.
''' </summary>
Public Class CustomSlidesSettings2

    ''' <summary>
    ''' Every database call and preference read on this tab goes through this one instance.
    ''' </summary>
    Private Controller As New Controller
    ''' <summary>
    ''' The slide in the editor, -1 for a new slide not yet saved, with the round and position it was
    ''' stored under.
    ''' </summary>
    Dim SlideID As Integer = -1
    ''' <summary>
    ''' Kept as the text read from the slide record so that saving can compare it with the round and
    ''' position now chosen in the editor. For example, a stored "2"/"0" changed to round 2 "after"
    ''' gives position "1", so the slide counts as moved.
    ''' </summary>
    Dim SlideRound As String = ""
    Dim SlideRoundPosition As String = ""
    ''' <summary>
    ''' True until the lists are first filled (they need a project folder) and while they refill.
    ''' </summary>
    Dim Loading As Boolean = True

    Public Sub New()
        InitializeComponent()
        ' Clears the editor before any list is filled. Loading is still True here, so no slide
        ' list is built yet, and the media grid starts disabled because SlideID is -1.
        NewSlide()
    End Sub

    ''' <summary>
    ''' The tab's content loads each time the tab opens, so vote files and groups made elsewhere show.
    ''' </summary>
    Private Sub CustomSlidesSettings2_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Without a project folder the lists are never filled. Loading then stays True, so every
        ' selection handler that calls UpdateSlideList does nothing.
        If IO.Directory.Exists(Controller.Preferences.ProjectFolder) Then UpdateOwnerLists()
    End Sub

    ''' <summary>
    ''' Every choice between vote file and group behaviour on this tab reads this property: listing,
    ''' descriptions, saving and the round controls.
    ''' </summary>
    Private ReadOnly Property IsSlideGroup As Boolean
        Get
            Return RadioButtonSlideGroupSlides.IsChecked
        End Get
    End Property

    ''' <summary>
    ''' Refills the vote file and slide group lists, keeping the selections that still exist.
    ''' </summary>
    Private Sub UpdateOwnerLists(Optional SelectSlideGroup As String = Nothing)
        Try
            ' Clearing and refilling the combo boxes raises SelectionChanged. With Loading set,
            ' each of those events leaves the slide list alone instead of reloading it.
            Loading = True
            ' The selections are read before the lists are cleared, because clearing drops them.
            Dim VoteFile As Object = ComboBoxVoteFile.SelectedItem
            ' When a name is passed it wins, which is how a newly added or renamed group becomes
            ' selected. Otherwise the current group is kept.
            If SelectSlideGroup Is Nothing Then SelectSlideGroup = ComboBoxSlideGroup.SelectedItem
            ComboBoxVoteFile.Items.Clear()
            ComboBoxVoteFile.Items.Add("Global")
            For Each VoteFileName In Controller.VoteFileList
                ComboBoxVoteFile.Items.Add(VoteFileName)
            Next
            ' A vote file that no longer exists, or no selection at all on the first fill, falls
            ' back to "Global".
            ComboBoxVoteFile.SelectedItem = If(ComboBoxVoteFile.Items.Contains(VoteFile), VoteFile, "Global")
            ComboBoxSlideGroup.Items.Clear()
            For Each GroupName In Controller.DatabaseCustomSlides.GetCustomSlideGroups
                ComboBoxSlideGroup.Items.Add(GroupName)
            Next
            ' IndexOf gives -1 for a group that is gone, which clears the selection. The next line
            ' then picks the first group, if there is one.
            ComboBoxSlideGroup.SelectedIndex = ComboBoxSlideGroup.Items.IndexOf(SelectSlideGroup)
            If ComboBoxSlideGroup.SelectedIndex < 0 And ComboBoxSlideGroup.Items.Count > 0 Then ComboBoxSlideGroup.SelectedIndex = 0
            ' Loading must be cleared before UpdateSlideList runs, or that call returns at once.
            ' If any step above throws, Loading stays True and slide-list refreshes do nothing
            ' until a later call gets this far.
            Loading = False
            UpdateSlideList()
        Catch ex As Exception
            Controller.LogEvent("CustomSlidesSettings2 - UpdateOwnerLists", ex)
            MessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    ''' <summary>
    ''' Lists the slides of the chosen vote file or group in presentation order and selects the slide
    ''' in the editor again, or starts a new one when it is gone.
    ''' </summary>
    Private Sub UpdateSlideList()
        If Loading Then Return
        Dim Slides As New List(Of Dictionary(Of String, String))
        If IsSlideGroup Then
            ' With no group selected the list stays empty. The editor then resets at the end of
            ' this method.
            If ComboBoxSlideGroup.SelectedIndex >= 0 Then Slides = Controller.DatabaseCustomSlides.GetCustomSlidesBySlideGroup(ComboBoxSlideGroup.SelectedItem, True)
        ElseIf ComboBoxVoteFile.SelectedIndex >= 0 Then
            ' "Global" is passed as a vote file name like any other.
            Slides = Controller.DatabaseCustomSlides.GetCustomSlidesByVoteFile(ComboBoxVoteFile.SelectedItem, True)
        End If
        ' Group slides have no round, so the round inputs are disabled for them.
        StackPanelRound.IsEnabled = Not IsSlideGroup
        ' SlideID is captured before the rebuild. Setting SelectedItem below runs LoadSlide
        ' through the selection handler, and that reloads the editor from the stored record.
        Dim CurrentSlideID As Integer = SlideID
        ListBoxSlides.Items.Clear()
        For Each Slide In Slides
            ListBoxSlides.Items.Add(New ListBoxItem With {.Content = SlideDescription(Slide), .Tag = Slide})
        Next
        For Each Item As ListBoxItem In ListBoxSlides.Items
            ' The stored ID is text and is converted for the comparison with the integer.
            If Item.Tag("ID") = CurrentSlideID Then ListBoxSlides.SelectedItem = Item
        Next
        ' Reached when the edited slide is not in this list, for example after it was deleted or
        ' the owner changed. After a save, the saved slide is found here instead and reloaded.
        If ListBoxSlides.SelectedIndex < 0 Then NewSlide()
    End Sub

    Private Function SlideDescription(Slide As Dictionary(Of String, String)) As String
        Dim Title As String = If(Slide("SlideTitle") = "", "(no title)", Slide("SlideTitle")) & If(Slide("Hidden") = "True", " (hidden)", "")
        If IsSlideGroup Then Return Title
        ' Position "-1" means the final results, "0" means before the round and any other value
        ' means after it. Round "3" with position "1" and title "Break" gives "Round 3, after:
        ' Break".
        Select Case Slide("RoundPosition")
            Case "-1"
                Return "Final results: " & Title
            Case "0"
                Return "Round " & Slide("Round") & ", before: " & Title
            Case Else
                Return "Round " & Slide("Round") & ", after: " & Title
        End Select
    End Function

    Private Sub NewSlide()
        ' Deselecting raises SelectionChanged with no item, which the handler ignores, so nothing
        ' is loaded over the cleared fields.
        ListBoxSlides.SelectedIndex = -1
        SlideID = -1
        SlideRound = ""
        SlideRoundPosition = ""
        TextBoxSlideTitle.Text = ""
        CheckBoxHideTitle.IsChecked = False
        CheckBoxHidden.IsChecked = False
        CheckBoxFullScreen.IsChecked = False
        ComboBoxImageFillType.SelectedIndex = 0
        TextBoxRound.Text = "1"
        ComboBoxRoundPosition.SelectedIndex = 0
        TextBoxSlideText.Text = ""
        ' With SlideID at -1 this empties the image and video lists and disables the media grid.
        UpdateMediaLists()
    End Sub

    Private Sub LoadSlide(Slide As Dictionary(Of String, String))
        ' The ID text is converted to the integer field implicitly.
        SlideID = Slide("ID")
        SlideRound = Slide("Round")
        SlideRoundPosition = Slide("RoundPosition")
        TextBoxSlideTitle.Text = Slide("SlideTitle")
        CheckBoxHideTitle.IsChecked = Slide("HideTitle") = "True"
        CheckBoxHidden.IsChecked = Slide("Hidden") = "True"
        CheckBoxFullScreen.IsChecked = Slide("FullScreen") = "True"
        ' Maps "Fit", "UniformToFill" and "Fill" to indexes 0, 1 and 2. The combo items must keep
        ' this order, because saving stores the selected item's Content. Any other value gives -1
        ' and leaves no item selected.
        ComboBoxImageFillType.SelectedIndex = Array.IndexOf({"Fit", "UniformToFill", "Fill"}, Slide("ImageFillType"))
        ' Final-results slides show no round number.
        TextBoxRound.Text = If(SlideRoundPosition = "-1", "", SlideRound)
        ' Position -1 selects item 2 (final results) and "1" selects item 1 (after). Any other
        ' value selects item 0 (before), which mirrors how the save turns the index back into a
        ' position.
        ComboBoxRoundPosition.SelectedIndex = If(SlideRoundPosition = "-1", 2, If(SlideRoundPosition = "1", 1, 0))
        ' The text elements are joined one per line. This is the reverse of the split on save.
        TextBoxSlideText.Text = String.Join(Environment.NewLine, Controller.DatabaseCustomSlides.GetSlideTextElements(SlideID).Select(Function(Text) Text("SlideText")))
        UpdateMediaLists()
    End Sub

    Private Sub UpdateMediaLists()
        ListBoxImages.Items.Clear()
        ListBoxVideos.Items.Clear()
        ' Media can only be attached to a slide that already has an ID.
        GridSlideMedia.IsEnabled = SlideID > -1
        If SlideID < 0 Then Return
        For Each Image In Controller.DatabaseCustomSlides.GetSlideImageElements(SlideID)
            ' Tag holds the element ID that the remove buttons delete by.
            ListBoxImages.Items.Add(New ListBoxItem With {.Content = Image("ImageName"), .Tag = Image("ID")})
        Next
        For Each Video In Controller.DatabaseCustomSlides.GetSlideVideoElements(SlideID)
            ListBoxVideos.Items.Add(New ListBoxItem With {.Content = Video("VideoName"), .Tag = Video("ID")})
        Next
    End Sub

    Private Sub RadioButtonSlideOwner_Checked(sender As Object, e As RoutedEventArgs) Handles RadioButtonVoteFileSlides.Checked, RadioButtonSlideGroupSlides.Checked
        UpdateSlideList()
    End Sub

    Private Sub ComboBoxSlideOwner_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles ComboBoxVoteFile.SelectionChanged, ComboBoxSlideGroup.SelectionChanged
        UpdateSlideList()
    End Sub

    Private Sub ListBoxSlides_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles ListBoxSlides.SelectionChanged
        ' Nothing is selected after a clear or after NewSlide. Those cases leave the editor as it
        ' is.
        If ListBoxSlides.SelectedItem IsNot Nothing Then LoadSlide(ListBoxSlides.SelectedItem.Tag)
    End Sub

    Private Sub ButtonNewSlide_Click(sender As Object, e As RoutedEventArgs) Handles ButtonNewSlide.Click
        NewSlide()
    End Sub

    ''' <summary>
    ''' A new slide goes last in its round and position (or group); a slide moved to another round or
    ''' position goes last there. The text is stored again, one element per non-blank line.
    ''' </summary>
    Private Sub ButtonSaveSlide_Click(sender As Object, e As RoutedEventArgs) Handles ButtonSaveSlide.Click
        Try
            Dim VoteFileName As String = ""
            Dim SlideGroupName As String = ""
            Dim Round As String = ""
            ' Stays 0 for group slides, whose round stays "".
            Dim RoundPosition As Integer = 0
            If IsSlideGroup Then
                If ComboBoxSlideGroup.SelectedIndex < 0 Then
                    MessageBox.Show("Add a slide group first.", "Custom Slides")
                    Return
                End If
                SlideGroupName = ComboBoxSlideGroup.SelectedItem
            Else
                VoteFileName = ComboBoxVoteFile.SelectedItem
                ' Item 2 means final results, stored as round "-1" with position -1.
                If ComboBoxRoundPosition.SelectedIndex = 2 Then
                    Round = "-1"
                    RoundPosition = -1
                ElseIf Not String.IsNullOrWhiteSpace(TextBoxRound.Text) Then
                    ' The round is trimmed but not checked to be a number.
                    Round = TextBoxRound.Text.Trim
                    ' Item 0 stores position 0 (before) and item 1 stores position 1 (after).
                    RoundPosition = ComboBoxRoundPosition.SelectedIndex
                Else
                    MessageBox.Show("Enter the round the slide is shown in.", "Custom Slides")
                    Return
                End If
            End If
            ' The item's Content is the fill type text that LoadSlide looks up again.
            Dim ImageFillType As String = CType(ComboBoxImageFillType.SelectedItem, ComboBoxItem).Content
            Dim OrderNumber As Integer
            With Controller.DatabaseCustomSlides
                If SlideID < 0 Then
                    ' The slide goes one past the highest order number of its run. If the last
                    ' slide before round 2 has number 3, the new one gets 4.
                    OrderNumber = If(IsSlideGroup, .GetLastOrderNumberSlideGroup(SlideGroupName), .GetLastOrderNumberVoteFile(VoteFileName, Round, RoundPosition)) + 1
                    Dim NewSlideID As Integer = .AddSlide(TextBoxSlideTitle.Text, CheckBoxHideTitle.IsChecked, CheckBoxHidden.IsChecked, CheckBoxFullScreen.IsChecked, ImageFillType, VoteFileName, SlideGroupName, Round, RoundPosition, OrderNumber)
                    ' An ID of 0 or less is taken as a failed insert, and the editor stays on the
                    ' unsaved slide.
                    If NewSlideID <= 0 Then Return
                    SlideID = NewSlideID
                Else
                    ' Group slides never count as moved. For vote file slides the new round and
                    ' position are compared as text with the ones loaded.
                    Dim Moved As Boolean = Not IsSlideGroup And (Round <> SlideRound Or RoundPosition.ToString <> SlideRoundPosition)
                    ' Taken before EditSlide, while the slide still sits in its old run, so its
                    ' own number is not counted in the target run.
                    If Moved Then OrderNumber = .GetLastOrderNumberVoteFile(VoteFileName, Round, RoundPosition) + 1
                    .EditSlide(SlideID, TextBoxSlideTitle.Text, CheckBoxHideTitle.IsChecked, CheckBoxHidden.IsChecked, CheckBoxFullScreen.IsChecked, ImageFillType, VoteFileName, SlideGroupName, Round, RoundPosition)
                    ' A slide that keeps its round and position keeps its order number.
                    If Moved Then .EditCustomSlideOrderNumber(SlideID, OrderNumber)
                End If
                ' All text elements are replaced on every save rather than matched line by line.
                .DeleteSlideTextBySlideID(SlideID)
                ' Splits on both CRLF and LF. Empty lines are dropped here, and lines of only
                ' spaces by the check below.
                For Each Line In TextBoxSlideText.Text.Split({vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries)
                    If Not String.IsNullOrWhiteSpace(Line) Then .AddSlideContentText(SlideID, Line)
                Next
            End With
            ' Reselects the saved slide and reloads it. For a new slide this also enables the
            ' media grid, now that SlideID is set.
            UpdateSlideList()
        Catch ex As Exception
            Controller.LogEvent("CustomSlidesSettings2 - Save Slide", ex)
            MessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    Private Sub ButtonDeleteSlide_Click(sender As Object, e As RoutedEventArgs) Handles ButtonDeleteSlide.Click
        ' An unsaved slide has nothing to delete.
        If SlideID < 0 Then Return
        If MessageBox.Show("Delete the slide """ & TextBoxSlideTitle.Text & """?", "Custom Slides", MessageBoxButton.YesNo) <> MessageBoxResult.Yes Then Return
        Controller.DatabaseCustomSlides.DeleteSlide(SlideID)
        ' The ID is reset, so the refresh finds no match and starts a new slide.
        SlideID = -1
        UpdateSlideList()
    End Sub

    Private Sub ButtonMoveSlideUp_Click(sender As Object, e As RoutedEventArgs) Handles ButtonMoveSlideUp.Click
        MoveSlide(-1)
    End Sub

    Private Sub ButtonMoveSlideDown_Click(sender As Object, e As RoutedEventArgs) Handles ButtonMoveSlideDown.Click
        MoveSlide(1)
    End Sub

    ''' <summary>
    ''' Swaps the selected slide with its neighbour when both share a round and position (a group is
    ''' one run), then numbers that run 0, 1, 2... in its new order.
    ''' </summary>
    Private Sub MoveSlide(Offset As Integer)
        Dim Index As Integer = ListBoxSlides.SelectedIndex
        If Index < 0 Or Index + Offset < 0 Or Index + Offset >= ListBoxSlides.Items.Count Then Return
        ' Works on the list's current order, which is the presentation order it was loaded in.
        Dim Slides As List(Of Dictionary(Of String, String)) = ListBoxSlides.Items.Cast(Of ListBoxItem).Select(Function(Item) CType(Item.Tag, Dictionary(Of String, String))).ToList
        Dim Slide As Dictionary(Of String, String) = Slides(Index)
        ' A slide cannot cross into another round or position this way. That move is made by
        ' editing its round in the editor.
        If Slides(Index + Offset)("Round") <> Slide("Round") Or Slides(Index + Offset)("RoundPosition") <> Slide("RoundPosition") Then Return
        Slides(Index) = Slides(Index + Offset)
        Slides(Index + Offset) = Slide
        Dim OrderNumber As Integer = 0
        ' Only slides of the moved slide's run are renumbered. If A, B, C are in one run and B
        ' moves up, the numbers become B 0, A 1, C 2.
        For Each RunSlide In Slides.Where(Function(S) S("Round") = Slide("Round") And S("RoundPosition") = Slide("RoundPosition"))
            Controller.DatabaseCustomSlides.EditCustomSlideOrderNumber(RunSlide("ID"), OrderNumber)
            OrderNumber += 1
        Next
        ' SlideID is unchanged, so the refresh reselects the moved slide at its new place.
        UpdateSlideList()
    End Sub

    Private Sub ButtonAddImage_Click(sender As Object, e As RoutedEventArgs) Handles ButtonAddImage.Click
        Dim Dialog As New OpenFileDialog With {.Multiselect = True, .Filter = "Images|*.jpg;*.jpeg;*.gif;*.png;*.bmp"}
        If Dialog.ShowDialog() = True Then
            For Each FileName In Dialog.FileNames
                ' Each chosen file is added under the slide in the editor. The list is refreshed
                ' once, after all of them.
                Controller.DatabaseCustomSlides.AddSlideContentImage(SlideID, FileName)
            Next
            UpdateMediaLists()
        End If
    End Sub

    Private Sub ButtonRemoveImage_Click(sender As Object, e As RoutedEventArgs) Handles ButtonRemoveImage.Click
        If ListBoxImages.SelectedItem Is Nothing Then Return
        ' Tag is the image element ID set in UpdateMediaLists.
        Controller.DatabaseCustomSlides.DeleteSlideImageByImageID(ListBoxImages.SelectedItem.Tag)
        UpdateMediaLists()
    End Sub

    Private Sub ButtonAddVideo_Click(sender As Object, e As RoutedEventArgs) Handles ButtonAddVideo.Click
        Dim Dialog As New OpenFileDialog With {.Filter = "Videos|*.mp4;*.wmv;*.avi;*.mov;*.m4v;*.mpg;*.mpeg"}
        If Dialog.ShowDialog() = True Then
            Controller.DatabaseCustomSlides.AddSlideContentVideo(SlideID, Dialog.FileName)
            UpdateMediaLists()
        End If
    End Sub

    Private Sub ButtonRemoveVideo_Click(sender As Object, e As RoutedEventArgs) Handles ButtonRemoveVideo.Click
        If ListBoxVideos.SelectedItem Is Nothing Then Return
        Controller.DatabaseCustomSlides.DeleteSlideVideoByVideoID(ListBoxVideos.SelectedItem.Tag)
        UpdateMediaLists()
    End Sub

#Region " Slide Groups "
    Private Sub ButtonAddSlideGroup_Click(sender As Object, e As RoutedEventArgs) Handles ButtonAddSlideGroup.Click
        Dim GroupName As String = TextBoxSlideGroupName.Text.Trim
        If GroupName = "" Then
            MessageBox.Show("Enter a name for the slide group.", "Custom Slides")
            Return
        End If
        ' A positive return means the group was added. Otherwise the name is kept in the box.
        If Controller.DatabaseCustomSlides.AddCustomSlideGroup(GroupName) > 0 Then
            TextBoxSlideGroupName.Text = ""
            ' Checking this raises UpdateSlideList before the lists are refilled. The call below
            ' then refills them and selects the new group by name.
            RadioButtonSlideGroupSlides.IsChecked = True
            UpdateOwnerLists(GroupName)
            ' PresentationMainCC's group list is refreshed after each group change here.
            PresentationMainCC.UpdateCustomSlideGroupList()
        End If
    End Sub

    Private Sub ButtonRenameSlideGroup_Click(sender As Object, e As RoutedEventArgs) Handles ButtonRenameSlideGroup.Click
        Dim GroupName As String = TextBoxSlideGroupName.Text.Trim
        If ComboBoxSlideGroup.SelectedIndex < 0 Or GroupName = "" Then
            MessageBox.Show("Select a slide group and enter its new name.", "Custom Slides")
            Return
        End If
        ' The old name comes from the selection and the new name from the text box.
        Controller.DatabaseCustomSlides.EditCustomSlideGroupName(ComboBoxSlideGroup.SelectedItem, GroupName)
        TextBoxSlideGroupName.Text = ""
        ' Passing the new name keeps the renamed group selected after the refill.
        UpdateOwnerLists(GroupName)
        PresentationMainCC.UpdateCustomSlideGroupList()
    End Sub

    ''' <summary>
    ''' The group's slides go first: they are found through the group's name.
    ''' </summary>
    Private Sub ButtonDeleteSlideGroup_Click(sender As Object, e As RoutedEventArgs) Handles ButtonDeleteSlideGroup.Click
        If ComboBoxSlideGroup.SelectedIndex < 0 Then Return
        Dim GroupName As String = ComboBoxSlideGroup.SelectedItem
        If MessageBox.Show("Delete the slide group """ & GroupName & """ and its slides?", "Custom Slides", MessageBoxButton.YesNo) <> MessageBoxResult.Yes Then Return
        Controller.DatabaseCustomSlides.DeleteSlidesBySlideGroup(GroupName)
        Controller.DatabaseCustomSlides.DeleteSlideGroup(GroupName)
        ' No name is passed. The deleted group is no longer found, so the first remaining group is
        ' selected.
        UpdateOwnerLists()
        PresentationMainCC.UpdateCustomSlideGroupList()
    End Sub
#End Region

End Class
