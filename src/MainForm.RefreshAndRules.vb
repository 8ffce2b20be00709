' Recomputes the correlation flag on the main grid and runs the automated-rule workflow for a
' chosen row. A row-header click checks the row's rule state. It then calls LoadCreateRulesForm,
' which collects scraped criterion values, shows CreateRulesForm and acts on its result. A new
' rule is stamped onto the row. A deleted rule is reverted on every row that carried it, through
' UndoRuleInAllDataGridBasedOnRow. Programmatic cell writes are wrapped in the shared
' _suppressHandlers flag. UserSelectionsOnCellsDictionary is the same instance handed to
' ChangesForm. The binding source's filter is lifted during rule reverts and restored afterwards.
Imports System.ComponentModel
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Net.Http
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography
Imports Zuby.ADGV
Imports ClosedXML.Excel
Imports ExcelDataReader
Imports HtmlAgilityPack

Partial Public Class MainForm
    Inherits Form


    ''' <summary>
    ''' Recomputes NoCorrelationIsNeeded for every live row in the grid's current view. It then
    ''' turns binding notifications and layout back on and replays the binding-complete handler with
    ''' a Reset, so the grid reacts to the rewritten flags.
    ''' </summary>
    Private Sub ToolStripRefresh_Click(sender As Object, e As EventArgs) Handles ToolStripRefresh.Click
        ' Raised before the row writes so that handlers checking the flag ignore each programmatic
        ' edit. The Finally clears it on every exit, including the early Exit Sub.
        _suppressHandlers = True

        ' The grid may be bound through a BindingSource or directly to a DataView, so both are
        ' tried. With neither, dv stays Nothing and the method leaves through the Finally.
        Dim bs = TryCast(NewDataAVGView.DataSource, BindingSource)
        Try
            Dim dv As DataView
            If bs IsNot Nothing Then
                dv = TryCast(bs.List, DataView)
            Else
                dv = TryCast(NewDataAVGView.DataSource, DataView)
            End If
            If dv Is Nothing Then Exit Sub

            ' The rows are copied into a list first, so the loop does not walk a view whose order
            ' or membership can shift while the flag column is written.
            Dim rows As List(Of DataRow) = dv.Cast(Of DataRowView)().Select(Function(drv) drv.Row).ToList()

            For Each dr As DataRow In rows
                Dim drState = dr.RowState
                ' A Deleted row has no current version, so reading its vehicle code would throw.
                ' Detached rows are passed over as well.
                If drState = DataRowState.Deleted OrElse drState = DataRowState.Detached Then Continue For
                ' The vehicle code is trimmed and upper-cased before the dictionary lookup, so "
                ' ab12 " and "AB12" look up the same key.
                Dim code As String = dr("Κωδικός Οχήματος").ToString.Trim.ToUpper
                ' Worked cases: an ID present gives True. With ID null and the code in the
                ' dictionary with element (1) False, the result is True. If element (1) is True,
                ' or the code is absent, the result is False, which becomes DBNull below.
                Dim hasKey = Not dr.IsNull("ID") OrElse (CarRelationDictionary.ContainsKey(code) AndAlso Not CBool(CarRelationDictionary(code)(1)))
                ' As the day's load counts them, rows with an ID or of a vehicle code that needs no
                ' correlation get True and the others get DBNull, never False.
                dr("NoCorrelationIsNeeded") = If(hasKey, True, DBNull.Value)
            Next
            Dim currencyManager As CurrencyManager = TryCast(BindingContext(If(bs, NewDataAVGView.DataSource)), CurrencyManager)
            ' The grid's in-progress cell edit is committed first, then the BindingSource's
            ' pending row edit, so the view holds the new flags before binding resumes.
            NewDataAVGView.EndEdit()

            If bs IsNot Nothing Then
                bs.EndEdit()
            End If
        Finally
            If bs IsNot Nothing Then
                bs.RaiseListChangedEvents = True
                bs.ResumeBinding()
            End If
            NewDataAVGView.ResumeLayout()
            _suppressHandlers = False
            ' Called by hand after the flag is cleared, so the binding-complete logic runs once
            ' over the refreshed rows as if the whole list had been reset.
            NewDataAVGView_DataBindingComplete(NewDataAVGView, New DataGridViewBindingCompleteEventArgs(ListChangedType.Reset))
        End Try

    End Sub

    ''' <summary>
    ''' Returns True only when the key exists and all five WhatIsChanged booleans are True. A
    ''' missing key gives False, and so does (True, True, True, False, True). The row-header handler
    ''' uses it to require every editable field to be accepted before a row can become a rule.
    ''' </summary>
    Private Function AllChanged(ByVal key As Integer) As Boolean
        If Not UserSelectionsOnCellsDictionary.ContainsKey(key) Then Return False


        Dim CurrentValue As Tuple(Of Boolean, Boolean, Boolean, Boolean, Boolean) = UserSelectionsOnCellsDictionary.Item(key).WhatIsChanged

        If CurrentValue.Item1 = True AndAlso CurrentValue.Item2 = True AndAlso CurrentValue.Item3 = True AndAlso CurrentValue.Item4 = True AndAlso CurrentValue.Item5 = True Then Return True

        Return False
    End Function

    ''' <summary>
    ''' Selects the clicked row and makes it current, then branches. If rules have not run yet, only
    ''' a status warning is shown. A row with a positive RuleID can open its existing rule. Any
    ''' other row must pass AllChanged before it may seed a new rule.
    ''' </summary>
    Private Sub NewDataAVGView_RowHeaderMouseClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles NewDataAVGView.RowHeaderMouseClick

        ' Clicks on the column-header area arrive with RowIndex -1.
        If e.RowIndex < 0 Then Return

        NewDataAVGView.ClearSelection()
        NewDataAVGView.Rows(e.RowIndex).Selected = True

        ' Selecting the row does not move CurrentRow; setting CurrentCell does.
        ' LoadCreateRulesForm reads CurrentRow, so it must be the clicked row.
        If NewDataAVGView.Columns.Count > 0 Then NewDataAVGView.CurrentCell = NewDataAVGView.Rows(e.RowIndex).Cells(0)


        Dim UserSelection As MsgBoxResult

        If DoesTheRuleCodeIsBeenExecuted Then

            ' A numeric RuleID above zero marks a row already altered by a rule. Undoing a rule
            ' writes -1, which fails this test.
            If NewDataAVGView.Rows(e.RowIndex).Cells("RuleID").Value IsNot Nothing AndAlso IsNumeric(NewDataAVGView.Rows(e.RowIndex).Cells("RuleID").Value) AndAlso NewDataAVGView.Rows(e.RowIndex).Cells("RuleID").Value > 0 Then
                ' When the row also has a numeric ID, the rule form opens with CanDeleteRule
                ' False, as the message warns.
                If NewDataAVGView.Rows(e.RowIndex).Cells("ID").Value IsNot Nothing AndAlso IsNumeric(NewDataAVGView.Rows(e.RowIndex).Cells("ID").Value) Then
                    MSG = "Η επιλεγμένη γραμμή έχει ήδη αλλάξει βάση του κανόνα : " & NewDataAVGView.Rows(e.RowIndex).Cells("RuleID").Value.ToString & vbNewLine & vbNewLine & "Επίσης η εγγραφή έχει συσχετιστεί με τον πίνακα Allrev με κωδικό  : " & NewDataAVGView.Rows(e.RowIndex).Cells("ID").Value.ToString & vbNewLine & vbNewLine & "Δεν θα επιτρέπεται η αναίρεση κάποιου κανόνα ! " & vbNewLine & vbNewLine & "Επιθυμείτε να δείτε την φόρμα των κανόνων?"

                    UserSelection = MsgBox(MSG, vbExclamation + vbOKCancel, "Επιλογή από τον χρήστη")

                    If UserSelection = vbOK Then
                        Dim drv As DataRowView = TryCast(NewDataAVGView.CurrentRow?.DataBoundItem, DataRowView)
                        If drv Is Nothing Then Exit Sub

                        If NewDataAVGView.CurrentRow Is Nothing Then Exit Sub

                        ' The row's own RuleID is passed so the form opens on that rule.
                        LoadCreateRulesForm(drv, NewDataAVGView.Rows(e.RowIndex).Cells("RuleID").Value, False)
                    ElseIf UserSelection = vbCancel Then
                        Exit Sub
                    End If
                Else


                    MSG = "Η επιλεγμένη γραμμή έχει ήδη αλλάξει βάση του κανόνα : " & NewDataAVGView.Rows(e.RowIndex).Cells("RuleID").Value.ToString & vbNewLine & vbNewLine & "Επιθυμείτε να δείτε την φόρμα των κανόνων?"

                    UserSelection = MsgBox(MSG, vbInformation + vbOKCancel, "Επιλογή από τον χρήστη")

                    If UserSelection = vbOK Then
                        Dim drv As DataRowView = TryCast(NewDataAVGView.CurrentRow?.DataBoundItem, DataRowView)
                        If drv Is Nothing Then Exit Sub

                        If NewDataAVGView.CurrentRow Is Nothing Then Exit Sub

                        ' With no ID on the row, the same rule opens with deletion allowed.
                        LoadCreateRulesForm(drv, NewDataAVGView.Rows(e.RowIndex).Cells("RuleID").Value, True)
                    ElseIf UserSelection = vbCancel Then
                        Exit Sub
                    End If
                End If
            Else

                ' UniqueID is the key into UserSelectionsOnCellsDictionary.
                If Not AllChanged(NewDataAVGView.Rows(e.RowIndex).Cells("UniqueID").Value) Then
                    MSG = "Δεν μπορεί να γίνει εισαγωγή την συγκεκριμένης γραμμής στους αυτοματοποιημένους κανόνες διότι δεν έχει γίνει αποδοχή σε όλα τα επεξεργάσιμα πεδία. " & vbNewLine & vbNewLine & "Θέλετε να δείτε ποιά δεν έχουν γίνει ώστε να τα συμπληρώσετε ? "

                    UserSelection = MsgBox(MSG, vbQuestion + vbOKCancel, "Επιλογή από τον χρήστη")

                    If UserSelection = vbOK Then
                        ' A fresh ChangesForm is built here and given the same dictionary
                        ' instance. HighLightIt is called after Show so the form is already
                        ' displayed when this row's entry is marked.
                        ChangesFormInstance = New ChangesForm
                        ChangesFormInstance.UserSelectionsOnCellsDictionary = UserSelectionsOnCellsDictionary
                        ChangesFormInstance.Show(Me)


                        ChangesFormInstance.HighLightIt(NewDataAVGView.Rows(e.RowIndex).Cells("UniqueID").Value)
                    Else
                        Exit Sub
                    End If
                Else




                    MSG = "Εισαγωγή της συγκεκριμένης επιλεγμένης γραμμής στους αυτοματοποιημένους κανόνες ?" & vbNewLine & vbNewLine

                    UserSelection = MsgBox(MSG, vbInformation + vbOKCancel, "Επιλογή από τον χρήστη")


                    If UserSelection = vbOK Then

                        Dim drv As DataRowView = TryCast(NewDataAVGView.CurrentRow?.DataBoundItem, DataRowView)
                        If drv Is Nothing Then Exit Sub

                        If NewDataAVGView.CurrentRow Is Nothing Then Exit Sub


                        ' An ID of -1 means no existing rule is opened, so the form starts a new
                        ' one.
                        LoadCreateRulesForm(drv, -1, True)


                    ElseIf UserSelection = vbCancel Then
                        Exit Sub
                    End If

                End If

            End If
        Else
            UpdateStatusLabel(1, "⚠ Πρέπει να εφαρμοστούν οι κανόνες για να έχετε πρόσβαση σε αυτή την υπηρεσία ! ", Color.IndianRed)
            ' DoEvents lets the status label repaint before the handler returns.
            Application.DoEvents()
            Exit Sub

        End If



    End Sub

    ''' <summary>
    ''' Each criterion from GetCriteriaNamings is scraped from the URL built for the bound row.
    ''' Non-empty results, keyed by criterion ID, go to the form. With no results only a warning is
    ''' shown. After the dialog, NewIDCreated and DeleteID are checked independently, with -1
    ''' meaning nothing happened. Using disposes the form.
    ''' </summary>
    Private Sub LoadCreateRulesForm(ByVal drv As DataRowView, ByVal ID As Integer, ByVal CanDeleteRule As Boolean)

        Using form = New CreateRulesForm(NewDataAVGView.CurrentRow, ID, CanDeleteRule)

        Dim dt As DataTable = form.GetCriteriaNamings(Nothing)
        Dim Dict = New Dictionary(Of Integer, String)

        If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
            For Each row As DataRow In dt.Rows


                ' The ID text is converted to Integer implicitly, so a non-numeric ID throws.
                Dim ID_Of_Criterial_Checked As Integer = row.Item("ID").ToString
                Dim CriteriaSelection = row.Item("CriteriaSelection").ToString
                Dim FirstMatching As DataGridViewRow

                If drv Is Nothing Then Exit Sub

                ' The grid row is matched by reference to the bound DataRowView rather than by
                ' index, so sorting or filtering cannot pick the wrong row.
                FirstMatching = NewDataAVGView.Rows.Cast(Of DataGridViewRow).
                    FirstOrDefault(Function(r)
                                       Return r.DataBoundItem Is drv
                                   End Function)
                If FirstMatching Is Nothing Then Exit Sub


                Dim UrlAndVehicleLabel = CreateURLFromCellClick(FirstMatching)

                ' A blank URL ends the whole method, so the dialog is never shown.
                If String.IsNullOrWhiteSpace(UrlAndVehicleLabel.Item1) Then Exit Sub

                ' Called once per criterion with the same URL and that criterion's
                ' CriteriaSelection.
                Dim ResultOfCriteriaApplied = ScrapperModule.GetSeekingValue(UrlAndVehicleLabel.Item1, CriteriaSelection, ValueSeekingInWebtaoConst)

                ' Empty results are dropped, so Dict.Count stays 0 when nothing matched. A
                ' criterion ID repeated in dt would make Add throw.
                If Not String.IsNullOrEmpty(ResultOfCriteriaApplied) Then Dict.Add(ID_Of_Criterial_Checked, ResultOfCriteriaApplied)

            Next
            drv.EndEdit()
        End If
        If Dict.Count = 0 Then
            MessageBox.Show("Δεν βρέθηκαν αποτελέσματα για τα κριτήρια που επιλέχθηκαν.",
                            "Προσοχή",
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Warning)
        Else

            form.CriteriaNamingsResultsDictionary = Dict

            ' A DBNull Kwatt becomes an empty string through ToString.
            form.KWatt = drv.Item("Kwatt").ToString()

            ' The unit word is chosen in order. The field KWattWordDefineWhenAlteringElectric wins
            ' if set. Otherwise AppendToModel is used if it is non-empty, and failing both, "kW".
            ' Example: field "" and AppendToModel "" gives "kW".
            If String.IsNullOrEmpty(KWattWordDefineWhenAlteringElectric) AndAlso
               Not String.IsNullOrEmpty(ModelAlteringRulesBasedOnFuelObject.AppendToModel.ToString) Then
                form.KWattWordDefineWhenAlteringElectric = ModelAlteringRulesBasedOnFuelObject.AppendToModel.ToString()
            ElseIf Not String.IsNullOrEmpty(KWattWordDefineWhenAlteringElectric) Then

                form.KWattWordDefineWhenAlteringElectric = KWattWordDefineWhenAlteringElectric
            Else
                form.KWattWordDefineWhenAlteringElectric = "kW"

            End If

            form.ShowDialog(Me)
            If form.NewIDCreated <> -1 Then
                If drv Is Nothing Then Exit Sub
                Dim FirstMatching As DataGridViewRow = NewDataAVGView.Rows.Cast(Of DataGridViewRow).
                    FirstOrDefault(Function(r)
                                       Return r.DataBoundItem Is drv
                                   End Function)
                If FirstMatching Is Nothing Then Exit Sub
                ' The flag is kept up while three cells are written and RunValidations rechecks
                ' only this row. It is cleared just before HighlightRows repaints the grid.
                _suppressHandlers = True
                FirstMatching.Cells("RuleID").Value = form.NewIDCreated
                ' &= appends a line, so notes already in IssuesInformation are kept.
                FirstMatching.Cells("IssuesInformation").Value &= "Άλλαξε ο κατασκευαστής,μοντέλο,Range βάση του κανόνα : " & form.NewIDCreated.ToString & vbNewLine
                FirstMatching.Cells("GeneralIssues").Value = GeneralError.AlteringMakeModelRange

                Cursor.Current = Cursors.WaitCursor


                RunValidations(True, FirstMatching)
                _suppressHandlers = False
                HighlightRows(NewDataAVGView, "NoCorrelationIsNeeded", _SelectedDateFromDailyTax)

                Cursor.Current = Cursors.Default
            End If

            ' Checked separately from the creation branch, so one dialog session can both create
            ' and delete.
            If form.DeleteID <> -1 Then

                If drv Is Nothing Then Exit Sub

                Dim FirstMatching As DataGridViewRow = NewDataAVGView.Rows.Cast(Of DataGridViewRow).
                    FirstOrDefault(Function(r)
                                       Return r.DataBoundItem Is drv
                                   End Function)
                If FirstMatching Is Nothing Then Exit Sub

                If FirstMatching.Cells("RuleID").Value IsNot Nothing AndAlso IsNumeric(FirstMatching.Cells("RuleID").Value) Then
                    ' Rows are reverted only when the deleted rule is the one this row carries.
                    If FirstMatching.Cells("RuleID").Value = form.DeleteID Then
                        MSG = "Η επιλεγμένη εγγραφή ανήκε σε κανόνα με κωδικό " & FirstMatching.Cells("RuleID").Value.ToString & " ο οποίος διαγράφηκε ! " & vbNewLine &
                                                        "Τα στοιχεία για το Kωδικό οχήματος, Make, Model, Range, Κωδικό καυσίμου θα επανέλθουν στις αρχικές επιλογές για την συγκεκριμένη εγγραφή καθώς και για άλλες εγγραφές με τον ίδιο κωδικό κανόνα."

                        ' An information box has only an OK button, so the check below passes once
                        ' the user dismisses it.
                        Dim UserSelection As MsgBoxResult = MsgBox(MSG, vbInformation, "Επιλογή από τον χρήστη")
                        If UserSelection = vbOK Then
                            ' The filter is saved so the Finally can put it back even when a
                            ' revert throws.
                            Dim FilterOfTheGrid As String = NewDataBindingSource.Filter
                            Try
                                Cursor.Current = Cursors.WaitCursor

                                ' DataGridView.Rows holds only the rows of the bound view, so the
                                ' filter is lifted while the rows that it hides are reverted too.
                                NewDataBindingSource.RemoveFilter()
                                For Each gridRow As DataGridViewRow In NewDataAVGView.Rows
                                    If gridRow.IsNewRow Then Continue For

                                    UpdateStatusLabel(1, "⏳ Αναζήτηση εγγραφών για διαγραφή κανόνα " & form.DeleteID.ToString, Color.Azure)
                                    If gridRow.Cells("RuleID").Value IsNot Nothing AndAlso IsNumeric(gridRow.Cells("RuleID").Value) Then
                                        ' Each match is reverted one at a time, and
                                        ' UndoRuleInAllDataGridBasedOnRow revalidates and
                                        ' re-highlights after every row.
                                        If CInt(gridRow.Cells("RuleID").Value) = form.DeleteID Then UndoRuleInAllDataGridBasedOnRow(gridRow)
                                    End If

                                Next
                                UpdateStatusLabel(1, "", Control.DefaultBackColor)

                                Cursor.Current = Cursors.Default
                            Catch ex As Exception
                                ' The undo may have thrown while it had handlers suppressed, so
                                ' the flag is cleared here.
                                _suppressHandlers = False
                                Cursor.Current = Cursors.Default
                                UpdateStatusLabel(2, "⚠ Αδυναμία εκτέλεσης εντολής λόγω προβλήματος : " & ex.Message, Color.IndianRed)
                            Finally
                                NewDataBindingSource.Filter = FilterOfTheGrid
                            End Try

                        End If
                    End If
                End If


            End If
        End If
        End Using
    End Sub

    ''' <summary>
    ''' Copies the five Original* columns back into their editable cells, trimmed. RuleID is set to
    ''' -1 so positive-RuleID checks no longer match. The cells are marked LightCoral and the change
    ''' is recorded. The Original* cells must hold strings, because .trim is late-bound on each
    ''' value.
    ''' </summary>
    Public Sub UndoRuleInAllDataGridBasedOnRow(ByVal gridRow As DataGridViewRow)
        _suppressHandlers = True
        gridRow.Cells("Κωδικός Οχήματος").Value = gridRow.Cells("OriginalΚωδικόςΟχήματος").Value.trim
        gridRow.Cells("Κωδικός Καυσίμου").Value = gridRow.Cells("OriginalΚωδικόςΚαυσίμου").Value.trim
        gridRow.Cells("Make").Value = gridRow.Cells("OriginalMake").Value.trim
        gridRow.Cells("Model").Value = gridRow.Cells("OriginalModel").Value.trim
        gridRow.Cells("Range").Value = gridRow.Cells("OriginalRange").Value.trim
        gridRow.Cells("RuleID").Value = -1
        gridRow.Cells("IssuesInformation").Value = "Εγινε διαγραφή του κανόνα."
        gridRow.Cells("GeneralIssues").Value = GeneralError.DeleteRuleUndoEditableFields.ToString

        gridRow.Cells("Make").Style.BackColor = Color.LightCoral
        gridRow.Cells("Model").Style.BackColor = Color.LightCoral
        gridRow.Cells("Range").Style.BackColor = Color.LightCoral
        gridRow.Cells("Κωδικός Καυσίμου").Style.BackColor = Color.LightCoral
        gridRow.Cells("Κωδικός Οχήματος").Style.BackColor = Color.LightCoral

        gridRow.Cells("Make").ToolTipText = ""
        gridRow.Cells("Model").ToolTipText = ""
        gridRow.Cells("Range").ToolTipText = ""
        gridRow.Cells("Κωδικός Καυσίμου").ToolTipText = ""

        ' The change is recorded while handlers are still suppressed, before validation runs.
        AddChangesToWhatISChangedDictionary(gridRow)

        _suppressHandlers = False

        ' Validation runs with handlers back on, against this single row.
        RunValidations(True, gridRow)

        HighlightRows(NewDataAVGView, "NoCorrelationIsNeeded", _SelectedDateFromDailyTax)

        UpdateStatusLabel(1, "", Control.DefaultBackColor)
    End Sub

    ''' <summary>
    ''' Keeps a single ChangesForm. A new one is created when none exists or it was disposed.
    ''' Otherwise the existing form is shown again and given the current dictionary before being
    ''' brought to front.
    ''' </summary>
    Private Sub ViewChangesMadeInCorrelations_Click(sender As Object, e As EventArgs) Handles ViewChangesMadeInCorrelations.Click


        If ChangesFormInstance Is Nothing OrElse ChangesFormInstance.IsDisposed Then
            ChangesFormInstance = New ChangesForm
            ChangesFormInstance.UserSelectionsOnCellsDictionary = UserSelectionsOnCellsDictionary
            ChangesFormInstance.Show(Me)
        Else
            If Not ChangesFormInstance.Visible Then
                ChangesFormInstance.Visible = True
            End If

            ChangesFormInstance.UserSelectionsOnCellsDictionary = UserSelectionsOnCellsDictionary
            ChangesFormInstance.BringToFront()
        End If
    End Sub

    ''' <summary>
    ''' Opens the rule form with no grid row, no rule ID and deletion allowed. If a rule was deleted
    ''' there, every row carrying it is reverted with the filter lifted, the same way as after a
    ''' row-level deletion.
    ''' </summary>
    Private Sub RulesFormButton_Click(sender As Object, e As EventArgs) Handles RulesFormButton.Click
        Using form = New CreateRulesForm(Nothing, -1, True)
        form.ShowDialog(Me)
        If form.IsruleDeletedFromTheOutsideOfTheGrid Then
            MSG = String.Format("Θα πρέπει να γίνει έλεγχος για εγγραφές που ενδέχεται να υπάρχουν στον πίνακα συσχετίσεων, αφού ο κανόνας με κωδικό: {0} έχει διαγραφεί.", form.DeleteID)
            MessageBox.Show(MSG,
                                     "Κανόνας απενεργοποιήθηκε.",
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Exclamation)

            Dim FilterOfTheGrid As String = NewDataBindingSource.Filter
            Try
                Cursor.Current = Cursors.WaitCursor

                ' Rows hidden by the grid's filter are reverted too.
                NewDataBindingSource.RemoveFilter()
                For Each gridRow As DataGridViewRow In NewDataAVGView.Rows
                    If gridRow.IsNewRow Then Continue For

                    UpdateStatusLabel(1, "⏳ Αναζήτηση εγγραφών για διαγραφή κανόνα " & form.DeleteID.ToString, Color.Azure)
                    If gridRow.Cells("RuleID").Value IsNot Nothing AndAlso IsNumeric(gridRow.Cells("RuleID").Value) Then
                        If CInt(gridRow.Cells("RuleID").Value) = form.DeleteID Then UndoRuleInAllDataGridBasedOnRow(gridRow)
                    End If

                Next
                UpdateStatusLabel(1, "", Control.DefaultBackColor)
                Cursor.Current = Cursors.Default

            Catch ex As Exception

                _suppressHandlers = False
                Cursor.Current = Cursors.Default
                UpdateStatusLabel(2, "⚠ Αδυναμία εκτέλεσης εντολής λόγω προβλήματος : " & ex.Message, Color.IndianRed)

            Finally
                NewDataBindingSource.Filter = FilterOfTheGrid
            End Try

        End If
        End Using
    End Sub

    Private Sub eisagogioximatwndiagwnismou_Click(sender As Object, e As EventArgs) Handles eisagogioximatwndiagwnismou.Click
        ' Shown modally through the default form instance.
        AddNewCarForm.ShowDialog()
    End Sub

    Private Sub LegendButton_Click(sender As Object, e As EventArgs) Handles LegendButton.Click
        LegendForm.ShowDialog()
    End Sub

    ''' <summary>
    ''' After the grid filter changes, the grid is repainted and the rows are highlighted again.
    ''' </summary>
    Private Sub NewDataAVGView_FilterStringChanged(sender As Object, e As AdvancedDataGridView.FilterEventArgs) Handles NewDataAVGView.FilterStringChanged
        NewDataAVGView.Refresh()
        HighlightRows(NewDataAVGView, "NoCorrelationIsNeeded", _SelectedDateFromDailyTax)
    End Sub

    Private Sub NewDataAVGView_CellContentClick_1(sender As Object, e As DataGridViewCellEventArgs) Handles NewDataAVGView.CellContentClick

    End Sub

    ''' <summary>
    ''' The core must be ensured before Source is set, because setting Source starts the navigation.
    ''' As an Async Sub, it returns nothing to await, so its own Catch reports failures and callers
    ''' cannot wait for loading. A blank path does nothing.
    ''' </summary>
    Private Async Sub GetDataFromWeb(ByVal InputPath As String, ByVal FileNameOfSavedHtml As String)

        Try
            If Not String.IsNullOrWhiteSpace(InputPath) Then


                Await WebView22.EnsureCoreWebView2Async(Nothing)
                WebView22.Source = New Uri(InputPath)

            End If
        Catch ex As Exception
            UpdateStatusLabel(2, "⚠Αδυναμία λήψης στοιχείων από την σελίδα '" &
                     InputPath & "'" &
                     ex.Message, Color.IndianRed)

        End Try

    End Sub


End Class
