'Contains a control for the final results showcase for a single player including multi viewboxes

Public Class FinalResultsSinglePlayerMultiViewbox
    Dim Controller As New Controller
    Dim Leaderboard As New Dictionary(Of String, Double) 'Dictionary to hold the leaderboard
    Dim PlayerTeamList As New Dictionary(Of String, String) 'Dictionary to hold the players and the team that they belong to
    Dim ClubLogoImageList As New Dictionary(Of String, String) 'Dictionary to hold the teams and their logos
    Dim PLayerImageList As New Dictionary(Of String, String) 'Dictionary to hold the players and the player photos
    Dim ColouriseAdditionalPlayers As Boolean = False

    ''' <summary>
    ''' The dictionaries are kept by reference, not copied, so later changes by the caller are seen
    ''' when a leaderboard is loaded.
    ''' </summary>
    Public Sub New(Leaderboard As Dictionary(Of String, Double), PlayerTeamList As Dictionary(Of String, String), ClubLogoImageList As Dictionary(Of String, String), PLayerImageList As Dictionary(Of String, String))
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.Leaderboard = Leaderboard 'Load the leaderboard
        Me.PlayerTeamList = PlayerTeamList 'Load the players and the team that they belong to
        Me.ClubLogoImageList = ClubLogoImageList 'Load the teams and their logos
        Me.PLayerImageList = PLayerImageList 'Load the players and the player photos

        ' Clears any text so empty labels show blank until a leaderboard is loaded.
        TextBlockPlayerClub.Text = ""
        TextBlockPlayerName.Text = ""
        TextBlockPlayerScore.Text = ""
        TextBlockPlayerScoreMain.Text = ""

        ' This must run after InitializeComponent, because the named text blocks do not exist
        ' before it.
        Colourise() 'Initiate the colourisation settings
    End Sub

    Public Sub LoadLeaderboard(LeaderboardIndex As Integer)
        SinglePlayer(LeaderboardIndex)
    End Sub

    Public Sub LoadLeaderboard(LeaderboardIndexStart As Integer, LeaderboardIndexEnd As Integer)
        ' Both ends are inclusive, and a reversed range is swapped. For example, (5, 2) shows
        ' indexes 2 to 5.
        If LeaderboardIndexStart = LeaderboardIndexEnd Then
            'If passed the same number, show a single player
            SinglePlayer(LeaderboardIndexStart)
        ElseIf LeaderboardIndexEnd > LeaderboardIndexStart Then
            MultiplePlayers(LeaderboardIndexStart, LeaderboardIndexEnd)
        Else
            MultiplePlayers(LeaderboardIndexEnd, LeaderboardIndexStart)
        End If
    End Sub


    ''' <summary>
    ''' Shows one player with the large photo and large score. The small score and photo columns of
    ''' the list row are hidden.
    ''' </summary>
    Private Sub SinglePlayer(LeaderboardIndex As Integer)
        ' The index is taken from the dictionary's enumeration order. ElementAt throws if the
        ' index is negative or not below Count.
        Dim Name As String = Leaderboard.ElementAt(LeaderboardIndex).Key
        Dim Votes As Double = Leaderboard.ElementAt(LeaderboardIndex).Value

        Dim ClubName As String = ""
        Dim PlayerImage As String = ""

        If PlayerTeamList.ContainsKey(Name) Then
            ClubName = PlayerTeamList(Name) 'Retrieve the player's club name if it exists
        End If

        If PLayerImageList.ContainsKey(Name) Then
            PlayerImage = PLayerImageList(Name) 'Retrieve the player's image if it exists
        End If

        'Hide the column for the player score
        ColumnDefinitionsPlayerScore.Width = New GridLength(0)
        'Hide the column for the player image
        ColumnDefinitionPlayerImage.Width = New GridLength(0)

        ' And does not short-circuit, so all three conditions are always evaluated. File.Exists
        ' returns False for an empty or blank path.
        If IO.File.Exists(PlayerImage) And Not String.IsNullOrWhiteSpace(PlayerImage) And Controller.Preferences().PlayerImagesFinalResults = True Then
            'Set the player image
            ImagePlayerImageMain.Source = Controller.LoadImageIntoCache(PlayerImage, 300)
        Else
            ' Without a photo the 3* row collapses, and the name and score rows split the height
            ' evenly. With a photo they each get 1/5.
            RowDefinitionPlayerPhoto.Height = New GridLength(0) 'Set the image for the player to nothing
        End If


        TextBlockPlayerName.Text = Name
        ' Votes is a Double turned into text by implicit conversion, so 12 shows as "12" and 12.5
        ' as "12.5".
        TextBlockPlayerScoreMain.Text = Votes
        TextBlockPlayerScore.Text = Votes

        If Not String.IsNullOrWhiteSpace(ClubName) Then
            If Controller.Preferences().ClubLogoFinalResults = True And ClubLogoImageList.ContainsKey(ClubName) Then
                'Set the club image
                ImagePlayerClubImage.Source = Controller.LoadImageIntoCache(ClubLogoImageList(ClubName), 300)

            Else
                ' With no logo shown, the club column is collapsed and the club name is prefixed
                ' to the player name, as in "Club  -  Player".
                ViewBoxPlayerName.HorizontalAlignment = Windows.HorizontalAlignment.Center
                'Set the club name text
                ColumnDefinitionClubName.Width = New GridLength(0)
                TextBlockPlayerName.Text = ClubName & "  -  " & TextBlockPlayerName.Text
            End If
        Else
            ' A player with no club loses the club column, and the name is centred in the space.
            ViewBoxPlayerName.HorizontalAlignment = Windows.HorizontalAlignment.Center
            ColumnDefinitionClubName.Width = New GridLength(0)
        End If
    End Sub

    ''' <summary>
    ''' Builds one row per player from the start index to the end index. The caller must pass start
    ''' no greater than end.
    ''' </summary>
    Private Sub MultiplePlayers(LeaderboardIndexStart As Integer, LeaderboardIndexEnd As Integer)

        ' In the ranked view, the large photo and the large score below the list are not used.
        RowDefinitionPlayerPhoto.Height = New GridLength(0) 'Set the image for the player to nothing
        RowDefinitionPlayerScoreMain.Height = New GridLength(0)

        Dim RowCount As Integer = LeaderboardIndexEnd - LeaderboardIndexStart

        ' GridPlayers declares no rows in the XAML, so its controls sit in row 0. This first row
        ' is for them, and each later player adds one more, giving equal star rows. For example,
        ' indexes 2 to 5 give 4 rows.
        GridPlayers.RowDefinitions.Add(New RowDefinition) 'Add a new row
        Dim PlayerImage As Boolean = False
        Dim RowFillCount As Integer = 0

        For i = LeaderboardIndexStart To LeaderboardIndexEnd

            ' Every index from start to end must exist in the leaderboard, or ElementAt throws
            ' partway through after some rows are already built.
            Dim Name As String = Leaderboard.ElementAt(i).Key
            Dim Votes As Double = Leaderboard.ElementAt(i).Value

            Dim ClubName As String = ""
            Dim PlayerImageName As String = ""

            If PlayerTeamList.ContainsKey(Name) Then
                ClubName = PlayerTeamList(Name) 'Retrieve the player's club name if it exists
            End If

            If PLayerImageList.ContainsKey(Name) Then
                PlayerImageName = PLayerImageList(Name) 'Retrieve the player's image if it exists
            End If

            ' The first player fills the controls declared in the XAML at row 0 of GridPlayers.
            ' Every later player gets freshly built controls placed in row RowFillCount.
            If RowFillCount > 0 Then
                'Add a new row
                GridPlayers.RowDefinitions.Add(New RowDefinition) 'Add a new row

                'Add the club image
                Dim ImageClubImage As New Image
                Dim GridClubNameAndName As New Grid
                Dim ViewboxName As New Viewbox
                Dim TextBlockName As New TextBlock

                GridClubNameAndName.RowDefinitions.Add(New RowDefinition) 'Add a new row
                GridClubNameAndName.RowDefinitions.Add(New RowDefinition) 'Add a new row
                GridClubNameAndName.RowDefinitions.Add(New RowDefinition) 'Add a new row

                ' With 0.4 star above and below and the default 1 star in the middle, the club
                ' name gets 1/1.8, about 56%, of the row height.
                GridClubNameAndName.RowDefinitions(0).Height = New GridLength(0.4, GridUnitType.Star) 'Add the margin at the top
                GridClubNameAndName.RowDefinitions(2).Height = New GridLength(0.4, GridUnitType.Star) 'Add the margin at the bottom

                ' The logo and the club name share the same cell of column 0. Only one of them is
                ' filled, and the name grid is added after the image, so it is drawn on top.
                Grid.SetColumn(ImageClubImage, 0)
                Grid.SetColumn(GridClubNameAndName, 0)

                Grid.SetRow(ImageClubImage, RowFillCount)
                Grid.SetRow(GridClubNameAndName, RowFillCount)

                'Add the club name
                Grid.SetRow(ViewboxName, 1)

                ViewboxName.Child = TextBlockName
                GridClubNameAndName.Children.Add(ViewboxName)

                'Add to the layout
                GridPlayers.Children.Add(ImageClubImage)
                GridPlayers.Children.Add(GridClubNameAndName)


                'Add the player image
                Dim ImagePlayerImage As New Image
                Grid.SetColumn(ImagePlayerImage, 1)
                Grid.SetRow(ImagePlayerImage, RowFillCount)

                'Add the player name and the total votes
                Dim GridPlayerPointsAndName As New Grid
                Dim ViewboxVotes As New Viewbox
                Dim TextBlockVotes As New TextBlock

                ' The name is left-aligned, matching ViewBoxPlayerName in the XAML.
                ViewboxVotes.HorizontalAlignment = Windows.HorizontalAlignment.Left

                GridPlayerPointsAndName.RowDefinitions.Add(New RowDefinition) 'Add a new row
                GridPlayerPointsAndName.RowDefinitions.Add(New RowDefinition) 'Add a new row
                GridPlayerPointsAndName.RowDefinitions.Add(New RowDefinition) 'Add a new row

                ' The 0.1 star margins leave the name 1/1.2, about 83%, of the row height. The
                ' 0.05 star columns leave it 1/1.1, about 91%, of the width.
                GridPlayerPointsAndName.RowDefinitions(0).Height = New GridLength(0.1, GridUnitType.Star) 'Add the margin at the top
                GridPlayerPointsAndName.RowDefinitions(2).Height = New GridLength(0.1, GridUnitType.Star) 'Add the margin at the bottom

                GridPlayerPointsAndName.ColumnDefinitions.Add(New ColumnDefinition) 'Add a new column
                GridPlayerPointsAndName.ColumnDefinitions.Add(New ColumnDefinition) 'Add a new column
                GridPlayerPointsAndName.ColumnDefinitions.Add(New ColumnDefinition) 'Add a new column

                GridPlayerPointsAndName.ColumnDefinitions(0).Width = New GridLength(0.05, GridUnitType.Star) 'Add the margin at the left
                GridPlayerPointsAndName.ColumnDefinitions(2).Width = New GridLength(0.05, GridUnitType.Star) 'Add the margin at the right

                Grid.SetColumn(GridPlayerPointsAndName, 2)
                Grid.SetRow(GridPlayerPointsAndName, RowFillCount)

                Grid.SetColumn(ViewboxVotes, 1)
                Grid.SetRow(ViewboxVotes, 1)

                'Add the player name
                ViewboxVotes.Child = TextBlockVotes
                GridPlayerPointsAndName.Children.Add(ViewboxVotes)

                'Add the list to the grid
                GridPlayers.Children.Add(GridPlayerPointsAndName)
                GridPlayers.Children.Add(ImagePlayerImage)

                'Add the total votes
                Dim GridPlayerScore As New Grid
                Dim ViewboxVotesNumber As New Viewbox
                Dim TextBlockVotesNumber As New TextBlock

                GridPlayerScore.RowDefinitions.Add(New RowDefinition) 'Add a new row
                GridPlayerScore.RowDefinitions.Add(New RowDefinition) 'Add a new row
                GridPlayerScore.RowDefinitions.Add(New RowDefinition) 'Add a new row

                ' As with the club name, the vote total gets about 56% of the row height and about
                ' 91% of the width.
                GridPlayerScore.RowDefinitions(0).Height = New GridLength(0.4, GridUnitType.Star) 'Add the margin at the top
                GridPlayerScore.RowDefinitions(2).Height = New GridLength(0.4, GridUnitType.Star) 'Add the margin at the bottom

                GridPlayerScore.ColumnDefinitions.Add(New ColumnDefinition) 'Add a new column
                GridPlayerScore.ColumnDefinitions.Add(New ColumnDefinition) 'Add a new column
                GridPlayerScore.ColumnDefinitions.Add(New ColumnDefinition) 'Add a new column

                GridPlayerScore.ColumnDefinitions(0).Width = New GridLength(0.05, GridUnitType.Star) 'Add the margin at the left
                GridPlayerScore.ColumnDefinitions(2).Width = New GridLength(0.05, GridUnitType.Star) 'Add the margin at the right

                Grid.SetColumn(GridPlayerScore, 3)
                Grid.SetRow(GridPlayerScore, RowFillCount)

                Grid.SetColumn(ViewboxVotesNumber, 1)
                Grid.SetRow(ViewboxVotesNumber, 1)

                'Add the player score
                ViewboxVotesNumber.Child = TextBlockVotesNumber
                GridPlayerScore.Children.Add(ViewboxVotesNumber)

                'Add the list to the grid
                GridPlayers.Children.Add(GridPlayerScore)

                TextBlockVotes.Text = Name
                TextBlockVotesNumber.Text = Votes

                'Check if the image file exists, if set the preference
                If IO.File.Exists(PlayerImageName) And Not String.IsNullOrWhiteSpace(PlayerImageName) And Controller.Preferences().PlayerImagesFinalResults = True Then
                    ' The flag becomes True if any player in the range has a photo shown, so the
                    ' shared image column is kept for all rows.
                    PlayerImage = True
                    'Set the player image
                    ImagePlayerImage.Source = Controller.LoadImageIntoCache(PlayerImageName, 300)
                End If

                'Check if the player has a club
                If Not String.IsNullOrWhiteSpace(ClubName) Then
                    If Controller.Preferences().ClubLogoFinalResults = True And ClubLogoImageList.ContainsKey(ClubName) Then
                        'Set the club image
                        ImageClubImage.Source = Controller.LoadImageIntoCache(ClubLogoImageList(ClubName), 300)

                    Else
                        'Set the club name text
                        TextBlockName.Text = ClubName
                    End If
                End If
                ' Colourise sets this to True in the constructor, so every constructed control
                ' styles the added rows like the XAML ones.
                If ColouriseAdditionalPlayers = True Then
                    'Colourise the images and the text
                    TextBlockName.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences().SecondaryTextColour))
                    TextBlockVotes.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences().TextColour))
                    TextBlockVotesNumber.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences().TextColour))

                    'Set the font
                    TextBlockName.FontFamily = New FontFamily(Controller.Preferences().FontVotes)
                    TextBlockVotes.FontFamily = New FontFamily(Controller.Preferences().FontVotes)
                    TextBlockVotesNumber.FontFamily = New FontFamily(Controller.Preferences().FontVotes)
                End If
            Else
                'Add text blocks, there will only be two rows with text blocks
                TextBlockPlayerName.Text = Name
                TextBlockPlayerScore.Text = Votes

                'Check if the image file exists, if set the preference
                If IO.File.Exists(PlayerImageName) And Not String.IsNullOrWhiteSpace(PlayerImageName) And Controller.Preferences().PlayerImagesFinalResults = True Then
                    ' In this first-row branch ImagePlayerImage is the image declared in the XAML,
                    ' not the local of the same name declared inside the If branch above.
                    PlayerImage = True
                    'Set the player image
                    ImagePlayerImage.Source = Controller.LoadImageIntoCache(PlayerImageName, 300)
                End If

                'Check if the player has a club
                If Not String.IsNullOrWhiteSpace(ClubName) Then
                    If Controller.Preferences().ClubLogoFinalResults = True And ClubLogoImageList.ContainsKey(ClubName) Then
                        'Set the club image
                        ImagePlayerClubImage.Source = Controller.LoadImageIntoCache(ClubLogoImageList(ClubName), 300)

                    Else
                        'Set the club name text
                        TextBlockPlayerClub.Text = ClubName
                    End If
                End If
            End If
            RowFillCount += 1 'Indicate that a list item has been added
        Next


        ' The photo column is collapsed only when no player in the range had a photo.
        If PlayerImage = False Then
            ColumnDefinitionPlayerImage.Width = New GridLength(0) 'Set the player image to 0
        End If
    End Sub

    ''' <summary>
    ''' Applies the saved colours and font to the XAML text blocks, and flags that added rows must
    ''' get the same styling.
    ''' </summary>
    Private Sub Colourise()
        TextBlockPlayerClub.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences().SecondaryTextColour))
        TextBlockPlayerName.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences().TextColour))
        TextBlockPlayerScore.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences().TextColour))
        TextBlockPlayerScoreMain.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences().TextColour))

        'Set the font
        TextBlockPlayerClub.FontFamily = New FontFamily(Controller.Preferences().FontVotes)
        TextBlockPlayerName.FontFamily = New FontFamily(Controller.Preferences().FontVotes)
        TextBlockPlayerScore.FontFamily = New FontFamily(Controller.Preferences().FontVotes)
        TextBlockPlayerScoreMain.FontFamily = New FontFamily(Controller.Preferences().FontVotes)

        'Set the colour for the additional list to show up correctly
        ColouriseAdditionalPlayers = True
    End Sub

End Class
