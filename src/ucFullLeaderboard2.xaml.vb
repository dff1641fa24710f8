Imports System.Windows.Controls.Primitives
Imports Newtonsoft.Json.Linq
Imports System.Windows
Imports System.Windows.Controls

Partial Public Class FullLeaderboard2
    Inherits System.Windows.Controls.UserControl


End Class
