Imports System.Data.SqlClient
Imports System.Globalization
Imports System.IO

Partial Public Class MainForm
    Inherits Form

    Private Sub ToolStripUpdateAllRev_Click(sender As Object, e As EventArgs) Handles ToolStripUpdateAllRev.Click

        'Πρωτα ελέγχω αν έχουν γίνει επιλογές στον πίνακα των δεδομένων με τα στοιχεία από το υπουργείο. 
        'Για να είναι εντάξει το πέρασμα στην ενημέρωσης της βάσης δεδομένων με τα στοιχεία του AllRev, 
        'ο χρήστης θα πρεπει να έχει τσεκάρει στον πίνακα τουλαχιστον ένα αντικείμενο


        'Απαγορεύεται Αντικείμενο με Αποφασισμένο Κωδικό Τύπου (ds) το πεδίο Κωδικός Οχήματος να είναι συμπληρωμένο
        'με τον ΤΥΠΟ_ΚΩΔΙΚΟΣ του πίνακα CarTypeCode. Εκεί, πρέπει να αποφασίζεται ο ΤΥΠΟ_ΠΡΟΣ_ΧΡΗΣΗ του οχήματος


        'Αν ο χρήστης επιθυμεί να αλλάξει αυτόν τον κωδικό, θα πρεπεί είτε να καταχωρήσει τον  πρώτο ΚΕΝΟ κωδικό είτε να 
        'αλλάξει κάποια άλλη χαρακτηριστικά του οχήματος όπως : 
        'Αριθμός Αξόνων, Αριθμός Τροχών, Πόρτες, Υποστήριξη WD με το κουμπί της επεξεργαίας WD

        'Στο ανωτέρω Διαλογικό Παράθυρο, για να είναι εντάξει το πέρασμα στην ενημέρωσης της βάσης δεδομένων με τα στοιχεία του AllRev, 
        'απαγορεύται να έχουν επιλεγεί για ανανέωση πεδία στον πίνακα που στον ΤΥΠΟΣ_ΚΩΔΙΚΟΣ δεν έχει πάρει τελική απόφαση 

        Dim UpdateAllRevFromDailyTaxData As Boolean = True

        'Πρώτα ελέγχω αν ο ΤΥΠΟΣ_ΚΩΔΙΚΟΣ είναι Fixed για όλες τις επιλεγμένες εγγραφές
        Dim RecordsThatHaveFixedTypeCodeNumber As Integer = 0
        For Each Item As DataGridViewRow In Me.NewDataAVGView.Rows
            If Item.IsNewRow Then Continue For
            If UpdateAllRevFromDailyTaxData = False Then Exit For


            'Αν τα εν λόγω αντικείμενα έχουν τιμή στο TypesMatchList τότε αυτά θέλουν ενημέρωση και ΔΕΝ ΕΧΟΥΝ ΚΩΔΙΚΟ ΤΥΠΟΥ 
            Dim PassedSelected = False

            ' A Nothing value counts as unticked.
            If Item.Cells("Selected").Value IsNot Nothing AndAlso Convert.ToBoolean(Item.Cells("Selected").Value) Then PassedSelected = True

            If PassedSelected Then

                ' A selected row must have a vehicle code value. Trim lets padded codes match the
                ' dictionary keys.
                Dim CarCode As String = Item.Cells("Κωδικός Οχήματος").Value.ToString.Trim

                ' A selected row is rejected only when its trimmed code is a key mapped to False.
                ' Codes missing from EditableCarTypeCode pass, and the match is exact and
                ' case-sensitive.
                Dim HasValueOnTypesDictionaryFromCarTypeCodeModule As Boolean = EditableCarTypeCode.Keys.Any(Function(key) key = CarCode AndAlso EditableCarTypeCode.Item(key) = False)


                If HasValueOnTypesDictionaryFromCarTypeCodeModule Then
                    ' Unticking here, before any insert, keeps these rows out of the count below
                    ' and out of the insert loop. They stay unticked even if the user then
                    ' cancels.
                    Item.Cells("Selected").Value = False
                    RecordsThatHaveFixedTypeCodeNumber += 1
                End If

            End If

        Next

        If RecordsThatHaveFixedTypeCodeNumber > 0 Then

            MSG = "Από τις εγγραφές που επιλέξατε για ανανέωση στον πίνακα Allrev, οι " & RecordsThatHaveFixedTypeCodeNumber.ToString &
                  " εξ αυτών δεν πληρούν τις προϋποθέσεις για εισαγωγή, καθώς εκκρεμούν διορθώσεις στην αλλαγή κωδικού οχήματος." &
                  vbCrLf & vbCrLf &
                  "Παρακαλούμε προβείτε στις απαραίτητες διορθώσεις, προκειμένου να καταστεί δυνατή η εισαγωγή και των συγκεκριμένων εγγραφών στο σύστημα." &
                  vbCrLf & vbCrLf &
                  "Το σύστημα έχει ήδη αναιρέσει αυτόματα την επιλογή σας." & vbCrLf & vbCrLf &
                  "Με την επιλογή του κουμπιού «OK», το σύστημα θα συνεχίσει την επεξεργασία για τις υπόλοιπες εγγραφές." &
                  " Με την επιλογή «Cancel», η διαδικασία θα τερματιστεί για το σύνολο των εγγραφών."

            ' OK goes on with the rows still ticked. Cancel stops the whole run, including the
            ' report below.
            Dim InputSelection = MsgBox(MSG, vbExclamation Or vbOKCancel Or vbCritical, "Επιλογή από τον χρήστη")

            'Καταγράφω την επιλογή του χρήστη για την συγκεκριμένη ενέργεια
            LoggingRepositoryObject.LogMessage(Date.Now, LoggingReferenceCode.UpdatingAllRevDataFromTaxData.ToString, MSG)

            If InputSelection = vbOK Then
                UpdateAllRevFromDailyTaxData = True
            Else
                UpdateAllRevFromDailyTaxData = False
            End If

        Else
            UpdateAllRevFromDailyTaxData = True
        End If


        If UpdateAllRevFromDailyTaxData Then


            ' This count is taken after the first loop has unticked the rejected rows, so it
            ' covers only rows that will be attempted. A Nothing cell counts as unticked.
            Dim NumberOfSelectedRecords = Me.NewDataAVGView.Rows.Cast(Of DataGridViewRow).Count(Function(r) Convert.ToBoolean(r.Cells("Selected").Value))



            MSG = "Έχει γίνει επιλογή για προσθήκη " & NumberOfSelectedRecords.ToString & If(NumberOfSelectedRecords = 1, " εγγραφής", " εγγραφών") & " στην βάση δεδομένων All Revision. " & vbCrLf & vbCrLf &
          "Επιβεβαιώστε για να συνεχίσετε την διαδικασία ενημέρωσης της βάσης δεδομένων All Revision με τα νέα στοιχεία από το Υπουργείο." & vbCrLf & vbCrLf &
          "Πατήστε OK για να συνεχίσετε ή Ακύρωση για να σταματήσετε την διαδικασία."


            Dim InputSelection = MsgBox(MSG, vbOKCancel Or vbCritical, "Επιλογή από τον χρήστη")

            'Καταγράφω την επιλογή του χρήστη για την συγκεκριμένη ενέργεια
            LoggingRepositoryObject.LogMessage(Date.Now, LoggingReferenceCode.UpdatingAllRevDataFromTaxData.ToString, MSG)

            If InputSelection = vbOK Then

                ' The loop writes Selected, ID and other cells, and with these handlers detached
                ' those writes do not run them. Every handler removed here is added back after the
                ' loop, so the two lists must stay in step.
                RemoveHandler NewDataAVGView.DataBindingComplete, AddressOf NewDataAVGView_DataBindingComplete
                RemoveHandler NewDataAVGView.CellValueChanged, AddressOf NewDataAVGView_CellValueChanged
                RemoveHandler NewDataAVGView.CurrentCellDirtyStateChanged, AddressOf NewDataAVGView_CurrentCellDirtyStateChanged
                RemoveHandler NewDataAVGView.CellContentClick, AddressOf NewDataAVGView_CellContentClick
                RemoveHandler NewDataAVGView.DataError, AddressOf NewDataAVGView_DataError


                UpdateStatusLabel(1, "Ενημέρωση πίνακα AllRev ... παρακαλώ περιμένετε", Color.Azure)

                ' Lets the status label repaint before the loop, which runs on the UI thread.
                Application.DoEvents()

                Dim TotalRecordsAdded As Integer = 0
                Try

                For Each Item As DataGridViewRow In Me.NewDataAVGView.Rows
                    If Item.IsNewRow Then Continue For
                    ' A failed insert sets the flag to False, so the loop stops at the next row.
                    ' Rows already inserted are not rolled back.
                    If UpdateAllRevFromDailyTaxData = False Then Exit For


                    'Αν τα εν λόγω αντικείμενα έχουν τιμή στο TypesMatchList τότε αυτά θέλουν ενημέρωση και ΔΕΝ ΕΧΟΥΝ ΚΩΔΙΚΟ ΤΥΠΟΥ 
                    Dim PassedSelected = False

                    If Item.Cells("Selected").Value IsNot Nothing AndAlso Convert.ToBoolean(Item.Cells("Selected").Value) Then PassedSelected = True

                    If PassedSelected Then

                        ' Country is the first three characters of the factory code as a number,
                        ' and Factory is its last two. For example, "04512" gives Country "45" and
                        ' Factory "12". The factory code must be at least two characters long and
                        ' start with three digits, or this line throws.
                        Dim v As New VehicleInfoFromTaxToAllRevClass With {
                                        .Country = CInt(Mid(Item.Cells("Κωδικός Εργοστασίου").Value, 1, 3)).ToString,
                                        .Factory = Item.Cells("Κωδικός Εργοστασίου").Value.Substring(Item.Cells("Κωδικός Εργοστασίου").Value.Length - 2),
                                        .Code = Item.Cells("Κωδικός Τύπου").Value.ToString,
                                        .TypeVal = Item.Cells("OriginalΚωδικόςΟχήματος").Value.ToString,
                                        .TypeForReporting = Item.Cells("Κωδικός Οχήματος").Value.ToString(),
                                        .Make = Item.Cells("Make").Value.ToString(),
                                        .Model = Item.Cells("Model").Value.ToString(),
                                        .Range = Item.Cells("Range").Value.ToString(),
                                        .CC = If(String.IsNullOrEmpty(Item.Cells("Κυλινδρισμός").Value?.ToString()) OrElse Not IsNumeric(Item.Cells("Κυλινδρισμός").Value), 0, CInt(Item.Cells("Κυλινδρισμός").Value)),
                                        .GVW = If(String.IsNullOrEmpty(Item.Cells("Μεικτό Βάρος").Value?.ToString()) OrElse Not IsNumeric(Item.Cells("Μεικτό Βάρος").Value), 0, CInt(Item.Cells("Μεικτό Βάρος").Value)),
                                        .Seats = If(String.IsNullOrEmpty(Item.Cells("Αριθμός Επιβατών").Value?.ToString()) OrElse Not IsNumeric(Item.Cells("Αριθμός Επιβατών").Value), 0, CInt(Item.Cells("Αριθμός Επιβατών").Value)),
                                        .Doors = Item.Cells("Πόρτες").Value.ToString(),
                                        .Fuel = CInt(Item.Cells("Κωδικός Καυσίμου").Value).ToString(),
                                        .V4x4 = GetMonthYearCodeFor4x4(CDate(Item.Cells("Ημερομηνία Ταξινόμησης").Value)),
                                        .NewUSED = "Κ",
                                        .ImportedFromFile = Item.Cells("ImportedFromFile").Value.ToString()
                                    }

                        Dim UpdatedFromAllRevCode As Integer = v.UserUpdatedDataFromUpdatedFromAllRevCode()

                        If UpdatedFromAllRevCode = 0 Then
                            UpdateStatusLabel(1, "⚠Αδυναμία λυψης κωδικού από τον πίνακα κατά την εκτέλεση της εντολής 'UserUpdatedDataFromUpdatedFromAllRevCode'", Color.IndianRed)
                            Exit Sub
                        End If


                        ' -1 is the only failure value, and InsertVehicleRecord returns it after
                        ' any exception.
                        Dim NewID As Integer = InsertVehicleRecord(My.Settings.VehicleStatsConnectionString, v)

                        If NewID <> -1 Then

                            ' Each row is unticked right after its insert. If the loop stops on a
                            ' later row and the user runs the update again, this row is not
                            ' inserted a second time.
                            If NewDataAVGView.Columns.Contains("Selected") Then Item.Cells("Selected").Value = False

                            ' TotalRecordsAdded sums what the update procedure returns, which is 0
                            ' when it returns nothing. The final figure therefore counts updated
                            ' tax rows rather than inserts.
                            Try
                                TotalRecordsAdded += UpdateSpecificDailyTaxIDFromAllRevSP(My.Settings.VehicleStatsConnectionString, v, NewID, UpdatedFromAllRevCode)
                            Catch ex As Exception
                                UpdateAllRevFromDailyTaxData = False
                                UpdateStatusLabel(2, "⚠ Αδυναμία εκτέλεσης εντολής (UpdateSpecificDailyTaxIDFromAllRevSP) λόγω προβλήματος : " & ex.Message, Color.IndianRed)
                            End Try

                            'Αφού έγινε όλη η διαδικασία ΦΟΡΤΩΜΑΤΟΣ και παραγωγής των νεων εγγραφών στην Βάση 
                            'ΚΑΝΩ UPDATE ΚΑΙ ΤΟΝ ΠΙΝΑΚΑ ΤΩΝ ΕΓΓΡΑΦΩΝ ΤΩΝ ΟΧΗΜΑΤΩΝ ΑΠΟ ΤΟ ΤΑΧΙΣ (DAILYTAXDATA) 
                            'Εφόσον έχει γίνει εισαγωγή του αντιστοιχου αντικειμένου καθώς και των νέων στοιχείων του όχήματος, από τον ΤΑΧΙΣ, 
                            'στον πίνακα των εγγραφών της AllRev_20 (ALLREVISIONS) 
                            'Αυτό θα πρέπει να συμβενί ΜΟΝΟ μετα την ΕΠΙΤΥΧΗΣ εγγραφή του αντικειμένου στον πίνακα AllRev_20

                            'Αν έχει καταχωρηθεί η εγγραφή στον Allrev τότε ενημερώνω και την εγγραφή στον πίνακα των δεδομένων του Υπουργείου
                            If TypeOf Item.DataBoundItem Is DataRowView Then

                                ' Writing through the DataRowView puts the values in the
                                ' underlying table, so they survive filtering and rebinding of the
                                ' grid. EndEdit commits them.
                                Dim RowView As DataRowView = DirectCast(Item.DataBoundItem, DataRowView)
                                RowView("ID") = NewID
                                RowView("Selected") = False
                                RowView("GeneralIssues") = LoggingReferenceCode.UpdatingAllRevDataFromTaxData
                                RowView("UpdatedFromAllRevCode") = UpdatedFromAllRevCode
                                RowView("UpdatedFromAllRevDate") = Now

                                'Ενημερώνω και την τιμη του Κωδικος Οχήματος μέσα στον πίνακα του τακτικού αρχείου (DailyTaxData) για να φαίνεται 
                                'ποιο είναι το αντιστοιχισμένο όχημα, που ενημερώθηκε και ο αντίστοιχος πίνακας στην AllRev_20
                                RowView("Κωδικός Οχήματος") = v.TypeForReporting
                                RowView.EndEdit()

                            Else

                                ' Without a bound DataRowView the cells are written directly, and
                                ' only when the grid has an ID column.
                                If NewDataAVGView.Columns.Contains("ID") Then
