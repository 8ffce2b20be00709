''' <summary>
''' One release note of the version history (VersionVaultForm).
''' </summary>
Public Class VersionVaultItemClass
    Public Property VersionNo As String
    Public Property ReleaseDate As Date
    Public Property Title As String
    Public Property Description As String

    Public Overrides Function ToString() As String
        Return VersionNo
    End Function
End Class
