''' <summary>
''' Declares no members, so it adds no logic or state of its own.
''' </summary>
Public Class TutorialKeyControls

End Class
