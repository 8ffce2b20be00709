' Declares, within the main form class, a delegate type for handlers that take one Boolean
' argument.
Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    Public Delegate Sub DoesTheRuleCodeIsBeenExecutedEventEventHandler(ByVal newValue As Boolean)

End Class
