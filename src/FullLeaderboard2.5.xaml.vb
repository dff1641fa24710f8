Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Threading

Partial Public Class FullLeaderboard2
    Inherits UserControl


End Class
