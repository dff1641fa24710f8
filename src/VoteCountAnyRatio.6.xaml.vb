Partial Public Class VoteCountAnyRatio
    Inherits System.Windows.Window
    Implements System.Windows.Markup.IComponentConnector

End Class
