''' <summary>
''' Declares an empty class with no fields, methods or event handlers.
''' </summary>
Public Class TutorialGettingStarted
End Class
