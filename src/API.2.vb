''' <summary>
''' Declares the API class with no members of its own; Main2 keeps one instance for its news and
''' version lookups.
''' </summary>
Public Class API

End Class
