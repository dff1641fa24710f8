Imports System.IO
Imports System.Windows.Media.Animation

''' <summary>
''' The services every window and class shares. A New Controller is cheap: the preferences, the two
''' databases and the account controller are Shared and made on first use, one instance for the
''' whole program, so a change made through one Controller is seen through every other.
''' </summary>
Public Class Controller
    Private Shared SharedPreferences As Preferences
    Private Shared SharedDatabaseCustomSlides As DatabaseControllerCustomSlides
    Private Shared SharedDatabaseSchedule As DatabaseControllerSchedule
    Private Shared SharedAuth As AuthController
    ''' <summary>
    ''' Keyed by "Global" or a vote file name; filled by LoadVoteTemplates.
    ''' </summary>
    Dim VoteTemplates As New Dictionary(Of String, List(Of Double))

    ''' <summary>
    ''' The names of the sample vote files that demo mode presents in place of the project's own.
    ''' </summary>
    Private Shared ReadOnly DemoVoteFileNames As String() = {"Sample Club", "Sample Club with Multiple Vote Cards", "Sample League"}

    Public ReadOnly Property Preferences As Preferences
        Get
            If SharedPreferences Is Nothing Then SharedPreferences = New Preferences
            Return SharedPreferences
        End Get
    End Property

    Public ReadOnly Property DatabaseCustomSlides As DatabaseControllerCustomSlides
        Get
            If SharedDatabaseCustomSlides Is Nothing Then SharedDatabaseCustomSlides = New DatabaseControllerCustomSlides
            Return SharedDatabaseCustomSlides
        End Get
    End Property

    Public ReadOnly Property DatabaseSchedule As DatabaseControllerSchedule
        Get
            If SharedDatabaseSchedule Is Nothing Then SharedDatabaseSchedule = New DatabaseControllerSchedule
            Return SharedDatabaseSchedule
        End Get
    End Property

    Public Shared ReadOnly Property Auth As AuthController
        Get
            If SharedAuth Is Nothing Then SharedAuth = New AuthController
            Return SharedAuth
        End Get
    End Property

#Region " Log "
    ''' <summary>
    ''' Appends a dated line to %APPDATA%\PelveTec\log.txt. It reads no preference, since Preferences
    ''' itself logs through it, and a log that can't be written is left unwritten.
    ''' </summary>
    Public Sub LogEvent(Source As String, Message As String)
        Try
            Dim LogFolder As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\PelveTec"
            Directory.CreateDirectory(LogFolder)
            File.AppendAllText(LogFolder & "\log.txt", Date.Now.ToString("yyyy-MM-dd HH:mm:ss") & " | " & Source & " | " & Message & Environment.NewLine)
        Catch
        End Try
    End Sub

    Public Sub LogEvent(Source As String, ex As Exception)
        LogEvent(Source, ex.ToString)
    End Sub
#End Region

#Region " Files "
    ''' <summary>
    ''' Reads the Key=Value lines of a .config file. The value is the text after the first "=", so
    ''' "ProjectFolder=C:\Club" gives ProjectFolder -> "C:\Club". Lines without "=" are skipped and a
    ''' repeated key keeps its last value.
    ''' </summary>
    Public Function ConvertPreferenceFile(FilePath As String) As Dictionary(Of String, Object)
        Dim Values As New Dictionary(Of String, Object)
        For Each Line As String In File.ReadAllLines(FilePath)
            Dim Split As Integer = Line.IndexOf("=")
            If Split > 0 Then
                Values(Line.Substring(0, Split).Trim) = Line.Substring(Split + 1).Trim
            End If
        Next
        Return Values
    End Function

    ''' <summary>
    ''' True for a name Windows accepts as a file or folder name: not blank and without any of
    ''' &lt; &gt; : " / \ | ? * or control characters.
    ''' </summary>
    Public Function IsValidFileName(Name As String) As Boolean
        If String.IsNullOrWhiteSpace(Name) Then Return False
        For Each Character As Char In Name
            If Character < " "c Or "<>:""/\|?*".Contains(Character) Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' The vote file names, without ".csv", in the project's Votes folder; player files (name &amp;
    ''' PlayerTeamsFileAddition) are left out. In demo mode the sample files are listed instead.
    ''' </summary>
    Public Function VoteFileList() As List(Of String)
        Dim FileList As New List(Of String)
        If IsDemoMode() Then
            FileList.AddRange(DemoVoteFileNames)
        ElseIf Directory.Exists(Preferences.ProjectFolderVotes) Then
            For Each VoteFile As String In Directory.GetFiles(Preferences.ProjectFolderVotes, "*.csv")
                Dim Name As String = Path.GetFileNameWithoutExtension(VoteFile)
                If Not Name.EndsWith(Preferences.PlayerTeamsFileAddition) Then FileList.Add(Name)
            Next
            FileList.Sort()
        End If
        Return FileList
    End Function

    ''' <summary>
    ''' The texts of a sample vote file under the keys "VoteFileText" and "PlayerFileText"; a name
    ''' that isn't a sample gives two empty texts.
    ''' </summary>
    Public Function GetDemoVoteFileText(Name As String) As Dictionary(Of String, String)
        Dim Texts As New Dictionary(Of String, String) From {{"VoteFileText", ""}, {"PlayerFileText", ""}}
        Select Case Name
            Case "Sample Club with Multiple Vote Cards"
                Texts("VoteFileText") = My.Resources.VoteSampleClubMultipleVoteCards
            Case "Sample Club"
                Texts("VoteFileText") = My.Resources.VoteSampleClub
            Case "Sample League"
                Texts("VoteFileText") = My.Resources.VoteSampleLeague
                Texts("PlayerFileText") = My.Resources.VoteSampleLeaguePlayers
        End Select
        Return Texts
    End Function
#End Region

#Region " Vote Templates "
    ''' <summary>
    ''' Templates live in Config\VoteTemplates.config as "Key=value,value,...", one line per key.
    ''' </summary>
    Private ReadOnly Property VoteTemplatesFile As String
        Get
            Return Preferences.ProjectFolderConfig & "VoteTemplates.config"
        End Get
    End Property

    Public Sub LoadVoteTemplates()
        VoteTemplates.Clear()
        If File.Exists(VoteTemplatesFile) Then
            For Each Item In ConvertPreferenceFile(VoteTemplatesFile)
                Dim Values As New List(Of Double)
                For Each Value As String In CStr(Item.Value).Split(","c)
                    Dim Number As Double
                    If Double.TryParse(Value, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, Number) Then Values.Add(Number)
                Next
                VoteTemplates(Item.Key) = Values
            Next
        End If
    End Sub

    Public Sub SaveVoteTemplates()
        Dim Lines As New List(Of String)
        For Each Item In VoteTemplates
            Lines.Add(Item.Key & "=" & String.Join(",", Item.Value.Select(Function(Value) Value.ToString(Globalization.CultureInfo.InvariantCulture))))
        Next
        Directory.CreateDirectory(Preferences.ProjectFolderConfig)
        File.WriteAllLines(VoteTemplatesFile, Lines)
    End Sub

    Public Function GetVoteTemplates() As Dictionary(Of String, List(Of Double))
        Return VoteTemplates
    End Function

    Public Sub UpdateVoteTemplates(Key As String, Values As List(Of Double))
        VoteTemplates(Key) = Values
    End Sub
#End Region

#Region " Licence "
    ''' <summary>
    ''' Demo mode is exactly the state without a valid licence, from the account or offline.
    ''' </summary>
    Public Function IsDemoMode() As Boolean
        Return Not AuthController.IsLicenced
    End Function

    Public Function IsTrialLicence() As Boolean
        Return Auth.TrialLicence IsNot Nothing AndAlso CBool(Auth.TrialLicence)
    End Function

    ''' <summary>
    ''' Offline licence serials are encrypted with the maker's key, which this project doesn't hold,
    ''' so no serial can be decrypted: the licence check treats it as unreadable.
    ''' </summary>
    Public Function Decrypt(Text As String) As String
        Throw New Security.Cryptography.CryptographicException("The licence key to decrypt this serial is not held by this build.")
    End Function
#End Region

#Region " Presentation "
    Public Function GetThemeColourStart() As Color
        Return ColorConverter.ConvertFromString(Preferences.ThemeColour1)
    End Function

    Public Function GetThemeColourEnd() As Color
        Return ColorConverter.ConvertFromString(Preferences.ThemeColour2)
    End Function

    ''' <summary>
    ''' Decodes the image at Size pixels wide into memory, so the file is not kept locked.
    ''' </summary>
    Public Function LoadImageIntoCache(ImagePath As String, Size As Integer) As BitmapImage
        Dim Image As New BitmapImage
        Image.BeginInit()
        Image.CacheOption = BitmapCacheOption.OnLoad
        Image.DecodePixelWidth = Size
        Image.UriSource = New Uri(ImagePath, UriKind.RelativeOrAbsolute)
        Image.EndInit()
        Image.Freeze()
        Return Image
    End Function

    Public Sub AnimateControl(ControltoAnimate As UIElement, ControlProperty As DependencyProperty, Milliseconds As Integer, FromValue As Double, ToValue As Double)
        Dim MyAnimation As New DoubleAnimation
        MyAnimation.From = FromValue
        MyAnimation.To = ToValue
        MyAnimation.Duration = New Duration(TimeSpan.FromMilliseconds(Milliseconds))
        ControltoAnimate.BeginAnimation(ControlProperty, MyAnimation)
    End Sub
#End Region

End Class
