Imports System.Windows

Public Class Preferences
    ''' <summary>
    ''' Used in this class only for LogEvent and ConvertPreferenceFile; each Preferences instance
    ''' creates its own Controller.
    ''' </summary>
    Dim Controller As New Controller
    ''' <summary>
    ''' Holds a trailing backslash when set through the ProjectFolder setter, but holds the raw text
    ''' when read from proj.config. While it is empty, no project preferences are saved or loaded,
    ''' and every project path getter below produces a root-relative path.
    ''' </summary>
    Dim PrefProjectFolder As String = ""
    ''' <summary>
    ''' Starts as today, so if no last-opened file exists, LastOpenedDate reports the current day;
    ''' ReloadLastOpenedDetails and UpdateLastOpenedDetails overwrite it.
    ''' </summary>
    Dim PrefLastOpenedDate As Date = Date.Today
    Dim PrefLastOpenedVersion As String = ""
    ''' <summary>
    ''' Stays -1 until proj.config supplies a value that IsNumeric accepts.
    ''' </summary>
    Dim PrefPreviousNewsMessageID As Integer = -1
    Dim PrefAutoUpdateSkipVersion As String = "-1"
    ''' <summary>
    ''' Recent project folders, oldest first, kept at no more than five entries by
    ''' AddToPreviousProjectFolderList and written as PreviousProjectFolder1 onwards in list order.
    ''' </summary>
    Dim PrefPreviousProjectFolderList As List(Of String) = New List(Of String)
    'Presentation
    Dim PrefFullScreen As Boolean = True
    ''' <summary>
    ''' The initial values from here to PrefPresenterControlsShowVotePreviews are the same values
    ''' ResetToDefaults assigns, so a changed default has to be changed in both places or a reset
    ''' will give a different result from a fresh start.
    ''' </summary>
    Dim PrefStartOnLeaderboardMidPresentation As Boolean = False
    Dim PrefRandomImageOrderBackground As Boolean = True
    Dim PrefRandomImageOrderSponsor As Boolean = True
    Dim PrefPlayerImagesMatchVotes As Boolean = True
    Dim PrefPlayerImagesLeaderboards As Boolean = False
    Dim PrefPlayerImagesFinalResults As Boolean = True
    Dim PrefClubLogoMatchVotes As Boolean = True
    Dim PrefClubLogoLeaderboards As Boolean = False
    Dim PrefClubLogoFinalResults As Boolean = True
    ''' <summary>
    ''' The four offsets have no range check in the setters or on load, so negative or very large
    ''' values are stored and saved as given.
    ''' </summary>
    Dim PrefOffsetLeft As Integer = 0
    Dim PrefOffsetTop As Integer = 0
    Dim PrefOffsetRight As Integer = 0
    Dim PrefOffsetBottom As Integer = 0
    ''' <summary>
    ''' Colours are '#' followed by hex digits: six for the theme colours, eight for the text
    ''' colours. ReloadPreferences only accepts file values in this shape.
    ''' </summary>
    Dim PrefThemeColour1 As String = "#80FF00"
    Dim PrefThemeColour2 As String = "#008000"
    Dim PrefUseAnimations As Boolean = True
    Dim PrefUseGradient As Boolean = False
    Dim PrefBackgroundOpacity As Double = 0.7
    Dim PrefOpacityOnSlideBackgrounds As Boolean = False
    Dim PrefModifyVotesShowLeaderboard As Boolean = True
    Dim PrefFinalResultsWhenHidden As Boolean = True
    ''' <summary>
    ''' -1 is the value ResetToDefaults marks as none; the loader accepts any integer for this
    ''' field.
    ''' </summary>
    Dim PrefAutoHideTotalsRound As Integer = -1
    ''' <summary>
    ''' Both the setter and the loader allow only Always, WhenTotalsHidden or Never for this field.
    ''' </summary>
    Dim PrefHideLeaderboard As String = "Never"
    Dim PrefShowGettingStartedWindow As Boolean = True
    Dim PrefHideButtons As Boolean = False
    ''' <summary>
    ''' The loader keeps only Show, Obscure or Hide for this field, while the setter stores any
    ''' string.
    ''' </summary>
    Dim PrefVotesBeforeReveal As String = "Show"
    Dim PrefMaxPlayers As Integer = 10
    Dim PrefDisplayOrder As String = "Asc"
    Dim PrefRevealOrder As String = "Asc"
    ''' <summary>
    ''' Both the setter and the loader restrict this count to -1, 0, 1, 2, 3 or 5.
    ''' </summary>
    Dim PrefFinalResultsPlayersToShow As Integer = 2
    Dim PrefFinalResultsShowBackgroundImage As Boolean = False
    ''' <summary>
    ''' These two fields are declared without As, so they hold Object values, and the Boolean
    ''' properties convert them when read.
    ''' </summary>
    Dim PrefFinalResultsMultiScreen = True
    Dim PrefFinalResultsTitleBeforeReveal = True
    Dim PrefFinalResultsHideIneligibleOnFullLeaderboard As Boolean = False
    Dim PrefFontHeadings As String = "Cambria"
    Dim PrefFontVotes As String = "Cambria"
    Dim PrefHeaderImage As String = "Logo"
    Dim PrefBottomImage As String = "Sponsor"
    Dim PrefImageGroupBackground As String = "Default"
    Dim PrefImageGroupSponsor As String = "Default"
    Dim PrefImageGroupPlayer As String = "Default"
    Dim PrefImageGroupClubLogo As String = "Default"
    Dim PrefImageBarSize As String = "Small"
    Dim PrefMediaAutoPlay As Boolean = True
    ''' <summary>
    ''' The text colour and its secondary colour are paired: setting TextColour to black or white
    ''' also rewrites PrefSecondaryTextColour.
    ''' </summary>
    Dim PrefTextColour As String = "#FF000000"
    Dim PrefSecondaryTextColour As String = "#FF1F1F1F"
    ''' <summary>
    ''' The setter keeps this value between 0.5 and 3600.
    ''' </summary>
    Dim PrefAutoRunInterval As Double = 2
    Dim PrefAutoRunPauseOnFinalResults As Boolean = True
    Dim PrefAutoRunPauseOnCustomSlide As Boolean = False
    Dim PrefAutoRunPauseOnNextPresentation As Boolean = False
    Dim PrefAutoRunStartOnLoad As Boolean = False
    'Presenter Controls
    Dim PrefPresenterControlsShowVotePreviews As Boolean = True

    'Tutorials
    Dim PrefShowTutorialGettingStarted As Boolean = True
    ''' <summary>
    ''' The tutorial flags are saved and loaded with the project preferences, but ResetToDefaults
    ''' does not change them.
    ''' </summary>
    Dim PrefShowTutorialAccount As Boolean = True
    Dim PrefShowTutorialPresentationPreferences As Boolean = True
    Dim PrefShowTutorialImages As Boolean = True
    Dim PrefShowTutorialCustomSlides As Boolean = True
    Dim PrefShowTutorialSchedule As Boolean = True
    Dim PrefShowTutorialEnteringVotes As Boolean = True
    Dim PrefShowTutorialPresenterControls As Boolean = True

    ''' <summary>
    ''' The getter returns an empty string when the field is blank; otherwise it guarantees one
    ''' trailing backslash, so 'D:\Quiz' gives 'D:\Quiz\'. The setter normalises the same way and
    ''' then rewrites proj.config at once. An empty value makes Substring(-1, 1) throw
    ''' ArgumentOutOfRangeException before anything is stored. A folder that does not exist is still
    ''' kept in memory after SaveAppDataPreferences shows its message.
    ''' </summary>
    Public Property ProjectFolder As String
        Get
            If Not String.IsNullOrWhiteSpace(PrefProjectFolder) Then
                If PrefProjectFolder.Substring(PrefProjectFolder.Count - 1, 1) = "\" Then
                    Return PrefProjectFolder
                Else
                    Return PrefProjectFolder & "\"
                End If
            End If
            Return ""
        End Get
        Set(value As String)
            If value.Substring(value.Count - 1, 1) = "\" Then
                PrefProjectFolder = value
            Else
                PrefProjectFolder = value & "\"
            End If
            SaveAppDataPreferences()
        End Set
    End Property
    ''' <summary>
    ''' This setter and the PreviousNewsMessageID setter write to disk immediately. They do so by
    ''' rewriting the whole proj.config, so they also re-check and re-save the project folder and
    ''' the recent list.
    ''' </summary>
    Property AutoUpdateSkipVersion As String
        Get
            Return PrefAutoUpdateSkipVersion
        End Get
        Set(value As String)
            PrefAutoUpdateSkipVersion = value
            SaveAppDataPreferences()
        End Set
    End Property
    Property PreviousNewsMessageID As Integer
        Get
            Return PrefPreviousNewsMessageID
        End Get
        Set(value As Integer)
            PrefPreviousNewsMessageID = value
            SaveAppDataPreferences()
        End Set
    End Property
    ''' <summary>
    ''' Returns the list object itself, so a caller that edits it changes what the next
    ''' SaveAppDataPreferences writes. AddToPreviousProjectFolderList and
    ''' ClearPreviousProjectFolderList are the members here that change it and save the result.
    ''' </summary>
    Property PreviousProjectFolderList As List(Of String)
        Get
            Return PrefPreviousProjectFolderList
        End Get
        Set(value As List(Of String))
            'Don't allow to be set from outside class
        End Set
    End Property
    ''' <summary>
    ''' The Date field is converted to a String on read, using the current culture's date format.
    ''' </summary>
    Property LastOpenedDate As String
        Get
            Return PrefLastOpenedDate
        End Get
        Set(value As String)
            'Don't allow to be set from outside class
        End Set
    End Property
    ''' <summary>
    ''' Stays empty until ReloadLastOpenedDetails finds a LastOpenedVersion key.
    ''' UpdateLastOpenedDetails does not refresh it, so it keeps reporting the version read at
    ''' construction.
    ''' </summary>
    Property LastOpenedVersion As String
        Get
            Return PrefLastOpenedVersion
        End Get
        Set(value As String)
            'Don't allow to be set from outside class
        End Set
    End Property

    ''' <summary>
    ''' This setter and the other presentation setters change memory only; SavePreferences has to be
    ''' called to write them to the project's pref.config.
    ''' </summary>
    Public Property UseAnimations As Boolean
        Get
            Return PrefUseAnimations
        End Get
        Set(value As Boolean)
            PrefUseAnimations = value
        End Set
    End Property
    ''' <summary>
    ''' There is no format check on set. A malformed colour is saved as given, and on the next load
    ''' ReloadPreferences rejects it and keeps the field's current value.
    ''' </summary>
    Public Property ThemeColour1 As String
        Get
            Return PrefThemeColour1
        End Get
        Set(value As String)
            PrefThemeColour1 = value
        End Set
    End Property
    Public Property ThemeColour2 As String
        Get
            Return PrefThemeColour2
        End Get
        Set(value As String)
            PrefThemeColour2 = value
        End Set
    End Property
    ''' <summary>
    ''' The property is typed String over a Boolean field, so reads return the text 'True' or
    ''' 'False', and writes must be text that VB can convert to Boolean.
    ''' </summary>
    Public Property UseGradient As String
        Get
            Return PrefUseGradient
        End Get
        Set(value As String)
            PrefUseGradient = value
        End Set
    End Property
    ''' <summary>
    ''' Values outside 0 to 1 are ignored without error; for example, 1.5 leaves the previous
    ''' opacity. The loader applies the same range.
    ''' </summary>
    Public Property BackgroundOpacity As Double
        Get
            Return PrefBackgroundOpacity
        End Get
        Set(value As Double)
            If value >= 0 And value <= 1 Then
                PrefBackgroundOpacity = value
            End If
        End Set
    End Property
    Public Property OpacityOnSlideBackgrounds As Boolean
        Get
            Return PrefOpacityOnSlideBackgrounds
        End Get
        Set(value As Boolean)
            PrefOpacityOnSlideBackgrounds = value
        End Set
    End Property
    Public Property FullScreen As Boolean
        Get
            Return PrefFullScreen
        End Get
        Set(value As Boolean)
            PrefFullScreen = value
        End Set
    End Property
    Public Property StartOnLeaderboardMidPresentation As Boolean
        Get
            Return PrefStartOnLeaderboardMidPresentation
        End Get
        Set(value As Boolean)
            PrefStartOnLeaderboardMidPresentation = value
        End Set
    End Property
    Public Property RandomImageOrderBackground As Boolean
        Get
            Return PrefRandomImageOrderBackground
        End Get
        Set(value As Boolean)
            PrefRandomImageOrderBackground = value
        End Set
    End Property
    Public Property RandomImageOrderSponsor As Boolean
        Get
            Return PrefRandomImageOrderSponsor
        End Get
        Set(value As Boolean)
            PrefRandomImageOrderSponsor = value
        End Set
    End Property
    ''' <summary>
    ''' The PlayerImages and ClubLogo flags form two sets of three, one flag for each screen kind:
    ''' match votes, leaderboards and final results. Each flag is saved under its own key.
    ''' </summary>
    Public Property PlayerImagesMatchVotes As Boolean
        Get
            Return PrefPlayerImagesMatchVotes
        End Get
        Set(value As Boolean)
            PrefPlayerImagesMatchVotes = value
        End Set
    End Property
    Public Property PlayerImagesLeaderboards As Boolean
        Get
            Return PrefPlayerImagesLeaderboards
        End Get
        Set(value As Boolean)
            PrefPlayerImagesLeaderboards = value
        End Set
    End Property
    Public Property PlayerImagesFinalResults As Boolean
        Get
            Return PrefPlayerImagesFinalResults
        End Get
        Set(value As Boolean)
            PrefPlayerImagesFinalResults = value
        End Set
    End Property
    Public Property ClubLogoMatchVotes As Boolean
        Get
            Return PrefClubLogoMatchVotes
        End Get
        Set(value As Boolean)
            PrefClubLogoMatchVotes = value
        End Set
    End Property
    Public Property ClubLogoLeaderboards As Boolean
        Get
            Return PrefClubLogoLeaderboards
        End Get
        Set(value As Boolean)
            PrefClubLogoLeaderboards = value
        End Set
    End Property
    Public Property ClubLogoFinalResults As Boolean
        Get
            Return PrefClubLogoFinalResults
        End Get
        Set(value As Boolean)
            PrefClubLogoFinalResults = value
        End Set
    End Property
    ''' <summary>
    ''' Each offset is stored as given. SavePreferences writes the four in the order left, top,
    ''' right, bottom.
    ''' </summary>
    Public Property OffsetLeft As Integer
        Get
            Return PrefOffsetLeft
        End Get
        Set(value As Integer)
            PrefOffsetLeft = value
        End Set
    End Property
    Public Property OffsetTop As Integer
        Get
            Return PrefOffsetTop
        End Get
        Set(value As Integer)
            PrefOffsetTop = value
        End Set
    End Property
    Public Property OffsetRight As Integer
        Get
            Return PrefOffsetRight
        End Get
        Set(value As Integer)
            PrefOffsetRight = value
        End Set
    End Property
    Public Property OffsetBottom As Integer
        Get
            Return PrefOffsetBottom
        End Get
        Set(value As Integer)
            PrefOffsetBottom = value
        End Set
    End Property
    Public Property ModifyVotesShowLeaderboard As Boolean
        Get
            Return PrefModifyVotesShowLeaderboard
        End Get
        Set(value As Boolean)
            PrefModifyVotesShowLeaderboard = value
        End Set
    End Property
    Public Property FinalResultsWhenHidden As Boolean
        Get
            Return PrefFinalResultsWhenHidden
        End Get
        Set(value As Boolean)
            PrefFinalResultsWhenHidden = value
        End Set
    End Property
    ''' <summary>
    ''' Any integer is stored here, with no check against the rounds that exist.
    ''' </summary>
    Public Property AutoHideTotalsRound As Integer
        Get
            Return PrefAutoHideTotalsRound
        End Get
        Set(value As Integer)
            PrefAutoHideTotalsRound = value
        End Set
    End Property
    ''' <summary>
    ''' Any other text is ignored without error. The = comparison is case-sensitive under VB's
    ''' default binary string comparison, so 'never' is also rejected.
    ''' </summary>
    Public Property HideLeaderboard As String
        Get
            Return PrefHideLeaderboard
        End Get
        Set(value As String)
            If value = "Always" Or value = "WhenTotalsHidden" Or value = "Never" Then
                PrefHideLeaderboard = value
            End If
        End Set
    End Property
    Public Property ShowGettingStartedWindow As Boolean
        Get
            Return PrefShowGettingStartedWindow
        End Get
        Set(value As Boolean)
            PrefShowGettingStartedWindow = value
        End Set
    End Property
    Public Property HideButtons As Boolean
        Get
            Return PrefHideButtons
        End Get
        Set(value As Boolean)
            PrefHideButtons = value
        End Set
    End Property
    ''' <summary>
    ''' Any string is stored, but on reload ReloadPreferences keeps only Show, Obscure or Hide, so
    ''' any other value lasts only until the next reload.
    ''' </summary>
    Public Property VotesBeforeReveal As String
        Get
            Return PrefVotesBeforeReveal
        End Get
        Set(value As String)
            PrefVotesBeforeReveal = value
        End Set
    End Property
    ''' <summary>
    ''' Neither this setter nor the loader checks the range, so zero or negative counts are stored.
    ''' </summary>
    Public Property MaxPlayers As Integer
        Get
            Return PrefMaxPlayers
        End Get
        Set(value As Integer)
            PrefMaxPlayers = value
        End Set
    End Property
    ''' <summary>
    ''' Only 'Asc' or 'Desc' are stored, matched with case; 'asc' is rejected. The same rule holds
    ''' for RevealOrder and in ReloadPreferences.
    ''' </summary>
    Public Property DisplayOrder As String
        Get
            Return PrefDisplayOrder
        End Get
        Set(value As String)
            If value = "Asc" Or value = "Desc" Then
                PrefDisplayOrder = value
            End If
        End Set
    End Property
    Public Property RevealOrder As String
        Get
            Return PrefRevealOrder
        End Get
        Set(value As String)
            If value = "Asc" Or value = "Desc" Then
                PrefRevealOrder = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Values outside the set are dropped without error; for example, 4 keeps the previous count.
    ''' </summary>
    Public Property FinalResultsPlayersToShow As Integer
        Get
            Return PrefFinalResultsPlayersToShow
        End Get
        Set(value As Integer)
            If value = -1 Or value = 0 Or value = 1 Or value = 2 Or value = 3 Or value = 5 Then
                PrefFinalResultsPlayersToShow = value
            End If
        End Set
    End Property
    Public Property FinalResultsShowBackgroundImage As Boolean
        Get
            Return PrefFinalResultsShowBackgroundImage
        End Get
        Set(value As Boolean)
            PrefFinalResultsShowBackgroundImage = value
        End Set
    End Property
    Public Property FinalResultsMultiScreen As Boolean
        Get
            Return PrefFinalResultsMultiScreen
        End Get
        Set(value As Boolean)
            PrefFinalResultsMultiScreen = value
        End Set
    End Property
    Public Property FinalResultsTitleBeforeReveal As Boolean
        Get
            Return PrefFinalResultsTitleBeforeReveal
        End Get
        Set(value As Boolean)
            PrefFinalResultsTitleBeforeReveal = value
        End Set
    End Property
    Public Property FinalResultsHideIneligibleOnFullLeaderboard As Boolean
        Get
            Return PrefFinalResultsHideIneligibleOnFullLeaderboard
        End Get
        Set(value As Boolean)
            PrefFinalResultsHideIneligibleOnFullLeaderboard = value
        End Set
    End Property
    ''' <summary>
    ''' Blank or whitespace names are ignored, so a font name is always present. The name is not
    ''' checked against the installed fonts.
    ''' </summary>
    Public Property FontHeadings As String
        Get
            Return PrefFontHeadings
        End Get
        Set(value As String)
            If Not String.IsNullOrWhiteSpace(value) Then
                PrefFontHeadings = value
            End If
        End Set
    End Property
    Public Property FontVotes As String
        Get
            Return PrefFontVotes
        End Get
        Set(value As String)
            If Not String.IsNullOrWhiteSpace(value) Then
                PrefFontVotes = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Accepts "Logo", "Sponsor", "None".
    ''' </summary>
    Public Property HeaderImage As String
        Get
            Return PrefHeaderImage
        End Get
        Set(value As String)
            ' Any string is stored. On reload, ReloadPreferences maps the saved text back to Logo,
            ' Sponsor or None by substring match.
            PrefHeaderImage = value
        End Set
    End Property
    ''' <summary>
    ''' Accepts "Logo", "Sponsor", "Logo,Sponsor", "None".
    ''' </summary>
    Public Property BottomImage As String
        Get
            Return PrefBottomImage
        End Get
        Set(value As String)
            ' Stored without a check. On reload, only the four values in the summary survive, and
            ' a value containing both words comes back as 'Logo,Sponsor'.
            PrefBottomImage = value
        End Set
    End Property
    ''' <summary>
    ''' Image group names are free text and are saved as given. A blank value in the file is skipped
    ''' on load, so the current group, 'Default' at first, stays.
    ''' </summary>
    Public Property ImageGroupBackground As String
        Get
            Return PrefImageGroupBackground
        End Get
        Set(value As String)
            PrefImageGroupBackground = value
        End Set
    End Property
    Public Property ImageGroupSponsor As String
        Get
            Return PrefImageGroupSponsor
        End Get
        Set(value As String)
            PrefImageGroupSponsor = value
        End Set
    End Property
    Public Property ImageGroupPlayer As String
        Get
            Return PrefImageGroupPlayer
        End Get
        Set(value As String)
            PrefImageGroupPlayer = value
        End Set
    End Property
    Public Property ImageGroupClubLogo As String
        Get
            Return PrefImageGroupClubLogo
        End Get
        Set(value As String)
            PrefImageGroupClubLogo = value
        End Set
    End Property
    ''' <summary>
    ''' Only 'Large' or 'Small' are stored; any other value keeps the current size.
    ''' </summary>
    Public Property ImageBarSize As String
        Get
            Return PrefImageBarSize
        End Get
        Set(value As String)
            If value = "Large" Or value = "Small" Then
                PrefImageBarSize = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Sets the default auto play for images and slides in presentation
    ''' </summary>
    Public Property MediaAutoPlay As Boolean
        Get
            Return PrefMediaAutoPlay
        End Get
        Set(value As Boolean)
            PrefMediaAutoPlay = value
        End Set
    End Property
    ''' <summary>
    ''' Setting '#FF000000' also sets the secondary colour to '#FF1F1F1F', and setting '#FFFFFFFF'
    ''' sets it to '#FFD1D1D1'. Any other value, including lowercase '#ffffffff', leaves the
    ''' secondary colour unchanged. A caller that wants a custom secondary colour must therefore set
    ''' TextColour first and SecondaryTextColour after it.
    ''' </summary>
    Public Property TextColour As String
        Get
            Return PrefTextColour
        End Get
        Set(value As String)
            PrefTextColour = value
            'Set the secondary colour based on this value
            If PrefTextColour = "#FF000000" Then
                PrefSecondaryTextColour = "#FF1F1F1F"
            ElseIf PrefTextColour = "#FFFFFFFF" Then
                PrefSecondaryTextColour = "#FFD1D1D1"
            End If
        End Set
    End Property
    ''' <summary>
    ''' Stored without a check. A later TextColour assignment of black or white overwrites it.
    ''' </summary>
    Public Property SecondaryTextColour As String
        Get
            Return PrefSecondaryTextColour
        End Get
        Set(value As String)
            PrefSecondaryTextColour = value
        End Set
    End Property
    ''' <summary>
    ''' Clamps into the range 0.5 to 3600: 0.2 becomes 0.5, 5000 becomes 3600, and 10 is kept. NaN
    ''' fails all three comparisons and leaves the previous value in place.
    ''' </summary>
    Public Property AutoRunInterval As Double
        Get
            Return PrefAutoRunInterval
        End Get
        Set(value As Double)
            If value >= 0.5 And value <= 3600 Then
                PrefAutoRunInterval = value
            ElseIf value < 0.5 Then
                PrefAutoRunInterval = 0.5
            ElseIf value > 3600 Then
                PrefAutoRunInterval = 3600
            End If
        End Set
    End Property
    Public Property AutoRunStartOnLoad As Boolean
        Get
            Return PrefAutoRunStartOnLoad
        End Get
        Set(value As Boolean)
            PrefAutoRunStartOnLoad = value
        End Set
    End Property
    Public Property AutoRunPauseOnFinalResults As Boolean
        Get
            Return PrefAutoRunPauseOnFinalResults
        End Get
        Set(value As Boolean)
            PrefAutoRunPauseOnFinalResults = value
        End Set
    End Property
    Public Property AutoRunPauseOnCustomSlide As Boolean
        Get
            Return PrefAutoRunPauseOnCustomSlide
        End Get
        Set(value As Boolean)
            PrefAutoRunPauseOnCustomSlide = value
        End Set
    End Property
    Public Property AutoRunPauseOnNextPresentation As Boolean
        Get
            Return PrefAutoRunPauseOnNextPresentation
        End Get
        Set(value As Boolean)
            PrefAutoRunPauseOnNextPresentation = value
        End Set
    End Property
    Public Property PresenterControlsShowVotePreviews As Boolean
        Get
            Return PrefPresenterControlsShowVotePreviews
        End Get
        Set(value As Boolean)
            PrefPresenterControlsShowVotePreviews = value
        End Set
    End Property

    ''' <summary>
    ''' Each tutorial flag round-trips under its own ShowTutorial key in the project's pref.config.
    ''' Because ResetToDefaults leaves these flags alone, a reset does not make dismissed tutorials
    ''' appear again.
    ''' </summary>
    Public Property ShowTutorialGettingStarted As Boolean
        Get
            Return PrefShowTutorialGettingStarted
        End Get
        Set(value As Boolean)
            PrefShowTutorialGettingStarted = value
        End Set
    End Property

    Public Property ShowTutorialAccount As Boolean
        Get
            Return PrefShowTutorialAccount
        End Get
        Set(value As Boolean)
            PrefShowTutorialAccount = value
        End Set
    End Property

    Public Property ShowTutorialPresentationPreferences As Boolean
        Get
            Return PrefShowTutorialPresentationPreferences
        End Get
        Set(value As Boolean)
            PrefShowTutorialPresentationPreferences = value
        End Set
    End Property

    Public Property ShowTutorialImages As Boolean
        Get
            Return PrefShowTutorialImages
        End Get
        Set(value As Boolean)
            PrefShowTutorialImages = value
        End Set
    End Property

    Public Property ShowTutorialCustomSlides As Boolean
        Get
            Return PrefShowTutorialCustomSlides
        End Get
        Set(value As Boolean)
            PrefShowTutorialCustomSlides = value
        End Set
    End Property

    Public Property ShowTutorialSchedule As Boolean
        Get
            Return PrefShowTutorialSchedule
        End Get
        Set(value As Boolean)
            PrefShowTutorialSchedule = value
        End Set
    End Property

    Public Property ShowTutorialEnteringVotes As Boolean
        Get
            Return PrefShowTutorialEnteringVotes
        End Get
        Set(value As Boolean)
            PrefShowTutorialEnteringVotes = value
        End Set
    End Property

    Public Property ShowTutorialPresenterControls As Boolean
        Get
            Return PrefShowTutorialPresenterControls
        End Get
        Set(value As Boolean)
            PrefShowTutorialPresenterControls = value
        End Set
    End Property

    'NO SET FUNCTIONS, VARIABLES SHOUDN'T BE ABLE TO CHANGE

    Public Property ProjectFolderMedia As String
        Get
            ' Built from the raw field, not from the ProjectFolder getter. With the usual trailing
            ' backslash, 'D:\Quiz\' gives 'D:\Quiz\\Media\', and an unset folder gives '\Media\'.
            ' No getter in this group creates its folder.
            Return PrefProjectFolder & "\Media\"
        End Get
        Set(value As String)
            'REMEMBER THAT THIS IS ONLY GET
        End Set
    End Property
    ''' <summary>
    ''' Returns a constant suffix that does not depend on the project folder.
    ''' </summary>
    Public Property PlayerTeamsFileAddition As String
        Get
            Return "-Players"
        End Get
        Set(value As String)
            'REMEMBER THAT THIS IS ONLY GET
        End Set
    End Property
    ''' <summary>
    ''' Each media subfolder is appended to ProjectFolderMedia, which already ends in a backslash,
    ''' so 'D:\Quiz\' yields 'D:\Quiz\\Media\\Background\'. The sponsor, player, club logo, logo and
    ''' custom slide getters follow the same pattern.
    ''' </summary>
    Public Property ProjectFolderMediaBackground As String
        Get
            Return ProjectFolderMedia & "\Background\"
        End Get
        Set(value As String)
            'REMEMBER THAT THIS IS ONLY GET
        End Set
    End Property
    Public Property ProjectFolderMediaSponsor As String
        Get
            Return ProjectFolderMedia & "\Sponsor\"
        End Get
        Set(value As String)
            'REMEMBER THAT THIS IS ONLY GET
        End Set
    End Property
    Public Property ProjectFolderMediaPlayer As String
        Get
            Return ProjectFolderMedia & "\Player\"
        End Get
        Set(value As String)
            'REMEMBER THAT THIS IS ONLY GET
        End Set
    End Property
    Public Property ProjectFolderMediaClubLogo As String
        Get
            Return ProjectFolderMedia & "\Club Logo\"
        End Get
        Set(value As String)
            'REMEMBER THAT THIS IS ONLY GET
        End Set
    End Property
    Public Property ProjectFolderMediaLogo As String
        Get
            Return ProjectFolderMedia & "\Logo\"
        End Get
        Set(value As String)
            'REMEMBER THAT THIS IS ONLY GET
        End Set
    End Property
    ''' <summary>
    ''' Follows the same pattern as ProjectFolderMedia, but is rooted directly at the project folder
    ''' field.
    ''' </summary>
    Public Property ProjectFolderVotes As String
        Get
            Return PrefProjectFolder & "\Votes\"
        End Get
        Set(value As String)
            'REMEMBER THAT THIS IS ONLY GET
        End Set
    End Property
    ''' <summary>
    ''' Nested under ProjectFolderVotes, so the archives folder sits inside the votes folder, not
    ''' beside it.
    ''' </summary>
    Public Property ProjectFolderVoteArchives As String
        Get
            Return ProjectFolderVotes & "\Archives\"
        End Get
        Set(value As String)
            'REMEMBER THAT THIS IS ONLY GET
        End Set
    End Property
    ''' <summary>
    ''' This folder holds the project's pref.config. SavePreferences and the constructor create it
    ''' when it is missing, while ReloadPreferences only reads from it.
    ''' </summary>
    Public Property ProjectFolderConfig As String
        Get
            Return PrefProjectFolder & "\Config\"
        End Get
        Set(value As String)
            'REMEMBER THAT THIS IS ONLY GET
        End Set
    End Property
    Public Property ProjectFolderMediaCustomSlides As String
        Get
            Return ProjectFolderMedia & "\Custom Slides\"
        End Get
        Set(value As String)
            'REMEMBER THAT THIS IS ONLY GET
        End Set
    End Property
    ''' <summary>
    ''' ApplicationData is the per-user roaming folder. The same PelveTec folder holds
    ''' proj.config and the last-opened pref.config.
    ''' </summary>
    Public Property AppDataBackupsLocation As String
        Get
            ' The path is rebuilt from the current user's ApplicationData folder on each read, and
            ' nothing in this class creates the Backups folder.
            Return Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\PelveTec\Backups\"
        End Get
        Set(value As String)
            'Set to nothing. Shouldn't change.
        End Set
    End Property
    ''' <summary>
    ''' Writes each project-level setting as one Key=Value line, with no newline after the last
    ''' line, and overwrites Config\pref.config in full. The key text must match what
    ''' ReloadPreferences looks up; a key renamed only here makes that setting fall back on the next
    ''' load. Numbers are written with ToString in the current culture, and the culture-aware
    ''' TryParse calls on load read them back the same way.
    ''' </summary>
    Public Sub SavePreferences()
        Dim outputString As String = ""
        'presentation
        outputString = "FullScreen=" & PrefFullScreen.ToString & Environment.NewLine
        outputString &= "HideButtons=" & PrefHideButtons.ToString & Environment.NewLine
        outputString &= "VotesBeforeReveal=" & PrefVotesBeforeReveal.ToString & Environment.NewLine
        outputString &= "StartOnLeaderboardMidPresentation=" & PrefStartOnLeaderboardMidPresentation.ToString & Environment.NewLine
        outputString &= "RandomImageOrderBackground=" & PrefRandomImageOrderBackground.ToString & Environment.NewLine
        outputString &= "RandomImageOrderSponsor=" & PrefRandomImageOrderSponsor.ToString & Environment.NewLine
        outputString &= "PlayerImagesMatchVotes=" & PrefPlayerImagesMatchVotes.ToString & Environment.NewLine
        outputString &= "PlayerImagesLeaderboards=" & PrefPlayerImagesLeaderboards.ToString & Environment.NewLine
        outputString &= "PlayerImagesFinalResults=" & PrefPlayerImagesFinalResults.ToString & Environment.NewLine
        outputString &= "ClubLogoMatchVotes=" & PrefClubLogoMatchVotes.ToString & Environment.NewLine
        outputString &= "ClubLogoLeaderboards=" & PrefClubLogoLeaderboards.ToString & Environment.NewLine
        outputString &= "ClubLogoFinalResults=" & PrefClubLogoFinalResults.ToString & Environment.NewLine
        outputString &= "OffsetLeft=" & PrefOffsetLeft.ToString & Environment.NewLine
        outputString &= "OffsetTop=" & PrefOffsetTop.ToString & Environment.NewLine
        outputString &= "OffsetRight=" & PrefOffsetRight.ToString & Environment.NewLine
        outputString &= "OffsetBottom=" & PrefOffsetBottom.ToString & Environment.NewLine
        outputString &= "UseAnimations=" & PrefUseAnimations.ToString & Environment.NewLine
        outputString &= "ThemeColour1=" & PrefThemeColour1.ToString & Environment.NewLine
        outputString &= "ThemeColour2=" & PrefThemeColour2.ToString & Environment.NewLine
        outputString &= "UseGradient=" & PrefUseGradient.ToString & Environment.NewLine
        outputString &= "BackgroundOpacity=" & PrefBackgroundOpacity.ToString & Environment.NewLine
        outputString &= "OpacityOnSlideBackgrounds=" & PrefOpacityOnSlideBackgrounds.ToString & Environment.NewLine
        outputString &= "ModifyVotesShowLeaderboard=" & PrefModifyVotesShowLeaderboard.ToString & Environment.NewLine
        outputString &= "FinalResultsWhenHidden=" & PrefFinalResultsWhenHidden.ToString & Environment.NewLine
        outputString &= "AutoHideTotalsRound=" & PrefAutoHideTotalsRound.ToString & Environment.NewLine
        outputString &= "HideLeaderboard=" & PrefHideLeaderboard.ToString & Environment.NewLine
        outputString &= "ShowGettingStartedWindow=" & PrefShowGettingStartedWindow.ToString & Environment.NewLine
        outputString &= "MaxPlayers=" & PrefMaxPlayers.ToString & Environment.NewLine
        outputString &= "DisplayOrder=" & PrefDisplayOrder.ToString & Environment.NewLine
        outputString &= "RevealOrder=" & PrefRevealOrder.ToString & Environment.NewLine
        outputString &= "FinalResultsPlayersToShow=" & PrefFinalResultsPlayersToShow.ToString & Environment.NewLine
        outputString &= "FinalResultsMultiScreen=" & PrefFinalResultsMultiScreen.ToString & Environment.NewLine
        outputString &= "FinalResultsTitleBeforeReveal=" & PrefFinalResultsTitleBeforeReveal.ToString & Environment.NewLine
        outputString &= "FinalResultsHideIneligibleOnFullLeaderboard=" & PrefFinalResultsHideIneligibleOnFullLeaderboard.ToString & Environment.NewLine
        outputString &= "FontHeadings=" & PrefFontHeadings.ToString & Environment.NewLine
        outputString &= "FontVotes=" & PrefFontVotes.ToString & Environment.NewLine
        outputString &= "HeaderImage=" & PrefHeaderImage.ToString & Environment.NewLine
        outputString &= "BottomImage=" & PrefBottomImage.ToString & Environment.NewLine
        outputString &= "ImageGroupBackground=" & PrefImageGroupBackground.ToString & Environment.NewLine
        outputString &= "ImageGroupSponsor=" & PrefImageGroupSponsor.ToString & Environment.NewLine
        outputString &= "ImageGroupPlayer=" & PrefImageGroupPlayer.ToString & Environment.NewLine
        outputString &= "ImageGroupClubLogo=" & PrefImageGroupClubLogo.ToString & Environment.NewLine
        outputString &= "ImageBarSize=" & PrefImageBarSize.ToString & Environment.NewLine
        outputString &= "MediaAutoPlay=" & PrefMediaAutoPlay.ToString & Environment.NewLine
        outputString &= "TextColour=" & PrefTextColour.ToString & Environment.NewLine
        outputString &= "SecondaryTextColour=" & PrefSecondaryTextColour.ToString & Environment.NewLine
        outputString &= "AutoRunInterval=" & PrefAutoRunInterval.ToString & Environment.NewLine
        outputString &= "AutoRunStartOnLoad=" & PrefAutoRunStartOnLoad.ToString & Environment.NewLine
        outputString &= "AutoRunPauseOnFinalResults=" & PrefAutoRunPauseOnFinalResults.ToString & Environment.NewLine
        outputString &= "AutoRunPauseOnCustomSlide=" & PrefAutoRunPauseOnCustomSlide.ToString & Environment.NewLine
        outputString &= "AutoRunPauseOnNextPresentation=" & PrefAutoRunPauseOnNextPresentation.ToString & Environment.NewLine
        outputString &= "PresenterControlsShowVotePreviews=" & PrefPresenterControlsShowVotePreviews.ToString & Environment.NewLine
        outputString &= "ShowTutorialGettingStarted=" & PrefShowTutorialGettingStarted.ToString & Environment.NewLine
        outputString &= "ShowTutorialAccount=" & PrefShowTutorialAccount.ToString & Environment.NewLine
        outputString &= "ShowTutorialPresentationPreferences=" & PrefShowTutorialPresentationPreferences.ToString & Environment.NewLine
        outputString &= "ShowTutorialImages=" & PrefShowTutorialImages.ToString & Environment.NewLine
        outputString &= "ShowTutorialCustomSlides=" & PrefShowTutorialCustomSlides.ToString & Environment.NewLine
        outputString &= "ShowTutorialSchedule=" & PrefShowTutorialSchedule.ToString & Environment.NewLine
        outputString &= "ShowTutorialEnteringVotes=" & PrefShowTutorialEnteringVotes.ToString & Environment.NewLine
        outputString &= "ShowTutorialPresenterControls=" & PrefShowTutorialPresenterControls.ToString

        ' The file is written only when the project folder is set and exists. Otherwise, and on
        ' any I/O exception, the event is logged and an error box is shown, so no exception
        ' reaches the caller.
        Try
            If IO.Directory.Exists(ProjectFolder) And (Not String.IsNullOrWhiteSpace(PrefProjectFolder)) Then
                ' A fresh project folder may not have Config yet, and WriteAllText needs the
                ' directory to exist.
                If Not IO.Directory.Exists(ProjectFolderConfig) Then
                    IO.Directory.CreateDirectory(ProjectFolderConfig)
                End If
                ' Replaces the whole file, so a key no longer emitted above disappears from it
                ' after the next save.
                IO.File.WriteAllText(ProjectFolderConfig & "\pref.config", outputString)
            Else
                Controller.LogEvent("Preferences - SavePreferences", "Preferences cannot be saved as Project Folder is either not set or doesn't exist.")
                MessageBox.Show("Preferences cannot be saved as Project Folder is either not set or doesn't exist.", "Error")
            End If
        Catch ex As Exception
            Controller.LogEvent("Preferences - SavePreferences", ex.Message)
            MessageBox.Show(ex.Message, "Error")
        End Try

    End Sub
    ''' <summary>
    ''' Rebuilds the whole proj.config from memory. If the project folder is missing, a message is
    ''' shown; if it is unset or missing, the rest of the file is still written, but with no ProjectFolder line.
    ''' The next load then leaves the project folder unset.
    ''' </summary>
    Public Sub SaveAppDataPreferences()
        ' The string starts empty, so when no ProjectFolder line is added, the file begins with a
        ' blank line and the recent folders start on the second line.
        Dim outputString As String = ""
        ' Directory.Exists returns False for an empty path, so both operands of the
        ' non-short-circuit And can be evaluated when the folder is unset.
        If Not String.IsNullOrEmpty(PrefProjectFolder) And IO.Directory.Exists(PrefProjectFolder) Then
            Try
                outputString = "ProjectFolder=" & PrefProjectFolder
                ' This branch is the only place in the method that creates the application's
                ' ApplicationData subfolder. The final write sits outside any Try, so its
                ' exceptions reach the caller, including the ProjectFolder setter.
                If Not IO.Directory.Exists(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\PelveTec") Then IO.Directory.CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\PelveTec")
            Catch ex As Exception
                Controller.LogEvent("Preferences - SaveAppDataPreferences", ex.Message)
                MessageBox.Show(ex.Message, "Error")
            End Try
        ElseIf Not String.IsNullOrEmpty(PrefProjectFolder) Then
            MessageBox.Show("Project Folder could not be set as it could not be found", "Error")
        End If

        ' Keys are numbered from 1 in list order, so the list [A, B] gives
        ' PreviousProjectFolder1=A and PreviousProjectFolder2=B. These are the keys
        ' ReloadAppDataPreferences reads.
        For i = 0 To PrefPreviousProjectFolderList.Count - 1
            outputString &= Environment.NewLine & "PreviousProjectFolder" & i + 1 & "=" & PrefPreviousProjectFolderList.Item(i)
        Next
        ' These two lines are written on every call, so after any save the file holds at least the
        ' skipped version and the news ID.
        outputString &= Environment.NewLine & "AutoUpdateSkipVersion=" & PrefAutoUpdateSkipVersion
        outputString &= Environment.NewLine & "PreviousNewsMessageID=" & PrefPreviousNewsMessageID
        IO.File.WriteAllText(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\PelveTec\proj.config", outputString)
    End Sub
    ''' <summary>
    ''' Keeps the list as a most-recent-last queue of at most five distinct folders and saves it. A
    ''' new folder drops the oldest entry when five are present: [A,B,C,D,E] plus F gives
    ''' [B,C,D,E,F]. An existing folder moves to the end instead: [A,B,C] plus A gives [B,C,A].
    ''' Matching uses exact, case-sensitive string equality, so 'D:\Quiz' and 'D:\Quiz\' count as
    ''' two folders.
    ''' </summary>
    Public Sub AddToPreviousProjectFolderList(ProjectFolder As String)
        If Not PrefPreviousProjectFolderList.Contains(ProjectFolder) Then
            If PrefPreviousProjectFolderList.Count >= 5 Then
                PrefPreviousProjectFolderList.RemoveAt(0)
            End If
            PrefPreviousProjectFolderList.Add(ProjectFolder)
            SaveAppDataPreferences()
        Else
            PrefPreviousProjectFolderList.Remove(ProjectFolder)
            PrefPreviousProjectFolderList.Add(ProjectFolder)
            SaveAppDataPreferences()
        End If
    End Sub
    ''' <summary>
    ''' After this call, proj.config is rewritten with no PreviousProjectFolder keys at all.
    ''' </summary>
    Public Sub ClearPreviousProjectFolderList()
        PrefPreviousProjectFolderList.Clear()
        SaveAppDataPreferences()
    End Sub
    ''' <summary>
    ''' Records today's date as yyyy-MM-dd and the running assembly version, replacing the contents
    ''' of the ApplicationData pref.config, then updates the in-memory date. Errors only show a
    ''' message box and are not logged.
    ''' </summary>
    Public Sub UpdateLastOpenedDetails()
        Dim outputString As String = ""
        Try
            outputString = "LastOpenedDate=" & Date.Today.ToString("yyyy-MM-dd") & Environment.NewLine
            outputString &= "LastOpenedVersion=" & My.Application.Info.Version.ToString
            ' This method creates the ApplicationData subfolder itself, so it can run before any
            ' proj.config has been saved.
            If Not IO.Directory.Exists(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\PelveTec") Then
                IO.Directory.CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\PelveTec")
            End If
            IO.File.WriteAllText(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\PelveTec\pref.config", outputString)
            ' The short date string is converted back to Date for the field, so the stored value
            ' has no time of day.
            PrefLastOpenedDate = Date.Today.ToShortDateString
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Loads Config\pref.config into the fields one key at a time. Each key is applied only if it
    ''' is present and valid, so an absent or bad key keeps the field's current value, which is not
    ''' necessarily the default. With no file, ResetToDefaults restores the defaults and writes a
    ''' new file; with no project folder, nothing happens. Any exception ends the load early with a
    ''' message box, and keys after the failing one are not applied.
    ''' </summary>
    Public Sub ReloadPreferences()
        Try
            Dim PrefPascalCase As Dictionary(Of String, Object)
            ' The raw field is checked here; it differs from the ProjectFolder getter only in the
            ' trailing backslash.
            If IO.Directory.Exists(PrefProjectFolder) And (Not String.IsNullOrWhiteSpace(PrefProjectFolder)) Then
                If Not IO.File.Exists(ProjectFolderConfig & "\pref.config") Then
                    ' File doesn't exist? Set defaults and save preferences
                    ResetToDefaults()
                Else
                    ' Values arrive as Object. Each block below validates the raw value and then
                    ' assigns it through VB's implicit conversion to the field's type.
                    PrefPascalCase = Controller.ConvertPreferenceFile(ProjectFolderConfig & "\pref.config")
                    'presentation
                    If PrefPascalCase.ContainsKey("FullScreen") Then
                        Dim FullScreenValidation As Boolean = False
                        ' TryParse only validates, and its parsed local is discarded; the raw
                        ' value is converted again on assignment. Boolean.TryParse accepts 'True'
                        ' and 'False' in any letter case, with surrounding whitespace.
                        If Boolean.TryParse(PrefPascalCase.Item("FullScreen"), FullScreenValidation) Then
                            PrefFullScreen = PrefPascalCase.Item("FullScreen")
                        End If
                    End If
                    If PrefPascalCase.ContainsKey("StartOnLeaderboardMidPresentation") Then
                        Dim StartValidation As Boolean = False
                        If Boolean.TryParse(PrefPascalCase.Item("StartOnLeaderboardMidPresentation"), StartValidation) Then
                            PrefStartOnLeaderboardMidPresentation = PrefPascalCase.Item("StartOnLeaderboardMidPresentation")
                        End If
                    End If
                    If PrefPascalCase.ContainsKey("RandomImageOrderBackground") Then
                        Dim BGRandomValidation As Boolean = False
                        If Boolean.TryParse(PrefPascalCase.Item("RandomImageOrderBackground"), BGRandomValidation) Then
                            PrefRandomImageOrderBackground = PrefPascalCase.Item("RandomImageOrderBackground")
                        End If
                    End If
                    If PrefPascalCase.ContainsKey("RandomImageOrderSponsor") Then
                        Dim SponsorRandomValidation As Boolean = False
                        If Boolean.TryParse(PrefPascalCase.Item("RandomImageOrderSponsor"), SponsorRandomValidation) Then
                            PrefRandomImageOrderSponsor = PrefPascalCase.Item("RandomImageOrderSponsor")
                        End If
                    End If
                    If PrefPascalCase.ContainsKey("PlayerImagesMatchVotes") Then
                        Dim BGRandomValidation As Boolean = False
                        If Boolean.TryParse(PrefPascalCase.Item("PlayerImagesMatchVotes"), BGRandomValidation) Then
                            PrefPlayerImagesMatchVotes = PrefPascalCase.Item("PlayerImagesMatchVotes")
                        End If
                    End If
                    If PrefPascalCase.ContainsKey("PlayerImagesLeaderboards") Then
                        Dim SponsorRandomValidation As Boolean = False
                        If Boolean.TryParse(PrefPascalCase.Item("PlayerImagesLeaderboards"), SponsorRandomValidation) Then
                            PrefPlayerImagesLeaderboards = PrefPascalCase.Item("PlayerImagesLeaderboards")
                        End If
                    End If
                    If PrefPascalCase.ContainsKey("PlayerImagesFinalResults") Then
                        Dim SponsorRandomValidation As Boolean = False
                        If Boolean.TryParse(PrefPascalCase.Item("PlayerImagesFinalResults"), SponsorRandomValidation) Then
                            PrefPlayerImagesFinalResults = PrefPascalCase.Item("PlayerImagesFinalResults")
                        End If
                    End If
                    If PrefPascalCase.ContainsKey("ClubLogoMatchVotes") Then
                        Dim BGRandomValidation As Boolean = False
                        If Boolean.TryParse(PrefPascalCase.Item("ClubLogoMatchVotes"), BGRandomValidation) Then
                            PrefClubLogoMatchVotes = PrefPascalCase.Item("ClubLogoMatchVotes")
                        End If
                    End If
                    If PrefPascalCase.ContainsKey("ClubLogoLeaderboards") Then
                        Dim SponsorRandomValidation As Boolean = False
                        If Boolean.TryParse(PrefPascalCase.Item("ClubLogoLeaderboards"), SponsorRandomValidation) Then
                            PrefClubLogoLeaderboards = PrefPascalCase.Item("ClubLogoLeaderboards")
                        End If
                    End If
                    If PrefPascalCase.ContainsKey("ClubLogoFinalResults") Then
                        Dim SponsorRandomValidation As Boolean = False
                        If Boolean.TryParse(PrefPascalCase.Item("ClubLogoFinalResults"), SponsorRandomValidation) Then
                            PrefClubLogoFinalResults = PrefPascalCase.Item("ClubLogoFinalResults")
                        End If
                    End If
                    If PrefPascalCase.ContainsKey("OffsetLeft") Then
                        ' The Double local starts from False, which VB converts to 0. Only whether
                        ' the text parses matters here.
                        Dim OLValidation As Double = False
                        If Double.TryParse(PrefPascalCase.Item("OffsetLeft"), OLValidation) Then
                            PrefOffsetLeft = PrefPascalCase.Item("OffsetLeft")
                        End If
                    End If
                    If PrefPascalCase.ContainsKey("OffsetTop") Then
                        Dim OTValidation As Double = False
                        If Double.TryParse(PrefPascalCase.Item("OffsetTop"), OTValidation) Then
                            PrefOffsetTop = PrefPascalCase.Item("OffsetTop")
                        End If
                    End If
                    If PrefPascalCase.ContainsKey("OffsetRight") Then
                        Dim ORValidation As Double = False
                        If Double.TryParse(PrefPascalCase.Item("OffsetRight"), ORValidation) Then
                            PrefOffsetRight = PrefPascalCase.Item("OffsetRight")
                        End If
                    End If
                    If PrefPascalCase.ContainsKey("OffsetBottom") Then
                        Dim OBValidation As Double = False
                        If Double.TryParse(PrefPascalCase.Item("OffsetBottom"), OBValidation) Then
                            PrefOffsetBottom = PrefPascalCase.Item("OffsetBottom")
                        End If
                    End If
                    If PrefPascalCase.ContainsKey("UseAnimations") Then
                        Dim UAValidation As Boolean = False
                        If Boolean.TryParse(PrefPascalCase.Item("UseAnimations"), UAValidation) Then
                            PrefUseAnimations = PrefPascalCase.Item("UseAnimations")
                        End If
                    End If
                    If PrefPascalCase.ContainsKey("ThemeColour1") Then
                        Dim tempHex As String
                        ' A value is accepted only if the text after the first character parses as
                        ' an Int32 in hex and the first character is '#'. For example, '#80FF00'
                        ' and '#FF000000' pass, '80FF00' fails the '#' test, and nine or more hex
                        ' digits fail the parse. An empty value makes Substring(1) throw, which
                        ' the outer Catch turns into a message box and an early end to the load.
                        If Integer.TryParse(PrefPascalCase.Item("ThemeColour1").Substring(1), Globalization.NumberStyles.HexNumber, Nothing, tempHex) Then
                            If PrefPascalCase.Item("ThemeColour1").Substring(0, 1) = "#" Then
                                PrefThemeColour1 = PrefPascalCase.Item("ThemeColour1")
                            End If
                        End If
                    End If
                    ' Uses the same hex and '#' test as ThemeColour1.
                    If PrefPascalCase.ContainsKey("ThemeColour2") Then
                        Dim tempHex As String
                        If Integer.TryParse(PrefPascalCase.Item("ThemeColour2").Substring(1), Globalization.NumberStyles.HexNumber, Nothing, tempHex) Then
                            If PrefPascalCase.Item("ThemeColour2").Substring(0, 1) = "#" Then
                                PrefThemeColour2 = PrefPascalCase.Item("ThemeColour2")
                            End If
                        End If
                    End If
                    ' Assigns the field directly instead of going through the TextColour setter,
                    ' so loading a text colour never overwrites the secondary colour read in the
                    ' next block.
                    If PrefPascalCase.ContainsKey("TextColour") Then
                        Dim tempHex As String
                        If Integer.TryParse(PrefPascalCase.Item("TextColour").Substring(1), Globalization.NumberStyles.HexNumber, Nothing, tempHex) Then
                            If PrefPascalCase.Item("TextColour").Substring(0, 1) = "#" Then
                                PrefTextColour = PrefPascalCase.Item("TextColour")
                            End If
                        End If
                    End If
                    If PrefPascalCase.ContainsKey("SecondaryTextColour") Then
                        Dim tempHex As String
                        If Integer.TryParse(PrefPascalCase.Item("SecondaryTextColour").Substring(1), Globalization.NumberStyles.HexNumber, Nothing, tempHex) Then
                            If PrefPascalCase.Item("SecondaryTextColour").Substring(0, 1) = "#" Then
                                PrefSecondaryTextColour = PrefPascalCase.Item("SecondaryTextColour")
                            End If
                        End If
                    End If
                    If PrefPascalCase.ContainsKey("UseGradient") Then
                        Dim UGValidation As Boolean = False
                        If Boolean.TryParse(PrefPascalCase.Item("UseGradient"), UGValidation) Then
                            PrefUseGradient = PrefPascalCase.Item("UseGradient")
                        End If
                    End If

                    If PrefPascalCase.ContainsKey("BackgroundOpacity") Then
                        Dim BOValidation As Double = False
                        If Double.TryParse(PrefPascalCase.Item("BackgroundOpacity"), BOValidation) Then
                            ' The comparisons on the Object value are late-bound, so the raw text
                            ' is converted to a number for the 0 to 1 range check, the same range
                            ' the property setter applies.
                            If PrefPascalCase.Item("BackgroundOpacity") >= 0 And PrefPascalCase.Item("BackgroundOpacity") <= 1 Then
                                PrefBackgroundOpacity = PrefPascalCase.Item("BackgroundOpacity")
                            End If
                        End If
                    End If
                    If PrefPascalCase.ContainsKey("OpacityOnSlideBackgrounds") Then
                        Dim OOSBValidation As Boolean = False
                        If Boolean.TryParse(PrefPascalCase.Item("OpacityOnSlideBackgrounds"), OOSBValidation) Then
                            PrefOpacityOnSlideBackgrounds = PrefPascalCase.Item("OpacityOnSlideBackgrounds")
                        End If
                    End If
                    If PrefPascalCase.ContainsKey("ModifyVotesShowLeaderboard") Then
                        Dim MVSLValidation As Boolean = False
                        If Boolean.TryParse(PrefPascalCase.Item("ModifyVotesShowLeaderboard"), MVSLValidation) Then
                            PrefModifyVotesShowLeaderboard = PrefPascalCase.Item("ModifyVotesShowLeaderboard")
                        End If
                    End If
                    If PrefPascalCase.ContainsKey("FinalResultsWhenHidden") Then
                        Dim FRWHValidation As Boolean = False
                        If Boolean.TryParse(PrefPascalCase.Item("FinalResultsWhenHidden"), FRWHValidation) Then
                            PrefFinalResultsWhenHidden = PrefPascalCase.Item("FinalResultsWhenHidden")
                        End If
                    End If
                    If PrefPascalCase.ContainsKey("AutoHideTotalsRound") Then
                        Dim AutoHideTotalsValidation As Integer = 0
                        ' Any integer is accepted, with no upper or lower bound.
                        If Integer.TryParse(PrefPascalCase.Item("AutoHideTotalsRound"), AutoHideTotalsValidation) Then
                            PrefAutoHideTotalsRound = PrefPascalCase.Item("AutoHideTotalsRound")
                        End If
                    End If
                    If PrefPascalCase.ContainsKey("HideLeaderboard") Then
                        If Not String.IsNullOrWhiteSpace(PrefPascalCase.Item("HideLeaderboard")) Then
                            Dim newHideLeaderboard As String = PrefPascalCase.Item("HideLeaderboard")
                            ' Uses an exact, case-sensitive match against the same three values
                            ' the HideLeaderboard setter allows.
                            If newHideLeaderboard = "Always" Or newHideLeaderboard = "WhenTotalsHidden" Or newHideLeaderboard = "Never" Then
                                PrefHideLeaderboard = newHideLeaderboard
                            End If
                        End If
                    End If
                    If PrefPascalCase.ContainsKey("ShowGettingStartedWindow") Then
                        Dim SGWValidation As Boolean = False
                        If Boolean.TryParse(PrefPascalCase.Item("ShowGettingStartedWindow"), SGWValidation) Then
                            PrefShowGettingStartedWindow = PrefPascalCase.Item("ShowGettingStartedWindow")
                        End If
                    End If
                    If PrefPascalCase.ContainsKey("HideButtons") Then
                        Dim HBValidation As Boolean = False
                        If Boolean.TryParse(PrefPascalCase.Item("HideButtons"), HBValidation) Then
                            PrefHideButtons = PrefPascalCase.Item("HideButtons")
                        End If
                    End If
                    If PrefPascalCase.ContainsKey("VotesBeforeReveal") Then
                        If Not String.IsNullOrWhiteSpace(PrefPascalCase.Item("VotesBeforeReveal")) Then
                            Dim newVotesBeforeReveal As String = PrefPascalCase.Item("VotesBeforeReveal")
                            ' Any other text keeps the current value, which is 'Show' at first.
                            If newVotesBeforeReveal = "Show" Or newVotesBeforeReveal = "Obscure" Or newVotesBeforeReveal = "Hide" Then
                                PrefVotesBeforeReveal = newVotesBeforeReveal
                            End If
                        End If
                    End If
                    If PrefPascalCase.ContainsKey("MaxPlayers") Then
                        Dim MPValidation As Integer = 0
                        If Integer.TryParse(PrefPascalCase.Item("MaxPlayers"), MPValidation) Then
                            PrefMaxPlayers = PrefPascalCase.Item("MaxPlayers")
                        End If
                    End If
                    If PrefPascalCase.ContainsKey("DisplayOrder") Then
                        Dim DOValidation As Boolean = False
                        ' Uses an exact, case-sensitive match against Asc or Desc. RevealOrder
                        ' below uses the same rule.
                        If PrefPascalCase.Item("DisplayOrder") = "Asc" Or PrefPascalCase.Item("DisplayOrder") = "Desc" Then DOValidation = True
                        If DOValidation = True Then
                            PrefDisplayOrder = PrefPascalCase.Item("DisplayOrder")
                        End If
                    End If
                    If PrefPascalCase.ContainsKey("RevealOrder") Then
                        Dim Rvalidation As Boolean = False
                        If PrefPascalCase.Item("RevealOrder") = "Asc" Or PrefPascalCase.Item("RevealOrder") = "Desc" Then Rvalidation = True
                        If Rvalidation = True Then
                            PrefRevealOrder = PrefPascalCase.Item("RevealOrder")
                        End If
                    End If
                    If PrefPascalCase.ContainsKey("FinalResultsPlayersToShow") Then
                        Dim FRPTSvalidation As Boolean = False
                        ' IsNumeric, through AndAlso, rejects text such as 'two' before any
                        ' numeric comparison runs. The Or chain then evaluates every comparison
                        ' against the same set the setter allows.
                        If IsNumeric(PrefPascalCase.Item("FinalResultsPlayersToShow")) AndAlso (PrefPascalCase.Item("FinalResultsPlayersToShow") = -1 Or PrefPascalCase.Item("FinalResultsPlayersToShow") = 0 Or PrefPascalCase.Item("FinalResultsPlayersToShow") = 1 Or PrefPascalCase.Item("FinalResultsPlayersToShow") = 2 Or PrefPascalCase.Item("FinalResultsPlayersToShow") = 3 Or PrefPascalCase.Item("FinalResultsPlayersToShow") = 5) Then FRPTSvalidation = True
                        If FRPTSvalidation = True Then
                            PrefFinalResultsPlayersToShow = PrefPascalCase.Item("FinalResultsPlayersToShow")
                        End If
                    End If
                    If PrefPascalCase.ContainsKey("FinalResultsMultiScreen") Then
                        Dim FRMSvalidation As Boolean = False
                        If Boolean.TryParse(PrefPascalCase.Item("FinalResultsMultiScreen"), FRMSvalidation) Then
                            PrefFinalResultsMultiScreen = PrefPascalCase.Item("FinalResultsMultiScreen")
                        End If
                    End If
                    If PrefPascalCase.ContainsKey("FinalResultsTitleBeforeReveal") Then
                        Dim FRTBRvalidation As Boolean = False
                        If Boolean.TryParse(PrefPascalCase.Item("FinalResultsTitleBeforeReveal"), FRTBRvalidation) Then
                            PrefFinalResultsTitleBeforeReveal = PrefPascalCase.Item("FinalResultsTitleBeforeReveal")
                        End If
                    End If
                    If PrefPascalCase.ContainsKey("FinalResultsHideIneligibleOnFullLeaderboard") Then
                        Dim FRHIOFLvalidation As Boolean = False
                        If Boolean.TryParse(PrefPascalCase.Item("FinalResultsHideIneligibleOnFullLeaderboard"), FRHIOFLvalidation) Then
                            PrefFinalResultsHideIneligibleOnFullLeaderboard = PrefPascalCase.Item("FinalResultsHideIneligibleOnFullLeaderboard")
                        End If
                    End If
                    If PrefPascalCase.ContainsKey("FontHeadings") Then
                        If Not String.IsNullOrWhiteSpace(PrefPascalCase.Item("FontHeadings")) Then
                            PrefFontHeadings = PrefPascalCase.Item("FontHeadings")
                        End If
                    End If
                    If PrefPascalCase.ContainsKey("FontVotes") Then
                        If Not String.IsNullOrWhiteSpace(PrefPascalCase.Item("FontVotes")) Then
                            PrefFontVotes = PrefPascalCase.Item("FontVotes")
                        End If
                    End If
                    If PrefPascalCase.ContainsKey("HeaderImage") Then
                        ' Matches by substring in the order Logo, Sponsor, None. A saved
                        ' 'Logo,Sponsor' therefore loads as 'Logo', and 'SponsorNone' loads as
                        ' 'Sponsor'. Text containing none of the three keeps the current value.
                        If PrefPascalCase.Item("HeaderImage").Contains("Logo") Then
                            PrefHeaderImage = "Logo"
                        ElseIf PrefPascalCase.Item("HeaderImage").Contains("Sponsor") Then
                            PrefHeaderImage = "Sponsor"
                        ElseIf PrefPascalCase.Item("HeaderImage").Contains("None") Then
                            PrefHeaderImage = "None"
                        End If
                    End If
                    If PrefPascalCase.ContainsKey("BottomImage") Then
                        ' Exact matches are tested first, so the single values are not caught by
                        ' the combined test. Any text containing both words, such as
                        ' 'Sponsor,Logo', is turned into 'Logo,Sponsor'.
                        If PrefPascalCase.Item("BottomImage") = "Logo" Then
                            PrefBottomImage = "Logo"
                        ElseIf PrefPascalCase.Item("BottomImage") = "Sponsor" Then
                            PrefBottomImage = "Sponsor"
                        ElseIf PrefPascalCase.Item("BottomImage").Contains("Logo") And PrefPascalCase.Item("BottomImage").Contains("Sponsor") Then
                            PrefBottomImage = "Logo,Sponsor"
                        ElseIf PrefPascalCase.Item("BottomImage") = "None" Then
                            PrefBottomImage = "None"
                        Else
                            ' Leave as default, probably illegal type
                        End If
                    End If
                    If PrefPascalCase.ContainsKey("ImageGroupBackground") Then
                        ' A blank name is skipped, so the group keeps its current value. The other
                        ' three image groups follow the same rule.
                        If Not String.IsNullOrWhiteSpace(PrefPascalCase.Item("ImageGroupBackground")) Then
                            PrefImageGroupBackground = PrefPascalCase.Item("ImageGroupBackground")
                        End If
                    End If
                    If PrefPascalCase.ContainsKey("ImageGroupSponsor") Then
                        If Not String.IsNullOrWhiteSpace(PrefPascalCase.Item("ImageGroupSponsor")) Then
                            PrefImageGroupSponsor = PrefPascalCase.Item("ImageGroupSponsor")
                        End If
                    End If
                    If PrefPascalCase.ContainsKey("ImageGroupPlayer") Then
                        If Not String.IsNullOrWhiteSpace(PrefPascalCase.Item("ImageGroupPlayer")) Then
                            PrefImageGroupPlayer = PrefPascalCase.Item("ImageGroupPlayer")
                        End If
                    End If
                    If PrefPascalCase.ContainsKey("ImageGroupClubLogo") Then
                        If Not String.IsNullOrWhiteSpace(PrefPascalCase.Item("ImageGroupClubLogo")) Then
                            PrefImageGroupClubLogo = PrefPascalCase.Item("ImageGroupClubLogo")
                        End If
                    End If
                    If PrefPascalCase.ContainsKey("ImageBarSize") Then
                        ' Only the two sizes the ImageBarSize setter allows are loaded, matched
                        ' with case.
                        If PrefPascalCase.Item("ImageBarSize") = "Large" Or PrefPascalCase.Item("ImageBarSize") = "Small" Then
                            PrefImageBarSize = PrefPascalCase.Item("ImageBarSize")
                        End If
                    End If
                    If PrefPascalCase.ContainsKey("MediaAutoPlay") Then
                        Dim staValidation As Boolean = False
                        If Boolean.TryParse(PrefPascalCase.Item("MediaAutoPlay"), staValidation) Then
                            PrefMediaAutoPlay = PrefPascalCase.Item("MediaAutoPlay")
                        End If
                    End If
                    If PrefPascalCase.ContainsKey("AutoRunInterval") Then
                        Dim ariValidation As Double = False
                        ' Only whether the text parses is checked here; the 0.5 to 3600 clamp is
                        ' in the AutoRunInterval setter and is not applied on this path.
                        If Double.TryParse(PrefPascalCase.Item("AutoRunInterval"), ariValidation) Then
                            PrefAutoRunInterval = PrefPascalCase.Item("AutoRunInterval")
                        End If
                    End If
                    If PrefPascalCase.ContainsKey("AutoRunStartOnLoad") Then
                        Dim ariValidation As Boolean = False
                        If Boolean.TryParse(PrefPascalCase.Item("AutoRunStartOnLoad"), ariValidation) Then
                            PrefAutoRunStartOnLoad = PrefPascalCase.Item("AutoRunStartOnLoad")
                        End If
                    End If
                    If PrefPascalCase.ContainsKey("AutoRunPauseOnFinalResults") Then
                        Dim ariValidation As Boolean = False
                        If Boolean.TryParse(PrefPascalCase.Item("AutoRunPauseOnFinalResults"), ariValidation) Then
                            PrefAutoRunPauseOnFinalResults = PrefPascalCase.Item("AutoRunPauseOnFinalResults")
                        End If
                    End If
                    If PrefPascalCase.ContainsKey("AutoRunPauseOnCustomSlide") Then
                        Dim ariValidation As Boolean = False
                        If Boolean.TryParse(PrefPascalCase.Item("AutoRunPauseOnCustomSlide"), ariValidation) Then
                            PrefAutoRunPauseOnCustomSlide = PrefPascalCase.Item("AutoRunPauseOnCustomSlide")
                        End If
                    End If
                    If PrefPascalCase.ContainsKey("AutoRunPauseOnNextPresentation") Then
                        Dim ariValidation As Boolean = False
                        If Boolean.TryParse(PrefPascalCase.Item("AutoRunPauseOnNextPresentation"), ariValidation) Then
                            PrefAutoRunPauseOnNextPresentation = PrefPascalCase.Item("AutoRunPauseOnNextPresentation")
                        End If
                    End If
                    If PrefPascalCase.ContainsKey("PresenterControlsShowVotePreviews") Then
                        Dim BGRandomValidation As Boolean = False
                        If Boolean.TryParse(PrefPascalCase.Item("PresenterControlsShowVotePreviews"), BGRandomValidation) Then
                            PrefPresenterControlsShowVotePreviews = PrefPascalCase.Item("PresenterControlsShowVotePreviews")
                        End If
                    End If
                    ' Tutorials
                    If PrefPascalCase.ContainsKey("ShowTutorialGettingStarted") Then
                        ' The tutorial flags are validated the same way as the presentation
                        ' Booleans above.
                        Dim validation As Boolean = False
                        If Boolean.TryParse(PrefPascalCase.Item("ShowTutorialGettingStarted"), validation) Then
                            PrefShowTutorialGettingStarted = PrefPascalCase.Item("ShowTutorialGettingStarted")
                        End If
                    End If
                    If PrefPascalCase.ContainsKey("ShowTutorialAccount") Then
                        Dim validation As Boolean = False
                        If Boolean.TryParse(PrefPascalCase.Item("ShowTutorialAccount"), validation) Then
                            PrefShowTutorialAccount = PrefPascalCase.Item("ShowTutorialAccount")
                        End If
                    End If
                    If PrefPascalCase.ContainsKey("ShowTutorialPresentationPreferences") Then
                        Dim validation As Boolean = False
                        If Boolean.TryParse(PrefPascalCase.Item("ShowTutorialPresentationPreferences"), validation) Then
                            PrefShowTutorialPresentationPreferences = PrefPascalCase.Item("ShowTutorialPresentationPreferences")
                        End If
                    End If
                    If PrefPascalCase.ContainsKey("ShowTutorialImages") Then
                        Dim validation As Boolean = False
                        If Boolean.TryParse(PrefPascalCase.Item("ShowTutorialImages"), validation) Then
                            PrefShowTutorialImages = PrefPascalCase.Item("ShowTutorialImages")
                        End If
                    End If
                    If PrefPascalCase.ContainsKey("ShowTutorialCustomSlides") Then
                        Dim validation As Boolean = False
                        If Boolean.TryParse(PrefPascalCase.Item("ShowTutorialCustomSlides"), validation) Then
                            PrefShowTutorialCustomSlides = PrefPascalCase.Item("ShowTutorialCustomSlides")
                        End If
                    End If
                    If PrefPascalCase.ContainsKey("ShowTutorialSchedule") Then
                        Dim validation As Boolean = False
                        If Boolean.TryParse(PrefPascalCase.Item("ShowTutorialSchedule"), validation) Then
                            PrefShowTutorialSchedule = PrefPascalCase.Item("ShowTutorialSchedule")
                        End If
                    End If
                    If PrefPascalCase.ContainsKey("ShowTutorialEnteringVotes") Then
                        Dim validation As Boolean = False
                        If Boolean.TryParse(PrefPascalCase.Item("ShowTutorialEnteringVotes"), validation) Then
                            PrefShowTutorialEnteringVotes = PrefPascalCase.Item("ShowTutorialEnteringVotes")
                        End If
                    End If
                    If PrefPascalCase.ContainsKey("ShowTutorialPresenterControls") Then
                        Dim validation As Boolean = False
                        If Boolean.TryParse(PrefPascalCase.Item("ShowTutorialPresenterControls"), validation) Then
                            PrefShowTutorialPresenterControls = PrefPascalCase.Item("ShowTutorialPresenterControls")
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' The message is shown but not logged, unlike the exceptions handled by
            ' SavePreferences.
            MessageBox.Show(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Reads proj.config from ApplicationData: the project folder, up to five recent folders, the
    ''' skipped update version and the last news message ID. The recent folders are appended in key
    ''' order 1 to 5 without clearing the list first, and the constructor calls this while the list
    ''' is still empty. A missing file leaves every field at its initial value.
    ''' </summary>
    Public Sub ReloadAppDataPreferences()
        Try
            Dim PrefPascalCase As Dictionary(Of String, Object)
            If IO.File.Exists(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\PelveTec\proj.config") Then
                PrefPascalCase = Controller.ConvertPreferenceFile(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\PelveTec\proj.config")
                If PrefPascalCase.ContainsKey("ProjectFolder") Then
                    If Not String.IsNullOrWhiteSpace(PrefPascalCase.Item("ProjectFolder")) Then
                        ' Stored as raw text, without the trailing-backslash step of the
                        ' ProjectFolder setter and without checking that the folder still exists;
                        ' the constructor checks existence before using it.
                        PrefProjectFolder = PrefPascalCase.Item("ProjectFolder")
                    End If
                End If
                ' Keys past PreviousProjectFolder5 are never read, which matches the cap of five
                ' in AddToPreviousProjectFolderList. A blank or missing key in the middle moves
                ' the later folders up one place in the list.
                If PrefPascalCase.ContainsKey("PreviousProjectFolder1") Then
                    If Not String.IsNullOrWhiteSpace(PrefPascalCase.Item("PreviousProjectFolder1")) Then
                        PrefPreviousProjectFolderList.Add(PrefPascalCase.Item("PreviousProjectFolder1"))

                    End If
                End If
                If PrefPascalCase.ContainsKey("PreviousProjectFolder2") Then
                    If Not String.IsNullOrWhiteSpace(PrefPascalCase.Item("PreviousProjectFolder2")) Then
                        PrefPreviousProjectFolderList.Add(PrefPascalCase.Item("PreviousProjectFolder2"))
                    End If
                End If
                If PrefPascalCase.ContainsKey("PreviousProjectFolder3") Then
                    If Not String.IsNullOrWhiteSpace(PrefPascalCase.Item("PreviousProjectFolder3")) Then
                        PrefPreviousProjectFolderList.Add(PrefPascalCase.Item("PreviousProjectFolder3"))
                    End If
                End If
                If PrefPascalCase.ContainsKey("PreviousProjectFolder4") Then
                    If Not String.IsNullOrWhiteSpace(PrefPascalCase.Item("PreviousProjectFolder4")) Then
                        PrefPreviousProjectFolderList.Add(PrefPascalCase.Item("PreviousProjectFolder4"))
                    End If
                End If
                If PrefPascalCase.ContainsKey("PreviousProjectFolder5") Then
                    If Not String.IsNullOrWhiteSpace(PrefPascalCase.Item("PreviousProjectFolder5")) Then
                        PrefPreviousProjectFolderList.Add(PrefPascalCase.Item("PreviousProjectFolder5"))
                    End If
                End If
                If PrefPascalCase.ContainsKey("AutoUpdateSkipVersion") Then
                    If Not String.IsNullOrWhiteSpace(PrefPascalCase.Item("AutoUpdateSkipVersion")) Then
                        PrefAutoUpdateSkipVersion = PrefPascalCase.Item("AutoUpdateSkipVersion")
                    End If
                End If
                If PrefPascalCase.ContainsKey("PreviousNewsMessageID") Then
                    ' Non-numeric text keeps the -1 default.
                    If IsNumeric(PrefPascalCase.Item("PreviousNewsMessageID")) Then
                        PrefPreviousNewsMessageID = PrefPascalCase.Item("PreviousNewsMessageID")
                    End If
                End If
            Else
                ' File doesn't exist, but shouldn't overwrite until an end of session save or SavePreferences() call.
            End If
        Catch ex As Exception
            Controller.LogEvent("Preferences - ReloadAppDataPreferences", ex.Message)
            MessageBox.Show("Error: " & ex.Message, "Error")
        End Try
    End Sub
    ''' <summary>
    ''' Reads the date and version written by UpdateLastOpenedDetails. A date that DateTime.TryParse
    ''' rejects leaves the field unchanged, today by default, and any version text present is taken
    ''' as given. There is no Try here, so a read failure reaches the caller; in the constructor,
    ''' the constructor's own handler catches it.
    ''' </summary>
    Public Sub ReloadLastOpenedDetails()
        If IO.File.Exists(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\PelveTec\pref.config") Then
            Dim PrefPascalCase = Controller.ConvertPreferenceFile(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\PelveTec\pref.config")
            If PrefPascalCase.ContainsKey("LastOpenedDate") Then
                Dim validation As Date = Nothing
                If DateTime.TryParse(PrefPascalCase.Item("LastOpenedDate"), validation) Then
                    PrefLastOpenedDate = validation.ToShortDateString
                End If
            End If
            If PrefPascalCase.ContainsKey("LastOpenedVersion") Then
                PrefLastOpenedVersion = PrefPascalCase.Item("LastOpenedVersion")
            End If
        End If
    End Sub
    ''' <summary>
    ''' Gives each presentation and presenter-control field the same value as its initialiser, then
    ''' calls SavePreferences. That call shows an error instead of saving when no project folder is
    ''' set. The tutorial flags, the project folder, the recent list and the ApplicationData values
    ''' are not changed.
    ''' </summary>
    Public Sub ResetToDefaults()
        'Presentation
        PrefFullScreen = True
        PrefStartOnLeaderboardMidPresentation = False
        PrefRandomImageOrderBackground = True
        PrefRandomImageOrderSponsor = True
        PrefPlayerImagesMatchVotes = True
        PrefPlayerImagesLeaderboards = False
        PrefPlayerImagesFinalResults = True
        PrefClubLogoMatchVotes = True
        PrefClubLogoLeaderboards = False
        PrefClubLogoFinalResults = True
        PrefOffsetLeft = 0
        PrefOffsetTop = 0
        PrefOffsetRight = 0
        PrefOffsetBottom = 0
        PrefUseAnimations = True
        PrefThemeColour1 = "#80FF00"
        PrefThemeColour2 = "#008000"
        PrefUseGradient = False
        PrefBackgroundOpacity = 0.7
        PrefOpacityOnSlideBackgrounds = False
        PrefModifyVotesShowLeaderboard = True
        PrefFinalResultsWhenHidden = True
        PrefAutoHideTotalsRound = -1 'None
        PrefHideLeaderboard = "Never"
        PrefShowGettingStartedWindow = True
        PrefHideButtons = False
        PrefVotesBeforeReveal = "Show"
        PrefMaxPlayers = 10
        PrefDisplayOrder = "Asc"
        PrefRevealOrder = "Asc"
        PrefFinalResultsPlayersToShow = 2
        PrefFinalResultsMultiScreen = True
        PrefFinalResultsTitleBeforeReveal = True
        PrefFinalResultsHideIneligibleOnFullLeaderboard = False
        PrefFontHeadings = "Cambria"
        PrefFontVotes = "Cambria"
        PrefHeaderImage = "Logo"
        PrefBottomImage = "Sponsor"
        PrefImageGroupBackground = "Default"
        PrefImageGroupSponsor = "Default"
        PrefImageGroupPlayer = "Default"
        PrefImageGroupClubLogo = "Default"
        PrefImageBarSize = "Small"
        PrefMediaAutoPlay = True
        PrefTextColour = "#FF000000"
        PrefSecondaryTextColour = "#FF1F1F1F"
        PrefAutoRunInterval = 2
        PrefAutoRunStartOnLoad = False
        PrefAutoRunPauseOnFinalResults = True
        PrefAutoRunPauseOnCustomSlide = False
        PrefAutoRunPauseOnNextPresentation = False
        'Presenter Controls
        PrefPresenterControlsShowVotePreviews = True
        ' Because of this call, the missing-file branch of ReloadPreferences also creates a new
        ' pref.config.
        SavePreferences()
    End Sub
    ''' <summary>
    ''' The loading order matters: proj.config must be read first, because it sets
    ''' PrefProjectFolder, which ProjectFolder, ProjectFolderConfig and ReloadPreferences all depend
    ''' on. Any exception is logged and shown, and the object is still constructed, holding whatever
    ''' had loaded before the failure.
    ''' </summary>
    Public Sub New()
        Try
            ReloadAppDataPreferences()
            ReloadLastOpenedDetails()
            'project preferences
            If (Not String.IsNullOrWhiteSpace(ProjectFolder)) And IO.Directory.Exists(ProjectFolder) Then
                ' Creates Config in an existing project folder so that the move below has a
                ' destination.
                If Not IO.Directory.Exists(ProjectFolderConfig) Then
                    IO.Directory.CreateDirectory(ProjectFolderConfig)
                End If
                ' Moves a pref.config found at the project root into Config, unless Config already
                ' has one, in which case both files stay where they are.
                If IO.File.Exists(ProjectFolder & "\pref.config") Then
                    If IO.File.Exists(ProjectFolderConfig & "pref.config") Then
                        'don't overwrite ProjectFolderConfig with ProjectFolder. This situation should never happen.
                    Else
                        IO.File.Move(ProjectFolder & "\pref.config", ProjectFolderConfig & "pref.config")
                    End If
                End If
                ' Checks the raw field with the same guard ReloadPreferences uses, while the outer
                ' test used the normalised getter.
                If IO.Directory.Exists(PrefProjectFolder) And (Not String.IsNullOrWhiteSpace(PrefProjectFolder)) Then 'If project folder is populated, reload preferences. Otherwise just let defaults load
                    ReloadPreferences()
                End If
            End If
        Catch ex As Exception
            Controller.LogEvent("Preferences - New", ex.Message)
            MessageBox.Show("Error: " & ex.Message, "Error")
        End Try
    End Sub
End Class
