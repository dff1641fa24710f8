''' <summary>
''' Has an empty body, with no fields, methods or event handlers declared here.
''' </summary>
Public Class TutorialManageVoteFiles

End Class
