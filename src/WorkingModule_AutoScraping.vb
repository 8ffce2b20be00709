' Supplies WorkingModule's data-access and utility helpers. A ministry import runs from
' LoadNewVehiclesFromCSV, which fills a table shaped by CreateNewVehiclesDT, to
' SqlBulkCopyDataToSQL, which writes it to SQL Server by column position. Lookup loaders turn
' reference tables into dictionaries keyed by trimmed codes, and generic helpers run a query or
' stored procedure into a DataTable. Database calls use My.Settings.VehicleStatsConnectionString
' unless a connection string is passed in. Most helpers catch errors and signal failure with
' Nothing, False, -1 or an empty string, some appending text to the shared ErrorModuleLog or
' ExecutionError; the dictionary loaders without a Try let exceptions reach the caller.
Imports System.IO
Imports System.Net.Http
Imports ExcelDataReader

Partial Public Module WorkingModule


    ''' <summary>
    ''' Returns each column's MaxLength as ADO.NET reports it for tableName, read from the schema
    ''' only. For example, an nvarchar(50) column gives 50, while non-text columns keep the
    ''' DataColumn default of -1. tableName goes straight into the SQL text, so it must be a valid
    ''' table reference with brackets where needed. There is no Try, so connection or schema errors
    ''' reach the caller.
    ''' </summary>
    Public Function GetColumnMaxLengths(tableName As String) As Dictionary(Of String, Integer)
        Dim columnMaxLengths As New Dictionary(Of String, Integer)

        Using connection As New SqlClient.SqlConnection(My.Settings.VehicleStatsConnectionString)
            connection.Open()
            ' WHERE 1=0 matches no rows, so the server returns only result-set metadata and no
            ' data is transferred.
            Dim query As String = $"SELECT * FROM {tableName} WHERE 1=0"
            Using adapter As New SqlClient.SqlDataAdapter(query, connection)
                Dim dt As New DataTable()
                ' With SchemaType.Source, FillSchema keeps the server's column names and sets
                ' MaxLength on character columns.
                adapter.FillSchema(dt, SchemaType.Source)

                For Each column As DataColumn In dt.Columns
                    ' Assigning through the indexer rather than calling Add means a repeated
                    ' column name overwrites instead of throwing.
                    columnMaxLengths(column.ColumnName) = column.MaxLength
                Next
            End Using
        End Using

        Return columnMaxLengths
    End Function

    ''' <summary>
    ''' Any exception yields False, whether from name resolution, the timeout or an HTTP error
    ''' status that makes GetResponse throw. Only a response that actually arrives yields True.
    ''' </summary>
    Public Function IsInternetActive() As Boolean
        ' Checks for Internet Connectivity and returns True/False depends on the attempt

        Try
            Dim request As System.Net.WebRequest = System.Net.WebRequest.Create("http://www.google.com")
            ' The timeout is in milliseconds, so the caller blocks for about 1.5 seconds at most
            ' before the probe counts as failed.
            request.Timeout = 1500
            Dim response As System.Net.WebResponse = request.GetResponse()

            ' Closing the response releases the underlying connection; without it, repeated probes
            ' can use up the per-host connection limit.
            response.Close()
            Return True
        Catch
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Builds the empty in-memory shape of a vehicle-registration row: ministry fields first, then
    ''' bookkeeping fields, then the Original copies and UniqueID. Every column is String except the
    ''' registration, deactivation and update dates (Date), the registration count, update code and
    ''' UniqueID (Integer), and Deactivated (Boolean).
    ''' </summary>
    Public Function CreateNewVehiclesDT() As DataTable
        ' This is the order of the incoming file
        'Κωδικός Περιοχής, 
        'Κωδικός Οχήματος, 
        'Κωδικός Εργοστασίου, 
        'Κωδικός Τύπου, 
        'Make, 
        'Model, 
        'Απόσταση αξόνων 1-2, 
        'Κυλινδρισμός, 
        'Μεικτό Βάρος, 
        'Αριθμός Επιβατών, 
        'Κωδικός Καυσίμου, 
        'Εκπομπές CO2, 
        'V9 Περιβαλλοντική Οδηγία,
        '
        'Κωδικός Εταιρείας, 
        'Πόρτες, 
        'Ημερομηνία Ταξινόμησης, 
        'Πλήθος Ταξινομήσεων)


        Dim MyDT As New DataTable

        ' Column order matters. SqlBulkCopyDataToSQL sets no column mappings, so a table passed to
        ' it is matched to the destination by position, not by name.
        MyDT.Columns.Add("Κωδικός Περιοχής", GetType(String))
        MyDT.Columns.Add("Κωδικός Οχήματος", GetType(String))
        MyDT.Columns.Add("Κωδικός Εργοστασίου", GetType(String))
        MyDT.Columns.Add("Κωδικός Τύπου", GetType(String))
        MyDT.Columns.Add("Make", GetType(String))
        MyDT.Columns.Add("Model", GetType(String))
        ' LoadNewVehiclesFromCSV fills Range from source field 5, the same field as Model, so both
        ' columns start out equal.
        MyDT.Columns.Add("Range", GetType(String))
        MyDT.Columns.Add("Απόσταση αξόνων 1-2", GetType(String))
        MyDT.Columns.Add("Κυλινδρισμός", GetType(String))
        ' This column is typed String, yet the loader writes a parsed Integer into it; the row
        ' stores the number's text form.
        MyDT.Columns.Add("Μεικτό Βάρος", GetType(String))
        MyDT.Columns.Add("Αριθμός Επιβατών", GetType(String))
        MyDT.Columns.Add("Κωδικός Καυσίμου", GetType(String))
        MyDT.Columns.Add("Εκπομπές CO2", GetType(String))
        MyDT.Columns.Add("V9 Περιβαλλοντική Οδηγία", GetType(String))
        MyDT.Columns.Add("Κωδικός Εταιρείας", GetType(String))
        MyDT.Columns.Add("Πόρτες", GetType(String))
        ' The only Date column filled from the file; the loader parses it strictly as yyyyMMdd.
        MyDT.Columns.Add("Ημερομηνία Ταξινόμησης", GetType(Date))
        MyDT.Columns.Add("Πλήθος Ταξινομήσεων", GetType(Integer))

        ' These columns do not come from the source file. The loader sets ImportedFromFile to the
        ' upper-cased file name and Deactivated to False, and leaves DeactivatedAt and
        ' IDFromAllRev as DBNull.
        MyDT.Columns.Add("ImportedFromFile", GetType(String))
        MyDT.Columns.Add("Deactivated", GetType(Boolean))
        MyDT.Columns.Add("DeactivatedAt", GetType(Date))
        MyDT.Columns.Add("IDFromAllRev", GetType(String))

        ' Typed to receive an update code and update time; the loader leaves both DBNull.
        MyDT.Columns.Add("UpdatedFromAllRevCode", GetType(Integer))
        MyDT.Columns.Add("UpdatedFromAllRevDate", GetType(Date))

        'Here throught the code we will create a copy from the original values
        MyDT.Columns.Add("OriginalΚωδικόςΟχήματος", GetType(String))
        ' At load time the Original columns get the same raw values as their working counterparts.
        ' The working copies can then be edited while the source values stay available.
        MyDT.Columns.Add("OriginalMake", GetType(String))
        MyDT.Columns.Add("OriginalModel", GetType(String))
        MyDT.Columns.Add("OriginalRange", GetType(String))
        MyDT.Columns.Add("OriginalΚωδικόςΚαυσίμου", GetType(String))

        MyDT.Columns.Add("UniqueID", GetType(Integer))

        Return MyDT

    End Function

    ''' <summary>
    ''' Bulk-inserts every row of InputDataTable into DestinationNameTable over a fresh connection.
    ''' Returns True on success; on any failure it appends the exception message to ErrorModuleLog
    ''' and returns False, so callers check the Boolean rather than catching.
    ''' </summary>
    Public Function SqlBulkCopyDataToSQL(DestinationNameTable As String, ByVal InputDataTable As DataTable) As Boolean

        Dim ReturnVal As Boolean = True

        Try

            ' A new connection is opened for each call. Using disposes it even when WriteToServer
            ' throws, so no connection is left open when the Catch runs.
            Using ConnectToAzureSQLServer As New SqlClient.SqlConnection(My.Settings.VehicleStatsConnectionString)
                ConnectToAzureSQLServer.Open()

                ' With no ColumnMappings, SqlBulkCopy pairs source and destination columns by
                ' ordinal. InputDataTable's column order and types must therefore line up with the
                ' destination, for example the layout from CreateNewVehiclesDT.
                Using SqlBulkCopyInstance = New SqlClient.SqlBulkCopy(connection:=ConnectToAzureSQLServer)
                    SqlBulkCopyInstance.DestinationTableName = DestinationNameTable
                    SqlBulkCopyInstance.WriteToServer(InputDataTable)

                    SqlBulkCopyInstance.Close()
                End Using

                ConnectToAzureSQLServer.Close()
            End Using

        Catch ex As Exception
            ' ErrorModuleLog accumulates text across calls; this appends to it rather than
            ' replacing it, and adds no trailing newline.
            ErrorModuleLog += "Error Executing 'SqlBulkCopy' due to the following error : " & vbNewLine & ex.Message
            ReturnVal = False
        End Try

        Return ReturnVal

    End Function

    ''' <summary>
    ''' Reads a "$"-delimited ministry file into a table shaped by CreateNewVehiclesDT, keeping only
    ''' lines whose first field is all digits. Malformed lines, lines with too few fields and lines
    ''' whose date does not parse are dropped without a log entry. A non-numeric count or weight
    ''' becomes 0, with a Greek note appended to ErrorModuleLog. Returns Nothing if the file cannot
    ''' be opened or read; otherwise it returns the table, which may have no rows.
    ''' </summary>
    Public Function LoadNewVehiclesFromCSV(FilePath As String) As Data.DataTable


        Dim NewVehiclesDT As DataTable = CreateNewVehiclesDT()

        'TextFieldParser privides a better way to parse CSV we use it to load the available fields

        '        ΚΩΔΙΚΟΣ ΟΧΗΜΑΤΟΣ$Make Ελάχ.$Model Ελάχ$Range Ελάχ.$Απόσταση Αξόνων$ΚΥΛΙΝΔΡΙΣΜΟΣ$ΜΕΙΚΤΟ ΒΑΡΟΣ$ΑΡΙΘΜΟΣ ΘΕΣΕΩΝ$ΤΥΠΟΣ ΚΑΥΣΙΜΟΥ$ΕΚΠΟΜΠΕΣ CO2 g/km$V9 ΠΕΡΙΒΑΛΛΟΝΤΙΚΗ ΟΔΗΓΙΑ
        '        000RU3*00439$ABARTH$595 1.4 T JET$595 C$2500$1368$935$4$ΒΕΝΖΙΝΗ$119$EURO6
        '        001PA2*00532$ABARTH$695 1.4 SS$695$2300$1400$1000$4$ΒΕΝΖΙΝΗ$141$EURO6

        Dim LineNumber As Integer = 0
        Dim FieldsInLineCount As Integer = 0

        'CSV does not break the lines into words and also cannot for handle special characters like '$>ς' so we will be using the 'microsoft.visualbasic.fileio'. Then we can break it into words.

        ' From greek ministry data we have imported

        '0    Κωδικός περιοχής = 000-099 ,
        '1    Κωδικός οχήμοτος - MMsss*code
        '2    Κωδικός εργοστασίου -(MM) 2*3*code
        '3    Κωδικός τύπου π.χ. HB  - (sss*) 3*5*
        '4    Make Ελάχ.
        '5    Model Ελάχ 
        '6    InDeXeS Ελάχ
        '7    Απόσταση Αξόνωp
        '8    Κυλινδρισμός ΚΥΒΑ εκτόπισης
        '9    Μεικτό βάρος
        '10    Αριθμός θεσεων
        '11    Τύπος καυσίμου
        '12    Εκπομπές CO2
        '13    V9 Κωδικός περιβαλλοντικής οδηγίας !!!! ΔΕΝ ΤΟ ΑΞΙΟΠΟΙΗΣΑΜΕ ΓΙΑ ΤΩΡΑ


        Dim CurrentCSVRow As String()
        'creating a regular expression with the of numbers only (one to infinite)

        Dim regex As New System.Text.RegularExpressions.Regex("^[0-9]+$")

        ' Only TotalRecords-style counters live here. Rows are kept or dropped per line inside the
        ' loop, and nothing below stops the loop early.
        Dim TotalRecordsWithProblems As Integer = 0
        Dim MyVehicleDataDRNew As DataRow

        Try

            ' Code page 1253 is the Windows Greek single-byte encoding. Reading the file as UTF-8
            ' instead would garble the Greek make, fuel and header text.
            Using TextFieldParserInstance As New Microsoft.VisualBasic.FileIO.TextFieldParser(FilePath, System.Text.Encoding.GetEncoding(1253))

                TextFieldParserInstance.TextFieldType = FileIO.FieldType.Delimited
                TextFieldParserInstance.SetDelimiters("$")
                ' With quote handling on, a "$" inside a double-quoted field stays part of that
                ' field instead of splitting it.
                TextFieldParserInstance.HasFieldsEnclosedInQuotes = True
                'Creates the parser for CSV detecting greek encoding codepage(1253)
                ' Check also the next link
                '  https://docs.microsoft.com/en-us/dotnet/visual-basic/developing-apps/programming/computer-resources/how-to-read-from-text-files-with-textfieldparser()

                Dim TotalRecords As Integer = 0

                ' The loop reads line by line until the parser reports end of data, so memory use
                ' grows only with the rows kept.
                While Not TextFieldParserInstance.EndOfData
                    Try
                        ' On MalformedLineException an empty array is substituted, which the Count
                        ' test below rejects, so only that line is lost and the loop continues.
                        CurrentCSVRow = TextFieldParserInstance.ReadFields()
                    Catch ex As Microsoft.VisualBasic.FileIO.MalformedLineException
                        CurrentCSVRow = New String() {}
                    End Try
                    ' Counts every record read, including header, text and malformed lines that
                    ' are later skipped.
                    LineNumber += 1

                    ' Empty arrays are skipped here. On the next test, field 0 must consist of
                    ' digits only: "012" passes, while a header word or an empty field fails,
                    ' because the pattern needs at least one digit.
                    If CurrentCSVRow.Count > 0 Then
                        'let me check if the first column has a number because there are lines with irrelevant text
                        Try

                            ' NewRow only creates a detached row. If any assignment below throws,
                            ' Rows.Add is never reached, so a partly filled row cannot enter the
                            ' table.
                            MyVehicleDataDRNew = NewVehiclesDT.NewRow()

                            'this line here prevent irrelevant text to be included
                            If regex.IsMatch(CurrentCSVRow(0).Trim) Then

                                ' This is the order of the incoming file
                                'Κωδικός Περιοχής, 
                                'Κωδικός Οχήματος, 
                                'Κωδικός Εργοστασίου, 
                                'Κωδικός Τύπου, 
                                'Make, 
                                'Model, 
                                'Απόσταση αξόνων 1-2, 
                                'Κυλινδρισμός, 
                                'Μεικτό Βάρος, 
                                'Αριθμός Επιβατών, 
                                'Κωδικός Καυσίμου, 
                                'Εκπομπές CO2, 
                                'V9 Περιβαλλοντική Οδηγία , 
                                '
                                'Κωδικός Εταιρείας, 
                                'Πόρτες, 
                                'Ημερομηνία Ταξινόμησης, 
                                'Πλήθος Ταξινομήσεων)


                                Dim PlithosTaksinomisewnConverted As Integer
                                'At data provided by ministry a bug that there is text in the Plithos taksinomisewn
                                If Integer.TryParse(CurrentCSVRow(16).Trim, PlithosTaksinomisewnConverted) Then
                                    ' Field 16 holds the registration count. " 3 " trims and
                                    ' parses to 3, whereas "3a" fails TryParse, so the raw value
                                    ' is logged and 0 is stored.
                                    MyVehicleDataDRNew("Πλήθος Ταξινομήσεων") = PlithosTaksinomisewnConverted
                                Else
                                    ErrorModuleLog += "Η τιμή στο αρχείο για το 'Πλήθος Ταξινομήσεων' δεν είναι νούμερο : " & CurrentCSVRow(16) & " προσοχή για αυτή την εγγραφή η τιμή έγινε 0  !!!" & vbNewLine
                                    MyVehicleDataDRNew("Πλήθος Ταξινομήσεων") = 0
                                End If

                                'this is to isolate the errors on the total weight of the vehicle data because we sometimes have text inside at the ministry Excel file
                                Dim MikrosVaros As Integer
                                ' The same fallback applies to field 8: a value such as "12.5" or
                                ' "abc" is not an Integer, so it is logged and stored as 0.
                                If Integer.TryParse(CurrentCSVRow(8).Trim, MikrosVaros) Then
                                    MyVehicleDataDRNew("Μεικτό Βάρος") = MikrosVaros
                                Else
                                    ErrorModuleLog += "Η τιμή στο αρχείο για το 'Μεικτό Βάρος' δεν είναι νούμερο : " & CurrentCSVRow(8) & " προσοχή για αυτή την εγγραφή η τιμή έγινε 0  !!!" & vbNewLine
                                    MyVehicleDataDRNew("Μεικτό Βάρος") = 0
                                End If

                                ' Source fields map by fixed position, and each is trimmed before
                                ' storing. Index 8 and index 16 were handled above, and index 5
                                ' feeds both Model and Range.
                                MyVehicleDataDRNew("Κωδικός Περιοχής") = CurrentCSVRow(0).Trim
                                MyVehicleDataDRNew("Κωδικός Οχήματος") = CurrentCSVRow(1).Trim
                                MyVehicleDataDRNew("Κωδικός Εργοστασίου") = CurrentCSVRow(2).Trim
                                MyVehicleDataDRNew("Κωδικός Τύπου") = CurrentCSVRow(3).Trim
                                MyVehicleDataDRNew("Make") = CurrentCSVRow(4).Trim
                                MyVehicleDataDRNew("Model") = CurrentCSVRow(5).Trim
                                ' Range is taken from field 5, the same field as Model.
                                MyVehicleDataDRNew("Range") = CurrentCSVRow(5).Trim
                                MyVehicleDataDRNew("Απόσταση αξόνων 1-2") = CurrentCSVRow(6).Trim
                                MyVehicleDataDRNew("Κυλινδρισμός") = CurrentCSVRow(7).Trim

                                MyVehicleDataDRNew("Αριθμός Επιβατών") = CurrentCSVRow(9).Trim
                                MyVehicleDataDRNew("Κωδικός Καυσίμου") = CurrentCSVRow(10).Trim
                                MyVehicleDataDRNew("Εκπομπές CO2") = CurrentCSVRow(11).Trim
                                MyVehicleDataDRNew("V9 Περιβαλλοντική Οδηγία") = CurrentCSVRow(12).Trim

                                MyVehicleDataDRNew("Κωδικός Εταιρείας") = CurrentCSVRow(13).Trim
                                MyVehicleDataDRNew("Πόρτες") = CurrentCSVRow(14).Trim
                                ' ParseExact accepts only eight digits in year-month-day order.
                                ' Any other form throws, the inner Catch swallows it and the whole
                                ' row is dropped. InvariantCulture keeps parsing independent of
                                ' the machine's locale.
                                MyVehicleDataDRNew("Ημερομηνία Ταξινόμησης") = Date.ParseExact(CurrentCSVRow(15).Trim, "yyyyMMdd", Globalization.CultureInfo.InvariantCulture)


                                ' if we want to edit this we will NOT change the previous original values only the non starting with Original
                                MyVehicleDataDRNew("ImportedFromFile") = Path.GetFileName(FilePath).ToUpper.Trim
                                MyVehicleDataDRNew("Deactivated") = False
                                MyVehicleDataDRNew("DeactivatedAt") = DBNull.Value
                                MyVehicleDataDRNew("IDFromAllRev") = DBNull.Value

                                'This is the update code if this record already exist it can be updated along with the code of the method UpdateSpecificDailyTaxFromAllRevSP
                                MyVehicleDataDRNew("UpdatedFromAllRevCode") = DBNull.Value
                                MyVehicleDataDRNew("UpdatedFromAllRevDate") = DBNull.Value

                                'Here throught the code we will create a copy from the original values
                                MyVehicleDataDRNew("OriginalΚωδικόςΟχήματος") = CurrentCSVRow(1).Trim
                                MyVehicleDataDRNew("OriginalMake") = CurrentCSVRow(4).Trim
                                MyVehicleDataDRNew("OriginalModel") = CurrentCSVRow(5).Trim

                                ' OriginalRange copies field 5, matching the Range value set
                                ' above.
                                MyVehicleDataDRNew("OriginalRange") = CurrentCSVRow(5).Trim
                                MyVehicleDataDRNew("OriginalΚωδικόςΚαυσίμου") = CurrentCSVRow(10).Trim
                                MyVehicleDataDRNew("UniqueID") = DBNull.Value

                                ' Only rows that pass the digit test and fill every column without
                                ' an exception reach this Add.
                                NewVehiclesDT.Rows.Add(MyVehicleDataDRNew)
                                TotalRecords += 1

                            End If
                        Catch ex As Exception
                            ' Any per-row exception is caught here, for example an index error
                            ' from a line with fewer than 17 fields or a failed date parse. The
                            ' row is skipped without a log entry and the next line is read.
                            Dim innerEX As Exception = ex
                        End Try

                    End If

                End While

            End Using
        Catch ex As Exception
            ' Reached when the file cannot be opened, for example a missing or locked file, or
            ' when the parser fails outside the per-row Try. Callers then get Nothing rather than
            ' a partial table.
            Return Nothing
        End Try

        Return NewVehiclesDT

    End Function

    ''' <summary>
    ''' Stored as Byte, so values must stay within 0 to 255. Values 8 to 10 have no member, so
    ''' casting one of them gives an undefined GeneralError.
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

    ''' <summary>
    ''' Returns True when the folder already exists or is created here, including any missing parent
    ''' folders. Returns False if creation throws, for example on an invalid path or missing
    ''' permission. It is not a dry run: after a True result the folder exists on disk.
    ''' </summary>
    Public Function CheckIfFolderCanBeCreated(FolderPath As String) As Boolean


        Dim ReturnValue As Boolean = True
        Try

            If Not System.IO.Directory.Exists(FolderPath) Then
                System.IO.Directory.CreateDirectory(FolderPath)
            End If


        Catch ex As Exception
            ReturnValue = False
        End Try



        Return ReturnValue
    End Function


    Public Function SelectBackupFolder() As String

        'Opens up a folder selection dialog, Returns correctly selected folder if possible,
        'else returns empty string.

        Dim ReturnValue = ""
        Try
            ' Using disposes the dialog even when Return leaves from inside the block.
            Using FolderSelectionDialog As New FolderBrowserDialog
                FolderSelectionDialog.Description = "Παρακαλώ επιλέξτε ένα φάκελο ώστε να μεταφερθεί το Backup των εγγραφών που θα διαγραφτούν"
                FolderSelectionDialog.ShowNewFolderButton = True

                ' Only OK counts as a selection. Cancel, or closing the dialog, shows an
                ' information box before returning String.Empty, so callers test for an empty
                ' result instead of catching.
                If FolderSelectionDialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
                    Dim SelectedFolder As String = FolderSelectionDialog.SelectedPath
                    Return SelectedFolder
                Else
                    MessageBox.Show("Η διαδικασία επιλογής Backup φακέλου ακυρώθηκε από τον χρήστη.", "Cancelled", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Return String.Empty
                End If

            End Using
        Catch ex As Exception
            ' An exception while showing the dialog also gives String.Empty, without any message
            ' to the user.
            Return String.Empty
        End Try
        Return ReturnValue

    End Function


    ''' <summary>
    ''' Members start at 1, so a DateState variable left at its default of 0 holds no defined
    ''' member.
    ''' </summary>
    Public Enum DateState As Byte
        OK = 1
        PreviousYear = 2
        PreviousMonth = 3
        FutureDate = 4
        Unknown = 5
    End Enum

    ''' <summary>
    ''' Returns True only when the file exists and holds at least one byte. Missing files, access
    ''' errors and files larger than Integer.MaxValue bytes all end at -1 and return False, the last
    ''' because CInt throws OverflowException.
    ''' </summary>
    Public Function CheckFileSize(filePath As String) As Boolean
        Dim fileSize As Integer = 0
        Try
            If System.IO.File.Exists(filePath) Then
                ' Create a FileInfo object to get file properties
                Dim fileInfo As New System.IO.FileInfo(filePath)

                ' Get the file size in bytes
                fileSize = CInt(fileInfo.Length)
            Else
                fileSize = -1
            End If
        Catch ex As Exception
            fileSize = -1
        End Try

        Return fileSize > 0
    End Function

    ''' <summary>
    ''' Counts the DailyTax rows registered on InputDate's calendar day, summed over all source
    ''' files. Returns 0 when nothing matches and -1 on any error, so callers can tell "no data"
    ''' from failure by the sign.
    ''' </summary>
    Public Function GetRecordCounts(InputDate As Date) As Integer
        Dim returnValue As Integer = 0
        Try
            ' Define the SQL query to get data from the table [VehicleStats].[dbo].[DailyTax] for the specified date
            Dim sqlQuery As String = "SELECT ImportedFromFile,COUNT(*) AS RecordCount FROM [VehicleStats].[dbo].[DailyTax] WHERE CAST([Ημερομηνία Ταξινόμησης] AS date) = @selDate GROUP BY ImportedFromFile "

            ' Create a SQL connection and command
            Using connection As New SqlClient.SqlConnection(My.Settings.VehicleStatsConnectionString)
                ' The query CASTs the stored value to date, so a time of day in the table does not
                ' prevent a match. InputDate should carry no time of day, because the comparison
                ' promotes that date to a midnight datetime before comparing it with the
                ' parameter.
                Using command As New SqlClient.SqlCommand(sqlQuery, connection)
                    ' Set the parameter value for the selected date
                    command.Parameters.AddWithValue("@selDate", InputDate)

                    ' Create a DataTable to hold the result
                    Dim resultTable As New DataTable()

                    ' Create a data adapter to fill the DataTable
                    Using adapter As New SqlClient.SqlDataAdapter(command)
                        ' Open the SQL connection and execute the query
                        connection.Open()
                        ' Fill returns one row per ImportedFromFile that has rows on that day.
                        adapter.Fill(resultTable)
                        If resultTable IsNot Nothing Then
                            If resultTable.Rows.Count > 0 Then
                                ' The counts of every source file that shares the date are added
                                ' together.
                                For Each countRow As DataRow In resultTable.Rows
                                    ' For example, file A with 120 rows and file B with 30 rows on
                                    ' the same day give 150.
                                    returnValue += Convert.ToInt32(countRow("RecordCount"))
                                Next
                            End If
                        End If
                        connection.Close()
                    End Using
                End Using
            End Using

        Catch ex As Exception
            returnValue = -1
        End Try

        Return returnValue
    End Function

    ''' <summary>
    ''' Maps each COUNTRY+FACTORY value from Allrev to its distinct trimmed Model values, in
    ''' first-seen order. There is no Try, so database errors reach the caller.
    ''' </summary>
    Public Function GetCountryFactoryModels() As Dictionary(Of String, List(Of String)) 'Dictionary(Of String, List(Of String)) where key is the COUNTRY+FACTORY and List of distinct models

        Dim CountryFactoryModels As New Dictionary(Of String, List(Of String))

        Using connection As New SqlClient.SqlConnection(My.Settings.VehicleStatsConnectionString)
            ' In SQL Server, + concatenates the two strings; "AB" and "12" give key "AB12". Under
            ' the default CONCAT_NULL_YIELDS_NULL setting a NULL in either column makes the key
            ' NULL, which ToString turns into "".
            Using cmd As New SqlClient.SqlCommand("SELECT DISTINCT COUNTRY + FACTORY AS COUNTRYFACTORY, Model FROM [VehicleStats].[dbo].[Allrev]", connection)
                connection.Open()
                Using reader As SqlClient.SqlDataReader = cmd.ExecuteReader()
                    While reader.Read()
                        Dim key As String = reader("COUNTRYFACTORY").ToString().Trim()
                        Dim model As String = reader("Model").ToString().Trim()

                        ' Creates the list the first time a key appears, so later rows for the
                        ' same key append to it.
                        If Not CountryFactoryModels.ContainsKey(key) Then
                            CountryFactoryModels(key) = New List(Of String)()
                        End If

                        ' DISTINCT compares untrimmed values, so values that differ only in
                        ' leading spaces arrive separately; this check merges them after Trim.
                        If Not CountryFactoryModels(key).Contains(model) Then
                            CountryFactoryModels(key).Add(model)
                        End If
                    End While
                End Using
            End Using
        End Using


        Return CountryFactoryModels
    End Function

    ''' <summary>
    ''' Same pattern as GetCountryFactoryModels, but collects Make values; the local named model
    ''' holds the Make value.
    ''' </summary>
    Public Function GetCountryFactoryMake() As Dictionary(Of String, List(Of String)) 'Dictionary(Of String, List(Of String)) where key is the COUNTRY+FACTORY and List of distinct Make
        Dim CountryFactoryMake As New Dictionary(Of String, List(Of String))

        Using connection As New SqlClient.SqlConnection(My.Settings.VehicleStatsConnectionString)
            Using cmd As New SqlClient.SqlCommand("SELECT DISTINCT COUNTRY + FACTORY AS COUNTRYFACTORY, Make FROM [VehicleStats].[dbo].[Allrev]", connection)
                connection.Open()
                Using reader As SqlClient.SqlDataReader = cmd.ExecuteReader()
                    While reader.Read()
                        Dim key As String = reader("COUNTRYFACTORY").ToString().Trim()
                        Dim model As String = reader("Make").ToString().Trim()

                        If Not CountryFactoryMake.ContainsKey(key) Then
                            CountryFactoryMake(key) = New List(Of String)()
                        End If

                        ' Deduplicates trimmed Make values per key, in first-seen order.
                        If Not CountryFactoryMake(key).Contains(model) Then
                            CountryFactoryMake(key).Add(model)
                        End If
                    End While
                End Using
            End Using
        End Using

        Return CountryFactoryMake
    End Function

    ''' <summary>
    ''' Same pattern collecting distinct trimmed Range values per COUNTRY+FACTORY key; exceptions
    ''' reach the caller.
    ''' </summary>
    Public Function GetCountryFactoryRange() As Dictionary(Of String, List(Of String)) 'Dictionary(Of String, List(Of String)) where key is the COUNTRY+FACTORY and List of distinct Range
        Dim CountryFactoryRange As New Dictionary(Of String, List(Of String))

        Using connection As New SqlClient.SqlConnection(My.Settings.VehicleStatsConnectionString)
            Using cmd As New SqlClient.SqlCommand("SELECT DISTINCT COUNTRY + FACTORY AS COUNTRYFACTORY, Range FROM [VehicleStats].[dbo].[Allrev]", connection)
                connection.Open()
                Using reader As SqlClient.SqlDataReader = cmd.ExecuteReader()
                    While reader.Read()
                        Dim key As String = reader("COUNTRYFACTORY").ToString().Trim()
                        Dim model As String = reader("Range").ToString().Trim()

                        If Not CountryFactoryRange.ContainsKey(key) Then
                            CountryFactoryRange(key) = New List(Of String)()
                        End If

                        If Not CountryFactoryRange(key).Contains(model) Then
                            CountryFactoryRange(key).Add(model)
                        End If
                    End While
                End Using
            End Using
        End Using

        Return CountryFactoryRange
    End Function

    ''' <summary>
    ''' Maps each trimmed CarCode to a two-item list. Index 0 is the trimmed WebCode, or "n/a" when
    ''' it is blank or NULL. Index 1 is the raw NeedToBeCorrelated value, which can be DBNull.Value,
    ''' so callers must test it before converting. There is no Try, so exceptions reach the caller.
    ''' </summary>
    Public Function GetCarRelations() As Dictionary(Of String, List(Of Object))

        'To keep the key of the car relations to CarCode and the first element the webcode the second the true or false choice

        Dim CarCodeDict As New Dictionary(Of String, List(Of Object))

        Using conn As New SqlClient.SqlConnection(My.Settings.VehicleStatsConnectionString)

            Using cmd As New SqlClient.SqlCommand("SELECT [CarCode], [WebCode], [NeedToBeCorrelated] FROM [VehicleStats].[dbo].[CarCodes]", conn)

                conn.Open()
                Using reader As SqlClient.SqlDataReader = cmd.ExecuteReader()
                    While reader.Read()
                        Dim CarCodeFromTable As String = reader("CarCode").ToString().Trim()

                        Dim WebCodeFromTable As String = reader("WebCode").ToString().Trim

                        ' DBNull.ToString gives "", so a NULL WebCode also becomes "n/a".
                        If WebCodeFromTable.Length = 0 Then
                            WebCodeFromTable = "n/a"
                        End If

                        ' Kept as Object rather than converted, so a NULL arrives as DBNull.Value
                        ' instead of throwing here.
                        Dim IsCodeConvertedFromTable As Object = reader("NeedToBeCorrelated")


                        If Not CarCodeDict.ContainsKey(CarCodeFromTable) Then
                            CarCodeDict(CarCodeFromTable) = New List(Of Object)()
                        End If
                        ' When a CarCode occurs more than once, or codes become equal after Trim,
                        ' only the first row read fills the list. The query has no ORDER BY, so
                        ' the server does not guarantee which row comes first.
                        If CarCodeDict(CarCodeFromTable).Count = 0 Then
                            CarCodeDict(CarCodeFromTable).Add(WebCodeFromTable)
                            CarCodeDict(CarCodeFromTable).Add(IsCodeConvertedFromTable)
                        End If

                    End While
                End Using
            End Using
        End Using

        Return CarCodeDict

    End Function

    ''' <summary>
    ''' Returns the SeekingString values for IDs 1, 2 and 3 as Item1 to Item3. An ID missing from
    ''' the table leaves its item Nothing, and a NULL string gives String.Empty. Other IDs are
    ''' ignored. Rows arrive in ID order, so a repeated ID ends up with the value of its last row.
    ''' </summary>
    Public Function LoadSeekingTuple(connectionString As String) As Tuple(Of String, String, String)
        ' Initialize an array with default (maybe empty) values
        Dim values(4) As String

        ' Define the SQL command
        Dim query As String = " SELECT ID, SeekingString FROM VehicleStats.dbo.SeekingStringsFromwebtao ORDER BY ID "

        ' Execute the SQL command and fetch values
        Using sqlConnection As New SqlClient.SqlConnection(connectionString)
            ' values(4) declares five slots, indexes 0 to 4; only indexes 0 to 2 are filled and
            ' returned.
            Using command As New SqlClient.SqlCommand(query, sqlConnection)
                sqlConnection.Open()

                Using reader As SqlClient.SqlDataReader = command.ExecuteReader()
                    ' GetInt32 requires ID to be an int column; a bigint or NULL ID throws, and
                    ' the exception reaches the caller.
                    While reader.Read()
                        ' Assuming ID is the primary key and stored as an integer
                        Dim id As Integer = reader.GetInt32(0)

                        ' Assuming SeekingString is a string field; handle potential DBNull
                        Dim seekingString As String = If(reader.IsDBNull(1), String.Empty, reader.GetString(1))

                        ' Check if the ID is within the expected range (1 to 3)
                        If id >= 1 AndAlso id <= 3 Then
                            ' ID n goes to slot n-1; for example, ID 3 fills values(2), which
                            ' becomes Item3.
                            values(id - 1) = seekingString
                        End If
                    End While
                End Using
            End Using
        End Using

        ' Return the Tuple
        Return New Tuple(Of String, String, String)(values(0), values(1), values(2))
    End Function


    ''' <summary>
    ''' Runs stored procedure spName with up to eight optional named parameters and returns its
    ''' first result set. A pair is sent only when its name is not Nothing, and a Nothing value is
    ''' sent as DBNull. On failure ErrorLogging is overwritten, not appended, and the result is
    ''' Nothing. On success ErrorLogging is left untouched, so callers that test it should clear it
    ''' first.
    ''' </summary>
    Public Function ExecuteSPToDataTable(ByRef ErrorLogging As String, ByVal spName As String,
                                        Optional ByVal param1Name As String = Nothing, Optional ByVal param1Value As Object = Nothing,
                                        Optional ByVal param2Name As String = Nothing, Optional ByVal param2Value As Object = Nothing,
                                        Optional ByVal param3Name As String = Nothing, Optional ByVal param3Value As Object = Nothing,
                                        Optional ByVal param4Name As String = Nothing, Optional ByVal param4Value As Object = Nothing,
                                        Optional ByVal param5Name As String = Nothing, Optional ByVal param5Value As Object = Nothing,
                                        Optional ByVal param6Name As String = Nothing, Optional ByVal param6Value As Object = Nothing,
                                        Optional ByVal param7Name As String = Nothing, Optional ByVal param7Value As Object = Nothing,
                                        Optional ByVal param8Name As String = Nothing, Optional ByVal param8Value As Object = Nothing) As DataTable
        Dim dt As New DataTable
        Try

            Using SQLConnection As New SqlClient.SqlConnection(My.Settings.VehicleStatsConnectionString)
                Using SQLCommand As New SqlClient.SqlCommand(spName, SQLConnection)
                    SQLCommand.CommandType = CommandType.StoredProcedure

                    ' AddWithValue infers the SQL type from the .NET value: a String goes as
                    ' nvarchar, an Integer as int.
                    If param1Name IsNot Nothing Then If param1Value Is Nothing Then SQLCommand.Parameters.AddWithValue(param1Name, DBNull.Value) Else SQLCommand.Parameters.AddWithValue(param1Name, param1Value)
                    If param2Name IsNot Nothing Then If param2Value Is Nothing Then SQLCommand.Parameters.AddWithValue(param2Name, DBNull.Value) Else SQLCommand.Parameters.AddWithValue(param2Name, param2Value)
                    If param3Name IsNot Nothing Then If param3Value Is Nothing Then SQLCommand.Parameters.AddWithValue(param3Name, DBNull.Value) Else SQLCommand.Parameters.AddWithValue(param3Name, param3Value)
                    If param4Name IsNot Nothing Then If param4Value Is Nothing Then SQLCommand.Parameters.AddWithValue(param4Name, DBNull.Value) Else SQLCommand.Parameters.AddWithValue(param4Name, param4Value)
                    If param5Name IsNot Nothing Then If param5Value Is Nothing Then SQLCommand.Parameters.AddWithValue(param5Name, DBNull.Value) Else SQLCommand.Parameters.AddWithValue(param5Name, param5Value)
                    If param6Name IsNot Nothing Then If param6Value Is Nothing Then SQLCommand.Parameters.AddWithValue(param6Name, DBNull.Value) Else SQLCommand.Parameters.AddWithValue(param6Name, param6Value)
                    If param7Name IsNot Nothing Then If param7Value Is Nothing Then SQLCommand.Parameters.AddWithValue(param7Name, DBNull.Value) Else SQLCommand.Parameters.AddWithValue(param7Name, param7Value)
                    If param8Name IsNot Nothing Then If param8Value Is Nothing Then SQLCommand.Parameters.AddWithValue(param8Name, DBNull.Value) Else SQLCommand.Parameters.AddWithValue(param8Name, param8Value)

                    ' Fill opens the closed connection and closes it again, so no explicit Open is
                    ' needed. When the procedure returns several result sets, only the first fills
                    ' dt.
                    Using SqlAdapter As New SqlClient.SqlDataAdapter(SQLCommand)
                        SqlAdapter.Fill(dt)
                    End Using
                End Using
            End Using
        Catch ex As Exception
            ErrorLogging = ("❌ SQL error running '" & spName & "'" & ex.Message)
            dt = Nothing
        End Try
        Return dt
    End Function


    ''' <summary>
    ''' Loads the CarRules rows that match both codes through SQLConnectionClass. A table is
    ''' returned only when at least one row matches. No match, a failed open and any exception all
    ''' give Nothing, so callers test for Nothing rather than for zero rows.
    ''' </summary>
    Public Function GetDataFromCarRules(CarCode As String, FactoryCode As String) As DataTable
        Dim SQLConnection As VehicleStats.SQL.SQLConnectionClass = Nothing
        Dim CarRulesDataTable As DataTable = Nothing
        Dim ExecutionError As String

        Try


            SQLConnection = New VehicleStats.SQL.SQLConnectionClass

            If SQLConnection.OpenConnection(My.Settings.VehicleStatsConnectionString) Then

                Dim Command As New SqlClient.SqlCommand("SELECT * FROM [VehicleStats].[dbo].[CarRules]
                                             WHERE CarCode = @CarCode AND FactoryCode = @FactoryCode ", SQLConnection.SqlConnection)
                With Command.Parameters
                    .AddWithValue("@CarCode", CarCode)
                    .AddWithValue("@FactoryCode", FactoryCode)
                End With

                Dim sqlDataReaderInstance As SqlClient.SqlDataReader = Command.ExecuteReader
                ' HasRows is checked before Load, so an empty result gives Nothing instead of an
                ' empty table.
                If sqlDataReaderInstance.HasRows Then
                    CarRulesDataTable = New DataTable
                    CarRulesDataTable.Load(sqlDataReaderInstance)
                End If
                SQLConnection.CloseConnection()
            End If
        Catch ex As Exception
            CarRulesDataTable = Nothing
            SQLConnection.CloseConnection()
        End Try

        ' Assigning to the function name sets the return value. Clearing the local on the next
        ' line does not change what the caller receives.
        GetDataFromCarRules = CarRulesDataTable
        CarRulesDataTable = Nothing

    End Function

    ''' <summary>
    ''' Returns the distinct values of fieldName in tableName, sorted, optionally filtered on TYPE
    ''' and MAKE. Table and field names go into the SQL text, while filter values go as parameters.
    ''' MAKE applies only together with TYPE: with MAKE alone the last branch calls Trim on a
    ''' Nothing TYPE and throws.
    ''' </summary>
    Public Function GetDistinctValues(tableName As String, fieldName As String, Optional TYPE As String = Nothing, Optional MAKE As String = Nothing) As List(Of String)
        Dim values As New List(Of String)
        Dim query As String
        Dim TypeValue As String = Nothing
        Dim MakeValue As String = Nothing
        If TYPE Is Nothing And MAKE Is Nothing Then
            query = $"SELECT DISTINCT {fieldName} FROM {tableName} ORDER BY {fieldName}"
        ElseIf MAKE Is Nothing Then
            ' Filter values are trimmed, so a padded argument matches the unpadded stored value.
            TypeValue = TYPE.Trim
            query = $"SELECT DISTINCT {fieldName} FROM {tableName} WHERE TYPE = @TYPE ORDER BY {fieldName}"
        Else
            TypeValue = TYPE.Trim
            MakeValue = MAKE.Trim
            query = $"SELECT DISTINCT {fieldName} FROM {tableName} WHERE TYPE = @TYPE AND MAKE = @MAKE ORDER BY {fieldName}"
        End If


        Using SQLConnection As New SqlClient.SqlConnection(My.Settings.VehicleStatsConnectionString)
            Using SQLCommand As New SqlClient.SqlCommand(query, SQLConnection)
                If TypeValue IsNot Nothing Then SQLCommand.Parameters.AddWithValue("@TYPE", TypeValue)
                If MakeValue IsNot Nothing Then SQLCommand.Parameters.AddWithValue("@MAKE", MakeValue)
                SQLConnection.Open()

                Dim reader As SqlClient.SqlDataReader = SQLCommand.ExecuteReader()
                While reader.Read()
                    ' A NULL becomes "" through DBNull.ToString, so it appears as an empty entry,
                    ' sorted first.
                    values.Add(reader(fieldName).ToString())
                End While
            End Using
        End Using

        Return values
    End Function

    ''' <summary>
    ''' Reads the first worksheet of an Excel file with ExcelDataReader and uses its first row as
    ''' column names. UseColumnDataType is False, so every column is typed Object and each cell
    ''' keeps the type the reader produced. Throws if the file is missing or is not a workbook.
    ''' </summary>
    Public Function ReadFirstSheetAsDataTable(path As String) As DataTable
        ' FileShare.ReadWrite lets the file be read while another process, such as Excel, still
        ' has it open for writing.
        Using stream = File.Open(path, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
            Using reader = ExcelDataReader.ExcelReaderFactory.CreateReader(stream)

                Dim conf = New ExcelDataReader.ExcelDataSetConfiguration()
                conf.UseColumnDataType = False
                conf.ConfigureDataTable = Function(__) New ExcelDataReader.ExcelDataTableConfiguration() With {
                       .UseHeaderRow = True
                   }
                ' AsDataSet loads every sheet into memory, even though only the first is returned.
                Dim ds = reader.AsDataSet(conf)                                    ' DataSet containing all sheets
                Return ds.Tables(0)                                                ' Use first sheet -> Table 0
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Writes dt to filePath as delimited text, with a header row of column names, replacing any
    ''' existing file. Every value passes through Escape, so parsers that follow the usual
    ''' double-quote rules can read the output back.
    ''' </summary>
    Public Sub WriteDataTableToCsv(dt As DataTable, filePath As String, sep As Char)
        ' UTF8Encoding(True) writes a byte-order mark, which lets Excel detect UTF-8 and show
        ' Greek text correctly.
        Using writer As New StreamWriter(filePath, False, New System.Text.UTF8Encoding(True))
            ' Write header
            For c As Integer = 0 To dt.Columns.Count - 1
                If c > 0 Then writer.Write(sep)
                writer.Write(Escape(dt.Columns(c).ColumnName, sep))
            Next
            writer.WriteLine()

            ' Write rows
            For Each row As DataRow In dt.Rows
                For c As Integer = 0 To dt.Columns.Count - 1
                    If c > 0 Then writer.Write(sep)
                    ' DBNull.ToString gives "", so NULL cells become empty fields. Dates and
                    ' numbers are written in the current culture's default format.
                    Dim val As String = If(row(c)?.ToString(), "")
                    writer.Write(Escape(val, sep))
                Next
                writer.WriteLine()
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Quotes a value only when needed and always doubles embedded quotes. With sep ";", a;b
    ''' becomes "a;b" and say "hi" becomes "say ""hi""". A value with no quote, line break or
    ''' separator is written unchanged.
    ''' </summary>
    Private Function Escape(value As String, sep As Char) As String
        If value Is Nothing Then Return ""
        ' Escape quotes and wrap in quotes if contains separator, quote, or newline
        Dim needsQuotes As Boolean = value.Contains("""") OrElse value.Contains(ControlChars.Cr) OrElse value.Contains(ControlChars.Lf) OrElse value.Contains(sep)
        Dim safe As String = value.Replace("""", """""") ' double-up quotes
        If needsQuotes Then
            Return $"""{safe}"""
        Else
            Return safe
        End If
    End Function

    ''' <summary>
    ''' Returns True when connectionString can open a connection; any failure, including a malformed
    ''' string, returns False. The call can block for the connection timeout given in the string.
    ''' </summary>
    Public Function CheckSQLConnection(connectionString As String) As Boolean
        Try
            Using connection As New SqlClient.SqlConnection(connectionString)
                connection.Open()
                ' Returning inside Using still disposes the connection, which closes it.
                Return True
            End Using
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Logging categories stored as Byte; 0 is the Unknown fallback.
    ''' </summary>
    Public Enum LoggingReferenceCode As Byte
        Unknown = 0
        LoadingNewMinistryData = 1
        ExecutingAnalysisOnDailyTax = 2
        AlteringDataOnDailyTax = 3
        CreatingReporting = 4
        UpdatingAllRevDataFromTaxData = 5
        UserMadeChangesToCells = 6
        DeletePreviousDailyTaxRecords = 7
        IntroApplicationLoadedForm = 8
        InternetError = 9
    End Enum


    ''' <summary>
    ''' Appends line to LoadNewDataForm.Logging and colours only that line. It uses the form's
    ''' default instance and changes a control, so it must run on the UI thread.
    ''' </summary>
    Public Sub UpdateScreenLog(line As String, color As Color)

        ' The start offset is taken before appending, so the selection covers exactly the new text
        ' and the newline stays uncoloured. With 40 characters already present and line "Done",
        ' characters 40 to 43 are coloured.
        Dim StartPosition As Integer = LoadNewDataForm.Logging.TextLength

        LoadNewDataForm.Logging.AppendText(line & Environment.NewLine)

        LoadNewDataForm.Logging.Select(StartPosition, line.Length) ' Select the text to color
        LoadNewDataForm.Logging.SelectionColor = color
        ' Moving the caret to the end collapses the selection, so the next append does not inherit
        ' this colour choice, and ScrollToCaret brings the newest line into view.
        LoadNewDataForm.Logging.SelectionStart = LoadNewDataForm.Logging.TextLength
        LoadNewDataForm.Logging.ScrollToCaret()

    End Sub

    ''' <summary>
    ''' Runs an arbitrary query and collects ColumnField from every row with square brackets
    ''' removed; "[Make]" becomes "Make". Returns the list and Nothing on success. On failure Item2
    ''' holds a Greek message, and Item1 keeps whatever rows were read before the error.
    ''' </summary>
    Public Function GetTableFieldFromSqlToListOfString(connectionString As String, sqlCommand As String, ColumnField As String) As Tuple(Of List(Of String), String)
        Dim ListOfColumns = New List(Of String)
        Dim ExecutionError As String = Nothing

        Dim query As String = sqlCommand

        Try
            Using connection As New SqlClient.SqlConnection(connectionString)
                connection.Open()

                Using command As New SqlClient.SqlCommand(query, connection)
                    Using reader As SqlClient.SqlDataReader = command.ExecuteReader()
                        While reader.Read()
                            ' A ColumnField name that is not in the result throws
                            ' IndexOutOfRangeException, which the Catch turns into the error text.
                            ' A NULL value becomes "".
                            ListOfColumns.Add(reader(ColumnField).ToString.Replace("[", "").Replace("]", ""))
                        End While
                    End Using
                End Using
            End Using
        Catch ex As Exception
            ExecutionError = "Αδυναμία Εξόρυξη Δεδομένων με την εντολή " & sqlCommand & " λόγω λάθους : " & ex.Message
        End Try

        Return System.Tuple.Create(ListOfColumns, ExecutionError)
    End Function


    ''' <summary>
    ''' Returns every distinct registration date in DailyTax with the time removed. Returns Nothing
    ''' on any error, so callers must test for Nothing before use.
    ''' </summary>
    Public Function LoadUniqueDatesIntoSet() As HashSet(Of Date)
        Dim uniqueDates As New HashSet(Of Date)

        ' SQL query to select distinct dates from [VehicleStats].[dbo].[DailyTax]
        Dim sqlQuery As String = "SELECT DISTINCT [Ημερομηνία Ταξινόμησης] FROM [dbo].[DailyTax] ORDER BY [Ημερομηνία Ταξινόμησης]"

        Try
            Using connection As New SqlClient.SqlConnection(My.Settings.VehicleStatsConnectionString)
                ' The table name has no database prefix, so it resolves in the connection string's
                ' default database.
                Using command As New SqlClient.SqlCommand(sqlQuery, connection)
                    connection.Open()

                    Using reader As SqlClient.SqlDataReader = command.ExecuteReader()
                        While reader.Read()
                            If Not reader.IsDBNull(0) Then
                                ' .Date removes the time, so rows on the same day at different
                                ' times collapse into one entry; HashSet.Add simply returns False
                                ' for the repeat.
                                Dim value As Date = Convert.ToDateTime(reader(0)).Date
                                uniqueDates.Add(value)
                            End If
                        End While
                    End Using
                End Using
            End Using

        Catch ex As Exception
            uniqueDates = Nothing
        End Try

        Return uniqueDates
    End Function

    ''' <summary>
    ''' Returns active vacation dates, time removed, with their notes; several rows for one day are
    ''' merged. Any error returns an empty dictionary rather than Nothing, so callers can look dates
    ''' up without a null check.
    ''' </summary>
    Public Function LoadVacationNotes() As Dictionary(Of Date, String)
        Dim vacationNotes As New Dictionary(Of Date, String)

        ' SQL query to select VacationDate and Notes from [VehicleStats].[dbo].[VacationTable] where Active = 1
        Dim sqlQuery As String = "SELECT [VacationDate], [Notes] FROM [VehicleStats].[dbo].[VacationTable] WHERE [Active]=1"

        Try
            Using connection As New SqlClient.SqlConnection(My.Settings.VehicleStatsConnectionString)
                Using command As New SqlClient.SqlCommand(sqlQuery, connection)
                    connection.Open()

                    Using reader As SqlClient.SqlDataReader = command.ExecuteReader()
                        While reader.Read()
                            If Not reader.IsDBNull(0) Then
                                Dim vacationDate As Date = Convert.ToDateTime(reader(0)).Date
                                ' GetString requires Notes to be a character column; a NULL
                                ' becomes "" before Trim.
                                Dim note As String = If(reader.IsDBNull(1), "", reader.GetString(1)).Trim()

                                ' If the date already exists, append the note to the existing note
                                If vacationNotes.ContainsKey(vacationDate) AndAlso note <> "" Then
                                    If vacationNotes(vacationDate).Length > 0 Then
                                        vacationNotes(vacationDate) &= " | "
                                    End If
                                    vacationNotes(vacationDate) &= note
                                ElseIf Not vacationNotes.ContainsKey(vacationDate) Then
                                    vacationNotes(vacationDate) = note
                                End If
                            End If
                        End While
                    End Using
                End Using
            End Using
        Catch ex As Exception
            ' On any error an empty dictionary is returned
            vacationNotes = New Dictionary(Of Date, String)()
        End Try

        Return vacationNotes
    End Function

    ''' <summary>
    ''' Runs the stored procedure of the same name for one imported file, registration date and
    ''' update code, and returns ROWSUPDATED from the first row of its first result set. Any
    ''' exception, including a missing result set or a failed connection, returns False, which this
    ''' Integer function converts to 0.
    ''' </summary>
    Public Function UpdateSpecificDailyTaxFromAllRevSP(ImportedFromFile As String, ImerominiaTaksinomisis As Nullable(Of Date), updatedFromAllRevCode As Integer) As Integer
        'Updates lines with the specified parameters on DailyTax Table it prepopulates the 'ΚΩΔΙΚΟΣ ΟΧΗΜΑΤΟΣ' of Daily table with either the Allrev or the fields IDFromAllRev of the table Daily Tax (with precedence on the table not the Allrev's)
        'if there are any lines with corrections to be done. It uses columns [ΚΩΔΙΚΟΣ ΟΧΗΜΑΤΟΣ], OriginalΚωδικόςΟχήματος to achieve this

        Dim RecordsUpdated As Integer = 0

        Dim Ds As New DataSet
        Dim ExecutionError As String

        Dim SQLConnectionInstance As New VehicleStats.SQL.SQLConnectionClass
        Dim Adapter As New SqlClient.SqlDataAdapter

        Try

            Dim ConnectionSucceded As Boolean = SQLConnectionInstance.OpenConnection(My.Settings.VehicleStatsConnectionString)

            Dim SPName As String = "[VehicleStats].[dbo].[UpdateSpecificDailyTaxFromAllRevSP]"

            Dim CommandIst As New SqlClient.SqlCommand(SPName, SQLConnectionInstance.SqlConnection)
            With CommandIst.Parameters
                .AddWithValue("@ImportedFromFile", ImportedFromFile)

                .AddWithValue("@ImerominiaTaksinomisis", ImerominiaTaksinomisis)
                .AddWithValue("@updatedFromAllRevCode", updatedFromAllRevCode)
            End With

            With CommandIst
                ' A timeout of 99999999 seconds lets a long-running update finish instead of being
                ' cancelled.
                .CommandTimeout = 99999999
                .CommandType = CommandType.StoredProcedure
            End With

            Adapter.SelectCommand = CommandIst


            ' Fill runs the procedure and loads every result set it returns into Ds.
            Adapter.Fill(Ds)

            If Ds IsNot Nothing Then

                ' Ds is never Nothing here, so this line always runs. An empty result makes
                ' Tables(0) or Rows(0) throw, and a NULL ROWSUPDATED fails the Integer conversion;
                ' both end in the Catch.
                RecordsUpdated = Ds.Tables(0).Rows(0)("ROWSUPDATED")

            End If

            SQLConnectionInstance.CloseConnection()

        Catch ex As Exception
            SQLConnectionInstance.CloseConnection()
            ' False converts to 0 here, so callers receive 0 both on failure and when no rows were
            ' updated.
            Return False

        End Try

        Return RecordsUpdated

    End Function


    ''' <summary>
    ''' Calls GetDistictFieldsFromAllRevBasedOnTypeSP with the given type and column name and
    ''' returns its first result set. SQL errors do not throw here: ExecuteSPToDataTable returns
    ''' Nothing and writes the message into the module-level ExecutionError field.
    ''' </summary>
    Public Function GetUniqueImportedFromColumns(KwdikosOximatos As String, ColumnName As String) As DataTable
        Dim FinalDt As New DataTable
        Try

            FinalDt = ExecuteSPToDataTable(ExecutionError, "GetDistictFieldsFromAllRevBasedOnTypeSP",
                                           "InputType", KwdikosOximatos,
                                           "InputField", ColumnName
                                           )

        Catch ex As Exception
            FinalDt = Nothing
        End Try


        Return FinalDt
    End Function

    ''' <summary>
    ''' Returns the trimmed fuel codes that users may alter. The query keeps only rows with the flag
    ''' set to 1, so every value is True and a code missing from the dictionary means "not
    ''' alterable". Returns Nothing on any error.
    ''' </summary>
    Public Function FuelCodesCanUserAlterTheCode() As Dictionary(Of String, Boolean)
        ' This command gives all the 'CanUserAlterTheCode' of the Fuel Codes this XREF used / where updated at VehicleStatsConnectionString 
        ' But used to be updated at OldVehicleStatsConnectionString usually a xref to the "vehicledataWinRosteex2023" Table of Old Vehicle Stats

        Dim Results As New Dictionary(Of String, Boolean)

        Dim query As String = "SELECT [FuelCode], [CanUserAlterTheCode] FROM [VehicleStats].[dbo].[FuelCodes] WHERE [CanUserAlterTheCode] = 1"

        Try
            Using conn As New SqlClient.SqlConnection(My.Settings.VehicleStatsConnectionString)
                Using command As New SqlClient.SqlCommand(query, conn)
                    conn.Open()

                    Using reader As SqlClient.SqlDataReader = command.ExecuteReader()
                        While reader.Read()
                            Dim CleanFuelCode As String = reader("FuelCode").ToString().Trim()
                            Dim CanUserAlterTheCode As Object = reader("CanUserAlterTheCode")
                            If Not Results.ContainsKey(CleanFuelCode) Then
                                ' The Object value is converted to Boolean on Add. The first
                                ' occurrence after Trim wins, and later duplicates are skipped
                                ' instead of throwing ArgumentException.
                                Results.Add(CleanFuelCode, CanUserAlterTheCode)
                            End If

                        End While
                    End Using
                End Using
            End Using
        Catch ex As Exception
            Results = Nothing
        End Try

        ' Setting the function name fixes the returned reference, so clearing Results on the next
        ' line leaves the caller's dictionary intact.
        FuelCodesCanUserAlterTheCode = Results

        Results = Nothing

    End Function


    ''' <summary>
    ''' Same shape for IsRelatedToKWat: only flagged fuel codes appear, all mapped to True, and any
    ''' error returns Nothing.
    ''' </summary>
    Public Function IsRelatedToKWatFuelCodeFunc() As Dictionary(Of String, Boolean)
        'Similar to FuelCodesCanUserAlterTheCode this indicate if a fuel code is related to KWat

        Dim Results As New Dictionary(Of String, Boolean)

        Dim query As String = "SELECT [FuelCode], [IsRelatedToKWat] FROM [VehicleStats].[dbo].[FuelCodes] WHERE [IsRelatedToKWat] = 1"

        Try
            Using conn As New SqlClient.SqlConnection(My.Settings.VehicleStatsConnectionString)
                Using command As New SqlClient.SqlCommand(query, conn)
                    conn.Open()

                    Using reader As SqlClient.SqlDataReader = command.ExecuteReader()
                        While reader.Read()
                            Dim CleanFuelCode As String = reader("FuelCode").ToString().Trim()
                            Dim ChangeEmissionsBasedOnKw As Object = reader("IsRelatedToKWat")
                            If Not Results.ContainsKey(CleanFuelCode) Then
                                Results.Add(CleanFuelCode, ChangeEmissionsBasedOnKw)
                            End If

                        End While
                    End Using
                End Using
            End Using
        Catch ex As Exception
            Results = Nothing
        End Try

        IsRelatedToKWatFuelCodeFunc = Results

        Results = Nothing

    End Function

    ''' <summary>
    ''' Same pattern keyed by trimmed CarCode, listing only car codes with CanUserAlterTheCode = 1;
    ''' the local named CleanFuelCode holds a car code. Returns Nothing on error.
    ''' </summary>
    Public Function CarTypesCodesCanUserAlterTheCode() As Dictionary(Of String, Boolean)
        ' This command gives all the 'CanUserAlterTheCode' of the Fuel Codes this used to update VehicleStatsConnectionString 
        ' this is connected to the XREF on the tables' fields, in the previous Program it used to be a XREF to the "vehicledataWinRosteex2023"
        ' This table is currently maintained manually, it must be done better in the future

        Dim Results As New Dictionary(Of String, Boolean)

        Dim query As String = "SELECT [CarCode],CanUserAlterTheCode FROM [VehicleStats].[dbo].[CarCodes] where [CanUserAlterTheCode]=1"

        Try
            Using conn As New SqlClient.SqlConnection(My.Settings.VehicleStatsConnectionString)
                Using command As New SqlClient.SqlCommand(query, conn)
                    conn.Open()

                    Using reader As SqlClient.SqlDataReader = command.ExecuteReader()
                        While reader.Read()
                            Dim CleanFuelCode As String = reader("CarCode").ToString().Trim()
                            Dim CanUserAlterTheCode As Object = reader("CanUserAlterTheCode")
                            If Not Results.ContainsKey(CleanFuelCode) Then
                                Results.Add(CleanFuelCode, CanUserAlterTheCode)
                            End If

                        End While
                    End Using
                End Using
            End Using
        Catch ex As Exception
            Results = Nothing
        End Try

        CarTypesCodesCanUserAlterTheCode = Results

        Results = Nothing

    End Function

    ''' <summary>
    ''' Returns the note for inputDate's day when vacationNotes has one, otherwise "Weekend" for a
    ''' Saturday or Sunday, otherwise "". A dictionary entry wins over the weekend rule even when
    ''' its note is empty: a listed Sunday with note "" returns "". vacationNotes may be Nothing, in
    ''' which case only the weekend rule applies.
    ''' </summary>
    Public Function GetVacationOrWeekendNote(inputDate As DateTime, vacationNotes As Dictionary(Of Date, String)) As String
        ' Keys built by LoadVacationNotes are midnight dates, so the time is removed here for the
        ' lookup to match.
        Dim DateWithoutTime As Date = inputDate.Date

        If Not vacationNotes Is Nothing Then
            If vacationNotes.ContainsKey(DateWithoutTime) Then
                Return vacationNotes(DateWithoutTime)
            End If
        End If

        ' DayOfWeek does not depend on culture, so the weekend test gives the same answer on every
        ' machine.
        If DateWithoutTime.DayOfWeek = DayOfWeek.Saturday OrElse DateWithoutTime.DayOfWeek = DayOfWeek.Sunday Then
            Return "Weekend"
        End If

        Return String.Empty
    End Function


    ''' <summary>
    ''' Runs sqlQuery and returns the rows of its first result set. On failure it sets ErrorMessage
    ''' to the exception text and returns Nothing; on success ErrorMessage is left unchanged.
    ''' </summary>
    Public Function GetDataTableBySendingACommand(sqlQuery As String, ByRef ErrorMessage As String) As Data.DataTable
        Dim dt As New DataTable
        Dim connStr As String = My.Settings.VehicleStatsConnectionString

        Try
            Using conn As New SqlClient.SqlConnection(connStr)
                Using da As New SqlClient.SqlDataAdapter(sqlQuery, conn)
                    ' Fill opens and closes the connection itself, so no Open call is needed.
                    da.Fill(dt)
                End Using
            End Using
        Catch ex As Exception
            ErrorMessage = ex.Message
            dt = Nothing

        End Try
        Return dt
    End Function


    ''' <summary>
    ''' Returns fullPath relative to basePath: base C:\Data and full C:\Data\Sub\a b.txt give Sub\a
    ''' b.txt, and a file outside the base gives a ..\ form. Both paths must be absolute, otherwise
    ''' the Uri constructor throws.
    ''' </summary>
    Function GetRelativePath(basePath As String, fullPath As String) As String
        ' Ensure the base path ends with a separator character
        If Not basePath.EndsWith(System.IO.Path.DirectorySeparatorChar) Then
            ' Without a trailing separator, Uri treats the last segment as a file name. Relative
            ' to C:\Data, the file C:\Data\Sub\x would then come out as Data\Sub\x.
            basePath += System.IO.Path.DirectorySeparatorChar
        End If

        ' Create the Uri objects
        Dim baseUri As New Uri(basePath)
        ' Uri escapes spaces as %20. UnescapeDataString turns "a%20b" back into "a b" before the
        ' slashes are converted.
        Dim fullUri As New Uri(fullPath)

        ' Get the relative URI
        Dim relativeUri As Uri = baseUri.MakeRelativeUri(fullUri)

        ' Convert the relative URI to a relative path
        Dim relativePath As String = Uri.UnescapeDataString(relativeUri.ToString())

        ' Replace the forward slashes with backslashes
        Return relativePath.Replace("/", System.IO.Path.DirectorySeparatorChar)
    End Function


    ''' <summary>
    ''' Reporting groups stored as Byte and numbered from 1; a variable left at 0 holds no defined
    ''' member.
    ''' </summary>
    Public Enum ReportingGroups As Byte
        PC = 1
        Trucks = 2
        Bus = 3
        Caravan = 4
    End Enum


    ''' <summary>
    ''' Decides from plain substrings, after lower-casing, whether connStr points at Azure SQL. Any
    ''' "tcp:" or any "azure" in the string gives True, including in a database name; for example,
    ''' Server=tcp:localhost returns True.
    ''' </summary>
    Public Function IsAzureSql(connStr As String) As Boolean
        connStr = connStr.ToLowerInvariant()

        ' Typical markers
        Return connStr.Contains(".database.windows.net") OrElse
               connStr.Contains("azure") OrElse
               connStr.Contains("tcp:")      ' Azure SQL often uses tcp:
    End Function

    ''' <summary>
    ''' Asks the public ipify echo service for this machine's public address as plain text and
    ''' returns it trimmed. Any failure returns String.Empty, including the 5-second timeout, which
    ''' surfaces as an exception.
    ''' </summary>
    Public Async Function GetPublicIpAsync() As Task(Of String)
        Try
            Using client As New HttpClient()
                client.Timeout = TimeSpan.FromSeconds(5)
                Dim publicIp As String = Await client.GetStringAsync("https://api.ipify.org")
                Return publicIp.Trim()
            End Using
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

End Module
