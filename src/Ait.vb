' Loads two configuration tables from SQL Server into in-memory dictionaries.
' DailyTaxEditableFieldsClass is both the per-column flag record and the loader:
' LoadEditableFields reads every row, normalizes loosely typed bit and text values through the
' private parsers, and publishes the new dictionary only if the whole read succeeds, otherwise
' setting ErrorMessage and keeping the old one. FuelChargingRepositoryClass reads fuel altering
' rules into a dictionary keyed by row ID and returns Nothing on any failure. The two remaining
' classes are plain data holders.
Imports System.Data.SqlClient

''' <summary>
''' Instances play two roles: those built per row carry the flags, while the instance on which
''' LoadEditableFields is called owns the dictionary and ErrorMessage.
''' </summary>
Public Class DailyTaxEditableFieldsClass

    ' === Props as in DailyTaxEditableFields ===
    Public Property ColumnNameInTable As String
    Public Property CanBeEdited As Boolean
    ''' <summary>
    ''' Each SeekingX property holds the value bit and its SeekingXEnable partner holds the enable
    ''' bit, both decoded from one database column by ParsePairFlexible; both stay Nothing when that
    ''' column is NULL.
    ''' </summary>
    Public Property SeekingCarTypeCode As Boolean?
    Public Property SeekingMinistryWord As Boolean?
    Public Property SeekingFactoryCode As Boolean?
    Public Property SeekingFuelCode As Boolean?
    Public Property SeekingMakeCode As Boolean?
    Public Property SeekingModelCode As Boolean?
    Public Property SeekingRangeCode As Boolean?

    Public Property SeekingCarTypeCodeEnable As Boolean?
    Public Property SeekingMinistryWordEnable As Boolean?
    Public Property SeekingFactoryCodeEnable As Boolean?
    Public Property SeekingFuelCodeEnable As Boolean?
    Public Property SeekingMakeCodeEnable As Boolean?
    Public Property SeekingModelCodeEnable As Boolean?
    Public Property SeekingRangeCodeEnable As Boolean?

    Public Property PreloadDistinctDataTable As Boolean?
    ''' <summary>
    ''' Nothing when the column is NULL or holds non-integer text; fractional numbers are truncated
    ''' toward zero.
    ''' </summary>
    Public Property ForManualSelectionOnlyFirstXCharacters As Integer?
    Public Property SeekingInSegmentTable As Boolean?

    ' Dictionary: ColumnNameInTable -> flags (upper-case keys)
    Public DailyTaxEditableFieldsDict As New Dictionary(Of String, DailyTaxEditableFieldsClass)

    Public ErrorMessage As String = String.Empty


    Public Function LoadEditableFields(ByVal connectionString As String) As Boolean
        ' Rows are collected into a separate dictionary so a failure partway through leaves
        ' DailyTaxEditableFieldsDict unchanged.
        Dim newDict As New Dictionary(Of String, DailyTaxEditableFieldsClass)(StringComparer.OrdinalIgnoreCase)

        Try
            Using conn As New SqlClient.SqlConnection(connectionString)
                conn.Open()
                Dim sql As String = "SELECT *
                 FROM [VehicleStats].[dbo].[DailyTaxEditableFields];"

                Using cmd As New SqlClient.SqlCommand(sql, conn)
                    Using rdr As SqlClient.SqlDataReader = cmd.ExecuteReader()
                        ' Ordinals are looked up once before the loop; if any named column is
                        ' absent, GetOrdinal throws and the load ends in the Catch with False.
                        Dim iColumnNameInTable As Integer = rdr.GetOrdinal("ColumnNameInTable")
                        Dim iCanBeEdited As Integer = rdr.GetOrdinal("CanBeEdited")
                        Dim iSeekingCarTypeCode As Integer = rdr.GetOrdinal("SeekingCarTypeCode")
                        Dim iSeekingMinistryWord As Integer = rdr.GetOrdinal("SeekingMinistryWord")
                        Dim iSeekingFactoryCode As Integer = rdr.GetOrdinal("SeekingFactoryCode")
                        Dim iSeekingFuelCode As Integer = rdr.GetOrdinal("SeekingFuelCode")
                        Dim iSeekingMakeCode As Integer = rdr.GetOrdinal("SeekingMakeCode")
                        Dim iSeekingModelCode As Integer = rdr.GetOrdinal("SeekingModelCode")
                        Dim iSeekingRangeCode As Integer = rdr.GetOrdinal("SeekingRangeCode")

                        Dim iForManualSelectionOnlyFirstXCharacters As Integer = rdr.GetOrdinal("ForManualSelectionOnlyFirstXCharacters")
                        Dim iSeekingInSegmentTable As Integer = rdr.GetOrdinal("SeekingInSegmentTable")
                        Dim iPreloadDistinctDataTable As Integer = rdr.GetOrdinal("PreloadDistinctDataTable")


                        While rdr.Read()
                            Dim colName As String = Convert.ToString(rdr.GetValue(iColumnNameInTable))
                            ' Brackets are stripped, the name is trimmed and upper-cased, so
                            ' "[Fuel Code] " becomes "FUEL CODE"; a NULL name converts to "" and
                            ' yields an empty key.
                            Dim key As String = If(colName, "").Replace("[", "").Replace("]", "").Trim().ToUpper()

                            ' CanBeEdited falls back to False when the column is NULL or holds
                            ' unrecognized text, while the other flags here keep Nothing for those
                            ' cases.
                            Dim ded As New DailyTaxEditableFieldsClass With {
                                .ColumnNameInTable = key,
                                .CanBeEdited = GetBoolFlexible(rdr.GetValue(iCanBeEdited), False),
                                .ForManualSelectionOnlyFirstXCharacters = GetIntFlexibleNullable(rdr.GetValue(iForManualSelectionOnlyFirstXCharacters)),
                                .SeekingInSegmentTable = GetBoolFlexibleNullable(rdr.GetValue(iSeekingInSegmentTable)),
                                .PreloadDistinctDataTable = GetBoolFlexibleNullable(rdr.GetValue(iPreloadDistinctDataTable))
                            }

                            ' Properties are passed ByRef, so VB copies each into a temporary and
                            ' writes the decoded bit back after the call returns.
                            ParsePairFlexible(rdr.GetValue(iSeekingCarTypeCode), ded.SeekingCarTypeCode, ded.SeekingCarTypeCodeEnable)
                            ParsePairFlexible(rdr.GetValue(iSeekingMinistryWord), ded.SeekingMinistryWord, ded.SeekingMinistryWordEnable)
                            ParsePairFlexible(rdr.GetValue(iSeekingFactoryCode), ded.SeekingFactoryCode, ded.SeekingFactoryCodeEnable)
                            ParsePairFlexible(rdr.GetValue(iSeekingFuelCode), ded.SeekingFuelCode, ded.SeekingFuelCodeEnable)
                            ParsePairFlexible(rdr.GetValue(iSeekingMakeCode), ded.SeekingMakeCode, ded.SeekingMakeCodeEnable)
                            ParsePairFlexible(rdr.GetValue(iSeekingModelCode), ded.SeekingModelCode, ded.SeekingModelCodeEnable)
                            ParsePairFlexible(rdr.GetValue(iSeekingRangeCode), ded.SeekingRangeCode, ded.SeekingRangeCodeEnable)

                            ' Indexer assignment rather than Add, so a later row whose normalized
                            ' name matches an earlier one replaces it instead of throwing.
                            newDict(key) = ded
                        End While
                    End Using
                End Using
            End Using

        Catch ex As Exception
            ' The user-facing message joins the exception text with the table name; the method
            ' then reports failure without touching the current dictionary.
            ErrorMessage = "Αποτυχία φόρτωσης επεξεργάσιμων πεδίων: " & ex.Message & " από τον πίνακα DailyTaxEditableFields."
            Return False
        End Try

        ' Reached only when every row was read without an exception.
        DailyTaxEditableFieldsDict = newDict
        Return True
    End Function


    ''' <summary>
    ''' Same parsing as GetBoolFlexibleNullable, with NULL and unrecognized input both mapped to
    ''' defaultIfNull.
    ''' </summary>
    Private Function GetBoolFlexible(ByVal val As Object, Optional ByVal defaultIfNull As Boolean = False) As Boolean
        Dim b As Boolean? = GetBoolFlexibleNullable(val)
        If b.HasValue Then
            Return b.Value
        Else
            Return defaultIfNull
        End If
    End Function

    ''' <summary>
    ''' Checks run in order: null, Boolean, listed numeric types, then text; a Single is not in the
    ''' numeric list, so 1.0F becomes "1" and parses as True, while 0.5F becomes "0.5" and gives
    ''' Nothing.
    ''' </summary>
    Private Function GetBoolFlexibleNullable(ByVal val As Object) As Boolean?
        ' Handle DBNull / Nothing
        If val Is Nothing OrElse val Is DBNull.Value Then
            Return Nothing
        End If

        ' If already Boolean
        If TypeOf val Is Boolean Then
            Return CType(val, Boolean)
        End If

        ' If numeric: non-zero = True
        If TypeOf val Is Byte OrElse TypeOf val Is Int16 OrElse TypeOf val Is Int32 _
           OrElse TypeOf val Is Int64 OrElse TypeOf val Is Decimal OrElse TypeOf val Is Double Then
            ' Convert.ToInt64 rounds to nearest with ties to even, so 0.4 gives False, 0.6 gives
            ' True and 0.5 gives False; an out-of-range Double throws, and inside
            ' LoadEditableFields that aborts the whole load.
            Dim n As Long = Convert.ToInt64(val)
            Return n <> 0
        End If

        ' Strings or other types -> parse as text
        Dim s As String = Convert.ToString(val)
        If s Is Nothing Then Return Nothing
        s = s.Trim().ToLowerInvariant()

        If s = "" Then Return Nothing
        ' Matching is after trimming and lower-casing, so " Yes " gives True and "N" gives False.
        If s = "1" OrElse s = "true" OrElse s = "yes" OrElse s = "y" Then Return True
        If s = "0" OrElse s = "false" OrElse s = "no" OrElse s = "n" Then Return False

        ' Anything else -> Null
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns Nothing for NULL, blank or non-numeric text, and for any conversion that throws,
    ''' since the Catch swallows everything; an Int64 beyond Integer range therefore gives Nothing.
    ''' </summary>
    Private Function GetIntFlexibleNullable(ByVal val As Object) As Integer?
        If val Is Nothing OrElse val Is DBNull.Value Then Return Nothing
        Try
            If TypeOf val Is Integer Then Return CType(val, Integer)
            If TypeOf val Is Int16 Then Return CInt(CType(val, Int16))
            If TypeOf val Is Int64 Then Return CInt(CType(val, Int64))
            If TypeOf val Is Byte Then Return CInt(CType(val, Byte))
            If TypeOf val Is Decimal OrElse TypeOf val Is Double OrElse TypeOf val Is Single Then
                ' Truncation drops the fraction toward zero: 7.9 gives 7 and -7.9 gives -7; a NaN
                ' Double makes Convert.ToDecimal throw, giving Nothing.
                Return CInt(Math.Truncate(Convert.ToDecimal(val)))
            End If
            Dim s As String = Convert.ToString(val)
            If String.IsNullOrWhiteSpace(s) Then Return Nothing
            Dim n As Integer
            ' Only whole-number text parses, so "12" gives 12 but "12.5" gives Nothing.
            If Integer.TryParse(s.Trim(), n) Then Return n
        Catch
        End Try
        Return Nothing
    End Function

    Private Sub ParsePairFlexible(ByVal val As Object, ByRef valueBit As Boolean?, ByRef enableBit As Boolean?)
        ' Unset (NULL/Nothing/DBNull) -> both Nothing
        If val Is Nothing OrElse val Is DBNull.Value Then
            valueBit = Nothing
            enableBit = Nothing
            Exit Sub
        End If

        ' Numeric types -> bits are MSB..LSB: [Value, Enable]
        If TypeOf val Is Byte OrElse TypeOf val Is Int16 OrElse TypeOf val Is Int32 _
           OrElse TypeOf val Is Int64 OrElse TypeOf val Is Decimal OrElse TypeOf val Is Double Then
            ' Convert.ToInt32 rounds fractions first, and only the two low bits are read: 3 gives
            ' Value True and Enable True, 2 gives True and False, 1 gives False and True, and 6
            ' gives True and False because higher bits are ignored.
            Dim n As Integer = Convert.ToInt32(val)
            valueBit = (n And 2) <> 0    ' bit1 = Value (MSB)
            enableBit = (n And 1) <> 0    ' bit0 = Enable (LSB)
            Exit Sub
        End If

        ' Strings (binary text) or other types
        Dim s As String = Convert.ToString(val)
        If s Is Nothing Then
            valueBit = Nothing
            enableBit = Nothing
            Exit Sub
        End If
        s = s.Trim()

        ' Keep only 0/1; the first two are used
        Dim ones As New List(Of Char)(2)
        ' Every other character is skipped, so "1 0" reads as 1 and 0, "x1" keeps just 1, and
        ' "101" uses its first two digits.
        For Each ch As Char In s
            If ch = "0"c OrElse ch = "1"c Then ones.Add(ch)
        Next

        ' If shorter, pad on the right with "0" to length 2
        Do While ones.Count < 2
            ones.Add("0"c)
        Loop

        ' Interpret as [Value, Enable]
        valueBit = (ones(0) = "1"c)
        enableBit = (ones(1) = "1"c)
    End Sub

