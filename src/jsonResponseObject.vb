' Plain shapes for JSON bodies: a message with keyed data, and a list of organizations.
Imports System.Collections.Generic
Public Class jsonResponseObject
    Public message As String = ""
    Public data As New Dictionary(Of String, Object)
End Class
Public Class jsonObject
    Public organizations As New List(Of Dictionary(Of String, Object))
End Class