#Disable Warning BC42016 ' Έγινε μετατροπή από τον τύπο "Integer" στον τύπο "Object"
                                    Item.Cells("ID").Value = NewID
#Enable Warning BC42016 ' Έγινε μετατροπή από τον τύπο "Integer" στον τύπο "Object"
                                    Item.Cells("Selected").Value = False
#Disable Warning BC42016 ' Έγινε μετατροπή από τον τύπο "Integer" στον τύπο "Object"
                                    Item.Cells("UpdatedFromAllRevCode").Value = UpdatedFromAllRevCode
#Enable Warning BC42016 ' Έγινε μετατροπή από τον τύπο "Integer" στον τύπο "Object"
                                    Item.Cells("UpdatedFromAllRevDate").Value = Now

                                    'Ενημερώνω και την τιμη του Κωδικος Οχήματος μέσα στον πίνακα του τακτικού αρχείου (DailyTaxData) για να φαίνεται 
                                    'ποιο είναι το αντιστοιχισμένο όχημα, που ενημερώθηκε και ο αντίστοιχος πίνακας στην AllRev_20
                                    Item.Cells("Κωδικός Οχήματος").Value = v.TypeForReporting
                                End If

                            End If

                            ' This commits any pending edit of the bound source, so the grid and
                            ' its data agree before the next row.
                            Dim bindingSource As BindingSource = TryCast(NewDataAVGView.DataSource, BindingSource)
                            If bindingSource IsNot Nothing Then bindingSource.EndEdit()

                        Else

                            If TypeOf Item.DataBoundItem Is DataRowView Then

                                Dim RowView As DataRowView = DirectCast(Item.DataBoundItem, DataRowView)
                                RowView("GeneralIssues") = GeneralError.UnableToUpdateAllRevs
                                RowView.EndEdit()

                            Else

                                If NewDataAVGView.Columns.Contains("ID") Then
                                    Item.Cells("GeneralIssues").Value = GeneralError.UnableToUpdateAllRevs
                                End If

                            End If

                            Dim bindingSource As BindingSource = TryCast(NewDataAVGView.DataSource, BindingSource)
                            If bindingSource IsNot Nothing Then bindingSource.EndEdit()

                            ' The grey row marks where processing stopped. The False flag ends the
                            ' loop and skips the report.
                            Item.DefaultCellStyle.BackColor = Color.LightGray
                            UpdateAllRevFromDailyTaxData = False

                            UpdateStatusLabel(1, "Αδυναμία εισαγωγής εγγραφής στον Allrev.", Color.LightCoral)
                            Application.DoEvents()

                        End If

                    End If

                Next

                'Aν εχουν γίνει προσθήκες τότε κάνω highlight τα αντικείμενα
                HighlightRows(NewDataAVGView, "NoCorrelationIsNeeded", _SelectedDateFromDailyTax)

                ToolStripRefresh.Enabled = True

                Finally
                AddHandler NewDataAVGView.DataBindingComplete, AddressOf NewDataAVGView_DataBindingComplete
                AddHandler NewDataAVGView.CellValueChanged, AddressOf NewDataAVGView_CellValueChanged
                AddHandler NewDataAVGView.CurrentCellDirtyStateChanged, AddressOf NewDataAVGView_CurrentCellDirtyStateChanged
                AddHandler NewDataAVGView.CellContentClick, AddressOf NewDataAVGView_CellContentClick
                AddHandler NewDataAVGView.DataError, AddressOf NewDataAVGView_DataError
                End Try

                SelectAllCHK.Checked = False


                UpdateStatusLabel(1, "Ενημερώθηκαν : " & TotalRecordsAdded.ToString & " εγγραφές στο αρχείο ταξινόμησης.", Color.LightGreen)

                Application.DoEvents()

                If UpdateAllRevFromDailyTaxData Then MessageBox.Show("Η ενημέρωση των εγγραφών στον AllRev ολοκληρώθηκε με επιτυχία.", "Επιτυχία", MessageBoxButtons.OK, MessageBoxIcon.Information)

            Else
                UpdateAllRevFromDailyTaxData = False
            End If

        End If

        ' The flag is still True here only when the user chose OK at each prompt and no insert
        ' failed.
        If UpdateAllRevFromDailyTaxData Then

            UpdateStatusLabel(1, "Παραγωγή Report μεταβολών για τις εγγραφές που έγιναν εισαγωγή στον AllRev  ... παρακαλώ περιμένετε", Color.Azure)

            Application.DoEvents()

            ChangesFormInstance = New ChangesForm

            ChangesFormInstance.UserSelectionsOnCellsDictionary = UserSelectionsOnCellsDictionary


            ChangesFormInstance.LoadDictionaryIntoGrid()


            ' The timestamp runs to the second, e.g. 20240315_143005.
            Dim FullFilename As String = "ReportOfChangesDuringUpdateOnAllRev_" & Date.Now.ToString("yyyyMMdd_HHmmss") & ".xlsx"

            Dim fullPath As String = Path.Combine(ExportDirectoryOfChangesCommitedBeforeUpdatingAllRev, FullFilename)

            ' CreateDirectory does nothing when the folder already exists, so it runs on every
            ' export.
            Directory.CreateDirectory(ExportDirectoryOfChangesCommitedBeforeUpdatingAllRev)

            Dim bresult = ChangesFormInstance.ExportDataGridViewToExcel(ChangesFormInstance.ChangesDGV, fullPath, False)

            If bresult Then
                UpdateStatusLabel(2, "Επιτυχία εξαγωγής Report μεταβολών κατά την εισαγωγή στον AllRev : " & fullPath, Color.LightGreen)
                Application.DoEvents()
            End If

        End If

    End Sub

    ''' <summary>
    ''' Returns the month abbreviation and the two-digit year, e.g. 15 March 2024 gives "MAR24". Any
    ''' exception yields an empty string, which InsertVehicleRecord sends as NULL.
    ''' </summary>
    Function GetMonthYearCodeFor4x4(inputDate As Date) As String

        Dim retString As String = String.Empty

        Try
            ' Get month name in English, upper case (e.g., "JAN")
            Dim monthName As String = inputDate.ToString("MMM", CultureInfo.InvariantCulture).ToUpper()

            ' Get 2-digit year
            Dim yearShort As String = inputDate.ToString("yy")

            retString = monthName & yearShort

        Catch ex As Exception
            retString = String.Empty
        End Try

        Return retString

    End Function

    ''' <summary>
    ''' Returns the first column of the procedure's first row as the new ID, or -1 on any exception.
    ''' The exception is reported in the status bar rather than thrown. Blank or whitespace strings
    ''' go to the procedure as NULL.
    ''' </summary>
    Function InsertVehicleRecord(connStr As String, v As VehicleInfoFromTaxToAllRevClass) As Integer
        Dim NewID As Integer = -1

        Try
            Using conn As New SqlConnection(connStr)
                Using cmd As New SqlCommand("dbo.InsertDataFromDailyTaxToAllRevsSP", conn)
                    cmd.CommandType = CommandType.StoredProcedure

                    cmd.Parameters.AddWithValue("@COUNTRY", If(Not String.IsNullOrWhiteSpace(v.Country), v.Country, DBNull.Value))
                    cmd.Parameters.AddWithValue("@FACTORY", If(Not String.IsNullOrWhiteSpace(v.Factory), v.Factory, DBNull.Value))
                    cmd.Parameters.AddWithValue("@CODE", If(Not String.IsNullOrWhiteSpace(v.Code), v.Code, DBNull.Value))
                    cmd.Parameters.AddWithValue("@TYPE", If(Not String.IsNullOrWhiteSpace(v.TypeVal), v.TypeVal, DBNull.Value))
                    cmd.Parameters.AddWithValue("@TYPE_FOR_REPORTING", If(Not String.IsNullOrWhiteSpace(v.TypeForReporting), v.TypeForReporting, DBNull.Value))
                    cmd.Parameters.AddWithValue("@MAKE", If(Not String.IsNullOrWhiteSpace(v.Make), v.Make, DBNull.Value))
                    cmd.Parameters.AddWithValue("@MODEL", If(Not String.IsNullOrWhiteSpace(v.Model), v.Model, DBNull.Value))
                    cmd.Parameters.AddWithValue("@RANGE", If(Not String.IsNullOrWhiteSpace(v.Range), v.Range, DBNull.Value))
                    cmd.Parameters.AddWithValue("@CC", If(String.IsNullOrWhiteSpace(v.CC), DBNull.Value, v.CC))
                    cmd.Parameters.AddWithValue("@GVW", If(String.IsNullOrWhiteSpace(v.GVW), DBNull.Value, v.GVW))
                    cmd.Parameters.AddWithValue("@SEATS", If(String.IsNullOrWhiteSpace(v.Seats), DBNull.Value, v.Seats))

                    cmd.Parameters.AddWithValue("@DOORS", If(Not String.IsNullOrWhiteSpace(v.Doors), v.Doors, DBNull.Value))
                    cmd.Parameters.AddWithValue("@FUEL", If(Not String.IsNullOrWhiteSpace(v.Fuel), v.Fuel, DBNull.Value))
                    cmd.Parameters.AddWithValue("@V4x4", If(Not String.IsNullOrWhiteSpace(v.V4x4), v.V4x4, DBNull.Value))
                    cmd.Parameters.AddWithValue("@NewUSED", If(Not String.IsNullOrWhiteSpace(v.NewUSED), v.NewUSED, DBNull.Value))

                    conn.Open()

                    Dim result = cmd.ExecuteScalar()
                    ' When the procedure returns no row, Convert.ToInt32(Nothing) gives 0, not -1.
                    NewID = Convert.ToInt32(result)

                End Using
            End Using

        Catch ex As Exception
            ' Restores the handler flag and the cursor, so a failed insert does not leave the form
            ' in its busy state.
            _suppressHandlers = False
            Cursor.Current = Cursors.Default
            UpdateStatusLabel(2, "⚠ Αδυναμία εκτέλεσης εντολής (InsertVehicleRecord) λόγω προβλήματος : " & ex.Message, Color.IndianRed)
            NewID = -1
        End Try

        Return NewID
    End Function

    ''' <summary>
    ''' Sends the same fields as the insert, plus the new ID and the code. Returns the procedure's
    ''' scalar as a count, or 0 when it is NULL or missing. Exceptions are not caught here and reach
    ''' the caller.
    ''' </summary>
    Public Function UpdateSpecificDailyTaxIDFromAllRevSP(connStr As String, v As VehicleInfoFromTaxToAllRevClass, NewID As Integer, UpdatedFromAllRevCode As Integer) As Integer

        Using conn As New SqlConnection(connStr)
            Using cmd As New SqlCommand("dbo.UpdateSpecificDailyTaxIDFromAllRevSP", conn)
                cmd.CommandType = CommandType.StoredProcedure


                cmd.Parameters.AddWithValue("@COUNTRY", If(Not String.IsNullOrWhiteSpace(v.Country), v.Country, DBNull.Value))
                cmd.Parameters.AddWithValue("@FACTORY", If(Not String.IsNullOrWhiteSpace(v.Factory), v.Factory, DBNull.Value))
                cmd.Parameters.AddWithValue("@CODE", If(Not String.IsNullOrWhiteSpace(v.Code), v.Code, DBNull.Value))
                cmd.Parameters.AddWithValue("@TYPE", If(Not String.IsNullOrWhiteSpace(v.TypeVal), v.TypeVal, DBNull.Value))
                cmd.Parameters.AddWithValue("@TYPE_FOR_REPORTING", If(Not String.IsNullOrWhiteSpace(v.TypeForReporting), v.TypeForReporting, DBNull.Value))
                cmd.Parameters.AddWithValue("@MAKE", If(Not String.IsNullOrWhiteSpace(v.Make), v.Make, DBNull.Value))
                cmd.Parameters.AddWithValue("@MODEL", If(Not String.IsNullOrWhiteSpace(v.Model), v.Model, DBNull.Value))
                cmd.Parameters.AddWithValue("@RANGE", If(Not String.IsNullOrWhiteSpace(v.Range), v.Range, DBNull.Value))

                cmd.Parameters.AddWithValue("@CC", If(String.IsNullOrWhiteSpace(v.CC), DBNull.Value, v.CC))
                cmd.Parameters.AddWithValue("@GVW", If(String.IsNullOrWhiteSpace(v.GVW), DBNull.Value, v.GVW))
                cmd.Parameters.AddWithValue("@SEATS", If(String.IsNullOrWhiteSpace(v.Seats), DBNull.Value, v.Seats))

                cmd.Parameters.AddWithValue("@DOORS", If(Not String.IsNullOrWhiteSpace(v.Doors), v.Doors, DBNull.Value))
                cmd.Parameters.AddWithValue("@FUEL", If(Not String.IsNullOrWhiteSpace(v.Fuel), v.Fuel, DBNull.Value))
                cmd.Parameters.AddWithValue("@V4x4", If(Not String.IsNullOrWhiteSpace(v.V4x4), v.V4x4, DBNull.Value))
                cmd.Parameters.AddWithValue("@NewUSED", If(Not String.IsNullOrWhiteSpace(v.NewUSED), v.NewUSED, DBNull.Value))

                cmd.Parameters.AddWithValue("@NewID", NewID)
                cmd.Parameters.AddWithValue("@UpdatedFromAllRevCode", UpdatedFromAllRevCode)

                conn.Open()

                Dim result = cmd.ExecuteScalar()

                If result Is Nothing OrElse result Is DBNull.Value Then
                    Return 0
                End If

                Return Convert.ToInt32(result)

            End Using
        End Using
    End Function


End Class
