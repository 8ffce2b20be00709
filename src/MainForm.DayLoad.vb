' Loads the newly classified vehicle records into the editable grid. Vehicle codes are refreshed
' through a stored procedure first, then working columns are added and the grid is configured so
' that only the "Selected" checkbox column can be edited. After loading, the rules step either
' runs at once or the user is asked whether to run it. The four grid handlers are detached for the
' whole reload and attached again afterwards, and each handler also exits early while
' _suppressHandlers is set. Selection handlers keep the update button enabled only while some row
' is ticked, and they refuse ticks on rows that already carry an ID.
Imports System.ComponentModel
Imports System.Globalization
Imports System.IO
Imports System.Runtime.CompilerServices
Imports ExcelDataReader
Imports Zuby.ADGV

Partial Public Class MainForm
    Inherits Form


#Region "Daily Tax Import Related"

    ''' <summary>
    ''' IsDateFromPicker is the go/no-go flag for the whole load. The date parse sets it True in
    ''' both branches; only a failed vehicle-code refresh or stored procedure clears it, and then
    ''' everything after the refresh is skipped.
    ''' </summary>
    Private Sub HandleDailyTaxDate()
        Dim AllRevDataTable As New DataTable
        Dim SelectedDate As Date? = Nothing
        Dim IsDateFromPicker As Boolean = True
        Dim NewAllRevDataTable As New DataTable
        Dim YesNo As MsgBoxResult
        Dim i As Integer

        Try
            Me.Cursor = SavedCursor
            ' The wait cursor set here is reset to Default on every exit path: in Finally, in the
            ' zero-rows early exit and after the Try block.
            Me.Cursor = Cursors.WaitCursor

            ' This value does not last: a successful parse below replaces it, and a failed parse
            ' sets it to Nothing.
            SelectedDate = Date.Now

            ' Detaching before rebinding stops column regeneration and row styling from running
            ' the selection logic halfway through the reload. Removing before every re-add also
            ' keeps repeated loads from stacking duplicate subscriptions.
            RemoveHandler NewDataAVGView.CellValueChanged, AddressOf NewDataAVGView_CellValueChanged
            RemoveHandler NewDataAVGView.CurrentCellDirtyStateChanged, AddressOf NewDataAVGView_CurrentCellDirtyStateChanged
            RemoveHandler NewDataAVGView.CellContentClick, AddressOf NewDataAVGView_CellContentClick
            RemoveHandler NewDataAVGView.DataError, AddressOf NewDataAVGView_DataError


            UpdateStatusLabel(1, "", System.Windows.Forms.Control.DefaultBackColor)
            UpdateStatusLabel(2, "", System.Windows.Forms.Control.DefaultBackColor)

            StatusLabel.Text = "Παρακαλώ περιμένετε ... Γίνεται ανάκτηση δεδομένων."
            UpdateStatusLabel(1, StatusLabel.Text, Color.LightGreen)

            ViewRecordsNeededForCorrelationsCHK.Checked = False

            NewDataAVGView.ClearSelection()

            ' Both row styles are pointed at the default style, so shading left from a previous
            ' load is dropped before HighlightRows colours rows again.
            NewDataAVGView.RowsDefaultCellStyle = NewDataAVGView.DefaultCellStyle
            NewDataAVGView.AlternatingRowsDefaultCellStyle = NewDataAVGView.DefaultCellStyle
            ' ToolStripUpdateAllRev stays off until NewDataAVGView_CellValueChanged sees at least
            ' one ticked row.
            ToolStripUpdateAllRev.Enabled = False
            ToolStripRefresh.Enabled = False

            ' The grid is unbound before the column cleanup, so the bound columns are regenerated
            ' from the new table when it is attached.
            NewDataAVGView.DataSource = Nothing
            NewDataBindingSource.DataSource = Nothing

            ' The loop walks backwards because RemoveAt shifts every later index down by one. Only
            ' columns tagged "ManuallyImported" are removed, and CreateNewColumns is what sets
            ' that tag.
            For i = NewDataAVGView.Columns.Count - 1 To 0 Step -1

                Dim col = NewDataAVGView.Columns(i)
                If col.Tag IsNot Nothing AndAlso col.Tag.Equals("ManuallyImported") Then
                    col.Dispose()
                    NewDataAVGView.Columns.RemoveAt(i)
                End If
            Next


            ' The text must match dd/MM/yyyy exactly, with two-digit day and month, so a
            ' single-digit day or month drops into the Else branch.
            If Date.TryParseExact(_SelectedDateFromDailyTaxString.ToString().Trim, "dd/MM/yyyy", CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, SelectedDate) = True Then
                IsDateFromPicker = True
            Else
                IsDateFromPicker = True
                SelectedDate = Nothing
                UpdateStatusLabel(1, $"⚠Αδυναμία αλλαγής της ημερομηνίας ({_SelectedDateFromDailyTaxString.ToString().Trim()}), σε τύπο dd/mm/YYYY, αλλά η διαδικασία θα συνεχιστεί μιας και η ημερομηνία δεν επηρεάζει το Report.{ErrorModuleLog}", Color.LightYellow)
                MsgBox($"Αδυναμία αλλαγής της ημερομηνίας ({_SelectedDateFromDailyTaxString.ToString().Trim()}), σε τύπο dd/mm/YYYY, η διαδικασία όμως θα συνεχιστεί κανονικά μιας και η επιλογή της ημερομηνίας επηρεάζει το Report.", vbInformation, "Ενημέρωση χρήστη")
            End If

            If IsDateFromPicker = True Then


                Dim VehicleFromTaxToAllRev As New VehicleInfoFromTaxToAllRevClass
                ' Vehicle codes are refreshed before the new records are read. The returned code
                ' must be above 0 (0 when no code is flagged or the query fails) to be passed to
                ' the stored procedure; otherwise nothing is loaded and only the status message is shown.
                Dim UpdatedFromAllRevCode = VehicleFromTaxToAllRev.UpdatingDailyTaxKvdikosOximatosFromCarCode()

                If UpdatedFromAllRevCode > 0 Then

                    Dim ErrMsg As String = String.Empty
                    ' The stored procedure receives the code returned by
                    ' UpdatingDailyTaxKvdikosOximatosFromCarCode as its single parameter. A
                    ' non-empty ErrMsg afterwards counts as failure.
                    Dim SpecificDTUpdated As DataTable = ExecuteSPToDataTable(ErrMsg, "UpdateSpecificDailyTaxFromAllRevSP", "UpdatedFromAllRevCode",
                                                               UpdatedFromAllRevCode)


                    If String.IsNullOrEmpty(ErrMsg) = False Then
                        IsDateFromPicker = False
                        UpdateStatusLabel(1, $"⚠Αδυναμία εκτέλεσης της UpdateSpecificDailyTaxFromAllRevSP {ErrMsg}{ErrorModuleLog}", Color.IndianRed)
                    Else
                        ' Success only requires at least one returned row and a RowsUpdated
                        ' column. The value inside RowsUpdated is not inspected, so a reported 0
                        ' still counts as success.
                        IsDateFromPicker = (SpecificDTUpdated IsNot Nothing AndAlso SpecificDTUpdated.Rows.Count > 0) AndAlso SpecificDTUpdated.Columns.Contains("RowsUpdated")
                    End If

                    ' This runs both after an SP error and after an unexpected result set. In the
                    ' error case it replaces the more specific slot-1 text written just above.
                    If IsDateFromPicker = False Then
                        UpdateStatusLabel(1, "⚠Αδυναμία εκτέλεσης ενημέρωσης κωδικών οχημάτων !", Color.IndianRed)
                    End If

                Else
                    IsDateFromPicker = False
                    UpdateStatusLabel(1, $"⚠Αδυναμία λήψης κωδικού για ενημέρωση της UpdateSpecificDailyTaxFromAllRevSP.{ErrorModuleLog}", Color.IndianRed)
                End If

                If IsDateFromPicker = True Then

                    ' SelectedDate is passed even when the parse failed and left it Nothing.
                    NewAllRevDataTable = GetAnyAvaliableNewVehicleFromAllRevs(SelectedDate)

                    UpdateStatusLabel(1, "", System.Windows.Forms.Control.DefaultBackColor)
                End If
            End If

            If IsDateFromPicker = True Then

                If ((NewAllRevDataTable IsNot Nothing) AndAlso NewAllRevDataTable.Rows.Count > 0) Then

                    UserSelectionsOnCellsDictionary = New Dictionary(Of Integer, CarRulesClass)

                    ' ROWNUMBER is dropped so that automatic column generation does not show it.
                    If NewAllRevDataTable.Columns.Contains("ROWNUMBER") Then NewAllRevDataTable.Columns.Remove("ROWNUMBER")

                    ' Each working column is added only when missing, because
                    ' DataColumnCollection.Add throws on a duplicate name if the query already
                    ' returned that column.
                    If Not NewAllRevDataTable.Columns.Contains("WebFuelType") Then NewAllRevDataTable.Columns.Add("WebFuelType", GetType(String))
                    If Not NewAllRevDataTable.Columns.Contains("WebCategoryCharging") Then NewAllRevDataTable.Columns.Add("WebCategoryCharging", GetType(String))
                    If Not NewAllRevDataTable.Columns.Contains("CanFuelBeAltered") Then NewAllRevDataTable.Columns.Add("CanFuelBeAltered", GetType(Boolean))
                    If Not NewAllRevDataTable.Columns.Contains("Kwatt") Then NewAllRevDataTable.Columns.Add("Kwatt", GetType(Integer))
                    If Not NewAllRevDataTable.Columns.Contains("GeneralIssues") Then NewAllRevDataTable.Columns.Add("GeneralIssues", GetType(String))
                    If Not NewAllRevDataTable.Columns.Contains("RuleID") Then NewAllRevDataTable.Columns.Add("RuleID", GetType(Integer))
                    If Not NewAllRevDataTable.Columns.Contains("LoggingIssues") Then NewAllRevDataTable.Columns.Add("LoggingIssues", GetType(String))
                    If Not NewAllRevDataTable.Columns.Contains("IssuesInformation") Then NewAllRevDataTable.Columns.Add("IssuesInformation", GetType(String))
                    'Seeking Additional Info From The Web

                    If Not NewAllRevDataTable.Columns.Contains("SeekingInfosFromWebTao") Then _
                        NewAllRevDataTable.Columns.Add("SeekingInfosFromWebTao", GetType(Object))

                    ' The False default is set only when this method creates the column, so rows
                    ' read from the table hold False rather than DBNull.
                    Dim colSelected As DataColumn
                    If Not NewAllRevDataTable.Columns.Contains("Selected") Then
                        colSelected = New DataColumn("Selected", GetType(Boolean))
                        colSelected.DefaultValue = False
                        NewAllRevDataTable.Columns.Add(colSelected)
                    End If

                    ' Moving the column to ordinal 0 makes the generated checkbox column the first
                    ' column in the grid.
                    NewAllRevDataTable.Columns("Selected").SetOrdinal(0)

                    NewDataBindingSource.DataSource = NewAllRevDataTable

                    NewDataAVGView.AutoGenerateColumns = True
                    NewDataAVGView.DataSource = NewDataBindingSource
                    NewDataAVGView.ReadOnly = False
                    NewDataAVGView.EditMode = DataGridViewEditMode.EditOnEnter

                    ' Every column except "Selected" is locked against edits; the name comparison
                    ' ignores case.
                    For Each col As DataGridViewColumn In NewDataAVGView.Columns
                        col.ReadOnly = Not String.Equals(col.Name, "Selected", StringComparison.OrdinalIgnoreCase)
                    Next

                    ' Row-level ReadOnly is cleared so the column setting decides.
                    ' AddChangesToWhatISChangedDictionary can still lock single cells afterwards.
                    For Each r As DataGridViewRow In NewDataAVGView.Rows
                        r.ReadOnly = False
                    Next

                    If NewDataAVGView.Columns.Contains("Selected") Then
                        ' Two-state True/False values keep each cell a plain Boolean, which
                        ' matches the Convert.ToBoolean calls in CellValueChanged. NullValue False
                        ' shows a DBNull cell as unchecked.
                        Dim selCol = TryCast(NewDataAVGView.Columns("Selected"), DataGridViewCheckBoxColumn)
                        If selCol IsNot Nothing Then
                            selCol.ValueType = GetType(Boolean)
                            selCol.ThreeState = False
                            selCol.TrueValue = True
                            selCol.FalseValue = False
                            selCol.DefaultCellStyle.NullValue = False
                            selCol.ReadOnly = False
                        End If
                    End If

                    ' Hidden columns stay bound and readable. AddChangesToWhatISChangedDictionary
                    ' still reads UniqueID, OriginalMake, OriginalModel and OriginalRange from
                    ' them.
                    With NewDataAVGView
                        'Hide columns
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

                    ' HighlightRows returns how many rows it marked, and the filter checkbox is
                    ' usable only when that count is above 0.
                    Dim RowsHighlighted As Integer = HighlightRows(NewDataAVGView, "NoCorrelationIsNeeded", _SelectedDateFromDailyTax)
                    ViewRecordsNeededForCorrelationsCHK.Enabled = (RowsHighlighted > 0)

                    ' Widths are measured once over all cells here. The two loops below then
                    ' freeze them by turning auto-size off and writing back the measured widths,
                    ' so later edits do not trigger re-measuring.
                    NewDataAVGView.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells

                    NewDataAVGView.Refresh()
                    'Final
                    Dim CurrentColumnSizes = New List(Of Integer)
                    For Each c As DataGridViewColumn In NewDataAVGView.Columns
                        CurrentColumnSizes.Add(c.Width)
                    Next

                    ' Index i matches CurrentColumnSizes because no column is added or removed
                    ' between the two loops.
                    For i = 0 To NewDataAVGView.Columns.Count - 1
                        Dim col = NewDataAVGView.Columns(i)
                        col.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                        col.Width = CurrentColumnSizes(i)
                        col = Nothing
                    Next

                    UpdateStatusLabel(2, $"{NewDataAVGView.Rows.Count.ToString()} records loaded from New ministry file For selected Date ({_SelectedDateFromDailyTaxString.ToString().Trim})" &
                                      $"Then the following ({RowsHighlighted.ToString()}) records already exists In All Revision And no action Is needed.", Color.LightGreen)

                    ' Every bound row passes through AddChangesToWhatISChangedDictionary. That
                    ' call locks rows with an ID and records the flagged rows in
                    ' UserSelectionsOnCellsDictionary.
                    For Each r As DataGridViewRow In NewDataAVGView.Rows
                        If r.Cells("ID") IsNot Nothing Then
                            AddChangesToWhatISChangedDictionary(r)
                        End If
                    Next

                    ViewRecordsNeededForCorrelationsCHK.Checked = True

                    ' Exit Sub inside Try still runs Finally, but it skips the AddHandler lines
                    ' after End Try. That is why the handlers are attached here before leaving.
                    If NewDataAVGView.Rows.Count = 0 Then
                        MsgBox("Δεν υπάρχουν κωδικοί προς συσχέτιση !", vbInformation, "Ενημέρωση χρήστη")
                        ToolStripUpdateAllRev.Enabled = False
                        ToolStripRefresh.Enabled = False
                        ExecuteRules.Enabled = False
                        Me.Cursor = Cursors.Default
                        _suppressHandlers = False
                        AddHandler NewDataAVGView.CellValueChanged, AddressOf NewDataAVGView_CellValueChanged
                        AddHandler NewDataAVGView.CurrentCellDirtyStateChanged, AddressOf NewDataAVGView_CurrentCellDirtyStateChanged
                        AddHandler NewDataAVGView.CellContentClick, AddressOf NewDataAVGView_CellContentClick
                        AddHandler NewDataAVGView.DataError, AddressOf NewDataAVGView_DataError
                        Exit Sub
                    End If

                    'Check if the user want to run automatically the rules
                    If PreSelectRunRulesCHK.Checked = True Then
                        ExecuteRules.PerformClick()
                    Else
                        MSG = $"Είναι απαραίτητο να γίνει εκτέλεση της διαδιακασίας με βάση τους κανόνες που έχουν οριστεί. {vbCrLf}{vbCrLf}" &
                        $"Πατήσετε το κουμπί ΟΚ για να την εκτελέσετε αυτόματα.{vbCrLf}{vbCrLf}" &
                        $"Ή πατήστε το κουμπί '{ExecuteRules.ToolTipText}' για να εφαρμοστούν οι κανόνες στις εγγραφές προς συσχέτιση.{vbCrLf}{vbCrLf}"
                        ' OK runs the same rules click. Cancel, which the dialog also returns when
                        ' closed, warns the user and reports through
                        ' DoesTheRuleCodeIsBeenExecutedEventSub that the rules have not run.
                        YesNo = MsgBox(MSG, vbOKCancel + vbInformation, "Επιλογή από τον χρήστη")

                        If YesNo = MsgBoxResult.Ok Then
                            ExecuteRules.PerformClick()
                        ElseIf YesNo = MsgBoxResult.Cancel Then
                            MsgBox("Από την στιγμή που δεν έχουν εφαρμοστεί οι κανόνες δεν θα μπορεί να γίνει μεταφορά των νέων στοιχείων από τον πίνακα ταξινομήσεων στο πίνακα AllRev !", vbCritical, "Ενημέρωση χρήστη")
                            DoesTheRuleCodeIsBeenExecuted = False
                            DoesTheRuleCodeIsBeenExecutedEventSub(DoesTheRuleCodeIsBeenExecuted)
                        End If

                    End If

                Else
                    UpdateStatusLabel(2, $"⚠Δεν βρέθηκαν αρχεία ταξινόμησης με την συγκεκριμένη ημερομηνία !", Color.IndianRed)
                End If
            End If

        Catch ex As Exception
            ' Errors are reported in status slot 2; the cleanup below repeats what Finally does
            ' anyway.
            UpdateStatusLabel(2, $"⚠Πρόβλημα κατά την φόρτωση δεδομένων : {ex.Message}", Color.IndianRed)
            _suppressHandlers = False
            Me.Cursor = Cursors.Default
        Finally
            ' _suppressHandlers is reset on every exit, even though this method never sets it to
            ' True.
            _suppressHandlers = False
            Me.Cursor = Cursors.Default

        End Try

        ' re-attach the handlers
        AddHandler NewDataAVGView.CellValueChanged, AddressOf NewDataAVGView_CellValueChanged
        AddHandler NewDataAVGView.CurrentCellDirtyStateChanged, AddressOf NewDataAVGView_CurrentCellDirtyStateChanged
        AddHandler NewDataAVGView.CellContentClick, AddressOf NewDataAVGView_CellContentClick
        AddHandler NewDataAVGView.DataError, AddressOf NewDataAVGView_DataError

        Me.Cursor = Cursors.Default

        _suppressHandlers = False
    End Sub
    ''' <summary>
    ''' A row with a non-empty ID is locked (its Selected cell becomes read-only and grey) and
    ''' nothing more happens. For any other row, the car code is trimmed and upper-cased and looked
    ''' up in CarRelationDictionary, and element (1) of the stored value decides whether a
    ''' CarRulesClass entry is recorded. Example: " ab12 " is looked up as "AB12", but CarCode is
    ''' stored as "ab12", and that trimmed, non-upper-cased form is what EditableCarTypeCode is
    ''' checked against.
    ''' </summary>
    Private Sub AddChangesToWhatISChangedDictionary(row As DataGridViewRow)
        Dim IDValue As Object
        IDValue = row.Cells("ID").Value
        If IDValue IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(IDValue.ToString()) Then
            row.Cells("Selected").ReadOnly = True
            row.Cells("Selected").Style.BackColor = Color.LightGray
            Exit Sub
        End If


        If WorkingModule.CarRelationDictionary.ContainsKey(row.Cells("Κωδικός Οχήματος").Value.ToString().Trim().ToUpper()) Then
            Dim IsThereChangedDetected As Object
            ' The value is held as Object and converted to Boolean at the If below.
            IsThereChangedDetected = WorkingModule.CarRelationDictionary(row.Cells("Κωδικός Οχήματος").Value.ToString().Trim().ToUpper())(1)

            If IsThereChangedDetected Then
                Dim NewCar As New CarRulesClass
                NewCar.ID = row.Cells("UniqueID").Value
                NewCar.InitialMake = row.Cells("OriginalMake").Value.ToString().Trim()
                NewCar.InitialModel = row.Cells("OriginalModel").Value.ToString().Trim()
                NewCar.InitialRange = row.Cells("OriginalRange").Value.ToString().Trim()
                NewCar.InitialFuelCode = row.Cells("Κωδικός Καυσίμου").Value.ToString().Trim()
                NewCar.CarCode = row.Cells("Κωδικός Οχήματος").Value.ToString().Trim()
                ' All five flags start False, and only Item1 (car code) and Item5 (fuel code) are
                ' recomputed. Make, model and range therefore stay False in the stored tuple.
                Dim WhatIsChanged As New Tuple(Of Boolean, Boolean, Boolean, Boolean, Boolean)(False, False, False, False, False)
                Dim IsCarCodeChanged As Boolean = WhatIsChanged.Item1
                Dim IsMakeChanged As Boolean = WhatIsChanged.Item2
                Dim IsModelChanged As Boolean = WhatIsChanged.Item3
                Dim IsRangeChanged As Boolean = WhatIsChanged.Item4
                Dim IsFuelCodeChanged As Boolean = WhatIsChanged.Item5

                ' A fuel code counts as changed when it is not a key of EditableFuelCode.
                If EditableFuelCode.ContainsKey(NewCar.InitialFuelCode) Then
                    IsFuelCodeChanged = False
                Else
                    IsFuelCodeChanged = True
                End If

                ' A car code counts as changed when it is not a key of EditableCarTypeCode.
                If EditableCarTypeCode.ContainsKey(NewCar.CarCode) Then
                    IsCarCodeChanged = False
                Else
                    IsCarCodeChanged = True
                End If

                WhatIsChanged = Tuple.Create(IsCarCodeChanged, IsMakeChanged,
                                             IsModelChanged, IsRangeChanged,
                                             IsFuelCodeChanged)

                NewCar.WhatIsChanged = WhatIsChanged

                ' Remove followed by Add overwrites an existing entry for the same UniqueID, so
                ' each row keeps only its latest CarRulesClass.
                If UserSelectionsOnCellsDictionary.ContainsKey(row.Cells("UniqueID").Value) Then
                    UserSelectionsOnCellsDictionary.Remove(row.Cells("UniqueID").Value)
                    UserSelectionsOnCellsDictionary.Add(row.Cells("UniqueID").Value, NewCar)
                Else
                    UserSelectionsOnCellsDictionary.Add(row.Cells("UniqueID").Value, NewCar)
                End If

            End If
        End If
    End Sub
    ''' <summary>
    ''' A checkbox edit stays dirty until the cell loses focus. Committing it here makes
    ''' CellValueChanged fire on the click itself, and the row's ID is then checked at once.
    ''' </summary>
    Private Sub NewDataAVGView_CurrentCellDirtyStateChanged(sender As Object, e As EventArgs)
        If _suppressHandlers Then Exit Sub
        If TypeOf NewDataAVGView.CurrentCell Is DataGridViewCheckBoxCell AndAlso
       NewDataAVGView.IsCurrentCellDirty Then
            ' commit raw value so CellValueChanged fires immediately
            NewDataAVGView.CommitEdit(DataGridViewDataErrorContexts.Commit)
            ' end edit so the underlying source gets the change
            NewDataAVGView.EndEdit()
            If NewDataBindingSource IsNot Nothing Then NewDataBindingSource.EndEdit()

            Dim row = NewDataAVGView.CurrentRow
            If row Is Nothing Then Return

            ' check the ID cell
            Dim RowIDValue As Object = row.Cells("ID").Value
            Dim HasNoID As Boolean = (RowIDValue Is Nothing _
                               OrElse String.IsNullOrWhiteSpace(RowIDValue.ToString()))
            ' Setting the value back to False fires CellValueChanged again, so the selection count
            ' and the update button are recalculated without this tick.
            If Not HasNoID Then

                'A row that already has a key in the data table cannot be selected
                row.Cells("Selected").Value = False
                UpdateStatusLabel(1, $"⚠Δεν μπορεί να επιλεχθεί η συγκεκριμένη γραμμή διότι περιέχει ήδη κλειδί στον πίνακα των δεδομένων.", Drawing.Color.IndianRed)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Commits clicks in the "Selected" column directly, which covers clicks that do not raise the
    ''' dirty-state event first; clicks on the header row (index -1) are ignored.
    ''' </summary>
    Private Sub NewDataAVGView_CellContentClick(sender As Object, e As DataGridViewCellEventArgs)
        If _suppressHandlers Then Exit Sub
        ' When a cell in the “Selected” column is clicked, commit that edit.
        If e.RowIndex >= 0 AndAlso NewDataAVGView.Columns(e.ColumnIndex).Name = "Selected" Then
            NewDataAVGView.CommitEdit(DataGridViewDataErrorContexts.Commit)
        End If
    End Sub
    ''' <summary>
    ''' Any edit to "Selected" recounts ticks over all rows. For example, 1 ticked row gives the
    ''' singular wording, 3 give the plural, and 0 disables the button and clears slot 1.
    ''' </summary>
    Private Sub NewDataAVGView_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs)
        If _suppressHandlers Then Exit Sub
        ' Fire only when a valid row/col in the “Selected” column changed
        If e.RowIndex >= 0 AndAlso
       NewDataAVGView.Columns.Contains("Selected") AndAlso
       e.ColumnIndex = NewDataAVGView.Columns("Selected").Index Then

            ' This repeats the outer test by name; both tests pass for the same column.
            If e.RowIndex >= 0 AndAlso NewDataAVGView.Columns(e.ColumnIndex).Name.Equals("Selected", StringComparison.OrdinalIgnoreCase) Then

                ' Enable/disable the update button
                Dim HasAnySelection As Boolean = NewDataAVGView.Rows.Cast(Of DataGridViewRow)().
                                  Any(Function(r) Convert.ToBoolean(r.Cells("Selected").Value))

                ' selectedCount is above 0 exactly when HasAnySelection is True; the second walk
                ' over the rows only supplies the number for the message.
                Dim selectedCount As Integer = NewDataAVGView.Rows.Cast(Of DataGridViewRow)() _
                                   .Count(Function(r) Convert.ToBoolean(r.Cells("Selected").Value))

                ToolStripUpdateAllRev.Enabled = HasAnySelection
                If HasAnySelection = True Then
                    UpdateStatusLabel(1, $"{If(selectedCount = 1, "Έχει ", "'Εχουν")} επιλεγεί {selectedCount.ToString()}{If(selectedCount = 1, " εγγραφή", " εγγραφές")} για ενημέρωση της βάσης.", Color.LightBlue)
                Else
                    UpdateStatusLabel(1, "", System.Windows.Forms.Control.DefaultBackColor)
                End If
            End If
        End If
    End Sub
    Private Sub NewDataAVGView_DataError(sender As Object, e As DataGridViewDataErrorEventArgs)
        ' While _suppressHandlers is set, ThrowException is left untouched. Otherwise grid data
        ' errors are swallowed here instead of being rethrown.
        If _suppressHandlers Then Exit Sub
        ' Stop the annoying rethrow
        e.ThrowException = False
    End Sub
    ''' <summary>
    ''' Adds an unbound text column only once per name and tags it "ManuallyImported", so the next
    ''' HandleDailyTaxDate run removes it. Because ColumnLength is a Byte, the width cannot exceed
    ''' 255 pixels.
    ''' </summary>
    Private Sub CreateNewColumns(InputDGV As DataGridView, NewColumnName As String, ColumnLength As Byte)

        If Not InputDGV.Columns.Contains(NewColumnName) Then
            ' Create new DataGridView Column
            Dim newColumn = New DataGridViewTextBoxColumn()

            newColumn.Name = NewColumnName
            newColumn.HeaderText = NewColumnName
            newColumn.Width = ColumnLength
            newColumn.Tag = "ManuallyImported"
            InputDGV.Columns.Add(newColumn)
        End If

    End Sub
#End Region

End Class
