Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Handler signature that receives the new Boolean value and returns nothing.
    ''' </summary>
    Public Delegate Sub DoesTheRuleCodeIsBeenExecutedEventEventHandler(ByVal newValue As Boolean)

End Class
