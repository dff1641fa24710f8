Imports System.Windows.Threading

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class VoteCountMultiViewbox
    Inherits System.Windows.Window
    Implements System.Windows.Markup.IComponentConnector

    'Controller variables

    'Lists of controls that can be easily enumerated in code
    Private VotePlayerTotalControls As List(Of System.Windows.Controls.TextBlock)
    Private VotePlayerPictureControls As List(Of System.Windows.Controls.Image)

    'Presentation variables

    'KeyPress logic

    'Screen variables

    'Timers

    'Events
    Public Event MatchLoaded As MatchLoadedEventHandler 'To tell the Leaderboard to update its members
    Public Event ButtonVisibilityToggled As ButtonVisibilityToggledEventHandler ' Reactivate buttons if we go back
    Public Event FullLeaderboardDisplayed As FullLeaderboardDisplayedEventHandler
    Public Event VoteTotalsVisibilityToggled As VoteTotalsVisibilityToggledEventHandler
    Public Event AutoRunToggled As AutoRunToggledEventHandler
    Public Event CarouselToggled As CarouselToggledEventHandler

    'Controls
    Friend WithEvents ImageLeaderboardPlayerPicture5 As System.Windows.Controls.Image
    Friend WithEvents ImageLeaderboardClubLogo1 As System.Windows.Controls.Image
    Friend WithEvents TextBlockLeaderboardTeamName1 As System.Windows.Controls.TextBlock
    Friend WithEvents ImageLeaderboardClubLogo2 As System.Windows.Controls.Image
    Friend WithEvents TextBlockLeaderboardTeamName2 As System.Windows.Controls.TextBlock
    Friend WithEvents ImageLeaderboardClubLogo3 As System.Windows.Controls.Image
    Friend WithEvents TextBlockLeaderboardTeamName3 As System.Windows.Controls.TextBlock
    Friend WithEvents ImageLeaderboardClubLogo4 As System.Windows.Controls.Image
    Friend WithEvents TextBlockLeaderboardTeamName4 As System.Windows.Controls.TextBlock
    Friend WithEvents ImageLeaderboardClubLogo5 As System.Windows.Controls.Image
    Friend WithEvents TextBlockLeaderboardTeamName5 As System.Windows.Controls.TextBlock
    Friend WithEvents BorderSponsorImageWrapper As System.Windows.Controls.Border
    Friend WithEvents DockPanelSponsorImageWrapper As System.Windows.Controls.Grid
    Friend WithEvents ImageSponsor1 As System.Windows.Controls.Image
    Friend WithEvents ImageSponsor2 As System.Windows.Controls.Image
    Friend WithEvents BorderHeader As System.Windows.Controls.Border
    Friend WithEvents BorderHeaderGradient0 As System.Windows.Media.GradientStop
    Friend WithEvents BorderHeaderGradient1 As System.Windows.Media.GradientStop
    Friend WithEvents DockPanelHeader As System.Windows.Controls.Grid
    Friend WithEvents WrapPanelRoundWrapper As System.Windows.Controls.WrapPanel
    Friend WithEvents TextBlockRoundHeading As System.Windows.Controls.TextBlock
    Friend WithEvents TextBlockTotalRounds As System.Windows.Controls.TextBlock
    Friend WithEvents WrapPanelHeaderRight As System.Windows.Controls.WrapPanel
    Friend WithEvents TextBlockTrialMessage As System.Windows.Controls.TextBlock
    Friend WithEvents ImageHeader As System.Windows.Controls.Image
    Friend WithEvents GridPresentationHeader As System.Windows.Controls.Grid
    Friend WithEvents ViewboxPresentationTitle As System.Windows.Controls.Viewbox
    Friend WithEvents ViewboxMatchHeading As System.Windows.Controls.Viewbox
    Friend WithEvents TextBlockMatchHeading As System.Windows.Controls.TextBlock
    Friend WithEvents ViewboxMatchMarkers As System.Windows.Controls.Viewbox
    Friend WithEvents GridMatchMarkers As System.Windows.Controls.Grid
    Friend WithEvents ViewboxMatchName As System.Windows.Controls.Viewbox
    Friend WithEvents TextBlockMatchName As System.Windows.Controls.TextBlock
    Friend WithEvents GridMatchVotesWrapper As System.Windows.Controls.Grid
    Friend WithEvents BorderMatchVotes As System.Windows.Controls.Border
    Friend WithEvents BorderMatchVotesGradient0 As System.Windows.Media.GradientStop
    Friend WithEvents BorderMatchVotesGradient1 As System.Windows.Media.GradientStop
    Friend WithEvents ColumnDefinitionGridVotesTitle As System.Windows.Controls.ColumnDefinition
    Friend WithEvents ColumnDefinitionGridVotesTeamName As System.Windows.Controls.ColumnDefinition
    Friend WithEvents Grid1VoteTitle As System.Windows.Controls.Grid
    Friend WithEvents TextBlock0VoteTitle As System.Windows.Controls.TextBlock
    Friend WithEvents Viewbox0VoteTitleObscure As System.Windows.Controls.Viewbox
    Friend WithEvents TextBlock0VoteTitleObscure As System.Windows.Controls.TextBlock
    Friend WithEvents TextBlock0VoteTeamName As System.Windows.Controls.TextBlock
    Friend WithEvents Image0VoteClubLogo As System.Windows.Controls.Image
    Friend WithEvents Image0VotePlayerPicture As System.Windows.Controls.Image
    Friend WithEvents TextBlock0VotePlayerName As System.Windows.Controls.TextBlock
    Friend WithEvents TextBlock0VotePlayerTotal As System.Windows.Controls.TextBlock
    Friend WithEvents Border0VoteBlocker As System.Windows.Controls.Border
    Friend WithEvents DockPanelFullLeaderboard As System.Windows.Controls.DockPanel
    Friend WithEvents ContentControlFullLeaderboard As System.Windows.Controls.ContentControl
    Friend WithEvents ViewboxCloseFullLeaderboard As System.Windows.Controls.Viewbox
    Friend WithEvents HyperlinkCloseFullLeaderboard As System.Windows.Documents.Hyperlink
    Friend WithEvents DockPanelCustomSlide As System.Windows.Controls.DockPanel
    Friend WithEvents ContentControlCustomSlide As System.Windows.Controls.ContentControl
    Friend WithEvents DockPanelFinalResults As System.Windows.Controls.DockPanel
    Friend WithEvents ContentControlFinalResults As System.Windows.Controls.ContentControl
    Friend WithEvents ViewboxFinalResultsButtons As System.Windows.Controls.Viewbox
    Friend WithEvents ButtonFinalResultsFullLeaderboard As System.Windows.Controls.Button
    Friend WithEvents ButtonFinalResultsClosePresentation As System.Windows.Controls.Button

    Private _contentLoaded As Boolean

End Class
