Imports System.Data.SqlClient
Imports System.Text.RegularExpressions

''' <summary>
''' What the start-up check found when it tried to log in to the database.
''' </summary>
Public Enum DbAccessStatus As Byte
    Ok = 0
    BlockedByAzureSqlFirewall = 1
    OtherError = 2
End Enum

''' <summary>
''' Result of AzureSqlAccess.CheckAzureSqlAccess. ClientIp is filled only when the firewall names it.
''' </summary>
Public Class DbAccessResult
    Public Property Status As DbAccessStatus = DbAccessStatus.Ok
    Public Property ClientIp As String = String.Empty
    Public Property PortalUrl As String = String.Empty
End Class

Public Class AzureSqlAccess
    ' Azure SQL refuses a login from an address without a firewall rule with error 40615:
    ' "Cannot open server 'x' requested by the login. Client with IP address '1.2.3.4' is not allowed to access the server. ..."
    Public Const AzureFirewallErrorNumber As Integer = 40615
    ' The program knows the server's name but not its subscription or resource group, so the link opens
    ' the portal's list of SQL servers; from there: server -> Networking -> firewall rules.
    Public Const PortalSqlServersUrl As String = "https://portal.azure.com/#browse/Microsoft.Sql%2Fservers"
    Private Shared ReadOnly ClientIpPattern As New Regex("IP address '([^']+)'", RegexOptions.IgnoreCase)

    ''' <summary>
    ''' Opens (and closes) a connection. A refusal by the Azure SQL firewall gives BlockedByAzureSqlFirewall
    ''' with the client address that the refusal names; any other failure gives OtherError, which the
    ''' later connection check reports. serverName is the server to look for in the portal's list.
    ''' </summary>
    Public Shared Function CheckAzureSqlAccess(ByVal connectionString As String, ByVal serverName As String) As DbAccessResult
        Dim result As New DbAccessResult With {.PortalUrl = PortalSqlServersUrl}
        Try
            ' A login of its own, outside the program's connection pool, so that the pool does not keep the
            ' refusal after the address has been registered.
            Using conn As New SqlConnection(New SqlConnectionStringBuilder(connectionString) With {.Pooling = False}.ConnectionString)
                conn.Open()
            End Using
            result.Status = DbAccessStatus.Ok
        Catch ex As SqlException
            If ex.Errors.Cast(Of SqlError)().Any(Function(sqlErr) sqlErr.Number = AzureFirewallErrorNumber) Then
                result.Status = DbAccessStatus.BlockedByAzureSqlFirewall
                Dim m As Match = ClientIpPattern.Match(ex.Message)
                If m.Success Then result.ClientIp = m.Groups(1).Value
            Else
                result.Status = DbAccessStatus.OtherError
            End If
        Catch ex As Exception
            result.Status = DbAccessStatus.OtherError
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Opens the address with the default browser. Where no browser can be started the address is
    ''' shown in a message box instead, so the caller never gets an exception.
    ''' </summary>
    Public Shared Sub OpenUrl(ByVal url As String)
        If String.IsNullOrWhiteSpace(url) Then Exit Sub
        Try
            Process.Start(New ProcessStartInfo(url) With {.UseShellExecute = True})
        Catch ex As Exception
            MessageBox.Show("Δεν ήταν δυνατό να ανοίξει ο browser." & vbCrLf & vbCrLf & "Παρακαλώ ανοίξτε τη διεύθυνση :" & vbCrLf & url,
                            "Azure Portal", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub
End Class
