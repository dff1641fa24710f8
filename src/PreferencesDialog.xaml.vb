' Builds the preferences panel. The constructor first hooks each preference-group radio button to
' one shared Checked handler and ticks the General button. It then fills the headings and votes
' font lists and only after that calls LoadPreferences, so both lists already hold their items
' when it runs.
Partial Public Class PreferencesDialog
    Inherits System.Windows.Controls.UserControl
    Private Controller As Controller = New Controller

    Private PrefChanged As Boolean = False   ' set by all components to true when changed.
    Private CurrentSettingsLoaded As Boolean = False

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        AddHandler Me.RadioButtonPreferenceGroupGeneral.Checked, AddressOf Me.ChangePreferenceGroup
        AddHandler Me.RadioButtonPreferenceGroupColours.Checked, AddressOf Me.ChangePreferenceGroup
        AddHandler Me.RadioButtonPreferenceGroupImages.Checked, AddressOf Me.ChangePreferenceGroup
        AddHandler Me.RadioButtonPreferenceGroupFinalResults.Checked, AddressOf Me.ChangePreferenceGroup
        AddHandler Me.RadioButtonPreferenceGroupHideVoteTotals.Checked, AddressOf Me.ChangePreferenceGroup
        AddHandler Me.RadioButtonPreferenceGroupAutoRun.Checked, AddressOf Me.ChangePreferenceGroup
        AddHandler Me.RadioButtonPreferenceGroupPresentorControls.Checked, AddressOf Me.ChangePreferenceGroup
        ' The handlers are attached above, so this assignment raises Checked and
        ' ChangePreferenceGroup runs for the General group.
        Me.RadioButtonPreferenceGroupGeneral.IsChecked = True

        ' set up font comboboxes
        Dim o As New System.Drawing.Text.InstalledFontCollection
        Dim f As System.Drawing.FontFamily
        ' Only installed families whose name exactly matches an entry here are offered; if Impact
        ' is installed but Jokerman is not, only Impact appears.
        Dim SupportedFonts As New List(Of String)(New String() {"Arial", "Baskerville Old Face", "Broadway", "Calisto MT", "Cambria", "Century Gothic", "Copperplate Gothic Light", "Copperplate Gothic Bold", "Courier New", "Georgia", "Harrington", "Impact", "Jokerman", "Lucida Calligraphy", "Old English Text MT", "Papyrus", "Segoe UI Black", "Stencil", "Times New Roman", "Verdana"})
        Dim cbHeadings As Windows.Controls.ComboBoxItem
        Dim cbVotes As Windows.Controls.ComboBoxItem

        For Each f In o.Families
            If SupportedFonts.Contains(f.Name) Then
                ' Each list gets its own ComboBoxItem because one WPF element cannot sit in two
                ' item controls at once.
                cbHeadings = New Windows.Controls.ComboBoxItem
                cbVotes = New Windows.Controls.ComboBoxItem
                cbHeadings.FontFamily = New System.Windows.Media.FontFamily(f.Name)
                cbVotes.FontFamily = New System.Windows.Media.FontFamily(f.Name)
                cbHeadings.Content = f.Name
                cbVotes.Content = f.Name
                Me.ComboBoxFontHeadings.Items.Add(cbHeadings)
                Me.ComboBoxFontVotes.Items.Add(cbVotes)
            End If
        Next
        ' The font collection is released once both lists are filled.
        o.Dispose()
        LoadPreferences()
    End Sub

End Class
