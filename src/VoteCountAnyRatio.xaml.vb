Imports MigraDoc.DocumentObjectModel
Imports MigraDoc.DocumentObjectModel.Styles
Imports MigraDoc.DocumentObjectModel.Tables
Imports MigraDoc.Rendering

Imports System.Data.SQLite
Imports System.Threading
Imports System.Windows.Controls
Imports System.Windows.Threading
Imports System.Drawing.Printing
Imports System.Windows.Forms

Partial Public Class VoteCountAnyRatio
    Inherits System.Windows.Window

    'Set up externally assigned variables
    Private VotePlayerTotalControls As List(Of TextBlock)
    Private VotePlayerPictureControls As List(Of System.Windows.Controls.Image)

    'Event calling variables

    'these are to keep the window open for an extended time without being locked up (doesn't seem to work locally via Lync however)

    'full presentation variables (for presentations activated without RunAllPresentations

    'controls
    Friend WithEvents WindowVoteCount As VoteCountAnyRatio
    Friend WithEvents GridWrapper As System.Windows.Controls.Grid
    Friend WithEvents RowDefinitionHeader As System.Windows.Controls.RowDefinition
    Friend WithEvents RowDefinitionLeaderboardExtension As System.Windows.Controls.RowDefinition
    Friend WithEvents RowDefinitionSponsorBar As System.Windows.Controls.RowDefinition
    Friend WithEvents BorderLeaderboard As System.Windows.Controls.Border
    Friend WithEvents BorderLeaderboardGradient0 As System.Windows.Media.GradientStop
    Friend WithEvents BorderLeaderboardGradient1 As System.Windows.Media.GradientStop
    Friend WithEvents ColumnDefinitionLeaderboardTeamName As System.Windows.Controls.ColumnDefinition
    Friend WithEvents ColumnDefinitionLeaderboardPlayerImage As System.Windows.Controls.ColumnDefinition
    Friend WithEvents TextBlockLeaderboardHeading As System.Windows.Controls.TextBlock
    ''' <summary>
    ''' The top leaderboard has five fixed rows of name, total, picture, club logo and team name
    ''' controls. Showing more leaders than five needs more controls declared here.
    ''' </summary>
    Friend WithEvents TextBlockLeaderboardPlayerName1 As System.Windows.Controls.TextBlock
    Friend WithEvents TextBlockLeaderboardPlayerName2 As System.Windows.Controls.TextBlock
    Friend WithEvents TextBlockLeaderboardPlayerName3 As System.Windows.Controls.TextBlock
    Friend WithEvents TextBlockLeaderboardPlayerName4 As System.Windows.Controls.TextBlock
    Friend WithEvents TextBlockLeaderboardPlayerName5 As System.Windows.Controls.TextBlock
    Friend WithEvents TextBlockLeaderboardPlayerTotal1 As System.Windows.Controls.TextBlock
    Friend WithEvents TextBlockLeaderboardPlayerTotal2 As System.Windows.Controls.TextBlock
    Friend WithEvents TextBlockLeaderboardPlayerTotal3 As System.Windows.Controls.TextBlock
    Friend WithEvents TextBlockLeaderboardPlayerTotal4 As System.Windows.Controls.TextBlock
    Friend WithEvents TextBlockLeaderboardPlayerTotal5 As System.Windows.Controls.TextBlock
    Friend WithEvents ImageLeaderboardPlayerPicture1 As System.Windows.Controls.Image
    Friend WithEvents ImageLeaderboardPlayerPicture2 As System.Windows.Controls.Image
    Friend WithEvents ImageLeaderboardPlayerPicture3 As System.Windows.Controls.Image
    Friend WithEvents ImageLeaderboardPlayerPicture4 As System.Windows.Controls.Image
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

    'EVENTS
    'this allows other windows to get info as it is being asked for
    Public Event MatchLoaded As MatchLoadedEventHandler
    Public Event ButtonVisibilityToggled As ButtonVisibilityToggledEventHandler
    Public Event FullLeaderboardDisplayed As FullLeaderboardDisplayedEventHandler
    Public Event VoteTotalsVisibilityToggled As VoteTotalsVisibilityToggledEventHandler
    Public Event AutoRunToggled As AutoRunToggledEventHandler
    Public Event CarouselToggled As CarouselToggledEventHandler

End Class
