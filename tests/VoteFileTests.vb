
Public Class VoteFileTests
    Private ReadOnly Votes As New PelveTec.VoteClass

    ''' <summary>
    ''' EditFixture's Add Match puts the new match after the round's last match, found through the
    ''' whole fixture (Delete and Move find their row the same way).
    ''' </summary>
    <Fact>
    Public Sub AddMatchGoesAfterTheLastMatchOfItsRound()
        Dim Fixture As New ArrayList From {New String() {"1", "A"}, New String() {"2", "B"}, New String() {"2", "C"}, New String() {"3", "D"}}
        Dim LastMatchOfRound2 As Integer = Votes.GetFullVotesMatchIDCustomFullVotes(2, 2 - 1, Fixture.ToArray)
        Fixture.Insert(LastMatchOfRound2 + 1, {"2", "New"})

        Assert.Equal({"A", "B", "C", "New", "D"}, Fixture.ToArray.Select(Function(Row) CType(Row, String())(1)))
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

    ''' <summary>
    ''' A player ModifyPlayerList marks ineligible is left out of the final results, while the full
    ''' leaderboard handed in keeps them; marking them eligible again brings them back.
    ''' </summary>
    <Fact>
    Public Sub FinalResultsLeaveOutIneligiblePlayers()
        Dim Leaderboard As New Dictionary(Of String, Double) From {{"Bob", 9}, {"Sam", 7}, {"Lee", 5}}
        Votes.AddPlayerToIneligibleList("Sam")

        Assert.Equal({"Bob", "Lee"}, Votes.StripIneligiblePlayers(Leaderboard).Keys)
        Assert.Equal(3, Leaderboard.Count)
        Votes.RemovePlayerFromIneligibleList("Sam")
        Assert.Equal(3, Votes.StripIneligiblePlayers(Leaderboard).Count)
    End Sub
End Class
