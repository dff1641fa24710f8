' Shows the final standings for one leaderboard entry or for a contiguous range of entries, using
' the name, team, logo and photo lookups passed in at construction. The constructor stores the
' four dictionaries, blanks the declared text blocks and calls Colourise, which styles those
' blocks from Controller.Preferences and sets a flag so rows generated later get the same colours
' and font. The caller then picks one LoadLeaderboard overload. A single index goes to
' SinglePlayer, which collapses the extra columns and shows a large score. A range goes to
' MultiplePlayers, which fills the declared controls with the first entry and adds a grid row of
' new controls for each further entry. Entries are found by their position in the leaderboard
' dictionary's enumeration, and the other lookups are keyed by player name, or by team name for
' logos.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

''' <summary>
''' The load methods never undo the row, column and alignment changes they make, so a second
''' LoadLeaderboard call on the same instance starts from the layout the first call left behind.
''' </summary>
Public Class FinalResultsSinglePlayer

    ''' <summary>
    ''' This Controller instance is used here only for Preferences and LoadImageIntoCache.
    ''' </summary>
    Dim Controller As New Controller

    ''' <summary>
    ''' Entries are read by position with ElementAt, so the dictionary's enumeration order decides
    ''' which player appears at each index.
    ''' </summary>
    Dim Leaderboard As New Dictionary(Of String, Double)
    ''' <summary>
    ''' Maps player name to team name; a missing key leaves the team empty, which hides or blanks
    ''' the club display.
    ''' </summary>
    Dim PlayerTeamList As New Dictionary(Of String, String)
    ''' <summary>
    ''' Maps team name to logo file path; it is consulted only when a team is known and the
    ''' club-logo preference is on.
    ''' </summary>
    Dim ClubLogoImageList As New Dictionary(Of String, String)
    ''' <summary>
    ''' Maps player name to photo file path; a path is used only if that file exists on disk and the
    ''' photo preference is on.
    ''' </summary>
    Dim PLayerImageList As New Dictionary(Of String, String)

    ''' <summary>
    ''' Set by Colourise, which the constructor always calls, so it is already True whenever a load
    ''' method runs; MultiplePlayers checks it to style the rows it creates.
    ''' </summary>
    Dim ColouriseAdditionalPlayers As Boolean = False

    '-----------------------------------------------------------------------------------------------------------------------------------------------------
    'New
    Sub New(ByVal Leaderboard As Dictionary(Of String, Double), ByVal PlayerTeamList As Dictionary(Of String, String), ByVal ClubLogoImageList As Dictionary(Of String, String), ByVal PLayerImageList As Dictionary(Of String, String))

        'Load components
        InitializeComponent()

        'Create transferred values
        Me.Leaderboard = Leaderboard
        Me.PlayerTeamList = PlayerTeamList
        Me.ClubLogoImageList = ClubLogoImageList
        Me.PLayerImageList = PLayerImageList

        'Clear text boxes
        TextBlockPlayerClub.Text = ""
        ' Blanked so that any part a load method leaves unset, such as the club text when a logo
        ' is shown instead, displays nothing.
        TextBlockPlayerName.Text = ""
        TextBlockPlayerScore.Text = ""
        TextBlockPlayerScoreMain.Text = ""

        'Colourise theme
        Colourise()

    End Sub
    '-----------------------------------------------------------------------------------------------------------------------------------------------------
    'Load player(s)

    'Single player
    Public Sub LoadLeaderboard(ByVal LeaderboardIndex As Integer)
        'Call sub
        SinglePlayer(LeaderboardIndex)
    End Sub

    'Range of players
    Public Sub LoadLeaderboard(ByVal LeaderboardIndexStart As Integer, ByVal LeaderboardIndexEnd As Integer)
        'Call single player
        If LeaderboardIndexStart = LeaderboardIndexEnd Then
            ' A start equal to the end is a one-entry range, so it gets the single-player layout
            ' instead of the table.
            SinglePlayer(LeaderboardIndexStart)
            'Else if direct to multiple
        ElseIf LeaderboardIndexEnd > LeaderboardIndexStart Then
            ' The range is inclusive: (2, 4) shows indices 2, 3 and 4.
            MultiplePlayers(LeaderboardIndexStart, LeaderboardIndexEnd)
        Else 'Reverse order
            ' The bounds are swapped so the loop always counts upward; (5, 2) is shown exactly
            ' like (2, 5).
            MultiplePlayers(LeaderboardIndexEnd, LeaderboardIndexStart)
        End If
    End Sub

    'Single player
    Private Sub SinglePlayer(ByVal LeaderboardIndex As Integer)
        '----------------------------------------------
        'Single player
        '----------------------------------------------
        'Get player's name and score
        Dim PlayerName As String = Leaderboard.ElementAt(LeaderboardIndex).Key
        ' ElementAt walks the dictionary in enumeration order; an index outside 0 to Count - 1
        ' throws before any layout has been changed.
        Dim PlayerScore As Double = Leaderboard.ElementAt(LeaderboardIndex).Value
        'Get player's team
        Dim PlayerTeam As String = ""
        ' Both lookups fall back to an empty string when the name is absent, and the checks below
        ' treat that as no team and no photo.
        Dim PlayerImage As String = ""
        If PlayerTeamList.ContainsKey(PlayerName) Then
            PlayerTeam = PlayerTeamList(PlayerName)
        End If
        'Get player's image
        If PLayerImageList.ContainsKey(PlayerName) Then
            PlayerImage = PLayerImageList(PlayerName)
        End If

        'Remove additional columns
        ColumnDefinitionsPlayerScore.Width = New GridLength(0)
        ' The score column and the small-photo column collapse, because this layout shows the
        ' photo and the score in the main-area elements instead.
        ColumnDefinitionPlayerImage.Width = New GridLength(0)

        'Add image to single player
        If (System.IO.File.Exists(PlayerImage) = True) And String.IsNullOrWhiteSpace(PlayerImage) = False And Controller.Preferences.PlayerImagesFinalResults = True Then
            'Get player's image
            ImagePlayerImageMain.Source = Controller.LoadImageIntoCache(PlayerImage, 150)
            ImagePlayerImage.MaxHeight = 60
            ImagePlayerImage.MaxHeight = 20
            'If no player's image
        Else
            ' Without a usable photo, the photo row collapses to zero height so it leaves no gap.
            RowDefinitionPlayerPhoto.Height = New GridLength(0)
        End If

        'Set name and score
        TextBlockPlayerName.Text = PlayerName
        ' The Double score is turned into text by implicit conversion in the current culture's
        ' number format, and it is written to both the main and the column score blocks.
        TextBlockPlayerScoreMain.Text = PlayerScore
        TextBlockPlayerScore.Text = PlayerScore

        'Add club logo to single player
        If String.IsNullOrWhiteSpace(PlayerTeam) = False Then
            'Add club logo if enabled to single players
            If Controller.Preferences.ClubLogoFinalResults = True And ClubLogoImageList.ContainsKey(PlayerTeam) Then
                'Get club logo
                ImagePlayerClubImage.Source = Controller.LoadImageIntoCache(ClubLogoImageList(PlayerTeam), 300)
                ImagePlayerClubImage.MaxHeight = 60
                ImagePlayerClubImage.MaxHeight = 20
                'Else move name to centre
            Else
                ' When a team is known but no logo is shown, the club column collapses and the
                ' team is folded into the centred name: team X and player Y give "X  |  Y".
                TextBlockPlayerName.HorizontalAlignment = HorizontalAlignment.Center
                ColumnDefinitionClubName.Width = New GridLength(0)
                ' This reads the name text assigned above, so it must stay after that assignment
                ' or the player's name would be lost.
                TextBlockPlayerName.Text = PlayerTeam & "  |  " & TextBlockPlayerName.Text
            End If
            'If no player's team
        Else
            ' With no team at all, the name is centred and the club column collapses in the same
            ' way, but the name is shown alone.
            TextBlockPlayerName.HorizontalAlignment = HorizontalAlignment.Center
            ColumnDefinitionClubName.Width = New GridLength(0)
        End If
    End Sub

    'Multiple players
    Private Sub MultiplePlayers(ByVal LeaderboardIndexStart As Integer, ByVal LeaderboardIndexEnd As Integer)
        '----------------------------------------------
        'Multiple players
        '----------------------------------------------

        'Reset rows
        RowDefinitionPlayerPhoto.Height = New GridLength(0)
        ' The photo row and the large main-score row serve the single-entry layout, so both
        ' collapse for the table.
        RowDefinitionPlayerScoreMain.Height = New GridLength(0)

        'Get row and end of leaderboard and get rows to add
        Dim RowsToAdd As Integer = LeaderboardIndexEnd - LeaderboardIndexStart

        ' One row is added here and one more for each further entry inside the loop. New controls
        ' go in row CounterMain, so for the range 2 to 5 the entries at 3, 4 and 5 land in rows 1,
        ' 2 and 3, while index 2 fills the controls declared in the markup.
        GridPlayers.RowDefinitions.Add(New RowDefinition)

        'Display players from highest to lowest
        Dim OnePlayerPhotoON As Boolean = False
        ' OnePlayerPhotoON records whether any entry got a photo, and CounterMain is the entry's
        ' position within the range, which also serves as its grid row.
        Dim CounterMain As Integer = 0
        ' Every index in the range must be valid, otherwise ElementAt throws part way through and
        ' the rows built so far stay in place.
        For i As Integer = LeaderboardIndexStart To LeaderboardIndexEnd
            'Get player's name and score
            Dim PlayerName As String = Leaderboard.ElementAt(i).Key
            Dim PlayerScore As Double = Leaderboard.ElementAt(i).Value
            'Get player's team
            Dim PlayerTeam As String = ""
            Dim PlayerImage As String = ""
            If PlayerTeamList.ContainsKey(PlayerName) Then
                PlayerTeam = PlayerTeamList(PlayerName)
            End If
            'Get player's image
            If PLayerImageList.ContainsKey(PlayerName) Then
                PlayerImage = PLayerImageList(PlayerName)
            End If

            'If additional player
            If CounterMain > 0 Then

                'Add row
                GridPlayers.RowDefinitions.Add(New RowDefinition)

                'Create club logo
                Dim ImageSingledClubImage As New Image
                'Create name and score border
                Dim SingleNameScoreClub As New Grid
                'Club name 
                Dim TextBlockSingledClub As New TextBlock

                'Create additional rows/columns
                SingleNameScoreClub.RowDefinitions.Add(New RowDefinition)
                ' The club cell has three rows weighted 0.4, 1 and 0.4 stars, so the club text
                ' sits in the middle row, which gets 1/1.8 of the height, about 56%.
                SingleNameScoreClub.RowDefinitions.Add(New RowDefinition)
                SingleNameScoreClub.RowDefinitions.Add(New RowDefinition)
                SingleNameScoreClub.RowDefinitions(0).Height = New GridLength(0.4, GridUnitType.Star)
                SingleNameScoreClub.RowDefinitions(2).Height = New GridLength(0.4, GridUnitType.Star)

                'Position club logo
                Grid.SetColumn(ImageSingledClubImage, 0)
                ' The logo image and the club-text grid share column 0 and the same row; in any
                ' given row only one of them gets content below.
                Grid.SetColumn(SingleNameScoreClub, 0)
                'Position club logo/club
                Grid.SetRow(ImageSingledClubImage, CounterMain)
                Grid.SetRow(SingleNameScoreClub, CounterMain)
                ' Row 1 is the weighted middle row of the club cell.
                Grid.SetRow(TextBlockSingledClub, 1)
                SingleNameScoreClub.Children.Add(TextBlockSingledClub)
                'Add to grid
                GridPlayers.Children.Add(ImageSingledClubImage)
                GridPlayers.Children.Add(SingleNameScoreClub)
                TextBlockSingledClub.Margin = New Thickness(3)

                ''''''''''''
                'Create player image
                Dim ImageSinglePlayer As New Image
                ' Column 1 holds this entry's photo, and that cell stays empty when no usable
                ' photo exists.
                Grid.SetColumn(ImageSinglePlayer, 1)
                'Position player's image
                Grid.SetRow(ImageSinglePlayer, CounterMain)

                ''''''''
                'Create grid for name
                Dim ImageSingleNameScore As New Grid
                Dim TextBlockSingleName As New TextBlock
                ' The name is left aligned here, unlike the centring SinglePlayer applies when no
                ' logo is shown.
                TextBlockSingleName.HorizontalAlignment = HorizontalAlignment.Left

                'Create additional rows/columns
                ImageSingleNameScore.RowDefinitions.Add(New RowDefinition)
                ImageSingleNameScore.RowDefinitions.Add(New RowDefinition)
                ImageSingleNameScore.RowDefinitions.Add(New RowDefinition)
                ' Rows of 0.1 stars above and below and columns of 0.05 stars at each side pad the
                ' name cell, so the centre cell gets 1/1.2 of the height and 1/1.1 of the width.
                ImageSingleNameScore.RowDefinitions(0).Height = New GridLength(0.1, GridUnitType.Star)
                ImageSingleNameScore.RowDefinitions(2).Height = New GridLength(0.1, GridUnitType.Star)
                ImageSingleNameScore.ColumnDefinitions.Add(New ColumnDefinition)
                ImageSingleNameScore.ColumnDefinitions.Add(New ColumnDefinition)
                ImageSingleNameScore.ColumnDefinitions.Add(New ColumnDefinition)
                ImageSingleNameScore.ColumnDefinitions(0).Width = New GridLength(0.05, GridUnitType.Star)
                ImageSingleNameScore.ColumnDefinitions(2).Width = New GridLength(0.05, GridUnitType.Star)

                'Add to background
                Grid.SetColumn(ImageSingleNameScore, 2)
                'Position background player/club in next column of grid
                Grid.SetRow(ImageSingleNameScore, CounterMain)

                'Position player's/club's name
                Grid.SetColumn(TextBlockSingleName, 1)
                ' The name goes in the centre cell, column 1 and row 1, of the name grid.
                Grid.SetRow(TextBlockSingleName, 1)
                ImageSingleNameScore.Children.Add(TextBlockSingleName)
                GridPlayers.Children.Add(ImageSingleNameScore)

                'Store player's photo
                GridPlayers.Children.Add(ImageSinglePlayer)

                TextBlockSingleName.Margin = New Thickness(3)
                '''''''''''''''

                'Create grid for score
                Dim ImageSingleNameScoreText As New Grid
                Dim TextBlockSingleScore As New TextBlock


                'Create additional rows/columns
                ImageSingleNameScoreText.RowDefinitions.Add(New RowDefinition)
                ImageSingleNameScoreText.RowDefinitions.Add(New RowDefinition)
                ImageSingleNameScoreText.RowDefinitions.Add(New RowDefinition)
                ' The score cell uses the taller 0.4-star padding rows like the club cell, with
                ' the same 0.05-star side columns as the name cell.
                ImageSingleNameScoreText.RowDefinitions(0).Height = New GridLength(0.4, GridUnitType.Star)
                ImageSingleNameScoreText.RowDefinitions(2).Height = New GridLength(0.4, GridUnitType.Star)
                ImageSingleNameScoreText.ColumnDefinitions.Add(New ColumnDefinition)
                ImageSingleNameScoreText.ColumnDefinitions.Add(New ColumnDefinition)
                ImageSingleNameScoreText.ColumnDefinitions.Add(New ColumnDefinition)
                ImageSingleNameScoreText.ColumnDefinitions(0).Width = New GridLength(0.05, GridUnitType.Star)
                ImageSingleNameScoreText.ColumnDefinitions(2).Width = New GridLength(0.05, GridUnitType.Star)

                'Add to background
                Grid.SetColumn(ImageSingleNameScoreText, 3)
                'Position background score in next column of grid
                Grid.SetRow(ImageSingleNameScoreText, CounterMain)

                'Position player's score
                Grid.SetColumn(TextBlockSingleScore, 1)
                ' The score goes in the centre cell of the score grid, and the grid itself sits in
                ' column 3 of the entry's row.
                Grid.SetRow(TextBlockSingleScore, 1)
                ImageSingleNameScoreText.Children.Add(TextBlockSingleScore)
                GridPlayers.Children.Add(ImageSingleNameScoreText)

                TextBlockSingleScore.Margin = New Thickness(4, 3, 3, 3)
                '''''''''''''''

                'Set player name and score
                TextBlockSingleName.Text = PlayerName
                ' The score goes through the same implicit Double-to-String conversion as in
                ' SinglePlayer.
                TextBlockSingleScore.Text = PlayerScore

                'Set player's image
                If (System.IO.File.Exists(PlayerImage) = True) And String.IsNullOrWhiteSpace(PlayerImage) = False And Controller.Preferences.PlayerImagesFinalResults = True Then
                    ' Any single photo shown keeps the photo column visible after the loop; table
                    ' photos are loaded with size 300, while SinglePlayer's main photo uses 150.
                    OnePlayerPhotoON = True
                    'Get player's image
                    ImageSinglePlayer.Source = Controller.LoadImageIntoCache(PlayerImage, 300)
                    ImageSinglePlayer.MaxHeight = 60
                    ImageSinglePlayer.MaxHeight = 20
                    ImageSinglePlayer.Margin = New Thickness(2)
                End If

                'Set club name
                If String.IsNullOrWhiteSpace(PlayerTeam) = False Then
                    'Set club logo
                    If Controller.Preferences.ClubLogoFinalResults = True And ClubLogoImageList.ContainsKey(PlayerTeam) Then
                        'Set club logo
                        ImageSingledClubImage.Source = Controller.LoadImageIntoCache(ClubLogoImageList(PlayerTeam), 300)
                        ImageSingledClubImage.MaxHeight = 60
                        ImageSingledClubImage.MaxHeight = 20
                        ImageSingledClubImage.Margin = New Thickness(2)
                        'If no club logo
                    Else
                        ' With a team known but no logo available, or with logos turned off, the
                        ' team name is shown as text; with no team both the logo and the text stay
                        ' empty.
                        TextBlockSingledClub.Text = PlayerTeam
                    End If
                End If

                '--------------------------------------
                'Colourise additional players
                '--------------------------------------
                If ColouriseAdditionalPlayers = True Then
                    'Change club colour
                    TextBlockSingledClub.Foreground = New SolidColorBrush(CType(ColorConverter.ConvertFromString(Controller.Preferences.SecondaryTextColour), Color))

                    'Colourise name
                    TextBlockSingleName.Foreground = New SolidColorBrush(CType(ColorConverter.ConvertFromString(Controller.Preferences.TextColour), Color))

                    'Colourise score
                    TextBlockSingleScore.Foreground = New SolidColorBrush(CType(ColorConverter.ConvertFromString(Controller.Preferences.TextColour), Color))

                    'Change font
                    TextBlockSingledClub.FontFamily = New FontFamily(Controller.Preferences.FontVotes)
                    ' These use the same colour and font preferences Colourise applies to the
                    ' declared blocks, so generated rows match the first entry; an unparsable
                    ' colour string makes ConvertFromString throw here, in the middle of building
                    ' the rows.
                    TextBlockSingleName.FontFamily = New FontFamily(Controller.Preferences.FontVotes)
                    TextBlockSingleScore.FontFamily = New FontFamily(Controller.Preferences.FontVotes)
                End If
                '--------------------------------------

                'If first player
            Else

                'Set name and score
                TextBlockPlayerName.Text = PlayerName
                ' The first entry of the range reuses the controls declared in the markup instead
                ' of creating new ones.
                TextBlockPlayerScore.Text = PlayerScore

                'Set player's image
                If (System.IO.File.Exists(PlayerImage) = True) And String.IsNullOrWhiteSpace(PlayerImage) = False And Controller.Preferences.PlayerImagesFinalResults = True Then
                    OnePlayerPhotoON = True
                    'Get player's image
                    ImagePlayerImage.Source = Controller.LoadImageIntoCache(PlayerImage, 300)
                    ImagePlayerImage.MaxHeight = 60
                    ImagePlayerImage.MaxHeight = 20
                    ImagePlayerImage.Margin = New Thickness(2)
                End If

                'Set club name
                If String.IsNullOrWhiteSpace(PlayerTeam) = False Then
                    'Set club logo
                    If Controller.Preferences.ClubLogoFinalResults = True And ClubLogoImageList.ContainsKey(PlayerTeam) Then
                        'Set club logo
                        ImagePlayerClubImage.Source = Controller.LoadImageIntoCache(ClubLogoImageList(PlayerTeam), 300)
                        ImagePlayerClubImage.MaxHeight = 60
                        ImagePlayerClubImage.MaxHeight = 20
                        ImagePlayerClubImage.Margin = New Thickness(2)
                        'If no club logo
                    Else
                        ' This is the same logo-or-text fallback used for later entries, applied
                        ' to the declared club text block.
                        TextBlockPlayerClub.Text = PlayerTeam
                    End If
                End If
            End If

            ' CounterMain is incremented once per entry, the first included, so row numbers follow
            ' positions in the range.
            CounterMain = CounterMain + 1
        Next

        'Remove photo if no player has a photo
        If OnePlayerPhotoON = False Then
            ' The photo column is removed only when no entry in the whole range had a photo;
            ' otherwise entries without one leave an empty cell.
            ColumnDefinitionPlayerImage.Width = New GridLength(0)
        End If
    End Sub

    ''' <summary>
    ''' Styles the four declared text blocks: the club text in the secondary colour, the name and
    ''' both scores in the main text colour, all in the vote font. It then sets the flag that makes
    ''' MultiplePlayers style its generated rows the same way.
    ''' </summary>
    Private Sub Colourise()
        '----------------------------------------------------------
        'Colourise
        '----------------------------------------------------------

        'Change club colour
        TextBlockPlayerClub.Foreground = New SolidColorBrush(CType(ColorConverter.ConvertFromString(Controller.Preferences.SecondaryTextColour), Color))

        'Colourise name
        TextBlockPlayerName.Foreground = New SolidColorBrush(CType(ColorConverter.ConvertFromString(Controller.Preferences.TextColour), Color))

        'Colourise score
        TextBlockPlayerScore.Foreground = New SolidColorBrush(CType(ColorConverter.ConvertFromString(Controller.Preferences.TextColour), Color))

        'Colourise main score
        TextBlockPlayerScoreMain.Foreground = New SolidColorBrush(CType(ColorConverter.ConvertFromString(Controller.Preferences.TextColour), Color))

        'Change font
        TextBlockPlayerClub.FontFamily = New FontFamily(Controller.Preferences.FontVotes)
        ' An unparsable colour string from Preferences makes ConvertFromString throw above, out of
        ' the constructor, so the flag at the end is then never set.
        TextBlockPlayerName.FontFamily = New FontFamily(Controller.Preferences.FontVotes)
        TextBlockPlayerScore.FontFamily = New FontFamily(Controller.Preferences.FontVotes)
        TextBlockPlayerScoreMain.FontFamily = New FontFamily(Controller.Preferences.FontVotes)

        'Colourise additional players too
        ColouriseAdditionalPlayers = True
    End Sub

End Class
