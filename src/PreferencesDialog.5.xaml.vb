Imports System.Windows
Imports System.Windows.Controls

Partial Public Class PreferencesDialog
    Inherits UserControl


End Class
