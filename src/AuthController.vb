' Handles sign-in, session restore and licensing for the desktop application. Login and
' RefreshFromAPI call the web API and turn the returned data into an AuthUser. That user is kept
' in Shared fields, so every instance sees one session, and is saved to the current user's
' registry as a Base64 binary blob. RefreshFromRegistry reloads that blob at startup and reuses
' its token. Online licensing comes from the user's organisations through
' CheckIfActiveSubscription, while ValidateOfflineLicence decodes a serial passed in or read from
' the registry and checks it against the clock. Both paths set the Shared IsLicenced flag.
Imports Microsoft.Win32
Imports Newtonsoft.Json
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.Runtime.Serialization
Imports System.Security.AccessControl
Imports System.Windows

Public Class AuthController
    ''' <summary>
    ''' Per-instance API client; its Token is set after each login, refresh or registry restore so
    ''' later requests carry the user's token.
    ''' </summary>
    Dim API As New API
    ''' <summary>
    ''' Shared across instances; supplies the LastOpenedDate preference and the Decrypt step used on
    ''' offline licence codes.
    ''' </summary>
    Shared Controller As New Controller

    ''' <summary>
    ''' These backing fields are Shared, so session and licence state are common to all
    ''' AuthController instances; Trial is the only per-instance state.
    ''' </summary>
    Private Shared CurrentUser As AuthUser
    Private Shared CurrentOfflineLicence As OfflineLicence
    Private Shared HasCurrentLicence As Boolean
    Private Trial As String

