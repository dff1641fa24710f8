' Drives a full-screen WPF window that presents vote counts across rounds and matches, with
' slideshow timers and image lists for backgrounds, sponsors, players and club logos. The
' constructor takes a schedule of presentations and fills the title combo box from it. Moving
' between presentations is done only by changing the combo box's selected index. The bounds checks
' use ScheduleIndex, so they hold only while ScheduleIndex matches the combo selection.
Imports System.Net.Http
Imports Newtonsoft.Json

Imports MigraDoc.DocumentObjectModel
Imports MigraDoc.Rendering
Imports PdfSharp
Imports PdfSharp.Drawing
Imports PdfSharp.Pdf
Imports System.Data.SQLite
Imports System.Security.Cryptography
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Automation.Peers
Imports System.Windows.Threading
Imports System.Windows.Interop

Partial Public Class VoteCount
    Inherits Window

    ''' <summary>
    ''' Supplies the Preferences read when deciding whether auto-run pauses on a presentation
    ''' change.
    ''' </summary>
    Dim Controller As New Controller

    Public Votes As New VoteClass
    Public CurrentRound As Integer = 1
    Public CurrentMatch As Integer = 0
    Public CurrentMatchName As String = ""
    ''' <summary>
    ''' Starts at -1, a value no real match count can take, so it can mark that no count has been
    ''' set yet.
    ''' </summary>
    Public TotalMatchesInRound As Integer = -1
    Dim MatchesInAllRounds As New Dictionary(Of String, Integer)
    ''' <summary>
    ''' Three levels of string keys ending in a Double total, with the outer key a round name.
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
    Public CurrentVoteGetters As Integer = -1 ' Needed for Vote Animation
    Dim IsFull As Boolean = False

    Public FullLeaderboardContent As New FullLeaderboard2
    Public FullLeaderboardActive As Boolean = False
    Public VoteTotalsHidden As Boolean = False
    Public ButtonsHidden As Boolean = False

    Dim ShowMatchMarkers As Boolean = True
    Dim Top5LeaderboardHidden As Boolean = False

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
    Public Schedule As New List(Of Dictionary(Of String, String))

    Dim CurrentlyInitialised As Boolean = False

    Public AutoRunActive As Boolean = False
    Dim AutoRunRestart As Boolean = False
    Public AutoRunCarousel As Boolean = False

    Dim EnterPressedLogically As Boolean = False
    Dim CalledByKeyPress As Boolean = False
    Dim CalledByAutoRun As Boolean = False
    Dim CalledByButton As Boolean = True

    Public CurrentAspectRatio As Double = 0
    Public MinimumAspectRatio As Double = 1.5

    Public PresentationTitle As String = ""
    Dim IsVotesPresentation As Boolean = True
    Dim CustomSlideGroupName As String = ""

    Dim Timer As New System.Windows.Threading.DispatcherTimer
    Dim TimerHideCursor As New System.Windows.Threading.DispatcherTimer
    Dim TimerDisableKeyPress As New System.Windows.Threading.DispatcherTimer
    Dim TimerPauseOnFinalResults As New System.Windows.Threading.DispatcherTimer
    Dim TimerAutoRun As New System.Windows.Threading.DispatcherTimer
    Dim TimerVoteAnimate As New System.Windows.Threading.DispatcherTimer
    Dim TimerVoteAnimateClear As New System.Windows.Threading.DispatcherTimer
    Public Leaderboard As New Dictionary(Of String, Double)


    ''' <summary>
    ''' InitializeComponent must run first, because the following lines use the named XAML controls.
    ''' </summary>
    Public Sub New(ByVal NewSchedule As List(Of Dictionary(Of String, String)))
        InitializeComponent()

        Me.Schedule = NewSchedule

        ' The combo box is filled only when it is empty. Selecting index 0 afterwards assumes the
        ' schedule produced at least one entry.
        If (ComboBoxPresentationTitle.Items.Count = 0) Then
            UpdateScheduleList()
            ComboBoxPresentationTitle.SelectedIndex = 0
            ' The on-screen title and the PresentationTitle field are both set from the same
            ' selected value, so they start out equal.
            TextBlockPresentationTitle.Text = CStr(ComboBoxPresentationTitle.SelectedValue)
            PresentationTitle = CStr(ComboBoxPresentationTitle.SelectedValue)
        End If
    End Sub

    Private Sub MoveToNextScheduledPresentation()
        ' With 3 scheduled presentations and ScheduleIndex 1, 3 > 2 holds and the selection
        ' advances. At ScheduleIndex 2, 3 > 3 fails and the last presentation stays selected.
        If (Schedule.Count > ScheduleIndex + 1) Then
            ComboBoxPresentationTitle.SelectedIndex += 1

            ' Auto-run is paused only after an actual move forward, never when already at the end.
            If (Controller.Preferences.AutoRunPauseOnNextPresentation) Then
                DisableAutoRun()
            End If
        End If
    End Sub

    Private Sub MoveToPreviousScheduledPresentation()
        ' At ScheduleIndex 0 the test is -1 > -1, which fails, so the first presentation stays
        ' selected instead of going to index -1.
        If (ScheduleIndex - 1 > -1) Then
            ComboBoxPresentationTitle.SelectedIndex -= 1
        End If
    End Sub
End Class
