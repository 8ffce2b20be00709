' Shared helpers and global state for the vehicle-statistics application. SQL Server lookups turn
' tables such as Allrev, CarCodes, FuelCodes and VacationTable into dictionaries or lists, and
' stored-procedure runners change DailyTax. Ministry files flow in through LoadNewVehiclesFromCSV
' into the table shape built by CreateNewVehiclesDT, and SqlBulkCopyDataToSQL can push such a
' table to the server. Working-day logic reads VacationTable through LoadVacationNotes, and
' GetVacationOrWeekendNote takes that dictionary as its input. Many methods catch exceptions and
' signal failure through Nothing, -1, 0, False, empty results or text appended to ErrorModuleLog,
' so callers must check results; others, such as the Allrev lookups, let exceptions reach the
' caller.
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports VehicleStats.SQL
Imports System.Data.SqlClient
Imports System.Net.Http
Imports ClosedXML.Excel

Imports ExcelDataReader

Public Module WorkingModule

#Region " Logging process Public Variables"

    Public UserAppDataPath As String

    Public LoggingRepositoryObject As LoggingRepositoryClass
    Public SettingsObject As SettingsClass

    ''' <summary>
    ''' Has the same type as GetCarRelations' result, whose lists hold the web code first and the
    ''' NeedToBeCorrelated value second.
    ''' </summary>
    Public CarRelationDictionary As New Dictionary(Of String, List(Of Object))

    Public LoggingCommandsAndActionsDictionary As New Dictionary(Of String, Integer)

    Public AdminRightsDT As New DataTable
    Public IsAdmin As Boolean = False

    Public DailyTaxEditableFieldsObject As DailyTaxEditableFieldsClass

    Public ISConnectedToAzure As Boolean = False
    Public PublicIp As String = String.Empty
    ''' <summary>
    ''' GetUniqueImportedFromColumns passes this ByRef to ExecuteSPToDataTable. That method
    ''' overwrites it only on failure, so an older message can remain after a later success.
    ''' </summary>
    Public ExecutionError As String
    ''' <summary>
    ''' Has the same shape as the dictionary returned by IsRelatedToKWatFuelCodeFunc.
    ''' </summary>
    Public IsRelatedToKWatFuelCode As New Dictionary(Of String, Boolean)
    Public ExcelApplication As Microsoft.Office.Interop.Excel.Application
    ''' <summary>
    ''' SqlBulkCopyDataToSQL and LoadNewVehiclesFromCSV append to this string and neither clears it,
    ''' so messages pile up across calls until other code resets it.
    ''' </summary>
    Public ErrorModuleLog As String = "" 'Keep track of new errors 

    Public Const CSVFileExtentionConst As String = "csv"
    Public Const ExportDirectoryOfChangesCommitedBeforeUpdatingAllRev As String = "C:\VehicleStats\ExportChangesOnAllRevUpdate"
    ''' <summary>
    ''' The separator of the ministry files that LoadNewVehiclesFromCSV reads.
    ''' </summary>
    Private Const CsvCharSplitterConst As String = "$"
