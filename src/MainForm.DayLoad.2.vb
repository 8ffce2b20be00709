' Loads the vehicle rows for a chosen daily-tax date into NewDataAVGView, after a stored procedure
' has reconciled vehicle codes, and prepares the grid so that only the "Selected" checkbox column
' can be edited. HandleDailyTaxDate detaches the grid's four event handlers, clears status and
' styling, drops the columns tagged "ManuallyImported" by CreateNewColumns, binds the new table
' and sends each row through AddChangesToWhatISChangedDictionary, which locks rows that already
' have an ID and records rule flags for the rest. The handlers are attached again before the
' method leaves, and each handler returns at once while _suppressHandlers is True. Once rows
' exist, rule execution starts automatically or after a prompt, and the checkbox handlers then
' keep the update button and a selection count in step with the user's ticks.
Imports System.Globalization
Imports Zuby.ADGV

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form


#Region "All Rev New Data Region"
    ''' <summary>
    ''' Gets and Handles the daily tax for the specific day and compare with AllRev.
    ''' </summary>
    Private Sub HandleDailyTaxDate()
        Dim GetDataFromSystemDataTable As New DataTable
        Dim DateGettedFromUserSelection As Date? = Nothing
        Dim MakeFunctionAbortFunctionsAfter As Boolean = True 'All functions will execute If True.
        ' Stays an empty table unless the vehicle-code update succeeds, so the row check before
        ' binding finds nothing to show when that step fails.
        Dim GetAnyAvaliableNewVehicleFromAllRevsDatatable As New DataTable
        Try

            Cursor = SavedCursor
            Cursor = Cursors.WaitCursor


            ' A starting value only; the date parse below replaces it, and the failure branch sets
            ' it to Nothing before it is passed on to GetAnyAvaliableNewVehicleFromAllRevs.
            DateGettedFromUserSelection = Date.Now

            ' The grid handlers are detached while the grid is rebuilt, so rebinding, column
            ' removal and the Selected values written by the code do not run the selection logic.
            ' They are attached again after the Try block, or before the early exit when no rows remain.
            RemoveHandler NewDataAVGView.CellValueChanged, AddressOf NewDataAVGView_CellValueChanged
            RemoveHandler NewDataAVGView.CurrentCellDirtyStateChanged, AddressOf NewDataAVGView_CurrentCellDirtyStateChanged
            RemoveHandler NewDataAVGView.CellContentClick, AddressOf NewDataAVGView_CellContentClick
            RemoveHandler NewDataAVGView.DataError, AddressOf NewDataAVGView_DataError

            ' Both status slots are cleared before slot 1 shows the wait text, so messages from an
            ' earlier load do not remain on screen.
            UpdateStatusLabel(1, "", Control.DefaultBackColor)
            UpdateStatusLabel(2, "", Control.DefaultBackColor)
            StatusLabel.Text = "Παρακαλώ περιμένετε ... Γίνεται ανάκτηση δεδομένων."
            UpdateStatusLabel(1, StatusLabel.Text, Color.LightGreen)

            ' Unchecked here and checked again only after the new rows are bound, so the
            ' checkbox's change to True happens against the fresh data.
            ViewRecordsNeededForCorrelationsCHK.Checked = False
            NewDataAVGView.ClearSelection()
            ' Both row styles are reset to the grid's default style so colours from a previous
            ' load do not carry over; HighlightRows applies highlighting again after binding.
            NewDataAVGView.RowsDefaultCellStyle = NewDataAVGView.DefaultCellStyle
            NewDataAVGView.AlternatingRowsDefaultCellStyle = NewDataAVGView.DefaultCellStyle
            GetDataFromWeb(SettingsObject.WebAddress.Trim, Nothing)

            ' ToolStripUpdateAllRev is enabled again only by NewDataAVGView_CellValueChanged, once
            ' at least one row is ticked.
            ToolStripUpdateAllRev.Enabled = False
            ToolStripRefresh.Enabled = False

            ' The grid and the binding source are unbound first, so that AutoGenerateColumns
            ' rebuilds the columns from the new table.
            NewDataAVGView.DataSource = Nothing
            NewDataBindingSource.DataSource = Nothing


            ' Walks backwards because RemoveAt shifts later columns down; with tagged columns at
            ' indexes 2 and 3, a forward walk would remove index 2 and then skip the column that
            ' moved into it.
            For k = NewDataAVGView.Columns.Count - 1 To 0 Step -1

                Dim col = NewDataAVGView.Columns(k)


                ' Columns with no Tag are skipped before Equals is called; only columns created by
                ' CreateNewColumns carry the "ManuallyImported" tag.
                If col.Tag IsNot Nothing Then
                    If col.Tag.Equals("ManuallyImported") Then
                        col.Dispose()                        ' προαιρετικά: καθαρίζει resources
                        NewDataAVGView.Columns.RemoveAt(k)
                    End If
                End If
            Next


            Dim ConverationIsSuccessful As Boolean = True
            ' The exact pattern needs two-digit day, then month, then four-digit year, separated
            ' by slashes; the invariant culture keeps "/" literal whatever the user's regional
            ' settings are.
            If Date.TryParseExact(_SelectedDateFromDailyTaxString.ToString.Trim, "dd/MM/yyyy", CultureInfo.InvariantCulture, DateTimeStyles.None, DateGettedFromUserSelection) Then
                ConverationIsSuccessful = True
            Else
                ' On failure the flag stays True and the load goes on without a date; the status
                ' line and a message box tell the user.
                ConverationIsSuccessful = True
                DateGettedFromUserSelection = Nothing
                UpdateStatusLabel(1, $"⚠Αδυναμία αλλαγής της ημερομηνίας ({_SelectedDateFromDailyTaxString.ToString.Trim}), σε τύπο dd/mm/YYYY, αλλά η διαδικασία θα συνεχιστεί μιας και η ημερομηνία δεν επηρεάζει το Report.{ErrorModuleLog}", Color.LightYellow)
                MsgBox($"Αδυναμία αλλαγής της ημερομηνίας ({_SelectedDateFromDailyTaxString.ToString.Trim}), σε τύπο dd/mm/YYYY, η διαδικασία όμως θα συνεχιστεί κανονικά μιας και η επιλογή της ημερομηνίας επηρεάζει το Report.", vbInformation, "Ενημέρωση χρήστη")
            End If


            If ConverationIsSuccessful Then
                Dim myfileinfo As New VehicleInfoFromTaxToAllRevClass

                ' The returned ID becomes the "UpdatedFromAllRevCode" parameter of
                ' UpdateSpecificDailyTaxFromAllRevSP just below.
                Dim ResultID As Integer = myfileinfo.UpdatingDailyTaxKvdikosOximatosFromCarCode() ' Λήψη ID για ενημέρωση της 'dbo.UpdateSpecificDailyTaxFromAllRevSP'

                If IsNumeric(ResultID) Then
                    Dim BoolAnswer As String = String.Empty 'Update Daily Tax Records From All Rev To Fix CarCode When Is necessery.
                    ' A non-empty BoolAnswer after this call is read as the error text, and in
                    ' that case the returned table is not examined.
                    Dim MySQLData As DataTable = ExecuteSPToDataTable(BoolAnswer, "UpdateSpecificDailyTaxFromAllRevSP", "UpdatedFromAllRevCode", CType(ResultID, Object))
                    If Not String.IsNullOrEmpty(BoolAnswer) Then
                        ConverationIsSuccessful = False
                        UpdateStatusLabel(1, $"⚠Αδυναμία εκτέλεσης της ExecuteSPToDataTableSP {BoolAnswer.ToString}{ErrorModuleLog}", Color.IndianRed)
                    Else
                        ' Success needs a table that is not Nothing, has at least one row and
                        ' contains a "RowsUpdated" column; zero rows or a missing column are
                        ' handled like a failure and block the load.
                        If MySQLData IsNot Nothing AndAlso MySQLData.Rows.Count > 0 AndAlso MySQLData.Columns.Contains("RowsUpdated") Then
                            ConverationIsSuccessful = True
                        Else
                            ConverationIsSuccessful = False
                        End If
                    End If
                    If Not ConverationIsSuccessful Then
                        UpdateStatusLabel(1, $"⚠Αδυναμία εκτέλεσης ενημέρωσης κωδικών οχημάτων !", Color.IndianRed)
                    End If
                Else
                    ConverationIsSuccessful = False
                    UpdateStatusLabel(1, $"⚠Αδυναμία λήψης κωδικού για ενημέρωση της UpdateSpecificDailyTaxFromAllRevSP.{ErrorModuleLog}", Color.IndianRed)
                End If
                If ConverationIsSuccessful Then
                    ' Reached only after the code update succeeded, so new vehicles are read after
                    ' vehicle codes were corrected; the date argument may be Nothing when parsing
                    ' failed.
                    GetAnyAvaliableNewVehicleFromAllRevsDatatable = GetAnyAvaliableNewVehicleFromAllRevs(DateGettedFromUserSelection)
                    UpdateStatusLabel(1, "", Control.DefaultBackColor)
                End If


            End If


            If ConverationIsSuccessful Then

                ' A Nothing or empty result skips binding and shows the "no files for this date"
                ' message in status slot 2.
                If GetAnyAvaliableNewVehicleFromAllRevsDatatable IsNot Nothing AndAlso GetAnyAvaliableNewVehicleFromAllRevsDatatable.Rows.Count > 0 Then

                    ' Recreated on every load so that entries keyed by UniqueID from an earlier
                    ' date do not remain; AddChangesToWhatISChangedDictionary fills it further
                    ' down.
                    UserSelectionsOnCellsDictionary = New Dictionary(Of Integer, CarRulesClass) 'Δημιουργία Dictionary Για Safe Update Των Rows.


                    ' Removed before binding so that no grid column is generated for it.
                    If GetAnyAvaliableNewVehicleFromAllRevsDatatable.Columns.Contains("ROWNUMBER") Then
                        GetAnyAvaliableNewVehicleFromAllRevsDatatable.Columns.Remove("ROWNUMBER")
                    End If
                    ' Each extra column is added only when absent, which avoids a duplicate-column
                    ' exception if the table already carries it; existing rows hold DBNull in
                    ' these columns until other code fills them.
                    If Not GetAnyAvaliableNewVehicleFromAllRevsDatatable.Columns.Contains("WebFuelType") Then GetAnyAvaliableNewVehicleFromAllRevsDatatable.Columns.Add("WebFuelType", GetType(String))
                    If Not GetAnyAvaliableNewVehicleFromAllRevsDatatable.Columns.Contains("WebCategoryCharging") Then GetAnyAvaliableNewVehicleFromAllRevsDatatable.Columns.Add("WebCategoryCharging", GetType(String))
                    If Not GetAnyAvaliableNewVehicleFromAllRevsDatatable.Columns.Contains("CanFuelBeAltered") Then GetAnyAvaliableNewVehicleFromAllRevsDatatable.Columns.Add("CanFuelBeAltered", GetType(Boolean))
                    If Not GetAnyAvaliableNewVehicleFromAllRevsDatatable.Columns.Contains("Kwatt") Then GetAnyAvaliableNewVehicleFromAllRevsDatatable.Columns.Add("Kwatt", GetType(Integer))
                    If Not GetAnyAvaliableNewVehicleFromAllRevsDatatable.Columns.Contains("GeneralIssues") Then GetAnyAvaliableNewVehicleFromAllRevsDatatable.Columns.Add("GeneralIssues", GetType(String))
                    If Not GetAnyAvaliableNewVehicleFromAllRevsDatatable.Columns.Contains("RuleID") Then GetAnyAvaliableNewVehicleFromAllRevsDatatable.Columns.Add("RuleID", GetType(Integer))
                    If Not GetAnyAvaliableNewVehicleFromAllRevsDatatable.Columns.Contains("LoggingIssues") Then GetAnyAvaliableNewVehicleFromAllRevsDatatable.Columns.Add("LoggingIssues", GetType(String))
                    If Not GetAnyAvaliableNewVehicleFromAllRevsDatatable.Columns.Contains("IssuesInformation") Then GetAnyAvaliableNewVehicleFromAllRevsDatatable.Columns.Add("IssuesInformation", GetType(String))
                    If Not GetAnyAvaliableNewVehicleFromAllRevsDatatable.Columns.Contains("SeekingInfosFromWebTao") Then GetAnyAvaliableNewVehicleFromAllRevsDatatable.Columns.Add("SeekingInfosFromWebTao", GetType(Object))
                    ' Ensure the "Selected" column exists
                    If Not GetAnyAvaliableNewVehicleFromAllRevsDatatable.Columns.Contains("Selected") Then
                        ' DefaultValue gives rows added later False instead of DBNull, which the
                        ' checkbox settings below and Convert.ToBoolean in the value-changed
                        ' handler depend on.
                        Dim selectedColumn As New DataColumn("Selected", GetType(Boolean))
                        selectedColumn.DefaultValue = False
                        GetAnyAvaliableNewVehicleFromAllRevsDatatable.Columns.Add(selectedColumn)
                    End If
                    GetAnyAvaliableNewVehicleFromAllRevsDatatable.Columns("Selected").SetOrdinal(0)


                    NewDataBindingSource.DataSource = GetAnyAvaliableNewVehicleFromAllRevsDatatable

                    ' With auto-generation a Boolean column becomes a DataGridViewCheckBoxColumn,
                    ' which the TryCast on "Selected" below relies on.
                    NewDataAVGView.AutoGenerateColumns = True
                    NewDataAVGView.DataSource = NewDataBindingSource
                    NewDataAVGView.ReadOnly = False
                    ' EditOnEnter makes a checkbox cell editable as soon as it becomes current, so
                    ' one click toggles it.
                    NewDataAVGView.EditMode = DataGridViewEditMode.EditOnEnter


                    For Each col As DataGridViewColumn In NewDataAVGView.Columns
                        ' Every column except "Selected" (compared ignoring case) becomes
                        ' read-only; a cell is read-only if its column or its row is, so clearing
                        ' the row flags next leaves the column setting in control.
                        col.ReadOnly = Not String.Equals(col.Name, "Selected", StringComparison.OrdinalIgnoreCase)
                    Next

                    For Each row As DataGridViewRow In NewDataAVGView.Rows
                        row.ReadOnly = False
                    Next

                    ' Specifically handle the "Selected" column
                    If NewDataAVGView.Columns.Contains("Selected") Then
                        ' TryCast gives Nothing when the column is not a checkbox column, and the
                        ' settings are then skipped.
                        Dim CheckBoxColumnOfSelectedColumn = TryCast(NewDataAVGView.Columns("Selected"), DataGridViewCheckBoxColumn)
                        If CheckBoxColumnOfSelectedColumn IsNot Nothing Then
                            CheckBoxColumnOfSelectedColumn.ValueType = GetType(Boolean)
                            ' Two-state mode with explicit True/False values and a False NullValue
                            ' makes a DBNull cell show as unticked and makes toggles write
                            ' Booleans into the Boolean data column.
                            CheckBoxColumnOfSelectedColumn.ThreeState = False
                            CheckBoxColumnOfSelectedColumn.TrueValue = True
                            CheckBoxColumnOfSelectedColumn.FalseValue = False
                            CheckBoxColumnOfSelectedColumn.DefaultCellStyle.NullValue = False
                            CheckBoxColumnOfSelectedColumn.ReadOnly = False
                        End If
                    End If
                    ' hide some columns
                    With NewDataAVGView
                        ' Hidden columns stay bound because AddChangesToWhatISChangedDictionary
                        ' reads UniqueID, OriginalMake, OriginalModel and OriginalRange from the
                        ' row cells.
                        If .Columns.Contains("ImportedFromFile") Then .Columns("ImportedFromFile").Visible = False
                        If .Columns.Contains("Deactivated") Then .Columns("Deactivated").Visible = False
                        If .Columns.Contains("DeactivatedAt") Then .Columns("DeactivatedAt").Visible = False
                        If .Columns.Contains("NoCorrelationIsNeeded") Then .Columns("NoCorrelationIsNeeded").Visible = False
                        If .Columns.Contains("SeekingInfosFromWebTao") Then .Columns("SeekingInfosFromWebTao").Visible = True

                        If .Columns.Contains("OriginalΚωδικόςΟχήματος") Then .Columns("OriginalΚωδικόςΟχήματος").Visible = False
                        If .Columns.Contains("OriginalMake") Then .Columns("OriginalMake").Visible = False
                        If .Columns.Contains("OriginalModel") Then .Columns("OriginalModel").Visible = False
                        If .Columns.Contains("OriginalRange") Then .Columns("OriginalRange").Visible = False
                        If .Columns.Contains("OriginalΚωδικόςΚαυσίμου") Then .Columns("OriginalΚωδικόςΚαυσίμου").Visible = False
                        If .Columns.Contains("UniqueID") Then .Columns("UniqueID").Visible = False
                    End With

                    ' The count returned by HighlightRows goes into the status text below as the
                    ' number of records already present, and it decides whether the correlation
                    ' filter checkbox is enabled.
                    Dim CountOfAlreadyImportedCars As Integer = HighlightRows(NewDataAVGView, "NoCorrelationIsNeeded", _SelectedDateFromDailyTax) : ViewRecordsNeededForCorrelationsCHK.Enabled = If(CountOfAlreadyImportedCars > 0, True, Nothing)


                    ' AllCells auto-sizing is applied once only to measure the contents; the
                    ' widths are captured next.
                    NewDataAVGView.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
                    NewDataAVGView.Refresh()


                    ' Widths are stored in column order, so index i in the second loop matches the
                    ' same column, since no column is added or removed between the two loops.
                    Dim originalWidths As New List(Of Integer)()

                    For Each col As DataGridViewColumn In NewDataAVGView.Columns
                        originalWidths.Add(col.Width) ' Store the width after initial auto-sizing
                    Next

                    ' Switch back to None and reapply stored widths
                    For i As Integer = 0 To NewDataAVGView.Columns.Count - 1
                        With NewDataAVGView.Columns(i)
                            ' Setting AutoSizeMode to None with the measured width fixes each
                            ' column at its fitted size, so later value changes do not trigger a
                            ' new measurement and the user can resize columns.
                            .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                            .Width = originalWidths(i) ' Apply the stored width
                        End With
                    Next


                    UpdateStatusLabel(2, NewDataAVGView.Rows.Count.ToString & " records loaded from New ministry file For selected Date (" & _SelectedDateFromDailyTaxString.ToString.Trim & ")Then the following (" & CountOfAlreadyImportedCars.ToString & ") records already exists In All Revision And no action Is needed.", Color.LightGreen)

                    ' Each row goes through AddChangesToWhatISChangedDictionary, which locks the
                    ' Selected cell of rows with an ID and records rule flags for the rows without
                    ' one.
                    For Each dv As DataGridViewRow In NewDataAVGView.Rows
                        If dv.Cells("ID") IsNot Nothing Then
                            AddChangesToWhatISChangedDictionary(dv)
                        End If
                    Next

                    ViewRecordsNeededForCorrelationsCHK.Checked = True


                    ' The handlers are attached again here because Exit Sub skips the AddHandler
                    ' lines after the Try block; the Finally block still runs and resets the
                    ' cursor and the flag.
                    If NewDataAVGView.Rows.Count = 0 Then
                        MsgBox("Δεν υπάρχουν κωδικοί προς συσχέτιση !", vbInformation, "Ενημέρωση χρήστη")
                        ToolStripUpdateAllRev.Enabled = False
                        ToolStripRefresh.Enabled = False
                        ExecuteRules.Enabled = False
                        Cursor = Cursors.Default
                        _suppressHandlers = False
                        AddHandler NewDataAVGView.CellValueChanged, AddressOf NewDataAVGView_CellValueChanged
                        AddHandler NewDataAVGView.CurrentCellDirtyStateChanged, AddressOf NewDataAVGView_CurrentCellDirtyStateChanged
                        AddHandler NewDataAVGView.CellContentClick, AddressOf NewDataAVGView_CellContentClick
                        AddHandler NewDataAVGView.DataError, AddressOf NewDataAVGView_DataError
                        Exit Sub
                    Else
                        ' When the box is ticked the rules run without asking; otherwise OK runs
                        ' them, and Cancel records through DoesTheRuleCodeIsBeenExecuted that they
                        ' were not run.
                        If PreSelectRunRulesCHK.Checked Then ' Εκτέλεση της διαδικασίας αυτόματα.
                            ' PerformClick raises the Click event synchronously, before the grid
                            ' handlers are attached again, so cell changes made by the rules do
                            ' not run the selection-count logic.
                            ExecuteRules.PerformClick()
                        Else
                            MSG = $"Είναι απαραίτητο να γίνει εκτέλεση της διαδιακασίας με βάση τους κανόνες που έχουν οριστεί. {vbCrLf}{vbCrLf}Πατήσετε το κουμπί ΟΚ για να την εκτελέσετε αυτόματα.{vbCrLf}{vbCrLf}Ή πατήστε το κουμπί '{ExecuteRules.ToolTipText}' για να εφαρμοστούν οι κανόνες στις εγγραφές προς συσχέτιση.{vbCrLf}{vbCrLf}"
                            Dim MyAnswer As MsgBoxResult = MsgBox(MSG, vbInformation + vbOKCancel, "Επιλογή από τον χρήστη")
                            If MyAnswer = MsgBoxResult.Ok Then
                                ExecuteRules.PerformClick()
                            ElseIf MyAnswer = MsgBoxResult.Cancel Then
                                MsgBox("Από την στιγμή που δεν έχουν εφαρμοστεί οι κανόνες δεν θα μπορεί να γίνει μεταφορά των νέων στοιχείων από τον πίνακα ταξινομήσεων στο πίνακα AllRev !", vbCritical, "Ενημέρωση χρήστη")
                                DoesTheRuleCodeIsBeenExecuted = False
                                DoesTheRuleCodeIsBeenExecutedEventSub(DoesTheRuleCodeIsBeenExecuted)
                            End If
                        End If
                    End If
                Else
                    UpdateStatusLabel(2, "⚠Δεν βρέθηκαν αρχεία ταξινόμησης με την συγκεκριμένη ημερομηνία !", Color.IndianRed)
                End If
            End If

        Catch ex As Exception
            ' The Catch block only reports the error in slot 2; the handlers are still attached
            ' again after the Try block.
            UpdateStatusLabel(2, "⚠Πρόβλημα κατά την φόρτωση δεδομένων : " & ex.Message, Color.IndianRed)
            _suppressHandlers = False
            Cursor = Cursors.Default
        Finally
            ' Finally runs on every path, including the early Exit Sub and the Catch block, so the
            ' wait cursor and the suppression flag never outlive the call.
            _suppressHandlers = False
            Cursor = Cursors.Default
        End Try


        ' Each pass through the method removes one subscription per event at the start and adds
        ' one here, so handlers do not stack up across repeated loads.
        AddHandler NewDataAVGView.CellValueChanged, AddressOf NewDataAVGView_CellValueChanged
        AddHandler NewDataAVGView.CurrentCellDirtyStateChanged, AddressOf NewDataAVGView_CurrentCellDirtyStateChanged
        AddHandler NewDataAVGView.CellContentClick, AddressOf NewDataAVGView_CellContentClick
        AddHandler NewDataAVGView.DataError, AddressOf NewDataAVGView_DataError

        Cursor = Cursors.Default
        _suppressHandlers = False

    End Sub


    ''' <summary>
    ''' Rows with a non-empty ID get a locked, grey Selected cell. For rows without an ID, the
    ''' vehicle code is trimmed and upper-cased to look it up in CarRelationDictionary, and element
    ''' (1) of the entry, read with CBool, decides whether a CarRulesClass entry is stored under the
    ''' row's UniqueID. For example, a cell holding " ab12 " is looked up as "AB12", but CarCode is
    ''' stored and checked against EditableCarTypeCode as "ab12".
    ''' </summary>
    Private Sub AddChangesToWhatISChangedDictionary(row As DataGridViewRow)

        Dim dtID As Object = row.Cells("ID").Value
        If dtID IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(dtID.ToString) Then
            row.Cells("Selected").ReadOnly = True
            row.Cells("Selected").Style.BackColor = Color.LightGray
        Else


            ' This lookup depends on the "Κωδικός Οχήματος" column header as generated from the
            ' data table.
            If CarRelationDictionary.ContainsKey(row.Cells("Κωδικός Οχήματος").Value.ToString.Trim.ToUpper) Then

                Dim kwatt = CarRelationDictionary(row.Cells("Κωδικός Οχήματος").Value.ToString.Trim.ToUpper)(1)
                If CBool(kwatt) Then
                    Dim MyNewCarKey As New CarRulesClass
                    MyNewCarKey.ID = CInt(row.Cells("UniqueID").Value)
                    MyNewCarKey.InitialMake = row.Cells("OriginalMake").Value.ToString.Trim
                    MyNewCarKey.InitialModel = row.Cells("OriginalModel").Value.ToString.Trim
                    MyNewCarKey.InitialRange = row.Cells("OriginalRange").Value.ToString.Trim
                    ' The fuel code comes from the visible "Κωδικός Καυσίμου" cell and not from
                    ' the hidden original fuel-code column.
                    MyNewCarKey.InitialFuelCode = row.Cells("Κωδικός Καυσίμου").Value.ToString.Trim
                    MyNewCarKey.CarCode = row.Cells("Κωδικός Οχήματος").Value.ToString.Trim


                    ' Items 2 to 4 stay False. Item 1 becomes True when the car code is missing
                    ' from EditableCarTypeCode, and item 5 becomes True when the fuel code is
                    ' missing from EditableFuelCode. A tuple cannot be changed in place, so a new
                    ' one is built with Tuple.Create.
                    Dim EditableFuelCodeBoolean As New Tuple(Of Boolean, Boolean, Boolean, Boolean, Boolean)(False, False, False, False, False)
                    Dim rule1 As Boolean = EditableFuelCodeBoolean.Item1
                    Dim rule2 As Boolean = EditableFuelCodeBoolean.Item2
                    Dim rule3 As Boolean = EditableFuelCodeBoolean.Item3
                    Dim rule4 As Boolean = EditableFuelCodeBoolean.Item4
                    Dim rule5 As Boolean = EditableFuelCodeBoolean.Item5

                    If Me.EditableFuelCode.ContainsKey(MyNewCarKey.InitialFuelCode) Then
                        rule5 = False
                    Else
                        rule5 = True
                    End If
                    If Me.EditableCarTypeCode.ContainsKey(MyNewCarKey.CarCode) Then
                        rule1 = False
                    Else
                        rule1 = True
                    End If

                    EditableFuelCodeBoolean = Tuple.Create(rule1, rule2, rule3, rule4, rule5)
                    MyNewCarKey.WhatIsChanged = EditableFuelCodeBoolean

                    ' Removing and adding again replaces an existing entry, so when two rows share
                    ' a UniqueID, the row processed last wins.
                    If UserSelectionsOnCellsDictionary.ContainsKey(CInt(row.Cells("UniqueID").Value)) Then
                        UserSelectionsOnCellsDictionary.Remove(CInt(row.Cells("UniqueID").Value))
                        UserSelectionsOnCellsDictionary.Add(CInt(row.Cells("UniqueID").Value), MyNewCarKey)
                    Else
                        UserSelectionsOnCellsDictionary.Add(CInt(row.Cells("UniqueID").Value), MyNewCarKey)
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' A checkbox cell is committed as soon as it becomes dirty, so CellValueChanged fires right
    ''' away instead of when the user leaves the cell.
    ''' </summary>
    Private Sub NewDataAVGView_CurrentCellDirtyStateChanged(ByVal sender As Object, ByVal e As EventArgs)
        If _suppressHandlers Then Exit Sub ' Exit if Handle prosthiki  ginete se allo kommati

        If TypeOf NewDataAVGView.CurrentCell Is DataGridViewCheckBoxCell _
           AndAlso NewDataAVGView.IsCurrentCellDirty Then

            ' Commit cell value immediately
            NewDataAVGView.CommitEdit(DataGridViewDataErrorContexts.Commit)
            NewDataAVGView.EndEdit()
            ' Ending the binding-source edit pushes the value into the underlying DataRow, so the
            ' table matches the grid.
            NewDataBindingSource?.EndEdit()

            ' Current edited row
            Dim rowCellDirtyState = NewDataAVGView.CurrentRow
            If rowCellDirtyState IsNot Nothing Then
                ' Read the 'id' value of this row
                Dim idValue = rowCellDirtyState.Cells("ID").Value
                Dim isMissingId = (idValue Is Nothing OrElse String.IsNullOrWhiteSpace(idValue.ToString()))

                ' If the 'id' is present, prevent editing of the 'Selected' column
                If Not isMissingId Then
                    ' Rows that already have an ID are forced back to False; this write raises
                    ' CellValueChanged, which recounts the selection without that row.
                    rowCellDirtyState.Cells("Selected").Value = False
                    UpdateStatusLabel(1, "⚠Δεν μπορεί να επιλεχθεί η συγκεκριμένη γραμμή διότι περιέχει ήδη κλειδί στον πίνακα των δεδομένων.", Color.IndianRed)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' A RowIndex of -1 is a header click and is ignored; for Selected cells the commit makes the
    ''' toggle take effect at once.
    ''' </summary>
    Private Sub NewDataAVGView_CellContentClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)
        If _suppressHandlers Then Exit Sub
        ' Check if the clicked cell is in the 'Selected' column
        If e.RowIndex >= 0 AndAlso NewDataAVGView.Columns(e.ColumnIndex).Name = "Selected" Then
            NewDataAVGView.CommitEdit(DataGridViewDataErrorContexts.Commit) ' Commit edit value to ensure proper update
        End If
    End Sub

    ''' <summary>
    ''' Scans every row on each Selected change: Convert.ToBoolean turns Nothing into False, and
    ''' anySelected is the same as countSelected &gt; 0. With three rows ticked the button is
    ''' enabled and the plural message shows 3; unticking all of them disables the button and clears
    ''' slot 1.
    ''' </summary>
    Private Sub NewDataAVGView_CellValueChanged(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)
        If _suppressHandlers Then Exit Sub

        If e.RowIndex >= 0 AndAlso NewDataAVGView.Columns.Contains("Selected") AndAlso e.ColumnIndex = NewDataAVGView.Columns("Selected").Index Then


            If e.RowIndex >= 0 AndAlso NewDataAVGView.Columns(e.ColumnIndex).Name.Equals("Selected", StringComparison.OrdinalIgnoreCase) Then

                Dim anySelected As Boolean = NewDataAVGView.Rows.Cast(Of DataGridViewRow)() _
                                .Any(Function(r) Convert.ToBoolean(r.Cells("Selected").Value))

                Dim countSelected As Integer = NewDataAVGView.Rows.Cast(Of DataGridViewRow)() _
                    .Count(Function(r) Convert.ToBoolean(r.Cells("Selected").Value))


                ToolStripUpdateAllRev.Enabled = anySelected
                If anySelected Then
                    UpdateStatusLabel(1, If(countSelected = 1, "Έχει ", "'Εχουν") & " επιλεγεί " & countSelected.ToString & If(countSelected = 1, " εγγραφή", " εγγραφές") & " για ενημέρωση της βάσης.", Color.LightBlue)
                Else
                    UpdateStatusLabel(1, "", Control.DefaultBackColor)
                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Setting ThrowException to False stops the grid from rethrowing a conversion error from a bad
    ''' cell value.
    ''' </summary>
    Private Sub NewDataAVGView_DataError(sender As Object, e As DataGridViewDataErrorEventArgs)
        If _suppressHandlers Then Exit Sub

        e.ThrowException = False
    End Sub

    ''' <summary>
    ''' Adds an unbound text column only when no column with that name exists, using the name as
    ''' header. The "ManuallyImported" tag marks it for removal by the backwards column loop at the
    ''' start of HandleDailyTaxDate. Width comes from a Byte, so it can be at most 255 pixels.
    ''' </summary>
    Private Sub CreateNewColumns(ByVal InputDGV As DataGridView, ByVal NewColumnName As String, ByVal ColumnLength As Byte)

        ' If the column doesn't exist, create a new one
        If Not InputDGV.Columns.Contains(NewColumnName) Then
            Dim newColumnTypeText As New DataGridViewTextBoxColumn()
            newColumnTypeText.Name = NewColumnName
            newColumnTypeText.HeaderText = NewColumnName
            newColumnTypeText.Width = ColumnLength
            newColumnTypeText.Tag = "ManuallyImported"

            InputDGV.Columns.Add(newColumnTypeText)
        End If

    End Sub

#End Region

End Class
