' Moves the vehicle rows ticked in NewDataAVGView into the AllRev store through two stored
' procedures, then shows the outcome in the grid. The update button first checks that every ticked
' row with an entry in UserSelectionsOnCellsDictionary has all five change flags accepted, and
' offers ChangesForm if not. Only then does it ask for confirmation. For each ticked row it builds
' a VehicleInfoFromTaxToAllRevClass, inserts it with InsertVehicleRecord and passes the returned
' ID to UpdateSpecificDailyTaxIDFromAllRevSP, with the grid's event handlers detached and
' reattached in a Finally block. The refresh button later sets NoCorrelationIsNeeded from whether
' each row now has an ID, with _suppressHandlers raised while it does so.
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Globalization
Imports Zuby.ADGV
Imports Color = System.Drawing.Color

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    Private Sub ToolStripUpdateAllRev_Click(sender As Object, e As EventArgs) Handles ToolStripUpdateAllRev.Click

        ' Set to False by the acceptance check or by the first failed insert; once False, the loop
        ' below skips every remaining row.
        Dim RecordUpdateSuccessful As Boolean = True
        Dim UpdatedCounter As Integer = 0   ' useful just to inform the user...
        ' Collects the UniqueID of every ticked row, whether or not it has a dictionary entry, so
        ' ChangesForm can highlight all of them.
        Dim ListOfIDThatNeedsManualCheck As New List(Of Integer)

        ' Starts True, so ticked rows without a dictionary entry never block the update; only an
        ' entry with one of its five flags False turns it False.
        Dim AllChanges As Boolean = True

        For Each row As DataGridViewRow In NewDataAVGView.Rows
            ' Convert.ToBoolean turns Nothing into False, so an uninitialised checkbox cell counts
            ' as not ticked.
            Dim IsMarkedAsAccepted As Boolean = Convert.ToBoolean(row.Cells("Selected").Value)
            If IsMarkedAsAccepted = True Then
                ListOfIDThatNeedsManualCheck.Add(row.Cells("UniqueID").Value)
                If UserSelectionsOnCellsDictionary.ContainsKey(row.Cells("UniqueID").Value) = True Then
                    Dim tup As Tuple(Of Boolean, Boolean, Boolean, Boolean, Boolean) = UserSelectionsOnCellsDictionary(row.Cells("UniqueID").Value).WhatIsChanged

                    ' And binds tighter than AndAlso, so this reads (AllChanges And Item1) AndAlso
                    ' Item2 ... Item5; it stays True only while every flag of every checked entry
                    ' is True, e.g. flags True,True,False,True,True make it False for the rest of
                    ' the loop.
                    AllChanges = AllChanges And tup.Item1 AndAlso tup.Item2 AndAlso tup.Item3 AndAlso tup.Item4 AndAlso tup.Item5

                End If
            End If
        Next

        ' Nothing is written while any ticked row still has unconfirmed changes; the user may only
        ' inspect those rows.
        If AllChanges = False Then
            RecordUpdateSuccessful = False
            MSG = "Δεν έχουν γίνει αποδεκτές οι εγγραφές για τις οποίες χρειάζεται να γίνει επιβεβαίωση από τον χρήστη." & vbNewLine &
                    vbNewLine & "Δεν μπορεί να γίνει κάποια ενημέρωση στον βασικό πίνακα AllRev." & vbNewLine & vbNewLine &
                    "Επιθυμείτε να δείτε σε ποίες εγγραφές πρέπει να γίνει επιβεβαίωση ? "

            ' With MsgBoxStyle.YesNo the user can decline to view the records.
            Dim res = MsgBox(MSG, MsgBoxStyle.YesNo + MsgBoxStyle.Critical, "Επιλογή από τον χρήστη")

            ' The full prompt text is logged under the UpdatingAllRevDataFromTaxData code,
            ' whichever answer the user gives.
            LoggingRepositoryObject.LogMessage(Now, LoggingReferenceCode.UpdatingAllRevDataFromTaxData.ToString, MSG)

            If res = vbYes Then

                ChangesFormInstance = New ChangesForm

                ' ChangesForm is given the dictionary and, after Show(Me) has displayed it as an
                ' owned window, the list of ticked IDs to highlight.
                ChangesFormInstance.UserSelectionsOnCellsDictionary = UserSelectionsOnCellsDictionary
                ChangesFormInstance.Show(Me)
                ChangesFormInstance.HighLightItMultipleEntries(ListOfIDThatNeedsManualCheck)

            End If

        End If

        If RecordUpdateSuccessful = True Then

            ' The count is taken from the grid again for the prompt; a count of 1 picks the
            ' singular wording "εγγραφής", any other count the plural.
            Dim TempCounter = NewDataAVGView.Rows.Cast(Of DataGridViewRow)().Count(Function(r) Convert.ToBoolean(r.Cells("Selected").Value))

            MSG = "Έχει γίνει επιλογή για προσθήκη " & TempCounter.ToString & If(TempCounter = 1, " εγγραφής", " εγγραφών") &
                    " στην βάση δεδομένων All Revision. " & vbNewLine & vbNewLine &
                    "Επιβεβαιώστε για να συνεχίσετε την διαδικασία ενημέρωσης της βάσης δεδομένων All Revision με τα νέα στοιχεία από το Υπουργείο." & vbNewLine & vbNewLine &
                    "Πατήστε OK για να συνεχίσετε ή Ακύρωση για να σταματήσετε την διαδικασία."


            ' OkCancel lets the user stop before anything is written; only vbOK proceeds.
            Dim myres As MsgBoxResult = MsgBox(MSG, MsgBoxStyle.OkCancel + MsgBoxStyle.Critical, "Επιλογή από τον χρήστη")

            LoggingRepositoryObject.LogMessage(DateTime.Now, LoggingReferenceCode.UpdatingAllRevDataFromTaxData.ToString, MSG)

            If myres = vbOK Then

                ' These handlers are detached because the loop writes Selected, ID and other cells
                ' in code; the matching AddHandler calls in Finally restore them even when an
                ' exception or the early Return leaves the loop.
                RemoveHandler NewDataAVGView.DataBindingComplete, AddressOf Me.NewDataAVGView_DataBindingComplete
                RemoveHandler NewDataAVGView.CellValueChanged, AddressOf NewDataAVGView_CellValueChanged
                RemoveHandler NewDataAVGView.CurrentCellDirtyStateChanged, AddressOf NewDataAVGView_CurrentCellDirtyStateChanged
                RemoveHandler NewDataAVGView.CellContentClick, AddressOf NewDataAVGView_CellContentClick
                RemoveHandler NewDataAVGView.DataError, AddressOf NewDataAVGView_DataError
                Try

                For Each myrow As DataGridViewRow In NewDataAVGView.Rows
                    ' Scheme should be extended with new columns
                    If myrow.IsNewRow = False And RecordUpdateSuccessful = True Then

                        Dim SelectCondition As Boolean = False

                        ' Nothing is tested first so Convert.ToBoolean only sees a real value.
                        If Not myrow.Cells("Selected").Value Is Nothing Then
                            If Convert.ToBoolean(myrow.Cells("Selected").Value) = True Then
                                SelectCondition = True
                            End If
                        End If

                        ' if selected insert, otherwise do nothing
                        If SelectCondition = True Then

                            ' Construct a new ID
                            Dim NewTempID As New VehicleInfoFromTaxToAllRevClass

                            ' Country is the first three characters of the factory code parsed as
                            ' an integer and turned back into text, which drops leading zeros:
                            ' "00734" gives "007", then 7, then "7". A non-numeric prefix makes
                            ' CInt throw.
                            NewTempID.Country = CInt(Mid(myrow.Cells("Κωδικός Εργοστασίου").Value, 1, 3)).ToString
                            ' Factory is the last two characters of the same code, e.g. "00734"
                            ' gives "34"; a code shorter than two characters makes Substring
                            ' throw.
                            NewTempID.Factory = myrow.Cells("Κωδικός Εργοστασίου").Value.Substring(myrow.Cells("Κωδικός Εργοστασίου").Value.Length - 2)

                            NewTempID.Code = myrow.Cells("Κωδικός Τύπου").Value.ToString
                            NewTempID.TypeVal = myrow.Cells("OriginalΚωδικόςΟχήματος").Value.ToString
                            NewTempID.TypeForReporting = myrow.Cells("Κωδικός Οχήματος").Value.ToString

                            ' Make, Model and Range, like the code columns above and Doors below,
                            ' are read with .ToString without a Nothing check, so these cells must
                            ' hold a value.
                            NewTempID.Make = myrow.Cells("Make").Value.ToString
                            NewTempID.Model = myrow.Cells("Model").Value.ToString
                            NewTempID.Range = myrow.Cells("Range").Value.ToString

                            ' CC, GVW and Seats fall back to 0 when the cell is Nothing, empty or
                            ' not numeric; "1598" becomes 1598 and "n/a" becomes 0. The ?. keeps a
                            ' Nothing value from throwing.
                            NewTempID.CC = If(String.IsNullOrEmpty(myrow.Cells("Κυλινδρισμός").Value?.ToString()) OrElse IsNumeric(myrow.Cells("Κυλινδρισμός").Value) = False, 0, CInt(myrow.Cells("Κυλινδρισμός").Value))
                            NewTempID.GVW = If(String.IsNullOrEmpty(myrow.Cells("Μεικτό Βάρος").Value?.ToString()) OrElse IsNumeric(myrow.Cells("Μεικτό Βάρος").Value) = False, 0, CInt(myrow.Cells("Μεικτό Βάρος").Value))
                            NewTempID.Seats = If(String.IsNullOrEmpty(myrow.Cells("Αριθμός Επιβατών").Value?.ToString()) OrElse IsNumeric(myrow.Cells("Αριθμός Επιβατών").Value) = False, 0, CInt(myrow.Cells("Αριθμός Επιβατών").Value))
                            NewTempID.Doors = myrow.Cells("Πόρτες").Value.ToString

                            ' Fuel goes through CInt and back to text, so "03" is stored as "3".
                            NewTempID.Fuel = CInt(myrow.Cells("Κωδικός Καυσίμου").Value).ToString
                            ' The registration date cell is converted to DateTime at this call, so
                            ' a value that cannot convert throws here rather than inside
                            ' GetMonthYearCodeFor4x4.
                            NewTempID.V4x4 = GetMonthYearCodeFor4x4(myrow.Cells("Ημερομηνία Ταξινόμησης").Value)
                            ' Every record inserted by this loop gets the fixed NewUSED value "Κ".
                            NewTempID.NewUSED = "Κ"
                            NewTempID.ImportedFromFile = myrow.Cells("ImportedFromFile").Value.ToString

                            ' A result of 0 means no code could be obtained, and that ends the
                            ' whole run.
                            Dim UpdatedFromAllRevCodeTemp As Integer = NewTempID.UserUpdatedDataFromUpdatedFromAllRevCode()

                            If UpdatedFromAllRevCodeTemp = 0 Then
                                UpdateStatusLabel(1, "⚠Αδυναμία λυψης κωδικού από τον πίνακα κατά την εκτέλεση της εντολής 'UserUpdatedDataFromUpdatedFromAllRevCode'", Color.IndianRed)
                                ' Return leaves the Sub from inside Try: Finally still reattaches
                                ' the handlers, but the highlighting, the Refresh button, the
                                ' SelectAllCHK reset and the final count message are skipped, and
                                ' rows inserted earlier stay inserted.
                                Return
                            End If

                            ' Returns the new AllRev ID, or -1 when the procedure gives back no
                            ' value.
                            Dim tempid = InsertVehicleRecord(My.Settings.VehicleStatsConnectionString, NewTempID)

                            ' Insert and follow-up update use separate connections, so an insert
                            ' that succeeds is kept even when the update returns 0; the counter
                            ' grows only by what the update reports.
                            If Not tempid = -1 Then
                                ' only if the previous command was successfull (id is not null)... 
                                UpdatedCounter += UpdateSpecificDailyTaxIDFromAllRevSP(My.Settings.VehicleStatsConnectionString, NewTempID, tempid, UpdatedFromAllRevCodeTemp)

                                ' Since the loop inserts only ticked rows, clearing Selected here
                                ' means a repeated run skips this row.
                                If NewDataAVGView.Columns.Contains("Selected") = True Then myrow.Cells("Selected").Value = False

                                ' A bound row is changed through its DataRowView so the values
                                ' reach the underlying DataRow; writing the cells is the path for
                                ' an unbound grid and only happens when an ID column exists.
                                If TypeOf myrow.DataBoundItem Is DataRowView Then
                                    Dim drv As DataRowView = CType(myrow.DataBoundItem, DataRowView)
                                    ' Set values in a bind-safe way
                                    drv("ID") = tempid
                                    drv("Selected") = False

                                    ' These two statements should replaced by the use of optional columns - but in this use case is overkilled...

                                    drv("GeneralIssues") = LoggingReferenceCode.UpdatingAllRevDataFromTaxData
                                    ' Together with GeneralIssues these fields record that the row
                                    ' came through this transfer, with the code used and the time
                                    ' of the update.
                                    drv("UpdatedFromAllRevCode") = UpdatedFromAllRevCodeTemp
                                    drv("UpdatedFromAllRevDate") = Now()
                                    drv("Κωδικός Οχήματος") = NewTempID.TypeForReporting

                                    ' EndEdit commits the DataRowView edit so the DataRow holds
                                    ' the new values before the next grid row is handled.
                                    drv.EndEdit()
                                Else

                                    If NewDataAVGView.Columns.Contains("ID") = True Then
                                        myrow.Cells("ID").Value = tempid
                                        myrow.Cells("Selected").Value = False
                                        myrow.Cells("GeneralIssues").Value = LoggingReferenceCode.UpdatingAllRevDataFromTaxData
                                        myrow.Cells("UpdatedFromAllRevCode").Value = UpdatedFromAllRevCodeTemp
                                        myrow.Cells("UpdatedFromAllRevDate").Value = Now
                                        myrow.Cells("Κωδικός Οχήματος").Value = NewTempID.TypeForReporting  ' At this point it becames the same...
                                    End If
                                End If

                                ' When a BindingSource sits behind the grid it also ends its edit,
                                ' so grid and source agree.
                                Dim bs = TryCast(NewDataAVGView.DataSource, BindingSource)
                                If bs IsNot Nothing Then bs.EndEdit()

                            Else

                                ' On a failed insert only GeneralIssues is marked; ID stays empty,
                                ' so the Refresh logic later gives this row DBNull in
                                ' NoCorrelationIsNeeded.
                                If TypeOf myrow.DataBoundItem Is DataRowView Then
                                    Dim drv As DataRowView = CType(myrow.DataBoundItem, DataRowView)
                                    ' Set values in a bind-safe way
                                    drv("GeneralIssues") = GeneralError.UnableToUpdateAllRevs
                                    drv.EndEdit()
                                Else
                                    If NewDataAVGView.Columns.Contains("ID") = True Then
                                        myrow.Cells("GeneralIssues").Value = GeneralError.UnableToUpdateAllRevs
                                    End If
                                End If

                                Dim bs = TryCast(NewDataAVGView.DataSource, BindingSource)
                                If bs IsNot Nothing Then bs.EndEdit()

                                ' Greys the row so the failure is visible; its Selected tick is
                                ' left as it was.
                                myrow.DefaultCellStyle.BackColor = Color.LightGray

                                ' Makes the loop skip all further rows; rows already inserted
                                ' remain.
                                RecordUpdateSuccessful = False

                                UpdateStatusLabel(1, "Αδυναμία εισαγωγής εγγραφής στον Allrev.", Color.LightCoral)
                            End If
                        End If
                    End If
                Next

                ' Runs once after the loop, using the date chosen for the daily data.
                HighlightRows(NewDataAVGView, "NoCorrelationIsNeeded", _SelectedDateFromDailyTax)

                ' Refresh is enabled only after a completed run; it sets NoCorrelationIsNeeded
                ' from the IDs just written.
                ToolStripRefresh.Enabled = True

                Finally
                ' Runs on exceptions and on the early Return alike, so the grid is never left
                ' without these handlers after this Sub.
                AddHandler NewDataAVGView.DataBindingComplete, AddressOf Me.NewDataAVGView_DataBindingComplete
                AddHandler NewDataAVGView.CellValueChanged, AddressOf NewDataAVGView_CellValueChanged
                AddHandler NewDataAVGView.CurrentCellDirtyStateChanged, AddressOf NewDataAVGView_CurrentCellDirtyStateChanged
                AddHandler NewDataAVGView.CellContentClick, AddressOf NewDataAVGView_CellContentClick
                AddHandler NewDataAVGView.DataError, AddressOf NewDataAVGView_DataError
                End Try

                ' Clears the select-all box once the run has completed.
                SelectAllCHK.Checked = False

                ' Reports the summed results of UpdateSpecificDailyTaxIDFromAllRevSP, which need
                ' not equal the number of inserted rows.
                UpdateStatusLabel(1, "Ενημερώθηκαν : " & UpdatedCounter.ToString & " εγγραφές στο αρχείο ταξινόμησης.", Color.LightGreen)

            End If

        End If

    End Sub

    ''' <summary>
    ''' Builds a month-year code: the uppercase English month abbreviation from the invariant
    ''' culture followed by the two-digit year, e.g. March of a year ending in 07 gives "MAR07". An
    ''' empty result is later sent as SQL NULL by the insert routines.
    ''' </summary>
    Public Function GetMonthYearCodeFor4x4(inputDate As DateTime) As String

        Dim result As String = String.Empty

        Try
            Dim monthAbbreviation As String = inputDate.ToString("MMM", CultureInfo.InvariantCulture).ToUpper()
            Dim yearPart As String = inputDate.ToString("yy")

            result = monthAbbreviation & yearPart

        Catch ex As Exception
            ' Any formatting error yields an empty string instead of an exception.
            result = String.Empty
        End Try

        Return result

    End Function

#Region "Routines for data insertions and modifications..."

    ''' <summary>
    ''' Calls InsertDataFromDailyTaxToAllRevsSP with the record's fields and returns the first
    ''' column of its first result row as an integer. It returns -1 when there is no such value or
    ''' it is NULL. Connection and SQL errors are not caught and reach the caller.
    ''' </summary>
    Public Function InsertVehicleRecord(connStr As String, v As VehicleInfoFromTaxToAllRevClass) As Integer

        Using conn As New SqlConnection(connStr)
            Using cmd As New SqlCommand("dbo.InsertDataFromDailyTaxToAllRevsSP", conn)

                cmd.CommandType = CommandType.StoredProcedure

                ' A blank or whitespace-only value is sent as DBNull so the procedure receives SQL
                ' NULL instead of an empty string; CType to Object gives both branches of If a
                ' common type.
                cmd.Parameters.AddWithValue("@COUNTRY", If(String.IsNullOrWhiteSpace(v.Country), DBNull.Value, CType(v.Country, Object)))
                cmd.Parameters.AddWithValue("@FACTORY", If(String.IsNullOrWhiteSpace(v.Factory), DBNull.Value, CType(v.Factory, Object)))
                cmd.Parameters.AddWithValue("@CODE", If(String.IsNullOrWhiteSpace(v.Code), DBNull.Value, CType(v.Code, Object)))
                cmd.Parameters.AddWithValue("@TYPE", If(String.IsNullOrWhiteSpace(v.TypeVal), DBNull.Value, CType(v.TypeVal, Object)))
                cmd.Parameters.AddWithValue("@TYPE_FOR_REPORTING", If(String.IsNullOrWhiteSpace(v.TypeForReporting), DBNull.Value, CType(v.TypeForReporting, Object)))
                cmd.Parameters.AddWithValue("@MAKE", If(String.IsNullOrWhiteSpace(v.Make), DBNull.Value, CType(v.Make, Object)))
                cmd.Parameters.AddWithValue("@MODEL", If(String.IsNullOrWhiteSpace(v.Model), DBNull.Value, CType(v.Model, Object)))
                cmd.Parameters.AddWithValue("@RANGE", If(String.IsNullOrWhiteSpace(v.Range), DBNull.Value, CType(v.Range, Object)))

                cmd.Parameters.AddWithValue("@CC", If(String.IsNullOrWhiteSpace(v.CC), DBNull.Value, CType(v.CC, Object)))
                cmd.Parameters.AddWithValue("@GVW", If(String.IsNullOrWhiteSpace(v.GVW), DBNull.Value, CType(v.GVW, Object)))
                cmd.Parameters.AddWithValue("@SEATS", If(String.IsNullOrWhiteSpace(v.Seats), DBNull.Value, CType(v.Seats, Object)))
                cmd.Parameters.AddWithValue("@DOORS", If(String.IsNullOrWhiteSpace(v.Doors), DBNull.Value, CType(v.Doors, Object)))

                cmd.Parameters.AddWithValue("@FUEL", If(String.IsNullOrWhiteSpace(v.Fuel), DBNull.Value, CType(v.Fuel, Object)))
                cmd.Parameters.AddWithValue("@V4x4", If(String.IsNullOrWhiteSpace(v.V4x4), DBNull.Value, CType(v.V4x4, Object)))
                cmd.Parameters.AddWithValue("@NewUSED", If(String.IsNullOrWhiteSpace(v.NewUSED), DBNull.Value, CType(v.NewUSED, Object)))

                ' The connection opens only after all parameters are built; Using disposes command
                ' and connection even when ExecuteScalar throws.
                conn.Open()

                Dim result = cmd.ExecuteScalar()
                ' E.g. a scalar of 4182 returns 4182, while no row or NULL returns -1, which the
                ' caller treats as a failed insert.
                Return If(result Is Nothing OrElse result Is DBNull.Value, -1, Convert.ToInt32(result))

            End Using
        End Using

    End Function


    ''' <summary>
    ''' Sends the same fifteen field parameters as the insert, plus the new AllRev ID and the update
    ''' code, to UpdateSpecificDailyTaxIDFromAllRevSP. Its scalar result comes back as an integer,
    ''' and the caller adds it to the updated-records counter.
    ''' </summary>
    Public Function UpdateSpecificDailyTaxIDFromAllRevSP(connStr As String, v As VehicleInfoFromTaxToAllRevClass, NewID As Integer, UpdatedFromAllRevCode As Integer) As Integer

        Using conn As New SqlConnection(connStr)
            Using cmd As New SqlCommand("dbo.UpdateSpecificDailyTaxIDFromAllRevSP", conn)

                cmd.CommandType = CommandType.StoredProcedure

                cmd.Parameters.AddWithValue("@COUNTRY", If(String.IsNullOrWhiteSpace(v.Country), DBNull.Value, CType(v.Country, Object)))
                cmd.Parameters.AddWithValue("@FACTORY", If(String.IsNullOrWhiteSpace(v.Factory), DBNull.Value, CType(v.Factory, Object)))
                cmd.Parameters.AddWithValue("@CODE", If(String.IsNullOrWhiteSpace(v.Code), DBNull.Value, CType(v.Code, Object)))
                cmd.Parameters.AddWithValue("@TYPE", If(String.IsNullOrWhiteSpace(v.TypeVal), DBNull.Value, CType(v.TypeVal, Object)))
                cmd.Parameters.AddWithValue("@TYPE_FOR_REPORTING", If(String.IsNullOrWhiteSpace(v.TypeForReporting), DBNull.Value, CType(v.TypeForReporting, Object)))
                cmd.Parameters.AddWithValue("@MAKE", If(String.IsNullOrWhiteSpace(v.Make), DBNull.Value, CType(v.Make, Object)))
                cmd.Parameters.AddWithValue("@MODEL", If(String.IsNullOrWhiteSpace(v.Model), DBNull.Value, CType(v.Model, Object)))
                cmd.Parameters.AddWithValue("@RANGE", If(String.IsNullOrWhiteSpace(v.Range), DBNull.Value, CType(v.Range, Object)))

                cmd.Parameters.AddWithValue("@CC", If(String.IsNullOrWhiteSpace(v.CC), DBNull.Value, CType(v.CC, Object)))
                cmd.Parameters.AddWithValue("@GVW", If(String.IsNullOrWhiteSpace(v.GVW), DBNull.Value, CType(v.GVW, Object)))
                cmd.Parameters.AddWithValue("@SEATS", If(String.IsNullOrWhiteSpace(v.Seats), DBNull.Value, CType(v.Seats, Object)))
                cmd.Parameters.AddWithValue("@DOORS", If(String.IsNullOrWhiteSpace(v.Doors), DBNull.Value, CType(v.Doors, Object)))

                cmd.Parameters.AddWithValue("@FUEL", If(String.IsNullOrWhiteSpace(v.Fuel), DBNull.Value, CType(v.Fuel, Object)))
                cmd.Parameters.AddWithValue("@V4x4", If(String.IsNullOrWhiteSpace(v.V4x4), DBNull.Value, CType(v.V4x4, Object)))
                cmd.Parameters.AddWithValue("@NewUSED", If(String.IsNullOrWhiteSpace(v.NewUSED), DBNull.Value, CType(v.NewUSED, Object)))

                ' NewID and the code are passed as plain values and are never turned into NULL.
                cmd.Parameters.AddWithValue("@NewID", NewID)
                cmd.Parameters.AddWithValue("@UpdatedFromAllRevCode", UpdatedFromAllRevCode)

                conn.Open()

                Dim result = cmd.ExecuteScalar()
                ' The 0 default means a missing or NULL result adds nothing to the caller's
                ' counter.
                Return If(result Is Nothing OrElse result Is DBNull.Value, 0, Convert.ToInt32(result))

            End Using
        End Using

    End Function

#End Region

    ''' <summary>
    ''' Recomputes NoCorrelationIsNeeded for each live row of the grid's DataView, True where the
    ''' row has an ID and DBNull where it has none. Handler suppression, a commit and one manual
    ''' DataBindingComplete call make the grid redraw once.
    ''' </summary>
    Private Sub ToolStripRefresh_Click(sender As Object, e As EventArgs) Handles ToolStripRefresh.Click

        ' Reset in Finally, so even the early Return when no DataView is found clears it again.
        _suppressHandlers = True  ' guard against handlers reacting to programmatic changes

        ' BindingSource if you have one behind the grid

        Dim bs = TryCast(NewDataAVGView.DataSource, BindingSource)

        Dim dv As DataView

        Dim rows As List(Of DataRow)

        Dim cm As CurrencyManager

        Try

            ' The DataView is taken either from behind a BindingSource or straight from the grid's
            ' DataSource; any other source type ends the Sub.
            If bs IsNot Nothing Then
                dv = TryCast(bs.List, DataView)
            Else
                dv = TryCast(NewDataAVGView.DataSource, DataView)
            End If

            ' Returning here still runs Finally, including the manual DataBindingComplete call.
            If dv Is Nothing Then Return

            ' Rows are copied into a list first, so changing a column the view sorts or filters on
            ' cannot reorder the view while it is being walked.
            rows = dv.Cast(Of DataRowView)().Select(Function(drv) drv.Row).ToList()

            ' 1) mutate data (no events fired if handlers are suppressed)

            For Each dr In rows
                ' Deleted and detached rows are skipped because reading their current values would
                ' throw.
                If dr.RowState = DataRowState.Deleted OrElse dr.RowState = DataRowState.Detached Then Continue For
                Dim has = Not dr.IsNull("ID")
                ' E.g. a row with ID 4182 gets True; a row whose ID is NULL, such as one whose
                ' insert failed, gets DBNull.
                dr("NoCorrelationIsNeeded") = If(has, True, DBNull.Value)        ' True -> has entry, DBNull -> no entry
            Next

            ' 2) push changes in two hops: grid <-> binding source, then commit
            If bs IsNot Nothing Then cm = TryCast(Me.BindingContext(bs), CurrencyManager)

            ' Commits any pending cell edit and, if the source is a binding source, may raise ListChanged
            NewDataAVGView.EndEdit()

            ' Commits the edit to the data in the CurrencyManager, including the underlying data source

            If bs IsNot Nothing Then bs.EndEdit()

        Finally
            ' Notifications are switched back on and binding resumed so the grid follows the
            ' source again after the bulk change.
            If bs IsNot Nothing Then

                ' Resume notifications by default (default state).
                bs.RaiseListChangedEvents = True

                bs.ResumeBinding()

            End If

            NewDataAVGView.ResumeLayout()
            ' Cleared before the manual call below, so DataBindingComplete runs with handlers
            ' active again.
            _suppressHandlers = False

            ' 3) Manually refresh column/visuals once

            NewDataAVGView_DataBindingComplete(NewDataAVGView, New DataGridViewBindingCompleteEventArgs(ListChangedType.Reset))

        End Try

    End Sub

    ''' <summary>
    ''' True only when the key has a dictionary entry and all five WhatIsChanged flags are True. A
    ''' missing key gives False, whereas in the update button's check a ticked row without an entry
    ''' does not block.
    ''' </summary>
    Private Function AllChanged(key As Integer) As Boolean

        If UserSelectionsOnCellsDictionary.ContainsKey(key) = False Then Return False

        Dim tup As Tuple(Of Boolean, Boolean, Boolean, Boolean, Boolean) = UserSelectionsOnCellsDictionary(key).WhatIsChanged

        ' AndAlso stops at the first False flag.
        Return tup.Item1 AndAlso tup.Item2 AndAlso tup.Item3 AndAlso tup.Item4 AndAlso tup.Item5

    End Function

End Class
