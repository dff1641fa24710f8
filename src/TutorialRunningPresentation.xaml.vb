''' <summary>
''' Declares nothing in its body, so it adds no fields or methods here.
''' </summary>
Public Class TutorialRunningPresentation

End Class
