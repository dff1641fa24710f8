Partial Public Class PreferencesDialog
    Inherits Global.System.Windows.Controls.UserControl


    '''<summary>
    '''TextBlockBackgroundOpacity control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents TextBlockBackgroundOpacity As Global.System.Windows.Controls.TextBlock

    '''<summary>
    '''TextBoxBackgroundOpacity control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents TextBoxBackgroundOpacity As Global.System.Windows.Controls.TextBox

    '''<summary>
    '''SliderBackgroundOpacity control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents SliderBackgroundOpacity As Global.System.Windows.Controls.Slider

    '''<summary>
    '''CheckBoxOpacityOnSlideBackgrounds control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents CheckBoxOpacityOnSlideBackgrounds As Global.System.Windows.Controls.CheckBox

    '''<summary>
    '''RunOpacityOnSlideBackgroundTip control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents RunOpacityOnSlideBackgroundTip As Global.System.Windows.Documents.Run

    '''<summary>
    '''StackPanelPreferenceGroupImages control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents StackPanelPreferenceGroupImages As Global.System.Windows.Controls.WrapPanel

    '''<summary>
    '''TextBlockHeadingImages control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents TextBlockHeadingImages As Global.System.Windows.Controls.TextBlock

    '''<summary>
    '''TextBlockHeaderImage control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents TextBlockHeaderImage As Global.System.Windows.Controls.TextBlock

    '''<summary>
    '''RadioButtonHeaderImageLogo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents RadioButtonHeaderImageLogo As Global.System.Windows.Controls.RadioButton

    '''<summary>
    '''RadioButtonHeaderImageSponsor control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents RadioButtonHeaderImageSponsor As Global.System.Windows.Controls.RadioButton

    '''<summary>
    '''RadioButtonHeaderImageNone control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents RadioButtonHeaderImageNone As Global.System.Windows.Controls.RadioButton

    '''<summary>
    '''TextBlockBottomImage control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents TextBlockBottomImage As Global.System.Windows.Controls.TextBlock

    '''<summary>
    '''CheckBoxBottomImageLogo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents CheckBoxBottomImageLogo As Global.System.Windows.Controls.CheckBox

    '''<summary>
    '''CheckBoxBottomImageSponsor control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents CheckBoxBottomImageSponsor As Global.System.Windows.Controls.CheckBox

    '''<summary>
    '''TextBlockImageBarSize control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents TextBlockImageBarSize As Global.System.Windows.Controls.TextBlock

    '''<summary>
    '''RadioButtonImageBarSizeLarge control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents RadioButtonImageBarSizeLarge As Global.System.Windows.Controls.RadioButton

    '''<summary>
    '''RadioButtonImageBarSizeSmall control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents RadioButtonImageBarSizeSmall As Global.System.Windows.Controls.RadioButton

    '''<summary>
    '''TextBlockRandomImageOrder control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents TextBlockRandomImageOrder As Global.System.Windows.Controls.TextBlock

    '''<summary>
    '''CheckBoxRandomImageOrderBackground control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents CheckBoxRandomImageOrderBackground As Global.System.Windows.Controls.CheckBox

    '''<summary>
    '''CheckBoxRandomImageOrderSponsor control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents CheckBoxRandomImageOrderSponsor As Global.System.Windows.Controls.CheckBox

    '''<summary>
    '''TextBlockPlayerImagesHeading control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents TextBlockPlayerImagesHeading As Global.System.Windows.Controls.TextBlock

    '''<summary>
    '''CheckBoxPlayerImagesMatchVotes control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents CheckBoxPlayerImagesMatchVotes As Global.System.Windows.Controls.CheckBox

    '''<summary>
    '''CheckBoxPlayerImagesLeaderboards control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents CheckBoxPlayerImagesLeaderboards As Global.System.Windows.Controls.CheckBox

    '''<summary>
    '''CheckBoxPlayerImagesFinalResults control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents CheckBoxPlayerImagesFinalResults As Global.System.Windows.Controls.CheckBox

    '''<summary>
    '''TextBlockClubLogoHeading control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents TextBlockClubLogoHeading As Global.System.Windows.Controls.TextBlock

    '''<summary>
    '''CheckBoxClubLogoMatchVotes control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents CheckBoxClubLogoMatchVotes As Global.System.Windows.Controls.CheckBox

    '''<summary>
    '''CheckBoxClubLogoLeaderboards control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents CheckBoxClubLogoLeaderboards As Global.System.Windows.Controls.CheckBox

    '''<summary>
    '''CheckBoxClubLogoFinalResults control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents CheckBoxClubLogoFinalResults As Global.System.Windows.Controls.CheckBox

    '''<summary>
    '''CheckBoxMediaAutoPlay control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents CheckBoxMediaAutoPlay As Global.System.Windows.Controls.CheckBox

    '''<summary>
    '''StackPanelPreferenceGroupFinalResults control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents StackPanelPreferenceGroupFinalResults As Global.System.Windows.Controls.StackPanel

    '''<summary>
    '''TextBlockHeadingFinalResults control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents TextBlockHeadingFinalResults As Global.System.Windows.Controls.TextBlock

    '''<summary>
    '''TextBlockFinalResultsDesc control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents TextBlockFinalResultsDesc As Global.System.Windows.Controls.TextBlock

    '''<summary>
    '''TextBlockFinalResultsPlayersToShow control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents TextBlockFinalResultsPlayersToShow As Global.System.Windows.Controls.TextBlock

    '''<summary>
    '''RadioButtonFinalResultsPlayersToShow1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents RadioButtonFinalResultsPlayersToShow1 As Global.System.Windows.Controls.RadioButton

    '''<summary>
    '''RadioButtonFinalResultsPlayersToShow2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents RadioButtonFinalResultsPlayersToShow2 As Global.System.Windows.Controls.RadioButton

    '''<summary>
    '''RadioButtonFinalResultsPlayersToShow3 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents RadioButtonFinalResultsPlayersToShow3 As Global.System.Windows.Controls.RadioButton

    '''<summary>
    '''RadioButtonFinalResultsPlayersToShow5 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents RadioButtonFinalResultsPlayersToShow5 As Global.System.Windows.Controls.RadioButton

    '''<summary>
    '''RadioButtonFinalResultsPlayersToShowAll control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents RadioButtonFinalResultsPlayersToShowAll As Global.System.Windows.Controls.RadioButton

    '''<summary>
    '''RadioButtonFinalResultsPlayersToShowSkip control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents RadioButtonFinalResultsPlayersToShowSkip As Global.System.Windows.Controls.RadioButton

    '''<summary>
    '''CheckBoxFinalResultsMultiScreen control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents CheckBoxFinalResultsMultiScreen As Global.System.Windows.Controls.CheckBox

    '''<summary>
    '''CheckBoxFinalResultsTitleBeforeReveal control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents CheckBoxFinalResultsTitleBeforeReveal As Global.System.Windows.Controls.CheckBox

    '''<summary>
    '''CheckBoxFinalResultsHideIneligibleOnFullLeaderboard control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents CheckBoxFinalResultsHideIneligibleOnFullLeaderboard As Global.System.Windows.Controls.CheckBox

    '''<summary>
    '''StackPanelPreferenceGroupHideVoteTotals control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents StackPanelPreferenceGroupHideVoteTotals As Global.System.Windows.Controls.StackPanel

    '''<summary>
    '''TextBlockHeadingHideTotals control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents TextBlockHeadingHideTotals As Global.System.Windows.Controls.TextBlock
End Class
