''' <summary>
''' Dialog of the ministry import (LoadNewDataForm): for every registration date that falls on a weekend or
''' holiday the user picks a working day. LoadNewDataForm fills AlterDataGridView (date, note, Nothing), shows
''' the shared instance and reads AllDatesAreBeenUpdated and AlteredDatesFromUserSelection (original -> new date).
''' </summary>
Public Class AlternationLoadingDatesForm
    Public Property AllDatesAreBeenUpdated As Boolean = False
    Public Property AlteredDatesFromUserSelection As New Dictionary(Of Date, Date)
    Private _VacationNotesByDate As Dictionary(Of Date, String)

    ''' <summary>
    ''' The shared instance is shown once per import, while Load runs only the first time, so the state is
    ''' reset each time the dialog becomes visible.
    ''' </summary>
    Private Sub AlternationLoadingDatesForm_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        If Not Me.Visible Then Exit Sub
        AllDatesAreBeenUpdated = False
        AlteredDatesFromUserSelection.Clear()
        _VacationNotesByDate = WorkingModule.LoadVacationNotes()
        If AlterDataGridView.Rows.Count > 0 Then AlterDataGridView.CurrentCell = AlterDataGridView.Rows(0).Cells(0)
        ShowSelectedRow()
        UpdateOKButton()
    End Sub

    Private Sub AlterDataGridView_SelectionChanged(sender As Object, e As EventArgs) Handles AlterDataGridView.SelectionChanged
        ShowSelectedRow()
    End Sub

    ''' <summary>
    ''' The picker shows the row's chosen date, or else a suggestion: the previous working day when it is in
    ''' the same month, otherwise the next working day.
    ''' </summary>
    Private Sub ShowSelectedRow()
        If AlterDataGridView.CurrentRow Is Nothing Then Exit Sub
        Dim NewDate As Object = AlterDataGridView.CurrentRow.Cells(2).Value
        If NewDate IsNot Nothing AndAlso NewDate IsNot DBNull.Value Then
            NewDatePicker.Value = CDate(NewDate)
            Exit Sub
        End If
        Dim Original As Date = CDate(AlterDataGridView.CurrentRow.Cells(0).Value).Date
        Dim Suggested As Date = Original.AddDays(-1)
        While Not IsWorkingDay(Suggested)
            Suggested = Suggested.AddDays(-1)
        End While
        If Suggested.Month <> Original.Month Then
            Suggested = Original.AddDays(1)
            While Not IsWorkingDay(Suggested)
                Suggested = Suggested.AddDays(1)
            End While
        End If
        NewDatePicker.Value = Suggested
    End Sub

    Private Function IsWorkingDay(ByVal d As Date) As Boolean
        Return String.IsNullOrEmpty(WorkingModule.GetVacationOrWeekendNote(d, _VacationNotesByDate))
    End Function

    Private Sub SetDateButton_Click(sender As Object, e As EventArgs) Handles SetDateButton.Click
        If AlterDataGridView.CurrentRow Is Nothing Then Exit Sub
        Dim NewDate As Date = NewDatePicker.Value.Date
        If Not IsWorkingDay(NewDate) Then
            MessageBox.Show("Η ημερομηνία " & NewDate.ToString("dd/MM/yyyy") & " δεν είναι εργάσιμη (" & WorkingModule.GetVacationOrWeekendNote(NewDate, _VacationNotesByDate) & ")." & vbCrLf & "Παρακαλώ επιλέξτε άλλη ημερομηνία.",
                            "Μη εργάσιμη ημερομηνία", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        AlterDataGridView.CurrentRow.Cells(2).Value = NewDate
        ' Move on to the first date that still has no replacement.
        For Each row As DataGridViewRow In AlterDataGridView.Rows
            If row.Cells(2).Value Is Nothing OrElse row.Cells(2).Value Is DBNull.Value Then
                AlterDataGridView.CurrentCell = row.Cells(0)
                Exit For
            End If
        Next
        UpdateOKButton()
    End Sub

    Private Function AllRowsHaveNewDate() As Boolean
        Return AlterDataGridView.Rows.Count > 0 AndAlso
               AlterDataGridView.Rows.Cast(Of DataGridViewRow)().All(Function(r) r.Cells(2).Value IsNot Nothing AndAlso r.Cells(2).Value IsNot DBNull.Value)
    End Function

    Private Sub UpdateOKButton()
        OKButton.Enabled = AllRowsHaveNewDate()
    End Sub

    Private Sub OKButton_Click(sender As Object, e As EventArgs) Handles OKButton.Click
        If Not AllRowsHaveNewDate() Then Exit Sub
        AlteredDatesFromUserSelection.Clear()
        For Each row As DataGridViewRow In AlterDataGridView.Rows
            AlteredDatesFromUserSelection(CDate(row.Cells(0).Value)) = CDate(row.Cells(2).Value)
        Next
        AllDatesAreBeenUpdated = True
        Me.DialogResult = DialogResult.OK
    End Sub
End Class
