' Declares the delegate types for this window: public ones, all with the standard
' sender-and-EventArgs shape, and one private parameterless delegate.
Imports System.Drawing.Imaging
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports System.Windows.Media.Animation
Imports System.Windows.Threading
Imports MigraDoc.DocumentObjectModel
Imports MigraDoc.Rendering
Imports Newtonsoft.Json.Linq
Imports PdfSharp

Partial Public Class VoteCountMultiViewbox
    Inherits System.Windows.Window

    ''' <summary>
    ''' Each public delegate here takes an Object sender and a plain System.EventArgs, so a single
    ''' handler written with that signature can be attached to any of them.
    ''' </summary>
    Public Delegate Sub FullLeaderboardDisplayedEventHandler(ByVal sender As Object, e As System.EventArgs)
    Public Delegate Sub FinalResultsDisplayedEventHandler(ByVal sender As Object, e As System.EventArgs)
    Public Delegate Sub ButtonVisibilityToggledEventHandler(ByVal sender As Object, e As System.EventArgs)
    Public Delegate Sub CarouselToggledEventHandler(ByVal sender As Object, e As System.EventArgs)
    Public Delegate Sub HiddenSlideContentShownEventHandler(ByVal sender As Object, e As System.EventArgs)
    Public Delegate Sub AutoRunToggledEventHandler(ByVal sender As Object, e As System.EventArgs)
    Public Delegate Sub MatchLoadedEventHandler(ByVal sender As Object, e As System.EventArgs)
    Public Delegate Sub NewScheduledPresentationLoadedEventHandler(ByVal sender As Object, e As System.EventArgs)

    ''' <summary>
    ''' Takes no arguments and returns nothing, so it can wrap any parameterless Sub of this class.
    ''' </summary>
    Private Delegate Sub RunTick()

End Class
