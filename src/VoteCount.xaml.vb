' Declares part of the VoteCount window: the events it exposes to subscribers, plus the control
' lists, the per-match vote dictionary and the slide objects that the rest of the class works
' with.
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
    ''' Each event is typed by its own handler delegate, so a subscriber's method must match that
    ''' delegate's signature.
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
    ''' <summary>
    ''' The type is fully qualified to name the WPF Image control.
    ''' </summary>
    Private VotePlayerPictureControls As List(Of System.Windows.Controls.Image)
    ''' <summary>
    ''' Public, so code outside the window can read or replace this map; Double values allow
    ''' fractional totals.
    ''' </summary>
    Public CurrentMatchVotes As Dictionary(Of String, Double)

    ''' <summary>
    ''' Public field, so another class can swap the slide object directly.
    ''' </summary>
    Public CurrentCustomSlideObject As CustomSlideTemplate

    Public FinalResultsScreenObject As FinalResults


    'Variables

    'Timers

    'Controls

End Class
