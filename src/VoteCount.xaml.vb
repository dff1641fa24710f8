Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Controls
Imports System.Windows.Markup
Imports System.Windows.Media.Animation
Imports System.Data.SQLite
Imports System.Threading
Imports Microsoft.Win32
Imports System.Windows.Threading

Partial Public Class VoteCount
    Inherits System.Windows.Window

    'Events declaration
    Public Event MatchLoaded As MatchLoadedEventHandler
    ''' <summary>
    ''' RaiseEvent does nothing when no handler is attached, so every listener of these events is
    ''' optional.
    ''' </summary>
    Public Event VoteDisplayed As VoteDisplayedEventHandler
    Public Event ButtonVisibilityToggled As ButtonVisibilityToggledEventHandler
    Public Event FullLeaderboardDisplayed As FullLeaderboardDisplayedEventHandler
    Public Event FinalResultsDisplayed As FinalResultsDisplayedEventHandler
    Public Event VoteTotalsVisibilityToggled As VoteTotalsVisibilityToggledEventHandler
    Public Event AutoRunToggled As AutoRunToggledEventHandler
    Public Event CarouselToggled As CarouselToggledEventHandler
    Public Event NewScheduledPresentationLoaded As NewScheduledPresentationLoadedEventHandler
    Public Event HiddenSlideContentShown As HiddenSlideContentShownEventHandler

    'Store CurrentRound as a public variable so it can be changed by the controller class if needed

    Private VotePlayerTotalControls As List(Of TextBlock)
    Private VotePlayerPictureControls As List(Of System.Windows.Controls.Image)
    ''' <summary>
    ''' This has the same type as a value of RoundVotes, so one match's votes can be stored as one
    ''' entry of that map without conversion.
    ''' </summary>
    Public CurrentMatchVotes As Dictionary(Of String, Double)

    Public CurrentCustomSlideObject As CustomSlideTemplate

    Public FinalResultsScreenObject As FinalResults


    'Variables

    'Timers

    'Controls
    Friend WithEvents WindowVoteCount As VoteCount
    ''' <summary>
    ''' These fields are WithEvents. Assigning a new object to one moves its Handles-clause handlers
    ''' to that object, and assigning Nothing detaches them.
    ''' </summary>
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
    Friend WithEvents ButtonFullLeaderboard As System.Windows.Controls.Button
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
    Friend WithEvents ButtonPreviousRound As System.Windows.Controls.Button
    Friend WithEvents TextBoxRound As System.Windows.Controls.TextBox
    Friend WithEvents ButtonNextRound As System.Windows.Controls.Button
    Friend WithEvents TextBlockTotalRounds As System.Windows.Controls.TextBlock
    Friend WithEvents WrapPanelHeaderRight As System.Windows.Controls.WrapPanel
    Friend WithEvents TextBlockTrialMessage As System.Windows.Controls.TextBlock
    Friend WithEvents ImageHeader As System.Windows.Controls.Image
    Friend WithEvents GridPresentationHeader As System.Windows.Controls.Grid
    Friend WithEvents ViewboxPresentationTitle As System.Windows.Controls.Viewbox
    Friend WithEvents ViewboxMatchHeading As System.Windows.Controls.Viewbox
    Friend WithEvents ButtonPreviousMatch As System.Windows.Controls.Button
    Friend WithEvents TextBlockMatchHeading As System.Windows.Controls.TextBlock
    Friend WithEvents ButtonNextMatch As System.Windows.Controls.Button
    Friend WithEvents ViewboxMatchMarkers As System.Windows.Controls.Viewbox
    Friend WithEvents GridMatchMarkers As System.Windows.Controls.Grid
    Friend WithEvents ViewboxMatchName As System.Windows.Controls.Viewbox
    Friend WithEvents TextBlockMatchName As System.Windows.Controls.TextBlock
    Friend WithEvents GridMatchVotesWrapper As System.Windows.Controls.Grid
    Friend WithEvents BorderMatchVotes As System.Windows.Controls.Border
    Friend WithEvents BorderMatchVotesGradient0 As System.Windows.Media.GradientStop
    Friend WithEvents BorderMatchVotesGradient1 As System.Windows.Media.GradientStop
    Friend WithEvents GridVotes As System.Windows.Controls.Grid
    Friend WithEvents ColumnDefinitionGridVotesTitle As System.Windows.Controls.ColumnDefinition
    Friend WithEvents ColumnDefinitionGridVotesTeamName As System.Windows.Controls.ColumnDefinition
    Friend WithEvents ColumnDefinitionGridVotesPlayerImage As System.Windows.Controls.ColumnDefinition
    Friend WithEvents Grid1VoteTitle As System.Windows.Controls.Grid
    Friend WithEvents StackPanel0VoteTitle As System.Windows.Controls.StackPanel
    Friend WithEvents TextBlock0VoteTitle As System.Windows.Controls.TextBlock
    Friend WithEvents TextBlockVoteTitleForceWidth As System.Windows.Controls.TextBlock
    Friend WithEvents TextBlock0VoteTitleObscure As System.Windows.Controls.TextBlock
    Friend WithEvents TextBlock0VoteTeamName As System.Windows.Controls.TextBlock
    Friend WithEvents TextBlockTeamNameForceWidth As System.Windows.Controls.TextBlock
    Friend WithEvents Image0VoteClubLogo As System.Windows.Controls.Image
    Friend WithEvents TextBlockPlayerPictureForceWidth As System.Windows.Controls.TextBlock
    Friend WithEvents Image0VotePlayerPicture As System.Windows.Controls.Image
    Friend WithEvents TextBlockPlayerNameForceWidth As System.Windows.Controls.TextBlock
    Friend WithEvents TextBlock0VotePlayerName As System.Windows.Controls.TextBlock
    Friend WithEvents TextBlock0VotePlayerTotal As System.Windows.Controls.TextBlock
    Friend WithEvents TextBlockPlayerTotalForceWidth As System.Windows.Controls.TextBlock
    Friend WithEvents Border0VoteBlocker As System.Windows.Controls.Border
    Friend WithEvents ButtonContinuePresentation As System.Windows.Controls.Button
    Friend WithEvents TextBlockContinuePresentationText As System.Windows.Controls.TextBlock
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
    Friend WithEvents ButtonFinalResultsPrevious As System.Windows.Controls.Button
    Friend WithEvents ButtonFinalResultsContinue As System.Windows.Controls.Button

End Class
