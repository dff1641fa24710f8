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

	Private Async Sub RefreshLicenceFromAPI(LicenceKey As String)
		TextBlockLicenceRefreshMessage.Visibility = Visibility.Visible
		Dim Response As LoginResponse = Await Controller.Auth.RefreshFromAPI(LicenceKey)
		RefreshLicenceDetails()
		TextBlockLicenceRefreshMessage.Visibility = Visibility.Collapsed
	End Sub

End Class
