' Holds the state of a vote-count presentation window: round and match counters, vote tallies,
' image path lists, display flags and timers. The constructor stores the schedule of presentations
' it is given and, if the title combo box is still empty, fills it and shows the first title.
' Moving between scheduled presentations is done only by changing the combo box's selected index,
' bounded by ScheduleIndex against the schedule's size.
Imports System.Threading
Imports System.Windows.Controls
Imports System.Windows.Threading

Partial Public Class VoteCountMultiViewbox
    Inherits System.Windows.Window

    Dim Controller As New Controller()
    Public Votes As New VoteClass
    Public CurrentRound As Integer = 1
    Public CurrentMatch As Integer = 0
    Public CurrentMatchName As String = ""
    Public TotalMatchesInRound As Integer = -1
    Dim MatchesInAllRounds As New Dictionary(Of String, Integer)
    ''' <summary>
    ''' Three levels of string keys ending in Double values; the hidden copy has the same shape.
    ''' </summary>
    Dim AllVotesByRound As New Dictionary(Of String, Dictionary(Of String, Dictionary(Of String, Double)))
    Dim HiddenVotesByRound As New Dictionary(Of String, Dictionary(Of String, Dictionary(Of String, Double)))
    Dim RoundVotes As New Dictionary(Of String, Dictionary(Of String, Double))

    Dim RoundNames As New ArrayList
    Public TotalRounds As Integer = 0

    Public CurrentVoteVisible As Integer = 0
    Dim CurrentBackgroundIndex As Integer = 0
    Dim BackgroundImageLocationList As New List(Of List(Of String))
    Dim SponsorImageLocationList As New List(Of List(Of String))
    Dim PlayerImageLocationList As New List(Of List(Of String))
    Dim ClubLogoImageLocationList As New List(Of List(Of String))
    Dim LogoImageLocationList As New List(Of List(Of String))
    Dim SponsorImageArray As New List(Of List(Of String))
    Dim VotePlayerNameControls As New List(Of TextBlock)
    Public MaxVoteGetters As Integer = 0
    Public CurrentVoteGetters As Integer = -1
    Dim IsFull As Boolean = False
    Public FullLeaderboardContent As New FullLeaderboard2
    Public FullLeaderboardActive As Boolean = False
    Public VoteTotalsHidden As Boolean = False
    Public ButtonsHidden As Boolean = False
    Private ShowMatchMarkers As Boolean = True
    Private Top5LeaderboardHidden As Boolean = False
    Public CustomSlideActive As Boolean = False
    Public CurrentCustomSlideID As Integer = -1
    Public FinalResultsScreenActive As Boolean = False
    Public FinalResultsCustomSlideOverride As Boolean = False
    Public RevealFromTop As Boolean = True
    Public CurrentRevealIndex As Integer = 0
    Public PlayerTeamList As New Dictionary(Of String, String)
    Dim PlayerImageList As New Dictionary(Of String, String)
    Dim ClubLogoImageList As New Dictionary(Of String, String)
    Public ScheduleIndex As Integer = 0
    ''' <summary>
    ''' Each entry is one scheduled presentation as string pairs; its Count bounds forward
    ''' navigation.
    ''' </summary>
    Public Schedule As New List(Of Dictionary(Of String, String))
    Private CurrentlyInitialised As Boolean = False
    Public AutoRunActive As Boolean = False
    Private AutoRunRestart As Boolean = False
    Public AutoRunCarousel As Boolean = False
    Private EnterPressedLogically As Boolean = False
    Private CalledByKeyPress As Boolean = False
    Private CalledByAutoRun As Boolean = False
    Private CalledByButton As Boolean = True
    Public CurrentAspectRatio As Double = 0
    Public MinimumAspectRatio As Double = 1.5
    Public PresentationTitle As String = ""
    Private IsVotesPresentation As Boolean = True
    Private CustomSlideGroupName As String = ""

    Private Timer As New DispatcherTimer
    Private TimerHideCursor As New DispatcherTimer
    Private TimerDisableKeyPress As New DispatcherTimer
    Private TimerPauseOnFinalResults As New DispatcherTimer
    Private TimerAutoRun As New DispatcherTimer
    Private TimerVoteAnimate As New DispatcherTimer
    Private TimerVoteAnimateClear As New DispatcherTimer
    Public Leaderboard As New Dictionary(Of String, Double)

    ''' <summary>
    ''' Takes the caller's list as the whole schedule, replacing the empty list created at
    ''' declaration.
    ''' </summary>
    Public Sub New(NewSchedule As List(Of Dictionary(Of String, String)))
        InitializeComponent()
        Schedule = NewSchedule
        ' The title is set up only on an empty combo box: after UpdateScheduleList runs, index 0
        ' is selected and its value is copied into both the title text block and
        ' PresentationTitle.
        If ComboBoxPresentationTitle.Items.Count = 0 Then
            UpdateScheduleList()
            ComboBoxPresentationTitle.SelectedIndex = 0
            TextBlockPresentationTitle.Text = ComboBoxPresentationTitle.SelectedValue
            PresentationTitle = ComboBoxPresentationTitle.SelectedValue
        End If
    End Sub

    ''' <summary>
    ''' Moves only if another entry follows; with 3 entries and ScheduleIndex 1, 3 &gt; 2 so it
    ''' moves, but at ScheduleIndex 2, 3 &gt; 3 fails and nothing happens.
    ''' </summary>
    Private Sub MoveToNextScheduledPresentation()
        If Schedule.Count > ScheduleIndex + 1 Then
            ComboBoxPresentationTitle.SelectedIndex += 1
            ' Auto-run is paused only after a move actually happened and the preference asks for
            ' it.
            If Controller.Preferences.AutoRunPauseOnNextPresentation = True Then
                DisableAutoRun()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Moves back only from ScheduleIndex 1 or above; at 0, -1 &gt; -1 fails and the selection
    ''' stays.
    ''' </summary>
    Private Sub MoveToPreviousScheduledPresentation()
        If ScheduleIndex - 1 > -1 Then
            ComboBoxPresentationTitle.SelectedIndex -= 1
        End If
    End Sub

End Class
