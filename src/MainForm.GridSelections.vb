' Drives the main form's new-data grid. It colours rows by correlation state, general issue and
' registration date, handles the bulk-select and "needs correlation" filter checkboxes, builds a
' web lookup address from a clicked row, and applies a value the user picked for a right-clicked
' cell. The shared _suppressHandlers flag is raised while code writes to the grid, so the form's
' own handlers skip those writes, and is lowered afterwards. A picked value is written to the
' cell, and the bound row is tagged with a logging code. The UniqueID entry in
' UserSelectionsOnCellsDictionary then records which of five editable fields changed, and
' follow-up processing runs for Model changes or empty web lookups.
Imports System.Data.OleDb
Imports System.IO
Imports System.Net.NetworkInformation
Imports Renci.SshNet
Imports VehicleStats.WorkingModule

Partial Public Class MainForm
    Inherits Form

    ''' <summary>
    ''' Returns how many rows have columnName equal to 1 after trimming and converting to Double, so
    ''' " 1 " counts and "0" does not. Counted rows start light blue and the rest light coral. Later
    ''' checks override the row colour without changing the count, and the date check runs last, so
    ''' Wheat wins.
    ''' </summary>
    Private Function HighlightRows(dgv As DataGridView, columnName As String, Optional ByVal SelectedDateTimeFromUser As Date? = Nothing) As Integer
        Dim counter As Integer = 0
        For Each row As DataGridViewRow In dgv.Rows
            If Not row.IsNewRow Then
                Dim val = row.Cells(columnName).Value
                If val IsNot Nothing AndAlso Not IsDBNull(val) AndAlso CDbl(val.ToString.Trim) = 1 Then
                    row.DefaultCellStyle.BackColor = Color.LightBlue
                    counter += 1
                Else
                    row.DefaultCellStyle.BackColor = Color.LightCoral
                End If

                ' Issue codes are matched against the enum members' names via ToString. Cell-level
                ' colours set here take precedence over the row's default colour for those cells
                ' only.
                Dim generalIssue = row.Cells("GeneralIssues").Value
                If generalIssue IsNot Nothing AndAlso Not IsDBNull(generalIssue) AndAlso generalIssue.ToString.Trim = GeneralError.AlteringFuelCode.ToString Then row.Cells("Κωδικός Καυσίμου").Style.BackColor = Color.White
                If generalIssue IsNot Nothing AndAlso Not IsDBNull(generalIssue) AndAlso generalIssue.ToString.Trim = GeneralError.AlteringMakeModelRange.ToString Then
                    row.Cells("Make").Style.BackColor = Color.White
                    row.Cells("Model").Style.BackColor = Color.White
                    row.Cells("Range").Style.BackColor = Color.White
                End If

                If generalIssue IsNot Nothing AndAlso Not IsDBNull(generalIssue) AndAlso generalIssue.ToString.Trim = GeneralError.DeleteRuleUndoEditableFields.ToString Then
                    row.Cells("Make").Style.BackColor = Color.LightCoral
                    row.Cells("Model").Style.BackColor = Color.LightCoral
                    row.Cells("Range").Style.BackColor = Color.LightCoral
                    row.Cells("Κωδικός Καυσίμου").Style.BackColor = Color.LightCoral
                    row.Cells("Κωδικός Οχήματος").Style.BackColor = Color.LightCoral
                End If

                ' Turns the row light blue even when its correlation value was not 1, yet the row
                ' is not added to the returned count.
                If generalIssue IsNot Nothing AndAlso Not IsDBNull(generalIssue) AndAlso generalIssue.ToString.Trim = LoggingReferenceCode.UpdatingAllRevDataFromTaxData.ToString Then
                    row.DefaultCellStyle.BackColor = Color.LightBlue
                End If

                ' A non-empty ID locks the Selected checkbox for that row, greys it and explains
                ' why in its tooltip.
                If row.Cells("ID") IsNot Nothing Then
                    Dim id = row.Cells("ID").Value
                    If id IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(id.ToString()) Then
                        row.Cells("Selected").ReadOnly = True
                        row.Cells("Selected").Style.BackColor = Color.LightGray
                        row.Cells("Selected").ToolTipText = "Δεν επιτρέπεται η επιλογή για μεταβολή της συγκεκριμένης εγγραφής."
                    End If
                End If

                ' The date comparison runs only when the caller supplies a date. Any difference,
                ' including the time part, marks the row Wheat.
                If row.Cells("Ημερομηνία Ταξινόμησης") IsNot Nothing AndAlso
                    row.Cells("Ημερομηνία Ταξινόμησης").Value IsNot Nothing AndAlso
                    SelectedDateTimeFromUser.HasValue Then

                    Dim datesaved As DateTime = Convert.ToDateTime(row.Cells("Ημερομηνία Ταξινόμησης").Value)
                    If datesaved <> SelectedDateTimeFromUser Then
                        row.DefaultCellStyle.BackColor = Color.Wheat
                    End If
                End If
            End If
        Next

        UpdateStatusLabel(2, dgv.Rows.Count.ToString + " εγγραφές διαθέσιμες προς συσχέτιση.", Color.LightGreen)
        ' Lets the status label repaint before control returns to the caller.
        Application.DoEvents()
        Return counter
    End Function
    ''' <summary>
    ''' Sets Selected on every non-new row to the checkbox state. Handlers are suppressed during the
    ''' loop so that cell-change handling does not fire once per row.
    ''' </summary>
    Private Sub SelectAllCHK_CheckedChanged(sender As Object, e As EventArgs)
        If _suppressHandlers Then Return
        Try
            SavedCursor = Me.Cursor
            Me.Cursor = Cursors.WaitCursor
            Dim counter As Integer = 0
            Dim chk = CType(sender, CheckBox)

            _suppressHandlers = True
            For Each row As DataGridViewRow In NewDataAVGView.Rows
                If Not row.IsNewRow Then
                    row.Cells("Selected").Value = chk.Checked
                    counter += 1
                End If
            Next
            _suppressHandlers = False

            If chk.Checked Then
                SelectAllCHK.Text = "Έχουν επιλεχθεί όλες οι εγγραφές " & counter.ToString
            Else
                SelectAllCHK.Text = "Επιλογή όλων των εγγραφών"
            End If
            ' The bulk update on the toolbar is available only while everything is selected.
            ToolStripUpdateAllRev.Enabled = chk.Checked
        Catch ex As Exception
            UpdateStatusLabel(2, "⚠Αδυναμία αλλαγής λόγω προβλήματος : " & ex.Message, Color.IndianRed)
        End Try
        Me.Cursor = SavedCursor
    End Sub
    Private Sub ViewRecordsNeededForCorrelationsCHK_CheckedChanged(sender As Object, e As EventArgs)
        If _suppressHandlers Then Return
        Try
            SavedCursor = Me.Cursor
            Me.Cursor = Cursors.WaitCursor
            Dim chk = CType(sender, CheckBox)

            If chk.Checked Then
                ViewRecordsNeededForCorrelationsCHK.Text = "Εμφανίζονται οι εγγραφές που πρέπει να συσχετιστούν"
            Else
                ViewRecordsNeededForCorrelationsCHK.Text = "Εμφανίζονται όλες οι εγγραφές (συσχετισμένες και μη)"
            End If

            ' Commits any cell edit in progress before the filter changes, so the edit is not lost
            ' when the rows are rebuilt.
            NewDataAVGView.EndEdit()
            Dim bs = NewDataBindingSource
            If Not bs.SupportsFiltering Then Return

            ExecuteRules.Enabled = chk.Checked

            ' When checked, only rows whose NoCorrelationIsNeeded is null stay visible. An empty
            ' filter string shows all rows. The rule-execution button is enabled and green only in
            ' the filtered view.
            Dim filterName As String = If(chk.Checked, "[NoCorrelationIsNeeded] Is NULL", String.Empty)
            If chk.Checked Then
                ExecuteRules.BackColor = Color.LightGreen
            Else
                ExecuteRules.BackColor = Control.DefaultBackColor
            End If

            ' Reassigning an identical filter would not refresh the grid, so the bindings are
            ' reset instead to rebuild the rows.
            If String.Equals(bs.Filter, filterName, StringComparison.OrdinalIgnoreCase) Then
                bs.ResetBindings(False)
            Else
                bs.Filter = filterName
            End If

            ' Rebuilt rows lose their styles, so colours and locks are reapplied, compared against
            ' the date stored in _SelectedDateFromDailyTax.
            HighlightRows(NewDataAVGView, "NoCorrelationIsNeeded", _SelectedDateFromDailyTax)
        Catch ex As Exception
            UpdateStatusLabel(2, "⚠Αδυναμία αλλαγής λόγω προβλήματος : " & ex.Message, Color.IndianRed)
        End Try
        Me.Cursor = SavedCursor
    End Sub

    Private Sub ViewLibraryForm_Click(sender As Object, e As EventArgs) Handles ViewLibraryForm.Click
        LibraryForm.ShowDialog()
    End Sub
    Private Sub NewDataAVGView_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles NewDataAVGView.CellClick
        If _suppressHandlers Then Return
        ' A header click arrives with RowIndex -1 and is ignored. When the lookup fails, the empty
        ' address and label are still passed on to GetDataFromWeb.
        If e.RowIndex >= 0 Then
            Dim selectedRow As DataGridViewRow = NewDataAVGView.Rows(e.RowIndex)

            Dim UrlAndVehicleLabel As Tuple(Of String, String) = CreateURLFromCellClick(selectedRow)
            GetDataFromWeb(UrlAndVehicleLabel.Item1, UrlAndVehicleLabel.Item2)

            NewDataAVGView.SelectionMode = DataGridViewSelectionMode.CellSelect
        End If
    End Sub
    ''' <summary>
    ''' Returns the lookup address and a label. The upper-cased vehicle code is the key into
    ''' CarRelationDictionary, and the first element of the matching entry becomes Coox. For Coox
    ''' "AB", factory code "012" and type "X1", this yields "?Coox=AB&amp;COER=12&amp;Coty=X1"
    ''' appended to the configured address, with the label "AB-12-X1".
    ''' </summary>
    Private Function CreateURLFromCellClick(ByVal InputDataGridViewRow As DataGridViewRow) As Tuple(Of String, String)
        Dim TempUrl As New Tuple(Of String, String)("", "")
        Dim WebSearchParameter As String = String.Empty
        Dim TaoCode As String = String.Empty

        Try
            If CarRelationDictionary.ContainsKey(InputDataGridViewRow.Cells("Κωδικός Οχήματος").Value.ToString.ToUpper) Then
                Application.DoEvents()
                Dim Coox As String = CarRelationDictionary(InputDataGridViewRow.Cells("Κωδικός Οχήματος").Value.ToString.ToUpper)(0)
                ' CInt turns the factory code into a number and the assignment turns it back into
                ' text, so leading zeros are dropped. A non-integer code throws and ends up in the
                ' empty-result branch below.
                Dim COER As String = CInt(InputDataGridViewRow.Cells("Κωδικός Εργοστασίου").Value.ToString)
                Dim Coty As String = InputDataGridViewRow.Cells("Κωδικός Τύπου").Value.ToString

                WebSearchParameter = SettingsObject.WebAddress.ToString.Trim + "?Coox=" + Coox + "&COER=" + COER + "&Coty=" + Coty + "" + ""
                TaoCode = Coox.ToString + "-" + COER.ToString + "-" + Coty.ToString
            Else
                UpdateStatusLabel(1, "Δεν υπάρχει καταχώρηση για τον κωδικό οχήματος " + InputDataGridViewRow.Cells("Κωδικός Οχήματος").Value.ToString.ToUpper, Color.IndianRed)
                Application.DoEvents()
            End If

        Catch ex As Exception
            ' Any failure, such as a null cell value, yields two empty strings rather than a
            ' partial address.
            WebSearchParameter = String.Empty
            TaoCode = String.Empty
            UpdateStatusLabel(2, "⚠Αδυναμία δημιουργίας URL " & ex.Message, Color.IndianRed)
        End Try

        Return New Tuple(Of String, String)(WebSearchParameter, TaoCode)
    End Function
    ''' <summary>
    ''' Refuses every pick until the rules have been executed. Otherwise it writes the value into
    ''' the last right-clicked cell, highlights the cell and keeps the previous text in its tooltip.
    ''' </summary>
    Private Sub OnSelectionValuePicked(sender As Object, value As String)
        If _lastRightClickedCell Is Nothing Then Exit Sub
        If DoesTheRuleCodeIsBeenExecuted = False Then
            MSG = "Πρέπει πρώτα να εκτελεστούν οι κανόνες πριν γίνει οποιαδήποτε αλλαγή σε πεδία των εγγραφών. " + vbCrLf + vbCrLf
            MsgBox(MSG, MsgBoxStyle.Critical, "Επιλογή από τον χρήστη")
            Exit Sub
        End If
        Dim row As DataGridViewRow = _lastRightClickedCell.OwningRow
        Dim column As DataGridViewColumn = _lastRightClickedCell.OwningColumn

        Dim RowOfSelectedCell As DataRowView

        Try
            _suppressHandlers = True
            RowOfSelectedCell = CType(row.DataBoundItem, DataRowView)
            Dim oldValue As String = If(_lastRightClickedCell.Value, "").ToString()

            _lastRightClickedCell.Value = value
            _lastRightClickedCell.Style.BackColor = Color.Yellow
            _lastRightClickedCell.ToolTipText = "Old value: " & oldValue
            _lastRightClickedCell.Style.ForeColor = Color.Black

            ' Tags the bound row as user-edited, and EndEdit commits the change to the underlying
            ' DataRow.
            RowOfSelectedCell("LoggingIssues") = LoggingReferenceCode.UserMadeChangesToCells
            RowOfSelectedCell.EndEdit()
        Catch ex As Exception
            UpdateStatusLabel(1, "⚠Exception Error At OnSelectionValuePicked : " & ex.Message, Color.IndianRed)
            ' This Try has no Finally, so the flag is released here before leaving.
            _suppressHandlers = False
            Exit Sub
        End Try

        ' Flags a user change and marks this column as changed. Nothing leaves the car-rule and
        ' fuel-rule flags as they were.
        AlterUserSelectionsOnCellsDictionary(column, RowOfSelectedCell, True, Nothing, Nothing, True)

        Try
            ' For a Model pick, the web-based update runs with the row's vehicle code, the freshly
            ' built address and label, the Model cell's current text and the picked value.
            If column.Name.ToUpper = "MODEL" Then
                If RowOfSelectedCell Is Nothing Then Exit Sub
                ' Finds the grid row bound to the same UniqueID; rows not yet in AllRev have no ID.
                Dim firstDataRow As DataGridViewRow = NewDataAVGView.Rows.Cast(Of DataGridViewRow)().FirstOrDefault(Function(rowI) DirectCast(rowI.DataBoundItem, System.Data.DataRowView)("UniqueID") = RowOfSelectedCell("UniqueID"))

                If firstDataRow Is Nothing Then Exit Sub
                Dim UrlAndVehicleLabel As Tuple(Of String, String) = CreateURLFromCellClick(firstDataRow)
                ExecuteUpdateOnkWat(firstDataRow, firstDataRow.Cells("Κωδικός Οχήματος").Value?.ToString.Trim, UrlAndVehicleLabel, row.Cells("Model").Value?.ToString.Trim, value, "", True, False, True)
            End If

            ' The hidden SeekingInfosFromWebTao cell holds an object whose three items are read
            ' late-bound. Validations run again for this row only when all three items are null or
            ' empty.
            If {
                row.Cells("SeekingInfosFromWebTao").Value.Item1,
                row.Cells("SeekingInfosFromWebTao").Value.Item2,
                row.Cells("SeekingInfosFromWebTao").Value.Item3
            }.All(Function(condition) String.IsNullOrEmpty(CStr(condition))) Then
                If RowOfSelectedCell Is Nothing Then Exit Sub
                Dim firstDataRow2 As DataGridViewRow = NewDataAVGView.Rows.Cast(Of DataGridViewRow)().FirstOrDefault(Function(rowI) DirectCast(rowI.DataBoundItem, System.Data.DataRowView)("UniqueID") = RowOfSelectedCell("UniqueID"))
                If firstDataRow2 Is Nothing Then Exit Sub
                RunValidations(False, firstDataRow2)
            End If
        Catch ex As Exception
            UpdateStatusLabel(1, "⚠Exception Error At OnSelectionValuePicked : " & ex.Message, Color.IndianRed)
        Finally
            ' Every way out, an early Exit Sub included, gives the handlers back.
            _suppressHandlers = False
        End Try

    End Sub
    ''' <summary>
    ''' Refreshes the stored Make, Model, Range, fuel code and vehicle code for the row's UniqueID
    ''' from the DataRowView. Each nullable flag argument overwrites its flag only when it has a
    ''' value. An unknown UniqueID creates nothing and only reports to the status bar.
    ''' </summary>
    Private Sub AlterUserSelectionsOnCellsDictionary(ByVal InputColumn As DataGridViewColumn, ByVal InputDRV As DataRowView, ByVal AlteredByUser As Boolean?, ByVal AlteredByCarRules As Boolean?, ByVal AlteredByFuelRules As Boolean?, Optional ByVal SpecificColumnSettingValue As Boolean = True)
        Try
            If UserSelectionsOnCellsDictionary IsNot Nothing Then
                If UserSelectionsOnCellsDictionary.ContainsKey(CInt(InputDRV("UniqueID"))) Then
                    Dim SelectionEntry As CarRulesClass = UserSelectionsOnCellsDictionary(CInt(InputDRV("UniqueID")))
                    Dim WhatChanges As Tuple(Of Boolean, Boolean, Boolean, Boolean, Boolean) = UserSelectionsOnCellsDictionary(CInt(InputDRV("UniqueID"))).WhatIsChanged

                    SelectionEntry.SetMake = InputDRV("Make").ToString.Trim
                    SelectionEntry.SetModel = InputDRV("Model").ToString.Trim
                    SelectionEntry.SetRange = InputDRV("Range").ToString.Trim
                    SelectionEntry.SetFuelCode = InputDRV("Κωδικός Καυσίμου").ToString.Trim
                    SelectionEntry.SetCarCode = InputDRV("Κωδικός Οχήματος").ToString.Trim
                    If AlteredByUser.HasValue Then SelectionEntry.AlteredByUser = AlteredByUser.Value
                    If AlteredByCarRules.HasValue Then SelectionEntry.AlteredByCarRules = AlteredByCarRules.Value
                    If AlteredByFuelRules.HasValue Then SelectionEntry.AlteredByFuelRules = AlteredByFuelRules.Value

                    'WhatIsChanged
                    Dim IsCarCodeChanged As Boolean = WhatChanges.Item1
                    Dim IsMakeChanged As Boolean = WhatChanges.Item2
                    Dim IsModelChanged As Boolean = WhatChanges.Item3
                    Dim IsRangeChanged As Boolean = WhatChanges.Item4
                    Dim IsFuelCodeChanged As Boolean = WhatChanges.Item5
                    ' Only the position matching the column name is set to
                    ' SpecificColumnSettingValue. For example, column "Range" with True turns
                    ' (F,F,T,F,F) into (F,F,T,T,F). With no column or an unmatched name, the flags
                    ' stay as they were.
                    If InputColumn IsNot Nothing Then
                        Select Case InputColumn.Name
                            Case "Κωδικός Οχήματος"
                                IsCarCodeChanged = SpecificColumnSettingValue
                            Case "Make"
                                IsMakeChanged = SpecificColumnSettingValue
                            Case "Model"
                                IsModelChanged = SpecificColumnSettingValue
                            Case "Range"
                                IsRangeChanged = SpecificColumnSettingValue
                            Case "Κωδικός Καυσίμου"
                                IsFuelCodeChanged = SpecificColumnSettingValue
                        End Select
                        ' A Tuple cannot be modified, so a new one carrying the merged flags
                        ' replaces the old one.
                        WhatChanges = System.Tuple.Create(IsCarCodeChanged, IsMakeChanged, IsModelChanged, IsRangeChanged, IsFuelCodeChanged)
                        SelectionEntry.WhatIsChanged = WhatChanges
                    End If

                    UserSelectionsOnCellsDictionary(CInt(InputDRV("UniqueID"))) = SelectionEntry
                Else
                    UpdateStatusLabel(1, "⚠Δεν υπάρχει η καταχώρηση για τον UniqueID : " + InputDRV("UniqueID").ToString, Color.IndianRed)
                End If

            End If
        Catch ex As Exception
            UpdateStatusLabel(1, "⚠Exception Error At AlterUserSelectionsOnCellsDictionary : " & ex.Message, Color.IndianRed)
        End Try
    End Sub
    ''' <summary>
    ''' Returns the recorded change flags for a UniqueID, or five False values when the dictionary
    ''' has no entry for it.
    ''' </summary>
    Private Function GetWhatIsChanged(ByVal UniqueID As Integer) As Tuple(Of Boolean, Boolean, Boolean, Boolean, Boolean)
        Dim DefaultValue As Tuple(Of Boolean, Boolean, Boolean, Boolean, Boolean) = New Tuple(Of Boolean, Boolean, Boolean, Boolean, Boolean)(False, False, False, False, False)

        If UserSelectionsOnCellsDictionary.ContainsKey(UniqueID) Then
            Return UserSelectionsOnCellsDictionary(UniqueID).WhatIsChanged
        End If

        Return DefaultValue
    End Function

End Class
