Imports System.Data.SqlClient
Imports System.Net.Http
Imports Microsoft.Web.WebView2.Core
Imports Renci.SshNet
Imports Zuby.ADGV
Imports OfficeOpenXml

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    ' Flag to suppress event handler actions when programmatically updating cell values

    ''' <summary>
    ''' Call the Sub formCharingRule where the user will place the available values that correspond to the IDs that identify the allrev data records
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub DataGridView1_RowHeaderMouseClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles NewDataAVGView.RowHeaderMouseClick
        Dim c As MsgBoxResult
        ' A click on the column-header row gives -1 and has no data row.
        If e.RowIndex < 0 Then Return

        ' The clicked row is made current because the row view below is taken from CurrentRow, and
        ' LoadCreateRulesForm builds its form from CurrentRow. Without this, a header click would
        ' act on whatever row was current before.
        NewDataAVGView.ClearSelection()
        NewDataAVGView.Rows(e.RowIndex).Selected = True
        If NewDataAVGView.Columns.Count > 0 Then
            NewDataAVGView.CurrentCell = NewDataAVGView.Rows(e.RowIndex).Cells(0)
        End If


        ' Rule creation and review are available only after the rules have been applied. Otherwise
        ' only the status bar is updated.
        If DoesTheRuleCodeIsBeenExecuted = True Then

            ' A RuleID above zero means a rule already changed this row. An undone rule writes -1,
            ' so such rows fall through to the new-rule branch.
            If NewDataAVGView.Rows(e.RowIndex).Cells("RuleID").Value IsNot Nothing AndAlso IsNumeric(NewDataAVGView.Rows(e.RowIndex).Cells("RuleID").Value) AndAlso NewDataAVGView.Rows(e.RowIndex).Cells("RuleID").Value > 0 Then  'If a rule is been applied so Im preventing de update of the eficent correlated record and deletion of the rule
                ' A numeric ID means the row is linked to an Allrev record. The rules form then
                ' opens with deletion disabled (False below).
                If Not NewDataAVGView.Rows(e.RowIndex).Cells("ID").Value Is Nothing AndAlso IsNumeric(NewDataAVGView.Rows(e.RowIndex).Cells("ID").Value) Then
                    MSG = "Η επιλεγμένη γραμμή έχει ήδη αλλάξει βάση του κανόνα : " & NewDataAVGView.Rows(e.RowIndex).Cells("RuleID").Value.ToString & vbCrLf & vbCrLf & "Επίσης η εγγραφή έχει συσχετιστεί με τον πίνακα Allrev με κωδικό  : " & NewDataAVGView.Rows(e.RowIndex).Cells("ID").Value.ToString & vbCrLf & vbCrLf & "Δεν θα επιτρέπεται η αναίρεση κάποιου κανόνα ! " & vbCrLf & vbCrLf & "Επιθυμείτε να δείτε την φόρμα των κανόνων?"

                    c = MsgBox(MSG, MsgBoxStyle.Critical + MsgBoxStyle.OkCancel + MsgBoxStyle.Question, "Επιλογή από τον χρήστη")

                    If c = MsgBoxResult.Ok Then

                        ' Get the current DataRowView from the DataGridView's BindingSource
                        Dim drv As DataRowView = TryCast(NewDataAVGView.CurrentRow?.DataBoundItem, DataRowView)
                        If drv Is Nothing Then Return
                        If NewDataAVGView.CurrentRow Is Nothing Then Return
                        ' False opens the existing rule with deletion disabled, because the row is
                        ' linked to an Allrev record.
                        LoadCreateRulesForm(drv, NewDataAVGView.Rows(e.RowIndex).Cells("RuleID").Value, False)
                    ElseIf c = MsgBoxResult.Cancel Then
                        Return
                    End If

                Else
                    MSG = "Η επιλεγμένη γραμμή έχει ήδη αλλάξει βάση του κανόνα : " & NewDataAVGView.Rows(e.RowIndex).Cells("RuleID").Value.ToString & vbCrLf & vbCrLf & "Επιθυμείτε να δείτε την φόρμα των κανόνων?"

                    c = MsgBox(MSG, MsgBoxStyle.Information + MsgBoxStyle.OkCancel, "Επιλογή από τον χρήστη")

                    If c = MsgBoxResult.Ok Then

                        ' Get the current DataRowView from the DataGridView's BindingSource
                        Dim drv As DataRowView = TryCast(NewDataAVGView.CurrentRow?.DataBoundItem, DataRowView)
                        If drv Is Nothing Then Return
                        If NewDataAVGView.CurrentRow Is Nothing Then Return
                        LoadCreateRulesForm(drv, NewDataAVGView.Rows(e.RowIndex).Cells("RuleID").Value, True)
                    ElseIf c = MsgBoxResult.Cancel Then
                        Return
                    End If

                End If

            Else
                ' A rule can be created only after every editable field of the row has been
                ' accepted. Otherwise the changes list opens with this row highlighted.
                If Not AllChanged(NewDataAVGView.Rows(e.RowIndex).Cells("UniqueID").Value) Then
                    MSG = "Δεν μπορεί να γίνει εισαγωγή την συγκεκριμένης γραμμής στους αυτοματοποιημένους κανόνες διότι δεν έχει γίνει αποδοχή σε όλα τα επεξεργάσιμα πεδία. " & vbCrLf & vbCrLf & "Θέλετε να δείτε ποιά δεν έχουν γίνει ώστε να τα συμπληρώσετε ? "
                    c = MsgBox(MSG, MsgBoxStyle.OkCancel + MsgBoxStyle.Question, "Επιλογή από τον χρήστη")
                    If c = MsgBoxResult.Ok Then

                        ' This replaces the stored instance, so the changes menu button later
                        ' reuses this window.
                        ChangesFormInstance = New ChangesForm()
                        ChangesFormInstance.UserSelectionsOnCellsDictionary = UserSelectionsOnCellsDictionary
                        ChangesFormInstance.Show(Me)
                        ChangesFormInstance.HighLightIt(NewDataAVGView.Rows(e.RowIndex).Cells("UniqueID").Value)

                    Else

                        Return
                    End If

                Else
                    MSG = "Εισαγωγή της συγκεκριμένης επιλεγμένης γραμμής στους αυτοματοποιημένους κανόνες ?" & vbCrLf & vbCrLf

                    c = MsgBox(MSG, MsgBoxStyle.Information + MsgBoxStyle.OkCancel, "Επιλογή από τον χρήστη")

                    If c = MsgBoxResult.Ok Then
                        ' Get the current DataRowView from the DataGridView's BindingSource
                        Dim drv As DataRowView = TryCast(NewDataAVGView.CurrentRow?.DataBoundItem, DataRowView)
                        If drv Is Nothing Then Return
                        If NewDataAVGView.CurrentRow Is Nothing Then Return
                        ' -1 tells the rules form to create a new rule rather than open an
                        ' existing one.
                        LoadCreateRulesForm(drv, -1, True)
                    ElseIf c = MsgBoxResult.Cancel Then
                    End If
                End If
            End If
        Else
            ' Update status bar with info
            UpdateStatusLabel(1, "⚠ Πρέπει να εφαρμοστούν οι κανόνες για να έχετε πρόσβαση σε αυτή την υπηρεσία ! ", Color.IndianRed)
        End If
    End Sub

    ' Create rules form where the user can generate new rules or update existing ones
    Private Sub LoadCreateRulesForm(ByVal drv As DataRowView, ByVal ID As Integer, ByVal CanDeleteRule As Boolean)
        ' The form receives CurrentRow, not the row view. The header-click handler sets the
        ' current cell first so that the two match.
        Using CreateForm = New CreateRulesForm(NewDataAVGView.CurrentRow, ID, CanDeleteRule)


        Dim c As MsgBoxResult

        ' Get the criteria naming Web category from createrules form 
        Dim criteriaNamingsTable As DataTable = CreateForm.GetCriteriaNamings(Nothing)

        Dim CriteriaNamingsResultsDictionary As New Dictionary(Of Integer, String)

        If criteriaNamingsTable IsNot Nothing AndAlso criteriaNamingsTable.Rows.Count > 0 Then
            ' Iterate through each row if necessary
            For Each crithrow As DataRow In criteriaNamingsTable.Rows

                ' Access column values by column name
                Dim crit_ID As Integer = crithrow("ID").ToString
                Dim crit_SeekingString As Object = crithrow("CriteriaSelection").ToString

                ' A Return inside this loop abandons the whole method, so no rules form is shown
                ' for this row.
                If drv Is Nothing Then Return

                ' Get the scraped information from the 'AllRev' table based on the User selected grid row and store it in the dictionary that holds them for future use
                Dim wantedRow As DataGridViewRow = NewDataAVGView.Rows.Cast(Of DataGridViewRow).FirstOrDefault(Function(r) r.DataBoundItem Is drv)
                If wantedRow Is Nothing Then Return

                ' Create the URL to synchronize with the data from the web for the current row
                Dim URLInfoFromTheWebTuple = CreateURLFromCellClick(wantedRow)

                ' see if I can find scrp information for the current row from the web and see If I can scrap information only if the URL is not white space 
                If String.IsNullOrWhiteSpace(URLInfoFromTheWebTuple.Item1) Then Return

                ' Get the website html information based on the 'any selected row' data for the Selected critiria
                Dim seekingValue = ScrapperModule.GetSeekingValue(URLInfoFromTheWebTuple.Item1, crit_SeekingString, 1500).ToString

                ' Empty results are skipped. Add throws on a repeated key, so criterion IDs must
                ' be unique.
                If Not String.IsNullOrEmpty(seekingValue) Then
                    CriteriaNamingsResultsDictionary.Add(crit_ID, seekingValue)
                End If
            Next
            ' Commits any pending edit on the bound row before the rules form works with it.
            drv.EndEdit()
        End If

        'Show Message when no vehicles were found
        If CriteriaNamingsResultsDictionary.Count = 0 Then
            MessageBox.Show("Δεν βρέθηκαν αποτελέσματα για τα κριτήρια που επιλέχθηκαν.", "Προσοχή", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If
        ' Assign the results to the CreateForm properties
        CreateForm.CriteriaNamingsResultsDictionary = CriteriaNamingsResultsDictionary
        ' Kwatt number code information for charging for electric cars
        CreateForm.KWatt = drv("Kwatt").ToString
        ' Get the keyword to alter make and model based on Kwatt code number from the Charging Prices from Local category we scanned earlier
        If String.IsNullOrEmpty(KWattWordDefineWhenAlteringElectric) AndAlso Not String.IsNullOrEmpty(ModelAlteringRulesBasedOnFuelObject.AppendToModel.ToString) Then
            CreateForm.KWattWordDefineWhenAlteringElectric = ModelAlteringRulesBasedOnFuelObject.AppendToModel.ToString
        ElseIf Not String.IsNullOrEmpty(KWattWordDefineWhenAlteringElectric) Then
            CreateForm.KWattWordDefineWhenAlteringElectric = KWattWordDefineWhenAlteringElectric
        Else
            CreateForm.KWattWordDefineWhenAlteringElectric = "kW"
        End If
        CreateForm.ShowDialog(Me)
        ' Check the returned value
        If CreateForm.NewIDCreated <> -1 Then

            If drv Is Nothing Then Return
            ' Find the gridrow for the clicked row in the grid
            Dim datagridstartingrow As DataGridViewRow = CType(NewDataAVGView.Rows.Cast(Of DataGridViewRow)().FirstOrDefault(Function(r) r.DataBoundItem Is drv), DataGridViewRow)
            If datagridstartingrow Is Nothing Then Return
            ' Suppresses cell-change handlers so the programmatic writes below are not treated as
            ' user edits. Validation also runs before they are re-enabled.
            _suppressHandlers = True

            datagridstartingrow.Cells("RuleID").Value = CreateForm.NewIDCreated
            ' The note is appended, so repeated rule applications accumulate in IssuesInformation.
            datagridstartingrow.Cells("IssuesInformation").Value &= "Άλλαξε ο κατασκευαστής,μοντέλο,Range βάση του κανόνα : " & CreateForm.NewIDCreated.ToString & vbCrLf
            datagridstartingrow.Cells("GeneralIssues").Value = GeneralError.AlteringMakeModelRange


            Cursor.Current = Cursors.WaitCursor
            RunValidations(True, datagridstartingrow)
            _suppressHandlers = False

            ' Highlighting is rerun after validation so row colours reflect the new rule.
            HighlightRows(NewDataAVGView, "NoCorrelationIsNeeded", _SelectedDateFromDailyTax)
            Cursor.Current = Cursors.Default

        End If

        ' -1 means no rule was deleted. This check is separate from the creation check above, so
        ' both outcomes are examined after one dialog.
        If CreateForm.DeleteID <> -1 Then

            ' Find the gridrow for the clicked row in the grid
            If drv Is Nothing Then Return
            Dim datagridstartingrow = NewDataAVGView.Rows.Cast(Of [DataGridViewRow]).FirstOrDefault(Function(r) r.DataBoundItem Is drv)
            If datagridstartingrow Is Nothing Then Return

            ' Undo the rule
            If datagridstartingrow.Cells("RuleID").Value IsNot Nothing AndAlso IsNumeric(datagridstartingrow.Cells("RuleID").Value) Then
                ' The undo runs only when the clicked row itself carried the deleted rule. If a
                ' different rule was deleted from this form, no grid row is restored here.
                If datagridstartingrow.Cells("RuleID").Value = CreateForm.DeleteID Then
                    MSG = "Η επιλεγμένη εγγραφή ανήκε σε κανόνα με κωδικό " & datagridstartingrow.Cells("RuleID").Value.ToString & " ο οποίος διαγράφηκε ! " & vbCrLf & "Τα στοιχεία για το Kωδικό οχήματος, Make, Model, Range, Κωδικό καυσίμου θα επανέλθουν στις αρχικές επιλογές για την συγκεκριμένη εγγραφή καθώς και για άλλες εγγραφές με τον ίδιο κωδικό κανόνα."
                    ' Inform the user that the rule will be undone for the particular row and all rows with the same ID
                    c = MsgBox(MSG, MsgBoxStyle.Information, "Επιλογή από τον χρήστη")
                    If c = MsgBoxResult.Ok Then

                        Dim FilterOfTheGrid As String = NewDataBindingSource.Filter
                        Try
                            Cursor.Current = Cursors.WaitCursor
                            ' Every row carrying the deleted rule is restored, including the
                            ' clicked one and those hidden by the grid's filter. The grid's
                            ' placeholder new row is skipped because it has no data.
                            NewDataBindingSource.RemoveFilter()
                            For Each rgrow As DataGridViewRow In NewDataAVGView.Rows
                                If rgrow.IsNewRow Then Continue For
                                ' Show information in status bar for the amount of data being searched for changing
                                UpdateStatusLabel(1, "⏳ Αναζήτηση εγγραφών για διαγραφή κανόνα " & CreateForm.DeleteID.ToString, Color.Azure)
                                If rgrow.Cells("RuleID").Value IsNot Nothing AndAlso IsNumeric(rgrow.Cells("RuleID").Value) AndAlso CInt(rgrow.Cells("RuleID").Value) = CreateForm.DeleteID Then
                                    UndoRuleInAllDataGridBasedOnRow(rgrow)
                                End If
                            Next
                            UpdateStatusLabel(1, "", DefaultBackColor)
                            Cursor.Current = Cursors.Default


                        Catch ex As Exception
                            ' The flag is reset here because an exception during an undo can leave
                            ' it set.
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

        End Using
    End Sub

    ''' <summary>
    ''' Restores one row to its imported values and marks the rule as removed. The Original columns
    ''' must hold strings, because the late-bound Trim fails on DBNull or Nothing. When called from
    ''' the deletion loops, the validations and highlighting below run once per restored row.
    ''' </summary>
    Public Sub UndoRuleInAllDataGridBasedOnRow(ByVal gridRow As DataGridViewRow)
        ' Suppress event handlers to avoid triggering cell value changed events programmatically
        _suppressHandlers = True
        ' 1. Update the grid cells with the original value
        gridRow.Cells("Κωδικός Οχήματος").Value = gridRow.Cells("OriginalΚωδικόςΟχήματος").Value.trim
        gridRow.Cells("Κωδικός Καυσίμου").Value = gridRow.Cells("OriginalΚωδικόςΚαυσίμου").Value.trim
        gridRow.Cells("Make").Value = gridRow.Cells("OriginalMake").Value.trim
        gridRow.Cells("Model").Value = gridRow.Cells("OriginalModel").Value.trim
        gridRow.Cells("Range").Value = gridRow.Cells("OriginalRange").Value.trim

        'Put information in the datagrid for current correlation 
        gridRow.Cells("RuleID").Value = -1  ' Ανάιρεση Κανόνα
        ' This overwrites the text rather than appending to it, so the notes added when the rule
        ' was applied are lost.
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

        'Write information in the ChangesForm dictionary and update Labels
        AddChangesToWhatISChangedDictionary(gridRow)
        _suppressHandlers = False
        RunValidations(True, gridRow)


        HighlightRows(NewDataAVGView, "NoCorrelationIsNeeded", _SelectedDateFromDailyTax)
        UpdateStatusLabel(1, "", DefaultBackColor)
    End Sub

    ''' <summary>
    ''' Only one changes window is kept. The dictionary reference is reassigned on each click so the
    ''' window shows the current selections.
    ''' </summary>
    Private Sub ViewChangesMadeInCorrelations_Click(sender As Object, e As EventArgs) Handles ViewChangesMadeInCorrelations.Click
        ' Check if the instance is either Nothing or Disposed
        If ChangesFormInstance Is Nothing OrElse ChangesFormInstance.IsDisposed Then
            ' Create a new instance and assign it to the member variable
            ChangesFormInstance = New ChangesForm()
            ChangesFormInstance.UserSelectionsOnCellsDictionary = UserSelectionsOnCellsDictionary
            ' Show the form
            ChangesFormInstance.Show(Me)
        Else
            ' Make the instance visible if needed and bring it to the front
            If Not ChangesFormInstance.Visible Then ChangesFormInstance.Visible = True
            ChangesFormInstance.UserSelectionsOnCellsDictionary = UserSelectionsOnCellsDictionary
            ChangesFormInstance.BringToFront()
        End If
    End Sub

    Private Sub RulesFormButton_Click(sender As Object, e As EventArgs) Handles RulesFormButton.Click

        ' Opened without a grid row and with deletion allowed. Any rule deleted here is undone
        ' below on every matching grid row.
        Using CreateForm = New CreateRulesForm(Nothing, -1, True)
        CreateForm.ShowDialog(Me)

        ' No per-row confirmation is asked. All rows holding the deleted rule ID are restored
        ' after the single warning.
        If CreateForm.IsruleDeletedFromTheOutsideOfTheGrid Then
            ' Inform the user that a rule was deleted 
            MSG = $"Θα πρέπει να γίνει έλεγχος για εγγραφές που ενδέχεται να υπάρχουν στον πίνακα συσχετίσεων, αφού ο κανόνας με κωδικό: {CreateForm.DeleteID} έχει διαγραφεί."
            MessageBox.Show(MSG, "Κανόνας απενεργοποιήθηκε.", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Dim FilterOfTheGrid As String = NewDataBindingSource.Filter
            Try
                Cursor.Current = Cursors.WaitCursor
                ' Rows hidden by the grid's filter are restored too.
                NewDataBindingSource.RemoveFilter()
                For Each rgrow As DataGridViewRow In NewDataAVGView.Rows
                    If rgrow.IsNewRow Then Continue For
                    ' Show information in status bar for the amount of data being searched for changing
                    UpdateStatusLabel(1, "⏳ Αναζήτηση εγγραφών για διαγραφή κανόνα " & CreateForm.DeleteID.ToString, Color.Azure)
                    If rgrow.Cells("RuleID").Value IsNot Nothing AndAlso IsNumeric(rgrow.Cells("RuleID").Value) AndAlso CInt(rgrow.Cells("RuleID").Value) = CreateForm.DeleteID Then
                        UndoRuleInAllDataGridBasedOnRow(rgrow)
                    End If

                Next
                UpdateStatusLabel(1, "", DefaultBackColor)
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
        AddNewCarForm.ShowDialog()

    End Sub

    Private Sub LegendButton_Click(sender As Object, e As EventArgs) Handles LegendButton.Click
        LegendForm.ShowDialog()
    End Sub


    Private Sub NewDataAVGView_FilterStringChanged(sender As Object, e As AdvancedDataGridView.FilterEventArgs) Handles NewDataAVGView.FilterStringChanged
        Dim s As String = NewDataAVGView.FilterString
        ' Highlighting is reapplied after the filter changes the visible rows.
        NewDataAVGView.Refresh()
        HighlightRows(NewDataAVGView, "NoCorrelationIsNeeded", _SelectedDateFromDailyTax)
    End Sub
End Class
