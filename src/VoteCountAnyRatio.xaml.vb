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

    'EVENTS
    'this allows other windows to get info as it is being asked for
    Public Event MatchLoaded As MatchLoadedEventHandler
    Public Event ButtonVisibilityToggled As ButtonVisibilityToggledEventHandler
    Public Event FullLeaderboardDisplayed As FullLeaderboardDisplayedEventHandler
    Public Event VoteTotalsVisibilityToggled As VoteTotalsVisibilityToggledEventHandler
    Public Event AutoRunToggled As AutoRunToggledEventHandler
    Public Event CarouselToggled As CarouselToggledEventHandler

End Class
