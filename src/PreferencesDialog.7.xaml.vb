Option Strict On
Option Explicit On
Option Infer Off
Imports Newtonsoft.Json
Imports System.Data.SQLite
Imports Microsoft.Win32

Partial Public Class PreferencesDialog
    Inherits System.Windows.Controls.UserControl

End Class
