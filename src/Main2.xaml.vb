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
		' A refused or failed refresh tells why (a granted one sets status 200 from its body).
		If DisplayError AndAlso Response.StatusCode <> 200 AndAlso Not String.IsNullOrEmpty(Response.Message) Then MessageBox.Show(Response.Message, "Licence")
	End Sub

	Dim Controller As New Controller

	''' <summary>
	''' Restores the licence, records the opening and opens the stored project folder.
	''' </summary>
	Private Sub Main2_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
		RefreshLicenceDetails()
		Controller.Preferences.UpdateLastOpenedDetails()
		UpdateProjectFolderList()
		If IO.Directory.Exists(Controller.Preferences.ProjectFolder) Then CreateProjectFolders()
		ShowHomeScreen()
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
		ShowAccountControls(User IsNot Nothing)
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
		ComboBoxProjectFolder.SelectedIndex = If(Controller.Preferences.ProjectFolder <> "", 0, -1)
	End Sub

	Private Sub ButtonBrowseProjectFolder_Click(sender As Object, e As RoutedEventArgs) Handles ButtonBrowseProjectFolder.Click
		Using Dialog As New System.Windows.Forms.FolderBrowserDialog
			Dialog.SelectedPath = Controller.Preferences.ProjectFolder
			If Dialog.ShowDialog() = System.Windows.Forms.DialogResult.OK Then OpenProjectFolder(Dialog.SelectedPath)
		End Using
	End Sub

	Private Sub ComboBoxProjectFolder_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles ComboBoxProjectFolder.SelectionChanged
		If ComboBoxProjectFolder.SelectedIndex > -1 AndAlso ComboBoxProjectFolder.SelectedItem <> Controller.Preferences.ProjectFolder Then OpenProjectFolder(ComboBoxProjectFolder.SelectedItem)
	End Sub

	''' <summary>
	''' Makes Folder the project folder, keeps it among the recent ones and loads its preferences.
	''' </summary>
	Private Sub OpenProjectFolder(Folder As String)
		If Not IO.Directory.Exists(Folder) Then
			MessageBox.Show("The folder " & Folder & " could not be found.", "Project Folder")
			Return
		End If
		SaveHomeScreenPreferences()
		Controller.Preferences.ProjectFolder = Folder
		Controller.Preferences.AddToPreviousProjectFolderList(Controller.Preferences.ProjectFolder)
		CreateProjectFolders()
		Controller.Preferences.ReloadPreferences()
		ShowHomeScreen()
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

