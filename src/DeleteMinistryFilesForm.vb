Imports System.Reflection

Public Class DeleteMinistryFilesForm
    Dim idRowColor As New Dictionary(Of String, Color)
    Dim zebraColors() As Color = {Color.White, Color.LightGray}

    Private Sub ExitToolTipButton_Click(sender As Object, e As EventArgs) Handles ExitToolTipButton.Click
        Me.Close()
    End Sub
    Private Sub DeleteMinistryFilesForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim version As Version = Assembly.GetExecutingAssembly().GetName().Version
        ' The title ends with the full four-part assembly version, for example 1.4.0.12.
        Me.Text = "Φόρμα διαγραφής αρχείου ταξινόμησης υπουργείου : " & version.Major.ToString & "." & version.Minor.ToString & "." & version.Build.ToString & "." & version.Revision.ToString

        Me.label1.Text = "Επιλέξτε την εγγραφή του αρχείου από τον παρακάτω πίνακα που περιλαμβάνει τις ημερομηνίες ταξινομήσεων που έχουν φορτωθεί." & vbNewLine &
                        "Παρακαλώ βεβαιωθείτε ότι είστε σίγουροι για την διαγραφή πριν προχωρήσετε." & vbNewLine &
                        "Κάντε κλικ στο κουμπί 'Διαγραφή Αρχείων' για να συνεχίσετε ή 'Έξοδος' για να ακυρώσετε."

        DeleteData.Enabled = True

        RefreshData()

    End Sub

    Private Sub RefreshData()

        Dim deletedDT As DataTable = ExecuteSPToDataTable(ExecutionError, "GetImportedFromFileSP", Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Assign the DataTable to the DataGridView control; the colours are dealt anew for the new list.
        DeletedADV.DataSource = deletedDT
        idRowColor.Clear()
        DeletedADV.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
        DeletedADV.AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.None
        DeletedADV.DefaultCellStyle.WrapMode = DataGridViewTriState.False

        DeletedADV.ClearSelection() ' Clear any existing selection
        DeletedADV.ClearSelection() ' Clear any existing selection
        ' Set the current cell to null to avoid focus highlighting
        DeletedADV.CurrentCell = Nothing
    End Sub

    Private Sub DeletedADV_CellFormatting(sender As Object, e As DataGridViewCellFormattingEventArgs) Handles DeletedADV.CellFormatting
        Dim dgv As DataGridView = CType(sender, DataGridView)

        ' Check if the row index is valid
        If e.RowIndex < 0 Then Return

        ' Get the cell value from the ID column
        Dim idValue As String = If(dgv.Rows(e.RowIndex).Cells(0).Value, "").ToString()

        ' Check for null or empty values
        If idValue <> "" Then
            ' Colours are assigned by first appearance of each ID in column 0, alternating white
            ' and gray per distinct ID, so all rows sharing an ID get one band.
            If Not idRowColor.ContainsKey(idValue) Then
                'Set color for new id
                Dim colorIndex As Integer = idRowColor.Count Mod 2
                idRowColor(idValue) = zebraColors(colorIndex)
            End If
            'Set color for rows with same Id
            dgv.Rows(e.RowIndex).DefaultCellStyle.BackColor = idRowColor(idValue)
        Else
            ' Rows with an empty ID fall back to plain alternation by row index.
            dgv.Rows(e.RowIndex).DefaultCellStyle.BackColor = zebraColors(e.RowIndex Mod 2)

        End If
    End Sub

    ''' <summary>
    ''' Compares column 1 exactly as text against searchValue and returns column 2 of every match.
    ''' For example, a file loaded with three dates returns three entries.
    ''' </summary>
    Function GetLastColumnValues(ByVal searchValue As String) As List(Of String)
        ' Create a list to store the values of the last column
        Dim lastColumnValues As New List(Of String)

        ' Iterate through each row in the DataGridView
        For Each row As DataGridViewRow In DeletedADV.Rows
            ' Skip the new row (if exists)
            If row.IsNewRow Then Continue For

            ' Check the cell value in the second column of the current row
            Dim cellValue As String = If(row.Cells(1).Value, "").ToString()
            If cellValue = searchValue Then
                ' If the condition is met, add the value of the last column to the list
                Dim lastColumnValue As String = If(row.Cells(2).Value, "").ToString()
                lastColumnValues.Add(lastColumnValue)
            End If
        Next

        ' Return the list of last column values
        Return lastColumnValues
    End Function

    Private Sub DeleteData_Click(sender As Object, e As EventArgs) Handles DeleteData.Click

        ' MultiSelect is off and FullRowSelect is on, so at most one row is selected. The Shown
        ' handler clears the initial selection, so the user must click a row first.
        If DeletedADV.SelectedRows.Count = 0 Then
            MessageBox.Show("Παρακαλώ επιλέξτε εγγραφή για διαγραφή.")
            Return
        End If
        Dim selectedRow As DataGridViewRow = DeletedADV.SelectedRows(0)

        Dim lastColumnValues As List(Of String) = GetLastColumnValues(selectedRow.Cells(1).Value.ToString)
        If lastColumnValues.Count = 0 Then
            MessageBox.Show("Δεν βρέθηκαν εγγραφές για διαγραφή.")
            Return
        End If

        Dim lastColumnString As String = "Έχετε επιλέξει για διαγραφή το αρχείο '" & selectedRow.Cells(1).Value.ToString & " που περιλαμβάνει " & If(lastColumnValues.Count = 1, " την παρακάτω ημερομηνία ταξινόμησης ", "τις παρακάτω ημερομηνίες ταξινόμησης ") & vbNewLine & vbNewLine _
                                                                        & String.Join(vbNewLine, lastColumnValues) & vbNewLine & vbNewLine & "Παρακαλώ επιβεβαιώστε την διαγραφή αυτών των αρχείων." & vbNewLine & "ΠΡΟΣΟΧΗ: Η διαγραφή είναι μη αναστρέψιμη!"


        Dim userAnswer As MsgBoxResult = MsgBox(lastColumnString, vbOKCancel + vbCritical, "Επιλογή από τον χρήστη")
        ' The prompt is logged before the answer is checked, so cancelled attempts are recorded
        ' too.
        LoggingRepositoryObject.LogMessage(DateTime.Now, LoggingReferenceCode.DeletePreviousDailyTaxRecords.ToString(), lastColumnString)

        If userAnswer = MsgBoxResult.Ok Then
            ' User confirmed deletion


            LoggingRepositoryObject.LogMessage(DateTime.Now, LoggingReferenceCode.DeletePreviousDailyTaxRecords.ToString(), "User Applied 'YES'")
            ' Deletion is keyed by the file name in column 1, not by the ID or date of the
            ' selected row. Every date listed in the prompt is removed.
            Dim dt As DataTable = ExecuteSPToDataTable(ExecutionError, "DeleteDailyTaxByFileSP", "ImportedFromFile", selectedRow.Cells(1).Value.ToString(), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' A missing or empty result table is treated as a failure, and ExecutionError is shown
            ' and logged.
            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                ' The procedure must return a first row with a RecordsAffected column, or this
                ' cast fails.
                Dim recordsAffected As Integer = CType(dt.Rows(0)("RecordsAffected"), Integer)
                If recordsAffected > 0 Then
                    MsgBox("Η διαγραφή ολοκληρώθηκε με επιτυχία." & vbNewLine & "Διαγραφηκαν : " & recordsAffected.ToString, MsgBoxStyle.Information, "Επιτυχία κατά την διαγραφή")
                    LoggingRepositoryObject.LogMessage(DateTime.Now, LoggingReferenceCode.DeletePreviousDailyTaxRecords.ToString(), "Deletion completed successfully. Records affected: " & recordsAffected.ToString)
                Else
                    MessageBox.Show("Δεν βρέθηκαν εγγραφές για διαγραφή.")
                End If
            Else
                MessageBox.Show("Παρουσιάστηκε σφάλμα κατά την διαγραφή: " & ExecutionError)
                LoggingRepositoryObject.LogMessage(DateTime.Now, LoggingReferenceCode.DeletePreviousDailyTaxRecords.ToString(), "Error occurred during deletion. " & ExecutionError)

            End If


        End If


        ' Runs after both confirm and cancel, so the grid reflects the database either way.
        RefreshData()

    End Sub

    Private Sub DeleteMinistryFilesForm_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        DeletedADV.ClearSelection() ' Clear any existing selection
        ' Set the current cell to null to avoid focus highlighting
        DeletedADV.CurrentCell = Nothing
        Me.ActiveControl = Nothing 'This prevents our text control to have focus

    End Sub

End Class
