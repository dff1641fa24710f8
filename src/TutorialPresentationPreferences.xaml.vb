''' <summary>
''' Contains no code, so nothing here runs, stores data or handles events.
''' </summary>
Public Class TutorialPresentationPreferences

End Class
