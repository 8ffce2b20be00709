' Handles the NewDataAVGView grid: it colours rows by their selection flag, issue code and date,
' toggles selection and filtering, builds a lookup URL from a row, and applies a value the user
' picked for a right-clicked cell. HighlightRows runs again after each filter change. A cell click
' passes CreateURLFromCellClick's result to GetDataFromWeb. OnSelectionValuePicked writes the
' value, marks the bound row, records the changed field through
' AlterUserSelectionsOnCellsDictionary, then may rerun the web lookup or the validations. The
' shared _suppressHandlers flag is raised while code itself writes cells, and
' UserSelectionsOnCellsDictionary, keyed by UniqueID, carries each row's fields and five change
' flags between these methods.
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports AKRegistrationClassLibrary
Imports System.IO
Imports HtmlAgilityPack
Imports Renci.SshNet
Imports System.Data.OleDb
Imports System.Security.Cryptography
Imports ExcelDataReader
Imports Zuby.ADGV
Imports OfficeOpenXml
Imports OfficeOpenXml.Style
Imports Microsoft.Web.WebView2.Core

Partial Public Class MainForm
    Inherits Form

    ''' <summary>
    ''' Repaints each non-new row and returns how many rows have the given column equal to 1; those
    ''' rows turn light blue and the rest light coral. The later checks run in order, so a later
    ''' rule overrides an earlier colour. For example, a row flagged 1 whose date differs from
    ''' SelectedDateTimeFromUser ends up Wheat but is still counted.
    ''' </summary>
    Private Function HighlightRows(ByVal dgv As DataGridView, ByVal columnName As String, Optional ByVal SelectedDateTimeFromUser As DateTime? = Nothing) As Integer
        Dim rowscount As Integer = 0
        For Each row As DataGridViewRow In dgv.Rows
            If Not row.IsNewRow Then
                Dim CellValue_selected = row.Cells(columnName).Value

                ' Nothing and DBNull are screened out before ToString is called. The trimmed text
                ' is then compared numerically with 1, so "1" and " 1 " both pass.
                If Not CellValue_selected Is Nothing AndAlso Not IsDBNull(CellValue_selected) AndAlso CellValue_selected.ToString.Trim = 1 Then
                    row.DefaultCellStyle.BackColor = Color.LightBlue
                    rowscount += 1
                Else
                    row.DefaultCellStyle.BackColor = Color.LightCoral
                End If
                ' GeneralIssues is compared as text with enum member names. Each match sets a
                ' style on specific cells only, and that style takes precedence over the row
                ' default set above.
                Dim CellValue_GeneralIssues = row.Cells("GeneralIssues").Value
                If Not CellValue_GeneralIssues Is Nothing AndAlso Not IsDBNull(CellValue_GeneralIssues) AndAlso CellValue_GeneralIssues.ToString.Trim = WorkingModule.GeneralError.AlteringFuelCode.ToString Then
                    row.Cells("Κωδικός Καυσίμου").Style.BackColor = Color.White
                End If
                If Not CellValue_GeneralIssues Is Nothing AndAlso Not IsDBNull(CellValue_GeneralIssues) AndAlso CellValue_GeneralIssues.ToString.Trim = WorkingModule.GeneralError.AlteringMakeModelRange.ToString Then
                    row.Cells("Make").Style.BackColor = Color.White
                    row.Cells("Model").Style.BackColor = Color.White
                    row.Cells("Range").Style.BackColor = Color.White
                End If
                ' Undoing a delete rule marks all five editable fields coral at cell level, so
                ' they keep that colour even if a later check changes the row default.
                If Not CellValue_GeneralIssues Is Nothing AndAlso Not IsDBNull(CellValue_GeneralIssues) _
                    AndAlso CellValue_GeneralIssues.ToString.Trim = WorkingModule.GeneralError.DeleteRuleUndoEditableFields.ToString Then
                    row.Cells("Make").Style.BackColor = Color.LightCoral
                    row.Cells("Model").Style.BackColor = Color.LightCoral
                    row.Cells("Range").Style.BackColor = Color.LightCoral
                    row.Cells("Κωδικός Καυσίμου").Style.BackColor = Color.LightCoral
                    row.Cells("Κωδικός Οχήματος").Style.BackColor = Color.LightCoral
                End If
                ' A row updated from tax data is set back to light blue at row level, but
                ' rowscount is not raised for it, so the returned count ignores this case.
                If Not CellValue_GeneralIssues Is Nothing AndAlso Not IsDBNull(CellValue_GeneralIssues) AndAlso CellValue_GeneralIssues.ToString.Trim = WorkingModule.LoggingReferenceCode.UpdatingAllRevDataFromTaxData.ToString Then
                    row.DefaultCellStyle.BackColor = Color.LightBlue
                End If
                If row.Cells("ID") IsNot Nothing Then  'IMPORTANT !
                    ' Ρύθμισε η στήλη "Selected" σε μόνο για ανάγνωση αν της εγγραφής έχει τιμη στο ID
                    Dim CellValue_ID = row.Cells("ID").Value
                    ' An ID holding only whitespace counts as empty, so that row stays selectable.
                    If CellValue_ID Is Nothing = False AndAlso Not String.IsNullOrWhiteSpace(CellValue_ID.ToString) Then
                        row.Cells("Selected").ReadOnly = True
                        row.Cells("Selected").Style.BackColor = Color.LightGray
                        row.Cells("Selected").ToolTipText = "Δεν επιτρέπεται η επιλογή για μεταβολή της συγκεκριμένης εγγραφής."
                    End If
                End If
                ' This check runs only when a date was passed in. The comparison uses the full
                ' DateTime, including the time, so a cell with the same day but a different time
                ' is still marked Wheat.
                If Not row.Cells("Ημερομηνία Ταξινόμησης") Is Nothing AndAlso Not row.Cells("Ημερομηνία Ταξινόμησης").Value Is Nothing AndAlso Not IsDBNull(row.Cells("Ημερομηνία Ταξινόμησης").Value) AndAlso SelectedDateTimeFromUser.HasValue AndAlso
                            (Convert.ToDateTime(row.Cells("Ημερομηνία Ταξινόμησης").Value) <> SelectedDateTimeFromUser) Then
                    ' Ρύθμισε το backcolor σε έντονο κόκκινο, για τα κελιά  Ημερομηνία Ταξινόμησης  άν η ημερομηνία (κελιού) είναι διαφορετική από την επιλεγμένη ημερομηνία
                    row.DefaultCellStyle.BackColor = Color.Wheat
                End If
            End If
        Next
        ' The status reports dgv.Rows.Count, which counts every row, including the new-row
        ' placeholder when adding is allowed, and not the selected count returned.
        UpdateStatusLabel(2, dgv.Rows.Count.ToString & " εγγραφές διαθέσιμες προς συσχέτιση.", Color.LightGreen)
        ' DoEvents lets the form paint the new colours before control returns to the caller.
        Application.DoEvents()
        Return rowscount
    End Function
    ''' <summary>
    ''' Writes the checkbox state into the Selected cell of every non-new row and shows the count in
    ''' the checkbox text. ToolStripUpdateAllRev is enabled only while the box is checked.
    ''' </summary>
    Private Sub SelectAllCHK_CheckedChanged(sender As Object, e As EventArgs)
        If _suppressHandlers Then Return
        Try
            SavedCursor = Me.Cursor
            Me.Cursor = Cursors.WaitCursor
            Dim NumberOfRecordsToBeSelected As Integer = 0
            Dim checkBox As CheckBox = CType(sender, CheckBox)
            ' The flag is raised around the loop so that handlers guarded by _suppressHandlers
            ' ignore each programmatic write instead of reacting once per row.
            _suppressHandlers = True
            For Each row As DataGridViewRow In NewDataAVGView.Rows
                If Not row.IsNewRow Then
                    row.Cells("Selected").Value = checkBox.Checked
                    ' Rows whose Selected cell is read-only are still written and counted, because
                    ' ReadOnly blocks only user edits, not code.
                    NumberOfRecordsToBeSelected = NumberOfRecordsToBeSelected + 1
                End If
            Next
            _suppressHandlers = False
            If checkBox.Checked = True Then
                SelectAllCHK.Text = "Έχουν επιλεχθεί όλες οι εγγραφές " & NumberOfRecordsToBeSelected.ToString
            Else
                SelectAllCHK.Text = "Επιλογή όλων των εγγραφών"
            End If
            ToolStripUpdateAllRev.Enabled = checkBox.Checked
        Catch ex As Exception
            UpdateStatusLabel(2, "⚠Αδυναμία αλλαγής λόγω προβλήματος : " & ex.Message, Color.IndianRed)
        End Try
        Me.Cursor = SavedCursor
    End Sub
    ''' <summary>
    ''' Switches the binding source between showing only rows where NoCorrelationIsNeeded is NULL
    ''' and showing all rows. ExecuteRules is enabled and tinted green only in the filtered view,
    ''' and the grid is recoloured afterwards.
    ''' </summary>
    Private Sub ViewRecordsNeededForCorrelationsCHK_CheckedChanged(sender As Object, e As EventArgs)
        If _suppressHandlers Then Return
        Try
            SavedCursor = Me.Cursor
            Me.Cursor = Cursors.WaitCursor
            Dim checkBox As CheckBox = CType(sender, CheckBox)
            If checkBox.Checked = True Then
                ViewRecordsNeededForCorrelationsCHK.Text = "Εμφανίζονται οι εγγραφές που πρέπει να συσχετιστούν"
            Else
                ViewRecordsNeededForCorrelationsCHK.Text = "Εμφανίζονται όλες οι εγγραφές (συσχετισμένες και μη)"
            End If
            ' EndEdit commits the cell being edited to its row before the rows are filtered or
            ' rebound.
            NewDataAVGView.EndEdit()
            With NewDataBindingSource
                ' If the source cannot filter, the handler returns here and leaves ExecuteRules
                ' and the filter unchanged.
                If Not .SupportsFiltering Then Exit Sub
                ExecuteRules.Enabled = CType(sender, CheckBox).Checked
                Dim NewFilter = If(CType(sender, CheckBox).Checked, "[NoCorrelationIsNeeded] Is NULL", String.Empty)
                If CType(sender, CheckBox).Checked = True Then
                    ExecuteRules.BackColor = Color.LightGreen
                Else
                    ExecuteRules.BackColor = Control.DefaultBackColor
                End If
                ' When the filter text is unchanged (the comparison ignores case),
                ' ResetBindings(False) refreshes the bound rows without reassigning the filter.
                ' Otherwise the new filter is applied.
                If String.Equals(.Filter, NewFilter, StringComparison.OrdinalIgnoreCase) Then
                    .ResetBindings(False)
                Else
                    .Filter = NewFilter
                End If
                ' Colours are reapplied after the view changes, with _SelectedDateFromDailyTax as
                ' the date that rows are compared against.
                HighlightRows(NewDataAVGView, "NoCorrelationIsNeeded", _SelectedDateFromDailyTax)
            End With
        Catch ex As Exception
            UpdateStatusLabel(2, "⚠Αδυναμία αλλαγής λόγω προβλήματος : " & ex.Message, Color.IndianRed)
        End Try
        Me.Cursor = SavedCursor

    End Sub

    Private Sub ViewLibraryForm_Click(sender As Object, e As EventArgs) Handles ViewLibraryForm.Click
        ' Opens LibraryForm modally, so the main form waits until it closes.
        LibraryForm.ShowDialog()
    End Sub
    Private Sub NewDataAVGView_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles NewDataAVGView.CellClick
        If _suppressHandlers Then Return
        ' Header clicks have RowIndex -1 and are ignored. When a vehicle code has no match, empty
        ' strings are still passed to GetDataFromWeb.
        If e.RowIndex >= 0 Then
            Dim row As DataGridViewRow = NewDataAVGView.Rows(e.RowIndex)
            Dim URLTuple = CreateURLFromCellClick(row)
            GetDataFromWeb(URLTuple.Item1, URLTuple.Item2)
            NewDataAVGView.SelectionMode = DataGridViewSelectionMode.CellSelect
        End If
    End Sub
    ''' <summary>
    ''' Builds a query URL and a display code from the vehicle, factory and type code cells. It
    ''' returns empty strings when the vehicle code is not in CarRelationDictionary or any step
    ''' throws. For example, a dictionary entry whose first item is A, factory 007 and type B give
    ''' "...?Coox=A&amp;COER=7&amp;Coty=B" and "A-7-B".
    ''' </summary>
    Private Function CreateURLFromCellClick(ByVal InputDataGridViewRow As DataGridViewRow) As Tuple(Of String, String)
        Dim GetCODETYPECAR As String
        Dim GetCODEFIRM As String
        Dim GetCOTY As String
        Dim Url As String = String.Empty
        Dim CodeFromWebUseByUser As String = String.Empty
        Dim MyTupleToReturn As New Tuple(Of String, String)("", "")
        Try
            ' The vehicle code is upper-cased before the lookup. A Nothing cell value throws on
            ' ToString here and ends in the Catch with empty results.
            If CarRelationDictionary.ContainsKey(InputDataGridViewRow.Cells("Κωδικός Οχήματος").Value.ToString.ToUpper) Then
                Application.DoEvents()
                GetCODETYPECAR = CarRelationDictionary.Item(InputDataGridViewRow.Cells("Κωδικός Οχήματος").Value.ToString.ToUpper())(0)
                ' CInt drops leading zeros and throws on non-numeric text, which sends the method
                ' to the Catch with both strings empty.
                GetCODEFIRM = CInt(InputDataGridViewRow.Cells("Κωδικός Εργοστασίου").Value.ToString)
                GetCOTY = InputDataGridViewRow.Cells("Κωδικός Τύπου").Value.ToString
                Url = WorkingModule.SettingsObject.WebAddress.ToString.Trim & "?Coox=" & GetCODETYPECAR & "&COER=" & GetCODEFIRM & "&Coty=" & GetCOTY
                CodeFromWebUseByUser = GetCODETYPECAR.ToString & "-" & GetCODEFIRM.ToString & "-" & GetCOTY.ToString
            Else
                UpdateStatusLabel(1, "Δεν υπάρχει καταχώρηση για τον κωδικό οχήματος " & InputDataGridViewRow.Cells("Κωδικός Οχήματος").Value.ToString.ToUpper, Color.IndianRed)
                Application.DoEvents()
            End If
        Catch ex As Exception
            Url = String.Empty
            CodeFromWebUseByUser = String.Empty
            UpdateStatusLabel(2, "⚠Αδυναμία δημιουργίας URL " & ex.Message, Color.IndianRed)
        End Try
        Return New Tuple(Of String, String)(Url, CodeFromWebUseByUser)
    End Function
    ''' <summary>
    ''' Applies a value picked for the last right-clicked cell, but only after the rules have been
    ''' executed; before that, the user gets a critical message and nothing changes.
    ''' </summary>
    Private Sub OnSelectionValuePicked(sender As Object, value As String)
        If _lastRightClickedCell Is Nothing Then Return
        If DoesTheRuleCodeIsBeenExecuted = False Then
            MSG = "Πρέπει πρώτα να εκτελεστούν οι κανόνες πριν γίνει οποιαδήποτε αλλαγή σε πεδία των εγγραφών. " & vbCrLf & vbCrLf
            MsgBox(MSG, MsgBoxStyle.Critical, "Επιλογή από τον χρήστη")
        Else
            Dim clickedRow As DataGridViewRow = _lastRightClickedCell.OwningRow
            Dim clickedColumn As DataGridViewColumn = _lastRightClickedCell.OwningColumn
            Dim DataRowToAlterData As DataRowView
            Try
                ' The flag is raised before the cell is written so that guarded handlers ignore
                ' this change. Each exit path below lowers it again.
                _suppressHandlers = True
                DataRowToAlterData = CType(clickedRow.DataBoundItem, DataRowView)
                ' Get the old value.
                Dim oldValue As String = If(_lastRightClickedCell.Value, String.Empty).ToString()
                ' Apply the new value.
                _lastRightClickedCell.Value = value
                ' Apply style changes.
                _lastRightClickedCell.Style.BackColor = Color.Yellow
                ' Set tooltip with the old value.
                _lastRightClickedCell.ToolTipText = "Old value: " & oldValue
                ' Make sure the foreground color is black.
                _lastRightClickedCell.Style.ForeColor = Color.Black
                ' Marking the bound row with UserMadeChangesToCells and ending its edit commits
                ' the new value to the DataRow before AlterUserSelectionsOnCellsDictionary reads
                ' the row's fields.
                DataRowToAlterData("LoggingIssues") = WorkingModule.LoggingReferenceCode.UserMadeChangesToCells
                DataRowToAlterData.EndEdit()
            Catch ex As Exception
                UpdateStatusLabel(1, "⚠Exception Error At OnSelectionValuePicked : " & ex.Message, Color.IndianRed)
                ' The flag is lowered here by hand because this Try has no Finally.
                _suppressHandlers = False
                Exit Sub
            End Try
            ' Flags the edited column as changed and the entry as altered by the user. Passing
            ' Nothing for AlteredByRules leaves that flag as it was.
            AlterUserSelectionsOnCellsDictionary(clickedColumn, DataRowToAlterData, True, Nothing, True)
            Try
                ' Editing Model reruns the web lookup. The grid row is found again by UniqueID,
                ' and ExecuteUpdateOnkWat receives its vehicle code, a freshly built URL pair, the
                ' Model cell text and the picked value.
                If clickedColumn.Name.ToUpper = "MODEL" Then
                    If DataRowToAlterData Is Nothing Then Exit Sub
                    Dim DesiredRowToExecuteWebSearch As DataGridViewRow = (From row As DataGridViewRow In DirectCast(NewDataAVGView, System.Windows.Forms.DataGridView).Rows
                                                                           Where CType(row.DataBoundItem, DataRowView)("UniqueID").ToString = DataRowToAlterData("UniqueID").ToString
                                                                          ).FirstOrDefault
                    If DesiredRowToExecuteWebSearch Is Nothing Then Exit Sub
                    Dim UrlTuple As Tuple(Of String, String) = CreateURLFromCellClick(DesiredRowToExecuteWebSearch)
                    ExecuteUpdateOnkWat(DesiredRowToExecuteWebSearch, DesiredRowToExecuteWebSearch.Cells("Κωδικός Οχήματος").Value?.ToString.Trim,
                                                                UrlTuple, clickedRow.Cells("Model").Value?.ToString.Trim, value, "",
                                                                True, False, True)
                End If
                ' The cell value is accessed late-bound as an object with Item1 to Item3. If all
                ' three are empty, the validations are rerun for the matching row; a Nothing cell
                ' value throws into the Catch below.
                If {clickedRow.Cells("SeekingInfosFromWebTao").Value.Item1,
                            clickedRow.Cells("SeekingInfosFromWebTao").Value.Item2,
                            clickedRow.Cells("SeekingInfosFromWebTao").Value.Item3}.All(Function(s) String.IsNullOrEmpty(s)) Then
                    ' Failed to retrieve Code from web but changes has been made ,so run Validations to check again the issues
                    If DataRowToAlterData Is Nothing Then Exit Sub
                    Dim DesiredRow As DataGridViewRow = (From row As DataGridViewRow In DirectCast(NewDataAVGView, System.Windows.Forms.DataGridView).Rows
                                                         Where CType(row.DataBoundItem, DataRowView)("UniqueID").ToString = DataRowToAlterData("UniqueID").ToString
                                                        ).FirstOrDefault
                    If DesiredRow Is Nothing Then Exit Sub
                    RunValidations(False, DesiredRow)
                End If
            Catch ex As Exception
                UpdateStatusLabel(1, "⚠Exception Error At OnSelectionValuePicked : " & ex.Message, Color.IndianRed)
            Finally
                ' Every way out, an early Exit Sub included, gives the handlers back.
                _suppressHandlers = False
            End Try

        End If
    End Sub
    ''' <summary>
    ''' Copies the row's current Make, Model, Range, fuel code and vehicle code into the
    ''' CarRulesClass entry for its UniqueID. The user and rules flags are updated only when a value
    ''' is given. The change flag for InputColumn is set to SpecificColumnSettingValue.
    ''' </summary>
    Private Sub AlterUserSelectionsOnCellsDictionary(ByVal InputColumn As DataGridViewColumn, ByVal InputDRV As DataRowView, ByVal AlteredByUser As Nullable(Of Boolean), AlteredByRules As Nullable(Of Boolean), Optional ByVal SpecificColumnSettingValue As Boolean = True)
        Try
            If UserSelectionsOnCellsDictionary Is Nothing Then Exit Sub
            ' UniqueID goes through CInt, so a missing or non-numeric value ends in the Catch. An
            ' ID with no entry only produces a status message.
            If UserSelectionsOnCellsDictionary.ContainsKey(CInt(InputDRV("UniqueID"))) Then
                Dim TempCarRulesClass As CarRulesClass = UserSelectionsOnCellsDictionary.Item(CInt(InputDRV("UniqueID")))
                Dim OriginalTuple As Tuple(Of Boolean, Boolean, Boolean, Boolean, Boolean) = UserSelectionsOnCellsDictionary.Item(CInt(InputDRV("UniqueID"))).WhatIsChanged
                TempCarRulesClass.SetMake = InputDRV("Make").ToString.Trim
                TempCarRulesClass.SetModel = InputDRV("Model").ToString.Trim
                TempCarRulesClass.SetRange = InputDRV("Range").ToString.Trim
                TempCarRulesClass.SetFuelCode = InputDRV("Κωδικός Καυσίμου").ToString.Trim
                TempCarRulesClass.SetCarCode = InputDRV("Κωδικός Οχήματος").ToString.Trim
                If AlteredByUser.HasValue Then TempCarRulesClass.AlteredByUser = AlteredByUser.Value
                If AlteredByRules.HasValue Then TempCarRulesClass.AlteredByRules = AlteredByRules.Value
                ' WhatIsChanged holds the flags in the order vehicle, make, model, range, fuel
                ' code. For example, editing Range with the default True turns (F,F,F,F,F) into
                ' (F,F,F,T,F).
                Dim ChangedCar As Boolean = OriginalTuple.Item1
                Dim ChangedMake As Boolean = OriginalTuple.Item2
                Dim ChangedModel As Boolean = OriginalTuple.Item3
                Dim ChangedRange As Boolean = OriginalTuple.Item4
                Dim ChangedFuelCode As Boolean = OriginalTuple.Item5

                ' With no column, the stored flags are left alone. A column not listed below
                ' rebuilds the tuple with the same values.
                If Not InputColumn Is Nothing Then
                    Select Case InputColumn.Name
                        Case "Κωδικός Οχήματος"
                            ChangedCar = SpecificColumnSettingValue
                        Case "Make"
                            ChangedMake = SpecificColumnSettingValue
                        Case "Model"
                            ChangedModel = SpecificColumnSettingValue
                        Case "Range"
                            ChangedRange = SpecificColumnSettingValue
                        Case "Κωδικός Καυσίμου"
                            ChangedFuelCode = SpecificColumnSettingValue
                    End Select
                    OriginalTuple = Tuple.Create(ChangedCar, ChangedMake, ChangedModel, ChangedRange, ChangedFuelCode)
                    TempCarRulesClass.WhatIsChanged = OriginalTuple
                End If
                UserSelectionsOnCellsDictionary.Item(CInt(InputDRV("UniqueID"))) = TempCarRulesClass
            Else
                UpdateStatusLabel(1, "⚠Δεν υπάρχει η καταχώρηση για τον UniqueID : " & InputDRV("UniqueID").ToString, Color.IndianRed)
            End If
        Catch ex As Exception
            UpdateStatusLabel(1, "⚠Exception Error At AlterUserSelectionsOnCellsDictionary : " & ex.Message, Color.IndianRed)
        End Try
    End Sub
    ''' <summary>
    ''' Returns the five change flags for a UniqueID, or all False when the dictionary has no entry
    ''' for it.
    ''' </summary>
    Private Function GetWhatIsChanged(ByVal UniqueID As Integer) As Tuple(Of Boolean, Boolean, Boolean, Boolean, Boolean)
        GetWhatIsChanged = New Tuple(Of Boolean, Boolean, Boolean, Boolean, Boolean)(False, False, False, False, False)
        If UserSelectionsOnCellsDictionary.ContainsKey(UniqueID) Then
            Dim TempCarRulesClass As CarRulesClass = UserSelectionsOnCellsDictionary(UniqueID)
            GetWhatIsChanged = UserSelectionsOnCellsDictionary.Item(UniqueID).WhatIsChanged
        End If
    End Function
End Class