#End Region
#Region "Public Functions"
    Public Enum DateState As Byte
        CurrentMonth = 1
        PreviousYear = 2
        PreviousDate = 3
        FutureMoment = 4
        Unknown = 5
    End Enum
    ''' <summary>
    ''' The numbers mirror LoggingRepositoryClass's Code Action constants, with 0 added for an
    ''' unknown action. As a Byte enum, its values stay within 0 to 255.
    ''' </summary>
    Public Enum LoggingReferenceCode As Byte
        [Unknown] = 0
        LoadingNewMinistryData = 1
        ExecutingAnalysisOnDailyTax = 2
        AlteringDataOnDailyTax = 3
        CreatingReporting = 4
        UpdatingAllRevDataFromTaxData = 5
        UserMadeChangesToCells = 6
        DeletePreviousDailyTaxRecords = 7
        IntroApplicationLoadedForm = 8
        InternetError = 9
        DeleteVacationDates = 10
        DeleteTenderCars = 11
        ChangeMakeModelRangeFromAllRev = 12
        ChangeMakeRangeFromAllSegment = 13

    End Enum
    ''' <summary>
    ''' Mirrors LoggingRepositoryClass's Code Unable constants, including the gap after 7. It adds
    ''' InternetError as 12, which differs from LoggingReferenceCode.InternetError = 9.
    ''' </summary>
    Public Enum GeneralError As Byte
        Unknown = 0
        MissingFromReferencesTable = 1
        EmptyCodeFromMinistry = 2
        AlteringFuelCode = 3
        AlteringMakeModelRange = 4
        UnableToUpdateAllRevs = 5
        AddingToModelKwBasedOnRules = 6
        DeleteRuleUndoEditableFields = 7
        ErrorInCarRules = 11
        InternetError = 12

    End Enum
    Public Enum ReportingGroups As Byte
        PC = 1
        Trucks = 2
        Bus = 3
        Caravan = 4
    End Enum

    ''' <summary>
    ''' tableName is pasted into the SQL text as given, so it must be a valid identifier, bracketed
    ''' where needed. Exceptions from opening the connection or reading the schema are not caught.
    ''' </summary>
    Public Function GetColumnMaxLengths(ByVal tableName As String) As Dictionary(Of String, Integer)
        Dim result As New Dictionary(Of String, Integer)
        Using conn As New SqlClient.SqlConnection(My.Settings.VehicleStatsConnectionString)
            conn.Open()
            ' The WHERE 1=0 condition makes the query return no rows, so FillSchema reads only the
            ' column metadata. For non-string columns, DataColumn.MaxLength keeps its default of
            ' -1.
            Dim sql = $"SELECT * FROM {tableName} WHERE 1=0"
            Using adapter As New SqlClient.SqlDataAdapter(sql, conn)
                Dim schemaTable As New DataTable()
                adapter.FillSchema(schemaTable, SchemaType.Source)
                For Each column As DataColumn In schemaTable.Columns
                    result(column.ColumnName) = column.MaxLength '.MaxLength gives length for string types (e.g., -1 for nvarchar(max))
                Next
            End Using
        End Using
        Return result
    End Function
    ''' <summary>
    ''' The check succeeds if any response arrives from the InternetCheckUrl setting within 1500 ms.
    ''' A timeout, an HTTP error status (GetResponse throws for those) or a malformed URL setting
    ''' all return False.
    ''' </summary>
    Public Function IsInternetActive() As Boolean
        Try
            Dim request As WebRequest
            request = WebRequest.Create(My.Settings.InternetCheckUrl)
            request.Timeout = 1500
            Dim Response As WebResponse = request.GetResponse
            ' The response body is never read; closing it releases the connection.
            Response.Close()
            Return True
        Catch

            Return False
        End Try
    End Function
    ''' <summary>
    ''' Builds the empty table that LoadNewVehiclesFromCSV fills. It has Greek headers for the
    ''' ministry fields, then bookkeeping columns for the source file, deactivation, the Allrev
    ''' update link and Original* copies. SqlBulkCopy without column mappings matches columns by
    ''' position, so the column order must match the target table when this table is bulk-copied.
    ''' </summary>
    Public Function CreateNewVehiclesDT() As DataTable
        Dim NewCars As New DataTable
        NewCars.Columns.Add("Κωδικός Περιοχής", GetType(String))
        NewCars.Columns.Add("Κωδικός Οχήματος", GetType(String))
        NewCars.Columns.Add("Κωδικός Εργοστασίου", GetType(String))
        NewCars.Columns.Add("Κωδικός Τύπου", GetType(String))
        NewCars.Columns.Add("Make", GetType(String))
        NewCars.Columns.Add("Model", GetType(String))
        NewCars.Columns.Add("Range", GetType(String))
        NewCars.Columns.Add("Απόσταση αξόνων 1-2", GetType(String))
        NewCars.Columns.Add("Κυλινδρισμός", GetType(String))
        ' The column is typed String, yet the parser assigns it a parsed Integer, which the
        ' DataTable stores as its text form, e.g. 1500 becomes "1500".
        NewCars.Columns.Add("Μεικτό Βάρος", GetType(String))
        NewCars.Columns.Add("Αριθμός Επιβατών", GetType(String))
        NewCars.Columns.Add("Κωδικός Καυσίμου", GetType(String))
        NewCars.Columns.Add("Εκπομπές CO2", GetType(String))
        NewCars.Columns.Add("V9 Περιβαλλοντική Οδηγία", GetType(String))
        NewCars.Columns.Add("Κωδικός Εταιρείας", GetType(String))
        NewCars.Columns.Add("Πόρτες", GetType(String))

        NewCars.Columns.Add("Ημερομηνία Ταξινόμησης", GetType(Date))
        NewCars.Columns.Add("Πλήθος Ταξινομήσεων", GetType(Integer))
        NewCars.Columns.Add("ImportedFromFile", GetType(String))

        NewCars.Columns.Add("Deactivated", GetType(Boolean))
        NewCars.Columns.Add("DeactivatedAt", GetType(Date))

        NewCars.Columns.Add("IDFromAllRev", GetType(String))
        NewCars.Columns.Add("UpdatedFromAllRevCode", GetType(Integer))
        NewCars.Columns.Add("UpdatedFromAllRevDate", GetType(DateTime))

        ' LoadNewVehiclesFromCSV fills these with the same values as their unprefixed columns, so
        ' they keep the values as first read even if the plain columns are edited later.
        NewCars.Columns.Add("OriginalΚωδικόςΟχήματος", GetType(String))
        NewCars.Columns.Add("OriginalMake", GetType(String))
        NewCars.Columns.Add("OriginalModel", GetType(String))
        NewCars.Columns.Add("OriginalRange", GetType(String))
        NewCars.Columns.Add("OriginalΚωδικόςΚαυσίμου", GetType(String))
        NewCars.Columns.Add("UniqueID", GetType(Integer))

        Return NewCars
    End Function
    ''' <summary>
    ''' Sends every row of InputDataTable to the named table in one WriteToServer call on a new
    ''' connection. Without column mappings, columns are matched by position. On failure it appends
    ''' the message to ErrorModuleLog, with no trailing newline, and returns False.
    ''' </summary>
    Public Function SqlBulkCopyDataToSQL(ByVal DestinationNameTable As String, ByVal InputDataTable As DataTable) As Boolean
        Dim RetVal As Boolean = True
        Try
            Using SqlCreateDBConnection As New SqlConnection(My.Settings.VehicleStatsConnectionString)
                SqlCreateDBConnection.Open()
                Using bulkCopy As SqlBulkCopy = New SqlBulkCopy(SqlCreateDBConnection)
                    bulkCopy.DestinationTableName = DestinationNameTable
                    bulkCopy.WriteToServer(InputDataTable)
                    bulkCopy.Close()
                End Using
                SqlCreateDBConnection.Close()
            End Using
        Catch ex As Exception
            ErrorModuleLog = ErrorModuleLog & "Error Executing 'SqlBulkCopy' due to the following error : " & vbNewLine & ex.Message
            RetVal = False
        End Try
        Return RetVal
    End Function
    ''' <summary>
    ''' Reads a '$'-delimited ministry file in code page 1253 into the CreateNewVehiclesDT shape,
    ''' one row per accepted line. A line is accepted only if its first field is all digits, which
    ''' skips the header. It must also have at least 17 fields (indexes 0 to 16) and a valid date in
    ''' field 15, or the row-level Catch drops it without a message. Returns Nothing if the file
    ''' cannot be opened or read; otherwise it returns the table, which may be empty.
    ''' </summary>
    Public Function LoadNewVehiclesFromCSV(ByVal FilePath As String) As DataTable
        Dim NewCars As DataTable = CreateNewVehiclesDT()

        Dim currentLine As Integer = 0
        Dim rowAdded As Integer = 0
        Dim row As DataRow

        ' Both ends are anchored and the field is trimmed first, so "01" passes, while "" and "A1"
        ' fail.
        Dim rx As New Text.RegularExpressions.Regex("^[0-9]+$")

        Try
            Using parser As New Microsoft.VisualBasic.FileIO.TextFieldParser(FilePath, Encoding.GetEncoding(1253))
                parser.TextFieldType = FileIO.FieldType.Delimited
                parser.SetDelimiters(CsvCharSplitterConst)
                ' A quoted field can contain '$' without being split there.
                parser.HasFieldsEnclosedInQuotes = True

                ' Each pass reads one physical record. A failure on one line does not stop the
                ' loop.
                While Not parser.EndOfData
                    Dim fields() As String
                    Try
                        fields = parser.ReadFields()
                    Catch ex As Microsoft.VisualBasic.FileIO.MalformedLineException
                        ' A malformed line becomes an empty array, so the Count test below skips
                        ' it and parsing continues with the next line instead of aborting the
                        ' file.
                        fields = New String() {}
                    End Try
                    currentLine += 1

                    ' Every field access below can throw IndexOutOfRangeException on a short line.
                    ' That exception is absorbed by the inner Catch, so the line is simply not
                    ' added.
                    If fields.Count > 0 Then
                        Try
                            row = NewCars.NewRow

                            'Add Type Control as 1st field 
                            If rx.IsMatch(fields(0).Trim) Then

                                Dim tempRecordCounts As Integer = 0
                                ' Field 16 is the registration count. Integer.TryParse here allows
                                ' no thousands separators, so "12" gives 12, while "1,2" or ""
                                ' gives 0 and adds a Greek warning to ErrorModuleLog.
                                If Integer.TryParse(fields(16).Trim, tempRecordCounts) Then
                                    row("Πλήθος Ταξινομήσεων") = tempRecordCounts
                                Else
                                    ' If parsing fails, handle the error or provide a default value
                                    ErrorModuleLog &= "Η τιμή στο αρχείο για το 'Πλήθος Ταξινομήσεων' δεν είναι νούμερο : " & fields(16) & " προσοχή για αυτή την εγγραφή η τιμή έγινε 0  !!!" & vbNewLine
                                    row("Πλήθος Ταξινομήσεων") = 0
                                End If

                                Dim tempWeight As Integer = 0
                                ' Field 8, the gross weight, follows the same rule. The date parse
                                ' later in the block can still throw, so a warning logged here may
                                ' belong to a row that is then dropped.
                                If Integer.TryParse(fields(8).Trim, tempWeight) Then
                                    row("Μεικτό Βάρος") = tempWeight
                                Else
                                    ' If parsing fails, handle the error or provide a default value
                                    ErrorModuleLog &= "Η τιμή στο αρχείο για το 'Μεικτό Βάρος' δεν είναι νούμερο : " & fields(8) & " προσοχή για αυτή την εγγραφή η τιμή έγινε 0  !!!" & vbNewLine
                                    row("Μεικτό Βάρος") = 0
                                End If

                                ' Fields 0 to 14 map in order onto the ministry columns, except
                                ' field 8, which was already handled above.
                                row("Κωδικός Περιοχής") = fields(0).Trim
                                row("Κωδικός Οχήματος") = fields(1).Trim
                                row("Κωδικός Εργοστασίου") = fields(2).Trim
                                row("Κωδικός Τύπου") = fields(3).Trim
                                row("Make") = fields(4).Trim
                                row("Model") = fields(5).Trim
                                row("Range") = fields(5).Trim
                                row("Απόσταση αξόνων 1-2") = fields(6).Trim
                                row("Κυλινδρισμός") = fields(7).Trim

                                row("Αριθμός Επιβατών") = fields(9).Trim
                                row("Κωδικός Καυσίμου") = fields(10).Trim
                                row("Εκπομπές CO2") = fields(11).Trim
                                row("V9 Περιβαλλοντική Οδηγία") = fields(12).Trim
                                row("Κωδικός Εταιρείας") = fields(13).Trim
                                row("Πόρτες") = fields(14).Trim

                                ' With the invariant culture, ParseExact accepts only eight digits
                                ' in year-month-day order. A slash-separated or shorter value
                                ' throws, and the row is skipped.
                                row("Ημερομηνία Ταξινόμησης") = Date.ParseExact(fields(15).Trim(), "yyyyMMdd", CultureInfo.InvariantCulture)

                                ' Only the upper-cased file name, without its folder, is stored,
                                ' so the same file name read from different folders gives the same
                                ' ImportedFromFile value. GetRecordCounts groups by this column.
                                row("ImportedFromFile") = Path.GetFileName(FilePath).ToUpper.Trim()

                                ' New rows start active, with no Allrev link and no UniqueID.
                                ' DBNull.Value marks those columns as empty in the DataTable.
                                row("Deactivated") = False
                                row("DeactivatedAt") = DBNull.Value

                                row("IDFromAllRev") = DBNull.Value
                                row("UpdatedFromAllRevCode") = DBNull.Value
                                row("UpdatedFromAllRevDate") = DBNull.Value

                                row("OriginalΚωδικόςΟχήματος") = fields(1).Trim
                                row("OriginalMake") = fields(4).Trim
                                row("OriginalModel") = fields(5).Trim
                                row("OriginalRange") = fields(5).Trim
                                row("OriginalΚωδικόςΚαυσίμου") = fields(10).Trim
                                row("UniqueID") = DBNull.Value

                                NewCars.Rows.Add(row)
                                rowAdded += 1
                            End If
                        Catch ex As Exception
                            'Most probably whenever reading the 1st line of headings and not fields.
                            'Or when tying to create a INTEGER from a TEXt containing ; , or not a number .
                        End Try
                    End If
                End While
            End Using
        Catch ex As Exception
            ' A failure to open or read the file returns Nothing rather than a partial table, so
            ' callers must test for Nothing before using the result.
            Return Nothing
        End Try
        Return NewCars
    End Function
    ''' <summary>
    ''' Returns True if the folder already existed or was just created, along with any missing
    ''' parent folders. Returns False when creation throws, e.g. for an invalid name or a denied
    ''' location. On success the folder is left in place.
    ''' </summary>
    Public Function CheckIfFolderCanBeCreated(ByVal FolderPath As String) As Boolean
        Dim retval As Boolean = True
        Try
            If Not IO.Directory.Exists(FolderPath) Then
                IO.Directory.CreateDirectory(FolderPath)
            End If
        Catch ex As Exception
            Return False
        End Try
        Return retval
    End Function
    ''' <summary>
    ''' Shows a folder picker and returns the chosen path. On cancel it shows an information message
    ''' first and returns an empty string; any exception also gives an empty string. Callers test
    ''' for an empty string, not Nothing.
    ''' </summary>
    Public Function SelectBackupFolder() As String
        Dim retval As String = ""
        Try
            Using folderDialog As New FolderBrowserDialog
                folderDialog.Description = "Παρακαλώ επιλέξτε ένα φάκελο ώστε να μεταφερθεί το Backup των εγγραφών που θα διαγραφτούν"
                folderDialog.ShowNewFolderButton = True
                If folderDialog.ShowDialog = DialogResult.OK Then
                    retval = folderDialog.SelectedPath
                Else
                    MessageBox.Show("Η διαδικασία επιλογής Backup φακέλου ακυρώθηκε από τον χρήστη.", "Cancelled", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    retval = String.Empty
                End If
            End Using
        Catch ex As Exception
            retval = String.Empty
        End Try
        Return retval

    End Function
    ''' <summary>
    ''' Returns True only for an existing file of at least one byte. A missing file or any error
    ''' gives False. CInt throws OverflowException for a length of 2 GB or more, which the Catch
    ''' also turns into False.
    ''' </summary>
    Public Function CheckFileSize(ByVal filePath As String) As Boolean
        Dim fileSize As Integer = 0
        Try
            If File.Exists(filePath) Then
                Dim fileInfo As New FileInfo(filePath)
                fileSize = CInt(fileInfo.Length)
            Else
                fileSize = -1 ' File does not exist
            End If
        Catch ex As Exception
            fileSize = -1
        End Try
        Return fileSize > 0
    End Function
    ''' <summary>
    ''' Counts the DailyTax rows registered on InputDate's calendar day by summing the per-file
    ''' counts. This gives the same total as a plain COUNT. The parameter is sent as a DateTime and
    ''' the date column is compared at that precision, so InputDate should carry no time of day.
    ''' Returns 0 when nothing matches and -1 on any error.
    ''' </summary>
    Public Function GetRecordCounts(ByVal InputDate As DateTime) As Integer
        Dim RetVal As Integer = 0
        Try
            Dim sqlCommand = "SELECT ImportedFromFile,COUNT(*) AS RecordCount FROM [DailyTax] WHERE CAST([Ημερομηνία Ταξινόμησης] AS date) = @selDate GROUP BY ImportedFromFile "
            Using SqlConnection As New SqlClient.SqlConnection(My.Settings.VehicleStatsConnectionString)
                Using command As New SqlClient.SqlCommand(sqlCommand, SqlConnection)
                    command.Parameters.AddWithValue("@selDate", InputDate)
                    Dim table As New DataTable()
                    Using adapter As New SqlClient.SqlDataAdapter(command)
                        SqlConnection.Open()
                        adapter.Fill(table)
                        If table IsNot Nothing Then
                            If table.Rows.Count > 0 Then
                                ' The sum covers all files, e.g. groups of 40 and 60 rows give
                                ' 100.
                                RetVal = table.AsEnumerable().Sum(Function(r) Convert.ToInt32(r("RecordCount")))
                            End If
                        End If
                        SqlConnection.Close()
                    End Using
                End Using
            End Using
        Catch ex As Exception
            RetVal = -1
        End Try
        Return RetVal
    End Function
    ''' <summary>
    ''' Maps each COUNTRY+FACTORY concatenation in Allrev to its distinct trimmed models. For
    ''' example, rows (GR, 01, X1) and (GR, 01, X2) give the key "GR01" with [X1, X2]. Exceptions
    ''' are not caught.
    ''' </summary>
    Public Function GetCountryFactoryModels() As Dictionary(Of String, List(Of String))
        Dim countryFactoryModels As New Dictionary(Of String, List(Of String))
        Using connection As New SqlClient.SqlConnection(My.Settings.VehicleStatsConnectionString)
            Using command As New System.Data.SqlClient.SqlCommand("SELECT DISTINCT COUNTRY + FACTORY AS COUNTRYFACTORY, Model FROM [Allrev]", connection)
                connection.Open()
                Using reader As System.Data.SqlClient.SqlDataReader = command.ExecuteReader()
                    While reader.Read()
                        ' In SQL Server, a NULL COUNTRY or FACTORY makes the concatenation NULL,
                        ' and DBNull's ToString turns that into an empty-string key.
                        Dim countryFactory As String = reader("COUNTRYFACTORY").ToString().Trim()
                        Dim model As String = reader("Model").ToString().Trim()

                        If Not countryFactoryModels.ContainsKey(countryFactory) Then
                            countryFactoryModels(countryFactory) = New List(Of String)
                        End If

                        ' Trimming can merge values that SQL DISTINCT kept apart, e.g. "X1" and
                        ' "X1 ". The Contains test keeps each list free of such repeats.
                        If Not countryFactoryModels(countryFactory).Contains(model) Then
                            countryFactoryModels(countryFactory).Add(model)
                        End If
                    End While
                End Using
            End Using
        End Using
        Return countryFactoryModels
    End Function
    ''' <summary>
    ''' Same pattern as GetCountryFactoryModels, collecting the distinct trimmed makes for each
    ''' COUNTRY+FACTORY key.
    ''' </summary>
    Public Function GetCountryFactoryMake() As Dictionary(Of String, List(Of String))
        Dim countryFactoryMakes As New Dictionary(Of String, List(Of String))
        Using connection As New SqlClient.SqlConnection(My.Settings.VehicleStatsConnectionString)
            Using command As New System.Data.SqlClient.SqlCommand("SELECT DISTINCT COUNTRY + FACTORY AS COUNTRYFACTORY, Make FROM [Allrev]", connection)
                connection.Open()
                Using reader As System.Data.SqlClient.SqlDataReader = command.ExecuteReader()
                    While reader.Read()
                        Dim countryFactory As String = reader("COUNTRYFACTORY").ToString().Trim()
                        Dim make As String = reader("Make").ToString().Trim()

                        If Not countryFactoryMakes.ContainsKey(countryFactory) Then
                            countryFactoryMakes(countryFactory) = New List(Of String)
                        End If

                        If Not countryFactoryMakes(countryFactory).Contains(make) Then
                            countryFactoryMakes(countryFactory).Add(make)
                        End If
                    End While
                End Using
            End Using
        End Using
        Return countryFactoryMakes
    End Function

    ''' <summary>
    ''' Same pattern as GetCountryFactoryModels, collecting the distinct trimmed ranges for each
    ''' COUNTRY+FACTORY key.
    ''' </summary>
    Public Function GetCountryFactoryRange() As Dictionary(Of String, List(Of String))
        Dim countryFactoryRange As New Dictionary(Of String, List(Of String))
        Using connection As New SqlClient.SqlConnection(My.Settings.VehicleStatsConnectionString)
            Using command As New System.Data.SqlClient.SqlCommand("SELECT DISTINCT COUNTRY + FACTORY AS COUNTRYFACTORY, Range FROM [Allrev]", connection)
                connection.Open()
                Using reader As System.Data.SqlClient.SqlDataReader = command.ExecuteReader()
                    While reader.Read()
                        Dim countryFactory As String = reader("COUNTRYFACTORY").ToString().Trim()
                        Dim range As String = reader("Range").ToString().Trim()

                        If Not countryFactoryRange.ContainsKey(countryFactory) Then
                            countryFactoryRange(countryFactory) = New List(Of String)
                        End If

                        If Not countryFactoryRange(countryFactory).Contains(range) Then
                            countryFactoryRange(countryFactory).Add(range)
                        End If
                    End While
                End Using
            End Using
        End Using
        Return countryFactoryRange
    End Function
    ''' <summary>
    ''' Maps each trimmed CarCode to a two-item list: its WebCode first, then the raw
    ''' NeedToBeCorrelated value, which may be DBNull. Exceptions are not caught.
    ''' </summary>
    Public Function GetCarRelations() As Dictionary(Of String, List(Of Object))
        Dim CarRelations As New Dictionary(Of String, List(Of Object))
        Dim Webcode As String
        Using connection As New SqlClient.SqlConnection(My.Settings.VehicleStatsConnectionString)
            Using command As New System.Data.SqlClient.SqlCommand("SELECT [CarCode], [WebCode], [NeedToBeCorrelated] FROM [CarCodes]", connection)
                connection.Open()

                Using reader As System.Data.SqlClient.SqlDataReader = command.ExecuteReader()
                    While reader.Read()

                        Dim CarCode As String = reader("CarCode").ToString().Trim()
                        Webcode = reader("WebCode").ToString().Trim()
                        ' A NULL WebCode also becomes "n/a", because DBNull's ToString gives an
                        ' empty string.
                        If Webcode.Length = 0 Then Webcode = "n/a"
                        Dim CarCorrelation As Object = reader("NeedToBeCorrelated")

                        If Not CarRelations.ContainsKey(CarCode) Then
                            CarRelations(CarCode) = New List(Of Object)
                        End If
                        If CarRelations(CarCode).Count = 0 Then
                            ' The list is filled only while it is empty, so when a code appears on
                            ' several rows, the first row read wins. Without an ORDER BY, which
                            ' row comes first is up to the server.
                            CarRelations(CarCode).Add(Webcode)
                            CarRelations(CarCode).Add(CarCorrelation)
                        End If
                    End While
                End Using
            End Using
        End Using
        Return CarRelations
    End Function
    ''' <summary>
    ''' IDs other than 1, 2 and 3 are read but ignored. If an ID repeats, the last row read for it
    ''' overwrites the earlier ones. GetInt32 requires ID to be an int column, and exceptions are
    ''' not caught.
    ''' </summary>
    Public Function LoadSeekingTuple(ByVal connectionString As String) As Tuple(Of String, String, String)
        ' We expect at most 3 “SeekingString” rows labeled IDs 1,2,3
        ' A missing ID leaves its slot as Nothing, a NULL string gives an empty string.
        '
        ' SQL might look like:
        '   SELECT
        '       ID,
        '       SeekingString
        '   FROM
        '       SeekingStringsFromwebtao
        '   ORDER BY
        '       ID

        Dim seekingValues(0 To 4) As String

        Dim sqlStatement As String =
            " SELECT ID, SeekingString" &
            " FROM SeekingStringsFromwebtao" &
            " ORDER BY ID "

        Using conn As New SqlClient.SqlConnection(connectionString)
            Using cmd As New SqlClient.SqlCommand(sqlStatement, conn)
                conn.Open()
                Using reader As SqlDataReader = cmd.ExecuteReader()
                    While reader.Read()
                        ' The Select Case below places ID n into array slot n-1, so Item1 to Item3
                        ' hold IDs 1 to 3.
                        Dim currentID As Integer = reader.GetInt32(0)
                        Dim seekString As String =
                            If(reader.IsDBNull(1),
                               String.Empty,
                               reader.GetString(1))

                        ' Place the value in our 1‐based indexing convention
                        Select Case currentID
                            Case 1
                                seekingValues(0) = seekString
                            Case 2
                                seekingValues(1) = seekString
                            Case 3
                                seekingValues(2) = seekString
                        End Select
                    End While
                End Using
            End Using
        End Using

        ' Build the tuple exactly as the rest of your code expects:
        Return New Tuple(Of String, String, String)(
            seekingValues(0),
            seekingValues(1),
            seekingValues(2)
        )
    End Function
    ''' <summary>
    ''' Runs a stored procedure with up to eight optional name/value pairs and returns its first
    ''' result set as a DataTable. The pairs are independent, so pair 3 can be set while pair 2 is
    ''' skipped. On failure, ErrorLogging is overwritten, not appended, and the result is Nothing.
    ''' On success, ErrorLogging is left untouched, so check the table, not the message.
    ''' </summary>
    Public Function ExecuteSPToDataTable(ByRef ErrorLogging As String,
                                         ByVal spName As String,
                                         Optional ByVal param1Name As String = Nothing, Optional ByVal param1Value As Object = Nothing,
                                         Optional ByVal param2Name As String = Nothing, Optional ByVal param2Value As Object = Nothing,
                                         Optional ByVal param3Name As String = Nothing, Optional ByVal param3Value As Object = Nothing,
                                         Optional ByVal param4Name As String = Nothing, Optional ByVal param4Value As Object = Nothing,
                                         Optional ByVal param5Name As String = Nothing, Optional ByVal param5Value As Object = Nothing,
                                         Optional ByVal param6Name As String = Nothing, Optional ByVal param6Value As Object = Nothing,
                                         Optional ByVal param7Name As String = Nothing, Optional ByVal param7Value As Object = Nothing,
                                         Optional ByVal param8Name As String = Nothing, Optional ByVal param8Value As Object = Nothing) As DataTable

        Dim RetVal As New DataTable
        Try
            Using SqlCreateDBConnection As New SqlClient.SqlConnection(My.Settings.VehicleStatsConnectionString)
                Using SqlCommand As New SqlClient.SqlCommand(spName, SqlCreateDBConnection)
                    SqlCommand.CommandType = CommandType.StoredProcedure
                    ' CommandTimeout is measured in seconds, so this value in effect removes the
                    ' time limit for long procedures.
                    SqlCommand.CommandTimeout = 99999999
                    'Add in the parameters of the stored procedure if any.
                    If param1Name IsNot Nothing Then
                        If param1Value Is Nothing Then
                            SqlCommand.Parameters.AddWithValue(param1Name, DBNull.Value)
                        Else
                            SqlCommand.Parameters.AddWithValue(param1Name, param1Value)
                        End If
                    End If

                    If param2Name IsNot Nothing Then
                        If param2Value Is Nothing Then
                            SqlCommand.Parameters.AddWithValue(param2Name, DBNull.Value)
                        Else
                            SqlCommand.Parameters.AddWithValue(param2Name, param2Value)
                        End If
                    End If

                    If param3Name IsNot Nothing Then
                        If param3Value Is Nothing Then
                            SqlCommand.Parameters.AddWithValue(param3Name, DBNull.Value)
                        Else
                            SqlCommand.Parameters.AddWithValue(param3Name, param3Value)
                        End If
                    End If

                    If param4Name IsNot Nothing Then
                        If param4Value Is Nothing Then
                            SqlCommand.Parameters.AddWithValue(param4Name, DBNull.Value)
                        Else
                            SqlCommand.Parameters.AddWithValue(param4Name, param4Value)
                        End If
                    End If

                    If param5Name IsNot Nothing Then
                        If param5Value Is Nothing Then
                            SqlCommand.Parameters.AddWithValue(param5Name, DBNull.Value)
                        Else
                            SqlCommand.Parameters.AddWithValue(param5Name, param5Value)
                        End If
                    End If

                    If param6Name IsNot Nothing Then
                        If param6Value Is Nothing Then
                            SqlCommand.Parameters.AddWithValue(param6Name, DBNull.Value)
                        Else
                            SqlCommand.Parameters.AddWithValue(param6Name, param6Value)
                        End If
                    End If

                    If param7Name IsNot Nothing Then
                        If param7Value Is Nothing Then
                            SqlCommand.Parameters.AddWithValue(param7Name, DBNull.Value)
                        Else
                            SqlCommand.Parameters.AddWithValue(param7Name, param7Value)
                        End If
                    End If
                    If param8Name IsNot Nothing Then
                        If param8Value Is Nothing Then
                            SqlCommand.Parameters.AddWithValue(param8Name, DBNull.Value)
                        Else
                            SqlCommand.Parameters.AddWithValue(param8Name, param8Value)
                        End If
                    End If
                    ' The connection is still closed at this point, so the adapter opens it for
                    ' Fill and closes it again afterwards.
                    Using adp As New SqlClient.SqlDataAdapter(SqlCommand)
                        adp.Fill(RetVal)
                    End Using

                End Using
            End Using
        Catch ex As Exception
            ErrorLogging = "❌ SQL error running '" & spName & "'" & ex.Message
            RetVal = Nothing
        End Try
        Return RetVal
    End Function
    ''' <summary>
    ''' Returns the CarRules rows for one CarCode/FactoryCode pair. It returns Nothing when no rows
    ''' match, when OpenConnection reports failure, or when an error occurs, so callers must treat
    ''' Nothing as "no rules" rather than expect an empty table.
    ''' </summary>
    Public Function GetDataFromCarRules(ByVal CarCode As String, ByVal FactoryCode As String) As DataTable
        Dim SQLC As SQLConnectionClass = Nothing
        Dim dt As DataTable = Nothing
        Try
            SQLC = New SQLConnectionClass
            If SQLC.OpenConnection(My.Settings.VehicleStatsConnectionString) Then
                Dim Sqlc1 As New SqlClient.SqlCommand("SELECT * FROM [CarRules]
                                             WHERE CarCode = @CarCode AND FactoryCode = @FactoryCode ", SQLC.SqlConnection)
                With Sqlc1.Parameters
                    .AddWithValue("@CarCode", CarCode)
                    .AddWithValue("@FactoryCode", FactoryCode)
                End With

                Dim SqlResult As SqlDataReader = Sqlc1.ExecuteReader
                ' The table is created only when rows exist, so an empty result leaves dt as
                ' Nothing.
                If SqlResult.HasRows Then
                    dt = New DataTable
                    dt.Load(SqlResult)
                End If
                SQLC.CloseConnection()
            End If
        Catch ex As Exception
            dt = Nothing
            SQLC.CloseConnection()
        End Try
        Return dt
    End Function
    ''' <summary>
    ''' Returns the distinct values of one column, sorted, as strings. Table and field names go into
    ''' the SQL text, while TYPE and MAKE are trimmed and sent as parameters. Passing MAKE also
    ''' requires TYPE, because the MAKE query uses both parameters. fieldName must be a bare column
    ''' name such as Make, since the reader looks the column up by that same text. NULL values come
    ''' back as empty strings.
    ''' </summary>
    Public Function GetDistinctValues(ByVal tableName As String, ByVal fieldName As String, Optional ByVal TYPE As String = Nothing, Optional ByVal MAKE As String = Nothing) As List(Of String)
        Dim values As New List(Of String)
        Dim sql As String
        If (TYPE Is Nothing) And (MAKE Is Nothing) Then
            sql = $"SELECT DISTINCT {fieldName} FROM {tableName} ORDER BY {fieldName}"
        ElseIf (MAKE Is Nothing) Then
            sql = $"SELECT DISTINCT {fieldName} FROM {tableName} WHERE TYPE = @TYPE ORDER BY {fieldName}"
        Else
            sql = $"SELECT DISTINCT {fieldName} FROM {tableName} WHERE TYPE = @TYPE AND MAKE = @MAKE ORDER BY {fieldName}"
        End If


        Using sqlConnection As New SqlClient.SqlConnection(My.Settings.VehicleStatsConnectionString)
            Using sqlCommande As New SqlClient.SqlCommand(sql, sqlConnection)
                If TYPE IsNot Nothing Then sqlCommande.Parameters.AddWithValue("@TYPE", TYPE.Trim)
                If MAKE IsNot Nothing Then sqlCommande.Parameters.AddWithValue("@MAKE", MAKE.Trim)
                sqlConnection.Open()
                Dim SQLReader As SqlClient.SqlDataReader = sqlCommande.ExecuteReader
                While SQLReader.Read
                    values.Add(SQLReader(fieldName).ToString)
                End While
            End Using
        End Using

        Return values
    End Function
    ''' <summary>
    ''' Reads the first sheet into a DataTable with ExcelDataReader, using row 1 as the column names
    ''' and keeping cell types untyped. FileShare.ReadWrite lets it open a workbook that another
    ''' program still has open for writing. Exceptions are not caught.
    ''' </summary>
    Public Function ReadFirstSheetAsDataTable(path As String) As DataTable
        Using stream = IO.File.Open(path, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite)
            Using reader = ExcelReaderFactory.CreateReader(stream)
                ' We want a DataTable with headers → ExcelDataSetConfiguration
                ' Use actual .NET types where possible (helps dates/numbers): set True if you want strong typing
                ' Treat the first row as headers
                Dim conf = New ExcelDataSetConfiguration With {
                .UseColumnDataType = False,
                .ConfigureDataTable = Function(r) New ExcelDataTableConfiguration With {.UseHeaderRow = True}
            }

                Dim ds = reader.AsDataSet(conf)
                Return ds.Tables(0) ' First (active) sheet
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Overwrites the file with a header line of column names, then one line per row. Every value
    ''' goes through Escape with the same separator. DBNull becomes an empty field. Dates and
    ''' numbers use the current culture's ToString, and if that text contains the separator, Escape
    ''' quotes it.
    ''' </summary>
    Public Sub WriteDataTableToCsv(ByVal dt As DataTable, ByVal filePath As String, ByVal sep As Char)
        ' UTF-8 with BOM ensures Excel on Windows reads it well.
        Using sw As New StreamWriter(filePath, append:=False, encoding:=New UTF8Encoding(encoderShouldEmitUTF8Identifier:=True))
            ' Write header
            For i As Integer = 0 To dt.Columns.Count - 1
                If i > 0 Then sw.Write(sep)
                sw.Write(Escape(dt.Columns(i).ColumnName, sep))
            Next
            sw.WriteLine()

            ' Write rows
            For Each row As DataRow In dt.Rows
                For i As Integer = 0 To dt.Columns.Count - 1
                    If i > 0 Then sw.Write(sep)
                    ' The ?. operator guards against a Nothing item. A DBNull item still calls
                    ' ToString, which gives an empty string.
                    Dim value As String = If(row(i)?.ToString(), "")
                    sw.Write(Escape(value, sep))
                Next
                sw.WriteLine()
            Next
        End Using
    End Sub
    ''' <summary>
    ''' Quotes a field only when it contains a double quote, CR, LF or the separator, and doubles
    ''' any inner double quotes. With ';' as the separator, a;b"c becomes "a;b""c", while abc stays
    ''' as it is. Nothing becomes an empty field.
    ''' </summary>
    Private Function Escape(ByVal value As String, ByVal sep As Char) As String
        If value Is Nothing Then Return ""
        Dim needsQuotes As Boolean =
            value.Contains(""""c) OrElse
            value.Contains(vbCr) OrElse
            value.Contains(vbLf) OrElse
            value.Contains(sep)

        Dim escaped As String = value.Replace("""", """""")
        Return If(needsQuotes, $"""{escaped}""", escaped)
    End Function
    ''' <summary>
    ''' Returns True if a connection opens with the given string. Any failure, including a malformed
    ''' string or the connect timeout, gives False. Using closes the connection at once, so this
    ''' only tests reachability and login.
    ''' </summary>
    Public Function CheckSQLConnection(ByVal connectionString As String) As Boolean
        Try
            Using conn As New SqlConnection(connectionString)
                conn.Open()
                Return True
            End Using
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Appends the line to LoadNewDataForm's Logging rich text box, then selects only the new text,
    ''' from the old end for the line's length, and colors it. The trailing newline stays uncolored.
    ''' The method uses the form's default instance directly, so it must run on the UI thread.
    ''' </summary>
    Public Sub UpdateScreenLog(line As String, color As Color)
        Dim Pointer As Integer = LoadNewDataForm.Logging.TextLength
        LoadNewDataForm.Logging.AppendText(line & Environment.NewLine)
        LoadNewDataForm.Logging.Select(Pointer, line.Length)
        LoadNewDataForm.Logging.SelectionColor = color
        ' Moving the caret to the end clears the selection and lets ScrollToCaret bring the newest
        ' line into view.
        LoadNewDataForm.Logging.SelectionStart = LoadNewDataForm.Logging.TextLength
        LoadNewDataForm.Logging.ScrollToCaret()
    End Sub
    ''' <summary>
    ''' Runs the caller's SQL text unchanged and collects one named column from every row as text,
    ''' with all square brackets removed from the values themselves. It returns the list and Nothing
    ''' on success. On failure it returns the Greek error text, and the list holds any rows read
    ''' before the error. ColumnField must match the result column's name.
    ''' </summary>
    Public Function GetTableFieldFromSqlToListOfString(ByVal connectionString As String, ByVal sqlCommand As String, ByVal ColumnField As String) As Tuple(Of List(Of String), String)
        Dim dataList As New List(Of String)
        Dim errorMessage As String = Nothing
        ' Treat the entire 'ComboBoxSQLText' as the SQL. 
        ' (E.g. "SELECT DISTINCT [Σειρά] FROM [Allrev] WHERE [FROM] < 2019 ORDER BY [Σειρά]")
        Dim sqlQuery As String = sqlCommand
        Try
            Using connection As New SqlConnection(connectionString)
                connection.Open()
                Using command As New SqlCommand(sqlQuery, connection)
                    Using reader As SqlDataReader = command.ExecuteReader()
                        While reader.Read()
                            ' Read the requested column by name and strip any square brackets:
                            ' e.g. "SELECT DISTINCT [Σειρά] FROM..." → the column name is Σειρά
                            dataList.Add(reader(ColumnField).ToString().Replace("[", "").Replace("]", ""))
                        End While
                    End Using
                End Using
            End Using
        Catch ex As Exception
            errorMessage = "Αδυναμία Εξόρυξη Δεδομένων με την εντολή " & sqlCommand & " λόγω λάθους : " & ex.Message
        End Try
        Return Tuple.Create(dataList, errorMessage)
    End Function
    ''' <summary>
    ''' Collects each distinct DailyTax registration date, cut to midnight, so values that differ
    ''' only in time collapse into one entry. NULLs are skipped. Any error returns Nothing rather
    ''' than an empty set, so callers must check before calling Contains. The ORDER BY has no effect
    ''' on a HashSet, which keeps no order.
    ''' </summary>
    Public Function LoadUniqueDatesIntoSet() As HashSet(Of DateTime)
        Dim datesSet As New HashSet(Of DateTime)
        ' e.g. "SELECT DISTINCT [Ημερομηνία Ταξινόμησης] FROM [DailyTax]"
        Dim sqlQuery As String =
        "SELECT DISTINCT [Ημερομηνία Ταξινόμησης] " &
        "FROM [DailyTax] " &
        "ORDER BY [Ημερομηνία Ταξινόμησης]"

        Try
            Using connection As New SqlConnection(My.Settings.VehicleStatsConnectionString)
                Using command As New SqlCommand(sqlQuery, connection)
                    connection.Open()
                    Using reader As SqlDataReader = command.ExecuteReader()
                        While reader.Read()
                            If Not reader.IsDBNull(0) Then
                                Dim dbValue As DateTime = Convert.ToDateTime(reader(0))
                                ' Force .Date => drop the time portion so it’s purely midnight
                                Dim dateOnly As DateTime = dbValue.Date
                                ' Add to our HashSet
                                datesSet.Add(dateOnly)
                            End If
                        End While
                    End Using
                End Using
            End Using
        Catch ex As Exception

            datesSet = Nothing
        End Try
        Return datesSet
    End Function
    ''' <summary>
    ''' An error here returns an empty dictionary, unlike LoadUniqueDatesIntoSet. A database failure
    ''' therefore looks like "no vacations" to callers such as GetWorkingDaysForMonthAndYear.
    ''' </summary>
    Public Function LoadVacationNotes() As Dictionary(Of Date, String)
        ' Returns a dictionary of EXACT vacation Dates, storing the Notes as the value.
        Dim vacationNotes As New Dictionary(Of Date, String)

        ' SQL returning [VacationDate] + [Notes]
        ' “WHERE [Active]=1” skips inactive entries.
        Dim sql As String =
        "SELECT [VacationDate], [Notes] " &
        "FROM [VacationTable] " &
        "WHERE [Active]=1 " &
        "ORDER BY VacationDate DESC"

        Try
            Using conn As New SqlConnection(My.Settings.VehicleStatsConnectionString)
                Using cmd As New SqlCommand(sql, conn)
                    conn.Open()
                    Using reader As SqlDataReader = cmd.ExecuteReader()
                        While reader.Read()
                            If Not reader.IsDBNull(0) Then
                                ' Convert to DateTime (date + time), then take .Date to strip off time
                                Dim dateOnly As Date = Convert.ToDateTime(reader(0)).Date
                                Dim note As String = ""
                                If Not reader.IsDBNull(1) Then
                                    ' GetString requires Notes to be a text column; any other type
                                    ' throws and empties the whole result.
                                    note = reader.GetString(1).Trim()
                                End If


                                'Dictionary of EXACT vacation Dates → Notes, if multiple notes exist for the same date, they’re joined by with a separator ( | )
                                If vacationNotes.ContainsKey(dateOnly) AndAlso note <> "" Then
                                    If vacationNotes(dateOnly).Length > 0 Then
                                        vacationNotes(dateOnly) &= " | "
                                    End If
                                    vacationNotes(dateOnly) &= note
                                ElseIf Not vacationNotes.ContainsKey(dateOnly) Then
                                    vacationNotes(dateOnly) = note
                                End If

                            End If
                        End While
                    End Using
                End Using
            End Using
        Catch ex As Exception
            vacationNotes = New Dictionary(Of Date, String)
        End Try

        ' Return the dictionary containing each vacation date as a Key with notes combined
        Return vacationNotes
    End Function
    ''' <summary>
    ''' Keys run 1, 2, 3 and so on in date order, so key n is the nth working day of the month. For
    ''' a month whose 1st is a Saturday, key 1 is Monday the 3rd, unless that date is in
    ''' VacationTable. An invalid year or month makes the Date constructor throw, which returns an
    ''' empty dictionary, the same as a month with no working days. Each call reads VacationTable
    ''' again through LoadVacationNotes.
    ''' </summary>
    Public Function GetWorkingDaysForMonthAndYear(ByVal inputYear As Integer, ByVal inputMonth As Integer) As Dictionary(Of Integer, DateTime)
        ' ----------------------------------------------------------------
        ' Returns a Dictionary(incremental key, DateTime) of all "working days"
        ' from the 1st to the end of the month in 'inputYear' / 'inputMonth'.
        ' Excludes:
        '   - Saturdays and Sundays
        '   - Dates in the Vacation Notes dictionary
        ' ----------------------------------------------------------------
        Dim workingDaysDict As New Dictionary(Of Integer, DateTime)

        Try
            ' 1) Build start & end for the given month
            Dim startDate As New Date(inputYear, inputMonth, 1)
            ' The 1st of the next month minus one day gives the month's last day, e.g. the 28th or
            ' 29th for February depending on the year.
            Dim endDate As Date = startDate.AddMonths(1).AddDays(-1)

            ' 2) Load the set of vacation-notes (exact dates)
            Dim vacationNotes As Dictionary(Of Date, String) = LoadVacationNotes()

            ' 3) Loop day by day
            Dim keyNumber As Integer = 1
            Dim d As Date = startDate
            While d <= endDate
                Dim isWeekend As Boolean = (d.DayOfWeek = DayOfWeek.Saturday OrElse
                                        d.DayOfWeek = DayOfWeek.Sunday)
                ' LoadVacationNotes stores keys at midnight, so the lookup uses d.Date; d itself
                ' is already at midnight, since it starts on the 1st.
                Dim isVacation As Boolean = vacationNotes.ContainsKey(d.Date)
                If Not isWeekend AndAlso Not isVacation Then
                    'If it’s neither a weekend nor a vacation, then add “d” (the actual DateTime) to the dictionary with a new incremental key
                    workingDaysDict.Add(keyNumber, d.Date)
                    keyNumber += 1
                End If

                d = d.AddDays(1)
            End While

        Catch ex As Exception
            ' Fallback: If something fails, return empty here.
            Return New Dictionary(Of Integer, DateTime)
        End Try

        Return workingDaysDict
    End Function
    ''' <summary>
    ''' Runs the UpdateSpecificDailyTaxFromAllRevSP procedure and reads ROWSUPDATED from the first
    ''' row of its first result set. Any failure returns 0, including a result with no rows or
    ''' without that column, so 0 means either nothing changed or an error occurred.
    ''' </summary>
    Public Function UpdateSpecificDailyTaxFromAllRevSP(ByVal ImportedFromFile As String,
                                                                      ByVal ImerominiaTaksinomisis As Date?,
                                                                      ByVal updatedFromAllRevCode As Integer) As Integer
        Dim RowsUpdated As Integer = 0
        Dim Ds As New DataSet, Sqlcommande As SqlCommand
        Dim SQLC As New SQLConnectionClass
        Dim SqlCreateDBAdapter As New SqlClient.SqlDataAdapter
        Dim SqlCreateDBSQLString As String
        Try
            SQLC.OpenConnection(My.Settings.VehicleStatsConnectionString)
            SqlCreateDBSQLString = "UpdateSpecificDailyTaxFromAllRevSP"

            Sqlcommande = New SqlClient.SqlCommand(SqlCreateDBSQLString, SQLC.SqlConnection)
            With Sqlcommande.Parameters
                .AddWithValue("@ImportedFromFile", ImportedFromFile)
                .AddWithValue("@ImerominiaTaksinomisis", ImerominiaTaksinomisis)
                .AddWithValue("@updatedFromAllRevCode", updatedFromAllRevCode)
            End With

            ' CommandTimeout is in seconds; this value allows very long updates.
            Sqlcommande.CommandTimeout = 99999999
            Sqlcommande.CommandType = CommandType.StoredProcedure

            SqlCreateDBAdapter.SelectCommand = Sqlcommande
            SqlCreateDBAdapter.Fill(Ds)
            If Ds IsNot Nothing Then
                RowsUpdated = CInt(Ds.Tables(0).Rows(0).Item("ROWSUPDATED"))
            End If
            SQLC.CloseConnection()
        Catch ex As Exception
            SQLC.CloseConnection()
            Return 0
        End Try
        Return RowsUpdated
    End Function
    ''' <summary>
    ''' ExecuteSPToDataTable catches its own errors, so a procedure failure arrives here as Nothing,
    ''' with the message in the module-level ExecutionError, instead of reaching this Catch.
    ''' </summary>
    Public Function GetUniqueImportedFromColumns(ByVal KwdikosOximatos As String, ByVal ColumnName As String) As DataTable
        Dim retval As New DataTable
        Try
            retval = ExecuteSPToDataTable(ExecutionError, "GetDistictFieldsFromAllRevBasedOnTypeSP", "InputType", KwdikosOximatos, "InputField", ColumnName)
        Catch ex As Exception
            retval = Nothing
        End Try
        Return retval
    End Function
    ''' <summary>
    ''' The query keeps only rows whose flag is 1, so every stored value is True and the dictionary
    ''' works as a set: a fuel code missing from it cannot be altered. When trimmed codes repeat,
    ''' the first row wins. Any error returns Nothing instead of an empty dictionary.
    ''' </summary>
    Public Function FuelCodesCanUserAlterTheCode() As Dictionary(Of String, Boolean)
        Dim CanFuelAlteredData As New Dictionary(Of String, Boolean)

        Dim sqlQuery As String = "SELECT [FuelCode], [CanUserAlterTheCode] " &
                             "FROM [FuelCodes] WHERE [CanUserAlterTheCode] = 1"

        Try
            Using connection As New SqlClient.SqlConnection(My.Settings.VehicleStatsConnectionString)
                Using command As New SqlClient.SqlCommand(sqlQuery, connection)
                    connection.Open()

                    Using reader As SqlClient.SqlDataReader = command.ExecuteReader()
                        While reader.Read()
                            Dim fuelCode As String = reader("FuelCode").ToString().Trim()
                            Dim canAlterFuelCode As Object = reader("CanUserAlterTheCode")

                            If Not CanFuelAlteredData.ContainsKey(fuelCode) Then
                                CanFuelAlteredData.Add(fuelCode, CBool(canAlterFuelCode))
                            End If
                        End While
                    End Using
                End Using
            End Using
        Catch ex As Exception
            CanFuelAlteredData = Nothing
        End Try

        Return CanFuelAlteredData
    End Function

    ''' <summary>
    ''' Same pattern as FuelCodesCanUserAlterTheCode. Only fuel codes whose IsRelatedToKWat flag is
    ''' 1 are loaded, all with the value True, so ContainsKey is the real test. Errors give Nothing.
    ''' </summary>
    Public Function IsRelatedToKWatFuelCodeFunc() As Dictionary(Of String, Boolean)
        Dim IsRelatedToKWat As New Dictionary(Of String, Boolean)

        Dim sqlQuery As String = "SELECT [FuelCode], [IsRelatedToKWat] " &
                             "FROM [FuelCodes] WHERE [IsRelatedToKWat] = 1"

        Try
            Using connection As New SqlClient.SqlConnection(My.Settings.VehicleStatsConnectionString)
                Using command As New SqlClient.SqlCommand(sqlQuery, connection)
                    connection.Open()

                    Using reader As SqlClient.SqlDataReader = command.ExecuteReader()
                        While reader.Read()
                            Dim fuelCode As String = reader("FuelCode").ToString().Trim()
                            Dim IsRelatedToKWatres As Object = reader("IsRelatedToKWat")

                            If Not IsRelatedToKWat.ContainsKey(fuelCode) Then
                                IsRelatedToKWat.Add(fuelCode, CBool(IsRelatedToKWatres))
                            End If
                        End While
                    End Using
                End Using
            End Using
        Catch ex As Exception
            IsRelatedToKWat = Nothing
        End Try

        Return IsRelatedToKWat
    End Function
    ''' <summary>
    ''' Same pattern for car codes. Only codes that users may alter are loaded, each as True.
    ''' Duplicate trimmed codes keep the first row, and errors give Nothing.
    ''' </summary>
    Public Function CarTypesCodesCanUserAlterTheCode() As Dictionary(Of String, Boolean)
        Dim CarTypestoAlterData As New Dictionary(Of String, Boolean)

        Dim sqlQuery As String = "SELECT [CarCode],CanUserAlterTheCode FROM [CarCodes] where [CanUserAlterTheCode]=1"

        Try
            Using connection As New SqlClient.SqlConnection(My.Settings.VehicleStatsConnectionString)
                Using command As New SqlClient.SqlCommand(sqlQuery, connection)
                    connection.Open()

                    Using reader As SqlClient.SqlDataReader = command.ExecuteReader()
                        While reader.Read()
                            Dim CarCode As String = reader("CarCode").ToString().Trim()
                            Dim CanAlterCarCode As Object = reader("CanUserAlterTheCode")

                            If Not CarTypestoAlterData.ContainsKey(CarCode) Then
                                CarTypestoAlterData.Add(CarCode, CBool(CanAlterCarCode))
                            End If

                        End While
                    End Using
                End Using
            End Using
        Catch ex As Exception
            CarTypestoAlterData = Nothing
        End Try

        Return CarTypestoAlterData
    End Function


    ''' <summary>
    ''' A vacation note takes precedence over the weekend label, so a holiday on a Saturday returns
    ''' its note. A listed holiday with an empty note returns an empty string, the same as an
    ''' ordinary weekday. A Nothing dictionary is allowed, in which case only the weekend test
    ''' applies.
    ''' </summary>
    Public Function GetVacationOrWeekendNote(ByVal inputDate As Date,
                                         ByVal vacationNotes As Dictionary(Of Date, String)) As String
        Dim justDate As Date = inputDate.Date

        ' 1) Exact match in the dictionary of vacation notes?
        If vacationNotes IsNot Nothing AndAlso vacationNotes.ContainsKey(justDate) Then
            Return vacationNotes(justDate)
        End If

        ' 2) Otherwise, check if the date is Saturday or Sunday
        If justDate.DayOfWeek = DayOfWeek.Saturday OrElse
       justDate.DayOfWeek = DayOfWeek.Sunday Then

            Return "Weekend"
        End If

        ' 3) Not a weekend, no exact match → return empty
        Return String.Empty
    End Function
    ''' <summary>
    ''' Fills a table from arbitrary SQL text, taking only the first result set. On error it returns
    ''' Nothing and sets ErrorMessage; on success ErrorMessage is left as the caller passed it, so
    ''' check the table rather than the message.
    ''' </summary>
    Public Function GetDataTableBySendingACommand(ByVal sqlQuery As String, ByRef ErrorMessage As String) As DataTable
        Dim table As New DataTable
        Dim connStr As String
        connStr = My.Settings.VehicleStatsConnectionString
        Try
            ' 1) Open the sql connection
            Using connection As New SqlClient.SqlConnection(connStr)
                ' 2) Create a sql adapter
                '    the adapter will properly handle opening/closing
                '    and will read all rows into our DataTable .
                Using adapter As New SqlClient.SqlDataAdapter(sqlQuery, connection)
                    adapter.Fill(table)
                End Using
            End Using

        Catch ex As Exception
            ErrorMessage = ex.Message
            table = Nothing
        End Try
        Return table
    End Function
    ''' <summary>
    ''' Both paths must be absolute, or the Uri constructors throw. The trailing separator matters:
    ''' without it, MakeRelativeUri treats the last folder as a file. For example, base C:\a\b and
    ''' file C:\a\b\c.txt would give b\c.txt instead of c.txt.
    ''' </summary>
    Public Function GetRelativePath(ByVal basePath As String, ByVal fullPath As String) As String
        ' Append trailing separator if missing
        If Not basePath.EndsWith(Path.DirectorySeparatorChar) Then
            basePath &= Path.DirectorySeparatorChar
        End If

        Dim baseUri As New Uri(basePath)
        Dim fullUri As New Uri(fullPath)

        ' Create relative Uri
        Dim relativeUri As Uri = baseUri.MakeRelativeUri(fullUri)

        ' Decode percent‐encoded characters and convert forward slashes to backslashes
        Dim relativePath As String = Uri.UnescapeDataString(relativeUri.ToString())
        ' MakeRelativeUri returns URI-style forward slashes and percent-escapes, such as %20 for a
        ' space. Both are converted back to file-system form here.
        Return relativePath.Replace("/", Path.DirectorySeparatorChar)
    End Function

    ''' <summary>
    ''' Returns True if the connection string clearly targets Azure SQL (or an
    ''' Azure-compatible managed instance). Detection is purely string-based.
    ''' </summary>
    Public Function IsAzureSql(ByVal connStr As String) As Boolean
        ' Lower-casing makes every test below case-insensitive. A Nothing connection string throws
        ' here.
        connStr = connStr.ToLowerInvariant()
        ' Common host marker for Azure SQL
        If connStr.Contains(".database.windows.net") OrElse connStr.Contains("azure") Then
            Return True
        End If

        ' Also catch the “tcp:” style that includes the FQDN explicitly
        If connStr.Contains("tcp:") Then
            ' Any "tcp:" prefix counts, whatever server follows it, so "Server=tcp:localhost" also
            ' returns True.
            Return True
        End If

        Return False
    End Function


    ''' <summary>
    ''' Counts the active VacationTable dates for next year and, if there are too few, warns the
    ''' user and offers to open VacationsForm modally. The check runs only late in the year.
    ''' Database errors are shown in a message box instead of being thrown.
    ''' </summary>
    Public Sub CheckNextYearVacationData()
        Dim tableMSGText As String = String.Empty
        Dim resultMSG As MsgBoxResult
        Dim YearToUpdate As Integer
        Dim HolidayCount As Integer

        ' Only run this check if TODAY is after Dec 10th
        Dim now As Date = Date.Now
        ' The limit is midnight at the start of 10 December, so any later moment on the 10th
        ' already passes the test, and the check runs from then until the end of the year.
        Dim limit As New Date(now.Year, 12, 10)
        If now <= limit Then Return

        YearToUpdate = now.Year + 1

        Dim sql As String =
        " SELECT COUNT(*) FROM [VacationTable] " &
        "WHERE [Active] = 1 " &
        "AND YEAR([VacationDate]) = @NextYear"

        Try
            Using conn As New SqlConnection(My.Settings.VehicleStatsConnectionString)
                Using cmd As New SqlCommand(sql, conn)
                    cmd.Parameters.Add("@NextYear", SqlDbType.Int).Value = YearToUpdate

                    conn.Open()
                    ' COUNT(*) always returns one row, so ExecuteScalar gives a number, even when
                    ' it is 0.
                    HolidayCount = Convert.ToInt32(cmd.ExecuteScalar())

                    ' check for Christmas, New Year, Orthodox Easter , Epiphany
                    If HolidayCount = 0 Or HolidayCount < 5 Then
                        ' No vacations for next year => prompt user
                        tableMSGText =
                        "Δεν υπάρχουν καταχωρημένες αργίες για το έτος " & YearToUpdate.ToString() & "." & vbCrLf & vbCrLf &
                        "Παρακαλώ προχωρήστε σε εισαγωγή των νέων δεδομένων αργιών."

                        resultMSG = MsgBox(
                        tableMSGText,
                        MsgBoxStyle.OkCancel + MsgBoxStyle.Critical,
                        "Έλεγχος αργιών επόμενου έτους")

                        If resultMSG = vbOK Then
                            ' Show the vacationsForm if the user wants
                            VacationsForm.ShowDialog()
                        End If
                    End If
                End Using
            End Using
        Catch ex As Exception
            MessageBox.Show(
            "Προέκυψε σφάλμα κατά τον έλεγχο των αργιών του επόμενου έτους." & vbCrLf &
            ex.Message,
            "Σφάλμα ελέγχου",
            MessageBoxButtons.OK,
            MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Updates Make/Model/Range of the DailyTax records through the stored procedure.
    ''' </summary>
    ''' <param name="connStr"> Connection string </param>
    ''' <param name="v"> VehicleInfo object containing Make/Model/Range </param>
    ''' <param name="NewID"> NEW ID that needs to be updated eg in dailytax </param>
    ''' <param name="UpdatedFromAllRevCode"> AllRev Code Used to update with as a reference point</param>
    ''' <returns>Returns row count for each record that was updated</returns>

    Public Function UpdateDailyTaxMakeModelRangeByIDFromAllRevSP(ByVal connStr As String,
                                                             ByVal v As VehicleInfoFromTaxToAllRevClass,
                                                             ByVal NewID As Integer, ByVal UpdatedFromAllRevCode As Integer, Optional ByVal tx As SqlTransaction = Nothing) As Integer
        Dim rowsUpdated As Integer

        ' Within a caller's transaction the update runs on its connection, and is rolled back with it.
        Using conn As New SqlConnection(connStr)
            ' Without a transaction, the command uses the local conn, which is opened below and
            ' closed by Using. With a transaction, it runs on tx.Connection, which must already be
            ' open, and the local conn is never opened. Exceptions are not caught, so a caller
            ' holding tx decides whether to roll back.
            Using cmd As New SqlCommand("dbo.UpdateDailyTaxMakeModelRangeByIDFromAllRevSP", If(tx Is Nothing, conn, tx.Connection), tx)
                cmd.CommandType = CommandType.StoredProcedure

                'INPUT PARAMETERS
                cmd.Parameters.AddWithValue("@MAKE", If(String.IsNullOrWhiteSpace(v.Make), CType(DBNull.Value, Object), v.Make))
                cmd.Parameters.AddWithValue("@MODEL", If(String.IsNullOrWhiteSpace(v.Model), CType(DBNull.Value, Object), v.Model))
                cmd.Parameters.AddWithValue("@RANGE", If(String.IsNullOrWhiteSpace(v.Range), CType(DBNull.Value, Object), v.Range))
                cmd.Parameters.AddWithValue("@IDFromAllRev", NewID)
                cmd.Parameters.AddWithValue("@UpdatedFromAllRevCode", UpdatedFromAllRevCode)

                If tx Is Nothing Then conn.Open()

                ' We read a single integer from the proc's SELECT CAST(@RowsUpdated AS INT)
                Dim result = cmd.ExecuteScalar()
                ' If the procedure returns no row or a NULL count, the result is 0.
                If result Is Nothing OrElse result Is DBNull.Value Then
                    rowsUpdated = 0
                Else
                    rowsUpdated = Convert.ToInt32(result)
                End If
            End Using
        End Using

        Return rowsUpdated
    End Function
    ''' <summary>
    ''' Copies only visible columns, in Columns collection order, to a new ClosedXML sheet. It
    ''' writes every value as text and carries over each cell's inherited background and font
    ''' colors. Returns False after an error box on any failure, e.g. when the target file is open
    ''' in another program.
    ''' </summary>
    Public Function ExportDataGridViewToExcel(ByVal dgv As DataGridView, ByVal filePath As String, ByVal ExcelFormating As Boolean, Optional ByVal pb As ToolStripProgressBar = Nothing, Optional ByVal DisplayInfoMessage As Boolean = False) As Boolean
        Dim RetVal As Boolean = True
        Dim TotalRows As Integer = 0
        Try
            Using wb As New XLWorkbook()  ' Creates a new workbook
                ' "Export_" plus the 15-character timestamp gives a 22-character sheet name,
                ' within Excel's 31-character limit.
                Dim ws As IXLWorksheet = wb.Worksheets.Add("Export_" & DateTime.Now.ToString("yyyyMMdd_HHmmss"))

                Dim excelRow As Integer = 1
                Dim excelColumn As Integer = 1

                ' 1) Write column headers (only visible columns)
                For Each column As DataGridViewColumn In dgv.Columns
                    If column.Visible Then
                        ws.Cell(excelRow, excelColumn).Value = column.HeaderText
                        ws.Cell(excelRow, excelColumn).Style.Font.Bold = True
                        excelColumn += 1
                    End If
                Next
                excelRow += 1

                ' 2) Count total rows for progress bar
                For Each row As DataGridViewRow In dgv.Rows
                    TotalRows += 1
                Next
                If pb IsNot Nothing Then
                    pb.Maximum = TotalRows
                    pb.Value = 0
                End If

                ' 3) Write data rows & cell colors
                For Each row As DataGridViewRow In dgv.Rows
                    If Not row.IsNewRow Then
                        excelColumn = 1
                        If pb IsNot Nothing Then
                            If pb.Value < pb.Maximum Then
                                pb.Value += 1
                                ' DoEvents lets the bar repaint during the loop, but it also
                                ' processes other UI input, so the grid could change mid-export.
                                Application.DoEvents()
                            End If
                        End If
                        ' For each *visible* column, copy the cell’s .Value and .Style:
                        For Each col As DataGridViewColumn In dgv.Columns
                            If col.Visible Then
                                Dim gridCell As DataGridViewCell = row.Cells(col.Index)
                                Dim excelCell = ws.Cell(excelRow, excelColumn)

                                ' a) Write the cell value as text
                                If gridCell.Value IsNot Nothing Then
                                    ' ToString stores numbers and dates as text cells, so Excel
                                    ' will not sort or sum them as numbers.
                                    excelCell.Value = gridCell.Value.ToString()
                                Else
                                    excelCell.Value = ""  ' Or String.Empty
                                End If

                                ' b) Copy over the background color (note: yes there is a background specified in dgv , since the add row takes the
                                ' style from the grid and implemnts it
                                Dim backColor As Color = gridCell.InheritedStyle.BackColor
                                Dim foreColor As Color = gridCell.InheritedStyle.ForeColor

                                ' Only set if it is something other than transparent/empty
                                If backColor <> Color.Empty AndAlso backColor <> SystemColors.Window Then
                                    excelCell.Style.Fill.BackgroundColor = XLColor.FromColor(backColor)
                                End If

                                ' Any non-empty font color is copied, including the default, so
                                ' every cell ends up with an explicit font color.
                                If foreColor <> Color.Empty Then
                                    excelCell.Style.Font.FontColor = XLColor.FromColor(foreColor)
                                End If

                                excelColumn += 1
                            End If
                        Next
                        excelRow += 1
                    End If
                Next

                If ExcelFormating Then
                    'Format Sheet
                    ' Autofit all columns
                    ws.Columns().AdjustToContents()

                    ' Add Legend
                    Dim legendStartRow As Integer = excelRow + 5

                    ws.Cell(legendStartRow, 1).Value = "Υπόμνημα"
                    ws.Cell(legendStartRow, 1).Style.Font.Bold = True

                    'Color Legend
                    ws.Cell(legendStartRow + 1, 1).Style.Fill.BackgroundColor = XLColor.Azure
                    ws.Cell(legendStartRow + 1, 1).Style.Border.OutsideBorder = XLBorderStyleValues.Thin
                    ws.Cell(legendStartRow + 1, 2).Value = "Εγγραφές που δεν έγινε καμία μεταβολή."

                    ws.Cell(legendStartRow + 2, 1).Style.Fill.BackgroundColor = XLColor.Yellow
                    ws.Cell(legendStartRow + 2, 1).Style.Border.OutsideBorder = XLBorderStyleValues.Thin
                    ws.Cell(legendStartRow + 2, 2).Value = "Εγγραφές που είτε από τον χρήστη είτε αυτόματα έγιναν αλλαγές."

                    ws.Cell(legendStartRow + 3, 1).Style.Fill.BackgroundColor = XLColor.Green
                    ws.Cell(legendStartRow + 3, 1).Style.Border.OutsideBorder = XLBorderStyleValues.Thin
                    ws.Cell(legendStartRow + 3, 2).Value = "Εγγραφές που η αρχική εγγραφή είναι διαφορετική από την τελική."

                    'Measure A columnd and Expand subsequently Column B
                    If ws.Column(1).Width < 12 Then
                        ws.Column(1).Width = 12
                    End If
                    ws.Column(2).AdjustToContents()
                End If

                ' 4) Save the workbook
                wb.SaveAs(filePath)
                ' Resetting the bar after saving leaves it empty for the next operation.
                If pb IsNot Nothing Then pb.Value = 0
            End Using

            If DisplayInfoMessage = True Then
                MessageBox.Show(
                "Η εξαγωγή ολοκληρώθηκε επιτυχώς." & vbCrLf &
                "Αρχείο παράχθηκε στο : " & vbCrLf &
                filePath,
                "Εξαγωγή σε Excel",
                MessageBoxButtons.OK,
                MessageBoxIcon.Information
            )
            End If

        Catch ex As Exception
            MessageBox.Show(
            "Η εξαγωγή απέτυχε:" & Environment.NewLine & ex.Message,
            "Σφάλμα εξαγωγής",
            MessageBoxButtons.OK,
            MessageBoxIcon.Error
        )
            RetVal = False
        End Try
        Return RetVal
    End Function
    ''' <summary>
    ''' Opens a written file or folder with the program the system has for it; where there is none, the file stays written.
    ''' </summary>
    Public Sub OpenWithShell(Target As String)
        Try
            ' UseShellExecute = True makes Process.Start open Target through its file association
            ' instead of running it as a program; on .NET Core and later it defaults to False. Any
            ' failure is swallowed.
            Process.Start(New ProcessStartInfo(Target) With {.UseShellExecute = True})
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Returns the trimmed response body from the PublicIpUrl setting. A 5-second timeout, a
    ''' network error or an HTTP error status each give an empty string, the same as PublicIp's
    ''' starting value.
    ''' </summary>
    Public Async Function GetPublicIpAsync() As Task(Of String)
        Try
            Using client As New HttpClient()
                client.Timeout = TimeSpan.FromSeconds(5)
                Dim ip As String = Await client.GetStringAsync(My.Settings.PublicIpUrl)
                Return ip.Trim()
            End Using
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function
#End Region
End Module
