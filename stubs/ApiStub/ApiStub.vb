' ApiStub: a stand-in for the maker's web API, listening on 127.0.0.1 only. It always refuses sign-in and
' licence refresh (401 with the error body the program's ErrorResponse reads) and serves the news and the
' version history from news.json and versionhistory.json beside it, newest first; the latest version is
' the highest version number among them. Start: dotnet run --project stubs/ApiStub -f net10.0 [port]
Imports System.Net
Imports System.Text
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Public Module ApiStub
    Public Const RefusedMessage As String = "Sign-in and licence refresh are not available from this stand-in server."

    Public Sub Main(args As String())
        Dim Port As Integer = If(args.Length > 0, CInt(args(0)), 5080)
        Start(Port, AppDomain.CurrentDomain.BaseDirectory)
        Console.WriteLine("ApiStub listening on http://127.0.0.1:" & Port & "/api/ (Ctrl+C stops it)")
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub

    ''' <summary>
    ''' Starts answering on http://127.0.0.1:Port/ from a background thread, with the data files of DataFolder.
    ''' </summary>
    Public Function Start(Port As Integer, DataFolder As String) As HttpListener
        Dim Listener As New HttpListener
        Listener.Prefixes.Add("http://127.0.0.1:" & Port & "/")
        Listener.Start()
        Dim Server As New Threading.Thread(Sub() Serve(Listener, DataFolder)) With {.IsBackground = True}
        Server.Start()
        Return Listener
    End Function

    Private Sub Serve(Listener As HttpListener, DataFolder As String)
        While Listener.IsListening
            Dim Context As HttpListenerContext
            Try
                Context = Listener.GetContext()
            Catch
                Return
            End Try
            Dim Status As Integer = 200
            Dim Body As String
            Try
                Select Case Context.Request.Url.AbsolutePath.TrimEnd("/"c).ToLowerInvariant()
                    Case "/api/login", "/api/refresh"
                        Status = 401
                        Body = JsonConvert.SerializeObject(New With {.Message = RefusedMessage, .Errors = {"Unauthenticated."}})
                    Case "/api/news"
                        Body = Newest(DataFolder, "news.json", "News", "Created_At").ToString()
                    Case "/api/versionhistory"
                        Body = Newest(DataFolder, "versionhistory.json", "Versions", "Release_Date").ToString()
                    Case "/api/versionhistory/latest"
                        Dim Versions As JArray = Newest(DataFolder, "versionhistory.json", "Versions", "Release_Date")
                        Body = Versions.OrderByDescending(Function(V) Version.Parse(V.Value(Of String)("Version_Number"))).First().ToString()
                    Case Else
                        Status = 404
                        Body = JsonConvert.SerializeObject(New With {.Message = "Not found."})
                End Select
            Catch ex As Exception
                Status = 500
                Body = JsonConvert.SerializeObject(New With {.Message = ex.Message})
            End Try
            Try
                Dim Bytes As Byte() = Encoding.UTF8.GetBytes(Body)
                Context.Response.StatusCode = Status
                Context.Response.ContentType = "application/json"
                Context.Response.ContentLength64 = Bytes.Length
                Context.Response.OutputStream.Write(Bytes, 0, Bytes.Length)
                Context.Response.Close()
            Catch
                ' The listener has answered this request itself (a POST without a length gets 411).
            End Try
        End While
    End Sub

    ''' <summary>
    ''' The list ListName of the data file FileName, ordered by DateField, the newest first.
    ''' </summary>
    Private Function Newest(DataFolder As String, FileName As String, ListName As String, DateField As String) As JArray
        Dim Data As JObject = JObject.Parse(IO.File.ReadAllText(IO.Path.Combine(DataFolder, FileName)))
        Return New JArray(Data(ListName).OrderByDescending(Function(Item) Item.Value(Of DateTime)(DateField)))
    End Function
End Module
