Imports System.Data.SqlClient

Public Class ModelAlteringRulesBasedOnFuelClass

    Public Property ID As Integer
    Public Property KodikosOximatos As String
    Public Property WebCategoryOfCharging As String
    Public Property ImportedFuelCode As String
    Public Property AppendToModel As String
    Public Property AddWordToModelWhenEmptyModelFoundResultedIncludeModelAlongMake As Integer
    ''' <summary>
    ''' Holds the rules loaded by LoadRules, keyed by ID; each value is a separate instance carrying
    ''' one table row.
    ''' </summary>
    Public ModelAlteringRulesBasedOnFuelClassDict As New Dictionary(Of Integer, ModelAlteringRulesBasedOnFuelClass)

    Public ErrorMessage As String = String.Empty

    ''' <summary>
    ''' Reads every rule row into a fresh dictionary and publishes it only after the whole read
    ''' succeeds. On any error it returns False and leaves the dictionary as Nothing, so callers
    ''' must check the result before using ModelAlteringRulesBasedOnFuelClassDict.
    ''' </summary>
    Public Function LoadRules(connectionString As String) As Boolean
        Dim rulesDict As New Dictionary(Of Integer, ModelAlteringRulesBasedOnFuelClass)

        Try
            Using connection As New SqlConnection(connectionString)
                connection.Open()
                Dim sql As String = "SELECT ID, KodikosOximatos, WebCategoryOfCharging, ImportedFuelCode, AppendToModel, AddWordToModelWhenEmptyModelFoundResultedIncludeModelAlongMake FROM [VehicleStats].[dbo].[ModelAlteringRulesBasedOnFuel]"
                Using command As New SqlCommand(sql, connection)
                    Using reader As SqlDataReader = command.ExecuteReader
                        While reader.Read
                            ' NULL text columns become Nothing and a NULL flag column becomes 0;
                            ' ID is read without a NULL check, so a NULL ID throws and fails the
                            ' whole load.
                            Dim dbtempObject As New ModelAlteringRulesBasedOnFuelClass With {
                                .ID = reader.GetInt32(reader.GetOrdinal("ID")),
                                .KodikosOximatos = If(reader.IsDBNull(reader.GetOrdinal("KodikosOximatos")), Nothing, reader.GetString(reader.GetOrdinal("KodikosOximatos"))),
                                .WebCategoryOfCharging = If(reader.IsDBNull(reader.GetOrdinal("WebCategoryOfCharging")), Nothing, reader.GetString(reader.GetOrdinal("WebCategoryOfCharging"))),
                                .ImportedFuelCode = If(reader.IsDBNull(reader.GetOrdinal("ImportedFuelCode")), Nothing, reader.GetString(reader.GetOrdinal("ImportedFuelCode"))),
                                .AppendToModel = If(reader.IsDBNull(reader.GetOrdinal("AppendToModel")), Nothing, reader.GetString(reader.GetOrdinal("AppendToModel"))),
                                .AddWordToModelWhenEmptyModelFoundResultedIncludeModelAlongMake = If(reader.IsDBNull(reader.GetOrdinal("AddWordToModelWhenEmptyModelFoundResultedIncludeModelAlongMake")), 0, reader.GetInt32(reader.GetOrdinal("AddWordToModelWhenEmptyModelFoundResultedIncludeModelAlongMake")))
                            }
                            ' Indexer assignment rather than Add, so a repeated ID keeps the later
                            ' row instead of throwing.
                            rulesDict(dbtempObject.ID) = dbtempObject
                            ' Sets this instance's own AppendToModel, so after the loop it holds
                            ' the value of the last row read, or keeps its earlier value when the
                            ' table is empty.
                            AppendToModel = If(reader.IsDBNull(reader.GetOrdinal("AppendToModel")), Nothing, reader.GetString(reader.GetOrdinal("AppendToModel")))
                        End While
                    End Using
                End Using
            End Using
            ModelAlteringRulesBasedOnFuelClassDict = rulesDict
            Return True
        Catch ex As Exception
            ' The exception text follows a fixed description naming this class.
            ErrorMessage = "Αποτυχία φόρτωσης κανόνων ModelAlteringRulesBasedOnFuelClass : " & ex.Message
            ModelAlteringRulesBasedOnFuelClassDict = Nothing
            Return False
        End Try
    End Function

End Class
