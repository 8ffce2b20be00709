Imports System.Data.SqlClient
Imports System.Globalization

Public Class VacationsForm
    Private Sub VacationsForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' Get the version of the currently executing assembly.
        Dim assemblyVersion As Version = Reflection.Assembly.GetExecutingAssembly().GetName().Version
        ' Set the form text based on the title and the assembly version.
        Me.Text = "Φόρμα Διαχείρισης  Καταχώρησης Επίσημων Αργιών : " &
                  assemblyVersion.Major & "." &
                  assemblyVersion.Minor & "." &
                  assemblyVersion.Build & "." &
                  assemblyVersion.Revision

        ' Initially disable the ImportData Button
        ButtonCheckAndInsert.Enabled = False
        ' Clear the import data box
        importdata.Clear()

        ' Load vacation notes into the data grid
        LoadVacationNotesToGrid(VacationsDGV)

        ' Set informative text for the info field
        info.Text = "Στο παρακάτω πλαίσιο δίνεται η δυνατότητα εισαγωγής νέων αρχείων." & vbCrLf & vbCrLf &
                    "Η εισαγωγή αυτών γίνεται χρησιμοποιώντας ένα δίστηλο που μπορεί να έχει δημιουργηθεί στο Excel " &
                    "γράφοντας στην πρώτη στήλη την ημερομηνία με αυτό το format (yyyy/MM/dd)(έτος/μήνας/ημέρα) και στη δεύτερη στήλη " &
                    "μια σύντομη περιγραφή που αφορά την ημέρα της αργίας. " & vbCrLf & vbCrLf &
                    "Πατήστε το κουμπί info για να δείτε πώς πρέπει να δημιουργηθεί το αρχείο με κάποιες δοκιμαστικές εγγραφές."

    End Sub

    Private Sub ExitToolTipButton_Click(sender As Object, e As EventArgs) Handles ExitToolTipButton.Click
        ' Close the current form
        Me.Close()
    End Sub

    ''' <summary>
    ''' ID 1 targets StatusLabel and ID 2 targets StatusSQLLabel. Any other ID only pumps messages.
    ''' If SelectedColor is omitted it is Color.Empty, which leaves the label on its default
    ''' background.
    ''' </summary>
    Public Sub UpdateStatusLabel(ByVal ID As SByte, ByVal InputText As String, Optional ByVal SelectedColor As Color = Nothing)

        ' Check the ID and update the status label accordingly
        Select Case ID
            Case 1
                StatusLabel.Text = InputText
                StatusLabel.BackColor = SelectedColor
            Case 2
                StatusSQLLabel.Text = InputText
                StatusSQLLabel.BackColor = SelectedColor
        End Select

        ' Process any pending UI events to keep the application responsive.
        Application.DoEvents()

    End Sub

    Public Sub LoadVacationNotesToGrid(dgv As DataGridView)
        ' Load data and show result to the user
        Dim vacationData As Dictionary(Of Date, String) = LoadVacationNotes()

        Dim ValidateData As Boolean = True

        ' Check if data is retrieved and load it to the DataGridView
        If vacationData IsNot Nothing AndAlso vacationData.Count > 0 Then

            ValidateData = True
            UpdateStatusLabel(1, "✔ Οι αργίες που έχουν καταχωρηθεί στον πίνακα είναι : " & vacationData.Count.ToString(), Color.LightGreen)

        Else

            ValidateData = False
            UpdateStatusLabel(1, "⚠ Αδυναμία φόρτωσης αργιών !", Color.LightCoral)

            ' On an empty or missing result the grid is cleared, so rows that are no longer
            ' active do not stay on screen.
            dgv.DataSource = Nothing
            Exit Sub

        End If

        ' Proceed with binding data if it contains valid data    
        If ValidateData Then

            ' Create new data table for additional options
            Dim dt As New DataTable()
            dt.Columns.Add("VacationDate", GetType(Date))
            dt.Columns.Add("Notes", GetType(String))

            ' Now add data to the table
            For Each kvp In vacationData
                dt.Rows.Add(kvp.Key, kvp.Value)
            Next

            ' Bind to DataGridView
            dgv.DataSource = Nothing ' Clear existing binding
            dgv.DataSource = dt
            ' The column names here must match those added to the DataTable above, or Columns(...)
            ' returns Nothing.
            dgv.Columns("VacationDate").DefaultCellStyle.Format = "dd/MM/yyyy"

            ' Adjust column properties
            dgv.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            ' The fill weights are relative, so 30 and 70 give the date column 30% of the width.
            dgv.Columns("VacationDate").FillWeight = 30
            dgv.Columns("Notes").FillWeight = 70

        End If

    End Sub

    Private Sub DeleteButton_Click(sender As Object, e As EventArgs) Handles DeleteButton.Click
        Dim msg As String = String.Empty

        Dim PreUpdateCheckStatus As Boolean = True
        Dim title As String
        Dim style As MsgBoxStyle
        Dim response As MsgBoxResult
        Dim numberOfSelectedItems As Integer = 0
        Dim i As Integer = 0

        numberOfSelectedItems = VacationsDGV.SelectedRows.Count

        msg = "Έχετε επιλέξει για διαγραφή " & numberOfSelectedItems.ToString() & If(numberOfSelectedItems = 1, " εγγραφή", " εγγραφές") & " από τον πίνακα αργιών." & vbCrLf & vbCrLf &
                    "Παρακαλώ επιβεβαιώστε ότι επιθυμείτε τη διαγραφή των επιλεγμένων εγγραφών." & vbCrLf & vbCrLf &
                    "ΠΡΟΣΟΧΗ: Η διαγραφή εγγραφών από τον πίνακα θα επηρεάσει τη δημιουργία των reports." & vbCrLf & vbCrLf &
                    "Πατήστε OK για να συνεχίσετε ή Ακύρωση για να ακυρώσετε τη διαδικασία."

        style = MsgBoxStyle.Critical Or MsgBoxStyle.OkCancel
        title = "Επιλογή από τον χρήστη"   ' Define title.
        ' Display message.
        response = MsgBox(msg, style, title)

        ' Logging of deletion of vacation dates
        LoggingRepositoryObject.LogMessage(DateTime.Now, LoggingReferenceCode.DeleteVacationDates.ToString(), msg)

        If response = MsgBoxResult.Ok Then

            RemoveHandler VacationsDGV.SelectionChanged, AddressOf VacationsDGV_SelectionChanged

            UpdateStatusLabel(1, "Διαγραφή " & If(numberOfSelectedItems = 1, " εγγραφής", " εγγραφών") & " ... παρακαλώ περιμένετε", Color.Azure)
            Application.DoEvents()

            ' With no rows selected, OK only changes the status text and nothing is deactivated.
            If numberOfSelectedItems > 0 Then

                ' Loop through the selected rows
                For Each row As DataGridViewRow In VacationsDGV.SelectedRows

                    ' Get the value of the "VacationDate" cell in the row and convert it to Date
                    Dim vacationDate As Date = Convert.ToDateTime(row.Cells("VacationDate").Value)

                    ' Action code 
                    If PreUpdateCheckStatus = True Then

                        ' Once one date fails, PreUpdateCheckStatus stays False. The remaining
                        ' selected rows are not attempted and the grid is not reloaded, so rows
                        ' deactivated before the failure stay visible.
                        PreUpdateCheckStatus = DeactivateVacationTableVacationDate(My.Settings.VehicleStatsConnectionString, vacationDate)

                        If PreUpdateCheckStatus = False Then
                            UpdateStatusLabel(2, "⚠ Σφάλμα κατά την διαγραφή της ημερομηνίας : " & vacationDate.ToString() & " από τον πίνακα αργιών . H Διαδικασία διαγραφής σταμάτησε .", Color.LightCoral)
                            LoggingRepositoryObject.LogMessage(DateTime.Now, LoggingReferenceCode.DeleteVacationDates.ToString(), "Σφάλμα κατά την διαγραφή της ημερομηνίας : " & vacationDate.ToString() & " από τον πίνακα αργιών.H Διαδικασία διαγραφής σταμάτησε .")
                        End If

                    End If

                Next

                If PreUpdateCheckStatus = True Then
                    If numberOfSelectedItems = 1 Then
                        UpdateStatusLabel(1, "✔ Η επιλεγμένη εγγραφή έχει διαγραφεί με επιτυχία.", Color.LightGreen)
                    Else
                        UpdateStatusLabel(1, "✔ Όλες οι επιλεγμένες εγγραφές έχουν διαγραφεί με επιτυχία.", Color.LightGreen)
                    End If

                    ' Reload vacation notes to the grid
                    LoadVacationNotesToGrid(VacationsDGV)

                End If

            End If

            AddHandler VacationsDGV.SelectionChanged, AddressOf VacationsDGV_SelectionChanged
            VacationsDGV_SelectionChanged(VacationsDGV, EventArgs.Empty)
        End If

    End Sub

    Private Sub VacationsDGV_SelectionChanged(sender As Object, e As EventArgs) Handles VacationsDGV.SelectionChanged
        'If the user has selected at least one row
        If VacationsDGV.SelectedRows.Count >= 1 Then
            ' The delete button is enabled only while at least one row is selected.
            DeleteButton.Enabled = True
        Else
            DeleteButton.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' This deactivates rather than deletes. Only rows with Active = 1 match, so a date that is
    ''' already inactive changes zero rows and still returns True.
    ''' </summary>
    Public Function DeactivateVacationTableVacationDate(ByVal connectionString As String, ByVal VacationDate As Date)

        ' Function to deactivate a vacation date in the database and record the machine that made the change.

        Dim DeactivationStatus As Boolean = False

        ' Update Name
        Dim UpdateQuery As String = "UPDATE [dbo].[VacationTable] SET Active = 0, DeactivatedDate = GETDATE(), UserDeactivated=@UserDeactivated WHERE VacationDate = @VacationDate AND Active = 1;"

        Dim WindowsMachineName As String = Environment.MachineName  ' Get the Windows machine name

        Try

            Using connection As New SqlConnection(connectionString)

                ' Open database connection
                connection.Open()

                ' Begin transaction
                Dim transaction As SqlTransaction = connection.BeginTransaction()

                Try

                    Using command As New SqlCommand(UpdateQuery, connection, transaction)

                        ' Define parameters for update
                        command.Parameters.AddWithValue("@VacationDate", VacationDate)
                        ' Mid is 1-based and keeps at most the length taken from the
                        ' LoggingMachineName entry. A shorter machine name is kept whole.
                        command.Parameters.AddWithValue("@UserDeactivated", Mid(WindowsMachineName.Trim, 1, LoggingCommandsAndActionsDictionary("LoggingMachineName")))

                        'Execute update
                        command.ExecuteNonQuery()

                    End Using

                    ' Commit transaction
                    transaction.Commit()

                    ' Set update success
                    DeactivationStatus = True

                Catch ex As Exception

                    ' Rollback transaction if error occurs
                    transaction.Rollback()
                    DeactivationStatus = False
                    ' The rethrow is caught by the outer Catch, which shows the error and returns
                    ' False. Callers only ever see a Boolean.
                    Throw ' Throw exception for further handling if needed

                End Try

            End Using

        Catch ex As Exception

            UpdateStatusLabel(1, "⚠ Σφάλμα κατά την διαγραφή την ημερομηνίας : " & VacationDate.ToString() & " από τον πίνακα αργιών !! " & vbCrLf & ex.Message, Color.LightCoral)
            ' Set update failure
            DeactivationStatus = False

        End Try

        ' Return update status
        Return DeactivationStatus

    End Function

    Private Sub importdata_TextChanged(sender As Object, e As EventArgs) Handles importdata.TextChanged

        ' Whitespace-only text keeps the insert button disabled, matching validation, which skips
        ' blank lines.
        If String.IsNullOrWhiteSpace(importdata.Text) Then
            ButtonCheckAndInsert.Enabled = False
        Else
            ButtonCheckAndInsert.Enabled = True
        End If

    End Sub

    Private Function ValidateRichTextBoxTwoColumns() As Boolean
        Dim rowIndex As Integer = 0
        Dim importedDates As New HashSet(Of Date)

        Dim existingVacationDates As Dictionary(Of Date, String) = LoadVacationNotes()

        For Each line As String In importdata.Lines
            ' Blank lines still advance rowIndex, so messages give the line number as seen in the
            ' box.
            rowIndex += 1

            If String.IsNullOrWhiteSpace(line) Then
                ' Allow empty lines
                Continue For
            End If

            ' StringSplitOptions.None keeps empty fields, so a trailing tab gives three columns
            ' and the line is rejected.
            Dim columns() As String = line.Split(New String() {vbTab}, StringSplitOptions.None)

            If columns.Length <> 2 Then
                MessageBox.Show("Η γραμμή " & rowIndex.ToString() & " δεν περιέχει ακριβώς 2 στήλες χωρισμένες με Tab.", "Έλεγχος μορφής", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                ' Validation stops at the first bad line and shows one message. No row is inserted
                ' unless every line passes.
                Return False
            End If

            If String.IsNullOrWhiteSpace(columns(0)) OrElse String.IsNullOrWhiteSpace(columns(1)) Then
                MessageBox.Show("Η γραμμή " & rowIndex.ToString() & " περιέχει κενή στήλη.", "Έλεγχος μορφής", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            End If

            Dim rawDate As String = columns(0).Trim()
            Dim parsedDate As Date
            ' The invariant culture's date separator is "/", so "2027/05/01" passes while
            ' "2027-05-01" and "01/05/2027" fail.
            If Not Date.TryParseExact(rawDate, "yyyy/MM/dd", CultureInfo.InvariantCulture, DateTimeStyles.None, parsedDate) Then
                MessageBox.Show("Η γραμμή " & rowIndex.ToString() & " περιέχει μη έγκυρη ημερομηνία. Επιτρεπτή μορφή: yyyy/MM/dd", "Έλεγχος ημερομηνίας", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            End If

            parsedDate = parsedDate.Date ' normalize

            ' This catches a date repeated within the pasted text. The next check compares against
            ' dates already returned by LoadVacationNotes.
            If importedDates.Contains(parsedDate) Then
                MessageBox.Show("Η γραμμή " & rowIndex.ToString() & " περιέχει διπλότυπη ημερομηνία στο αρχείο εισαγωγής: " & parsedDate.ToString("yyyy/MM/dd"), "Έλεγχος μοναδικότητας", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            End If

            If existingVacationDates.ContainsKey(parsedDate) Then
                MessageBox.Show("Η γραμμή " & rowIndex.ToString() & " περιέχει ημερομηνία που υπάρχει ήδη στον πίνακα αργιών: " & parsedDate.ToString("yyyy/MM/dd"), "Έλεγχος υπάρχουσας εγγραφής", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            End If

            importedDates.Add(parsedDate)
        Next

        Return True
    End Function

    Private Sub ButtonCheckAndInsert_Click(sender As Object, e As EventArgs) Handles ButtonCheckAndInsert.Click
        Dim msg As String = String.Empty
        Dim title As String
        Dim response As MsgBoxStyle
        Dim style As MsgBoxResult
        Dim rowIndex As Integer = 0

        If ValidateRichTextBoxTwoColumns() Then
            msg = "Ο έλεγχος των εγγραφών ήταν επιτυχής. Επιθυμείτε την εισαγωγή των νέων αργείων στο σύστημα;" & vbCrLf & vbCrLf &
                "Πατήστε OK για να συνεχίσετε ή Ακύρωση για να ακυρώσετε τη διαδικασία."

            response = MsgBoxStyle.OkCancel Or MsgBoxStyle.Information
            title = "Εισαγωγή νέων αργείων"
            style = MsgBox(msg, response, title)

            If style = MsgBoxResult.Ok Then
                ' Configure User Interface
                importdata.Enabled = False
                If ImportVacationData() Then
                    ' Inform the user and reload the grid
                    MessageBox.Show("✔ Επιτυχής καταχώρηση αργιών.", "Εισαγωγή Αργιών.", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    LoadVacationNotesToGrid(VacationsDGV)
                End If
                importdata.Enabled = True
            End If
        End If
    End Sub

    Private Function ImportVacationData() As Boolean
        ' Insert query with parameterized values
        Dim Insertquery As String = "INSERT INTO [dbo].[VacationTable] ([VacationDate], [Notes], [Active], [DeactivatedDate], [UserDeactivated], [ImportedDate], [UserImported]) " &
        "VALUES (@VacationDate, @Notes, @Active, @DeactivatedDate, @UserDeactivated, @ImportedDate, @UserImported)"

        ' Rows are inserted one by one in a single transaction, so an error partway leaves no
        ' rows stored and returns False. The grid is then not reloaded.
        Try
            ' Establish a connection to the SQL Server database
            Using connection As New SqlConnection(My.Settings.VehicleStatsConnectionString)

                ' Open the database connection to perform data manipulation
                connection.Open()

                ' Uncommitted work is rolled back when the connection is disposed
                Dim transaction As SqlTransaction = connection.BeginTransaction()

                ' Iterate through each line of the vacation data in the rich text box
                For Each line As String In importdata.Lines

                    ' Skip completely empty lines (rows with no data at all)
                    If String.IsNullOrWhiteSpace(line) Then
                        Continue For
                    End If

                    ' Split based on Excel's default tab-separated format
                    Dim parts() As String = line.Split(New String() {vbTab}, StringSplitOptions.None)

                    ' Validation of structure
                    If parts.Length <> 2 Then
                        ' Lines with the wrong column count or an unparsable date are skipped
                        ' silently here rather than rejected.
                        Continue For
                    End If

                    Dim vacationDate As Date
                    ' TryParse follows the current culture. The exact yyyy/MM/dd check happens
                    ' only in ValidateRichTextBoxTwoColumns, so this relies on validation having
                    ' run on the same text.
                    If Not Date.TryParse(parts(0).Trim(), vacationDate) Then
                        Continue For
                    End If

                    Dim notes As String = parts(1).Trim()

                    Using command As New SqlCommand(Insertquery, connection, transaction)
                        ' SqlDbType.Date stores only the day part.
                        command.Parameters.Add("@VacationDate", SqlDbType.Date).Value = vacationDate.Date
                        command.Parameters.Add("@Notes", SqlDbType.NVarChar).Value = notes
                        command.Parameters.Add("@Active", SqlDbType.Bit).Value = 1
                        command.Parameters.Add("@DeactivatedDate", SqlDbType.DateTime).Value = DBNull.Value
                        command.Parameters.Add("@UserDeactivated", SqlDbType.NVarChar).Value = DBNull.Value
                        ' ImportedDate takes the client clock, while DeactivatedDate uses the
                        ' server's GETDATE().
                        command.Parameters.Add("@ImportedDate", SqlDbType.DateTime).Value = DateTime.Now
                        command.Parameters.Add("@UserImported", SqlDbType.NVarChar).Value = Mid(Environment.MachineName.Trim, 1, LoggingCommandsAndActionsDictionary("LoggingMachineName"))
                        command.ExecuteNonQuery()
                    End Using
                Next

                transaction.Commit()

            End Using

            Return True

        Catch ex As Exception
            UpdateStatusLabel(1, "⚠ Σφάλμα κατά την εισαγωγή δεδομένων: " & ex.Message, Color.LightCoral)
            Return False
        End Try
    End Function

    Private Sub PictureBox1_Click(sender As Object, e As EventArgs) Handles PictureBox1.Click

        ' Setting Text raises TextChanged, which enables the insert button. The sample rows use
        ' the yyyy/MM/dd format that validation accepts.
        importdata.Clear()

        importdata.Text =
            "2027/01/01" & vbTab & "Πρωτοχρονιά" & vbCrLf &
            "2027/05/01" & vbTab & "Πρωτομαγιά" & vbCrLf &
            "2027/08/15" & vbTab & "Κοίμηση της Θεοτόκου"

    End Sub


End Class
