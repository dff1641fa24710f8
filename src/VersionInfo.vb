''' <summary>
''' Holds one release's details from versionhistory/latest; GetLatestVersionNumber reads its
''' Version_Number.
''' </summary>
Public Class VersionInfo
    Public ID As Integer
    Public Version_Number As String
    Public Release_Notes As String
    Public Important_Notes As String
    Public Custom_Download_Link As String
    Public Release_Date As Date

    Public Created_At As DateTime
    Public Updated_At As DateTime
End Class
