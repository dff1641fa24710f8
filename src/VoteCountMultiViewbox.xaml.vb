Imports System.Windows.Threading

Partial Public Class VoteCountMultiViewbox
    Inherits System.Windows.Window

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

End Class
