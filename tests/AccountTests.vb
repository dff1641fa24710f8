Imports System.Configuration
Imports System.Net
Imports Newtonsoft.Json

''' <summary>
''' Sign-in, licence refresh, news and the latest version against the stand-in server (stubs/ApiStub).
''' </summary>
Public Class AccountTests
    Implements IClassFixture(Of ApiStubServer)

    <Fact>
    Public Sub SignInIsRefusedWithTheServersMessage()
        Dim Response As PelveTec.LoginResponse = New PelveTec.AuthController().Login("someone@example.org", "secret").Result

        Assert.False(Response.IsSuccess)
        Assert.Equal(401, Response.StatusCode)
        Assert.Equal(ApiStub.ApiStub.RefusedMessage, Response.Message)
        Assert.Equal({"Unauthenticated."}, Response.Errors)
        Assert.Null(PelveTec.AuthController.LoggedInUser)
        Assert.False(PelveTec.AuthController.IsLicenced)
    End Sub

    <Fact>
    Public Sub LicenceRefreshIsRefused()
        Dim Response As PelveTec.LoginResponse = New PelveTec.AuthController().RefreshFromAPI(True).Result

        ' The refusal is recorded before the stored user is removed; that step names MessageBox, so without
        ' WPF (Mono) it fails there and the server's message gives way to the load error.
        Assert.False(Response.IsSuccess)
        Assert.Equal(401, Response.StatusCode)
        Assert.False(PelveTec.AuthController.IsLicenced)
    End Sub

    ''' <summary>
    ''' The start window's news and update check read these bodies into NewsObject and VersionInfo; a page the
    ''' server refuses gives an empty text, which they take as nothing to show.
    ''' </summary>
    <Fact>
    Public Sub NewsAndLatestVersionAreReadFromTheServer()
        Dim API As New PelveTec.API
        Dim News = JsonConvert.DeserializeObject(Of List(Of PelveTec.NewsObject))(API.RequestGetSelfHost("news"))
        Dim Latest = JsonConvert.DeserializeObject(Of PelveTec.VersionInfo)(API.RequestGetSelfHost("versionhistory/latest"))

        Assert.Equal("Read more", News.Single(Function(N) N.ID = 3).Link_Label)
        Assert.Equal("1.10.0.0", Latest.Version_Number)
        Assert.Equal(New Date(2026, 6, 20), Latest.Release_Date)
        Assert.Equal("", API.RequestGetSelfHost("no-such-page"))
    End Sub
End Class

''' <summary>
''' Starts the stand-in server on the port of the ApiBaseAddress setting, which tests/App.config points at
''' 127.0.0.1.
''' </summary>
Public Class ApiStubServer
    Implements IDisposable

    Private ReadOnly Stub As HttpListener = ApiStub.ApiStub.Start(New Uri(ConfigurationManager.AppSettings("ApiBaseAddress")).Port, AppDomain.CurrentDomain.BaseDirectory)

    Public Sub Dispose() Implements IDisposable.Dispose
        Stub.Close()
    End Sub
End Class