End Class


Public Class DateStateSummaryClass
    ''' <summary>
    ''' Brackets let the Date keyword serve as the property name.
    ''' </summary>
    Public Property [Date] As Date
    Public Property State As DateState
    Public Property RowCount As Integer
End Class

Public Class DateTaxClass
    Public Property DateOfRegistration As Date
    Public Property RecordCount As Integer
End Class


Public Class FuelChargingInfoClass
    Public Property KodikosOximatos As String
    Public Property WebTypeOfFuel As String
    Public Property WebCategoryOfCharging As String
    Public Property SeekingStringFromWebCategoryOfCharging As String
    Public Property HowManyCharactersFromImportedCategoryCharging As Integer
    Public Property ImportedFuelCode As String
    Public Property SettingFuelCode As String
End Class

''' <summary>
''' Holds only the connection string; each LoadAll call opens and disposes its own connection.
''' </summary>
Public Class FuelChargingRepositoryClass
    Private ReadOnly _connectionString As String

    Public Sub New(connectionString As String)
        _connectionString = connectionString
    End Sub

    ''' <summary>
    ''' An empty table gives an empty dictionary while any error gives Nothing, so callers must tell
    ''' the two apart.
    ''' </summary>
    Public Function LoadAll() As Dictionary(Of Integer, FuelChargingInfoClass)
        Dim result As New Dictionary(Of Integer, FuelChargingInfoClass)

        Try
            Using connection As New SqlConnection(_connectionString)
                connection.Open()

                Dim sql As String = "
                SELECT [ID],
                       [KodikosOximatos],
                       [WebTypeOfFuel],
                       [WebCategoryOfCharging],
                       [SeekingStringFromWebCategoryOfCharging],
                       [HowManyCharactersFromImportedCategoryCharging],
                       [ImportedFuelCode],
                       [SettingFuelCode]
                FROM [VehicleStats].[dbo].[FuelAlteringRules]"

                Using command As New SqlCommand(sql, connection)
                    Using reader As SqlDataReader = command.ExecuteReader()
                        Do While reader.Read()
                            ' ToString on a NULL column gives "", so the string fields never hold
                            ' Nothing.
                            Dim info As New FuelChargingInfoClass With {
                            .KodikosOximatos = reader("KodikosOximatos").ToString(),
                            .WebTypeOfFuel = reader("WebTypeOfFuel").ToString(),
                            .WebCategoryOfCharging = reader("WebCategoryOfCharging").ToString(),
                            .SeekingStringFromWebCategoryOfCharging = reader("SeekingStringFromWebCategoryOfCharging").ToString(),
                            .HowManyCharactersFromImportedCategoryCharging =
                                If(IsDBNull(reader("HowManyCharactersFromImportedCategoryCharging")), 0, Convert.ToInt32(reader("HowManyCharactersFromImportedCategoryCharging"))),
                            .ImportedFuelCode = reader("ImportedFuelCode").ToString(),
                            .SettingFuelCode = reader("SettingFuelCode").ToString()
                        }

                            ' Prevent duplicates by using ID as dictionary key
                            Dim rowId As Integer = CInt(reader("ID").ToString())
                            ' The ID goes through its text form, so a NULL ID makes CInt("") throw
                            ' and the whole load returns Nothing; a repeated ID keeps the last row
                            ' read.
                            result(rowId) = info
                        Loop
                    End Using
                End Using
            End Using

        Catch ex As Exception
            ' Rows already read are discarded along with the partial dictionary.
            result = Nothing
        End Try

        Return result
    End Function
End Class
