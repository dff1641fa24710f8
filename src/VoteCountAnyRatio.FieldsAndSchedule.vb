Imports System.Collections
Imports System.Collections.Generic
Imports System.Data.SQLite
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Xml

Partial Class VoteCountAnyRatio
    Inherits System.Windows.Window

#Region " Parameters "

    ''' <summary>
    ''' Supplies the Preferences read when moving to the next presentation.
    ''' </summary>
    Private Controller As Controller = New Controller()

    Public Votes As New VoteClass  ' Records the	information	from	the	XML	file
    ''' <summary>
    ''' Rounds count from 1, while CurrentMatch starts at 0.
    ''' </summary>
    Public CurrentRound As Integer = 1    ' Used	to handle moving to	next slide	to	show the next people	mentioned in the Vote file
    Public CurrentMatch As Integer = 0    ' Used	to handle moving to	next slide	to	show the next people	mentioned in the Vote file
    Public CurrentMatchName As String = ""    ' Used	to handle moving to	next slide	to	show the next people	mentioned in the Vote file
    Public TotalMatchesInRound As Integer = -1    ' The total matches in a round
    Private MatchesInAllRounds As New Dictionary(Of String, Integer)    ' Stores the total matches of each round as well
    Private AllVotesByRound As New Dictionary(Of String, Dictionary(Of String, Dictionary(Of String, Double)))  ' Stores	the	votes	by round. 1= Round, 2= livename, 3= teamname, 4= votecount
    Private HiddenVotesByRound As New Dictionary(Of String, Dictionary(Of String, Dictionary(Of String, Double)))  ' Stores	the	votes	by round. 1= Round, 2= livename, 3= teamname, 4= votecount
    ''' <summary>
    ''' Same shape as the inner part of AllVotesByRound, held for one round only.
    ''' </summary>
    Private RoundVotes As New Dictionary(Of String, Dictionary(Of String, Double))  ' Stores the current round votes
    Private RoundNames As New ArrayList                            '	Stores the round names
    Public TotalRounds As Integer = 0                            ' Need to know how many rounds there are.
    Public CurrentVoteVisible As Integer = 0
    Private CurrentBackgroundIndex As Integer = 0    ' The	current	background index is	used to increment backgrounds
    Private BackgroundImageLocationList As New List(Of List(Of String))   ' A List of all background	images allowed for use.
    Private SponsorImageLocationList As New List(Of List(Of String))      ' A	List of	sponsor	images allowed for use.
    Private PlayerImageLocationList As New List(Of List(Of String))       ' A	List of	player	images allowed for use.
    Private ClubLogoImageLocationList As New List(Of List(Of String))     ' A List of all the club logos available for use
    Private LogoImageLocationList As New List(Of List(Of String))         ' A List of all the logos for the presentation	available for use
    Private SponsorImageArray As New List(Of List(Of String))             ' An array of	sponsor	images to be displayed on screen
    Private VotePlayerNameControls As New List(Of TextBlock)        ' A list of all the visual controls for the names of the players
    Public MaxVoteGetters As Integer = 0          ' The max number of live votes an actual gets
    Public CurrentVoteGetters As Integer = -1       ' Need to know how many people have gotten a vote so far.  For the ones not yet populated it does the animate on first populate
    Private IsFull As Boolean = False
    Public FullLeaderboardContent As New FullLeaderboard2
    Public FullLeaderboardActive As Boolean = False
    Public VoteTotalsHidden As Boolean = False                 ' Should the votes be hidden - Tally display options
    Public ButtonsHidden As Boolean = False                 ' Are the buttons hidden
    Private ShowMatchMarkers As Boolean = True
    Private Top5LeaderboardHidden As Boolean = False                 ' Are the Top 5 votes hidden		
    Public CustomSlideActive As Boolean = False                  '  Is a custom/ad slide active? If so then all keypresses go to that not votes.
    Public CurrentCustomSlideID As Integer = -1                 '  This is the id of the custom slide.
    Public FinalResultsScreenActive As Boolean = False         ' Is the final results screen active - from here they can export the results screen
    Public FinalResultsCustomSlideOverride As Boolean = False
    Public RevealFromTop As Boolean = True               ' When displaying the votes - should the bars grow from top or from bottom of screen (only works when animation is MEDIUM or ALL)

    Public CurrentRevealIndex As Integer = 0     ' The	current	position from left to right	of	the	current	leader

    Public PlayerTeamList As New Dictionary(Of String, String)    ' Stores	the	players	and	their	teams. key is player	live	name.
    Private PlayerImageList As New Dictionary(Of String, String)    ' Stores	all	player	images.	Key	is live	name,	Value	is full file name	of the	image
    Private ClubLogoImageList As New Dictionary(Of String, String)    ' Stores	all	club logo	images.	Value	is full file name	of the	image

    Public ScheduleIndex As Integer = 0    ' Used to know the presentation position in the list since there is a list of presentations stored in the big dictionary
    Public Schedule As New List(Of Dictionary(Of String, String))   '  ScheduleName, ScheduleFolder, VoteAnswersGroupRound1, VoteAnswersGroupRound2, LogoGroupName, GroupNameSponsor, GroupNamePlayer, GroupNameClubLogo, GroupNameBackground, VotingImagesGroupName, VotingImageLocation

#Region " AutoRun properties"
    ' Autorun items are used to put up a lot of marketing material
    Private CurrentlyInitialised As Boolean = False    ' When	the	play is setup it is not initialised.        Since the loaded event part way through the code results in the initialise to be called (when it does)
    '	we need to know if the init has been called manually
    Public AutoRunActive As Boolean = False     ' Used when there is no keyboard on machine - it auto moves to the next page after a delay, waiting for audience to clap
    Private AutoRunRestart As Boolean = False
    Public AutoRunCarousel As Boolean = False      ' Displays each sponsor logo, then custom slides then back to sponsor logos
    Private EnterPressedLogically As Boolean = False
    Private CalledByKeyPress As Boolean = False
    Private CalledByAutoRun As Boolean = False
    Private CalledByButton As Boolean = True
#End Region

#Region " PPT properties"
    ' PowerPoint properties
    Public PresentationTitle As String = ""
    Private IsVotesPresentation As Boolean = True
#End Region

#Region " Custom Slides"
    Private CustomSlideGroupName As String = ""
#End Region

#Region " Timers"
    ''' <summary>
    ''' DispatcherTimer ticks run on the window's dispatcher thread, so tick handlers can touch the
    ''' controls without marshalling.
    ''' </summary>
    Private Timer As New Windows.Threading.DispatcherTimer
    Private TimerHideCursor As New Windows.Threading.DispatcherTimer
    Private TimerDisableKeyPress As New Windows.Threading.DispatcherTimer
    Private TimerPauseOnFinalResults As New Windows.Threading.DispatcherTimer
    Private TimerAutoRun As New Windows.Threading.DispatcherTimer
    Private TimerVoteAnimate As New Windows.Threading.DispatcherTimer
    Private TimerVoteAnimateClear As New Windows.Threading.DispatcherTimer
#End Region

#Region " Leaderboard"
    Public Leaderboard As New Dictionary(Of String, Double)
#End Region

#Region " Controls"
#End Region

#End Region

#Region " Top Initialise and Constructor"

    ' Resets	everything,	displays the first background and moves to the next person
    Public Sub New(ByVal NewSchedule As List(Of Dictionary(Of String, String)))

        ' This call is required by the designer.
        InitializeComponent()

        ' The designer might not hit the handler for combo box index change, forcing it to be hit by setting it here.
        Schedule = NewSchedule

            ' Add any initialization after the InitializeComponent() call.
            If ComboBoxPresentationTitle.Items.Count = 0 Then
                ' The list is filled only when the combo box has no items yet, so a box that
                ' already has entries keeps its current selection.
                UpdateScheduleList()
                ' The first schedule entry is selected, and both the title text and
                ' PresentationTitle take its value.
                ComboBoxPresentationTitle.SelectedIndex = 0
                TextBlockPresentationTitle.Text = ComboBoxPresentationTitle.SelectedValue
                PresentationTitle = ComboBoxPresentationTitle.SelectedValue
            End If

    End Sub

#End Region

#Region " Methods for moving to next scheduled presentation"

    ''' <summary>
    ''' Steps forward one entry in Schedule. Past the last entry it is a no-op.
    ''' </summary>
    Private Sub MoveToNextScheduledPresentation()

        ' Only advances when a later entry exists. With 3 scheduled presentations, index 1 moves
        ' to 2, and index 2 stays put. The check reads ScheduleIndex while the move changes the
        ' combo box index, so the two have to stay in step for the bound to hold.
        If Schedule.Count > ScheduleIndex + 1 Then
            ' The move is done by changing the combo box selection, so ScheduleIndex is not
            ' touched in this method.
            ComboBoxPresentationTitle.SelectedIndex += 1
            ' Auto-run is paused only on a forward move and only when the preference asks for it.
            ' Stepping back leaves auto-run as it was.
            If Controller.Preferences.AutoRunPauseOnNextPresentation Then
                DisableAutoRun()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Steps back one entry in Schedule.
    ''' </summary>
    Private Sub MoveToPreviousScheduledPresentation()

        ' Same as ScheduleIndex >= 1, so at the first presentation a step back does nothing.
        If ScheduleIndex - 1 > -1 Then
            ComboBoxPresentationTitle.SelectedIndex -= 1
        End If

    End Sub

#End Region

End Class
