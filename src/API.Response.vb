Imports System.Collections.Generic
''' <summary>
''' Fields missing from the JSON keep these defaults: an empty message and an empty dictionary.
''' </summary>
Public Class APIResponse
    Public StatusCode As Integer
    Public IsSuccess As Boolean
    Public Message As String = ""
    Public Data As New Dictionary(Of String, Object)
End Class
