Partial Public Class VoteCount
    Inherits System.Windows.Window

End Class