#Region " Vote Files "
	''' <summary>
	''' The list is read again each time it opens, so files restored or added since are offered.
	''' </summary>
	Private Sub ComboBoxVoteFile_DropDownOpened(sender As Object, e As EventArgs) Handles ComboBoxVoteFile.DropDownOpened
		Dim Selected As Object = ComboBoxVoteFile.SelectedItem
		ComboBoxVoteFile.ItemsSource = Controller.VoteFileList()
		ComboBoxVoteFile.SelectedItem = Selected
	End Sub

	''' <summary>
	''' The picked vote file while the project still holds it (the folder may have changed), else "".
	''' </summary>
	Private Function SelectedVoteFile() As String
		If ComboBoxVoteFile.SelectedItem IsNot Nothing AndAlso Controller.VoteFileList().Contains(ComboBoxVoteFile.SelectedItem) Then Return ComboBoxVoteFile.SelectedItem
		MessageBox.Show("Please select a vote file first.", "Message")
		Return ""
	End Function

	''' <summary>
	''' The vote-file windows read and write under the project folder, so one must be chosen first.
	''' </summary>
	Private Sub ShowVoteFileWindow(CreateWindow As Func(Of Window))
		If Controller.Preferences.ProjectFolder = "" Then
			MessageBox.Show("Please choose a project folder first.", "Project Folder")
			Return
		End If
		Dim VoteFileWindow As Window = CreateWindow()
		VoteFileWindow.Owner = Me
		VoteFileWindow.ShowDialog()
	End Sub

	Private Sub ButtonModifyPlayerList_Click(sender As Object, e As RoutedEventArgs) Handles ButtonModifyPlayerList.Click
		Dim VoteFile As String = SelectedVoteFile()
		If VoteFile <> "" Then ShowVoteFileWindow(Function() New ModifyPlayerList With {.VoteFile = VoteFile})
	End Sub

	Private Sub ButtonEditFixture_Click(sender As Object, e As RoutedEventArgs) Handles ButtonEditFixture.Click
		Dim VoteFile As String = SelectedVoteFile()
		If VoteFile <> "" Then ShowVoteFileWindow(Function() New EditFixture(VoteFile))
	End Sub

	Private Sub ButtonVoteTemplates_Click(sender As Object, e As RoutedEventArgs) Handles ButtonVoteTemplates.Click
		ShowVoteFileWindow(Function() New VoteTemplates)
	End Sub

	Private Sub ButtonArchives_Click(sender As Object, e As RoutedEventArgs) Handles ButtonArchives.Click
		ShowVoteFileWindow(Function() New Archives)
		TryCast(ContentControlMain.Content, PresentationMainCC)?.UpdatePresentationList()
	End Sub

	Private Sub ButtonRestoreBackup_Click(sender As Object, e As RoutedEventArgs) Handles ButtonRestoreBackup.Click
		ShowVoteFileWindow(Function() New RestoreBackup)
		TryCast(ContentControlMain.Content, PresentationMainCC)?.UpdatePresentationList()
	End Sub
#End Region

#Region " Account "
	Dim API As New API

	''' <summary>
	''' The sign-in form while nobody is signed in, the account details while someone is.
	''' </summary>
	Private Sub ShowAccountControls(SignedIn As Boolean)
		StackPanelSignIn.Visibility = If(SignedIn, Visibility.Collapsed, Visibility.Visible)
		ButtonAccount.Visibility = If(SignedIn, Visibility.Visible, Visibility.Collapsed)
	End Sub

	Private Async Sub Account_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
		Await LoadNews()
		Await CheckForUpdates(False)
	End Sub

	''' <summary>
	''' Signs in, then shows the licence state; a refused sign-in shows the server's message.
	''' </summary>
	Private Async Sub ButtonSignIn_Click(sender As Object, e As RoutedEventArgs) Handles ButtonSignIn.Click
		ButtonSignIn.IsEnabled = False
		TextBlockSignInMessage.Text = ""
		TextBlockLicenceRefreshMessage.Visibility = Visibility.Visible
		Dim Response As LoginResponse = Await Controller.Auth.Login(TextBoxSignInEmail.Text, PasswordBoxSignIn.Password)
		PasswordBoxSignIn.Clear()
		RefreshLicenceDetails()
		TextBlockLicenceRefreshMessage.Visibility = Visibility.Collapsed
		If AuthController.LoggedInUser Is Nothing Then TextBlockSignInMessage.Text = String.Join(" ", {"Sign-in failed:", Response.Message}.Concat(Response.Errors))
		ButtonSignIn.IsEnabled = True
	End Sub

	Private Sub ButtonAccount_Click(sender As Object, e As RoutedEventArgs) Handles ButtonAccount.Click
		Dim AccountWindow As New Window With {.Title = "Account", .Content = New AccountDetails, .Owner = Me, .Width = 800, .Height = 450, .WindowStartupLocation = WindowStartupLocation.CenterOwner}
		AccountWindow.ShowDialog()
	End Sub

	Private Async Sub ButtonCheckForUpdates_Click(sender As Object, e As RoutedEventArgs) Handles ButtonCheckForUpdates.Click
		Await CheckForUpdates(True)
	End Sub

	''' <summary>
	''' Opens DialogCheckForUpdates when the latest version is newer than this program's. At start a
	''' version the user chose to skip opens nothing; from the button it opens with "Skip" ticked.
	''' </summary>
	Private Async Function CheckForUpdates(FromButton As Boolean) As Task
		Dim Latest As VersionInfo = Await Task.Run(Function() API.GetLatestVersionInfo())
		Dim LatestVersion As Version = Nothing
		If Version.TryParse(Latest.Version_Number, LatestVersion) AndAlso LatestVersion > My.Application.Info.Version AndAlso (FromButton OrElse Latest.Version_Number <> Controller.Preferences.AutoUpdateSkipVersion) Then
			Dim Dialog As New DialogCheckForUpdates(Latest) With {.Owner = Me}
			Dialog.ShowDialog()
		ElseIf FromButton Then
			MessageBox.Show("No newer version was found. Installed version: " & My.Application.Info.Version.ToString, "Check For Updates")
		End If
	End Function

	Private Sub ButtonAbout_Click(sender As Object, e As RoutedEventArgs) Handles ButtonAbout.Click
		Dim About As New DialogAboutScreen With {.Owner = Me}
		About.ShowDialog()
	End Sub

	''' <summary>
	''' Lists the news, the newest first. Items after Preferences.PreviousNewsMessageID are marked new and
	''' open the list; the newest is then kept as seen.
	''' </summary>
	Private Async Function LoadNews() As Task
		Dim News As List(Of NewsObject) = Await Task.Run(Function() API.GetNewsArticles())
		Dim LastSeen As Integer = Controller.Preferences.PreviousNewsMessageID
		StackPanelNews.Children.Clear()
		For Each Item In News.OrderByDescending(Function(N) N.Created_At)
			Dim Text As New TextBlock With {.TextWrapping = TextWrapping.Wrap, .Margin = New Thickness(0, 4, 0, 4)}
			Text.Inlines.Add(New Run(If(Item.ID > LastSeen, "NEW: ", "") & Item.Title & " (" & Item.Created_At.ToString("yyyy-MM-dd") & ")") With {.FontWeight = FontWeights.Bold})
			Text.Inlines.Add(New LineBreak)
			Text.Inlines.Add(New Run(Item.Details))
			If Uri.IsWellFormedUriString(Item.Link_Address, UriKind.Absolute) AndAlso New Uri(Item.Link_Address).Scheme.StartsWith(Uri.UriSchemeHttp) Then
				Dim Link As New Hyperlink(New Run(If(String.IsNullOrWhiteSpace(Item.Link_Label), Item.Link_Address, Item.Link_Label))) With {.NavigateUri = New Uri(Item.Link_Address)}
				AddHandler Link.Click, AddressOf HyperlinkNews_Click
				Text.Inlines.Add(New LineBreak)
				Text.Inlines.Add(Link)
			End If
			StackPanelNews.Children.Add(Text)
		Next
		If News.Any(Function(N) N.ID > LastSeen) Then
			ExpanderNews.Header = "News (new)"
			ExpanderNews.IsExpanded = True
			Controller.Preferences.PreviousNewsMessageID = News.Max(Function(N) N.ID)
		End If
	End Function

	Private Sub HyperlinkNews_Click(sender As Object, e As RoutedEventArgs)
		Try
			Mouse.OverrideCursor = Cursors.AppStarting
			Process.Start(CType(sender, Hyperlink).NavigateUri.AbsoluteUri)
		Catch
		Finally
			Mouse.OverrideCursor = Nothing
		End Try
	End Sub
#End Region

#Region " Home Screen "
	''' <summary>
	''' The home screen reads the project folder's vote files, slide groups, schedules and images
	''' when made, so it is made again for each project folder.
	''' </summary>
	Private Sub ShowHomeScreen()
		ContentControlMain.Content = New PresentationMainCC
	End Sub

	''' <summary>
	''' Pending preference changes belong to the folder they were made in. The old home screen saves
	''' them only when it unloads, after the switch, so they are saved before it.
	''' </summary>
	Private Sub SaveHomeScreenPreferences()
		Dim HomeScreen As PresentationMainCC = TryCast(ContentControlMain.Content, PresentationMainCC)
		If HomeScreen IsNot Nothing AndAlso HomeScreen.PreferencesDialogContent.PreferencesChanged Then HomeScreen.PreferencesDialogContent.SavePreferences()
	End Sub

	''' <summary>
	''' Closing this window ends the program, and no Unloaded is raised once it ends, so pending
	''' preference changes are saved here.
	''' </summary>
	Private Sub Main2_Closing(sender As Object, e As ComponentModel.CancelEventArgs) Handles Me.Closing
		SaveHomeScreenPreferences()
	End Sub
#End Region

End Class
