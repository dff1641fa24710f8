Imports System.Data.SQLite
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Markup
Imports Newtonsoft.Json

Partial Public Class VoteCountMultiViewbox
    Inherits Window
    Implements IComponentConnector

End Class
