' Shows one tutorial page at a time in a content area, chosen either by a section name passed to
' the constructor or by clicking one of the section radio buttons. Every path goes through
' UpdateTutorialContent, which maps a name to a new tutorial control, checks the matching radio
' button, sets the always-show checkbox from stored preferences for some sections, and records the
' recognised name. The checkbox's click handler reads that recorded name back to decide which
' preference to write, so the name and the checkbox state must stay paired. Once a section is
' picked by radio button, the checkbox row is hidden, and no code shows it again.
Imports System.Windows
Imports System.Windows.Controls

Public Class Tutorial

    ''' <summary>
    ''' A new Controller is created for each window. Its Preferences are read when a section loads,
    ''' and written and saved when the checkbox is clicked.
    ''' </summary>
    Dim Controller As New Controller
    ''' <summary>
    ''' Declared without a type, so it holds Object. It keeps the last tutorial control created,
    ''' which is put on screen only when the name was recognised.
    ''' </summary>
    Dim CurrentContentControl = Nothing
    ''' <summary>
    ''' Nothing until a section load runs, then either "" for an unrecognised name or the section
    ''' name itself. VB's &lt;&gt; "" treats Nothing the same as "".
    ''' </summary>
    Dim CurrentTutorialSectionName As String

    ''' <summary>
    ''' TutorialSection picks the first page to show, and a blank or unrecognised name leaves the
    ''' no-section text. Passing False for ShowAlwaysShowButton hides the checkbox row from the
    ''' start.
    ''' </summary>
    Sub New(TutorialSection As String, ShowAlwaysShowButton As Boolean)

        ' This call is required by the designer.
        InitializeComponent()

        ' A blank or whitespace name skips loading entirely, so the recorded name stays Nothing
        ' and GetCurrentTutorialSectionName returns Nothing rather than "".
        If Not String.IsNullOrWhiteSpace(TutorialSection) Then

            UpdateTutorialContent(TutorialSection)
            ' This runs after UpdateTutorialContent and only when it recognised the name, so the
            ' "" it leaves for an unknown name is kept.
            If CurrentTutorialSectionName <> "" Then
                CurrentTutorialSectionName = TutorialSection
                TextBlockNoSection.Visibility = Windows.Visibility.Collapsed
            End If

        End If

        If Not ShowAlwaysShowButton Then
            HideAlwaysShowButton()
        End If

    End Sub

    ''' <summary>
    ''' Collapses the checkbox and zeroes its grid row's height, so the row itself takes no space
    ''' either.
    ''' </summary>
    Private Sub HideAlwaysShowButton()
        CheckBoxAlwaysShow.Visibility = Windows.Visibility.Collapsed
        RowDefinitionAlwaysShow.Height = New GridLength(0)
    End Sub

    ''' <summary>
    ''' Returns the recorded name: a section name, "" after an unrecognised name, or Nothing if the
    ''' constructor was given a blank name.
    ''' </summary>
    Public Function GetCurrentTutorialSectionName() As String
        Return CurrentTutorialSectionName
    End Function

    ''' <summary>
    ''' Single place where a section name becomes on-screen content, the radio selection, the
    ''' checkbox value and the recorded name that the checkbox click handler relies on.
    ''' </summary>
    Private Sub UpdateTutorialContent(TutorialSectionName As String)

        Try

            ' Cleared first so that a name matching no Case leaves "", which the If below uses to
            ' choose the no-section text.
            CurrentTutorialSectionName = ""

            ' Matching is against these exact literals, and each Case builds a fresh control, so
            ' returning to a section starts a new page. Example: "Schedule" creates
            ' TutorialScheduling, loads ShowTutorialSchedule into the checkbox, checks its radio
            ' button and records "Schedule".
            Select Case TutorialSectionName
                Case "GettingStarted" : CurrentContentControl = New TutorialGettingStarted : CheckBoxAlwaysShow.IsChecked = Controller.Preferences.ShowTutorialGettingStarted : RadioButtonTutorialSectionGettingStarted.IsChecked = True : CurrentTutorialSectionName = "GettingStarted"
                Case "Account" : CurrentContentControl = New TutorialAccount : CheckBoxAlwaysShow.IsChecked = Controller.Preferences.ShowTutorialAccount : RadioButtonTutorialSectionAccount.IsChecked = True : CurrentTutorialSectionName = "Account"
                Case "PresentationPreferences" : CurrentContentControl = New TutorialPresentationPreferences : CheckBoxAlwaysShow.IsChecked = Controller.Preferences.ShowTutorialPresentationPreferences : RadioButtonTutorialSectionPresentationPreferences.IsChecked = True : CurrentTutorialSectionName = "PresentationPreferences"
                Case "Images" : CurrentContentControl = New TutorialImages : CheckBoxAlwaysShow.IsChecked = Controller.Preferences.ShowTutorialImages : RadioButtonTutorialSectionImages.IsChecked = True : CurrentTutorialSectionName = "Images"
                Case "CustomSlides" : CurrentContentControl = New TutorialCustomSlides : CheckBoxAlwaysShow.IsChecked = Controller.Preferences.ShowTutorialCustomSlides : RadioButtonTutorialSectionCustomSlides.IsChecked = True : CurrentTutorialSectionName = "CustomSlides"
                Case "Schedule" : CurrentContentControl = New TutorialScheduling : CheckBoxAlwaysShow.IsChecked = Controller.Preferences.ShowTutorialSchedule : RadioButtonTutorialSectionSchedule.IsChecked = True : CurrentTutorialSectionName = "Schedule"
                ' KeyControls and the other sections that read no preference leave the checkbox's
                ' IsChecked as the previously loaded section set it.
                Case "KeyControls" : CurrentContentControl = New TutorialKeyControls : RadioButtonTutorialSectionKeyControls.IsChecked = True : CurrentTutorialSectionName = "KeyControls"
                Case "RunningPresentation" : CurrentContentControl = New TutorialRunningPresentation : RadioButtonTutorialSectionRunningPresentation.IsChecked = True : CurrentTutorialSectionName = "RunningPresentation"
                Case "PresenterControls" : CurrentContentControl = New TutorialPresenterControls : CheckBoxAlwaysShow.IsChecked = Controller.Preferences.ShowTutorialPresenterControls : RadioButtonTutorialSectionPresenterControls.IsChecked = True : CurrentTutorialSectionName = "PresenterControls"
                Case "AutoRun" : CurrentContentControl = New TutorialAutoRun : RadioButtonTutorialSectionAutoRun.IsChecked = True : CurrentTutorialSectionName = "AutoRun"
                Case "CreatingFixture" : CurrentContentControl = New TutorialCreatingFixture : RadioButtonTutorialSectionCreatingFixture.IsChecked = True : CurrentTutorialSectionName = "CreatingFixture"
                Case "EnteringVotes" : CurrentContentControl = New TutorialEnteringVotes : CheckBoxAlwaysShow.IsChecked = Controller.Preferences.ShowTutorialEnteringVotes : RadioButtonTutorialSectionEnteringVotes.IsChecked = True : CurrentTutorialSectionName = "EnteringVotes"
                Case "VoteTemplates" : CurrentContentControl = New TutorialVoteTemplates : RadioButtonTutorialSectionVoteTemplates.IsChecked = True : CurrentTutorialSectionName = "VoteTemplates"
                Case "EditAsCSV" : CurrentContentControl = New TutorialEditAsCSV : RadioButtonTutorialSectionEditAsCSV.IsChecked = True : CurrentTutorialSectionName = "EditAsCSV"
                Case "Archiving" : CurrentContentControl = New TutorialArchiving : RadioButtonTutorialSectionArchiving.IsChecked = True : CurrentTutorialSectionName = "Archiving"
                Case "Backups" : CurrentContentControl = New TutorialBackups : RadioButtonTutorialSectionBackups.IsChecked = True : CurrentTutorialSectionName = "Backups"
            End Select

            ' The recorded name, not the control, decides the outcome, because
            ' CurrentContentControl still holds the previous page after an unrecognised name.
            If CurrentTutorialSectionName <> "" Then
                ContentControlTutorialContent.Content = CurrentContentControl
                TextBlockNoSection.Visibility = Windows.Visibility.Collapsed
            Else
                ' Clearing Content removes any earlier page so it is not left showing beside the
                ' no-section message.
                ContentControlTutorialContent.Content = Nothing
                TextBlockNoSection.Visibility = Windows.Visibility.Visible
            End If

        Catch ex As Exception

            ' Errors from building a control or reading preferences are logged under this method's
            ' tag and shown, then swallowed, so the window stays open in whatever state was
            ' reached.
            Controller.LogEvent("Tutorial - UpdateTutorialContent", ex.Message)
            MessageBox.Show("Error: " & ex.Message, "Error")

        End Try

    End Sub

    ''' <summary>
    ''' Writes the checkbox value into the preference for the recorded section and saves. The eight
    ''' sections written here are the same eight that UpdateTutorialContent reads the checkbox value
    ''' from.
    ''' </summary>
    Private Sub CheckBoxAlwaysShow_Click(sender As Object, e As Windows.RoutedEventArgs) Handles CheckBoxAlwaysShow.Click

        Try

            ' Depends on UpdateTutorialContent having recorded the name; with "" or Nothing no
            ' Case matches.
            Select Case CurrentTutorialSectionName
                Case "GettingStarted" : Controller.Preferences.ShowTutorialGettingStarted = CheckBoxAlwaysShow.IsChecked
                Case "Account" : Controller.Preferences.ShowTutorialAccount = CheckBoxAlwaysShow.IsChecked
                Case "PresentationPreferences" : Controller.Preferences.ShowTutorialPresentationPreferences = CheckBoxAlwaysShow.IsChecked
                Case "Images" : Controller.Preferences.ShowTutorialImages = CheckBoxAlwaysShow.IsChecked
                Case "CustomSlides" : Controller.Preferences.ShowTutorialCustomSlides = CheckBoxAlwaysShow.IsChecked
                Case "Schedule" : Controller.Preferences.ShowTutorialSchedule = CheckBoxAlwaysShow.IsChecked
                ' Empty cases, a name with no Case at all such as VoteTemplates, and an empty name
                ' all make no write, yet SavePreferences below still runs.
                Case "KeyControls" : 
                Case "RunningPresentation" : 
                Case "PresenterControls" : Controller.Preferences.ShowTutorialPresenterControls = CheckBoxAlwaysShow.IsChecked
                Case "AutoRun" : 
                Case "CreatingFixture" : 
                Case "EnteringVotes" : Controller.Preferences.ShowTutorialEnteringVotes = CheckBoxAlwaysShow.IsChecked
                Case "EditAsCSV" : 
                Case "Archiving" : 
                Case "Backups" : 
            End Select

            ' Runs on every click, whether or not a preference was changed above.
            Controller.Preferences.SavePreferences()

        Catch ex As Exception

            Controller.LogEvent("Tutorial - CheckBoxAlwaysShow_Click", ex.Message)
            MessageBox.Show("Error: " & ex.Message, "Error")

        End Try

    End Sub

    ''' <summary>
    ''' Each radio handler loads its section and then hides the checkbox row. The hide runs even if
    ''' the load failed, because UpdateTutorialContent catches its own errors.
    ''' </summary>
    Private Sub RadioButtonTutorialSectionGettingStarted_Click(sender As Object, e As Windows.RoutedEventArgs) Handles RadioButtonTutorialSectionGettingStarted.Click
        UpdateTutorialContent("GettingStarted")
        HideAlwaysShowButton()
    End Sub

    Private Sub RadioButtonTutorialSectionAccount_Click(sender As Object, e As Windows.RoutedEventArgs) Handles RadioButtonTutorialSectionAccount.Click
        UpdateTutorialContent("Account")
        HideAlwaysShowButton()
    End Sub

    Private Sub RadioButtonTutorialSectionPresentationPreferences_Click(sender As Object, e As Windows.RoutedEventArgs) Handles RadioButtonTutorialSectionPresentationPreferences.Click
        UpdateTutorialContent("PresentationPreferences")
        HideAlwaysShowButton()
    End Sub

    Private Sub RadioButtonTutorialSectionImages_Click(sender As Object, e As Windows.RoutedEventArgs) Handles RadioButtonTutorialSectionImages.Click
        UpdateTutorialContent("Images")
        HideAlwaysShowButton()
    End Sub

    Private Sub RadioButtonTutorialSectionCustomSlides_Click(sender As Object, e As Windows.RoutedEventArgs) Handles RadioButtonTutorialSectionCustomSlides.Click
        UpdateTutorialContent("CustomSlides")
        HideAlwaysShowButton()
    End Sub

    Private Sub RadioButtonTutorialSectionSchedule_Click(sender As Object, e As Windows.RoutedEventArgs) Handles RadioButtonTutorialSectionSchedule.Click
        UpdateTutorialContent("Schedule")
        HideAlwaysShowButton()
    End Sub

    Private Sub RadioButtonTutorialSectionKeyControls_Click(sender As Object, e As Windows.RoutedEventArgs) Handles RadioButtonTutorialSectionKeyControls.Click
        UpdateTutorialContent("KeyControls")
        HideAlwaysShowButton()
    End Sub

    Private Sub RadioButtonTutorialSectionRunningPresentation_Click(sender As Object, e As Windows.RoutedEventArgs) Handles RadioButtonTutorialSectionRunningPresentation.Click
        UpdateTutorialContent("RunningPresentation")
        HideAlwaysShowButton()
    End Sub

    Private Sub RadioButtonTutorialSectionPresenterControls_Click(sender As Object, e As Windows.RoutedEventArgs) Handles RadioButtonTutorialSectionPresenterControls.Click
        UpdateTutorialContent("PresenterControls")
        HideAlwaysShowButton()
    End Sub

    Private Sub RadioButtonTutorialSectionAutoRun_Click(sender As Object, e As Windows.RoutedEventArgs) Handles RadioButtonTutorialSectionAutoRun.Click
        UpdateTutorialContent("AutoRun")
        HideAlwaysShowButton()
    End Sub

    Private Sub RadioButtonTutorialSectionCreatingFixture_Click(sender As Object, e As Windows.RoutedEventArgs) Handles RadioButtonTutorialSectionCreatingFixture.Click
        UpdateTutorialContent("CreatingFixture")
        HideAlwaysShowButton()
    End Sub

    Private Sub RadioButtonTutorialSectionEnteringVotes_Click(sender As Object, e As Windows.RoutedEventArgs) Handles RadioButtonTutorialSectionEnteringVotes.Click
        UpdateTutorialContent("EnteringVotes")
        HideAlwaysShowButton()
    End Sub

    Private Sub RadioButtonTutorialSectionVoteTemplates_Click(sender As Object, e As Windows.RoutedEventArgs) Handles RadioButtonTutorialSectionVoteTemplates.Click
        UpdateTutorialContent("VoteTemplates")
        HideAlwaysShowButton()
    End Sub

    Private Sub RadioButtonTutorialSectionEditAsCSV_Click(sender As Object, e As Windows.RoutedEventArgs) Handles RadioButtonTutorialSectionEditAsCSV.Click
        UpdateTutorialContent("EditAsCSV")
        HideAlwaysShowButton()
    End Sub

    Private Sub RadioButtonTutorialSectionArchiving_Click(sender As Object, e As Windows.RoutedEventArgs) Handles RadioButtonTutorialSectionArchiving.Click
        UpdateTutorialContent("Archiving")
        HideAlwaysShowButton()
    End Sub

    Private Sub RadioButtonTutorialSectionBackups_Click(sender As Object, e As Windows.RoutedEventArgs) Handles RadioButtonTutorialSectionBackups.Click
        UpdateTutorialContent("Backups")
        HideAlwaysShowButton()
    End Sub

End Class
