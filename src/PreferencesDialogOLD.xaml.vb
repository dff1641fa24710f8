' Shows the presentation preferences in a WPF dialog and writes them back. LoadPreferences copies
' each value from Controller.Preferences() into a control. SavePreferences reads the controls,
' checks the numbers and colours, assigns the properties and asks the preferences object to save
' itself. The constructor fills both font combo boxes before loading, so the stored fonts have
' items to select. PrefChanged and CurrentSettingsLoaded together track unsaved edits:
' SetAsChanged marks a change only once loading has finished, and both a load and a successful
' save clear it. The colour handlers keep the swatches in step with the hex text boxes, and
' hovering the colour-test link previews the chosen background and text colour on the dialog
' itself.
Imports System.Text.RegularExpressions
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports System.Drawing.Imaging

''' <summary>
''' Every setting is read from and written to the object returned by Controller.Preferences(). The
''' dialog keeps no separate copy, so between LoadPreferences and SavePreferences the controls
''' themselves hold the pending values.
''' </summary>
Public Class PreferencesDialogOLD

    ''' <summary>
    ''' Created along with the dialog, so each dialog instance has its own Controller. Only its
    ''' Preferences() and LogEvent members are used here.
    ''' </summary>
    Private Controller As New Controller

    ''' <summary>
    ''' True once the user has edited a tracked control after loading. It is cleared by
    ''' LoadPreferences and by a SavePreferences call that reaches its end without an exception.
    ''' </summary>
    Private PrefChanged As Boolean = False
    ''' <summary>
    ''' Gate for SetAsChanged. It is False while LoadPreferences fills the controls, because setting
    ''' Text, Value or SelectedValue from code raises TextChanged, ValueChanged and
    ''' SelectionChanged, which would otherwise mark freshly loaded values as user edits.
    ''' </summary>
    Private CurrentSettingsLoaded As Boolean = False

    ''' <summary>
    ''' Reports PrefChanged, so a caller can tell whether any tracked control was edited since the
    ''' last load or successful save.
    ''' </summary>
    Public Function PreferencesChanged() As Boolean
        Return PrefChanged
    End Function

    ''' <summary>
    ''' Reads the controls in the same section order as LoadPreferences and converts each one to its
    ''' stored form. Numbers are taken only when IsNumeric accepts the text, colours only as
    ''' seven-character hex, and radio groups become fixed strings or numeric codes. A field whose
    ''' input fails its check keeps its previous value. The whole body sits in one Try, so an
    ''' exception stops at the failing assignment, is logged and shown, and leaves PrefChanged set.
    ''' </summary>
    Public Sub SavePreferences()

        Try
            'GENERAL'
            Controller.Preferences().FinalResultsWhenHidden = CheckBoxFinalResultsWhenHidden.IsChecked
            ' AutoHideTotalsRound packs the checkbox and the round number into one integer: -1
            ' when unchecked, otherwise the typed round, or 1 when the text is not numeric. CInt
            ' rounds fractional text, so "2.4" is stored as 2. LoadPreferences treats only values
            ' above 0 as ticked, so a typed 0 reloads unticked.
            If CheckBoxAutoHideTotals.IsChecked Then
                If IsNumeric(TextBoxAutoHideTotalsRound.Text) Then
                    Controller.Preferences().AutoHideTotalsRound = CInt(TextBoxAutoHideTotalsRound.Text)
                Else
                    Controller.Preferences().AutoHideTotalsRound = 1
                End If
            Else
                Controller.Preferences().AutoHideTotalsRound = -1
            End If
            ' If none of the three radio buttons is checked, HideLeaderboard is not assigned and
            ' keeps its earlier value. The same holds for the other radio groups below that have
            ' no Else branch.
            If RadioButtonHideLeaderboardAlways.IsChecked Then
                Controller.Preferences().HideLeaderboard = "Always"
            ElseIf RadioButtonHideLeaderboardTotalsHidden.IsChecked Then
                Controller.Preferences().HideLeaderboard = "WhenTotalsHidden"
            ElseIf RadioButtonHideLeaderboardNever.IsChecked Then
                Controller.Preferences().HideLeaderboard = "Never"
            End If
            ' Plain checkbox settings are copied straight from IsChecked without any check.
            Controller.Preferences().UseAnimations = CheckBoxEnableAnimations.IsChecked
            Controller.Preferences().FullScreen = CheckBoxShowInFullScreen.IsChecked
            Controller.Preferences().HideButtons = CheckBoxHideButtons.IsChecked
            Controller.Preferences().StartOnLeaderboardMidPresentation = CheckBoxStartOnLeaderboardMidPresentation.IsChecked
            If RadioButtonVotesBeforeRevealShow.IsChecked Then
                Controller.Preferences().VotesBeforeReveal = "Show"
            ElseIf RadioButtonVotesBeforeRevealObscure.IsChecked Then
                Controller.Preferences().VotesBeforeReveal = "Obscure"
            ElseIf RadioButtonVotesBeforeRevealHide.IsChecked Then
                Controller.Preferences().VotesBeforeReveal = "Hide"
            End If
            ' Non-numeric text leaves MaxPlayers unchanged rather than resetting it. The four
            ' offsets below follow the same rule.
            If IsNumeric(TextBoxMaxPlayers.Text) Then
                Controller.Preferences().MaxPlayers = CInt(TextBoxMaxPlayers.Text)
            End If
            If RadioButtonDisplayOrderDesc.IsChecked Then
                Controller.Preferences().DisplayOrder = "Desc"
            ElseIf RadioButtonDisplayOrderAsc.IsChecked Then
                Controller.Preferences().DisplayOrder = "Asc"
            End If
            If RadioButtonRevealOrderDesc.IsChecked Then
                Controller.Preferences().RevealOrder = "Desc"
            ElseIf RadioButtonRevealOrderAsc.IsChecked Then
                Controller.Preferences().RevealOrder = "Asc"
            End If
            If IsNumeric(TextBoxOffsetLeft.Text) Then
                Controller.Preferences().OffsetLeft = CInt(TextBoxOffsetLeft.Text)
            End If
            If IsNumeric(TextBoxOffsetTop.Text) Then
                Controller.Preferences().OffsetTop = CInt(TextBoxOffsetTop.Text)
            End If
            If IsNumeric(TextBoxOffsetRight.Text) Then
                Controller.Preferences().OffsetRight = CInt(TextBoxOffsetRight.Text)
            End If
            If IsNumeric(TextBoxOffsetBottom.Text) Then
                Controller.Preferences().OffsetBottom = CInt(TextBoxOffsetBottom.Text)
            End If

            'IMAGES'
            Controller.Preferences().RandomImageOrderBackground = CheckBoxRandomImageOrderBackground.IsChecked
            ' The image checkboxes each map one-to-one onto a property of the same name;
            ' LoadPreferences copies them back the same way.
            Controller.Preferences().RandomImageOrderSponsor = CheckBoxRandomImageOrderSponsor.IsChecked
            Controller.Preferences().PlayerImagesMatchVotes = CheckBoxPlayerImagesMatchVotes.IsChecked
            Controller.Preferences().PlayerImagesLeaderboards = CheckBoxPlayerImagesLeaderboards.IsChecked
            Controller.Preferences().PlayerImagesFinalResults = CheckBoxPlayerImagesFinalResults.IsChecked
            Controller.Preferences().ClubLogoMatchVotes = CheckBoxClubLogoMatchVotes.IsChecked
            Controller.Preferences().ClubLogoLeaderboards = CheckBoxClubLogoLeaderboards.IsChecked
            Controller.Preferences().ClubLogoFinalResults = CheckBoxClubLogoFinalResults.IsChecked
            ' Unlike the groups above, this one has an Else, so with no header radio checked the
            ' value falls back to "None", matching RadioButtonHeaderImageNone.
            If RadioButtonHeaderImageLogo.IsChecked Then
                Controller.Preferences().HeaderImage = "Logo"
            ElseIf RadioButtonHeaderImageSponsor.IsChecked Then
                Controller.Preferences().HeaderImage = "Sponsor"
            Else
                Controller.Preferences().HeaderImage = "None"
            End If
            ' The two checkboxes are folded into one string: both ticked gives "Logo,Sponsor", one
            ' ticked gives just that word, and neither gives "None". LoadPreferences splits it
            ' back with Contains, so the comma form ticks both boxes again.
            If CheckBoxBottomImageLogo.IsChecked And CheckBoxBottomImageSponsor.IsChecked Then
                Controller.Preferences().BottomImage = "Logo,Sponsor"
            ElseIf CheckBoxBottomImageLogo.IsChecked Then
                Controller.Preferences().BottomImage = "Logo"
            ElseIf CheckBoxBottomImageSponsor.IsChecked Then
                Controller.Preferences().BottomImage = "Sponsor"
            Else
                Controller.Preferences().BottomImage = "None"
            End If
            If RadioButtonImageBarSizeLarge.IsChecked Then
                Controller.Preferences().ImageBarSize = "Large"
            ElseIf RadioButtonImageBarSizeSmall.IsChecked Then
                Controller.Preferences().ImageBarSize = "Small"
            End If
            Controller.Preferences().MediaAutoPlay = CheckBoxMediaAutoPlay.IsChecked

            'COLOURS'
            If (Regex.IsMatch(TextBoxBackgroundColour1.Text, "#[0-9a-fA-F]{6}") And TextBoxBackgroundColour1.Text.Length = 7) Then
                ' Reached only for exact seven-character hex text. The pattern alone could match
                ' inside a longer string, but the Length = 7 check leaves room only for "#" plus
                ' six hex digits. For example, "#1A2B3C" passes, while "#1A2B3C4" or "1A2B3C" fail
                ' and keep the old colour.
                Controller.Preferences().ThemeColour1 = TextBoxBackgroundColour1.Text
            End If
            If (Regex.IsMatch(TextBoxBackgroundColour2.Text, "#[0-9a-fA-F]{6}") And TextBoxBackgroundColour2.Text.Length = 7) Then
                Controller.Preferences().ThemeColour2 = TextBoxBackgroundColour2.Text
            End If
            ' The gradient flag is stored independently of the colours, so it is saved even when a
            ' colour box held invalid text.
            Controller.Preferences().UseGradient = CheckBoxUseGradient.IsChecked
            If RadioButtonTextColourBlack.IsChecked Then
                ' Stored as the WPF Color string, which includes alpha: black becomes "#FF000000"
                ' and white "#FFFFFFFF". These are the exact strings LoadPreferences compares
                ' against. Any state other than black checked, including neither radio checked,
                ' saves white.
                Controller.Preferences().TextColour = System.Windows.Media.Color.FromRgb(0, 0, 0).ToString
            Else
                Controller.Preferences().TextColour = System.Windows.Media.Color.FromRgb(255, 255, 255).ToString
            End If
            ' The slider's Double value is stored as it stands, within whatever range the slider
            ' allows.
            Controller.Preferences().BackgroundOpacity = SliderBackgroundOpacity.Value
            Controller.Preferences().OpacityOnSlideBackgrounds = CheckBoxOpacityOnSlideBackgrounds.IsChecked

            'SHOW FINAL RESULTS OPTIONS'
            If RadioButtonFinalResultsPlayersToShow1.IsChecked Then
                ' Players-to-show is coded as a number: 1, 3 or 5 players, 0 for all and -1 for
                ' skip. LoadPreferences maps the same five numbers back, and any other stored
                ' number leaves all five radios as they were.
                Controller.Preferences().FinalResultsPlayersToShow = 1
            ElseIf RadioButtonFinalResultsPlayersToShow3.IsChecked Then
                Controller.Preferences().FinalResultsPlayersToShow = 3
            ElseIf RadioButtonFinalResultsPlayersToShow5.IsChecked Then
                Controller.Preferences().FinalResultsPlayersToShow = 5
            ElseIf RadioButtonFinalResultsPlayersToShowAll.IsChecked Then
                Controller.Preferences().FinalResultsPlayersToShow = 0
            ElseIf RadioButtonFinalResultsPlayersToShowSkip.IsChecked Then
                Controller.Preferences().FinalResultsPlayersToShow = -1
            End If

            'FONTS'
            Controller.Preferences().FontHeadings = ComboBoxFontHeadings.SelectedValue
            ' Both font values come from the combo boxes filled in the constructor, so only
            ' installed fonts on the allow list can be chosen. LoadPreferences writes them back
            ' through SelectedValue.
            Controller.Preferences().FontVotes = ComboBoxFontVotes.SelectedValue

            'AUTORUN'
            If IsNumeric(TextBoxAutoRunInterval.Text) Then
                ' The interval is clamped to the range 0.5 to 3600 by rewriting the text box
                ' before storing it, so the user sees the clamped value. For example, "0.2"
                ' becomes "0.5" and "5000" becomes "3600", while "12" is stored as typed.
                ' Non-numeric text leaves the stored interval unchanged.
                If Double.Parse(TextBoxAutoRunInterval.Text) < 0.5 Then
                    TextBoxAutoRunInterval.Text = 0.5
                ElseIf Double.Parse(TextBoxAutoRunInterval.Text) > 3600 Then
                    TextBoxAutoRunInterval.Text = 3600
                End If
                Controller.Preferences().AutoRunInterval = TextBoxAutoRunInterval.Text
            End If
            ' The auto-run pause options and the presenter preview option below are copied
            ' straight from their checkboxes.
            Controller.Preferences().AutoRunStartOnLoad = CheckBoxAutoRunStartOnLoad.IsChecked
            Controller.Preferences().AutoRunPauseOnFinalResults = CheckBoxAutoRunPauseOnFinalResults.IsChecked
            Controller.Preferences().AutoRunPauseOnCustomSlide = CheckBoxAutoRunPauseOnCustomSlide.IsChecked
            Controller.Preferences().AutoRunPauseOnNextPresentation = CheckBoxAutoRunPauseOnNextPresentation.IsChecked

            'PRESENTER CONTROLS'
            Controller.Preferences().PresenterControlsShowVotePreviews = CheckBoxPresenterControlsShowVotePreviews.IsChecked

            ' Called only after every property has been assigned, so the preferences object saves
            ' the whole set in one call.
            Controller.Preferences().SavePreferences()

            ' Cleared last, after the clamp above may have rewritten a text box and raised
            ' TextChanged, so a successful save ends with no pending edits. On an exception this
            ' line is skipped and the edits stay flagged.
            PrefChanged = False
        Catch ex As Exception
            ' The failure is both logged through Controller and shown in a WinForms message box.
            ' The method then returns normally, so callers never receive the exception.
            Controller.LogEvent("PreferencesDialog - Save Preferences", ex.Message)
            System.Windows.Forms.MessageBox.Show("Error: " & ex.Message, "Error")
        End Try

    End Sub

    ''' <summary>
    ''' InitializeComponent has to run first, because every control used below, including the two
    ''' font combo boxes, is created by it.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Only fonts that are both installed on this machine and named in the allow list reach the
        ' combo boxes. They are listed in the order the installed collection returns them, not in
        ' the list's order. Names must match exactly, since List.Contains compares
        ' case-sensitively, and an allowed font that is not installed is left out.
        Dim systemFonts As New System.Drawing.Text.InstalledFontCollection

        Dim allowableFonts As New List(Of String)
        allowableFonts.Add("Arial")
        allowableFonts.Add("Baskerville Old Face")
        allowableFonts.Add("Broadway")
        allowableFonts.Add("Calisto MT")
        allowableFonts.Add("Cambria")
        allowableFonts.Add("Century Gothic")
        allowableFonts.Add("Copperplate Gothic Light")
        allowableFonts.Add("Copperplate Gothic Bold")
        allowableFonts.Add("Courier New")
        allowableFonts.Add("Georgia")
        allowableFonts.Add("Harrington")
        allowableFonts.Add("Impact")
        allowableFonts.Add("Jokerman")
        allowableFonts.Add("Lucida Calligraphy")
        allowableFonts.Add("Old English Text MT")
        allowableFonts.Add("Papyrus")
        allowableFonts.Add("Segoe UI Black")
        allowableFonts.Add("Stencil")
        allowableFonts.Add("Times New Roman")
        allowableFonts.Add("Verdana")

        For Each ff As System.Drawing.FontFamily In systemFonts.Families
            If allowableFonts.Contains(ff.Name) Then
                ' Two separate items are built because a WPF element can belong to only one
                ' ItemsControl; adding the same ComboBoxItem to both combo boxes would fail. Each
                ' item is drawn in its own typeface as a preview.
                Dim cbi As New ComboBoxItem
                Dim cbi2 As New ComboBoxItem
                cbi.FontFamily = New System.Windows.Media.FontFamily(ff.Name)
                cbi2.FontFamily = New System.Windows.Media.FontFamily(ff.Name)
                cbi.Content = ff.Name
                cbi2.Content = ff.Name
                ComboBoxFontHeadings.Items.Add(cbi)
                ComboBoxFontVotes.Items.Add(cbi2)
            End If
        Next
        ' Released once the names have been read, since only the strings and new WPF FontFamily
        ' objects are kept.
        systemFonts.Dispose()

        ' Loading comes after the combo boxes are filled, so the stored font names have items to
        ' match.
        LoadPreferences()

    End Sub

    ''' <summary>
    ''' Copies each stored value into its control, the reverse of SavePreferences. Radio groups
    ''' select a button only for a recognised value, so an unknown string leaves that group as it
    ''' was. It is called by the constructor and again after a reset to defaults.
    ''' </summary>
    Public Sub LoadPreferences()

        ' Lowered before any control is touched, so the change events raised by the assignments
        ' below are ignored by SetAsChanged.
        CurrentSettingsLoaded = False

        'GENERAL'
        CheckBoxFinalResultsWhenHidden.IsChecked = Controller.Preferences().FinalResultsWhenHidden
        ' Only a round above 0 ticks the checkbox and shows the round panel; -1 or 0 hides the
        ' panel and leaves the round text box as it was. For example, a stored 3 ticks the box and
        ' puts "3" in the text box.
        If (Controller.Preferences().AutoHideTotalsRound > 0) Then
            CheckBoxAutoHideTotals.IsChecked = True
            WrapPanelAutoHideTotalsRound.Visibility = Visibility.Visible
            TextBoxAutoHideTotalsRound.Text = Controller.Preferences().AutoHideTotalsRound
        Else
            CheckBoxAutoHideTotals.IsChecked = False
            WrapPanelAutoHideTotalsRound.Visibility = Visibility.Collapsed
        End If
        If Controller.Preferences().HideLeaderboard = "Always" Then
            RadioButtonHideLeaderboardAlways.IsChecked = True
        ElseIf Controller.Preferences().HideLeaderboard = "WhenTotalsHidden" Then
            RadioButtonHideLeaderboardTotalsHidden.IsChecked = True
        ElseIf Controller.Preferences().HideLeaderboard = "Never" Then
            RadioButtonHideLeaderboardNever.IsChecked = True
        End If
        CheckBoxEnableAnimations.IsChecked = Controller.Preferences().UseAnimations
        CheckBoxShowInFullScreen.IsChecked = Controller.Preferences().FullScreen
        CheckBoxHideButtons.IsChecked = Controller.Preferences().HideButtons
        CheckBoxStartOnLeaderboardMidPresentation.IsChecked = Controller.Preferences().StartOnLeaderboardMidPresentation
        ' Numbers reach the text boxes through implicit conversion to string. SavePreferences
        ' parses them back with IsNumeric and CInt.
        TextBoxMaxPlayers.Text = Controller.Preferences().MaxPlayers
        If Controller.Preferences().VotesBeforeReveal = "Show" Then
            RadioButtonVotesBeforeRevealShow.IsChecked = True
        ElseIf Controller.Preferences().VotesBeforeReveal = "Obscure" Then
            RadioButtonVotesBeforeRevealObscure.IsChecked = True
        ElseIf Controller.Preferences().VotesBeforeReveal = "Hide" Then
            RadioButtonVotesBeforeRevealHide.IsChecked = True
        End If
        If Controller.Preferences().DisplayOrder = "Asc" Then
            RadioButtonDisplayOrderAsc.IsChecked = True
        ElseIf Controller.Preferences().DisplayOrder = "Desc" Then
            RadioButtonDisplayOrderDesc.IsChecked = True
        End If
        If Controller.Preferences().RevealOrder = "Asc" Then
            RadioButtonRevealOrderAsc.IsChecked = True
        ElseIf Controller.Preferences().RevealOrder = "Desc" Then
            RadioButtonRevealOrderDesc.IsChecked = True
        End If
        TextBoxOffsetLeft.Text = Controller.Preferences().OffsetLeft
        TextBoxOffsetTop.Text = Controller.Preferences().OffsetTop
        TextBoxOffsetRight.Text = Controller.Preferences().OffsetRight
        TextBoxOffsetBottom.Text = Controller.Preferences().OffsetBottom

        'IMAGES'
        If Controller.Preferences().HeaderImage = "Logo" Then
            RadioButtonHeaderImageLogo.IsChecked = True
        ElseIf Controller.Preferences().HeaderImage = "Sponsor" Then
            RadioButtonHeaderImageSponsor.IsChecked = True
        ElseIf Controller.Preferences().HeaderImage = "None" Then
            RadioButtonHeaderImageNone.IsChecked = True
        End If
        ' Contains is used rather than equality, so the combined "Logo,Sponsor" value ticks both
        ' boxes, while "None" ticks neither.
        If Controller.Preferences().BottomImage.Contains("Logo") Then
            CheckBoxBottomImageLogo.IsChecked = True
        Else
            CheckBoxBottomImageLogo.IsChecked = False
        End If
        If Controller.Preferences().BottomImage.Contains("Sponsor") Then
            CheckBoxBottomImageSponsor.IsChecked = True
        Else
            CheckBoxBottomImageSponsor.IsChecked = False
        End If
        If Controller.Preferences().ImageBarSize = "Large" Then
            RadioButtonImageBarSizeLarge.IsChecked = True
        ElseIf Controller.Preferences().ImageBarSize = "Small" Then
            RadioButtonImageBarSizeSmall.IsChecked = True
        End If
        CheckBoxMediaAutoPlay.IsChecked = Controller.Preferences().MediaAutoPlay
        CheckBoxRandomImageOrderBackground.IsChecked = Controller.Preferences().RandomImageOrderBackground
        CheckBoxRandomImageOrderSponsor.IsChecked = Controller.Preferences().RandomImageOrderSponsor
        CheckBoxPlayerImagesMatchVotes.IsChecked = Controller.Preferences().PlayerImagesMatchVotes
        CheckBoxPlayerImagesLeaderboards.IsChecked = Controller.Preferences().PlayerImagesLeaderboards
        CheckBoxPlayerImagesFinalResults.IsChecked = Controller.Preferences().PlayerImagesFinalResults
        CheckBoxClubLogoMatchVotes.IsChecked = Controller.Preferences().ClubLogoMatchVotes
        CheckBoxClubLogoLeaderboards.IsChecked = Controller.Preferences().ClubLogoLeaderboards
        CheckBoxClubLogoFinalResults.IsChecked = Controller.Preferences().ClubLogoFinalResults

        'COLOURS'
        TextBoxBackgroundColour1.Text = Controller.Preferences().ThemeColour1
        TextBoxBackgroundColour2.Text = Controller.Preferences().ThemeColour2
        CheckBoxUseGradient.IsChecked = Controller.Preferences().UseGradient
        ' Compares with the "#AARRGGBB" strings that SavePreferences produces. A stored colour in
        ' any other form, such as "#000000", selects neither radio.
        If Controller.Preferences().TextColour = "#FF000000" Then
            RadioButtonTextColourBlack.IsChecked = True
        ElseIf Controller.Preferences().TextColour = "#FFFFFFFF" Then
            RadioButtonTextColourWhite.IsChecked = True
        End If
        SliderBackgroundOpacity.Value = Controller.Preferences().BackgroundOpacity
        CheckBoxOpacityOnSlideBackgrounds.IsChecked = Controller.Preferences().OpacityOnSlideBackgrounds

        'FINAL RESULTS OPTIONS'
        If Controller.Preferences().FinalResultsPlayersToShow = 1 Then
            RadioButtonFinalResultsPlayersToShow1.IsChecked = True
        ElseIf Controller.Preferences().FinalResultsPlayersToShow = 3 Then
            RadioButtonFinalResultsPlayersToShow3.IsChecked = True
        ElseIf Controller.Preferences().FinalResultsPlayersToShow = 5 Then
            RadioButtonFinalResultsPlayersToShow5.IsChecked = True
        ElseIf Controller.Preferences().FinalResultsPlayersToShow = 0 Then
            RadioButtonFinalResultsPlayersToShowAll.IsChecked = True
        ElseIf Controller.Preferences().FinalResultsPlayersToShow = -1 Then
            RadioButtonFinalResultsPlayersToShowSkip.IsChecked = True
        End If

        'FONTS'
        ComboBoxFontHeadings.SelectedValue = Controller.Preferences().FontHeadings
        ' SelectedValue selects an item only if one matches, so a stored font that is not among
        ' the filled items finds nothing to select.
        ComboBoxFontVotes.SelectedValue = Controller.Preferences().FontVotes

        'AUTORUN'
        TextBoxAutoRunInterval.Text = Controller.Preferences().AutoRunInterval
        ' The interval text is shown as stored; clamping happens only on save.
        CheckBoxAutoRunStartOnLoad.IsChecked = Controller.Preferences().AutoRunStartOnLoad
        CheckBoxAutoRunPauseOnFinalResults.IsChecked = Controller.Preferences().AutoRunPauseOnFinalResults
        CheckBoxAutoRunPauseOnCustomSlide.IsChecked = Controller.Preferences().AutoRunPauseOnCustomSlide
        CheckBoxAutoRunPauseOnNextPresentation.IsChecked = Controller.Preferences().AutoRunPauseOnNextPresentation

        'PRESENTER CONTROLS'
        CheckBoxPresenterControlsShowVotePreviews.IsChecked = Controller.Preferences().PresenterControlsShowVotePreviews

        ' Any edit flagged before this reload is discarded, since the controls now show the stored
        ' values again. CurrentSettingsLoaded is raised last, so no event raised above counts as
        ' an edit.
        PrefChanged = False
        CurrentSettingsLoaded = True

    End Sub

    ''' <summary>
    ''' Keeps the swatch next to the first colour box in step with its text: valid "#RRGGBB" text
    ''' paints the swatch in that colour, and anything else paints it white. SetAsChanged handles
    ''' the same TextChanged event separately. sender is used late-bound, so .Text resolves against
    ''' the TextBox that raised the event.
    ''' </summary>
    Private Sub TextBoxBackgroundColour1_TextChanged(sender As Object, e As TextChangedEventArgs) Handles TextBoxBackgroundColour1.TextChanged
        If Regex.IsMatch(sender.Text, "#[0-9a-fA-F]{6}") And sender.Text.Length = 7 Then
            RectangleBackgroundColour1.Fill = New BrushConverter().ConvertFrom(sender.Text)
        Else
            RectangleBackgroundColour1.Fill = New BrushConverter().ConvertFrom("#ffffff")
        End If
    End Sub

    ''' <summary>
    ''' Mirrors the first swatch handler for the second colour box and its rectangle.
    ''' </summary>
    Private Sub TextBoxBackgroundColour2_TextChanged(sender As Object, e As TextChangedEventArgs) Handles TextBoxBackgroundColour2.TextChanged
        If Regex.IsMatch(sender.Text, "#[0-9a-fA-F]{6}") And sender.Text.Length = 7 Then
            RectangleBackgroundColour2.Fill = New BrushConverter().ConvertFrom(sender.Text)
        Else
            RectangleBackgroundColour2.Fill = New BrushConverter().ConvertFrom("#ffffff")
        End If
    End Sub

    ''' <summary>
    ''' Opens the WinForms colour picker seeded from the current text and writes the picked colour
    ''' back as "#RRGGBB". Setting the text box raises its TextChanged, which repaints the swatch
    ''' and marks a change.
    ''' </summary>
    Private Sub RectangleBackgroundColor1_MouseLeftButtonUp(sender As Object, e As MouseButtonEventArgs) Handles RectangleBackgroundColour1.MouseLeftButtonUp
        Dim colorDialog = New System.Windows.Forms.ColorDialog With {
            .FullOpen = True,
            .Color = ColourFromText(TextBoxBackgroundColour1.Text)
        }
        ' The dialog result is not checked. On Cancel, Color keeps the seeded value, so that
        ' colour is written back.
        colorDialog.ShowDialog()
        ' ToArgb packs alpha, red, green and blue into one Int32, and for an opaque colour the hex
        ' form is eight digits starting with the alpha pair "FF". Substring(2) drops that pair, so
        ' pure red, &HFFFF0000, becomes "FFFF0000" and then "#FF0000".
        Dim argb = colorDialog.Color.ToArgb().ToString("X")
        TextBoxBackgroundColour1.Text = "#" & argb.Substring(2)
    End Sub

    ''' <summary>
    ''' Mirrors the first picker handler for the second colour box; the same seeding and write-back
    ''' rules apply.
    ''' </summary>
    Private Sub RectangleBackgroundColor2_MouseLeftButtonUp(sender As Object, e As MouseButtonEventArgs) Handles RectangleBackgroundColour2.MouseLeftButtonUp
        Dim colorDialog = New System.Windows.Forms.ColorDialog With {
            .FullOpen = True,
            .Color = ColourFromText(TextBoxBackgroundColour2.Text)
        }
        colorDialog.ShowDialog()
        Dim argb = colorDialog.Color.ToArgb().ToString("X")
        TextBoxBackgroundColour2.Text = "#" & argb.Substring(2)
    End Sub

    ' Text that ColorTranslator.FromHtml cannot read seeds the dialog with white, as the swatch shows.
    Private Function ColourFromText(text As String) As System.Drawing.Color
        Try
            Return System.Drawing.ColorTranslator.FromHtml(text)
        Catch ex As Exception
            Return System.Drawing.Color.White
        End Try
    End Function

    ''' <summary>
    ''' Previews the chosen colours on the dialog while the pointer is over the test link. The
    ''' background changes only when both colour boxes hold valid "#RRGGBB" text; the text-colour
    ''' part below runs regardless.
    ''' </summary>
    Private Sub HyperlinkColorTest_MouseEnter(sender As Object, e As System.Windows.Input.MouseEventArgs) Handles HyperlinkColorTest.MouseEnter

        If (Regex.IsMatch(TextBoxBackgroundColour1.Text, "#[0-9a-fA-F]{6}") And TextBoxBackgroundColour1.Text.Length = 7 And (Regex.IsMatch(TextBoxBackgroundColour2.Text, "#[0-9a-fA-F]{6}") And TextBoxBackgroundColour2.Text.Length = 7)) Then
            ' With the gradient option, the grid gets a top-to-bottom blend from colour 1 at
            ' (0.5,0) to colour 2 at (0.5,1). Without it, the same brush type is used with colour
            ' 1 at both ends, giving a flat fill, and colour 2 goes to the border instead. In the
            ' gradient case the border brush is left untouched.
            If CheckBoxUseGradient.IsChecked Then
                GridWrapper.Background = New LinearGradientBrush(ColorConverter.ConvertFromString(TextBoxBackgroundColour1.Text), ColorConverter.ConvertFromString(TextBoxBackgroundColour2.Text), New Point(0.5, 0), New Point(0.5, 1))
            Else
                GridWrapper.Background = New LinearGradientBrush(ColorConverter.ConvertFromString(TextBoxBackgroundColour1.Text), ColorConverter.ConvertFromString(TextBoxBackgroundColour1.Text), New Point(0.5, 0), New Point(0.5, 1))
                BorderGrid.BorderBrush = New SolidColorBrush(ColorConverter.ConvertFromString(TextBoxBackgroundColour2.Text))
            End If
        End If

        ' Only the white option needs work here, since MouseLeave restores black and grey as the
        ' resting colours. A white brush is given to each label, checkbox, radio button, group box
        ' and tip listed, and the offset square's border turns white too.
        If RadioButtonTextColourWhite.IsChecked Then
            Dim textColorWhite = System.Windows.Media.Color.FromRgb(255, 255, 255)
            CheckBoxFinalResultsWhenHidden.Foreground = New SolidColorBrush(textColorWhite)
            CheckBoxAutoHideTotals.Foreground = New SolidColorBrush(textColorWhite)
            TextBlockAutoHideTotals.Foreground = New SolidColorBrush(textColorWhite)
            TextBlockHideTotalsDesc.Foreground = New SolidColorBrush(textColorWhite)
            CheckBoxEnableAnimations.Foreground = New SolidColorBrush(textColorWhite)
            CheckBoxShowInFullScreen.Foreground = New SolidColorBrush(textColorWhite)
            GroupBoxRevealOrderHeader.Foreground = New SolidColorBrush(textColorWhite)
            GroupBoxVotesBeforeReveal.Foreground = New SolidColorBrush(textColorWhite)
            RadioButtonVotesBeforeRevealShow.Foreground = New SolidColorBrush(textColorWhite)
            RadioButtonVotesBeforeRevealObscure.Foreground = New SolidColorBrush(textColorWhite)
            RadioButtonVotesBeforeRevealHide.Foreground = New SolidColorBrush(textColorWhite)
            CheckBoxHideButtons.Foreground = New SolidColorBrush(textColorWhite)
            GroupBoxOffsets.Foreground = New SolidColorBrush(textColorWhite)
            BorderOffsetSquare.BorderBrush = New SolidColorBrush(textColorWhite)
            CheckBoxBottomImageLogo.Foreground = New SolidColorBrush(textColorWhite)
            CheckBoxBottomImageSponsor.Foreground = New SolidColorBrush(textColorWhite)
            RadioButtonHeaderImageLogo.Foreground = New SolidColorBrush(textColorWhite)
            RadioButtonHeaderImageNone.Foreground = New SolidColorBrush(textColorWhite)
            RadioButtonHeaderImageSponsor.Foreground = New SolidColorBrush(textColorWhite)
            RadioButtonImageBarSizeLarge.Foreground = New SolidColorBrush(textColorWhite)
            RadioButtonImageBarSizeSmall.Foreground = New SolidColorBrush(textColorWhite)
            CheckBoxMediaAutoPlay.Foreground = New SolidColorBrush(textColorWhite)
            TextBlockHeaderImage.Foreground = New SolidColorBrush(textColorWhite)
            TextBlockBottomImage.Foreground = New SolidColorBrush(textColorWhite)
            TextBlockBackgroundOpacity.Foreground = New SolidColorBrush(textColorWhite)
            TextBlockImageBarSize.Foreground = New SolidColorBrush(textColorWhite)
            TextBlockFontHeadings.Foreground = New SolidColorBrush(textColorWhite)
            TextBlockFontVotes.Foreground = New SolidColorBrush(textColorWhite)
            TextBlockHeadingFonts.Foreground = New SolidColorBrush(textColorWhite)
            TextBlockHeadingGeneral.Foreground = New SolidColorBrush(textColorWhite)
            TextBlockHeadingColours.Foreground = New SolidColorBrush(textColorWhite)
            TextBlockHeadingImages.Foreground = New SolidColorBrush(textColorWhite)
            TextBlockHeadingHideTotals.Foreground = New SolidColorBrush(textColorWhite)
            TextBlockRandomImageOrder.Foreground = New SolidColorBrush(textColorWhite)
            CheckBoxRandomImageOrderBackground.Foreground = New SolidColorBrush(textColorWhite)
            CheckBoxRandomImageOrderSponsor.Foreground = New SolidColorBrush(textColorWhite)
            CheckBoxPlayerImagesMatchVotes.Foreground = New SolidColorBrush(textColorWhite)
            CheckBoxPlayerImagesLeaderboards.Foreground = New SolidColorBrush(textColorWhite)
            CheckBoxPlayerImagesFinalResults.Foreground = New SolidColorBrush(textColorWhite)
            TextBlockClubLogoHeading.Foreground = New SolidColorBrush(textColorWhite)
            CheckBoxClubLogoMatchVotes.Foreground = New SolidColorBrush(textColorWhite)
            CheckBoxClubLogoLeaderboards.Foreground = New SolidColorBrush(textColorWhite)
            CheckBoxClubLogoFinalResults.Foreground = New SolidColorBrush(textColorWhite)
            TextBlockMaxPlayers.Foreground = New SolidColorBrush(textColorWhite)
            TextBlockMaxPlayersTip.Foreground = New SolidColorBrush(textColorWhite)
            GroupBoxDisplayOrderHeader.Foreground = New SolidColorBrush(textColorWhite)
            RadioButtonDisplayOrderDesc.Foreground = New SolidColorBrush(textColorWhite)
            RadioButtonDisplayOrderAsc.Foreground = New SolidColorBrush(textColorWhite)
            GroupBoxRevealOrderHeader.Foreground = New SolidColorBrush(textColorWhite)
            RadioButtonRevealOrderDesc.Foreground = New SolidColorBrush(textColorWhite)
            RadioButtonRevealOrderAsc.Foreground = New SolidColorBrush(textColorWhite)
            TextBlockHideButtonsTip.Foreground = New SolidColorBrush(textColorWhite)
            TextBlockPlayerImagesHeading.Foreground = New SolidColorBrush(textColorWhite)
            TextBlockBackgroundColorsHeading.Foreground = New SolidColorBrush(textColorWhite)
            TextBlockTextColourHeading.Foreground = New SolidColorBrush(textColorWhite)
            RadioButtonTextColourBlack.Foreground = New SolidColorBrush(textColorWhite)
            RadioButtonTextColourWhite.Foreground = New SolidColorBrush(textColorWhite)
            CheckBoxUseGradient.Foreground = New SolidColorBrush(textColorWhite)
            CheckBoxOpacityOnSlideBackgrounds.Foreground = New SolidColorBrush(textColorWhite)
            RunOpacityOnSlideBackgroundTip.Foreground = New SolidColorBrush(textColorWhite)
            TextBlockHeadingFinalResults.Foreground = New SolidColorBrush(textColorWhite)
            TextBlockFinalResultsPlayersToShow.Foreground = New SolidColorBrush(textColorWhite)
            RadioButtonFinalResultsPlayersToShow1.Foreground = New SolidColorBrush(textColorWhite)
            RadioButtonFinalResultsPlayersToShow3.Foreground = New SolidColorBrush(textColorWhite)
            RadioButtonFinalResultsPlayersToShow5.Foreground = New SolidColorBrush(textColorWhite)
            RadioButtonFinalResultsPlayersToShowAll.Foreground = New SolidColorBrush(textColorWhite)
            RadioButtonFinalResultsPlayersToShowSkip.Foreground = New SolidColorBrush(textColorWhite)
            GroupBoxHideLeaderboardHeading.Foreground = New SolidColorBrush(textColorWhite)
            RadioButtonHideLeaderboardAlways.Foreground = New SolidColorBrush(textColorWhite)
            RadioButtonHideLeaderboardTotalsHidden.Foreground = New SolidColorBrush(textColorWhite)
            RadioButtonHideLeaderboardNever.Foreground = New SolidColorBrush(textColorWhite)
            TextBlockHeadingAutoRun.Foreground = New SolidColorBrush(textColorWhite)
            TextBlockAutoRunDesc.Foreground = New SolidColorBrush(textColorWhite)
            CheckBoxAutoRunStartOnLoad.Foreground = New SolidColorBrush(textColorWhite)
            CheckBoxAutoRunPauseOnFinalResults.Foreground = New SolidColorBrush(textColorWhite)
            CheckBoxAutoRunPauseOnCustomSlide.Foreground = New SolidColorBrush(textColorWhite)
            CheckBoxAutoRunPauseOnNextPresentation.Foreground = New SolidColorBrush(textColorWhite)
            TextBlockAutoRunIntervalTip.Foreground = New SolidColorBrush(textColorWhite)
            TextBlockAutoRunInterval.Foreground = New SolidColorBrush(textColorWhite)
            TextBlockHeadingPresenterControls.Foreground = New SolidColorBrush(textColorWhite)
            CheckBoxPresenterControlsShowVotePreviews.Foreground = New SolidColorBrush(textColorWhite)
        End If

    End Sub

    ''' <summary>
    ''' Undoes the preview by setting the grid background and border brush to Nothing, so neither
    ''' keeps a preview brush.
    ''' </summary>
    Private Sub HyperlinkColorTest_MouseLeave(sender As Object, e As System.Windows.Input.MouseEventArgs) Handles HyperlinkColorTest.MouseLeave
        GridWrapper.Background = Nothing
        BorderGrid.BorderBrush = Nothing

        ' Restores the two resting shades: the tip and description text blocks get grey
        ' (87,87,87), and everything else gets black. The control list mirrors the one in
        ' MouseEnter, so a control added there needs a matching line here, or it stays white after
        ' the preview.
        If RadioButtonTextColourWhite.IsChecked Then
            Dim textColorBlack = System.Windows.Media.Color.FromRgb(0, 0, 0)
            Dim textColorGrey = System.Windows.Media.Color.FromRgb(87, 87, 87)
            CheckBoxFinalResultsWhenHidden.Foreground = New SolidColorBrush(textColorBlack)
            CheckBoxAutoHideTotals.Foreground = New SolidColorBrush(textColorBlack)
            TextBlockAutoHideTotals.Foreground = New SolidColorBrush(textColorBlack)
            TextBlockHideTotalsDesc.Foreground = New SolidColorBrush(textColorGrey)
            CheckBoxEnableAnimations.Foreground = New SolidColorBrush(textColorBlack)
            CheckBoxShowInFullScreen.Foreground = New SolidColorBrush(textColorBlack)
            GroupBoxVotesBeforeReveal.Foreground = New SolidColorBrush(textColorBlack)
            RadioButtonVotesBeforeRevealShow.Foreground = New SolidColorBrush(textColorBlack)
            RadioButtonVotesBeforeRevealObscure.Foreground = New SolidColorBrush(textColorBlack)
            RadioButtonVotesBeforeRevealHide.Foreground = New SolidColorBrush(textColorBlack)
            CheckBoxHideButtons.Foreground = New SolidColorBrush(textColorBlack)
            GroupBoxOffsets.Foreground = New SolidColorBrush(textColorBlack)
            BorderOffsetSquare.BorderBrush = New SolidColorBrush(textColorBlack)
            CheckBoxBottomImageLogo.Foreground = New SolidColorBrush(textColorBlack)
            CheckBoxBottomImageSponsor.Foreground = New SolidColorBrush(textColorBlack)
            RadioButtonHeaderImageLogo.Foreground = New SolidColorBrush(textColorBlack)
            RadioButtonHeaderImageNone.Foreground = New SolidColorBrush(textColorBlack)
            RadioButtonHeaderImageSponsor.Foreground = New SolidColorBrush(textColorBlack)
            RadioButtonImageBarSizeLarge.Foreground = New SolidColorBrush(textColorBlack)
            RadioButtonImageBarSizeSmall.Foreground = New SolidColorBrush(textColorBlack)
            TextBlockRandomImageOrder.Foreground = New SolidColorBrush(textColorBlack)
            CheckBoxMediaAutoPlay.Foreground = New SolidColorBrush(textColorBlack)
            TextBlockHeaderImage.Foreground = New SolidColorBrush(textColorBlack)
            TextBlockBottomImage.Foreground = New SolidColorBrush(textColorBlack)
            TextBlockBackgroundOpacity.Foreground = New SolidColorBrush(textColorBlack)
            TextBlockImageBarSize.Foreground = New SolidColorBrush(textColorBlack)
            TextBlockFontHeadings.Foreground = New SolidColorBrush(textColorBlack)
            TextBlockFontVotes.Foreground = New SolidColorBrush(textColorBlack)
            TextBlockHeadingFonts.Foreground = New SolidColorBrush(textColorBlack)
            TextBlockHeadingGeneral.Foreground = New SolidColorBrush(textColorBlack)
            TextBlockHeadingColours.Foreground = New SolidColorBrush(textColorBlack)
            TextBlockHeadingImages.Foreground = New SolidColorBrush(textColorBlack)
            TextBlockHeadingHideTotals.Foreground = New SolidColorBrush(textColorBlack)
            CheckBoxRandomImageOrderBackground.Foreground = New SolidColorBrush(textColorBlack)
            CheckBoxRandomImageOrderSponsor.Foreground = New SolidColorBrush(textColorBlack)
            CheckBoxPlayerImagesMatchVotes.Foreground = New SolidColorBrush(textColorBlack)
            CheckBoxPlayerImagesLeaderboards.Foreground = New SolidColorBrush(textColorBlack)
            CheckBoxPlayerImagesFinalResults.Foreground = New SolidColorBrush(textColorBlack)
            TextBlockClubLogoHeading.Foreground = New SolidColorBrush(textColorBlack)
            CheckBoxClubLogoMatchVotes.Foreground = New SolidColorBrush(textColorBlack)
            CheckBoxClubLogoLeaderboards.Foreground = New SolidColorBrush(textColorBlack)
            CheckBoxClubLogoFinalResults.Foreground = New SolidColorBrush(textColorBlack)
            TextBlockMaxPlayers.Foreground = New SolidColorBrush(textColorBlack)
            TextBlockMaxPlayersTip.Foreground = New SolidColorBrush(textColorGrey)
            GroupBoxDisplayOrderHeader.Foreground = New SolidColorBrush(textColorBlack)
            RadioButtonDisplayOrderDesc.Foreground = New SolidColorBrush(textColorBlack)
            RadioButtonDisplayOrderAsc.Foreground = New SolidColorBrush(textColorBlack)
            GroupBoxRevealOrderHeader.Foreground = New SolidColorBrush(textColorBlack)
            RadioButtonRevealOrderDesc.Foreground = New SolidColorBrush(textColorBlack)
            RadioButtonRevealOrderAsc.Foreground = New SolidColorBrush(textColorBlack)
            TextBlockHideButtonsTip.Foreground = New SolidColorBrush(textColorGrey)
            TextBlockPlayerImagesHeading.Foreground = New SolidColorBrush(textColorBlack)
            TextBlockBackgroundColorsHeading.Foreground = New SolidColorBrush(textColorBlack)
            TextBlockTextColourHeading.Foreground = New SolidColorBrush(textColorBlack)
            RadioButtonTextColourBlack.Foreground = New SolidColorBrush(textColorBlack)
            RadioButtonTextColourWhite.Foreground = New SolidColorBrush(textColorBlack)
            CheckBoxUseGradient.Foreground = New SolidColorBrush(textColorBlack)
            CheckBoxOpacityOnSlideBackgrounds.Foreground = New SolidColorBrush(textColorBlack)
            RunOpacityOnSlideBackgroundTip.Foreground = New SolidColorBrush(textColorGrey)
            TextBlockHeadingFinalResults.Foreground = New SolidColorBrush(textColorBlack)
            TextBlockFinalResultsPlayersToShow.Foreground = New SolidColorBrush(textColorBlack)
            RadioButtonFinalResultsPlayersToShow1.Foreground = New SolidColorBrush(textColorBlack)
            RadioButtonFinalResultsPlayersToShow3.Foreground = New SolidColorBrush(textColorBlack)
            RadioButtonFinalResultsPlayersToShow5.Foreground = New SolidColorBrush(textColorBlack)
            RadioButtonFinalResultsPlayersToShowAll.Foreground = New SolidColorBrush(textColorBlack)
            RadioButtonFinalResultsPlayersToShowSkip.Foreground = New SolidColorBrush(textColorBlack)
            GroupBoxHideLeaderboardHeading.Foreground = New SolidColorBrush(textColorBlack)
            RadioButtonHideLeaderboardAlways.Foreground = New SolidColorBrush(textColorBlack)
            RadioButtonHideLeaderboardTotalsHidden.Foreground = New SolidColorBrush(textColorBlack)
            RadioButtonHideLeaderboardNever.Foreground = New SolidColorBrush(textColorBlack)
            TextBlockHeadingAutoRun.Foreground = New SolidColorBrush(textColorBlack)
            TextBlockAutoRunDesc.Foreground = New SolidColorBrush(textColorGrey)
            CheckBoxAutoRunStartOnLoad.Foreground = New SolidColorBrush(textColorBlack)
            CheckBoxAutoRunPauseOnFinalResults.Foreground = New SolidColorBrush(textColorBlack)
            CheckBoxAutoRunPauseOnCustomSlide.Foreground = New SolidColorBrush(textColorBlack)
            CheckBoxAutoRunPauseOnNextPresentation.Foreground = New SolidColorBrush(textColorBlack)
            TextBlockAutoRunIntervalTip.Foreground = New SolidColorBrush(textColorGrey)
            TextBlockAutoRunInterval.Foreground = New SolidColorBrush(textColorBlack)
            TextBlockHeadingPresenterControls.Foreground = New SolidColorBrush(textColorBlack)
            CheckBoxPresenterControlsShowVotePreviews.Foreground = New SolidColorBrush(textColorBlack)
        End If
    End Sub

    ''' <summary>
    ''' One handler covers every tracked control event. It ignores the event arguments and raises
    ''' PrefChanged only once CurrentSettingsLoaded is True. A control left out of this Handles list
    ''' would still be saved, but editing it would not count as an unsaved change.
    ''' </summary>
    Private Sub SetAsChanged() Handles CheckBoxShowInFullScreen.Click, CheckBoxHideButtons.Click, CheckBoxEnableAnimations.Click,
            RadioButtonVotesBeforeRevealShow.Click, RadioButtonVotesBeforeRevealObscure.Click, RadioButtonVotesBeforeRevealHide.Click,
            RadioButtonDisplayOrderAsc.Click, RadioButtonDisplayOrderDesc.Click, RadioButtonRevealOrderAsc.Click, RadioButtonRevealOrderDesc.Click,
            TextBoxMaxPlayers.TextChanged, TextBoxOffsetLeft.TextChanged, TextBoxOffsetTop.TextChanged, TextBoxOffsetRight.TextChanged, TextBoxOffsetBottom.TextChanged,
            CheckBoxStartOnLeaderboardMidPresentation.Click, TextBoxBackgroundColour1.TextChanged, TextBoxBackgroundColour2.TextChanged,
            CheckBoxUseGradient.Click, RadioButtonTextColourBlack.Click, RadioButtonTextColourWhite.Click,
            SliderBackgroundOpacity.ValueChanged, CheckBoxOpacityOnSlideBackgrounds.Click,
            RadioButtonHeaderImageLogo.Click, RadioButtonHeaderImageSponsor.Click, RadioButtonHeaderImageNone.Click,
            CheckBoxBottomImageLogo.Click, CheckBoxBottomImageSponsor.Click, RadioButtonImageBarSizeLarge.Click, RadioButtonImageBarSizeSmall.Click,
            CheckBoxRandomImageOrderBackground.Click, CheckBoxRandomImageOrderSponsor.Click,
            CheckBoxPlayerImagesMatchVotes.Click, CheckBoxPlayerImagesLeaderboards.Click, CheckBoxPlayerImagesFinalResults.Click,
            CheckBoxClubLogoMatchVotes.Click, CheckBoxClubLogoLeaderboards.Click, CheckBoxClubLogoFinalResults.Click, CheckBoxMediaAutoPlay.Click,
            RadioButtonFinalResultsPlayersToShow1.Click, RadioButtonFinalResultsPlayersToShow3.Click, RadioButtonFinalResultsPlayersToShow5.Click,
            RadioButtonFinalResultsPlayersToShowAll.Click, RadioButtonFinalResultsPlayersToShowSkip.Click,
            ComboBoxFontHeadings.SelectionChanged, ComboBoxFontVotes.SelectionChanged,
            CheckBoxFinalResultsWhenHidden.Click, CheckBoxAutoHideTotals.Click, TextBoxAutoHideTotalsRound.TextChanged,
            RadioButtonHideLeaderboardAlways.Click, RadioButtonHideLeaderboardTotalsHidden.Click, RadioButtonHideLeaderboardNever.Click,
            CheckBoxAutoRunStartOnLoad.Click, CheckBoxAutoRunPauseOnFinalResults.Click, CheckBoxAutoRunPauseOnCustomSlide.Click,
            CheckBoxAutoRunPauseOnNextPresentation.Click, TextBoxAutoRunInterval.TextChanged, CheckBoxPresenterControlsShowVotePreviews.Click
        If CurrentSettingsLoaded Then
            PrefChanged = True
        End If
    End Sub

    ''' <summary>
    ''' Runs alongside SetAsChanged for the same click. Ticking shows the round panel and resets the
    ''' round to 1, replacing any earlier number. Unticking only hides the panel, and
    ''' SavePreferences then stores -1 whatever the text box holds.
    ''' </summary>
    Private Sub CheckBoxAutoHideTotals_Click(sender As Object, e As RoutedEventArgs) Handles CheckBoxAutoHideTotals.Click
        If CheckBoxAutoHideTotals.IsChecked Then
            WrapPanelAutoHideTotalsRound.Visibility = Windows.Visibility.Visible
            TextBoxAutoHideTotalsRound.Text = 1
        Else
            WrapPanelAutoHideTotalsRound.Visibility = Windows.Visibility.Collapsed
        End If
    End Sub

    ''' <summary>
    ''' Restores the defaults in the preferences object, then reloads the controls from it. Because
    ''' LoadPreferences clears PrefChanged, PreferencesChanged reports False right after a reset,
    ''' and the status text is the only sign on screen that the values changed.
    ''' </summary>
    Private Sub HyperlinkResetToDefaults_Click(sender As Object, e As RoutedEventArgs) Handles HyperlinkResetToDefaults.Click
        Controller.Preferences().ResetToDefaults()
        LoadPreferences()
        TextBlockSaveResult.Text = "Preferences Reset To Defaults"
    End Sub

End Class
