''' <summary>
''' Has no members, so it defines no behavior, data or handlers of its own.
''' </summary>
Public Class TutorialScheduling

End Class
