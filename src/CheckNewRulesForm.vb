' Lists rule records whose text ends in a blank, then trims those blanks in the database in one
' transaction. Load fills the grid from a stored procedure and enables the fix button only when
' rows came back. Shown then describes the first row in a message box. Paint keeps a green frame
' around the fix button. The click handler updates every listed row's named column and colours
' rows green only after the whole batch commits.
Imports System.Collections.Generic
Imports System.Data.SqlClient
Imports System.Reflection
Imports System.Windows.Forms.DataVisualization.Charting

Public Class CheckNewRulesForm

    Private Sub CheckNewRulesForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Put the version on top of the form
        Dim oAssembly As Assembly = Assembly.GetExecutingAssembly()
        Dim aName As AssemblyName = oAssembly.GetName()
        Dim ver As Version = aName.Version

        Me.Text = "Φόρμα Διόρθωσης Κανόνων" & " - Version : " & ver.Major.ToString() & "." & ver.Minor.ToString() & "." & ver.Build.ToString() & "." & ver.Revision.ToString()
        ' Clearing the source first drops any earlier binding before the stored procedure result
        ' is bound.
        CheckDGV.DataSource = Nothing
        CheckDGV.DataSource = ExecuteSPToDataTable(ExecutionError, "CheckCarRulesSP", Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' ColumnValue is only hidden when the result set actually has that column.
        If CheckDGV.Columns.Contains("ColumnValue") Then
            CheckDGV.Columns("ColumnValue").Visible = False ' hide it
        End If

        StatusLabel.Text = ""
        StatusLabel.BackColor = Control.DefaultBackColor
        ' The fix button stays disabled on an empty result, so the click handler only runs when
        ' there is something to trim.
        If CheckDGV.Rows.Count > 0 Then
            CheckDGV.Columns(CheckDGV.Columns.Count - 1).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            FixSpaces.Enabled = True
        Else
            FixSpaces.Enabled = False
        End If
    End Sub
    Private Sub CheckNewRulesForm_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        ' Shown runs after Load, so the grid is already filled here; the message reads the ID,
        ' ColumnName and IssueColumnValue cells of row 0.
        If CheckDGV.DataSource IsNot Nothing AndAlso CheckDGV.Rows.Count > 0 Then
            Dim firstRow = CheckDGV.Rows(0)
            ' Notify the user and highlight the button
            MsgBox("Οι εγγραφές που παρουσιάζονται στον πίνακα έχουν στο τέλος του λεκτικού έναν κενό χαρακτήρα." & vbCrLf & vbCrLf &
                "Συγκεκριμένα για την πρώτη εγγραφή που έχει κωδικό ID = " & firstRow.Cells("ID").Value.ToString() & " στην στήλη " & firstRow.Cells("ColumnName").Value.ToString() & " εμφανίζεται το λεκτικό " & vbCrLf &
                firstRow.Cells("IssueColumnValue").Value.ToString() & " στο οποίο υπάρχει κενό πριν τον χαρακτήρα '<' (ο '<' χαρακτήρας έχει προστεθεί μόνο και μόνο για να γίνει πιο εύκολη η αναγνώριση του λεκτικού και δεν περιλαμβάνεται στους κανόνες που έχουν καταχωρηθεί) " & vbCrLf & vbCrLf &
                "Επιλέξτε το κουμπί 'Διόρθωση Λεκτικών' για να αφαιρεθούν οι κενές θέσεις από το τέλος των λεκτικών." & vbCrLf & vbCrLf,
                MsgBoxStyle.Information, "Κενός χαρακτήρας στο τέλος του λεκτικού.")

            ' Repainting the strip calls MainToolStrip_Paint, which draws the frame around the fix
            ' button.
            MainToolStrip.Invalidate() ' optional: repaint highlight
        End If
    End Sub

    Private Sub MainToolStrip_Paint(sender As Object, e As PaintEventArgs) Handles MainToolStrip.Paint
        If FixSpaces IsNot Nothing Then
            ' The frame is drawn on every paint, whether or not the button is enabled.
            Dim r As Rectangle = FixSpaces.Bounds
            ' Shrinking by one pixel on each side turns an 80x25 bounds into 78x23, keeping the
            ' 2-pixel pen inside the button.
            r.Inflate(-1, -1) ' Reduce to avoid overlapping borders
            Using p As New Pen(Color.LimeGreen, 2)
                e.Graphics.DrawRectangle(p, r)
            End Using
        End If
    End Sub

    Private Sub ExitToolTipButton_Click(sender As Object, e As EventArgs) Handles ExitToolTipButton.Click
        Me.Close()
    End Sub

    Private Sub FixSpaces_Click(sender As Object, e As EventArgs) Handles FixSpaces.Click
        Dim lSuccess As Boolean = False
        Dim updatedRows As New List(Of DataGridViewRow)

        Using conn As New SqlConnection(My.Settings.VehicleStatsConnectionString)
            conn.Open()

            ' All row updates share this transaction, so they are committed or rolled back
            ' together.
            Dim transaction As SqlTransaction = conn.BeginTransaction()

            Try
                For Each row As DataGridViewRow In CheckDGV.Rows
                    ' Skip empty rows (like the last new row in Grid)
                    If row.IsNewRow Then Continue For

                    Dim idValue As Object = row.Cells("ID").Value
                    Dim columnValue As Object = row.Cells("ColumnName").Value


                    ' Rows lacking an ID or column name are skipped and not marked as updated.
                    If idValue Is Nothing OrElse columnValue Is Nothing Then Continue For

                    Dim id As Integer = Convert.ToInt32(idValue)
                    Dim columnName As String = columnValue.ToString()

                    ' Make sure the column name is not empty
                    If String.IsNullOrWhiteSpace(columnName) Then Continue For

                    ' The column name cannot be a parameter, so it is bracket-quoted with any ']'
                    ' doubled, e.g. Make]X becomes [Make]]X].
                    Dim quotedColumn As String = "[" & columnName.Replace("]", "]]") & "]"
                    ' LTRIM and RTRIM remove both leading and trailing spaces, not only the
                    ' trailing one reported.
                    Dim sqlUpdate As String = "UPDATE [CarRulesTable] SET " & quotedColumn & " = LTRIM(RTRIM(" & quotedColumn & ")) WHERE ID = @ID;"

                    ' Execute the Update query
                    Using update As New SqlCommand(sqlUpdate, conn, transaction)
                        update.Parameters.Add("@ID", SqlDbType.Int).Value = id
                        update.ExecuteNonQuery()
                    End Using

                    lSuccess = True
                    updatedRows.Add(row)
                Next

                ' Rows are coloured only after commit, so a failed batch leaves no row green.
                transaction.Commit()
                For Each doneRow As DataGridViewRow In updatedRows
                    doneRow.DefaultCellStyle.BackColor = Color.LightGreen
                Next
                ' This also sets success when every row was skipped.
                lSuccess = True
            Catch ex As Exception
                ' Any exception in the loop or commit rolls back every update; an error during
                ' rollback is ignored and the failure status is still shown.
                Try
                    transaction.Rollback()
                    lSuccess = False
                Catch
                    ' Do nothing
                End Try
                lSuccess = False
            End Try
            ' The status label reports the outcome instead of a message box.
            If lSuccess Then
                StatusLabel.Text = "Η διόρθωση των λεκτικών ολοκληρώθηκε με επιτυχία."
                StatusLabel.BackColor = Color.LightGreen
            Else
                StatusLabel.Text = "Η διόρθωση των λεκτικών Δεν μπόρεσε να ολοκληρωθεί."
                StatusLabel.BackColor = Color.LightCoral
            End If
        End Using
    End Sub


End Class
