''' <summary>
''' Declares an empty class; it contributes no members or logic here.
''' </summary>
Public Class TutorialBackups
End Class
