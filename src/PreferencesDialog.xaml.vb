<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class PreferencesDialog
    Inherits System.Windows.Controls.UserControl
    Private Controller As Controller = New Controller

    Private PrefChanged As Boolean = False   ' set by all components to true when changed.
    Private CurrentSettingsLoaded As Boolean = False

    Friend WithEvents BorderGrid As System.Windows.Controls.Border
    Friend WithEvents GridWrapper As System.Windows.Controls.Grid
    Friend WithEvents GroupBoxPreferenceGroup As System.Windows.Controls.GroupBox
    Friend WithEvents StackPanelPreferenceGroup As System.Windows.Controls.StackPanel
    Friend WithEvents RadioButtonPreferenceGroupGeneral As System.Windows.Controls.RadioButton
    Friend WithEvents RadioButtonPreferenceGroupColours As System.Windows.Controls.RadioButton
    Friend WithEvents RadioButtonPreferenceGroupImages As System.Windows.Controls.RadioButton
    Friend WithEvents RadioButtonPreferenceGroupFinalResults As System.Windows.Controls.RadioButton
    Friend WithEvents RadioButtonPreferenceGroupHideVoteTotals As System.Windows.Controls.RadioButton
    Friend WithEvents RadioButtonPreferenceGroupAutoRun As System.Windows.Controls.RadioButton
    Friend WithEvents RadioButtonPreferenceGroupPresentorControls As System.Windows.Controls.RadioButton
    Friend WithEvents DockPanelPreferenceContent As System.Windows.Controls.DockPanel
    Friend WithEvents StackPanelPreferenceGroupGeneral As System.Windows.Controls.WrapPanel
    Friend WithEvents TextBlockHeadingGeneral As System.Windows.Controls.TextBlock
    Friend WithEvents CheckBoxShowInFullScreen As System.Windows.Controls.CheckBox
    Friend WithEvents CheckBoxHideButtons As System.Windows.Controls.CheckBox
    Friend WithEvents TextBlockHideButtonsTip As System.Windows.Controls.TextBlock
    Friend WithEvents CheckBoxEnableAnimations As System.Windows.Controls.CheckBox
    Friend WithEvents GroupBoxVotesBeforeReveal As System.Windows.Controls.GroupBox
    Friend WithEvents RadioButtonVotesBeforeRevealShow As System.Windows.Controls.RadioButton
    Friend WithEvents RadioButtonVotesBeforeRevealObscure As System.Windows.Controls.RadioButton
    Friend WithEvents RadioButtonVotesBeforeRevealHide As System.Windows.Controls.RadioButton
    Friend WithEvents GroupBoxDisplayOrderHeader As System.Windows.Controls.GroupBox
    Friend WithEvents RadioButtonDisplayOrderAsc As System.Windows.Controls.RadioButton
    Friend WithEvents RadioButtonDisplayOrderDesc As System.Windows.Controls.RadioButton
    Friend WithEvents GroupBoxRevealOrderHeader As System.Windows.Controls.GroupBox
    Friend WithEvents RadioButtonRevealOrderAsc As System.Windows.Controls.RadioButton
    Friend WithEvents RadioButtonRevealOrderDesc As System.Windows.Controls.RadioButton
    Friend WithEvents TextBlockMaxPlayers As System.Windows.Controls.TextBlock
    Friend WithEvents TextBoxMaxPlayers As System.Windows.Controls.TextBox
    Friend WithEvents TextBlockMaxPlayersTip As System.Windows.Controls.TextBlock
    Friend WithEvents TextBlockFontHeadings As System.Windows.Controls.TextBlock
    Friend WithEvents ComboBoxFontHeadings As System.Windows.Controls.ComboBox
    Friend WithEvents TextBlockFontVotes As System.Windows.Controls.TextBlock
    Friend WithEvents ComboBoxFontVotes As System.Windows.Controls.ComboBox
    Friend WithEvents GroupBoxOffsets As System.Windows.Controls.GroupBox
    Friend WithEvents BorderOffsetSquare As System.Windows.Controls.Border
    Friend WithEvents TextBoxOffsetLeft As System.Windows.Controls.TextBox
    Friend WithEvents TextBoxOffsetTop As System.Windows.Controls.TextBox
    Friend WithEvents TextBoxOffsetRight As System.Windows.Controls.TextBox
    Friend WithEvents TextBoxOffsetBottom As System.Windows.Controls.TextBox
    Friend WithEvents CheckBoxStartOnLeaderboardMidPresentation As System.Windows.Controls.CheckBox
    Friend WithEvents StackPanelPreferenceGroupColours As System.Windows.Controls.StackPanel
    Friend WithEvents TextBlockHeadingColours As System.Windows.Controls.TextBlock
    Friend WithEvents TextBlockBackgroundColorsHeading As System.Windows.Controls.TextBlock
    Friend WithEvents RectangleBackgroundColour1 As System.Windows.Shapes.Rectangle
    Friend WithEvents TextBoxBackgroundColour1 As System.Windows.Controls.TextBox
    Friend WithEvents RectangleBackgroundColour2 As System.Windows.Shapes.Rectangle
    Friend WithEvents TextBoxBackgroundColour2 As System.Windows.Controls.TextBox
    Friend WithEvents CheckBoxUseGradient As System.Windows.Controls.CheckBox
    Friend WithEvents TextBlockTextColourHeading As System.Windows.Controls.TextBlock
    Friend WithEvents RadioButtonTextColourBlack As System.Windows.Controls.RadioButton
    Friend WithEvents RadioButtonTextColourWhite As System.Windows.Controls.RadioButton
    Friend WithEvents HyperlinkColorTest As System.Windows.Documents.Hyperlink
    Friend WithEvents TextBlockHideTotalsDesc As System.Windows.Controls.TextBlock
    Friend WithEvents CheckBoxFinalResultsWhenHidden As System.Windows.Controls.CheckBox
    Friend WithEvents CheckBoxAutoHideTotals As System.Windows.Controls.CheckBox
    Friend WithEvents WrapPanelAutoHideTotalsRound As System.Windows.Controls.WrapPanel
    Friend WithEvents TextBlockAutoHideTotals As System.Windows.Controls.TextBlock
    Friend WithEvents TextBoxAutoHideTotalsRound As System.Windows.Controls.TextBox
    Friend WithEvents GroupBoxHideLeaderboardHeading As System.Windows.Controls.GroupBox
    Friend WithEvents RadioButtonHideLeaderboardAlways As System.Windows.Controls.RadioButton
    Friend WithEvents RadioButtonHideLeaderboardTotalsHidden As System.Windows.Controls.RadioButton
    Friend WithEvents RadioButtonHideLeaderboardNever As System.Windows.Controls.RadioButton
    Friend WithEvents StackPanelPreferenceGroupAutoRun As System.Windows.Controls.StackPanel
    Friend WithEvents TextBlockHeadingAutoRun As System.Windows.Controls.TextBlock
    Friend WithEvents TextBlockAutoRunDesc As System.Windows.Controls.TextBlock
    Friend WithEvents CheckBoxAutoRunStartOnLoad As System.Windows.Controls.CheckBox
    Friend WithEvents CheckBoxAutoRunPauseOnFinalResults As System.Windows.Controls.CheckBox
    Friend WithEvents CheckBoxAutoRunPauseOnCustomSlide As System.Windows.Controls.CheckBox
    Friend WithEvents CheckBoxAutoRunPauseOnNextPresentation As System.Windows.Controls.CheckBox
    Friend WithEvents TextBlockAutoRunInterval As System.Windows.Controls.TextBlock
    Friend WithEvents TextBoxAutoRunInterval As System.Windows.Controls.TextBox
    Friend WithEvents TextBlockAutoRunIntervalTip As System.Windows.Controls.TextBlock
    Friend WithEvents StackPanelPreferenceGroupPresentorControls As System.Windows.Controls.StackPanel
    Friend WithEvents TextBlockHeadingPresenterControls As System.Windows.Controls.TextBlock
    Friend WithEvents CheckBoxPresenterControlsShowVotePreviews As System.Windows.Controls.CheckBox
    Friend WithEvents HyperlinkResetToDefaults As System.Windows.Documents.Hyperlink
    Friend WithEvents ButtonCancel As System.Windows.Controls.Button
    Friend WithEvents ButtonSave As System.Windows.Controls.Button
    Friend WithEvents TextBlockSaveResult As System.Windows.Controls.TextBlock

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        AddHandler Me.RadioButtonPreferenceGroupGeneral.Checked, AddressOf Me.ChangePreferenceGroup
        ' Every group button shares ChangePreferenceGroup, so a group button added later needs its
        ' own AddHandler here, or checking it will not switch the panel.
        AddHandler Me.RadioButtonPreferenceGroupColours.Checked, AddressOf Me.ChangePreferenceGroup
        AddHandler Me.RadioButtonPreferenceGroupImages.Checked, AddressOf Me.ChangePreferenceGroup
        AddHandler Me.RadioButtonPreferenceGroupFinalResults.Checked, AddressOf Me.ChangePreferenceGroup
        AddHandler Me.RadioButtonPreferenceGroupHideVoteTotals.Checked, AddressOf Me.ChangePreferenceGroup
        AddHandler Me.RadioButtonPreferenceGroupAutoRun.Checked, AddressOf Me.ChangePreferenceGroup
        AddHandler Me.RadioButtonPreferenceGroupPresentorControls.Checked, AddressOf Me.ChangePreferenceGroup
        ' This runs after the handlers are attached, so the Checked event reaches
        ' ChangePreferenceGroup and the general group is shown on open. If the button were already
        ' checked from the markup, setting True again would change nothing and raise no Checked
        ' event.
        Me.RadioButtonPreferenceGroupGeneral.IsChecked = True

        ' set up font comboboxes
        Dim o As New System.Drawing.Text.InstalledFontCollection
        Dim f As System.Drawing.FontFamily
        ' Names must match the installed family names exactly, because List.Contains uses
        ' case-sensitive string equality. A listed font that is not installed is simply left out.
        ' If none are installed, both font pickers stay empty.
        Dim SupportedFonts As New List(Of String)(New String() {"Arial", "Baskerville Old Face", "Broadway", "Calisto MT", "Cambria", "Century Gothic", "Copperplate Gothic Light", "Copperplate Gothic Bold", "Courier New", "Georgia", "Harrington", "Impact", "Jokerman", "Lucida Calligraphy", "Old English Text MT", "Papyrus", "Segoe UI Black", "Stencil", "Times New Roman", "Verdana"})
        ' Each font gets two separate items because a WPF element can belong to only one parent.
        ' Adding the same ComboBoxItem to both pickers would throw.
        Dim cbHeadings As Windows.Controls.ComboBoxItem
        Dim cbVotes As Windows.Controls.ComboBoxItem

        ' The pickers follow the order of the installed collection, not the order of
        ' SupportedFonts. Each family name appears once in the collection, so no font is listed
        ' twice.
        For Each f In o.Families
            If SupportedFonts.Contains(f.Name) Then
                cbHeadings = New Windows.Controls.ComboBoxItem
                cbVotes = New Windows.Controls.ComboBoxItem
                ' Setting the item's typeface from the same name makes each entry preview itself.
                ' A name WPF cannot resolve still shows, drawn in a fallback typeface.
                cbHeadings.FontFamily = New System.Windows.Media.FontFamily(f.Name)
                cbVotes.FontFamily = New System.Windows.Media.FontFamily(f.Name)
                ' Content is the plain family-name string, which is the text the picker displays
                ' for that entry.
                cbHeadings.Content = f.Name
                cbVotes.Content = f.Name
                Me.ComboBoxFontHeadings.Items.Add(cbHeadings)
                Me.ComboBoxFontVotes.Items.Add(cbVotes)
            End If
        Next
        ' All names have been copied into the items by this point, and the WPF FontFamily objects
        ' are built from strings alone. The GDI+ collection can therefore be released before the
        ' dialog is used.
        o.Dispose()
        ' This comes after both pickers are filled, so any lookup of a saved font among their
        ' items can see every supported installed font.
        LoadPreferences()
    End Sub

End Class
