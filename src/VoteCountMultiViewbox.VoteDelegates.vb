' Declares two event-handler delegate types, each with the standard sender and EventArgs
' signature, nested in the VoteCountMultiViewbox window.
Imports System.Windows.Threading

Partial Public Class VoteCountMultiViewbox
	Inherits System.Windows.Window

	Public Delegate Sub VoteDisplayedEventHandler (sender As Object, e As EventArgs)
	Public Delegate Sub VoteTotalsVisibilityToggledEventHandler (sender As Object, e As EventArgs)
End Class
