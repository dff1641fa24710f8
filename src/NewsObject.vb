''' <summary>
''' Holds one news item as deserialized from the "news" list.
''' </summary>
Public Class NewsObject
    Public ID As Integer
    Public Title As String
    Public Details As String
    Public Link_Address As String
    Public Link_Label As String

    Public Created_At As DateTime
    Public Updated_At As DateTime
End Class
