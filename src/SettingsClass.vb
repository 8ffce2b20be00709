''' <summary>
''' Carries one named on/off setting together with the time it was last updated.
''' </summary>
Public Class SettingsClass
    Public Property Name As String
    Public Property Value As Boolean
    Public Property LastUpdate As DateTime
End Class
