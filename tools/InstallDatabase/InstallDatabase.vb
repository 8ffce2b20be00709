Imports System.Data.SqlClient
Imports System.IO
Imports System.Text.RegularExpressions

''' <summary>
''' Installs the program's database on the server of its connection string (App.config): runs the database script
''' batch by batch, split on GO lines as sqlcmd does, when its tables are not there yet, then creates the
''' procedures whose text the program itself holds (ThingsToBeAddedModule).
''' Usage: InstallDatabase.exe path/to/VehicleStats.sql
''' </summary>
Module InstallDatabase
    Function Main(args As String()) As Integer
        Dim ConnectionString As String = VehicleStats.My.MySettings.Default.VehicleStatsConnectionString
        Dim ErrorText As String = String.Empty
        Try
            Using Connection As New SqlConnection(ConnectionString)
                Connection.Open()
                Dim Check As New SqlCommand("SELECT COUNT(*) FROM INFORMATION_SCHEMA.TABLES WHERE TABLE_NAME = @Name", Connection)
                Check.Parameters.AddWithValue("@Name", "DailyTax")
                If CInt(Check.ExecuteScalar()) = 0 Then
                    For Each Batch As String In Regex.Split(File.ReadAllText(args(0)), "^\s*GO\s*$", RegexOptions.Multiline Or RegexOptions.IgnoreCase)
                        If Batch.Trim.Length > 0 Then
                            Dim Command As New SqlCommand(Batch, Connection) With {.CommandTimeout = 0}
                            Command.ExecuteNonQuery()
                        End If
                    Next
                End If
            End Using
            If Not (VehicleStats.EnsureCreateXLSForGrapphReportSPV2(ConnectionString, ErrorText) AndAlso
                    VehicleStats.EnsureCreateXLSForGrapphWithLocationCodesReportSP(ConnectionString, ErrorText) AndAlso
                    VehicleStats.EnsureCreateOrAlterInsertDataFromDailyTaxToAllRevsSP(ConnectionString, ErrorText)) Then
                Console.Error.WriteLine(ErrorText)
                Return 1
            End If
        Catch ex As Exception
            Console.Error.WriteLine(ex.Message)
            Return 1
        End Try
        Return 0
    End Function
End Module
