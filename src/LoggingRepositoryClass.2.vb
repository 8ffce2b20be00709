Imports System.Data.SqlClient

Public Class LoggingRepositoryClass
    ''' <summary>
    ''' Connection string used to open a new connection for every LogMessage call.
    ''' </summary>
    Private ReadOnly _connectionString As String

    Public Sub New(connectionString As String)
        _connectionString = connectionString
    End Sub

    ''' <summary>
    ''' Writes one row to the logging table and reports the outcome as (success, message) instead of
    ''' throwing, so callers must inspect Item1.
    ''' </summary>
    Public Function LogMessage(loggingDate As Date, loggingReferenceCode As String, loggingText As String) As Tuple(Of Boolean, String)

        Dim resultTuple As Tuple(Of Boolean, String) = Tuple.Create(True, String.Empty)

        Try
            Using connection As New SqlConnection(_connectionString)
                connection.Open()
                Dim machineName As String = System.Environment.MachineName
                Dim strHostName As String = System.Net.Dns.GetHostName()
                Dim sql As String = "INSERT INTO [VehicleStats].[dbo].[LoggingCommandsAndActions] ([LoggingMachineName],[LoggingHostName],[LoggingDate],[LoggingReferenceCode],[LoggingText]) VALUES (@LoggingMachineName,@LoggingHostName,@LoggingDate,@LoggingReferenceCode, @LoggingText)"

                Using command As New SqlCommand(sql, connection)
                    command.Parameters.AddWithValue("@LoggingDate", loggingDate)
                    ' Mid(s, 1, n) keeps at most the first n characters, with n read from
                    ' LoggingCommandsAndActionsDictionary under the column name; e.g. n = 10 turns
                    ' "WORKSTATION-42" into "WORKSTATIO".
                    command.Parameters.AddWithValue("@LoggingMachineName", Mid(machineName.Trim, 1, LoggingCommandsAndActionsDictionary("LoggingMachineName")))
                    ' The host-name column is filled from PublicIp, not from the DNS host name
                    ' read above.
                    command.Parameters.AddWithValue("@LoggingHostName", Mid(PublicIp.Trim, 1, LoggingCommandsAndActionsDictionary("LoggingHostName")))
                    command.Parameters.AddWithValue("@LoggingReferenceCode", Mid(loggingReferenceCode.Trim, 1, LoggingCommandsAndActionsDictionary("LoggingReferenceCode")))
                    ' The length limit is the untrimmed text length, which is never shorter than
                    ' the trimmed text, so the whole trimmed text is kept.
                    command.Parameters.AddWithValue("@LoggingText", Mid(loggingText.Trim, 1, loggingText.Length))
                    command.ExecuteNonQuery()
                End Using
            End Using
        Catch ex As Exception
            ' Any failure, including a Nothing argument reaching Trim, becomes (False, exception
            ' message).
            Return Tuple.Create(False, ex.Message)
        End Try

        Return resultTuple
    End Function

End Class
