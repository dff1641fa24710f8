' Runs the presentation launcher screen. It fills three pickers (vote files, custom slide groups
' and schedules) from the project folder, and it checks the chosen vote file each time the vote
' selection changes. On Start it builds a VoteCount window from a list of schedule-item
' dictionaries, plus image path lists that hold one entry per item. The
' CurrentPresentationTypeSelected string is set by the three hyperlinks; it decides which picker
' is visible and which branch Start takes. The shared Controller supplies preferences, database
' lookups and logging, and every started window is counted so the Presenter Controls tab stays
' visible until the last one closes.
Imports MigraDoc
Imports System.IO
Imports System.ComponentModel
Imports System.Windows.Threading

Public Class PresentationMainCC

    ''' <summary>
    ''' One Controller is shared by every instance and by the shared Update methods, so preferences,
    ''' databases and the event log are the same for all of them.
    ''' </summary>
    Shared Controller As New Controller
    ''' <summary>
    ''' Holds the votes loaded from the selected vote file. A vote-picker selection fills it, and
    ''' starting a slide group or schedule clears it. Its player and team lists feed the Images
    ''' panel.
    ''' </summary>
    Public Votes As New VoteClass
    ''' <summary>
    ''' This mode string is compared literally against "Votes", "Slide Group" and "Schedule"
    ''' throughout. The default matches the constructor, which makes the Votes hyperlink bold and
    ''' leaves the vote picker as the only visible list.
    ''' </summary>
    Dim CurrentPresentationTypeSelected As String = "Votes"
    Dim CurrentTutorialSecion As String = ""

    ''' <summary>
    ''' The constructor sets these two fields from this instance's combo boxes so that the shared
    ''' UpdateCustomSlideGroupList and UpdateScheduleList can reach them. If more than one instance
    ''' is built, the last one constructed is the one they update.
    ''' </summary>
    Public Shared ComboBoxCustomSlideGroupListShared As ComboBox
    Public Shared ComboBoxScheduleListShared As ComboBox

    ''' <summary>
    ''' Each panel is created once here and placed into its tab's ContentControl by the constructor,
    ''' so it keeps its state for the life of this control.
    ''' </summary>
    Dim PresentationImagesContent As New PresentationImages
    Public PreferencesDialogContent As New PreferencesDialog
    Dim CustomSlideSettingsContent As New CustomSlidesSettings2
    Dim ScheduleSettingsContent As New ScheduleSettings
    Dim PresenterControlsContent As New PresenterControls

    ''' <summary>
    ''' Starts as a VoteCount with an empty schedule list so the field is never Nothing before the
    ''' first Start. Each Start replaces it, and the second-screen link acts on whichever window was
    ''' started last.
    ''' </summary>
    Dim Presentation As New VoteCount(New List(Of Dictionary(Of String, String)))

    Dim TimerSecondScreenMessage As New DispatcherTimer
    ''' <summary>
    ''' Number of presentation windows started and not yet closed. Start adds one, and each window's
    ''' Closed handler takes one away.
    ''' </summary>
    Dim OpenPresentations As Integer = 0

    Dim TutorialContent As New Tutorial(Nothing, False)

    Public Sub New()
        ' This call is required by the designer.
        Try
            InitializeComponent()
        Catch ex As Exception
            Controller.LogEvent("PresentationMain - InitialiseComponent", ex)
            MessageBox.Show(ex.Message, "Error")
        End Try
        ' These assignments must come after InitializeComponent, because the combo boxes only
        ' exist once the markup has loaded.
        ComboBoxCustomSlideGroupListShared = ComboBoxCustomSlideGroupList
        ComboBoxScheduleListShared = ComboBoxScheduleList

        ContentControlPreferences.Content = PreferencesDialogContent
        ContentControlImages.Content = PresentationImagesContent
        ContentControlCustomSlides.Content = CustomSlideSettingsContent
        ContentControlSchedule.Content = ScheduleSettingsContent
        ContentControlPresenterControls.Content = PresenterControlsContent
        ' The Presenter Controls tab starts hidden and appears only once a presentation is
        ' running.
        HidePresenterControls()


        Votes.ClearVotes()

        ' Round 1 is the default start round for vote presentations. The integer becomes the text
        ' "1".
        TextBoxStartRound.Text = 1
        TextBlockVoteFileInvalid.Visibility = System.Windows.Visibility.Hidden
        ' Only the vote file picker stays visible at first, which matches the Votes mode default.
        ' The invalid-file note and the second-screen hint stay hidden until they are needed.
        ComboBoxCustomSlideGroupList.Visibility = Windows.Visibility.Hidden
        ComboBoxScheduleList.Visibility = Windows.Visibility.Hidden
        TextBlockSecondScreenMessage.Visibility = Windows.Visibility.Hidden

        HyperlinkSelectPresentationVotes.FontWeight = FontWeights.Bold

        ' The lists load only when the project folder exists. Otherwise all three pickers stay
        ' empty and the user is asked to choose the folder again.
        If IO.Directory.Exists(Controller.Preferences.ProjectFolder) Then
            Try
                ' Slide groups and schedules load before vote files; the vote list's first
                ' selection then triggers validation.
                UpdateCustomSlideGroupList()
                UpdateScheduleList()
                UpdatePresentationList()
            Catch ex As Exception
                Controller.LogEvent("PresentationMain - Initialise. Loading Presentation Lists", ex)
                ' After a load failure only the vote list is emptied; the other two pickers keep
                ' whatever they had already received.
                ComboBoxVoteFileList.Items.Clear()
                MessageBox.Show(ex.Message, "Error Loading Votes Files")
            End Try

        Else
            Controller.LogEvent("PresentationMain - Initialise", "Invalid Project Folder")
            MessageBox.Show("Project Folder could not be found or is invalid. Please re-select Project Folder.", "Error")
        End If

    End Sub

    ''' <summary>
    ''' Rebuilds the vote file picker from Controller.VoteFileList. Each name is wrapped in a
    ''' ComboBoxItem, which is why SelectedValue is later cast back to ComboBoxItem to read the
    ''' name. Votes are cleared first, even when the folder check then fails.
    ''' </summary>
    Public Sub UpdatePresentationList()
        Try
            Votes.ClearVotes()
            If IO.Directory.Exists(Controller.Preferences.ProjectFolder) Then
                ComboBoxVoteFileList.Items.Clear()
                ' The selection handler appends ".csv" to each name, so these entries act as vote
                ' file names without that extension.
                Dim FileList As List(Of String) = Controller.VoteFileList
                If FileList.Count > 0 Then
                    Dim i As Integer = 0
                    Dim previous As String = ""
                    For Each name As String In FileList
                        Dim Item As New ComboBoxItem
                        Item.Content = name
                        ComboBoxVoteFileList.Items.Add(Item)
                    Next
                    ' Selecting index 0 raises SelectionChanged, which loads and validates the
                    ' first file. With no files the picker stays empty and nothing is selected.
                    ComboBoxVoteFileList.SelectedIndex = 0
                End If
            End If
        Catch ex As Exception
            Controller.LogEvent("PresentationMain - UpdatePresentationList", ex)
            MessageBox.Show(ex.Message, "Error")
        End Try


    End Sub

    ''' <summary>
    ''' Shared, and works through ComboBoxCustomSlideGroupListShared, so it runs without an instance
    ''' reference. If the folder exists but no constructor has set that field yet, the Catch logs
    ''' and shows the failure.
    ''' </summary>
    Public Shared Sub UpdateCustomSlideGroupList()
        Try
            If IO.Directory.Exists(Controller.Preferences.ProjectFolder) Then
                ComboBoxCustomSlideGroupListShared.Items.Clear()
                ' The group names come from the custom slides database, not from the file system.
                ' The folder check above only decides whether to look at all.
                Dim FileList As List(Of String) = Controller.DatabaseCustomSlides.GetCustomSlideGroups
                If FileList.Count > 0 Then
                    Dim i As Integer = 0
                    Dim previous As String = ""
                    For Each name As String In FileList
                        Dim Item As New ComboBoxItem
                        Item.Content = name
                        ComboBoxCustomSlideGroupListShared.Items.Add(Item)
                    Next
                    ' Selecting the first group raises this picker's SelectionChanged, which
                    ' changes the title only in Slide Group mode.
                    ComboBoxCustomSlideGroupListShared.SelectedIndex = 0
                End If
            End If
        Catch ex As Exception
            Controller.LogEvent("PresentationMain - UpdateCustomSlideGroupList", ex)
            MessageBox.Show(ex.Message, "Error")
        End Try


    End Sub

    ''' <summary>
    ''' Follows the same pattern as UpdateCustomSlideGroupList, but fills the schedule picker with
    ''' schedule names from the schedule database.
    ''' </summary>
    Public Shared Sub UpdateScheduleList()
        Try
            If IO.Directory.Exists(Controller.Preferences.ProjectFolder) Then
                ComboBoxScheduleListShared.Items.Clear()
                Dim FileList As List(Of String) = Controller.DatabaseSchedule.GetScheduleNames
                If FileList.Count > 0 Then
                    Dim i As Integer = 0
                    Dim previous As String = ""
                    For Each name As String In FileList
                        Dim Item As New ComboBoxItem
                        Item.Content = name
                        ComboBoxScheduleListShared.Items.Add(Item)
                    Next
                    ' Selecting the first schedule has no side effect in this class, because the
                    ' schedule picker has no SelectionChanged handler here.
                    ComboBoxScheduleListShared.SelectedIndex = 0
                End If
            End If
        Catch ex As Exception
            Controller.LogEvent("PresentationMain - UpdateSCheduleList", ex)
            MessageBox.Show(ex.Message, "Error")
        End Try


    End Sub

    ''' <summary>
    ''' Builds and opens a presentation for the current mode. Each branch produces a list of
    ''' schedule-item dictionaries for the VoteCount constructor. Votes and Schedule also attach
    ''' image lists whose outer list holds one entry per schedule item. Only a branch that sets
    ''' LoadSuccess leads to the window being placed, shown and registered. Any exception is logged
    ''' and shown as a message.
    ''' </summary>
    Private Sub ButtonStartPresentation_Click(sender As Object, e As EventArgs) Handles ButtonStartPresentation.Click
        Try
            ' Pending preference changes are saved before the presentation is built, and the
            ' images are read again.
            CheckIfPreferencesChanged()
            PresentationImagesContent.UpdateImageGroupLists()

            Dim LoadSuccess As Boolean = False
            If CurrentPresentationTypeSelected = "Votes" Then
                If ComboBoxVoteFileList.SelectedIndex >= 0 Then 'make sure something is selected
                    'Initialise and validate votes
                    Dim ValidateVotes As Boolean = False
                    ' Outside demo mode the file is read and checked again at Start, so a file
                    ' edited since it was selected is revalidated. Demo mode skips this check.
                    If Not Controller.IsDemoMode Then
                        ' Outside demo mode VoteFile is set only by the selection handler, so an
                        ' empty value means no file has been loaded yet.
                        If String.IsNullOrWhiteSpace(Votes.VoteFile) Then
                            Controller.LogEvent("PresentationMain - Begin Presentation", "No Votes Selected")
                            MessageBox.Show("Vote file not selected.")
                        ElseIf Votes.ValidateAndGetVotes("", "") Then
                            ValidateVotes = True
                        End If
                    Else
                        ValidateVotes = True
                    End If

                    'Create presentation
                    If ValidateVotes Then
                        ' The start round defaults to 1. For example, "3" gives 3, while "abc" or
                        ' an empty box keeps 1.
                        Dim StartRound As Integer = 1
                        If IsNumeric(TextBoxStartRound.Text) Then
                            StartRound = TextBoxStartRound.Text
                        End If
                        ' Each outer list holds one inner list per schedule item. A vote
                        ' presentation is a single item, so each list gets exactly one entry: the
                        ' Images panel's current selection for that kind.
                        Dim BackgroundImageLocationList As New List(Of List(Of String))
                        Dim SponsorImageLocationList As New List(Of List(Of String))
                        Dim PlayerImageLocationList As New List(Of List(Of String))
                        Dim ClubLogoImageLocationList As New List(Of List(Of String))
                        Dim LogoImageLocationList As New List(Of List(Of String))

                        BackgroundImageLocationList.Add(PresentationImagesContent.TempBackgroundImagesList)
                        SponsorImageLocationList.Add(PresentationImagesContent.TempSponsorImagesList)
                        PlayerImageLocationList.Add(PresentationImagesContent.TempPlayerImagesList)
                        ClubLogoImageLocationList.Add(PresentationImagesContent.TempClubLogoImagesList)
                        LogoImageLocationList.Add(PresentationImagesContent.TempLogoImagesList)

                        'Create presentation
                        Dim ScheduleItem As List(Of Dictionary(Of String, String)) = Controller.DatabaseSchedule.ManuallyCreateScheduleItemDict("VoteFile", TextBoxPresentationTitle.Text, CStr(TryCast(ComboBoxVoteFileList.SelectedValue, ComboBoxItem).Content), Nothing, Nothing, Nothing, Nothing, Nothing, StartRound, Nothing, 0, True)
                        ' The one-item list built above is tagged "VoteFile" and carries the
                        ' chosen file name and start round. This gives a vote file the same shape
                        ' as slide groups and schedules. The image lists are then set through
                        ' properties before the window is initialised below.
                        Presentation = New VoteCount(ScheduleItem)
                        Presentation.BackgroundImageLocationListProperty = BackgroundImageLocationList
                        Presentation.SponsorImageLocationListProperty = SponsorImageLocationList
                        Presentation.PlayerImageLocationListProperty = PlayerImageLocationList
                        Presentation.ClubLogoImageLocationListProperty = ClubLogoImageLocationList
                        Presentation.LogoImageLocationListProperty = LogoImageLocationList
                        LoadSuccess = True
                    Else
                        ' When the file is invalid, the note appears and Start is disabled. It is
                        ' enabled again by a new vote selection that validates, or by switching to
                        ' another mode.
                        Controller.LogEvent("PresentationMain - Begin Presentation", "Votes not valid")
                        TextBlockVoteFileInvalid.Visibility = Windows.Visibility.Visible
                        ButtonStartPresentation.IsEnabled = False
                    End If
                Else
                    MessageBox.Show("No Presentation Selected.", "Message")
                End If
            ElseIf CurrentPresentationTypeSelected = "Slide Group" Then 'custom slides
                If ComboBoxCustomSlideGroupList.SelectedIndex >= 0 Then 'make sure something is selected
                    Votes.ClearVotes()
                    ' Tagged "CustomSlideGroup", with the group name as the fourth argument. The
                    ' start round is fixed at 1 and no image lists are attached, so the title box
                    ' is the only other input used.
                    Dim ScheduleItem As List(Of Dictionary(Of String, String)) = Controller.DatabaseSchedule.ManuallyCreateScheduleItemDict("CustomSlideGroup", TextBoxPresentationTitle.Text, Nothing, CStr(TryCast(ComboBoxCustomSlideGroupList.SelectedValue, ComboBoxItem).Content), Nothing, Nothing, Nothing, Nothing, 1, Nothing, 0, True)
                    Presentation = New VoteCount(ScheduleItem)
                    LoadSuccess = True
                Else
                    MessageBox.Show("No Presentation Selected.", "Message")
                End If
            ElseIf CurrentPresentationTypeSelected = "Schedule" Then
                If ComboBoxScheduleList.SelectedIndex >= 0 Then 'make sure something is selected
                    Dim BackgroundImageLocationList As New List(Of List(Of String))
                    Dim SponsorImageLocationList As New List(Of List(Of String))
                    Dim PlayerImageLocationList As New List(Of List(Of String))
                    Dim ClubLogoImageLocationList As New List(Of List(Of String))
                    Dim LogoImageLocationList As New List(Of List(Of String))

                    Votes.ClearVotes()
                    ' Each returned dictionary must contain the ImageGroupBackground,
                    ' ImageGroupSponsor, ImageGroupPlayer and ImageGroupClubLogo keys read below.
                    ' A missing key throws, and the outer Catch reports it.
                    Dim ScheduleItemsList As List(Of Dictionary(Of String, String)) = Controller.DatabaseSchedule.GetScheduleItemsByScheduleName(CStr(TryCast(ComboBoxScheduleList.SelectedValue, ComboBoxItem).Content), True)
                    Dim FolderName As String = ""
                    If ScheduleItemsList.Count > 0 Then
                        ' Every item adds an inner list of each kind, even an empty one, so index
                        ' n of every outer list belongs to schedule item n. For example, a
                        ' three-item schedule gives five outer lists of three entries each.
                        For Each ScheduleItem In ScheduleItemsList
                            'Create/add image lists (VoteFileBackgrounds and VOteFileSponsors in case these are needed)
                            Dim BackgroundImageLocationSubList As New List(Of String)
                            ' "*None" leaves the list empty. A named group whose folder exists
                            ' under the media root is used. A blank name, "Default" or a missing
                            ' folder empties FolderName, so files are read from the root itself.
                            ' The path is plain concatenation: group "Finals" with its folder
                            ' present reads root & "Finals", while "Default" reads root.
                            If ScheduleItem("ImageGroupBackground") <> "*None" Then
                                If Not String.IsNullOrWhiteSpace(ScheduleItem("ImageGroupBackground")) And ScheduleItem("ImageGroupBackground") <> "Default" And IO.Directory.Exists(Controller.Preferences.ProjectFolderMediaBackground & ScheduleItem("ImageGroupBackground")) Then
                                    FolderName = ScheduleItem("ImageGroupBackground")
                                Else
                                    FolderName = ""
                                End If

                                ' Files are gathered one extension at a time, so the list is
                                ' grouped as jpg, jpeg, gif, png, then bmp rather than sorted by
                                ' name.
                                BackgroundImageLocationSubList.AddRange(IO.Directory.GetFiles(Controller.Preferences.ProjectFolderMediaBackground & FolderName, "*.jpg").ToList)
                                BackgroundImageLocationSubList.AddRange(IO.Directory.GetFiles(Controller.Preferences.ProjectFolderMediaBackground & FolderName, "*.jpeg").ToList)
                                BackgroundImageLocationSubList.AddRange(IO.Directory.GetFiles(Controller.Preferences.ProjectFolderMediaBackground & FolderName, "*.gif").ToList)
                                BackgroundImageLocationSubList.AddRange(IO.Directory.GetFiles(Controller.Preferences.ProjectFolderMediaBackground & FolderName, "*.png").ToList)
                                BackgroundImageLocationSubList.AddRange(IO.Directory.GetFiles(Controller.Preferences.ProjectFolderMediaBackground & FolderName, "*.bmp").ToList)
                            End If
                            BackgroundImageLocationList.Add(BackgroundImageLocationSubList)

                            Dim SponsorImageLocationSubList As New List(Of String)
                            ' Sponsors follow the same rule as backgrounds, applied to the sponsor
                            ' media folder.
                            If ScheduleItem("ImageGroupSponsor") <> "*None" Then
                                If Not String.IsNullOrWhiteSpace(ScheduleItem("ImageGroupSponsor")) And ScheduleItem("ImageGroupSponsor") <> "Default" And IO.Directory.Exists(Controller.Preferences.ProjectFolderMediaSponsor & ScheduleItem("ImageGroupSponsor")) Then
                                    FolderName = ScheduleItem("ImageGroupSponsor")
                                Else
                                    FolderName = ""
                                End If
                                SponsorImageLocationSubList.AddRange(IO.Directory.GetFiles(Controller.Preferences.ProjectFolderMediaSponsor & FolderName, "*.jpg").ToList)
                                SponsorImageLocationSubList.AddRange(IO.Directory.GetFiles(Controller.Preferences.ProjectFolderMediaSponsor & FolderName, "*.jpeg").ToList)
                                SponsorImageLocationSubList.AddRange(IO.Directory.GetFiles(Controller.Preferences.ProjectFolderMediaSponsor & FolderName, "*.gif").ToList)
                                SponsorImageLocationSubList.AddRange(IO.Directory.GetFiles(Controller.Preferences.ProjectFolderMediaSponsor & FolderName, "*.png").ToList)
                                SponsorImageLocationSubList.AddRange(IO.Directory.GetFiles(Controller.Preferences.ProjectFolderMediaSponsor & FolderName, "*.bmp").ToList)
                            End If
                            SponsorImageLocationList.Add(SponsorImageLocationSubList)

                            Dim PlayerImageLocationSubList As New List(Of String)
                            ' Players follow the same rule as backgrounds, applied to the player
                            ' media folder.
                            If ScheduleItem("ImageGroupPlayer") <> "*None" Then
                                If Not String.IsNullOrWhiteSpace(ScheduleItem("ImageGroupPlayer")) And ScheduleItem("ImageGroupPlayer") <> "Default" And IO.Directory.Exists(Controller.Preferences.ProjectFolderMediaPlayer & ScheduleItem("ImageGroupPlayer")) Then
                                    FolderName = ScheduleItem("ImageGroupPlayer")
                                Else
                                    FolderName = ""
                                End If
                                PlayerImageLocationSubList.AddRange(IO.Directory.GetFiles(Controller.Preferences.ProjectFolderMediaPlayer & FolderName, "*.jpg").ToList)
                                PlayerImageLocationSubList.AddRange(IO.Directory.GetFiles(Controller.Preferences.ProjectFolderMediaPlayer & FolderName, "*.jpeg").ToList)
                                PlayerImageLocationSubList.AddRange(IO.Directory.GetFiles(Controller.Preferences.ProjectFolderMediaPlayer & FolderName, "*.gif").ToList)
                                PlayerImageLocationSubList.AddRange(IO.Directory.GetFiles(Controller.Preferences.ProjectFolderMediaPlayer & FolderName, "*.png").ToList)
                                PlayerImageLocationSubList.AddRange(IO.Directory.GetFiles(Controller.Preferences.ProjectFolderMediaPlayer & FolderName, "*.bmp").ToList)
                            End If
                            PlayerImageLocationList.Add(PlayerImageLocationSubList)

                            Dim ClubLogoImageLocationSubList As New List(Of String)
                            ' Club logos follow the same rule as backgrounds, applied to the club
                            ' logo media folder.
                            If ScheduleItem("ImageGroupClubLogo") <> "*None" Then
                                If Not String.IsNullOrWhiteSpace(ScheduleItem("ImageGroupClubLogo")) And ScheduleItem("ImageGroupClubLogo") <> "Default" And IO.Directory.Exists(Controller.Preferences.ProjectFolderMediaClubLogo & ScheduleItem("ImageGroupClubLogo")) Then
                                    FolderName = ScheduleItem("ImageGroupClubLogo")
                                Else
                                    FolderName = ""
                                End If
                                ClubLogoImageLocationSubList.AddRange(IO.Directory.GetFiles(Controller.Preferences.ProjectFolderMediaClubLogo & FolderName, "*.jpg").ToList)
                                ClubLogoImageLocationSubList.AddRange(IO.Directory.GetFiles(Controller.Preferences.ProjectFolderMediaClubLogo & FolderName, "*.jpeg").ToList)
                                ClubLogoImageLocationSubList.AddRange(IO.Directory.GetFiles(Controller.Preferences.ProjectFolderMediaClubLogo & FolderName, "*.gif").ToList)
                                ClubLogoImageLocationSubList.AddRange(IO.Directory.GetFiles(Controller.Preferences.ProjectFolderMediaClubLogo & FolderName, "*.png").ToList)
                                ClubLogoImageLocationSubList.AddRange(IO.Directory.GetFiles(Controller.Preferences.ProjectFolderMediaClubLogo & FolderName, "*.bmp").ToList)
                            End If
                            ClubLogoImageLocationList.Add(ClubLogoImageLocationSubList)


                            Dim LogoImageLocationSubList As New List(Of String)
                            ' Logos ignore the schedule item's settings: every item receives the
                            ' Images panel's current logo list.
                            LogoImageLocationList.Add(PresentationImagesContent.TempLogoImagesList)

                        Next
                        'Load the presentation
                        Presentation = New VoteCount(ScheduleItemsList)
                        Presentation.BackgroundImageLocationListProperty = BackgroundImageLocationList
                        Presentation.SponsorImageLocationListProperty = SponsorImageLocationList
                        Presentation.PlayerImageLocationListProperty = PlayerImageLocationList
                        Presentation.ClubLogoImageLocationListProperty = ClubLogoImageLocationList
                        Presentation.LogoImageLocationListProperty = LogoImageLocationList
                        LoadSuccess = True
                    Else
                        ' An empty schedule opens nothing and only shows this message.
                        MessageBox.Show("No presentations in selected schedule.", "Message")
                    End If
                Else
                    MessageBox.Show("No Presentation Selected.", "Message")
                End If

            End If

            If LoadSuccess Then
                ' With more than one screen, the window is set to Normal and moved one pixel
                ' inside the working area of the screen at index 1, so it opens there. A hint then
                ' shows in this window for five seconds.
                If System.Windows.Forms.Screen.AllScreens.Count > 1 Then
                    Presentation.WindowState = WindowState.Normal
                    Presentation.Left = System.Windows.Forms.Screen.AllScreens(1).WorkingArea.Left + 1

                    ShowSecondScreenMessage()
                End If

                ' InitialisePresentation runs before Show and after the image list properties
                ' above have been set.
                Presentation.InitialisePresentation()
                Presentation.Show()

                'show presenter buttons
                ShowPresenterControls()
                ' The Closed handler is attached to each new presentation window; the tab hides
                ' when the last one open closes.
                OpenPresentations += 1
                ' Each window's handler only takes one from the counter. So with two windows open,
                ' the tab hides only after both have closed.
                AddHandler Presentation.Closed, Sub()
                                                    OpenPresentations -= 1
                                                    If OpenPresentations = 0 Then HidePresenterControls()
                                                End Sub
                ' Presenter Controls receives the new window as an active presentation.
                PresenterControlsContent.AddActivePresentation(Presentation)

                ' Full screen is applied last, after the window has been placed and shown.
                If Controller.Preferences.FullScreen Then
                    Presentation.SetFullScreen(True)
                End If

            End If
        Catch ex As Exception
            Controller.LogEvent("PresentationMain - Begin Presentation", ex)
            MessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    ''' <summary>
    ''' The Presenter Controls tab shows, and opens, while a presentation runs.
    ''' </summary>
    Private Sub ShowPresenterControls()
        TabItemPresenterControls.Visibility = Visibility.Visible
        TabItemPresenterControls.IsSelected = True
    End Sub

    ''' <summary>
    ''' Hidden otherwise; if it was open, the Home tab opens instead.
    ''' </summary>
    Private Sub HidePresenterControls()
        If TabItemPresenterControls.IsSelected Then TabItemHome.IsSelected = True
        TabItemPresenterControls.Visibility = Visibility.Collapsed
    End Sub


    'Secondary Screen Message
    Private Sub ShowSecondScreenMessage()

        ' 5000 ms is five seconds, counted from when the hint appears.
        TimerSecondScreenMessage.Interval = TimeSpan.FromMilliseconds(5000)
        AddHandler TimerSecondScreenMessage.Tick, AddressOf HideSecondScreenMessage
        TextBlockSecondScreenMessage.Visibility = Windows.Visibility.Visible
        TimerSecondScreenMessage.Start()
    End Sub

    ''' <summary>
    ''' Serves both as the timer's Tick handler, with its parameters dropped through relaxed
    ''' delegate conversion, and as a direct call from the hint's link.
    ''' </summary>
    Private Sub HideSecondScreenMessage()
        TextBlockSecondScreenMessage.Visibility = Windows.Visibility.Hidden

    End Sub

    ''' <summary>
    ''' Moves the most recently started window to the screen at index 0. Full screen is switched off
    ''' before the move and applied again afterwards only if the FullScreen preference is set.
    ''' </summary>
    Private Sub HyperlinkSecondScreenMessage_Click(sender As Object, e As RoutedEventArgs) Handles HyperlinkSecondScreenMessage.Click
        HideSecondScreenMessage()
        Presentation.SetFullScreen(False)
        Presentation.Left = System.Windows.Forms.Screen.AllScreens(0).WorkingArea.Left + 1
        ' Activating and focusing bring the moved window to the front.
        Presentation.Activate()
        Presentation.Focus()

        If Controller.Preferences.FullScreen Then
            Presentation.SetFullScreen(True)
        End If
    End Sub

    ''' <summary>
    ''' Loads and validates the newly selected vote file, then updates the title, the Start button
    ''' and the Images panel. Its parameter is plain EventArgs so the Votes hyperlink can call it
    ''' directly to revalidate on returning to Votes mode.
    ''' </summary>
    Private Sub ComboBoxVoteFileList_SelectionChanged(sender As Object, e As EventArgs) Handles ComboBoxVoteFileList.SelectionChanged
        If IO.Directory.Exists(Controller.Preferences.ProjectFolder) Then
            If ComboBoxVoteFileList.SelectedIndex >= 0 Then 'make sure something is selected
                Dim VotesValidated As Boolean = False
                'Validate votes
                If Not Controller.IsDemoMode Then
                    ' For example, the item "Division 1" reads ProjectFolderVotes & "Division
                    ' 1.csv". The folder value is joined as it stands.
                    Votes.VoteFile = Controller.Preferences.ProjectFolderVotes & TryCast(ComboBoxVoteFileList.SelectedValue, ComboBoxItem).Content & ".csv"
                    If Votes.ValidateAndGetVotes("", "") Then
                        VotesValidated = True
                    End If
                Else
                    ' Demo mode reads built-in sample text instead of files, chosen by the item's
                    ' name, and any other name passes empty strings. Only the league sample also
                    ' supplies a player list.
                    Dim SampleVoteFiles As String = ""
                    Dim PlayerLists As String = ""
                    Select Case TryCast(ComboBoxVoteFileList.SelectedValue, ComboBoxItem).Content
                        Case "Sample Club with Multiple Vote Cards"
                            SampleVoteFiles = My.Resources.VoteSampleClubMultipleVoteCards
                        Case "Sample Club"
                            SampleVoteFiles = My.Resources.VoteSampleClub
                        Case "Sample League"
                            SampleVoteFiles = My.Resources.VoteSampleLeague
                            PlayerLists = My.Resources.VoteSampleLeaguePlayers
                    End Select
                    If Votes.ValidateAndGetVotes(SampleVoteFiles, PlayerLists) Then
                        VotesValidated = True
                    End If
                End If

                ' The title follows the vote file only in Votes mode, so this handler does not
                ' overwrite a slide group title.
                If CurrentPresentationTypeSelected = "Votes" Then
                    TextBoxPresentationTitle.Text = CStr(TryCast(ComboBoxVoteFileList.SelectedValue, ComboBoxItem).Content)
                End If

                ' A slide group or schedule keeps Start enabled, as choosing it left it.
                If VotesValidated Or CurrentPresentationTypeSelected <> "Votes" Then
                    TextBlockVoteFileInvalid.Visibility = System.Windows.Visibility.Hidden
                    ButtonStartPresentation.IsEnabled = True
                Else
                    TextBlockVoteFileInvalid.Visibility = System.Windows.Visibility.Visible
                    ButtonStartPresentation.IsEnabled = False
                End If
                ' The Images panel receives whatever players, teams and division name Votes now
                ' holds, even when validation failed.
                PresentationImagesContent.SetFullPlayerList = Votes.GetAllPlayersWithVotes
                PresentationImagesContent.SetFullTeamList = Votes.GetAllTeams
                PresentationImagesContent.SetDivisionName = CStr(TryCast(ComboBoxVoteFileList.SelectedValue, ComboBoxItem).Content)
            Else
                ' With no selection, the title is cleared in Votes mode only, and the loaded votes
                ' are dropped.
                If CurrentPresentationTypeSelected = "Votes" Then TextBoxPresentationTitle.Text = ""
                Votes.ClearVotes()
            End If 'ComboBoxVoteFileList.SelectedIndex >= 0
        Else
            Controller.LogEvent("PresentationMain - Select Division", "Invalid Project Folder")
            MessageBox.Show("Preferences could not be loaded as the Project Folder is invalid.", "Error")
        End If
    End Sub

    Private Sub ComboBoxCustomSlideGroupList_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles ComboBoxCustomSlideGroupList.SelectionChanged
        ' Only in Slide Group mode does a group selection change the title. In other modes the
        ' title stays as the vote file or schedule choice set it.
        If ComboBoxCustomSlideGroupList.Items.Count > 0 And CurrentPresentationTypeSelected = "Slide Group" Then
            TextBoxPresentationTitle.Text = CStr(TryCast(ComboBoxCustomSlideGroupList.SelectedValue, ComboBoxItem).Content)
        End If
    End Sub

    ''' <summary>
    ''' Shows a licence warning without blocking the screen, then rebuilds the vote list on every
    ''' Loaded, which also revalidates the first file.
    ''' </summary>
    Private Sub PresentationMain_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Demo mode skips the licence check entirely.
        If Not AuthController.IsLicenced And Not Controller.IsDemoMode Then
            Controller.LogEvent("PresentationMain - Initialise", "Invalid Licence")
            MessageBox.Show("Invalid Licence")
        End If
        UpdatePresentationList()
    End Sub

    Private Sub TabControlPresentationOptions_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles TabControlPresentationOptions.SelectionChanged
        ' The lists inside the tabs raise SelectionChanged too, and it bubbles up to here.
        If e.Source IsNot TabControlPresentationOptions Then Return
        ' Any tab change first saves pending preference edits, before the new tab's work below.
        CheckIfPreferencesChanged()

        ' Each listed tab can show its tutorial on entry when its preference flag is set; a tab
        ' not listed here shows none. The Images tab also rereads its image groups.
        If TabItemPreferences.IsSelected Then
            If Controller.Preferences.ShowTutorialPresentationPreferences Then
                Main2.ShowTutorial("PresentationPreferences", True)
            End If
        ElseIf TabItemImages.IsSelected Then
            PresentationImagesContent.UpdateImageGroupLists()
            If Controller.Preferences.ShowTutorialImages Then
                Main2.ShowTutorial("Images", True)
            End If
        ElseIf TabItemCustomSlides.IsSelected Then
            If Controller.Preferences.ShowTutorialCustomSlides Then
                Main2.ShowTutorial("CustomSlides", True)
            End If
        ElseIf TabItemScheduling.IsSelected Then
            If Controller.Preferences.ShowTutorialSchedule Then
                Main2.ShowTutorial("Schedule", True)
            End If
        ElseIf TabItemPresenterControls.IsSelected Then
            If Controller.Preferences.ShowTutorialPresenterControls Then
                Main2.ShowTutorial("PresenterControls", True)
            End If
        End If
    End Sub


    ''' <summary>
    ''' Despite its name it handles Unloaded, so pending edits are saved when this control is
    ''' unloaded.
    ''' </summary>
    Private Sub PresentationMain_Closing(sender As Object, e As RoutedEventArgs) Handles Me.Unloaded
        CheckIfPreferencesChanged()
    End Sub

    ''' <summary>
    ''' Saves only when the Preferences panel reports a change. It is called at Start, on tab change
    ''' and on unload.
    ''' </summary>
    Private Sub CheckIfPreferencesChanged()
        If PreferencesDialogContent.PreferencesChanged Then
            PreferencesDialogContent.SavePreferences()
        End If
    End Sub

    'Select Visibilities
    Private Sub HyperlinkSelectPresentationVotes_Click(sender As Object, e As RoutedEventArgs) Handles HyperlinkSelectPresentationVotes.Click
        ' Switching back to Votes reruns the selection handler, so the title, the invalid note and
        ' the Start button follow the selected file again.
        CurrentPresentationTypeSelected = "Votes"
        ComboBoxCustomSlideGroupList.Visibility = Windows.Visibility.Hidden
        ComboBoxScheduleList.Visibility = Windows.Visibility.Hidden
        ComboBoxVoteFileList.Visibility = Windows.Visibility.Visible
        ComboBoxVoteFileList_SelectionChanged(ComboBoxVoteFileList, New EventArgs)

        HyperlinkSelectPresentationSlideGroup.FontWeight = FontWeights.Normal
        HyperlinkSelectPresentationSchedule.FontWeight = FontWeights.Normal
        HyperlinkSelectPresentationVotes.FontWeight = FontWeights.Bold

        TextBoxPresentationTitle.IsEnabled = True
        ' The start round is reset to 1 and enabled, because only vote presentations read it.
        TextBoxStartRound.Text = 1
        TextBoxStartRound.IsEnabled = True
    End Sub

    Private Sub HyperlinkSelectPresentationSlideGroup_Click(sender As Object, e As RoutedEventArgs) Handles HyperlinkSelectPresentationSlideGroup.Click
        ' A slide group always starts at round 1 whatever the box says, so the round box is
        ' emptied and disabled below.
        CurrentPresentationTypeSelected = "Slide Group"
        ComboBoxVoteFileList.Visibility = Windows.Visibility.Hidden
        ComboBoxScheduleList.Visibility = Windows.Visibility.Hidden
        ComboBoxCustomSlideGroupList.Visibility = Windows.Visibility.Visible

        HyperlinkSelectPresentationVotes.FontWeight = FontWeights.Normal
        HyperlinkSelectPresentationSchedule.FontWeight = FontWeights.Normal
        HyperlinkSelectPresentationSlideGroup.FontWeight = FontWeights.Bold
        ' A slide group does not depend on the vote file, so an invalid vote file does not block it.
        TextBlockVoteFileInvalid.Visibility = Windows.Visibility.Hidden
        ButtonStartPresentation.IsEnabled = True

        ' The title follows the selected group. With nothing selected it is blank, because the
        ' cast would give Nothing and reading Content would fail.
        If ComboBoxCustomSlideGroupList.SelectedIndex > -1 Then
            TextBoxPresentationTitle.Text = CStr(TryCast(ComboBoxCustomSlideGroupList.SelectedValue, ComboBoxItem).Content)
        Else
            TextBoxPresentationTitle.Text = ""
        End If
        TextBoxPresentationTitle.IsEnabled = True
        TextBoxStartRound.Text = ""
        TextBoxStartRound.IsEnabled = False
    End Sub

    Private Sub HyperlinkSelectPresentationSchedule_Click(sender As Object, e As RoutedEventArgs) Handles HyperlinkSelectPresentationSchedule.Click
        ' Start reads neither the title nor the round box for a schedule, so both are emptied and
        ' disabled below.
        CurrentPresentationTypeSelected = "Schedule"
        ComboBoxVoteFileList.Visibility = Windows.Visibility.Hidden
        ComboBoxCustomSlideGroupList.Visibility = Windows.Visibility.Hidden
        ComboBoxScheduleList.Visibility = Windows.Visibility.Visible

        HyperlinkSelectPresentationVotes.FontWeight = FontWeights.Normal
        HyperlinkSelectPresentationSlideGroup.FontWeight = FontWeights.Normal
        HyperlinkSelectPresentationSchedule.FontWeight = FontWeights.Bold
        ' A schedule validates its own items, so an invalid vote file selected here does not block it.
        TextBlockVoteFileInvalid.Visibility = Windows.Visibility.Hidden
        ButtonStartPresentation.IsEnabled = True

        TextBoxPresentationTitle.Text = ""
        TextBoxPresentationTitle.IsEnabled = False
        TextBoxStartRound.Text = ""
        TextBoxStartRound.IsEnabled = False
    End Sub
End Class
