Imports System.Data.SQLite
Imports System.IO
Imports System.IO.Compression
Imports Microsoft.Win32
Imports MigraDoc.DocumentObjectModel
Imports MigraDoc.Rendering
Imports Newtonsoft.Json
Imports PdfSharp
Imports Application = System.Windows.Application
Imports Button = System.Windows.Controls.Button
Imports ContentControl = System.Windows.Controls.ContentControl
Imports DataObject = System.Windows.DataObject
Imports Hyperlink = System.Windows.Documents.Hyperlink
Imports KeyEventArgs = System.Windows.Input.KeyEventArgs
Imports ListBox = System.Windows.Controls.ListBox
Imports ListView = System.Windows.Controls.ListView
Imports MouseButtonEventArgs = System.Windows.Input.MouseButtonEventArgs
Imports MouseEventArgs = System.Windows.Input.MouseEventArgs
Imports Path = System.IO.Path


Partial Public Class VoteCount
    Inherits System.Windows.Window
    Implements System.Windows.Markup.IComponentConnector

    ''' <summary>
    ''' Set before LoadComponent so InitializeComponent loads the XAML only once. A second call
    ''' returns early instead of parsing the markup again and rebinding the named elements.
    ''' </summary>
    Private _contentLoaded As Boolean

    Public Sub InitializeComponent() Implements System.Windows.Markup.IComponentConnector.InitializeComponent
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = True
        Dim resourceLocater As System.Uri = New System.Uri("/PelveTec;component/votecount.xaml", System.UriKind.Relative)

        System.Windows.Application.LoadComponent(Me, resourceLocater)
    End Sub
End Class
