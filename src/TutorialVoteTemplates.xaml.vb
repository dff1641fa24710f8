''' <summary>
''' Contains an empty body that declares no fields, methods or event handlers at all.
''' </summary>
Public Class TutorialVoteTemplates

End Class
