' Shows the splash image at startup and exposes the running assembly's details through Info.
Imports System.Windows

Class Application
    Public splash As New SplashScreen("img\splash_screen.jpg")

    Private Sub Application_Startup(sender As Object, e As StartupEventArgs) Handles Me.Startup
        ' Closes itself once the app has loaded and stays on top until then.
        splash.Show(True, True)

    End Sub

    Friend ReadOnly Property Info As Microsoft.VisualBasic.ApplicationServices.AssemblyInfo
        <DebuggerHidden>
        Get
            Return New Microsoft.VisualBasic.ApplicationServices.AssemblyInfo(System.Reflection.Assembly.GetExecutingAssembly())
        End Get
    End Property

End Class
