' Copies the stored values from Controller.Preferences() into the dialog's check boxes, radio
' buttons, text boxes, slider and combo boxes, and keeps two colour preview rectangles in step
' with their hex text boxes. LoadPreferences sets CurrentSettingsLoaded to False before touching
' any control and back to True only at the very end, and clears PrefChanged just before that.
' Colour text changes flow one way: typing, or a value written back by the colour picker handlers,
' raises TextChanged. That handler repaints the matching rectangle, falling back to white for
' anything that is not exactly "#RRGGBB".
Imports System.Text.RegularExpressions
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Partial Public Class PreferencesDialog
    Inherits System.Windows.Controls.UserControl

    Public Sub LoadPreferences()
        ' Cleared first so the flag stays False for the whole time the controls below are being
        ' assigned. Setting IsChecked, Text or SelectedValue can raise the controls' change events
        ' during that time.
        CurrentSettingsLoaded = False

        CheckBoxFinalResultsWhenHidden.IsChecked = Controller.Preferences().FinalResultsWhenHidden

        ' A round number above zero means the option is on. For example, 3 checks the box, shows
        ' the panel and puts "3" in the text box. Zero or a negative value unchecks the box and
        ' hides the panel without clearing the text box. Hidden, unlike Collapsed, keeps the
        ' panel's layout space.
        If Controller.Preferences().AutoHideTotalsRound > 0 Then
            CheckBoxAutoHideTotals.IsChecked = True
            WrapPanelAutoHideTotalsRound.Visibility = Visibility.Visible
            ' The number is assigned to Text through Visual Basic's implicit conversion to String.
            TextBoxAutoHideTotalsRound.Text = Controller.Preferences().AutoHideTotalsRound
        Else
            CheckBoxAutoHideTotals.IsChecked = False
            WrapPanelAutoHideTotalsRound.Visibility = Visibility.Hidden
        End If

        ' Only the three exact strings are recognised. Any other value checks none of these
        ' buttons and leaves whatever the group already showed. The same pattern holds for every
        ' string-coded radio group below.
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
        ' MaxPlayers and the four offsets below are shown as text via implicit conversion. They
        ' are not validated here.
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
        If Controller.Preferences().HeaderImage = "Logo" Then
            RadioButtonHeaderImageLogo.IsChecked = True
        ElseIf Controller.Preferences().HeaderImage = "Sponsor" Then
            RadioButtonHeaderImageSponsor.IsChecked = True
        ElseIf Controller.Preferences().HeaderImage = "None" Then
            RadioButtonHeaderImageNone.IsChecked = True
        End If

        ' BottomImage is tested by substring rather than equality, so a single value containing
        ' both words checks both boxes. Each box is set explicitly on both branches, so an earlier
        ' state is always overwritten.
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

        TextBoxBackgroundColour1.Text = Controller.Preferences().ThemeColour1
        TextBoxBackgroundColour2.Text = Controller.Preferences().ThemeColour2
        CheckBoxUseGradient.IsChecked = Controller.Preferences().UseGradient
        ' Text colour is matched as ARGB hex for opaque black or opaque white only. Any other
        ' stored colour leaves both radio buttons unchanged.
        If Controller.Preferences().TextColour = "#FF000000" Then
            RadioButtonTextColourBlack.IsChecked = True
        ElseIf Controller.Preferences().TextColour = "#FFFFFFFF" Then
            RadioButtonTextColourWhite.IsChecked = True
        End If
        SliderBackgroundOpacity.Value = Controller.Preferences().BackgroundOpacity
        CheckBoxOpacityOnSlideBackgrounds.IsChecked = Controller.Preferences().OpacityOnSlideBackgrounds

        ' The number is mapped to a button: 1, 2, 3 and 5 select their own button, 0 selects "All"
        ' and -1 selects "Skip". A value such as 4 selects nothing and keeps the previous choice.
        If Controller.Preferences().FinalResultsPlayersToShow = 1 Then
            RadioButtonFinalResultsPlayersToShow1.IsChecked = True
        ElseIf Controller.Preferences().FinalResultsPlayersToShow = 2 Then
            RadioButtonFinalResultsPlayersToShow2.IsChecked = True
        ElseIf Controller.Preferences().FinalResultsPlayersToShow = 3 Then
            RadioButtonFinalResultsPlayersToShow3.IsChecked = True
        ElseIf Controller.Preferences().FinalResultsPlayersToShow = 5 Then
            RadioButtonFinalResultsPlayersToShow5.IsChecked = True
        ElseIf Controller.Preferences().FinalResultsPlayersToShow = 0 Then
            RadioButtonFinalResultsPlayersToShowAll.IsChecked = True
        ElseIf Controller.Preferences().FinalResultsPlayersToShow = -1 Then
            RadioButtonFinalResultsPlayersToShowSkip.IsChecked = True
        End If

        CheckBoxFinalResultsMultiScreen.IsChecked = Controller.Preferences().FinalResultsMultiScreen
        CheckBoxFinalResultsTitleBeforeReveal.IsChecked = Controller.Preferences().FinalResultsTitleBeforeReveal
        CheckBoxFinalResultsHideIneligibleOnFullLeaderboard.IsChecked = Controller.Preferences().FinalResultsHideIneligibleOnFullLeaderboard

        ' Selection works only if the combo box items expose a value equal to the stored font
        ' name. A name with no matching item leaves nothing selected.
        ComboBoxFontHeadings.SelectedValue = Controller.Preferences().FontHeadings
        ComboBoxFontVotes.SelectedValue = Controller.Preferences().FontVotes

        TextBoxAutoRunInterval.Text = Controller.Preferences().AutoRunInterval
        CheckBoxAutoRunStartOnLoad.IsChecked = Controller.Preferences().AutoRunStartOnLoad
        CheckBoxAutoRunPauseOnFinalResults.IsChecked = Controller.Preferences().AutoRunPauseOnFinalResults
        CheckBoxAutoRunPauseOnCustomSlide.IsChecked = Controller.Preferences().AutoRunPauseOnCustomSlide
        CheckBoxAutoRunPauseOnNextPresentation.IsChecked = Controller.Preferences().AutoRunPauseOnNextPresentation

        CheckBoxPresenterControlsShowVotePreviews.IsChecked = Controller.Preferences().PresenterControlsShowVotePreviews

        ' Reset only after every control has been assigned, so the dialog starts out marked as
        ' unchanged whatever events fired during loading. CurrentSettingsLoaded becomes True last.
        PrefChanged = False
        CurrentSettingsLoaded = True
    End Sub

    Private Sub TextBoxBackgroundColour1_TextChanged(sender As Object, e As TextChangedEventArgs) Handles TextBoxBackgroundColour1.TextChanged
        ' The pattern is not anchored, so the length test of 7 is what limits a match to "#" plus
        ' exactly six hex digits. For example, "#1A2B3C" paints that colour, while "#1A2B3" or
        ' "x#1A2B3C" paints white. sender is typed Object, so sender.Text is resolved by late
        ' binding.
        If Regex.IsMatch(sender.Text, "#[0-9a-fA-F]{6}") And sender.Text.Length = 7 Then
            RectangleBackgroundColour1.Fill = (New BrushConverter).ConvertFrom(sender.Text)
        Else
            RectangleBackgroundColour1.Fill = (New BrushConverter).ConvertFrom("#ffffff")
        End If
    End Sub

    ''' <summary>
    ''' Same rule as the first colour box, applied to the second preview rectangle.
    ''' </summary>
    Private Sub TextBoxBackgroundColour2_TextChanged(sender As Object, e As TextChangedEventArgs) Handles TextBoxBackgroundColour2.TextChanged
        If Regex.IsMatch(sender.Text, "#[0-9a-fA-F]{6}") And sender.Text.Length = 7 Then
            RectangleBackgroundColour2.Fill = (New BrushConverter).ConvertFrom(sender.Text)
        Else
            RectangleBackgroundColour2.Fill = (New BrushConverter).ConvertFrom("#ffffff")
        End If
    End Sub

    ''' <summary>
    ''' Opens the colour picker on the colour the preview shows, then writes the chosen colour back
    ''' as "#RRGGBB". The TextChanged handler then refreshes the preview.
    ''' </summary>
    Private Sub RectangleBackgroundColor1_MouseLeftButtonUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles RectangleBackgroundColour1.MouseLeftButtonUp
        ' Invalid or partial text in the box makes the picker open on white instead of failing in
        ' FromHtml.
        Dim ColorDialogControl As New Forms.ColorDialog With {
            .FullOpen = True,
            .Color = System.Drawing.ColorTranslator.FromHtml(If(Regex.IsMatch(TextBoxBackgroundColour1.Text, "#[0-9a-fA-F]{6}") And TextBoxBackgroundColour1.Text.Length = 7, TextBoxBackgroundColour1.Text, "#ffffff"))
        }
        ' The dialog's result is not inspected. On cancel, Color still holds the starting value,
        ' and that value is written back unchanged.
        ColorDialogControl.ShowDialog()
        ' ToArgb packs alpha, red, green and blue into one Integer, and "X" formats it as eight
        ' hex digits for an opaque colour. For example, opaque red gives "FFFF0000"; Substring(2)
        ' drops the alpha pair, leaving "#FF0000".
        Dim HexString = ColorDialogControl.Color.ToArgb().ToString("X")
        TextBoxBackgroundColour1.Text = "#" & HexString.Substring(2)
    End Sub
    ''' <summary>
    ''' Mirrors the first rectangle's handler for the second colour: it opens the picker on the
    ''' second text box's colour and writes the result back as "#RRGGBB".
    ''' </summary>
    Private Sub RectangleBackgroundColor2_MouseLeftButtonUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles RectangleBackgroundColour2.MouseLeftButtonUp
        Dim ColorDialogControl As New Forms.ColorDialog With {
            .FullOpen = True,
            .Color = System.Drawing.ColorTranslator.FromHtml(If(Regex.IsMatch(TextBoxBackgroundColour2.Text, "#[0-9a-fA-F]{6}") And TextBoxBackgroundColour2.Text.Length = 7, TextBoxBackgroundColour2.Text, "#ffffff"))
        }
        ColorDialogControl.ShowDialog()
        Dim HexString = ColorDialogControl.Color.ToArgb().ToString("X")
        TextBoxBackgroundColour2.Text = "#" & HexString.Substring(2)
    End Sub
End Class
