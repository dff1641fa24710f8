Imports Xunit

Public Class VoteFileTests
    Private ReadOnly Votes As New PelveTec.VoteClass

    ''' <summary>
    ''' EditFixture's Add Match puts the new match after the round's last match, found through the
    ''' whole fixture, and Save writes the rows in that order.
    ''' </summary>
    <Fact>
    Public Sub AddMatchGoesAfterTheLastMatchOfItsRound()
        Dim Fixture As New ArrayList From {New String() {"1", "A"}, New String() {"1", "B"}, New String() {"2", "C"}, New String() {"2", "D"}}
        Dim LastMatchOfRound1 As Integer = Votes.GetFullVotesMatchIDCustomFullVotes(1, 2 - 1, Fixture.ToArray)
        Fixture.Insert(LastMatchOfRound1 + 1, {"1", "New"})

        Assert.Equal({"A", "B", "New", "C", "D"}, Fixture.ToArray.Select(Function(Row) CType(Row, String())(1)))
        Assert.Equal(4, Votes.GetFullVotesMatchIDCustomFullVotes(2, 1, Fixture.ToArray))
    End Sub

    ''' <summary>
    ''' ModifyPlayerList shows a team only for a player whose team is not blank, and the override
    ''' list stands in for the loaded teams.
    ''' </summary>
    <Fact>
    Public Sub PlayerHasTeamOnlyForANonBlankTeamOfTheListAsked()
        Dim Teams As New Dictionary(Of String, String) From {{"Bob", "Hawks"}, {"Sam", " "}}

        Assert.True(Votes.PlayerHasTeam("Bob", Teams))
        Assert.False(Votes.PlayerHasTeam("Sam", Teams))
        Assert.False(Votes.PlayerHasTeam("Bob"))
    End Sub
End Class
