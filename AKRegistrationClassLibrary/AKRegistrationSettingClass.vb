Imports System.IO

''' <summary>
''' The registration settings of the program (folders, file names, separators and the relations view),
''' read from Init.ini beside the executable, section [Settings], one Key=Value a line.
''' </summary>
Public Class AKRegistrationSettingClass
    Public Const IniFileName As String = "Init.ini"
    Public Property ErrorMessage As String = String.Empty
    Public Property MainDirectory As String = String.Empty
    Public Property ReformatDirectory As String = String.Empty
    Public Property ReformatFileName As String = String.Empty
    Public Property DownloadDir As String = String.Empty
    Public Property BackupLocation As String = String.Empty
    Public Property MinistrySeparator As String = String.Empty
    Public Property PaulesSeparator As String = String.Empty
    Public Property RegistrationsRelationsView As String = String.Empty

    ''' <summary>Returns a new object filled from Init.ini; a missing file or key is told in ErrorMessage.</summary>
    Public Function LoadAKRegistrationSettings() As AKRegistrationSettingClass
        Dim Loaded As New AKRegistrationSettingClass
        Dim IniPath As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, IniFileName)
        If Not File.Exists(IniPath) Then
            Loaded.ErrorMessage = "Δεν βρέθηκε το αρχείο ρυθμίσεων " & IniPath
            Return Loaded
        End If
        Dim Values As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        For Each Line As String In File.ReadAllLines(IniPath)
            Dim Pos As Integer = Line.IndexOf("="c)
            If Pos > 0 AndAlso Not Line.TrimStart.StartsWith(";") Then Values(Line.Substring(0, Pos).Trim) = Line.Substring(Pos + 1)
        Next
        For Each Setting In GetType(AKRegistrationSettingClass).GetProperties()
            If Setting.Name = NameOf(ErrorMessage) Then Continue For
            If Values.ContainsKey(Setting.Name) Then
                Setting.SetValue(Loaded, Values(Setting.Name).Trim)
            Else
                Loaded.ErrorMessage &= "Λείπει η ρύθμιση " & Setting.Name & " από το " & IniFileName & vbCrLf
            End If
        Next
        Return Loaded
    End Function
End Class
