''' <summary>
''' Empty class body that declares no members and keeps no state of its own.
''' </summary>
Public Class TutorialPresenterControls

End Class
