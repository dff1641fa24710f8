' Talks to two HTTP services through HttpClient. Older endpoints go through RequestGetSelfHost, a
' blocking GET against the SSL base address that gives an empty string on any failure.
' GetNewsArticles, SendAuthRequest and GetLatestVersionInfo parse that string with Newtonsoft and
' show exceptions in a message box. Newer calls use SendRequest, or the clients from Request and
' GetRequest, against APIURL. Token must be set before these newer calls for them to carry a
' Bearer header.
Imports System.Collections.Generic
Imports System.Data.SQLite
Imports System.Net
Imports System.Text
Imports System.Net.Http
Imports System.Windows
Public Class API
    Private OLDAPIURL As String = "http://ws.legacy-api.example/api/"
    ' The appSettings entry ApiBaseAddress (App.config), where present, replaces both addresses.
    Private OLDAPIURLSSL As String = If(System.Configuration.ConfigurationManager.AppSettings("ApiBaseAddress"), "https://ws.legacy-api.example/api/")
    Private APIURL As String = If(System.Configuration.ConfigurationManager.AppSettings("ApiBaseAddress"), "https://api.new-api.example/api/")
    Private BearerToken As String

    ''' <summary>
    ''' Blocks on .Result and keeps the body only for a success status. A failed status, a blank
    ''' body or any exception leaves the empty string.
    ''' </summary>
    Public Function RequestGetSelfHost(uri As String)
        Dim returned As String = ""

        Try
            Dim uriString As New Uri(OLDAPIURLSSL & uri)
            Dim webClient As New HttpClient

            Dim response As HttpResponseMessage = webClient.GetAsync(uriString).Result

            If response.IsSuccessStatusCode Then
                returned = response.Content.ReadAsStringAsync.Result
            End If
        Catch ex As Exception

        Finally
            ' If the first attempt gave nothing, by error or by blank body, the same GET is sent
            ' once more. Errors here are swallowed as well, so callers always get a string back.
            Try
                If String.IsNullOrWhiteSpace(returned) = True Then
                    Dim uriString As New Uri(OLDAPIURLSSL & uri)
                    Dim webClient As New HttpClient

                    Dim response As HttpResponseMessage = webClient.GetAsync(uriString).Result

                    If response.IsSuccessStatusCode Then
                        returned = response.Content.ReadAsStringAsync.Result
                    End If
                End If

            Catch ex As Exception

            End Try

        End Try
        Return returned
    End Function

    ''' <summary>
    ''' Sends any verb to APIURL plus url and reads the body whatever the status code. StatusCode,
    ''' IsSuccess and Message come from the JSON body itself, not from the HTTP response.
    ''' </summary>
    Public Async Function SendRequest(Method As System.Net.Http.HttpMethod, url As String, Optional data As String = "") As Task(Of APIResponse)
        Dim client As New System.Net.Http.HttpClient
        Dim newLink As String = APIURL & url

        client.DefaultRequestHeaders.Accept.Add(New System.Net.Http.Headers.MediaTypeWithQualityHeaderValue("application/json"))

        If String.IsNullOrWhiteSpace(BearerToken) = False Then
            client.DefaultRequestHeaders.Authorization = New System.Net.Http.Headers.AuthenticationHeaderValue("Bearer", BearerToken)
        End If

        Dim request = New HttpRequestMessage(Method, newLink)

        ' A JSON body is attached only when data is non-blank, so a plain GET passes nothing.
        If String.IsNullOrWhiteSpace(data) = False Then
            request.Content = New StringContent(data, System.Text.Encoding.UTF8, "application/json")
        End If

        Dim response As HttpResponseMessage = Await client.SendAsync(request)
        Dim rawData As String = Await response.Content.ReadAsStringAsync()

        'if the response looks like its an array, then we convert it to an object so we can at least utilise our APIReponse object.
        If rawData.StartsWith("[") Then
            rawData = "{""data"":" & rawData & "}"
        End If
        Dim returnedResponse As APIResponse = Newtonsoft.Json.JsonConvert.DeserializeObject(Of APIResponse)(rawData)

        Return returnedResponse
    End Function

    ''' <summary>
    ''' Caps the result at ten articles. With 25 returned, i runs from 1 to 10 and takes indexes 0
    ''' to 9; ten or fewer are returned as deserialized. Any exception shows a message box and
    ''' leaves the list empty.
    ''' </summary>
    Public Function GetNewsArticles(Optional NumberToReturn = 10) As List(Of NewsObject)
        Dim newsList As New List(Of NewsObject)
        Try
            Dim details As String = RequestGetSelfHost("news")

            If String.IsNullOrWhiteSpace(details) = False Then
                Dim newContact As List(Of NewsObject) = Newtonsoft.Json.JsonConvert.DeserializeObject(Of List(Of NewsObject))(details)

                If newContact.Count > 0 Then
                    If newContact.Count > 10 Then
                        For i As Integer = 1 To 10
                            newsList.Add(newContact.Item(i - 1))
                        Next
                    Else
                        newsList = newContact
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try

        Return newsList
    End Function

    ''' <summary>
    ''' Relies on GetLatestVersionInfo catching its own errors. When that returns an unfilled
    ''' VersionInfo, the result becomes Nothing rather than the empty string.
    ''' </summary>
    Public Function GetLatestVersionNumber() As String
        Dim result As String = ""

        Try
            result = GetLatestVersionInfo.Version_Number
        Catch ex As Exception
            MessageBox.Show("Error: " & ex.Message)
        End Try

        Return result
    End Function

    ''' <summary>
    ''' The user is read from a GET of "auth". A blank reply or an exception returns a new, empty
    ''' AuthUser.
    ''' </summary>
    Public Function SendAuthRequest(Email As String, Password As String) As AuthUser
        Dim result As New AuthUser

        Try
            Dim contacts As String = RequestGetSelfHost("auth")

            If String.IsNullOrWhiteSpace(contacts) = False Then
                Dim newContact As AuthUser = Newtonsoft.Json.JsonConvert.DeserializeObject(Of AuthUser)(contacts)

                result = newContact
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Returns a new, unfilled VersionInfo when the reply is blank or parsing fails.
    ''' </summary>
    Public Function GetLatestVersionInfo() As VersionInfo
        Dim result As New VersionInfo

        Try
            Dim response As String = RequestGetSelfHost("versionhistory/latest")

            If String.IsNullOrWhiteSpace(response) = False Then
                Dim newVersion As VersionInfo = Newtonsoft.Json.JsonConvert.DeserializeObject(Of VersionInfo)(response)

                result = newVersion
            End If
        Catch ex As Exception
            MessageBox.Show("Error: " & ex.Message)
        End Try

        Return result
    End Function

    ''' <summary>
    ''' A client on the API's host, for the relative addresses "api/login" and the like.
    ''' </summary>
    Public Function Request() As HttpClient
        ' Resolving "/" against APIURL keeps only the scheme and host, so relative paths such as
        ' "api/login" don't repeat the api segment.
        Dim client As New HttpClient With {.BaseAddress = New Uri(New Uri(APIURL), "/")}
        client.DefaultRequestHeaders.Accept.Add(New Headers.MediaTypeWithQualityHeaderValue("application/json"))
        Return client
    End Function

    ''' <summary>
    ''' As Request, carrying the Bearer token of the signed-in user.
    ''' </summary>
    Public Function GetRequest() As HttpClient
        Dim client As HttpClient = Request()
        If String.IsNullOrWhiteSpace(BearerToken) = False Then
            client.DefaultRequestHeaders.Authorization = New Headers.AuthenticationHeaderValue("Bearer", BearerToken)
        End If
        Return client
    End Function

    ''' <summary>
    ''' Holds the token that SendRequest and GetRequest read. A new value doesn't reach clients that
    ''' GetRequest has already built.
    ''' </summary>
    Public Property Token As String
        Set(value As String)
            BearerToken = value
        End Set
        Get
            Return BearerToken
        End Get
    End Property


End Class
