Imports System.Windows

Partial Public Class Main2
	Inherits System.Windows.Window

	''' <summary>
	''' A failed logout is ignored, so the licence details still refresh and the message is hidden.
	''' </summary>
	Private Async Sub LogoutAndRefreshLicence()
		TextBlockLicenceRefreshMessage.Visibility = Visibility.Visible
		Try
			Await Controller.Auth.Logout()
		Catch
		End Try
		RefreshLicenceDetails()
		TextBlockLicenceRefreshMessage.Visibility = Visibility.Collapsed
	End Sub

	Private Async Sub RefreshLicenceFromAPI(DisplayError As Boolean)
		TextBlockLicenceRefreshMessage.Visibility = Visibility.Visible
		Dim Response As LoginResponse = Await Controller.Auth.RefreshFromAPI(DisplayError)
		RefreshLicenceDetails()
		TextBlockLicenceRefreshMessage.Visibility = Visibility.Collapsed
	End Sub

	Dim Controller As New Controller

	''' <summary>
	''' Restores the licence, records the opening and opens the stored project folder.
	''' </summary>
	Private Sub Main2_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
		RefreshLicenceDetails()
		Controller.Preferences.UpdateLastOpenedDetails()
		UpdateProjectFolderList()
		If Controller.Preferences.ProjectFolder <> "" Then CreateProjectFolders()
		If Controller.Preferences.ShowTutorialGettingStarted Then ShowTutorial("GettingStarted", True)
	End Sub

	''' <summary>
	''' Reads the licence again (the user kept in the registry, then the offline licence) and shows
	''' who holds it, or demo mode when nobody does.
	''' </summary>
	Public Sub RefreshLicenceDetails()
		Controller.Auth.RefreshFromRegistry()
		Controller.Auth.ValidateOfflineLicence()
		Dim User As AuthUser = AuthController.LoggedInUser
		If User IsNot Nothing Then
			TextBlockLicenceDetails.Text = "Signed in as " & User.FirstName & " " & User.Surname & " (" & User.Email & ")" &
				String.Concat(User.Orgs.Select(Function(O) Environment.NewLine & O.Name & ": " & O.SubscriptionStatus & ", expires " & O.ExpiryDate.ToString("yyyy-MM-dd")))
		ElseIf AuthController.OfflineLicence IsNot Nothing Then
			TextBlockLicenceDetails.Text = If(Controller.IsTrialLicence, "Trial licence: ", "Licence: ") & AuthController.OfflineLicence.Name & ", expires " & AuthController.OfflineLicence.Expiry.ToString("yyyy-MM-dd")
		Else
			TextBlockLicenceDetails.Text = ""
		End If
		If Controller.IsDemoMode Then TextBlockLicenceDetails.Text &= If(TextBlockLicenceDetails.Text = "", "", Environment.NewLine) & "Demo mode: no valid licence"
		ButtonLogout.Visibility = If(User Is Nothing, Visibility.Collapsed, Visibility.Visible)
	End Sub

	Private Sub ButtonRefreshLicence_Click(sender As Object, e As RoutedEventArgs) Handles ButtonRefreshLicence.Click
		RefreshLicenceFromAPI(True)
	End Sub

	Private Sub ButtonLogout_Click(sender As Object, e As RoutedEventArgs) Handles ButtonLogout.Click
		LogoutAndRefreshLicence()
	End Sub

	Private Sub ButtonTutorials_Click(sender As Object, e As RoutedEventArgs) Handles ButtonTutorials.Click
		ShowTutorial("GettingStarted", False)
	End Sub

	Public Shared Sub ShowTutorial(Section As String, ShowAlwaysShow As Boolean)
		Dim Tutorial As New TutorialWindow(Section, ShowAlwaysShow)
		Tutorial.Show()
	End Sub

#Region " Project Folder "
	''' <summary>
	''' The current folder first, then the recent ones, the most recent first.
	''' </summary>
	Private Sub UpdateProjectFolderList()
		ComboBoxProjectFolder.Items.Clear()
		If Controller.Preferences.ProjectFolder <> "" Then ComboBoxProjectFolder.Items.Add(Controller.Preferences.ProjectFolder)
		For Each Folder In Enumerable.Reverse(Controller.Preferences.PreviousProjectFolderList)
			If Not ComboBoxProjectFolder.Items.Contains(Folder) Then ComboBoxProjectFolder.Items.Add(Folder)
		Next
		ComboBoxProjectFolder.SelectedIndex = If(ComboBoxProjectFolder.Items.Count > 0, 0, -1)
	End Sub

	Private Sub ButtonBrowseProjectFolder_Click(sender As Object, e As RoutedEventArgs) Handles ButtonBrowseProjectFolder.Click
		Using Dialog As New System.Windows.Forms.FolderBrowserDialog
			Dialog.SelectedPath = Controller.Preferences.ProjectFolder
			If Dialog.ShowDialog() = System.Windows.Forms.DialogResult.OK Then OpenProjectFolder(Dialog.SelectedPath)
		End Using
	End Sub

	Private Sub ComboBoxProjectFolder_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles ComboBoxProjectFolder.SelectionChanged
		If ComboBoxProjectFolder.SelectedIndex > 0 Then OpenProjectFolder(ComboBoxProjectFolder.SelectedItem)
	End Sub

	''' <summary>
	''' Makes Folder the project folder, keeps it among the recent ones and loads its preferences.
	''' </summary>
	Private Sub OpenProjectFolder(Folder As String)
		If Not IO.Directory.Exists(Folder) Then
			MessageBox.Show("The folder " & Folder & " could not be found.", "Project Folder")
			Return
		End If
		Controller.Preferences.ProjectFolder = Folder
		Controller.Preferences.AddToPreviousProjectFolderList(Controller.Preferences.ProjectFolder)
		CreateProjectFolders()
		Controller.Preferences.ReloadPreferences()
		Dispatcher.BeginInvoke(Sub() UpdateProjectFolderList())
	End Sub

	''' <summary>
	''' Creates the project's sub-folders that the program reads and nothing else makes.
	''' </summary>
	Private Sub CreateProjectFolders()
		Try
			With Controller.Preferences
				For Each Folder In { .ProjectFolderVoteArchives, .ProjectFolderConfig, .ProjectFolderMediaBackground, .ProjectFolderMediaSponsor, .ProjectFolderMediaPlayer, .ProjectFolderMediaClubLogo, .ProjectFolderMediaLogo, .ProjectFolderMediaCustomSlides}
					IO.Directory.CreateDirectory(Folder)
				Next
			End With
		Catch ex As Exception
			Controller.LogEvent("Main2 - CreateProjectFolders", ex)
			MessageBox.Show("Error: " & ex.Message, "Error")
		End Try
	End Sub
#End Region

End Class