#Region " Main "
    ''' <summary>
    ''' Posts the credentials, and on success stores the user in shared state, the registry and the
    ''' API token, in that order. Failures and exceptions are reported through the returned
    ''' LoginResponse rather than thrown.
    ''' </summary>
    Public Async Function Login(EmailAddress As String, Password As String) As Task(Of LoginResponse)
        Dim response As New LoginResponse

        Try
            Dim uri As String = "api/login"
            ' Credentials go as a form-encoded body under the keys "email" and "pwd".
            Dim fcontent As New FormUrlEncodedContent(New Dictionary(Of String, String) From {{"email", EmailAddress}, {"pwd", Password}})
            Dim req = Await API.Request().PostAsync(uri, fcontent)

            If req.IsSuccessStatusCode Then
                Dim resp = Await req.Content.ReadAsStringAsync
                Dim model As ApiResponse = JsonConvert.DeserializeObject(resp, GetType(ApiResponse))

                If Not model Is Nothing Then
                    CurrentUser = model.Data.ToObject(Of AuthUser)
                    ' Orgs are sorted by Name with String.CompareTo before the user is published,
                    ' so callers see them alphabetically.
                    CurrentUser.Orgs.Sort(Function(x, y) x.Name.CompareTo(y.Name))
                    LoggedInUser = CurrentUser

                    response.NewUser = CurrentUser

                    'Save to registry
                    UpdateRegistry(CurrentUser)

                    'Save Token
                    API.Token = CurrentUser.Token
                End If
            Else
                ' Only a 401 is recorded in StatusCode; other failures keep StatusCode 0 but still
                ' have their body parsed for Message and Errors.
                If req.StatusCode = 401 Then
                    response.IsSuccess = False
                    response.StatusCode = 401
                End If

                'Display any errors
                If Not req.Content Is Nothing Then
                    Dim resp = Await req.Content.ReadAsStringAsync
                    Dim err_obj As ErrorResponse = JsonConvert.DeserializeObject(resp, GetType(ErrorResponse))

                    If Not err_obj Is Nothing Then
                        response.Message = err_obj.GetValue("Message")

                        If err_obj.Errors IsNot Nothing Then
                            response.Errors = err_obj.GetValue("Errors")
                        End If
                    End If

                End If

            End If

        Catch msg As Exception
            ' Network or parse exceptions become a Message on the response, so the caller never
            ' sees them thrown.
            response.IsSuccess = False
            response.Message = msg.Message
        End Try

        Return response
    End Function

    ''' <summary>
    ''' Clears the stored User and LastVerifyDate values and then the shared user; the offline
    ''' Serial is left in place. With no Await, it completes synchronously and returns True on every
    ''' path, showing any error in a message box.
    ''' </summary>
    Public Async Function Logout() As Task(Of Boolean)
        Try
            RemoveUserFromRegistry()
            CurrentUser = Nothing
            LoggedInUser = Nothing


            Return True

        Catch msg As Exception
            MessageBox.Show(msg.Message)
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Re-fetches the user with the current token and refreshes shared state, the licence flag, the
    ''' registry and the token. On a 401 it forgets the stored user. DisplayError decides whether a
    ''' failed response's body is read for a message.
    ''' </summary>
    Public Async Function RefreshFromAPI(DisplayError As Boolean) As Task(Of LoginResponse)
        Dim response As New LoginResponse

        Try
            Dim uri As String = "api/refresh"
            Dim req = Await API.GetRequest().PostAsync(uri, Nothing)

            If req.IsSuccessStatusCode Then
                Dim resp = Await req.Content.ReadAsStringAsync
                Dim model As ApiResponse = JsonConvert.DeserializeObject(resp, GetType(ApiResponse))

                If Not model Is Nothing Then
                    ' A response without Data clears the session instead of replacing it.
                    If model.Data Is Nothing Then
                        LoggedInUser = Nothing
                    Else
                        ' LoggedInUser must be set before the subscription check, because that
                        ' check iterates LoggedInUser.Orgs.
                        CurrentUser = model.Data.ToObject(Of AuthUser)
                        CurrentUser.Orgs.Sort(Function(x, y) x.Name.CompareTo(y.Name))
                        LoggedInUser = CurrentUser
                    End If

                    'Check if Active Licence
                    CheckIfActiveSubscription()

                    response.NewUser = CurrentUser

                    'Update Registry
                    UpdateRegistry(CurrentUser)

                    'Save Token
                    API.Token = CurrentUser.Token
                End If

                'Display any errors
                If Not req.Content Is Nothing Then
                    Dim err_resp = Await req.Content.ReadAsStringAsync
                    Dim err_obj As ErrorResponse = JsonConvert.DeserializeObject(err_resp, GetType(ErrorResponse))

                    If Not err_obj Is Nothing Then
                        ' Even on success the body is parsed again as ErrorResponse, so any
                        ' Message and Errors it carries are copied along with the status.
                        response.StatusCode = req.StatusCode
                        response.Message = err_obj.GetValue("Message")
                        response.Errors = err_obj.Errors
                    End If

                End If

            Else
                ' A 401 means the token was rejected; removing the stored user makes the next
                ' RefreshFromRegistry start logged out.
                If req.StatusCode = 401 Then
                    response.IsSuccess = False
                    response.StatusCode = 401

                    'Remove user from Registry
                    RemoveUserFromRegistry()

                End If

                'Display API Errors
                If DisplayError Then
                    ' The failure body is read only when the caller asked for errors to be
                    ' displayed.
                    Dim resp = Await req.Content.ReadAsStringAsync
                    Dim err_obj As ErrorResponse = JsonConvert.DeserializeObject(resp, GetType(ErrorResponse))

                    If Not err_obj Is Nothing Then
                        response.Message = err_obj.GetValue("Message")
                    End If
                End If

            End If

        Catch msg As Exception
            response.IsSuccess = False
            response.Message = msg.Message
        End Try

        Return response
    End Function

    ''' <summary>
    ''' Restores the session from the registry blob without contacting the API, then sets the token
    ''' and recomputes IsLicenced from the stored orgs.
    ''' </summary>
    Public Sub RefreshFromRegistry()

        Try
            ' State is reset first, so a missing, blank or unreadable stored user leaves the
            ' application logged out and unlicensed.
            IsLicenced = False
            LoggedInUser = Nothing
            Dim RegisterUser As String = ""
            Dim reg As RegistryKey

            ' The subkey's existence is checked before opening it, because OpenSubKey returns
            ' Nothing for a missing key.
            If My.Computer.Registry.CurrentUser.OpenSubKey("SOFTWARE", RegistryKeyPermissionCheck.ReadSubTree).GetSubKeyNames.Contains("PelveTec") = True Then
                reg = My.Computer.Registry.CurrentUser.OpenSubKey("SOFTWARE\PelveTec", RegistryKeyPermissionCheck.ReadSubTree)
                RegisterUser = reg.GetValue("User")
                reg.Close()
            End If

            If Not String.IsNullOrWhiteSpace(RegisterUser) Then
                Dim U As AuthUser = DeserializeAuthUser(RegisterUser)
                ' Both Token and FirstName must be non-blank; And evaluates both sides.
                If Not String.IsNullOrWhiteSpace(U.Token) And Not String.IsNullOrWhiteSpace(U.FirstName) Then
                    LoggedInUser = U
                    API.Token = LoggedInUser.Token

                    'Check if Active Licence
                    CheckIfActiveSubscription()
                End If
            End If

        Catch msg As Exception
            MessageBox.Show("Error: " & msg.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Sets IsLicenced if any org is "active" or "overdue" and at most 14 days past expiry; later
    ''' orgs never clear an earlier match.
    ''' </summary>
    Private Sub CheckIfActiveSubscription()
        IsLicenced = False

        'Loop orgs and check expiry date
        For Each O In LoggedInUser.Orgs
            ' Example: an active org that expired 10 days ago gives DaysUntilExpiry -10, which is
            ' at least -14, so it still licenses; at 15 days past (-15) it does not.
            If (O.SubscriptionStatus = "active" Or O.SubscriptionStatus = "overdue") And O.DaysUntilExpiry >= -14 Then
                IsLicenced = True
            End If
        Next
    End Sub

    ''' <summary>
    ''' Deletes only the User and LastVerifyDate values, checking each exists first so DeleteValue
    ''' does not throw on a missing name.
    ''' </summary>
    Private Sub RemoveUserFromRegistry()

        Try
            Dim SA As New RegistrySecurity
            Dim reg As RegistryKey

            If My.Computer.Registry.CurrentUser.OpenSubKey("SOFTWARE", RegistryKeyPermissionCheck.ReadSubTree).GetSubKeyNames.Contains("PelveTec") = True Then
                reg = Registry.CurrentUser.OpenSubKey("SOFTWARE\PelveTec", RegistryKeyPermissionCheck.ReadWriteSubTree)
                If reg.GetValueNames.Contains("User") Then reg.DeleteValue("User")
                If reg.GetValueNames.Contains("LastVerifyDate") Then reg.DeleteValue("LastVerifyDate")
                reg.Close()
            End If
        Catch msg As Exception
            MessageBox.Show("Error: " & msg.Message)
        End Try

    End Sub

#End Region

#Region " Registry "
    ''' <summary>
    ''' Writes the serialized user and today's date under the current user's SOFTWARE subkey; errors
    ''' are shown, not rethrown.
    ''' </summary>
    Private Sub UpdateRegistry(NewUser As AuthUser)
        Dim RegisterUser As String

        Try
            'Serialize
            RegisterUser = SerializeAuthUser(NewUser)

            'Set Registry
            Dim SA As New RegistrySecurity
            Dim reg As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE", RegistryKeyPermissionCheck.ReadWriteSubTree)
            ' CreateSubKey makes the subkey if absent, and the key is then reopened with write
            ' access before values are set.
            reg.CreateSubKey("PelveTec")
            reg = Registry.CurrentUser.OpenSubKey("SOFTWARE\PelveTec", RegistryKeyPermissionCheck.ReadWriteSubTree)
            ' LastVerifyDate is stored as yyyy-MM-dd text.
            reg.SetValue("LastVerifyDate", Date.Today.ToString("yyyy-MM-dd"))
            reg.SetValue("User", RegisterUser)
            reg.Close()
        Catch msg As Exception
            MessageBox.Show("Error: " & msg.Message)
        End Try

    End Sub
    ''' <summary>
    ''' BinaryFormatter output turned into Base64, so the user fits in a registry string value;
    ''' DeserializeAuthUser reverses it.
    ''' </summary>
    Private Function SerializeAuthUser(User As AuthUser) As String
        'Pack Data
        Dim formatter As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
        Dim stream As New IO.MemoryStream
        formatter.Serialize(stream, User)
        Return Convert.ToBase64String(stream.ToArray)
    End Function
    ''' <summary>
    ''' Reverses SerializeAuthUser. The binder rejects any type outside AllowedTypesBinder's list,
    ''' throwing SerializationException out of Deserialize.
    ''' </summary>
    Private Function DeserializeAuthUser(SerializedAuthUser As String) As AuthUser
        'Unpack Data
        Dim formatter As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
        formatter.Binder = New AllowedTypesBinder
        Dim stream As New IO.MemoryStream(Convert.FromBase64String(SerializedAuthUser))
        Return DirectCast(formatter.Deserialize(stream), AuthUser)
    End Function
#End Region

#Region " Offline Licence "
    ''' <summary>
    ''' Returns -1 when no licence could be decoded, 0 when one decoded but failed the date checks,
    ''' and 1 when it is unexpired and the clock checks pass, which also sets IsLicenced.
    ''' </summary>
    Public Function ValidateOfflineLicence(Optional LicenceCode As String = Nothing) As Integer
        ' When a code is passed in, TodayDate stays today's date, so the import-date comparison
        ' below yields 0 and passes.
        Dim TodayDate As String = Date.Today
        Dim LicenceDetails, LicenceSerial As Dictionary(Of String, String)
        Dim ReturnType As Integer = -1

        Try
            If String.IsNullOrEmpty(LicenceCode) Then
                'Get Registry Licence Key
                Dim reg As RegistryKey
                If My.Computer.Registry.CurrentUser.OpenSubKey("SOFTWARE", RegistryKeyPermissionCheck.ReadSubTree).GetSubKeyNames.Contains("PelveTec") = True Then
                    reg = My.Computer.Registry.CurrentUser.OpenSubKey("SOFTWARE\PelveTec", RegistryKeyPermissionCheck.ReadSubTree)
                    LicenceCode = reg.GetValue("Serial")
                    ' ImportDate is read with the serial; if the value is absent, TodayDate
                    ' becomes Nothing, IsDate fails, and the result stays 0.
                    TodayDate = reg.GetValue("ImportDate")
                    reg.Close()
                End If
                ' The machine-wide key is consulted only when the current user has no serial.
                If String.IsNullOrWhiteSpace(LicenceCode) Then
                    If My.Computer.Registry.LocalMachine.OpenSubKey("SOFTWARE", RegistryKeyPermissionCheck.ReadSubTree).GetSubKeyNames.Contains("PelveTec") = True Then
                        reg = My.Computer.Registry.LocalMachine.OpenSubKey("SOFTWARE\PelveTec", RegistryKeyPermissionCheck.ReadSubTree)
                        LicenceCode = reg.GetValue("Serial")
                        TodayDate = reg.GetValue("ImportDate")
                        reg.Close()
                    End If
                End If

            End If

        Catch msg As Exception
            MessageBox.Show(msg.Message)
        End Try

        'Get Licence Details
        LicenceDetails = GetOfflineLicenceDetails(LicenceCode)
        ' Stays empty unless the code's type prefix is recognised, so the key lookups below throw
        ' and are caught.
        LicenceSerial = New Dictionary(Of String, String)

        'Set Offline Licence
        If Not String.IsNullOrEmpty(LicenceCode) Then
            Try
                'Check Serialisation type
                Dim ST As String = LicenceCode.Substring(0, 1)
                ' The first character selects the encoding; only "0" is decoded, using the
                ' remainder of the code.
                If ST = "0" Then
                    'Serialisation type 0
                    LicenceSerial = DeserializeOfflineLicenceCode(LicenceCode.Substring(1))
                Else
                    'Serialisation type unknown

                End If

                'Get details
                Dim LName As String = LicenceSerial("Name")
                ' Expiry is held as DateTime.ToBinary text; the string is converted to Long for
                ' FromBinary.
                Dim LExpiry As DateTime = DateTime.FromBinary(LicenceSerial("Expiry"))
                Dim LFormattedExpiry As Date = LExpiry.ToString("yyyy-MM-dd")
                Dim LOtherDetails As String = LicenceSerial("Other")
                ' Assigning the OfflineLicence property fills CurrentOfflineLicence; the "Other"
                ' entry becomes the licence Type.
                OfflineLicence = New OfflineLicence(LName, LFormattedExpiry, LOtherDetails, LicenceCode)
            Catch
                ' Any missing key or bad value means no offline licence.
                CurrentOfflineLicence = Nothing
            End Try
        Else
            CurrentOfflineLicence = Nothing
        End If

        ' Reached with a licence object only when decoding succeeded above.
        If CurrentOfflineLicence IsNot Nothing Then
            ReturnType = 0

            'Set if Trial Licence
            If CurrentOfflineLicence.Type.Contains("Trial") Then
                TrialLicence = True
            Else
                TrialLicence = False
            End If

            'Check Expiry date
            Dim tc As Integer = DateTime.Compare(Date.Today, Controller.Preferences.LastOpenedDate)
            Dim sc As Integer

            Try
                If IsDate(TodayDate) Then
                    ' Non-negative when today is on or after the stored import date.
                    sc = DateTime.Compare(Date.Today, TodayDate)

                    If tc >= 0 And sc >= 0 Then
                        ' Example: an expiry two days ahead gives DateDiff of -2, which is at most
                        ' 0, so the result becomes 1; an expiry yesterday gives 1 and the result
                        ' stays 0.
                        If DateDiff(DateInterval.Day, DateTime.Parse(CurrentOfflineLicence.Expiry), Date.Now) <= 0 Then
                            ReturnType = 1

                            'Set IsLicenced
                            IsLicenced = True

                        End If
                    End If
                End If
            Catch msg As Exception
                MessageBox.Show(msg.Message)
            End Try


        End If

        Return ReturnType
    End Function

    ''' <summary>
    ''' Returns Name, Expiry (yyyy-MM-dd), Serial and one more entry for a valid code, or an empty
    ''' dictionary for a missing, unknown or malformed one.
    ''' </summary>
    Private Function GetOfflineLicenceDetails(Optional LicenceCode As String = Nothing) As Dictionary(Of String, String)
        Dim d As New Dictionary(Of String, String)

        Try
            If String.IsNullOrEmpty(LicenceCode) Then
                'Get Registry Licence Key
                Dim reg As RegistryKey
                Try
                    If My.Computer.Registry.CurrentUser.OpenSubKey("SOFTWARE", RegistryKeyPermissionCheck.ReadSubTree).GetSubKeyNames.Contains("PelveTec") = True Then
                        reg = My.Computer.Registry.CurrentUser.OpenSubKey("SOFTWARE\PelveTec", RegistryKeyPermissionCheck.ReadSubTree)
                        LicenceCode = reg.GetValue("Serial")
                        reg.Close()
                    End If
                    If String.IsNullOrWhiteSpace(LicenceCode) Then
                        If My.Computer.Registry.LocalMachine.OpenSubKey("SOFTWARE", RegistryKeyPermissionCheck.ReadSubTree).GetSubKeyNames.Contains("PelveTec") = True Then
                            reg = My.Computer.Registry.LocalMachine.OpenSubKey("SOFTWARE\PelveTec", RegistryKeyPermissionCheck.ReadSubTree)
                            LicenceCode = reg.GetValue("Serial")
                            reg.Close()
                        End If
                    End If
                Catch msg As Exception
                    MessageBox.Show(msg.Message)
                End Try
            End If

            'Deserialize Licence Key
            If Not String.IsNullOrEmpty(LicenceCode) Then
                Try
                    'Check Serialisation type
                    Dim ST As String = LicenceCode.Substring(0, 1)
                    If ST = "0" Then
                        'Serialisation type 0
                        d = DeserializeOfflineLicenceCode(LicenceCode.Substring(1))
                    Else
                        'Serialisation type unknown

                    End If

                    'Add details
                    d("Expiry") = DateTime.FromBinary(d("Expiry")).ToString("yyyy-MM-dd")
                    ' Serial is added after decoding, so the decoded dictionary must hold exactly
                    ' three keys for the count check to reach 4.
                    d("Serial") = LicenceCode

                    'Check amount of data
                    If d.Count <> 4 Or String.IsNullOrEmpty(d("Name")) Or Not IsDate(d("Expiry")) Then
                        d = New Dictionary(Of String, String)
                    End If

                Catch
                    'Hide Exception
                    d = New Dictionary(Of String, String)
                End Try
            End If


        Catch msg As Exception
            MessageBox.Show("Error: " & msg.Message, "Error")
        End Try

        Return d

    End Function

    ''' <summary>
    ''' Treats the text returned by Controller.Decrypt as Base64, then deserializes it through the
    ''' same type allow-list into a string dictionary.
    ''' </summary>
    Private Function DeserializeOfflineLicenceCode(LicenceCode As String) As Dictionary(Of String, String)
        'Unpack Data
        Dim formatter As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
        formatter.Binder = New AllowedTypesBinder
        Dim stream As New IO.MemoryStream(Convert.FromBase64String(Controller.Decrypt(LicenceCode)))
        Return DirectCast(formatter.Deserialize(stream), Dictionary(Of String, String))
    End Function

    ''' <summary>
    ''' Restricts BinaryFormatter to the listed types; any other type named in the stream stops
    ''' deserialization with an exception.
    ''' </summary>
    Private Class AllowedTypesBinder
        Inherits SerializationBinder

        ''' <summary>
        ''' Includes the generic collection and comparer types that a List(Of Org) and Dictionary(Of
        ''' String, String) write into the stream.
        ''' </summary>
        Private Shared ReadOnly AllowedTypes As Type() = {GetType(AuthUser), GetType(Org), GetType(Org()), GetType(List(Of Org)),
            GetType(Dictionary(Of String, String)), GetType(KeyValuePair(Of String, String)), GetType(KeyValuePair(Of String, String)()),
            EqualityComparer(Of String).Default.GetType()}

        Public Overrides Function BindToType(assemblyName As String, typeName As String) As Type
            ' A name that cannot be resolved yields Nothing and is rejected the same way as a type
            ' not on the list.
            Dim FoundType As Type = Type.GetType(typeName & ", " & assemblyName)
            If FoundType Is Nothing OrElse Not AllowedTypes.Contains(FoundType) Then
                Throw New SerializationException("Unexpected type: " & typeName)
            End If
            Return FoundType
        End Function
    End Class

#End Region

#Region " Properties "
    ''' <summary>
    ''' Wraps the Shared CurrentUser, so setting it through any instance changes the session for
    ''' all.
    ''' </summary>
    Public Shared Property LoggedInUser() As AuthUser
        Get
            Return CurrentUser
        End Get
        Set(ByVal value As AuthUser)
            CurrentUser = value
        End Set
    End Property
    Public Shared Property OfflineLicence() As OfflineLicence
        Get
            Return CurrentOfflineLicence
        End Get
        Set(ByVal value As OfflineLicence)
            CurrentOfflineLicence = value
        End Set
    End Property
    Public Shared Property IsLicenced() As Boolean
        Get
            Return HasCurrentLicence
        End Get
        Set(ByVal value As Boolean)
            HasCurrentLicence = value
        End Set
    End Property
    ''' <summary>
    ''' Unlike the other properties, this one is per-instance and holds a String.
    ''' </summary>
    Public Property TrialLicence() As String
        Get
            Return Trial
        End Get
        Set(ByVal value As String)
            Trial = value
        End Set
    End Property
