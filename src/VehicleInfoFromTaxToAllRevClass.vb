''' <summary>
''' Holds one vehicle's catalogue fields alongside four lookups in the VehicleStats
''' UpdatedFromAllRevCodes table, each returning the code of the row whose given flag column equals
''' 1. None of the lookups reads the properties. Each call opens and disposes its own connection, so
''' the methods share no state and can be called in any order. Every lookup yields 0 when no flagged
''' row exists, when the value is DBNull, or when anything throws, so 0 never tells a caller which
''' of these happened.
''' </summary>
Public Class VehicleInfoFromTaxToAllRevClass

    Public Property Country As String
    Public Property Factory As String
    Public Property Code As String
    Public Property TypeVal As String
    Public Property TypeForReporting As String
    Public Property Make As String
    Public Property Model As String
    Public Property Range As String
    Public Property CC As Integer
    Public Property GVW As Integer
    Public Property Seats As Integer
    Public Property Doors As String
    Public Property Fuel As String
    Public Property V4x4 As String
    Public Property NewUSED As String
    Public Property ImportedFromFile As String

    ''' <summary>
    ''' Returns the code of the row flagged in UserUpdatedData.
    ''' </summary>
    Public Function UserUpdatedDataFromUpdatedFromAllRevCode() As Integer

        Dim AllRevCode As String = Nothing

        Dim connectionString As String = My.Settings.VehicleStatsConnectionString

        Try
            Using connection As New SqlClient.SqlConnection(connectionString)
                ' The connection is opened per call and released by the Using block, even when the
                ' query throws.
                connection.Open()

                Dim query As String = "SELECT [UpdatedFromAllRevCode] FROM [VehicleStats].[dbo].[UpdatedFromAllRevCodes] WHERE [UserUpdatedData] = 1"
                Using command As New SqlClient.SqlCommand(query, connection)
                    ' ExecuteScalar gives the first column of the first row returned. With several
                    ' flagged rows and no ORDER BY, which code comes back is up to the server.
                    ' With no rows it gives Nothing.
                    Dim result As Object = command.ExecuteScalar()

                    ' Ensure the result is not null or DBNull
                    If result IsNot Nothing AndAlso result IsNot DBNull.Value Then
                        ' The Integer from CInt is held in a String and turned back into an
                        ' Integer on return, so a value of 7 comes back as 7.
                        AllRevCode = CInt(result)
                    End If
                End Using
            End Using
        Catch ex As Exception
            ' Failures in connecting, querying or converting all end here as 0, which matches the
            ' not-found result.
            Return 0
        End Try

        ' When nothing was assigned, AllRevCode is a Nothing String, which Visual Basic converts
        ' to 0 for the Integer return.
        Return AllRevCode

    End Function


    Public Function UpdatingDailyTaxKvdikosOximatosFromCarCode() As Integer

        Dim AllRevCode As String = Nothing

        Dim connectionString As String = My.Settings.VehicleStatsConnectionString

        Try
            Using connection As New SqlClient.SqlConnection(connectionString)
                connection.Open()

                ' This column name holds spaces and non-ASCII letters, so the square brackets are
                ' required and the exact spelling must match the table.
                Dim query As String = "SELECT [UpdatedFromAllRevCode] FROM [VehicleStats].[dbo].[UpdatedFromAllRevCodes] WHERE [Κωδικός Οχήματος is altered by CarCode] = 1"
                Using command As New SqlClient.SqlCommand(query, connection)
                    Dim result As Object = command.ExecuteScalar()

                    ' Ensure the result is not null or DBNull
                    If result IsNot Nothing AndAlso result IsNot DBNull.Value Then
                        AllRevCode = CInt(result)
                    End If
                End Using
            End Using
        Catch ex As Exception
            Return 0
        End Try

        Return AllRevCode

    End Function

    ''' <summary>
    ''' Same pattern as above, keyed on the DuringImportingNewData flag.
    ''' </summary>
    Public Function DuringImportingNewDataFromUpdatedFromAllRevCode() As Integer

        Dim AllRevCode As String = Nothing

        Dim connectionString As String = My.Settings.VehicleStatsConnectionString

        Try
            Using connection As New SqlClient.SqlConnection(connectionString)
                connection.Open()

                Dim query As String = "SELECT [UpdatedFromAllRevCode] FROM [VehicleStats].[dbo].[UpdatedFromAllRevCodes] WHERE [DuringImportingNewData] = 1"
                Using command As New SqlClient.SqlCommand(query, connection)
                    Dim result As Object = command.ExecuteScalar()

                    ' Ensure the result is not null or DBNull
                    If result IsNot Nothing AndAlso result IsNot DBNull.Value Then
                        AllRevCode = CInt(result)
                    End If
                End Using
            End Using
        Catch ex As Exception
            Return 0
        End Try

        Return AllRevCode

    End Function

    ''' <summary>
    ''' The code that marks DailyTax rows changed by an edit of Make/Model/Range in Allrev; 0 when none is found.
    ''' </summary>
    Public Function ChangesFromAllRevImportedToDailyTax() As Integer
        ' The value is returned straight from inside the Using blocks. Any exception is swallowed
        ' and control falls through to the final 0.
        Try
            Using connection As New SqlClient.SqlConnection(My.Settings.VehicleStatsConnectionString)
                connection.Open()
                Using command As New SqlClient.SqlCommand("SELECT [UpdatedFromAllRevCode] FROM [VehicleStats].[dbo].[UpdatedFromAllRevCodes] WHERE [ChangesFromAllRevImportedToDailyTax] = 1", connection)
                    Dim result As Object = command.ExecuteScalar()
                    ' Both the Nothing check and the DBNull check are needed: Nothing means no row
                    ' was found, while DBNull means the row's code is NULL.
                    If result IsNot Nothing AndAlso result IsNot DBNull.Value Then Return CInt(result)
                End Using
            End Using
        Catch ex As Exception
        End Try
        Return 0
    End Function

End Class
