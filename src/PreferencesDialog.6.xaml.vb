Partial Public Class PreferencesDialog
    Inherits System.Windows.Controls.UserControl

    ''' <summary>
    ''' Set before LoadComponent so the markup is loaded at most once per instance; later calls to
    ''' InitializeComponent return without touching the tree, and nothing resets it.
    ''' </summary>
    Private _contentLoaded As Boolean

    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub InitializeComponent()
        If _contentLoaded Then
        Else
            _contentLoaded = True
            Dim resourceLocater As New System.Uri("/PelveTec;component/preferencesdialog.xaml", System.UriKind.Relative)
            System.Windows.Application.LoadComponent(Me, resourceLocater)
        End If
    End Sub

End Class
