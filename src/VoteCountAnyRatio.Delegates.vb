' Declares delegate types for this partial WPF window class: one private parameterless delegate
' and ten public handler delegates that all share the sender-plus-EventArgs shape.
Partial Public Class VoteCountAnyRatio
    Inherits System.Windows.Window

#Region "Controls"

#End Region

#Region "Definitions"

    ''' <summary>
    ''' Takes no arguments and returns nothing, so it can wrap any parameterless Sub.
    ''' </summary>
    Private Delegate Sub RunTick()

    ''' <summary>
    ''' All these handler delegates have identical signatures, so a single method taking an Object
    ''' and an EventArgs can be bound to any of them.
    ''' </summary>
    Public Delegate Sub VoteDisplayedEventHandler(ByVal sender As Object, ByVal e As EventArgs)
    Public Delegate Sub MatchLoadedEventHandler(ByVal sender As Object, ByVal e As EventArgs)
    Public Delegate Sub AutoRunToggledEventHandler(ByVal sender As Object, ByVal e As EventArgs)
    Public Delegate Sub VoteTotalsVisibilityToggledEventHandler(ByVal sender As Object, ByVal e As EventArgs)
    Public Delegate Sub ButtonVisibilityToggledEventHandler(ByVal sender As Object, ByVal e As EventArgs)
    Public Delegate Sub CarouselToggledEventHandler(ByVal sender As Object, ByVal e As EventArgs)
    Public Delegate Sub NewScheduledPresentationLoadedEventHandler(ByVal sender As Object, ByVal e As EventArgs)
    Public Delegate Sub FullLeaderboardDisplayedEventHandler(ByVal sender As Object, ByVal e As EventArgs)
    Public Delegate Sub HiddenSlideContentShownEventHandler(ByVal sender As Object, ByVal e As EventArgs)
    Public Delegate Sub FinalResultsDisplayedEventHandler(ByVal sender As Object, ByVal e As EventArgs)

#End Region

End Class
