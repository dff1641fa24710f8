' Switches which preference panel the dialog shows, and copies the dialog's control values into
' the controller's preferences object before saving it. ChangePreferenceGroup collapses all seven
' group panels and then reveals the one whose caption matches the clicked control. SavePreferences
' turns each checkbox, radio group, text box, slider and combo box into a flag, number or fixed
' string on Controller.Preferences(). It checks numeric and colour text first, then asks the
' preferences object to persist itself and clears PrefChanged, which PreferencesChanged reports.
' Both methods catch any exception, log it with a context label through Controller.LogEvent and
' show it in a message box instead of passing it on.
Imports System.Windows
Imports System.Windows.Controls.Primitives
Imports System.Windows.Media.Animation
Imports System.Text.RegularExpressions

Partial Public Class PreferencesDialog
    Inherits System.Windows.Controls.UserControl

    ''' <summary>
    ''' Every panel is collapsed first so that at most one group is visible afterwards; sender is
    ''' late-bound, so a sender without a Content member throws and ends in the Catch block.
    ''' </summary>
    Private Sub ChangePreferenceGroup(sender As Object, e As EventArgs)
        Try
            StackPanelPreferenceGroupGeneral.Visibility = Visibility.Collapsed
            StackPanelPreferenceGroupColours.Visibility = Visibility.Collapsed
            StackPanelPreferenceGroupImages.Visibility = Visibility.Collapsed
            StackPanelPreferenceGroupFinalResults.Visibility = Visibility.Collapsed
            StackPanelPreferenceGroupHideVoteTotals.Visibility = Visibility.Collapsed
            StackPanelPreferenceGroupAutoRun.Visibility = Visibility.Collapsed
            StackPanelPreferenceGroupPresentorControls.Visibility = Visibility.Collapsed

            ' Content is compared with exact captions: a sender showing "Final Results" reveals
            ' the final-results panel, while a caption matching no Case leaves every panel
            ' collapsed.
            Select Case sender.Content
                Case "General"
                    StackPanelPreferenceGroupGeneral.Visibility = Visibility.Visible
                Case "Colours"
                    StackPanelPreferenceGroupColours.Visibility = Visibility.Visible
                Case "Images"
                    StackPanelPreferenceGroupImages.Visibility = Visibility.Visible
                Case "Final Results"
                    StackPanelPreferenceGroupFinalResults.Visibility = Visibility.Visible
                Case "Hide Vote Totals"
                    StackPanelPreferenceGroupHideVoteTotals.Visibility = Visibility.Visible
                Case "AutoRun"
                    StackPanelPreferenceGroupAutoRun.Visibility = Visibility.Visible
                Case "Presentor Controls"
                    StackPanelPreferenceGroupPresentorControls.Visibility = Visibility.Visible
            End Select
        Catch ex As Exception
            ' The context label identifies which dialog action failed in the event log before the
            ' user sees the message.
            Me.Controller.LogEvent("PreferencesDialog - Change Preference Group", ex.Message)
            System.Windows.Forms.MessageBox.Show("Error: " & ex.Message, "Error")
        End Try
    End Sub

    ''' <summary>
    ''' Reports whether there are unsaved edits; a successful SavePreferences in this class sets the
    ''' flag back to False.
    ''' </summary>
    Public Function PreferencesChanged() As Boolean
        Return PrefChanged
    End Function

    ''' <summary>
    ''' Assignments go straight onto the live preferences object one at a time, so an exception
    ''' partway through leaves the earlier fields updated in memory. In that case the persist call
    ''' at the end is skipped and PrefChanged keeps its value.
    ''' </summary>
    Public Sub SavePreferences()
        Try
            Me.Controller.Preferences().FinalResultsWhenHidden = CheckBoxFinalResultsWhenHidden.IsChecked

            ' AutoHideTotalsRound packs on/off and the round into one integer: unchecked gives -1
            ' whatever the text; checked with "3" gives 3; checked with "abc" gives 1. Text such
            ' as "99999999999" passes IsNumeric but makes CInt overflow, which is caught below.
            If CheckBoxAutoHideTotals.IsChecked Then
                If IsNumeric(TextBoxAutoHideTotalsRound.Text) Then
                    Me.Controller.Preferences().AutoHideTotalsRound = CInt(TextBoxAutoHideTotalsRound.Text)
                Else
                    Me.Controller.Preferences().AutoHideTotalsRound = 1
                End If
            Else
                Me.Controller.Preferences().AutoHideTotalsRound = -1
            End If

            ' If none of the three buttons is checked, HideLeaderboard keeps its previous value.
            If RadioButtonHideLeaderboardAlways.IsChecked Then
                Me.Controller.Preferences().HideLeaderboard = "Always"
            ElseIf RadioButtonHideLeaderboardTotalsHidden.IsChecked Then
                Me.Controller.Preferences().HideLeaderboard = "WhenTotalsHidden"
            ElseIf RadioButtonHideLeaderboardNever.IsChecked Then
                Me.Controller.Preferences().HideLeaderboard = "Never"
            End If

            Me.Controller.Preferences().UseAnimations = CheckBoxEnableAnimations.IsChecked
            Me.Controller.Preferences().FullScreen = CheckBoxShowInFullScreen.IsChecked
            Me.Controller.Preferences().HideButtons = CheckBoxHideButtons.IsChecked
            Me.Controller.Preferences().StartOnLeaderboardMidPresentation = CheckBoxStartOnLeaderboardMidPresentation.IsChecked

            ' Same rule as the leaderboard group: with no button checked, the stored
            ' VotesBeforeReveal is left alone.
            If RadioButtonVotesBeforeRevealShow.IsChecked Then
                Me.Controller.Preferences().VotesBeforeReveal = "Show"
            ElseIf RadioButtonVotesBeforeRevealObscure.IsChecked Then
                Me.Controller.Preferences().VotesBeforeReveal = "Obscure"
            ElseIf RadioButtonVotesBeforeRevealHide.IsChecked Then
                Me.Controller.Preferences().VotesBeforeReveal = "Hide"
            End If

            ' Non-numeric text leaves MaxPlayers unchanged instead of resetting it; CInt rounds
            ' fractions, so "7.5" stores 8.
            If IsNumeric(TextBoxMaxPlayers.Text) Then
                Me.Controller.Preferences().MaxPlayers = CInt(TextBoxMaxPlayers.Text)
            End If

            If RadioButtonDisplayOrderDesc.IsChecked Then
                Me.Controller.Preferences().DisplayOrder = "Desc"
            ElseIf RadioButtonDisplayOrderAsc.IsChecked Then
                Me.Controller.Preferences().DisplayOrder = "Asc"
            End If

            If RadioButtonRevealOrderDesc.IsChecked Then
                Me.Controller.Preferences().RevealOrder = "Desc"
            ElseIf RadioButtonRevealOrderAsc.IsChecked Then
                Me.Controller.Preferences().RevealOrder = "Asc"
            End If

            ' Each offset is only overwritten when its text is numeric, and IsNumeric accepts a
            ' sign, so "-10" is stored as -10.
            If IsNumeric(TextBoxOffsetLeft.Text) Then
                Me.Controller.Preferences().OffsetLeft = CInt(TextBoxOffsetLeft.Text)
            End If

            If IsNumeric(TextBoxOffsetTop.Text) Then
                Me.Controller.Preferences().OffsetTop = CInt(TextBoxOffsetTop.Text)
            End If

            If IsNumeric(TextBoxOffsetRight.Text) Then
                Me.Controller.Preferences().OffsetRight = CInt(TextBoxOffsetRight.Text)
            End If

            If IsNumeric(TextBoxOffsetBottom.Text) Then
                Me.Controller.Preferences().OffsetBottom = CInt(TextBoxOffsetBottom.Text)
            End If

            Me.Controller.Preferences().RandomImageOrderBackground = CheckBoxRandomImageOrderBackground.IsChecked
            Me.Controller.Preferences().RandomImageOrderSponsor = CheckBoxRandomImageOrderSponsor.IsChecked
            Me.Controller.Preferences().PlayerImagesMatchVotes = CheckBoxPlayerImagesMatchVotes.IsChecked
            Me.Controller.Preferences().PlayerImagesLeaderboards = CheckBoxPlayerImagesLeaderboards.IsChecked
            Me.Controller.Preferences().PlayerImagesFinalResults = CheckBoxPlayerImagesFinalResults.IsChecked
            Me.Controller.Preferences().ClubLogoMatchVotes = CheckBoxClubLogoMatchVotes.IsChecked
            Me.Controller.Preferences().ClubLogoLeaderboards = CheckBoxClubLogoLeaderboards.IsChecked
            Me.Controller.Preferences().ClubLogoFinalResults = CheckBoxClubLogoFinalResults.IsChecked

            ' Unlike the other radio groups, this one has a fallback: with neither button checked
            ' the header becomes "None" rather than keeping its old value.
            If RadioButtonHeaderImageLogo.IsChecked Then
                Me.Controller.Preferences().HeaderImage = "Logo"
            ElseIf RadioButtonHeaderImageSponsor.IsChecked Then
                Me.Controller.Preferences().HeaderImage = "Sponsor"
            Else
                Me.Controller.Preferences().HeaderImage = "None"
            End If

            ' Both boxes are encoded as a comma-joined list: both checked gives "Logo,Sponsor",
            ' one gives just that name, neither gives "None".
            If CheckBoxBottomImageLogo.IsChecked And CheckBoxBottomImageSponsor.IsChecked Then
                Me.Controller.Preferences().BottomImage = "Logo,Sponsor"
            ElseIf CheckBoxBottomImageLogo.IsChecked Then
                Me.Controller.Preferences().BottomImage = "Logo"
            ElseIf CheckBoxBottomImageSponsor.IsChecked Then
                Me.Controller.Preferences().BottomImage = "Sponsor"
            Else
                Me.Controller.Preferences().BottomImage = "None"
            End If

            If RadioButtonImageBarSizeLarge.IsChecked Then
                Me.Controller.Preferences().ImageBarSize = "Large"
            ElseIf RadioButtonImageBarSizeSmall.IsChecked Then
                Me.Controller.Preferences().ImageBarSize = "Small"
            End If

            Me.Controller.Preferences().MediaAutoPlay = CheckBoxMediaAutoPlay.IsChecked

            ' The pattern is not anchored, so the length check of 7 is what forces the whole text
            ' to be the match. "#12AB3F" is accepted, while "x#12AB3F" (length 8) and "#12AB3" are
            ' rejected, and a rejected value leaves the previous colour in place.
            If Regex.IsMatch(TextBoxBackgroundColour1.Text, "#[0-9a-fA-F]{6}") And (TextBoxBackgroundColour1.Text.Length = 7) Then
                Me.Controller.Preferences().ThemeColour1 = TextBoxBackgroundColour1.Text
            End If

            ' Same validation as the first colour, applied to the second theme colour.
            If Regex.IsMatch(TextBoxBackgroundColour2.Text, "#[0-9a-fA-F]{6}") And (TextBoxBackgroundColour2.Text.Length = 7) Then
                Me.Controller.Preferences().ThemeColour2 = TextBoxBackgroundColour2.Text
            End If

            Me.Controller.Preferences().UseGradient = CheckBoxUseGradient.IsChecked

            ' WPF Color.ToString yields the #AARRGGBB form, so the stored text is "#FF000000" for
            ' black and "#FFFFFFFF" otherwise, including when the black button is unchecked for
            ' any reason.
            If RadioButtonTextColourBlack.IsChecked Then
                Me.Controller.Preferences().TextColour = System.Windows.Media.Color.FromRgb(0, 0, 0).ToString
            Else
                Me.Controller.Preferences().TextColour = System.Windows.Media.Color.FromRgb(255, 255, 255).ToString
            End If

            ' The slider's Double value is stored as it stands, with no rounding here.
            Me.Controller.Preferences().BackgroundOpacity = SliderBackgroundOpacity.Value
            Me.Controller.Preferences().OpacityOnSlideBackgrounds = CheckBoxOpacityOnSlideBackgrounds.IsChecked

            ' Count encoding: the 1, 2, 3 and 5 buttons store their number, "All" stores 0 and
            ' "Skip" stores -1. With no button checked, the previous count is kept.
            If RadioButtonFinalResultsPlayersToShow1.IsChecked Then
                Me.Controller.Preferences().FinalResultsPlayersToShow = 1
            ElseIf RadioButtonFinalResultsPlayersToShow2.IsChecked Then
                Me.Controller.Preferences().FinalResultsPlayersToShow = 2
            ElseIf RadioButtonFinalResultsPlayersToShow3.IsChecked Then
                Me.Controller.Preferences().FinalResultsPlayersToShow = 3
            ElseIf RadioButtonFinalResultsPlayersToShow5.IsChecked Then
                Me.Controller.Preferences().FinalResultsPlayersToShow = 5
            ElseIf RadioButtonFinalResultsPlayersToShowAll.IsChecked Then
                Me.Controller.Preferences().FinalResultsPlayersToShow = 0
            ElseIf RadioButtonFinalResultsPlayersToShowSkip.IsChecked Then
                Me.Controller.Preferences().FinalResultsPlayersToShow = -1
            End If

            Me.Controller.Preferences().FinalResultsMultiScreen = CheckBoxFinalResultsMultiScreen.IsChecked
            Me.Controller.Preferences().FinalResultsTitleBeforeReveal = CheckBoxFinalResultsTitleBeforeReveal.IsChecked
            Me.Controller.Preferences().FinalResultsHideIneligibleOnFullLeaderboard = CheckBoxFinalResultsHideIneligibleOnFullLeaderboard.IsChecked

            ' SelectedValue is Nothing when no font is selected, and that is what gets stored.
            Me.Controller.Preferences().FontHeadings = ComboBoxFontHeadings.SelectedValue
            Me.Controller.Preferences().FontVotes = ComboBoxFontVotes.SelectedValue

            ' Out-of-range intervals are clamped and written back into the text box so the user
            ' sees the corrected value: "0.2" becomes 0.5 and "5000" becomes 3600. IsNumeric,
            ' Double.Parse and CDbl all follow the current culture.
            If IsNumeric(TextBoxAutoRunInterval.Text) Then
                If Double.Parse(TextBoxAutoRunInterval.Text) < 0.5 Then
                    TextBoxAutoRunInterval.Text = 0.5
                ElseIf Double.Parse(TextBoxAutoRunInterval.Text) > 3600 Then
                    TextBoxAutoRunInterval.Text = 3600
                End If

                Me.Controller.Preferences().AutoRunInterval = CDbl(TextBoxAutoRunInterval.Text)
            End If

            Me.Controller.Preferences().AutoRunStartOnLoad = CheckBoxAutoRunStartOnLoad.IsChecked
            Me.Controller.Preferences().AutoRunPauseOnFinalResults = CheckBoxAutoRunPauseOnFinalResults.IsChecked
            Me.Controller.Preferences().AutoRunPauseOnCustomSlide = CheckBoxAutoRunPauseOnCustomSlide.IsChecked
            Me.Controller.Preferences().AutoRunPauseOnNextPresentation = CheckBoxAutoRunPauseOnNextPresentation.IsChecked

            Me.Controller.Preferences().PresenterControlsShowVotePreviews = CheckBoxPresenterControlsShowVotePreviews.IsChecked

            ' The preferences are persisted only after every field has been assigned; the flag and
            ' the status text change only when that call returns without error.
            Me.Controller.Preferences().SavePreferences()
            PrefChanged = False
            TextBlockSaveResult.Text = "Preferences Saved"

        Catch ex As Exception
            ' On failure PrefChanged is left untouched, so PreferencesChanged still reports
            ' unsaved edits.
            Me.Controller.LogEvent("PreferencesDialog - Save Preferences", ex.Message)
            System.Windows.Forms.MessageBox.Show("Error: " & ex.Message, "Error")
        End Try
    End Sub
End Class
