' Animates a canvas's width as soon as the window is built, using a timed DoubleAnimation.
Imports System.Windows
Imports System.Windows.Media.Animation
Imports System.Windows.Threading

Public Class AnimationTest
    Public Sub New()

        InitializeComponent()


        ' These arguments give 250 ms, from 500 to 50, so the canvas shrinks.
        AnimateControl(CanvasAnimate, WidthProperty, 250, 500, 50)
    End Sub


    Private Sub AnimateControl(ControltoAnimate As Object, ControlProperty As System.Windows.DependencyProperty, Milliseconds As Integer, FromValue As Integer, ToValue As Integer)
        Dim Col As New DoubleAnimation
        Col.From = FromValue
        Col.To = ToValue
        Col.Duration = New Duration(TimeSpan.FromMilliseconds(Milliseconds))
        ControltoAnimate.BeginAnimation(ControlProperty, Col)

    End Sub

End Class
