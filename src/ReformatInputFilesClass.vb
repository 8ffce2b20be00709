Imports System.Environment
Imports System.IO
Imports System.IO.StreamReader
Imports System.Text
Imports ExcelDataReader
Imports System.IO.File
Public Class ReformatInputFilesClass

    ''' <summary>
    ''' Holds the whole parsed input file; reset to an empty table at the start of each ConvertFile
    ''' call and set to Nothing when reading fails.
    ''' </summary>
    Public RawDataCSVAKFileDT As DataTable
    Private AKRegistrationSettingObject As New AKRegistrationClassLibrary.AKRegistrationSettingClass
    ''' <summary>
    ''' ReformattedFile keeps the path of the last output written; Memo accumulates header warnings
    ''' and read errors across calls without being cleared.
    ''' </summary>
    Public ErrorMessage As String, ReformattedFile As String = String.Empty, Memo As String
    Public PublicCanContinue As Boolean = True
    Dim Timeprovider As New System.Globalization.CultureInfo("el-GR")
    Dim CurrentCulture As String = "d/M/yyyy h:mm:ss tt"
    ''' <summary>
    ''' Maps input column names (FieldName) to output header names (FormattedField); its key order
    ''' drives the output column order.
    ''' </summary>
    Private ReleationsOfDictionary As Dictionary(Of String, String)
    Private HeaderOfMinistryFileFromIni As String
    Private HeaderOfOutPutFileFromIni As String

    ''' <summary>
    ''' Loads the settings; a settings error is appended to ErrorMessage and clears
    ''' PublicCanContinue.
    ''' </summary>
    Sub New()
        AKRegistrationSettingObject = AKRegistrationSettingObject.LoadAKRegistrationSettings()
        If AKRegistrationSettingObject.ErrorMessage IsNot String.Empty Then
            ErrorMessage &= AKRegistrationSettingObject.ErrorMessage

            PublicCanContinue = False
        Else
            PublicCanContinue = True
        End If

    End Sub

    ''' <summary>
    ''' Runs the whole conversion: load the column mapping, parse the input into RawDataCSVAKFileDT,
    ''' filter the rows, and write them to a new file in the reformat directory. Returns True only
    ''' when the output file was written; failures are reported through UpdateScreenLog instead of
    ''' being thrown.
    ''' </summary>
    Public Function ConvertFile(InputFile As String) As Boolean

        Dim CSVDataSetTableAreFine As Boolean = True
        Dim OutPutFileExist As Boolean = False
        Dim CanContinue As Boolean = True
        Cursor.Current = Cursors.WaitCursor

        RawDataCSVAKFileDT = New System.Data.DataTable

        Try

            If File.Exists(InputFile) Then

                ReleationsOfDictionary = New Dictionary(Of String, String)

                ' Returns Nothing when the view holds a duplicate field name, which stops the
                ' conversion before the input is read.
                ReleationsOfDictionary = LoadDictionaryFromView(My.Settings.VehicleStatsConnectionString, AKRegistrationSettingObject.RegistrationsRelationsView, "FieldName", "FormattedField")
                If ReleationsOfDictionary Is Nothing Then
                    CanContinue = False
                End If

                If CanContinue Then

                    RawDataCSVAKFileDT = ReadCSVIntoDatatable(InputFile)

                    ' ReadCSVIntoDatatable returns Nothing on a parse error, so both that and a
                    ' file with no data rows end in the Else branch.
                    If RawDataCSVAKFileDT IsNot Nothing AndAlso RawDataCSVAKFileDT.Rows.Count > 0 Then

                        UpdateScreenLog("Το αρχείο περιέχει : " & RawDataCSVAKFileDT.Rows.Count.ToString, Color.Black)

                        UpdateScreenLog("Θα πραγματοποιηθεί φιλτράρισμα εγγραφών με κανόνα -->  ([New or Used Code] in ('Κ','Μ') AND [International Registration Date same as Registration Date] = '1')", Color.Black)

                        ' Keeps rows whose New or Used Code is 'Κ' or 'Μ' and whose
                        ' registration-date flag is '1'; if none match, nothing is written and the
                        ' method returns False without a message.
                        Dim RegistrationRows As DataRow() = RawDataCSVAKFileDT.Select("([New or Used Code] in ('Κ','Μ') AND [International Registration Date same as Registration Date] = '1')")

                        If RegistrationRows IsNot Nothing AndAlso RegistrationRows.Count > 0 Then

                            UpdateScreenLog("Οι εγγραφές που θα παραχθούν μετά απο φιλτράρισμα είναι : " & RegistrationRows.Count.ToString, Color.Black)

                            If Not Directory.Exists(Path.Combine(AKRegistrationSettingObject.MainDirectory, AKRegistrationSettingObject.ReformatDirectory)) Then
                                Directory.CreateDirectory(Path.Combine(AKRegistrationSettingObject.MainDirectory, AKRegistrationSettingObject.ReformatDirectory))
                                UpdateScreenLog("Δημιουργία φακέλου : " & AKRegistrationSettingObject.ReformatDirectory, Color.Black)
                            End If

                            ' A local that shadows the field; the name is the configured prefix
                            ' plus the input's base name, e.g. prefix "R_" and input "data.txt"
                            ' give "R_data.csv" under MainDirectory\ReformatDirectory.
                            Dim ReformattedFile As String = Path.Combine(AKRegistrationSettingObject.MainDirectory, AKRegistrationSettingObject.ReformatDirectory, AKRegistrationSettingObject.ReformatFileName & Path.GetFileNameWithoutExtension(InputFile) & ".csv")

                            If CreateOutPut(RegistrationRows, ReformattedFile) Then
                                UpdateScreenLog("Το αρχείο παράχθηκε στην παρακάτω διεύθυνση : " & ReformattedFile, Color.Black)
                                Me.ReformattedFile = ReformattedFile
                                OutPutFileExist = True
                            End If

                        End If
                    Else

                        CanContinue = False
                        UpdateScreenLog(">> Το αρχείο περιλαμβάνει κενές εγγραφές ! Η διαδικασία θα τερματιστεί !", Color.Red)

                    End If

                End If

            Else

                CanContinue = False
                UpdateScreenLog(">> Το αρχείο δεν υπάρχει σε αυτή την διεύθυνση : " & InputFile, Color.Red)

            End If

        Catch ex As Exception

            CanContinue = False
            UpdateScreenLog(">> Αδυναμία παραγωγής του αρχείου " & ex.Message, Color.Red)

        End Try

        ' Also reached after a caught error, so the wait cursor is restored in that case too.
        Cursor.Current = Cursors.Default
        Return OutPutFileExist

    End Function

    ''' <summary>
    ''' Parses the input into a table of string columns, one column per header field and one row per
    ''' non-empty line. Returns Nothing on any error, appending the message and the current line
    ''' number to Memo.
    ''' </summary>
    Public Function ReadCSVIntoDatatable(InputFileName As String) As DataTable

        Dim HeadersOfDatatable As String
        Dim Headers() As String
        Dim Result As Boolean = True
        Dim row As DataRow
        Dim FileReader As StreamReader
        Dim CurrentLineNumber As Integer
        Dim Linedata As String

        Try

            Dim TotalLines() As String
            Dim FileRawContent As String
            Dim dtOutput As New DataTable

            ' Code page 1253 is the Windows Greek encoding; the whole file is read at once and the
            ' reader closed before parsing.
            FileReader = New StreamReader(InputFileName, System.Text.Encoding.GetEncoding(1253))

            FileRawContent = FileReader.ReadToEnd
            CurrentLineNumber = 0

            FileReader.Close()
            FileReader.Dispose()

            ' Splitting on LF only leaves a trailing CR on CRLF lines, which the loop below
            ' strips.
            TotalLines = FileRawContent.Split(New Char() {vbLf}) 'Split lines with Char Enter
            ' The trimmed separator setting is converted to a Char, so only its first character
            ' splits fields.
            Headers = TotalLines(0).Split(New Char() {AKRegistrationSettingObject.MinistrySeparator.Trim})  'Split header with choosen Char

            HeaderOfMinistryFileFromIni = GetMinistryHeader(My.Settings.VehicleStatsConnectionString)

            ' When the first line differs from the header returned by the stored procedure, a
            ' warning goes to Memo and the file's own header names become the columns; otherwise
            ' the stored header names are used.
            If TotalLines(0).Trim <> HeaderOfMinistryFileFromIni.Trim Then
                Memo &= ">> Warning , Headers of File are not the same with Init.ini " & vbCrLf &
                        "File : " & TotalLines(0).Trim & vbCrLf &
                        "Init : " & HeaderOfMinistryFileFromIni.Trim
            Else
                Headers = HeaderOfMinistryFileFromIni.Split(New Char() {AKRegistrationSettingObject.MinistrySeparator.Trim})
            End If

            For Each HeaderOfFile As String In Headers
                ' Column names are trimmed; a repeated name makes Columns.Add throw, which ends
                ' the read with Nothing.
                dtOutput.Columns.Add(HeaderOfFile.Trim, GetType(String))
            Next

            Linedata = ""
            For Each line As String In TotalLines
                ' One-based count of lines seen, header included, reported in Memo when a line
                ' fails.
                CurrentLineNumber = CurrentLineNumber + 1
                row = dtOutput.NewRow

                ' Only a line equal to the stored header is skipped, so when the file's header
                ' differs from it, that line is loaded like a data line.
                If line.Replace(vbCr, "") <> HeaderOfMinistryFileFromIni Then
                    Linedata = line.Replace(vbCr, "")

                    If Not String.IsNullOrWhiteSpace(Linedata) Then
                        ' Reducing the line to its distinct characters and removing both
                        ' separators leaves nothing when the line holds only separators, e.g.
                        ' ";;;;" becomes ";" and then "", so such lines are skipped.
                        If KeepDistinctString(Linedata).Replace(AKRegistrationSettingObject.PaulesSeparator.Trim, "").Replace(AKRegistrationSettingObject.MinistrySeparator.Trim, "").Length <> 0 Then
                            ' A line with more fields than columns makes the ItemArray assignment
                            ' throw, which records CurrentLineNumber in Memo.
                            row.ItemArray = Linedata.Split(New Char() {AKRegistrationSettingObject.MinistrySeparator.Trim})
                            dtOutput.Rows.Add(row)
                        End If
                    End If
                End If
            Next

            Return dtOutput

        Catch ex As Exception

            Memo &= ">> Error : " & ex.Message & " Check at line number : " & CurrentLineNumber.ToString & vbCrLf
            Return Nothing

        End Try

    End Function

    ''' <summary>
    ''' Runs a stored procedure and returns the first column of its first row as the expected
    ''' header, or an empty string when it yields no row or NULL; connection and query errors are
    ''' thrown to the caller.
    ''' </summary>
    Private Function GetMinistryHeader(ByVal connectionString As String) As String

        Using conn As New SqlClient.SqlConnection(connectionString)
            Using cmd As New SqlClient.SqlCommand("dbo.CreateTheHeadersOfMinistryFileSP", conn)
                cmd.CommandType = CommandType.StoredProcedure
                conn.Open()

                Dim result As Object = cmd.ExecuteScalar()

                If result IsNot Nothing AndAlso result IsNot DBNull.Value Then
                    Return CStr(result)
                Else
                    Return String.Empty
                End If
            End Using
        End Using

    End Function

    ''' <summary>
    ''' Builds a case-insensitive map from two columns of the named view; NULL values become empty
    ''' strings. A repeated key, e.g. "Make" and "MAKE", logs the duplicate and returns Nothing.
    ''' </summary>
    Private Function LoadDictionaryFromView(connectionString As String, viewName As String, keyColumn As String, valueColumn As String) As Dictionary(Of String, String)

        LoadDictionaryFromView = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

        Using conn As New SqlClient.SqlConnection(connectionString)

            conn.Open()
            ' The view and column names are placed into the SQL text directly, so they must be
            ' valid identifiers.
            Dim query As String = $"SELECT {keyColumn}, {valueColumn} FROM {viewName}"

            Using cmd As New SqlClient.SqlCommand(query, conn)
                Using reader As SqlClient.SqlDataReader = cmd.ExecuteReader()
                    Dim IsValid As Boolean = True

                    ' And evaluates both sides, so one more Read runs before the loop sees IsValid
                    ' = False and stops.
                    While reader.Read() And IsValid

                        Dim key = reader(keyColumn).ToString()
                        Dim value = reader(valueColumn).ToString()

                        If LoadDictionaryFromView.ContainsKey(key) Then
                            IsValid = False
                            LoadDictionaryFromView = Nothing
                            UpdateScreenLog("Υπάρχουν διπλές περιγραφές στην κολώνα '[FieldName]' συγκεκριμένα το '" & key & "' από το View με όνομα " & viewName & vbCrLf & "Διορθώστε το πρόβλημα και ξαναδοκιμάστε.", Color.Red)
                        Else
                            LoadDictionaryFromView.Item(key) = value

                        End If
                    End While
                End Using
            End Using
        End Using

    End Function

    ''' <summary>
    ''' Writes a header line of the mapped output names, then one line per row with the values of
    ''' the mapped input columns; returns False on a write error.
    ''' </summary>
    Private Function CreateOutPut(InPutDataRow() As DataRow, Outputfile As String) As Boolean

        ' Opened before the Try with append False, so an existing file is overwritten and an error
        ' opening it is thrown to ConvertFile.
        Dim outputFileWriter As StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(Outputfile, False, System.Text.Encoding.GetEncoding(1253))

        Try

            Dim PublicCanContinue As Boolean = True
            Dim LineData As String = String.Empty
            ' Print Headers of OutPut file based on Mandatory Field
            '  A.[FieldName] IN (SELECT [StringExtracted] FROM Headers)
            For Each Value As String In ReleationsOfDictionary.Values
                LineData &= Value.ToString & AKRegistrationSettingObject.MinistrySeparator.Trim
            Next

            ' Remove drops the final character, the trailing separator; e.g. "A;B;" becomes "A;B".
            ' With an empty mapping the string is empty, Remove throws, and the method returns
            ' False.
            outputFileWriter.WriteLine(LineData.Remove(LineData.Length - 1))
            'Print Rows into file 
            LineData = String.Empty
            ' Keys and Values of an unchanged Dictionary enumerate in matching order, so each
            ' field lines up under its header.
            For Each DR As DataRow In InPutDataRow

                ' Each value goes under its own header column, in the header's order.
                For Each Key As String In ReleationsOfDictionary.Keys

                    ' A mapped column missing from the input still gets its separator, leaving an
                    ' empty field.
                    If DR.Table.Columns.Contains(Key) Then LineData &= DR(Key).ToString
                    LineData &= AKRegistrationSettingObject.MinistrySeparator.Trim

                Next

                outputFileWriter.WriteLine(LineData.Remove(LineData.Length - 1))
                LineData = String.Empty
            Next


            outputFileWriter.Close()

            Return True

        Catch ex As Exception

            outputFileWriter.Close()

            Return False

        End Try
    End Function

    ''' <summary>
    ''' Returns the input's characters in first-occurrence order without repeats, e.g. "abca;;"
    ''' gives "abc;"; an error, such as a Nothing input, gives an empty string.
    ''' </summary>
    Private Function KeepDistinctString(ByVal InputString As String) As String
        Try
            KeepDistinctString = String.Empty
            For index = 0 To InputString.Length - 1
                If KeepDistinctString.Contains(InputString(index)) = False Then
                    KeepDistinctString = KeepDistinctString + InputString(index)
                End If
            Next index
        Catch ex As Exception
            KeepDistinctString = String.Empty
        End Try
    End Function

End Class
