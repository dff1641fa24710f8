Imports System.Collections.Generic
''' <summary>
''' Fields missing from the JSON keep these defaults: an empty message and an empty dictionary.
''' </summary>
Public Class APIResponse
    Public StatusCode As Integer
    Public IsSuccess As Boolean
    Public Message As String = ""
    Public Data As New Newtonsoft.Json.Linq.JObject
End Class

''' <summary>
''' The error body of a refused request: its message and, where the API gives them, the errors.
''' </summary>
Public Class ErrorResponse
    Public Message As String = ""
    Public Errors As List(Of String)

    Public Function GetValue(Name As String) As Object
        Select Case Name
            Case "Message" : Return Message
            Case "Errors" : Return Errors
        End Select
        Return Nothing
    End Function
End Class
