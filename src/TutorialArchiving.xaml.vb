''' <summary>
''' Declares an empty class that adds no state, behaviour or handlers.
''' </summary>
Public Class TutorialArchiving
End Class
