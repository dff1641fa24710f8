''' <summary>
'''     Interaction logic for VoteCount.xaml
''' </summary>
Partial Public Class VoteCount
    Inherits System.Windows.Window

    ''' <summary>
    ''' Each public delegate here follows the standard .NET event-handler shape of sender plus plain
    ''' EventArgs, so handlers get no event-specific data beyond the sender.
    ''' </summary>
    Public Delegate Sub AutoRunToggledEventHandler(sender As Object, e As EventArgs)
    Public Delegate Sub ButtonVisibilityToggledEventHandler(sender As Object, e As EventArgs)
    Public Delegate Sub CarouselToggledEventHandler(sender As Object, e As EventArgs)
    Public Delegate Sub FinalResultsDisplayedEventHandler(sender As Object, e As EventArgs)
    Public Delegate Sub FullLeaderboardDisplayedEventHandler(sender As Object, e As EventArgs)
    Public Delegate Sub HiddenSlideContentShownEventHandler(sender As Object, e As EventArgs)
    Public Delegate Sub MatchLoadedEventHandler(sender As Object, e As EventArgs)
    Public Delegate Sub NewScheduledPresentationLoadedEventHandler(sender As Object, e As EventArgs)
    ''' <summary>
    ''' Being private and parameterless, this type is usable only inside the partial VoteCount
    ''' class, and any target method must take no arguments and return nothing.
    ''' </summary>
    Private Delegate Sub RunTick()
    Public Delegate Sub VoteDisplayedEventHandler(sender As Object, e As EventArgs)
    Public Delegate Sub VoteTotalsVisibilityToggledEventHandler(sender As Object, e As EventArgs)

End Class