#End Region

End Class

''' <summary>
''' Result of Login and RefreshFromAPI: StatusCode defaults to 0, IsSuccess to False, and NewUser to
''' an empty AuthUser until a user is returned.
''' </summary>
Public Class LoginResponse
    Public StatusCode As Integer = New Integer()
    Public IsSuccess As Boolean = New Boolean()
    Public Message As String = ""
    Public Errors As List(Of String) = New List(Of String)

    Public NewUser As AuthUser = New AuthUser
End Class

''' <summary>
''' Serializable because BinaryFormatter stores it in the registry; it is also on
''' AllowedTypesBinder's list.
''' </summary>
<Serializable>
Public Class AuthUser
    'Firstname, Surname, Email, Orgs (ID, Name, Type), Token
    Public id As Integer = New Integer()
    Public FirstName As String = ""
    Public Surname As String = ""
    Public Email As String = ""
    Public Orgs As List(Of Org) = New List(Of Org)
    Public Token As String = ""

End Class

''' <summary>
''' Serializable because it is stored inside AuthUser.Orgs.
''' </summary>
<Serializable>
Public Class Org
    Public id As Integer = New Integer()
    Public Name As String = ""
    Public Type As String = ""
    Public Country As String = ""
    Public SubscriptionStatus As String = ""
    Public ExpiryDate As Date
    Public UserRole As String = ""

    ''' <summary>
    ''' Whole days from now to ExpiryDate, negative once it has passed; the -1000 fallback is far
    ''' below the -14 day limit used in CheckIfActiveSubscription.
    ''' </summary>
    Public ReadOnly Property DaysUntilExpiry As Integer
        Get
            If IsDate(ExpiryDate) Then
                Return DateDiff(DateInterval.Day, Now, ExpiryDate)
            Else
                Return -1000
            End If

        End Get
    End Property
End Class

Public Class OfflineLicence
    Public Serial As String
    Public Name As String
    Public Expiry As DateTime
    Public Type As String

    ''' <summary>
    ''' Parameters are in name, expiry, type, serial order, which differs from the field order.
    ''' </summary>
    Public Sub New(ByVal LicenceName As String, LicenceExpiry As DateTime, LicenceType As String, LicenceSerial As String)
        Serial = LicenceSerial
        Name = LicenceName
        Expiry = LicenceExpiry
        Type = LicenceType
    End Sub
End Class

Public Class RegistryLicence
    Public User As AuthUser
    Public MachineID As String
    Public ComputerUserID As String
End Class
