' Event handlers for the preferences dialog. Hovering a test hyperlink previews the chosen
' background colours and white text, and leaving it removes the preview. The handlers also show or
' hide the auto-hide round input, route reset, save and cancel to LoadPreferences and
' SavePreferences, and mark the dialog as changed. The colour preview is split across two handlers
' that must stay in step: whatever MouseEnter paints, MouseLeave has to undo. The change flag
' PrefChanged is only raised once CurrentSettingsLoaded is true, so edits made while that flag is
' false are not counted.
Imports Newtonsoft.Json
Imports System.Text.RegularExpressions
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Interop
Imports Color = System.Windows.Media.Color
Imports PdfSharp.Pdf
Imports PdfSharp.Drawing


Partial Public Class PreferencesDialog
    Inherits UserControl

#Region "General"


#End Region

#Region "Colours"

    ''' <summary>
    ''' Previews the colour settings while the pointer is over the test hyperlink, without saving
    ''' anything. The background and the text colour are handled separately: an invalid hex value
    ''' skips only the background, and the white text is still applied.
    ''' </summary>
    Private Sub HyperlinkColorTest_MouseEnter(sender As Object, e As MouseEventArgs) Handles HyperlinkColorTest.MouseEnter
        ' Regex.IsMatch is unanchored, so the Length = 7 checks limit each box to exactly "#" plus
        ' six hex digits. For example, "#1A2B3C" has length 7 and passes, but "x#1A2B3C" matches
        ' the pattern with length 8 and fails. Both boxes must pass before either colour is used.
        ' VB's And evaluates all four tests, which is harmless here because none has side effects.
        If Regex.IsMatch(TextBoxBackgroundColour1.Text, "#[0-9a-fA-F]{6}") And TextBoxBackgroundColour1.Text.Length = 7 And Regex.IsMatch(TextBoxBackgroundColour2.Text, "#[0-9a-fA-F]{6}") And TextBoxBackgroundColour2.Text.Length = 7 Then
            ' IsChecked is a nullable Boolean, and a Nothing value is treated as False by If.
            If CheckBoxUseGradient.IsChecked Then
                ' The start point (0.5, 0) and end point (0.5, 1) are in relative coordinates,
                ' giving a vertical gradient with colour 1 at the top and colour 2 at the bottom.
                ' ConvertFromString returns Object, which is converted to Color implicitly here.
                GridWrapper.Background = New LinearGradientBrush(ColorConverter.ConvertFromString(TextBoxBackgroundColour1.Text), ColorConverter.ConvertFromString(TextBoxBackgroundColour2.Text), New Point(0.5, 0), New Point(0.5, 1))
            Else
                ' Without the gradient option, both stops use colour 1, so the brush paints a flat
                ' fill. Colour 2 is instead shown as the border colour on the next line.
                GridWrapper.Background = New LinearGradientBrush(ColorConverter.ConvertFromString(TextBoxBackgroundColour1.Text), ColorConverter.ConvertFromString(TextBoxBackgroundColour1.Text), New Point(0.5, 0), New Point(0.5, 1))
                BorderGrid.BorderBrush = New SolidColorBrush(ColorConverter.ConvertFromString(TextBoxBackgroundColour2.Text))
            End If
        End If

        ' Text colours are only changed for the white option; with black checked, every foreground
        ' is left as it is.
        If RadioButtonTextColourWhite.IsChecked Then
            ' Holds pure white (255, 255, 255) despite its name.
            Dim whiteSmoke = Color.FromRgb(255, 255, 255)

            ' Each control receives its own new brush. Any control added to this list also needs a
            ' matching line in HyperlinkColorTest_MouseLeave, or it stays white after the pointer
            ' leaves the hyperlink.
            CheckBoxFinalResultsWhenHidden.Foreground = New SolidColorBrush(whiteSmoke)
            CheckBoxAutoHideTotals.Foreground = New SolidColorBrush(whiteSmoke)
            TextBlockAutoHideTotals.Foreground = New SolidColorBrush(whiteSmoke)
            TextBlockHideTotalsDesc.Foreground = New SolidColorBrush(whiteSmoke)
            CheckBoxEnableAnimations.Foreground = New SolidColorBrush(whiteSmoke)
            CheckBoxShowInFullScreen.Foreground = New SolidColorBrush(whiteSmoke)
            GroupBoxRevealOrderHeader.Foreground = New SolidColorBrush(whiteSmoke)
            GroupBoxVotesBeforeReveal.Foreground = New SolidColorBrush(whiteSmoke)
            RadioButtonVotesBeforeRevealShow.Foreground = New SolidColorBrush(whiteSmoke)
            RadioButtonVotesBeforeRevealObscure.Foreground = New SolidColorBrush(whiteSmoke)
            RadioButtonVotesBeforeRevealHide.Foreground = New SolidColorBrush(whiteSmoke)
            CheckBoxHideButtons.Foreground = New SolidColorBrush(whiteSmoke)
            GroupBoxOffsets.Foreground = New SolidColorBrush(whiteSmoke)
            ' This square shows its colour through BorderBrush rather than Foreground, so the
            ' border is what gets recoloured.
            BorderOffsetSquare.BorderBrush = New SolidColorBrush(whiteSmoke)
            CheckBoxBottomImageLogo.Foreground = New SolidColorBrush(whiteSmoke)
            CheckBoxBottomImageSponsor.Foreground = New SolidColorBrush(whiteSmoke)
            RadioButtonHeaderImageLogo.Foreground = New SolidColorBrush(whiteSmoke)
            RadioButtonHeaderImageNone.Foreground = New SolidColorBrush(whiteSmoke)
            RadioButtonHeaderImageSponsor.Foreground = New SolidColorBrush(whiteSmoke)
            RadioButtonImageBarSizeLarge.Foreground = New SolidColorBrush(whiteSmoke)
            RadioButtonImageBarSizeSmall.Foreground = New SolidColorBrush(whiteSmoke)
            CheckBoxMediaAutoPlay.Foreground = New SolidColorBrush(whiteSmoke)
            TextBlockHeaderImage.Foreground = New SolidColorBrush(whiteSmoke)
            TextBlockBottomImage.Foreground = New SolidColorBrush(whiteSmoke)
            TextBlockBackgroundOpacity.Foreground = New SolidColorBrush(whiteSmoke)
            TextBlockImageBarSize.Foreground = New SolidColorBrush(whiteSmoke)
            TextBlockFontHeadings.Foreground = New SolidColorBrush(whiteSmoke)
            TextBlockFontVotes.Foreground = New SolidColorBrush(whiteSmoke)
            TextBlockHeadingGeneral.Foreground = New SolidColorBrush(whiteSmoke)
            TextBlockHeadingColours.Foreground = New SolidColorBrush(whiteSmoke)
            TextBlockHeadingImages.Foreground = New SolidColorBrush(whiteSmoke)
            TextBlockHeadingHideTotals.Foreground = New SolidColorBrush(whiteSmoke)
            TextBlockRandomImageOrder.Foreground = New SolidColorBrush(whiteSmoke)
            CheckBoxRandomImageOrderBackground.Foreground = New SolidColorBrush(whiteSmoke)
            CheckBoxRandomImageOrderSponsor.Foreground = New SolidColorBrush(whiteSmoke)
            CheckBoxPlayerImagesMatchVotes.Foreground = New SolidColorBrush(whiteSmoke)
            CheckBoxPlayerImagesLeaderboards.Foreground = New SolidColorBrush(whiteSmoke)
            CheckBoxPlayerImagesFinalResults.Foreground = New SolidColorBrush(whiteSmoke)
            TextBlockClubLogoHeading.Foreground = New SolidColorBrush(whiteSmoke)
            CheckBoxClubLogoMatchVotes.Foreground = New SolidColorBrush(whiteSmoke)
            CheckBoxClubLogoLeaderboards.Foreground = New SolidColorBrush(whiteSmoke)
            CheckBoxClubLogoFinalResults.Foreground = New SolidColorBrush(whiteSmoke)
            TextBlockMaxPlayers.Foreground = New SolidColorBrush(whiteSmoke)
            TextBlockMaxPlayersTip.Foreground = New SolidColorBrush(whiteSmoke)
            GroupBoxDisplayOrderHeader.Foreground = New SolidColorBrush(whiteSmoke)
            RadioButtonDisplayOrderDesc.Foreground = New SolidColorBrush(whiteSmoke)
            RadioButtonDisplayOrderAsc.Foreground = New SolidColorBrush(whiteSmoke)
            GroupBoxRevealOrderHeader.Foreground = New SolidColorBrush(whiteSmoke)
            RadioButtonRevealOrderDesc.Foreground = New SolidColorBrush(whiteSmoke)
            RadioButtonRevealOrderAsc.Foreground = New SolidColorBrush(whiteSmoke)
            TextBlockHideButtonsTip.Foreground = New SolidColorBrush(whiteSmoke)
            TextBlockPlayerImagesHeading.Foreground = New SolidColorBrush(whiteSmoke)
            TextBlockBackgroundColorsHeading.Foreground = New SolidColorBrush(whiteSmoke)
            TextBlockTextColourHeading.Foreground = New SolidColorBrush(whiteSmoke)
            RadioButtonTextColourBlack.Foreground = New SolidColorBrush(whiteSmoke)
            RadioButtonTextColourWhite.Foreground = New SolidColorBrush(whiteSmoke)
            CheckBoxUseGradient.Foreground = New SolidColorBrush(whiteSmoke)
            CheckBoxOpacityOnSlideBackgrounds.Foreground = New SolidColorBrush(whiteSmoke)
            RunOpacityOnSlideBackgroundTip.Foreground = New SolidColorBrush(whiteSmoke)
            TextBlockHeadingFinalResults.Foreground = New SolidColorBrush(whiteSmoke)
            TextBlockFinalResultsPlayersToShow.Foreground = New SolidColorBrush(whiteSmoke)
            RadioButtonFinalResultsPlayersToShow1.Foreground = New SolidColorBrush(whiteSmoke)
            RadioButtonFinalResultsPlayersToShow2.Foreground = New SolidColorBrush(whiteSmoke)
            RadioButtonFinalResultsPlayersToShow3.Foreground = New SolidColorBrush(whiteSmoke)
            RadioButtonFinalResultsPlayersToShow5.Foreground = New SolidColorBrush(whiteSmoke)
            RadioButtonFinalResultsPlayersToShowAll.Foreground = New SolidColorBrush(whiteSmoke)
            RadioButtonFinalResultsPlayersToShowSkip.Foreground = New SolidColorBrush(whiteSmoke)
            CheckBoxFinalResultsMultiScreen.Foreground = New SolidColorBrush(whiteSmoke)
            CheckBoxFinalResultsTitleBeforeReveal.Foreground = New SolidColorBrush(whiteSmoke)
            CheckBoxFinalResultsHideIneligibleOnFullLeaderboard.Foreground = New SolidColorBrush(whiteSmoke)
            GroupBoxHideLeaderboardHeading.Foreground = New SolidColorBrush(whiteSmoke)
            RadioButtonHideLeaderboardAlways.Foreground = New SolidColorBrush(whiteSmoke)
            RadioButtonHideLeaderboardTotalsHidden.Foreground = New SolidColorBrush(whiteSmoke)
            RadioButtonHideLeaderboardNever.Foreground = New SolidColorBrush(whiteSmoke)
            TextBlockHeadingAutoRun.Foreground = New SolidColorBrush(whiteSmoke)
            TextBlockAutoRunDesc.Foreground = New SolidColorBrush(whiteSmoke)
            CheckBoxAutoRunStartOnLoad.Foreground = New SolidColorBrush(whiteSmoke)
            CheckBoxAutoRunPauseOnFinalResults.Foreground = New SolidColorBrush(whiteSmoke)
            CheckBoxAutoRunPauseOnCustomSlide.Foreground = New SolidColorBrush(whiteSmoke)
            CheckBoxAutoRunPauseOnNextPresentation.Foreground = New SolidColorBrush(whiteSmoke)
            TextBlockAutoRunIntervalTip.Foreground = New SolidColorBrush(whiteSmoke)
            TextBlockAutoRunInterval.Foreground = New SolidColorBrush(whiteSmoke)
            TextBlockHeadingPresenterControls.Foreground = New SolidColorBrush(whiteSmoke)
            CheckBoxPresenterControlsShowVotePreviews.Foreground = New SolidColorBrush(whiteSmoke)

        End If
    End Sub


    ''' <summary>
    ''' Ends the preview. The background and border brushes are set to Nothing every time, even when
    ''' MouseEnter skipped them because a hex value was invalid.
    ''' </summary>
    Private Sub HyperlinkColorTest_MouseLeave(sender As Object, e As MouseEventArgs) Handles HyperlinkColorTest.MouseLeave
        GridWrapper.Background = Nothing
        BorderGrid.BorderBrush = Nothing
        ' Mirrors the condition in MouseEnter, so text is only repainted when the white option was
        ' the one previewed.
        If RadioButtonTextColourWhite.IsChecked Then
            Dim black = Color.FromRgb(0, 0, 0)
            ' Two shades are reapplied: the tip and description blocks get this grey (87, 87, 87)
            ' and every other control gets black. Keep that split when adding controls, or tips
            ' will lose their lighter look after a preview.
            Dim darkGrey = Color.FromRgb(87, 87, 87)

            CheckBoxFinalResultsWhenHidden.Foreground = New SolidColorBrush(black)
            CheckBoxAutoHideTotals.Foreground = New SolidColorBrush(black)
            TextBlockAutoHideTotals.Foreground = New SolidColorBrush(black)
            TextBlockHideTotalsDesc.Foreground = New SolidColorBrush(darkGrey)
            CheckBoxEnableAnimations.Foreground = New SolidColorBrush(black)
            CheckBoxShowInFullScreen.Foreground = New SolidColorBrush(black)
            GroupBoxVotesBeforeReveal.Foreground = New SolidColorBrush(black)
            RadioButtonVotesBeforeRevealShow.Foreground = New SolidColorBrush(black)
            RadioButtonVotesBeforeRevealObscure.Foreground = New SolidColorBrush(black)
            RadioButtonVotesBeforeRevealHide.Foreground = New SolidColorBrush(black)
            CheckBoxHideButtons.Foreground = New SolidColorBrush(black)
            GroupBoxOffsets.Foreground = New SolidColorBrush(black)
            ' Matches the BorderBrush change made in MouseEnter for this square.
            BorderOffsetSquare.BorderBrush = New SolidColorBrush(black)
            CheckBoxBottomImageLogo.Foreground = New SolidColorBrush(black)
            CheckBoxBottomImageSponsor.Foreground = New SolidColorBrush(black)
            RadioButtonHeaderImageLogo.Foreground = New SolidColorBrush(black)
            RadioButtonHeaderImageNone.Foreground = New SolidColorBrush(black)
            RadioButtonHeaderImageSponsor.Foreground = New SolidColorBrush(black)
            RadioButtonImageBarSizeLarge.Foreground = New SolidColorBrush(black)
            RadioButtonImageBarSizeSmall.Foreground = New SolidColorBrush(black)
            TextBlockRandomImageOrder.Foreground = New SolidColorBrush(black)
            CheckBoxMediaAutoPlay.Foreground = New SolidColorBrush(black)
            TextBlockHeaderImage.Foreground = New SolidColorBrush(black)
            TextBlockBottomImage.Foreground = New SolidColorBrush(black)
            TextBlockBackgroundOpacity.Foreground = New SolidColorBrush(black)
            TextBlockImageBarSize.Foreground = New SolidColorBrush(black)
            TextBlockFontHeadings.Foreground = New SolidColorBrush(black)
            TextBlockFontVotes.Foreground = New SolidColorBrush(black)
            TextBlockHeadingGeneral.Foreground = New SolidColorBrush(black)
            TextBlockHeadingColours.Foreground = New SolidColorBrush(black)
            TextBlockHeadingImages.Foreground = New SolidColorBrush(black)
            TextBlockHeadingHideTotals.Foreground = New SolidColorBrush(black)
            CheckBoxRandomImageOrderBackground.Foreground = New SolidColorBrush(black)
            CheckBoxRandomImageOrderSponsor.Foreground = New SolidColorBrush(black)
            CheckBoxPlayerImagesMatchVotes.Foreground = New SolidColorBrush(black)
            CheckBoxPlayerImagesLeaderboards.Foreground = New SolidColorBrush(black)
            CheckBoxPlayerImagesFinalResults.Foreground = New SolidColorBrush(black)
            TextBlockClubLogoHeading.Foreground = New SolidColorBrush(black)
            CheckBoxClubLogoMatchVotes.Foreground = New SolidColorBrush(black)
            CheckBoxClubLogoLeaderboards.Foreground = New SolidColorBrush(black)
            CheckBoxClubLogoFinalResults.Foreground = New SolidColorBrush(black)
            TextBlockMaxPlayers.Foreground = New SolidColorBrush(black)
            ' One of the tip blocks that gets grey rather than black.
            TextBlockMaxPlayersTip.Foreground = New SolidColorBrush(darkGrey)
            GroupBoxDisplayOrderHeader.Foreground = New SolidColorBrush(black)
            RadioButtonDisplayOrderDesc.Foreground = New SolidColorBrush(black)
            RadioButtonDisplayOrderAsc.Foreground = New SolidColorBrush(black)
            GroupBoxRevealOrderHeader.Foreground = New SolidColorBrush(black)
            RadioButtonRevealOrderDesc.Foreground = New SolidColorBrush(black)
            RadioButtonRevealOrderAsc.Foreground = New SolidColorBrush(black)
            TextBlockHideButtonsTip.Foreground = New SolidColorBrush(darkGrey)
            TextBlockPlayerImagesHeading.Foreground = New SolidColorBrush(black)
            TextBlockBackgroundColorsHeading.Foreground = New SolidColorBrush(black)
            TextBlockTextColourHeading.Foreground = New SolidColorBrush(black)
            RadioButtonTextColourBlack.Foreground = New SolidColorBrush(black)
            RadioButtonTextColourWhite.Foreground = New SolidColorBrush(black)
            CheckBoxUseGradient.Foreground = New SolidColorBrush(black)
            CheckBoxOpacityOnSlideBackgrounds.Foreground = New SolidColorBrush(black)
            ' The Run inside the opacity tip is reset on its own, because its foreground was set
            ' directly during the preview.
            RunOpacityOnSlideBackgroundTip.Foreground = New SolidColorBrush(darkGrey)
            TextBlockHeadingFinalResults.Foreground = New SolidColorBrush(black)
            TextBlockFinalResultsPlayersToShow.Foreground = New SolidColorBrush(black)
            RadioButtonFinalResultsPlayersToShow1.Foreground = New SolidColorBrush(black)
            RadioButtonFinalResultsPlayersToShow2.Foreground = New SolidColorBrush(black)
            RadioButtonFinalResultsPlayersToShow3.Foreground = New SolidColorBrush(black)
            RadioButtonFinalResultsPlayersToShow5.Foreground = New SolidColorBrush(black)
            RadioButtonFinalResultsPlayersToShowAll.Foreground = New SolidColorBrush(black)
            RadioButtonFinalResultsPlayersToShowSkip.Foreground = New SolidColorBrush(black)
            CheckBoxFinalResultsMultiScreen.Foreground = New SolidColorBrush(black)
            CheckBoxFinalResultsTitleBeforeReveal.Foreground = New SolidColorBrush(black)
            CheckBoxFinalResultsHideIneligibleOnFullLeaderboard.Foreground = New SolidColorBrush(black)
            GroupBoxHideLeaderboardHeading.Foreground = New SolidColorBrush(black)
            RadioButtonHideLeaderboardAlways.Foreground = New SolidColorBrush(black)
            RadioButtonHideLeaderboardTotalsHidden.Foreground = New SolidColorBrush(black)
            RadioButtonHideLeaderboardNever.Foreground = New SolidColorBrush(black)
            TextBlockHeadingAutoRun.Foreground = New SolidColorBrush(black)
            TextBlockAutoRunDesc.Foreground = New SolidColorBrush(darkGrey)
            CheckBoxAutoRunStartOnLoad.Foreground = New SolidColorBrush(black)
            CheckBoxAutoRunPauseOnFinalResults.Foreground = New SolidColorBrush(black)
            CheckBoxAutoRunPauseOnCustomSlide.Foreground = New SolidColorBrush(black)
            CheckBoxAutoRunPauseOnNextPresentation.Foreground = New SolidColorBrush(black)
            TextBlockAutoRunIntervalTip.Foreground = New SolidColorBrush(darkGrey)
            TextBlockAutoRunInterval.Foreground = New SolidColorBrush(black)
            TextBlockHeadingPresenterControls.Foreground = New SolidColorBrush(black)
            CheckBoxPresenterControlsShowVotePreviews.Foreground = New SolidColorBrush(black)

        End If
    End Sub


#End Region

    ''' <summary>
    ''' This Click is also listed on SetAsChanged, so both handlers run for the same click. Checking
    ''' the box reveals the round input and forces it to "1", overwriting any earlier value. The
    ''' assignment also raises TextBoxAutoHideTotalsRound.TextChanged, which SetAsChanged handles as
    ''' well.
    ''' </summary>
    Private Sub CheckBoxAutoHideTotals_Click(sender As Object, e As RoutedEventArgs) Handles CheckBoxAutoHideTotals.Click
        If CheckBoxAutoHideTotals.IsChecked Then
            WrapPanelAutoHideTotalsRound.Visibility = Visibility.Visible
            ' The integer 1 is implicitly converted to the string "1".
            TextBoxAutoHideTotalsRound.Text = 1
        Else
            ' Hidden keeps the panel's layout space, so the surrounding controls do not shift when
            ' it disappears.
            WrapPanelAutoHideTotalsRound.Visibility = Visibility.Hidden
        End If
    End Sub

    ''' <summary>
    ''' Order matters: the stored preferences are reset first, and then LoadPreferences copies them
    ''' into the controls. Swapping the two steps would display the old values under a reset
    ''' message.
    ''' </summary>
    Private Sub HyperlinkResetToDefaults_Click(sender As Object, e As RoutedEventArgs) Handles HyperlinkResetToDefaults.Click
        Controller.Preferences().ResetToDefaults()
        Call LoadPreferences()
        ' The confirmation is written after the reload, so it reflects the state now shown in the
        ' controls.
        TextBlockSaveResult.Text = "Preferences Reset To Defaults"
    End Sub

    ''' <summary>
    ''' All reading, validation and storing of the control values is left to SavePreferences.
    ''' </summary>
    Private Sub ButtonSave_Click(sender As Object, e As RoutedEventArgs) Handles ButtonSave.Click
        SavePreferences()
    End Sub

    ''' <summary>
    ''' Puts the stored preferences back into the controls, dropping any unsaved edits.
    ''' </summary>
    Private Sub ButtonCancel_Click(sender As Object, e As RoutedEventArgs) Handles ButtonCancel.Click
        LoadPreferences()
    End Sub

    ''' <summary>
    ''' A single parameterless handler shared by every editable control; VB's relaxed delegate
    ''' matching allows it to handle Click, TextChanged, SelectionChanged and ValueChanged events
    ''' alike. A control missing from this Handles list will not mark the dialog as changed when it
    ''' is edited.
    ''' </summary>
    Private Sub SetAsChanged() Handles CheckBoxShowInFullScreen.Click, CheckBoxHideButtons.Click, CheckBoxEnableAnimations.Click,
            RadioButtonVotesBeforeRevealShow.Click, RadioButtonVotesBeforeRevealObscure.Click, RadioButtonVotesBeforeRevealHide.Click,
            RadioButtonDisplayOrderAsc.Click, RadioButtonDisplayOrderDesc.Click, RadioButtonRevealOrderAsc.Click, RadioButtonRevealOrderDesc.Click,
            TextBoxMaxPlayers.TextChanged, ComboBoxFontHeadings.SelectionChanged, ComboBoxFontVotes.SelectionChanged,
            TextBoxOffsetLeft.TextChanged, TextBoxOffsetTop.TextChanged, TextBoxOffsetRight.TextChanged, TextBoxOffsetBottom.TextChanged,
            CheckBoxStartOnLeaderboardMidPresentation.Click, TextBoxBackgroundColour1.TextChanged, TextBoxBackgroundColour2.TextChanged,
            CheckBoxUseGradient.Click, RadioButtonTextColourBlack.Click, RadioButtonTextColourWhite.Click,
            SliderBackgroundOpacity.ValueChanged, CheckBoxOpacityOnSlideBackgrounds.Click,
            RadioButtonHeaderImageLogo.Click, RadioButtonHeaderImageSponsor.Click, RadioButtonHeaderImageNone.Click,
            CheckBoxBottomImageLogo.Click, CheckBoxBottomImageSponsor.Click, RadioButtonImageBarSizeLarge.Click, RadioButtonImageBarSizeSmall.Click,
            CheckBoxRandomImageOrderBackground.Click, CheckBoxRandomImageOrderSponsor.Click,
            CheckBoxPlayerImagesMatchVotes.Click, CheckBoxPlayerImagesLeaderboards.Click, CheckBoxPlayerImagesFinalResults.Click,
            CheckBoxClubLogoMatchVotes.Click, CheckBoxClubLogoLeaderboards.Click, CheckBoxClubLogoFinalResults.Click, CheckBoxMediaAutoPlay.Click,
            RadioButtonFinalResultsPlayersToShow1.Click, RadioButtonFinalResultsPlayersToShow2.Click, RadioButtonFinalResultsPlayersToShow3.Click,
            RadioButtonFinalResultsPlayersToShow5.Click, RadioButtonFinalResultsPlayersToShowAll.Click, RadioButtonFinalResultsPlayersToShowSkip.Click,
            CheckBoxFinalResultsMultiScreen.Click, CheckBoxFinalResultsTitleBeforeReveal.Click, CheckBoxFinalResultsHideIneligibleOnFullLeaderboard.Click,
            CheckBoxFinalResultsWhenHidden.Click, CheckBoxAutoHideTotals.Click, TextBoxAutoHideTotalsRound.TextChanged,
            RadioButtonHideLeaderboardAlways.Click, RadioButtonHideLeaderboardTotalsHidden.Click, RadioButtonHideLeaderboardNever.Click,
            CheckBoxAutoRunStartOnLoad.Click, CheckBoxAutoRunPauseOnFinalResults.Click, CheckBoxAutoRunPauseOnCustomSlide.Click,
            CheckBoxAutoRunPauseOnNextPresentation.Click, TextBoxAutoRunInterval.TextChanged, CheckBoxPresenterControlsShowVotePreviews.Click
        ' Changes raised while CurrentSettingsLoaded is False are ignored, so events from filling
        ' the controls during loading do not count as user edits. The flag is only ever set to
        ' True here and is never cleared.
        If CurrentSettingsLoaded Then
            PrefChanged = True
        End If
    End Sub


End Class
