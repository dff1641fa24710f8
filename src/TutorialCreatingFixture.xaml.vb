''' <summary>
''' Declares an empty class that adds no state, behaviour or handlers.
''' </summary>
Public Class TutorialCreatingFixture
End Class
