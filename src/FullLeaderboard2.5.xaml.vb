Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Threading

Partial Public Class FullLeaderboard2
    Inherits UserControl

    ''' <summary>
    ''' The ten totals are numbered 0 to 9 in their left-to-right order in the XAML WrapPanel. Each
    ''' field name must match the element's Name attribute.
    ''' </summary>
    Friend WithEvents TextBlockFullLeaderboardPlayerTotal0 As TextBlock
    Friend WithEvents TextBlockFullLeaderboardPlayerTotal1 As TextBlock
    Friend WithEvents TextBlockFullLeaderboardPlayerTotal2 As TextBlock
    Friend WithEvents TextBlockFullLeaderboardPlayerTotal3 As TextBlock
    Friend WithEvents TextBlockFullLeaderboardPlayerTotal4 As TextBlock
    Friend WithEvents TextBlockFullLeaderboardPlayerTotal5 As TextBlock
    Friend WithEvents TextBlockFullLeaderboardPlayerTotal6 As TextBlock
    Friend WithEvents TextBlockFullLeaderboardPlayerTotal7 As TextBlock
    Friend WithEvents TextBlockFullLeaderboardPlayerTotal8 As TextBlock
    Friend WithEvents TextBlockFullLeaderboardPlayerTotal9 As TextBlock
    Friend WithEvents TextBlockFullLeaderboardTeamDescCurrentTeam As TextBlock
    Friend WithEvents TextBlockFullLeaderboardTeamDescTotalTeam As TextBlock
    Friend WithEvents TextBlockFullLeaderboardDesc As TextBlock
    Friend WithEvents TextBlockFullLeaderboardDescStartPlayer As TextBlock
    Friend WithEvents TextBlockFullLeaderboardDescEndPlayer As TextBlock
    Friend WithEvents TextBlockFullLeaderboardDescTotalPlayer As TextBlock
    Friend WithEvents WrapPanelButtons As WrapPanel
    ''' <summary>
    ''' WithEvents lets handlers subscribe with Handles clauses. Assigning a different element to
    ''' the field moves those handlers to it.
    ''' </summary>
    Friend WithEvents HyperlinkFullLeaderboardPrevious As Hyperlink
    Friend WithEvents HyperlinkFullLeaderboardNext As Hyperlink
    Friend WithEvents TextBlockSeparator As TextBlock
    Friend WithEvents TextBlockOrderBy As TextBlock
    Friend WithEvents TextBlockOrderByVotes As TextBlock
    ''' <summary>
    ''' Hyperlink is an inline element, so each order-by link sits inside its own TextBlock.
    ''' </summary>
    Friend WithEvents HyperlinkOrderByVotes As Hyperlink
    Friend WithEvents TextBlockOrderByName As TextBlock
    Friend WithEvents HyperlinkOrderByName As Hyperlink

End Class
