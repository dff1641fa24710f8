' Styles the ten-row full leaderboard and refreshes its rows according to the current OrderBy
' text. FormatLeaderboard reads colour and font strings from Controller.Preferences and applies
' them to four text columns in rows 0 to 9, the navigation and ordering hyperlinks, the
' description labels and the background of the wrapper grid. That styling happens only when the
' caller passes a true flag; otherwise the controls keep whatever they already had.
' UpdateLeaderboard reads no preferences. It only chooses an update routine by comparing OrderBy
' against fixed strings.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Media
Imports System.Windows.Threading
Imports System.Windows.Media.Animation
Imports System.Windows.Markup
Imports System.Net.WebRequestMethods
Imports System.Windows.Media.Effects
Imports System.Windows.Automation

Partial Public Class FullLeaderboard2
    Inherits UserControl

    ''' <summary>
    ''' The parameter has no declared type, so it arrives as Object and the If below converts it to
    ''' Boolean; a value such as the string "True" converts, while text that is not a Boolean throws
    ''' InvalidCastException. Each call builds fresh brushes and FontFamily objects, so calling it
    ''' again after a preference change replaces every styled value rather than mutating shared
    ''' ones.
    ''' </summary>
    Private Sub FormatLeaderboard(ShowPresentationColours)

        ' When the flag is false the whole method does nothing, including the background, so
        ' earlier styling or the defaults stay in place.
        If ShowPresentationColours Then
            ' ColorConverter parses TextColour as a named colour or a #-prefixed hex value, and
            ' the Object it returns is passed to SolidColorBrush by late binding. A string it
            ' cannot parse throws on this first line, before any control is restyled. Every
            ' assignment below parses the same string again and gets its own brush.
            TextBlockFullLeaderboardPlayerOrder0.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
            TextBlockFullLeaderboardPlayerOrder1.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
            TextBlockFullLeaderboardPlayerOrder2.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
            TextBlockFullLeaderboardPlayerOrder3.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
            TextBlockFullLeaderboardPlayerOrder4.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
            TextBlockFullLeaderboardPlayerOrder5.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
            TextBlockFullLeaderboardPlayerOrder6.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
            TextBlockFullLeaderboardPlayerOrder7.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
            TextBlockFullLeaderboardPlayerOrder8.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
            TextBlockFullLeaderboardPlayerOrder9.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))

            ' The player name column, rows 0 to 9, takes the same text colour as the order column.
            TextBlockFullLeaderboardPlayerName0.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
            TextBlockFullLeaderboardPlayerName1.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
            TextBlockFullLeaderboardPlayerName2.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
            TextBlockFullLeaderboardPlayerName3.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
            TextBlockFullLeaderboardPlayerName4.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
            TextBlockFullLeaderboardPlayerName5.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
            TextBlockFullLeaderboardPlayerName6.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
            TextBlockFullLeaderboardPlayerName7.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
            TextBlockFullLeaderboardPlayerName8.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
            TextBlockFullLeaderboardPlayerName9.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))

            ' The team name column, rows 0 to 9.
            TextBlockFullLeaderboardTeamName0.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
            TextBlockFullLeaderboardTeamName1.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
            TextBlockFullLeaderboardTeamName2.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
            TextBlockFullLeaderboardTeamName3.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
            TextBlockFullLeaderboardTeamName4.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
            TextBlockFullLeaderboardTeamName5.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
            TextBlockFullLeaderboardTeamName6.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
            TextBlockFullLeaderboardTeamName7.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
            TextBlockFullLeaderboardTeamName8.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
            TextBlockFullLeaderboardTeamName9.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))

            ' The totals column finishes the colouring: four columns by ten rows, so 40 text
            ' blocks get TextColour in all.
            TextBlockFullLeaderboardPlayerTotal0.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
            TextBlockFullLeaderboardPlayerTotal1.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
            TextBlockFullLeaderboardPlayerTotal2.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
            TextBlockFullLeaderboardPlayerTotal3.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
            TextBlockFullLeaderboardPlayerTotal4.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
            TextBlockFullLeaderboardPlayerTotal5.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
            TextBlockFullLeaderboardPlayerTotal6.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
            TextBlockFullLeaderboardPlayerTotal7.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
            TextBlockFullLeaderboardPlayerTotal8.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
            TextBlockFullLeaderboardPlayerTotal9.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))

            'Set font
            TextBlockFullLeaderboardPlayerOrder0.FontFamily = New FontFamily(Controller.Preferences.FontHeadings)
            ' Only the order column uses FontHeadings. Rows 1 to 9 follow row 0 just above, so a
            ' new row must be added both here and in the colour block.
            TextBlockFullLeaderboardPlayerOrder1.FontFamily = New FontFamily(Controller.Preferences.FontHeadings)
            TextBlockFullLeaderboardPlayerOrder2.FontFamily = New FontFamily(Controller.Preferences.FontHeadings)
            TextBlockFullLeaderboardPlayerOrder3.FontFamily = New FontFamily(Controller.Preferences.FontHeadings)
            TextBlockFullLeaderboardPlayerOrder4.FontFamily = New FontFamily(Controller.Preferences.FontHeadings)
            TextBlockFullLeaderboardPlayerOrder5.FontFamily = New FontFamily(Controller.Preferences.FontHeadings)
            TextBlockFullLeaderboardPlayerOrder6.FontFamily = New FontFamily(Controller.Preferences.FontHeadings)
            TextBlockFullLeaderboardPlayerOrder7.FontFamily = New FontFamily(Controller.Preferences.FontHeadings)
            TextBlockFullLeaderboardPlayerOrder8.FontFamily = New FontFamily(Controller.Preferences.FontHeadings)
            TextBlockFullLeaderboardPlayerOrder9.FontFamily = New FontFamily(Controller.Preferences.FontHeadings)

            ' The team name, player name and total columns all share FontVotes, so one preference
            ' change restyles three columns at once.
            TextBlockFullLeaderboardTeamName0.FontFamily = New FontFamily(Controller.Preferences.FontVotes)
            TextBlockFullLeaderboardTeamName1.FontFamily = New FontFamily(Controller.Preferences.FontVotes)
            TextBlockFullLeaderboardTeamName2.FontFamily = New FontFamily(Controller.Preferences.FontVotes)
            TextBlockFullLeaderboardTeamName3.FontFamily = New FontFamily(Controller.Preferences.FontVotes)
            TextBlockFullLeaderboardTeamName4.FontFamily = New FontFamily(Controller.Preferences.FontVotes)
            TextBlockFullLeaderboardTeamName5.FontFamily = New FontFamily(Controller.Preferences.FontVotes)
            TextBlockFullLeaderboardTeamName6.FontFamily = New FontFamily(Controller.Preferences.FontVotes)
            TextBlockFullLeaderboardTeamName7.FontFamily = New FontFamily(Controller.Preferences.FontVotes)
            TextBlockFullLeaderboardTeamName8.FontFamily = New FontFamily(Controller.Preferences.FontVotes)
            TextBlockFullLeaderboardTeamName9.FontFamily = New FontFamily(Controller.Preferences.FontVotes)

            TextBlockFullLeaderboardPlayerName0.FontFamily = New FontFamily(Controller.Preferences.FontVotes)
            TextBlockFullLeaderboardPlayerName1.FontFamily = New FontFamily(Controller.Preferences.FontVotes)
            TextBlockFullLeaderboardPlayerName2.FontFamily = New FontFamily(Controller.Preferences.FontVotes)
            TextBlockFullLeaderboardPlayerName3.FontFamily = New FontFamily(Controller.Preferences.FontVotes)
            TextBlockFullLeaderboardPlayerName4.FontFamily = New FontFamily(Controller.Preferences.FontVotes)
            TextBlockFullLeaderboardPlayerName5.FontFamily = New FontFamily(Controller.Preferences.FontVotes)
            TextBlockFullLeaderboardPlayerName6.FontFamily = New FontFamily(Controller.Preferences.FontVotes)
            TextBlockFullLeaderboardPlayerName7.FontFamily = New FontFamily(Controller.Preferences.FontVotes)
            TextBlockFullLeaderboardPlayerName8.FontFamily = New FontFamily(Controller.Preferences.FontVotes)
            TextBlockFullLeaderboardPlayerName9.FontFamily = New FontFamily(Controller.Preferences.FontVotes)

            TextBlockFullLeaderboardPlayerTotal0.FontFamily = New FontFamily(Controller.Preferences.FontVotes)
            TextBlockFullLeaderboardPlayerTotal1.FontFamily = New FontFamily(Controller.Preferences.FontVotes)
            TextBlockFullLeaderboardPlayerTotal2.FontFamily = New FontFamily(Controller.Preferences.FontVotes)
            TextBlockFullLeaderboardPlayerTotal3.FontFamily = New FontFamily(Controller.Preferences.FontVotes)
            TextBlockFullLeaderboardPlayerTotal4.FontFamily = New FontFamily(Controller.Preferences.FontVotes)
            TextBlockFullLeaderboardPlayerTotal5.FontFamily = New FontFamily(Controller.Preferences.FontVotes)
            TextBlockFullLeaderboardPlayerTotal6.FontFamily = New FontFamily(Controller.Preferences.FontVotes)
            TextBlockFullLeaderboardPlayerTotal7.FontFamily = New FontFamily(Controller.Preferences.FontVotes)
            TextBlockFullLeaderboardPlayerTotal8.FontFamily = New FontFamily(Controller.Preferences.FontVotes)
            TextBlockFullLeaderboardPlayerTotal9.FontFamily = New FontFamily(Controller.Preferences.FontVotes)

            'Set main elements
            HyperlinkFullLeaderboardPrevious.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
            ' The previous and next links get the text colour only; this method never changes
            ' their font.
            HyperlinkFullLeaderboardNext.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))

            ' The three ordering links are recoloured here as well, again without a font change.
            HyperlinkOrderByClub.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
            HyperlinkOrderByVotes.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
            HyperlinkOrderByName.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))

            ' The description labels, the order-by label and the separator get the text colour so
            ' the whole slide reads in one colour.
            TextBlockFullLeaderboardDesc.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
            TextBlockFullLeaderboardTeamDesc.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
            TextBlockOrderBy.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
            TextBlockSeparator.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))

            'Set background gradient colours
            If Controller.Preferences.UseGradient Then
                ' LinearGradientBrush takes the start colour, the end colour and two points in the
                ' brush's default relative coordinates. The points (0.5, 0) to (0.5, 1) run the
                ' gradient straight down the middle of the grid, so the start colour sits at the
                ' top edge and the end colour at the bottom.
                GridFullLeaderboardWrapper.Background = New LinearGradientBrush(Controller.GetThemeColourStart, Controller.GetThemeColourEnd, New Point(0.5, 0), New Point(0.5, 1))
                ' Opacity is set on the brush, not on the grid, so only the background fades while
                ' the text blocks inside stay fully opaque. The brush was created just above and
                ' is not frozen, so the assignment takes effect. For example, a BackgroundOpacity
                ' of 0.8 lets 20 percent of whatever lies behind show through.
                If Controller.Preferences.OpacityOnSlideBackgrounds Then
                    ' Without this flag the brush keeps its default opacity of 1, a fully solid
                    ' background.
                    GridFullLeaderboardWrapper.Background.Opacity = Controller.Preferences.BackgroundOpacity
                End If
            Else
                ' Passing the start colour as both stops gives a flat single colour while keeping
                ' the same brush type as the gradient branch. GetThemeColourEnd is not read on
                ' this path.
                GridFullLeaderboardWrapper.Background = New LinearGradientBrush(Controller.GetThemeColourStart, Controller.GetThemeColourStart, New Point(0.5, 0), New Point(0.5, 1))
                ' This is the same opacity rule as in the gradient branch, so the flat background
                ' fades exactly as the gradient would.
                If Controller.Preferences.OpacityOnSlideBackgrounds Then
                    GridFullLeaderboardWrapper.Background.Opacity = Controller.Preferences.BackgroundOpacity
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' This method needs no flag and touches no styling; it only picks the update routine that
    ''' matches the current OrderBy value.
    ''' </summary>
    Public Sub UpdateLeaderboard()
        ' The tests are exact text matches under VB's default binary comparison. An OrderBy of
        ' "votes", an empty string or Nothing matches no branch, and the rows stay as they are.
        If OrderBy = "Votes" Then
            UpdateLeaderboardOrderByVotes()
        ElseIf OrderBy = "Name" Then
            UpdateLeaderboardOrderByVotes()
        ElseIf OrderBy = "Club" Then
            ' "Club" is the only value that leads to UpdateLeaderboardOrderByClub.
            UpdateLeaderboardOrderByClub()
        End If
    End Sub

End Class
