' Imports a ministry vehicle-registration file, chosen as a CSV or TXT file, into the [DailyTax]
' SQL table through a guarded sequence run by LoadToolTipButton_Click. The file is reformatted and
' read into a DataTable, and its distinct registration dates are classified. Dates that fall on a
' vacation or weekend are sent to AlternationLoadingDatesForm to be moved. Previous-year dates are
' removed after a warning. For admins, checks for overlapping dates and for an earlier load of the
' same file can back up and delete existing rows before the bulk copy and two follow-up
' stored-procedure updates. One local Complete flag carries the outcome forward, so each gated
' stage runs only while every earlier stage has left it True. Admins also see a chart of daily and
' monthly counts for the last 90 days, rebuilt on form load, after each import and after the
' delete-files dialog.
Imports System.Globalization
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports AKRegistrationClassLibrary

Public Class LoadNewDataForm
    ''' <summary>
    ''' Shared message buffer. Each step overwrites it right before logging it, writing it to the
    ''' screen log or showing it in a dialog, so its value only means something just after it is
    ''' assigned.
    ''' </summary>
    Private MSG As String = String.Empty
    ''' <summary>
    ''' Filled once in the Load handler and read during each import to look up a vacation or weekend
    ''' note for every registration date that is kept. It is Nothing until the form has loaded.
    ''' </summary>
    Private _VacationNotesByDate As Dictionary(Of Date, String)

    Private Sub ExitToolTipButton_Click(sender As Object, e As EventArgs) Handles ExitToolTipButton.Click
        Me.Close()
    End Sub

    Private Sub LoadNewDataForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim currentVersion As Version = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version
        ' The title ends with all four assembly version parts joined by dots, in
        ' Major.Minor.Build.Revision order, for example 1.2.3.4.
        Me.Text = "Φόρμα εισαγωγής αρχείου ταξινόμησης υπουργείου : " & currentVersion.Major.ToString & "." & currentVersion.Minor.ToString & "." & currentVersion.Build.ToString & "." & currentVersion.Revision.ToString
        ' Only admins pay for the 90-day chart query, and the chart stays hidden for everyone
        ' else.
        If IsAdmin = True Then
            LoadChartData()
        End If
        Chart1.Visible = IsAdmin
        Logging.Text = ""
        ' The color argument is left out here, so both labels get the default Color value along
        ' with their empty text.
        UpdateStatusLabel(1, "")
        UpdateStatusLabel(2, "")
        ' Loaded after the chart because the notes are only needed later, when the load button
        ' checks dates against them.
        _VacationNotesByDate = WorkingModule.LoadVacationNotes()

    End Sub
    ''' <summary>
    ''' Rebuilds both chart areas from a fresh 90-day query. It is called from the Load handler and
    ''' at the end of an import when IsAdmin is set, and always after the delete-files dialog
    ''' closes.
    ''' </summary>
    Private Sub LoadChartData()

        BindCombinedCharts(GetDailyCountsOfLast90Days())
    End Sub

    ''' <summary>
    ''' ID 1 writes to the general StatusLabel and ID 2 to StatusSQLLabel. Any other ID changes
    ''' nothing but still pumps the message queue.
    ''' </summary>
    Sub UpdateStatusLabel(ByVal ID As SByte, ByVal InputText As String, Optional ByVal SelectedColor As Color = Nothing)
        If ID = 1 Then
            StatusLabel.Text = InputText
            StatusLabel.BackColor = SelectedColor

        ElseIf ID = 2 Then
            StatusSQLLabel.Text = InputText
            StatusSQLLabel.BackColor = SelectedColor
        End If

        ' The import handler runs entirely on the UI thread, so without DoEvents the label changes
        ' would not repaint until it returned. DoEvents also processes any other queued UI input
        ' at this point.
        Call Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Keeps the splitter centred in either orientation using integer division. For example, a
    ''' vertical split 801 pixels wide gets a distance of 400.
    ''' </summary>
    Private Sub LoadNewDataForm_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        If SplitContainer1.Orientation = Orientation.Vertical Then
            SplitContainer1.SplitterDistance = SplitContainer1.Width \ 2
        Else
            SplitContainer1.SplitterDistance = SplitContainer1.Height \ 2
        End If
    End Sub

    ''' <summary>
    ''' Runs the whole import in order: pick and validate the file, convert it, read it, classify
    ''' dates, move vacation dates, delete previous-year dates, run the admin overlap and reload
    ''' checks, bulk copy, then run the two stored-procedure updates. Early problems leave through
    ''' Exit Sub, and later ones set Complete to False so the remaining stages are skipped and the
    ''' failure line is written.
    ''' </summary>
    Private Sub LoadToolTipButton_Click(sender As Object, e As EventArgs) Handles LoadToolTipButton.Click
        Dim Complete As Boolean = True
        Dim Answer As MsgBoxResult
        Dim Answer2 As MsgBoxResult
        Dim MsgDates As String = String.Empty
        Dim MSGDateStatus As String = String.Empty
        Dim result As Tuple(Of Boolean, Integer)
        ' Starts as an empty table, so if conversion fails the date classification and the
        ' zero-row check still have a table to work on and stop the load cleanly.
        Dim tmpDailyTaxDT As New DataTable
        Dim Reformat As ReformatInputFilesClass
        Dim setting As AKRegistrationSettingClass = New AKRegistrationSettingClass().LoadAKRegistrationSettings()
        ' Stays empty unless conversion succeeds. It is later used as the ImportedFromFile key for
        ' the reload check, the backup-and-delete and both stored procedures.
        Dim FileNameForSearching As String = String.Empty

        Reformat = New ReformatInputFilesClass

        Logging.Text = ""

        'Επιλογή αρχείου από το δίσκο
        Dim fileDialog As New OpenFileDialog()
        Dim selectedFilePath As String = String.Empty
        ' Path.Combine returns DownloadDir unchanged when it is already a rooted path, so
        ' MainDirectory only acts as a prefix for relative download folders.
        fileDialog.InitialDirectory = System.IO.Path.Combine(setting.MainDirectory, setting.DownloadDir)
        fileDialog.Filter = "Csv Files (*.csv)|*.csv|Text Files (*.txt)|*.txt|All Files (*.*)|*.*"
        fileDialog.Multiselect = False
        fileDialog.Title = "Επιλέξτε το αρχείο που κατεβάσατε από την ιστοσελίδα του Υπουργείου Μεταφορών."

        ' Cancelling the dialog logs the fact and leaves before any conversion or database work.
        If fileDialog.ShowDialog() = DialogResult.OK Then
            selectedFilePath = fileDialog.FileName
            ' The "v2" test uses the lower-cased file name, so it matches in any letter case.
            If IO.Path.GetFileName(selectedFilePath).ToLower.Contains("v2") = False Then
                MSG = "Το αρχείο πρέπει να περιέχει το 'v2' στο όνομα του."
                LoggingRepositoryObject.LogMessage(DateTime.Now, LoggingReferenceCode.LoadingNewMinistryData.ToString, MSG)
                UpdateScreenLog(MSG, Color.Red)
                MessageBox.Show(MSG, "Μη έγκυρη επιλογή", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            Else
                UpdateStatusLabel(1, "Έγινε επιλογή αρχείου : " & selectedFilePath, Color.LightYellow)
                UpdateScreenLog("Έγινε επιλογή αρχείου : " & selectedFilePath, Color.Black)
                LoggingRepositoryObject.LogMessage(DateTime.Now, LoggingReferenceCode.LoadingNewMinistryData.ToString, "File Selected For New Ministry Data : " & selectedFilePath)

            End If
        Else
            UpdateStatusLabel(1, "Δεν επιλέχθηκε αρχείο από τον χρήστη.", Color.Red)
            UpdateScreenLog("Δεν επιλέχθηκε αρχείο από τον χρήστη.", Color.Red)
            LoggingRepositoryObject.LogMessage(DateTime.Now, LoggingReferenceCode.LoadingNewMinistryData.ToString, "Δεν επιλέχθηκε αρχείο από τον χρήστη.")
            Exit Sub
        End If

        UpdateScreenLog("Εκκίνηση μετατροπής του αρχείου .", Color.Black)
        ' The result of the conversion seeds Complete. From here on, ReformattedFile, not the file
        ' the user picked, is the path that is read and whose name is recorded.
        Complete = Reformat.ConvertFile(fileDialog.FileName)
        UpdateScreenLog("Η μετατροπή παρήγαγε το αρχείου : " & Reformat.ReformattedFile, Color.Black)
        UpdateScreenLog("Τερματισμός μετατροπής του αρχείου.", Color.Black)

        'Έλεγχος για το αν μέσα στο αρχείο περιέχονται εγγραφές που ήδη υπάρχουν και τις οποίες καλό θα ήταν να διαγραφούν.
        'Οι Ημερομηνίες ταξινομήσεων που είναι προ του επισκιπτηρίου Έτους και ειδικότερα του ημερολογιακού έτους, να υποβάλλονται σε έλεγχο μήπως λόγω 
        'καθυστερήσεων σε καταχώριση εισηγήσεων  κατευθείαν στην ΣΗΔΕ από το ΚΕΠ, οι πληροφορίες στο αρχείο ταξινόμησης μπορεί να περιέχουν λάθος Ημερ. Ταξινόμησης
        'ως εκ τούτου να πρέπει να διαγραφούν.
        'Πχ. Αρχείο Ταξινόμησης για το Φεβρουάριο να περιέχει κάποια αυτοκίνητα με Ημερομηνία Ταξινόμησης 31/12/2023 

        If Complete Then
            UpdateScreenLog("Ανάγνωση αρχείου στην μνήμη.", Color.Black)
            ' Replaces the empty starting table with the rows parsed from the reformatted file.
            tmpDailyTaxDT = LoadNewVehiclesFromCSV(Reformat.ReformattedFile)
            FileNameForSearching = IO.Path.GetFileName(Reformat.ReformattedFile).ToUpper.Trim
            UpdateScreenLog("Ολοκλήρωση ανάγνωσης αρχείου.", Color.Black)
            UpdateScreenLog("", Color.Black)
        End If
        ' This stage runs even when conversion failed. An empty table yields an empty list rather
        ' than Nothing, so that case is stopped by the zero-row check further down.
        UpdateScreenLog("Έναρξη επεξεργασίας εγγραφών αρχείου.", Color.Black)

        'Get Unique Dates from File. 
        Dim results As List(Of DateStateSummaryClass) = GetUniqueDatesOnFileAndProvideIfDataBeforeCurrentMonthOrYearShouldBeDeleted(tmpDailyTaxDT)
        ' Nothing comes back only when classification threw, for example on a missing date column
        ' or a null date, and the error has already been shown and logged.
        If results Is Nothing Then
            UpdateScreenLog("Η διαδικασία ήταν ανεπιτυχής ! ! !", Color.Red)
            Exit Sub
        End If
        ' PreviousYear and Unknown dates go to the deletion list. Every other state goes to the
        ' list that is checked for vacation or weekend notes.
        Dim PrevYearOrUnknownDateList As New List(Of DateTime)
        Dim DateListForUserCheck As New List(Of DateTime)

        For Each r In results
            If r.State = WorkingModule.DateState.PreviousYear Or r.State = WorkingModule.DateState.Unknown Then
                PrevYearOrUnknownDateList.Add(r.Date)
            Else
                DateListForUserCheck.Add(r.Date)
            End If
            ' Builds one tab-indented line per date, using the singular word when RowCount is
            ' exactly 1. A date with 12 rows and state CurrentMonth gives its date, then
            ' "(CurrentMonth) - (12 εγγραφές.)".
            If r.RowCount = 1 Then
                MSGDateStatus = MSGDateStatus & vbTab & r.Date.ToString & vbTab & "(" & r.State.ToString & ") - (" & r.RowCount.ToString & " εγγραφή.)" & vbNewLine
            Else
                MSGDateStatus = MSGDateStatus & vbTab & r.Date.ToString & vbTab & "(" & r.State.ToString & ") - (" & r.RowCount.ToString & " εγγραφές.)" & vbNewLine
            End If
        Next

        UpdateScreenLog(vbTab & "Αποτελέσματα εγγραφών αρχείου.", Color.Black)
        UpdateScreenLog(vbTab & "Το αρχείο περιέχει : " & tmpDailyTaxDT.Rows.Count.ToString & " εγγραφές.", Color.DarkOliveGreen)
        ' A file with no rows cannot continue. Complete is reset here, which also overrides the
        ' result of the conversion.
        If tmpDailyTaxDT.Rows.Count = 0 Then
            Complete = False
            MSG = "Η διαδικασία δεν μπορεί να ολοκληρωθεί με 0 εγγραφές"
            LoggingRepositoryObject.LogMessage(DateTime.Now, LoggingReferenceCode.LoadingNewMinistryData.ToString, MSG)
            UpdateScreenLog(MSG, Color.Red)
        Else
            Complete = True
        End If
        ' AlternationLoadingDatesForm is the shared default instance, so its grid is cleared to
        ' keep dates from an earlier file out of this run's dialog.
        If AlternationLoadingDatesForm.AlterDataGridView.Rows.Count > 0 Then AlternationLoadingDatesForm.AlterDataGridView.Rows.Clear()

        Dim FoundVacationPeriod As Boolean = False
        If Complete = True And DateListForUserCheck.Count > 0 Then
            For Each r In DateListForUserCheck

                ' A date needs a move only when GetVacationOrWeekendNote returns non-empty text.
                ' Each such date is added as a row with its note and an empty third cell.
                Dim VacationNote As String = WorkingModule.GetVacationOrWeekendNote(r, _VacationNotesByDate)
                If Not String.IsNullOrEmpty(VacationNote) Then
                    AlternationLoadingDatesForm.AlterDataGridView.Rows.Add(r, VacationNote, Nothing)
                    FoundVacationPeriod = True
                End If
            Next
        End If

        If FoundVacationPeriod = True Then
            UpdateScreenLog(vbTab & "Το αρχείο περιέχει εγγραφές που χρειάζονται μετακίνησης ημερομηνία ταξινόμησης.", Color.Black)
            ' The dialog is modal, so the code waits here until the user closes it.
            AlternationLoadingDatesForm.ShowDialog()
            ' Only the form's own flag decides whether the vacation step succeeded. An empty
            ' mapping still forces Complete to False in the Else branch below.
            Complete = AlternationLoadingDatesForm.AllDatesAreBeenUpdated
            'Alter dates from file.
            Dim AlteredRows As Int32 = 0
            If AlternationLoadingDatesForm.AllDatesAreBeenUpdated = True AndAlso AlternationLoadingDatesForm.AlteredDatesFromUserSelection.Count > 0 Then
                UpdateScreenLog(vbTab & "Έναρξη μεταβολή ημερομηνιών ταξινόμησης.", Color.Black)
                For Each tmpRow As DataRow In tmpDailyTaxDT.Rows
                    ' Each row is looked up by its current date value and replaced at most once in
                    ' this pass. For example, a mapping with one key turns every row with that
                    ' date into the chosen date and adds each of them to AlteredRows.
                    If AlternationLoadingDatesForm.AlteredDatesFromUserSelection.ContainsKey(tmpRow("Ημερομηνία Ταξινόμησης")) Then
                        tmpRow("Ημερομηνία Ταξινόμησης") = AlternationLoadingDatesForm.AlteredDatesFromUserSelection(tmpRow("Ημερομηνία Ταξινόμησης"))
                        AlteredRows += 1
                    End If
                Next
                UpdateScreenLog(vbTab & "Έχουν αλλαχτεί : " & AlteredRows.ToString & " εγγραφές.", Color.DarkOliveGreen)
                UpdateScreenLog(vbTab & "Συγκεκριμένα ", Color.DarkOliveGreen)

                ' Logs every mapping as "old --> new", including any key that matched no row in
                ' the table.
                For Each key As Date In AlternationLoadingDatesForm.AlteredDatesFromUserSelection.Keys
                    UpdateScreenLog(vbTab & vbTab & "Ημερομηνία Ταξινόμησης : " & key.ToString & " --> " & AlternationLoadingDatesForm.AlteredDatesFromUserSelection(key).ToString, Color.DarkOliveGreen)
                Next
                UpdateScreenLog(vbTab & "Τερματισμός μεταβολής ημερομηνιών ταξινόμησης.", Color.Black)
            Else
                Complete = False
            End If
            ' Any failure in the vacation step ends up here, so the termination notice is logged
            ' once before the later gated stages are skipped.
            If Complete = False Then
                MSG = "Έχει γίνει τερματισμός της διαδικασίας."
                LoggingRepositoryObject.LogMessage(DateTime.Now, LoggingReferenceCode.LoadingNewMinistryData.ToString, MSG)
                UpdateScreenLog(vbNewLine & vbNewLine, Color.Red)
                UpdateScreenLog(MSG, Color.Red)
            End If
        End If


        'Check How many records are in PreviousYear State
        If Complete = True AndAlso PrevYearOrUnknownDateList.Count > 0 Then
            ' The screen log and the dialog both list every date's state, not only the ones being
            ' removed. The dialog copy drops the tabs.
            UpdateScreenLog(MSGDateStatus, Color.Red)
            MSG = "To αρχείο που έχετε επιλέξει '" & selectedFilePath & " περιλαμβάνει " & tmpDailyTaxDT.Rows.Count.ToString & " εγγραφές " & vbNewLine & vbNewLine & " Κάποιες από τις ημερομηνίες ταξινομήσεων που είναι εκτός ορίων. Αναλυτικά. " & vbNewLine & vbNewLine & MSGDateStatus.Replace(vbTab, "") & vbNewLine & vbNewLine & "Αναφορικά με τις εγγραφές που ανήκουν στο προυγούμενο έτος (" & WorkingModule.DateState.PreviousYear.ToString & ") ή άγνωστες (" & WorkingModule.DateState.Unknown.ToString & ") αυτές ΘΑ ΔΙΑΓΡΑΦΤΟΥΝ όποια και να είναι η επιλογή που θα πράξετε."
            ' The dialog has only an OK button, and its text tells the user the out-of-range rows
            ' are removed whatever they choose.
            Answer = MsgBox(MSG, vbCritical, "Επιλογή από τον χρήστη")
            LoggingRepositoryObject.LogMessage(DateTime.Now, LoggingReferenceCode.LoadingNewMinistryData.ToString, MSG)
            If Answer = vbOK Then
                LoggingRepositoryObject.LogMessage(DateTime.Now, LoggingReferenceCode.LoadingNewMinistryData.ToString, "User Applied 'YES'")

                'Διαγραφή εγγραφών με Ημερομηνία Ταξινόμησης του προηγούμενου έτους ή άγνωστης κατάστασης. 
                'Επειδή θεωρήθηκαν ως λάθος εγγραφή κατα τον έλεγχο ορθής ημερομηνίας ταξινόμησης.
                UpdateScreenLog(vbTab & "Εναρξη διαγραφής Ταξινόμησης", Color.Black)
                LoggingRepositoryObject.LogMessage(DateTime.Now, LoggingReferenceCode.LoadingNewMinistryData.ToString, "Εναρξη διαγραφής Ταξινόμησης")

                ' The counts before and after deletion give the number of removed rows. For
                ' example, 500 before and 488 after reports 12.
                Dim RowCountBeforeDeletion As Integer = tmpDailyTaxDT.Rows.Count

                ' Builds a DataTable filter from date literals. Two dates give an expression of
                ' the form [Ημερομηνία Ταξινόμησης] In (#MM/dd/yyyy#, #MM/dd/yyyy#). Only rows
                ' whose value equals one of those dates exactly are selected.
                Dim ClearDateForSearching As String = "[Ημερομηνία Ταξινόμησης] In (" & String.Join(", ", PrevYearOrUnknownDateList.Select(Function(d)
                                                                                                                                          Return $"#{d:MM/dd/yyyy}#"
                                                                                                                                      End Function)) & ")"
                Dim rowsToDelete() As DataRow = tmpDailyTaxDT.Select(ClearDateForSearching)
                For Each rowToDelete As DataRow In rowsToDelete
                    rowToDelete.Delete()
                Next

                ' Delete only marks the rows. AcceptChanges commits the deletions so the marked
                ' rows leave Rows, and that is what makes the after-count smaller.
                tmpDailyTaxDT.AcceptChanges()
                Dim RowCountAfterDeletion As Integer = tmpDailyTaxDT.Rows.Count
                ' Uses the singular wording only when exactly one row was removed.
                MSG = "Έχει γίνει διαγραφή σε " & If(RowCountBeforeDeletion - RowCountAfterDeletion = 1, (RowCountBeforeDeletion - RowCountAfterDeletion).ToString & " εγγραφή.", (RowCountBeforeDeletion - RowCountAfterDeletion).ToString & " εγγραφές")
                LoggingRepositoryObject.LogMessage(DateTime.Now, LoggingReferenceCode.LoadingNewMinistryData.ToString, MSG)
                UpdateScreenLog(vbTab & MSG, Color.Red)

                UpdateScreenLog(vbTab & "Το αρχείο περιέχει : " & RowCountAfterDeletion.ToString & " εγγραφές.", Color.Black)
                UpdateScreenLog("Τερματισμός διαγραφής Ταξινόμησης", Color.Black)
                LoggingRepositoryObject.LogMessage(DateTime.Now, LoggingReferenceCode.LoadingNewMinistryData.ToString, "Τερματισμός διαγραφής Ταξινόμησης")
            Else
                Complete = False
                MsgBox("Η επιλογή σας , δεν επιτρέπει το φόρτωμα του αρχείου.", vbCritical, "Επιλογή χρήστη.")
            End If
        End If

        ' The admin-only overlap check: every distinct file date that already has rows in
        ' [DailyTax] produces one line. Any overlap requires two separate Yes answers, and either
        ' No stops the load.
        If Complete And IsAdmin Then

            'Φιλτράρουμε τα ημερομηνίες ταξινομήσεων που υπάρχουν ήδη στην DailyTax
            Dim LoadedDatesList As List(Of String) = CheckifDateOfTaxExistsInDailyTax(tmpDailyTaxDT)

            ' A Nothing or empty list means no overlap was found, so Complete is left as it was.
            If LoadedDatesList IsNot Nothing AndAlso LoadedDatesList.Count > 0 Then
                LoggingRepositoryObject.LogMessage(DateTime.Now, LoggingReferenceCode.LoadingNewMinistryData.ToString, "Results at ResultsOfCheckifDateOfTaxExistsInDailyTax :  " & String.Join(vbNewLine, LoadedDatesList))

                For Each TaxDate As String In LoadedDatesList
                    MsgDates = MsgDates & TaxDate & vbNewLine
                Next
                MSG = "To αρχείο που έχετε επιλέξει '" & selectedFilePath & " περιλαμβάνει τις παρακάτω ημερομηνίες ταξινομήσεων στον πίνακα της βάσης. " & vbNewLine & vbNewLine & MsgDates & vbNewLine & vbNewLine & "Παρακαλώ επιβεβαιώστε έαν θέλετε να προχωρήσετε στην εισαγωγή των εγγραφών πατώντας την επιλογή 'Yes'"
                Answer = MsgBox(MSG, vbYesNo + vbCritical, "Επιλογή από τον χρήστη")
                LoggingRepositoryObject.LogMessage(DateTime.Now, LoggingReferenceCode.LoadingNewMinistryData.ToString, MSG)

                If Answer = vbYes Then
                    LoggingRepositoryObject.LogMessage(DateTime.Now, LoggingReferenceCode.LoadingNewMinistryData.ToString, "User Applied 'YES'")

                    MSG = "Παρακαλώ επιβεβαιώστε την επιλογή σας. " & vbNewLine & vbNewLine & "Υπάρχει το ενδεχόμενο να φορτωθούν νέες εγγραφές που υπάρχουν ήδη στο σύστημα και να υπάρχουν διπλές εγγραφές."
                    Answer2 = MsgBox(MSG, vbYesNo + vbCritical, "Επιλογή από τον χρήστη")
                    LoggingRepositoryObject.LogMessage(DateTime.Now, LoggingReferenceCode.LoadingNewMinistryData.ToString, MSG)

                    If Answer2 = vbYes Then
                        Complete = True
                        LoggingRepositoryObject.LogMessage(DateTime.Now, LoggingReferenceCode.LoadingNewMinistryData.ToString, "User Applied 'YES'")
                    Else
                        Complete = False
                        LoggingRepositoryObject.LogMessage(DateTime.Now, LoggingReferenceCode.LoadingNewMinistryData.ToString, "User Applied 'NO'")
                    End If
                Else
                    Complete = False
                End If
            End If
        End If

        'Έλεγχος για το αν έχει φορτωθεί ξανά το ίδιο αρχείο !!!
        If Complete And IsAdmin Then
            ' The already-loaded lookup and the backup-and-delete both key on the reformatted file's
            ' name, upper-cased and trimmed, as the rows store it.
            If CheckIfTheFileIsAlreadyLoaded(FileNameForSearching) = True Then
                ' Yes runs BackupAndDelete, and Complete follows its success flag. No stops the
                ' load without touching the table.
                MSG = "To αρχείο που έχετε επιλέξει '" & selectedFilePath & " έχει ήδη φορτωθεί στο σύστημα. " & vbNewLine & vbNewLine & "Για να το ξαναφορτώσετε το ίδιο αρχείο, πρέπει πρώτα να σβήσετε " &
                  "τις εγγραφές που υπάρχουν ήδη." & vbNewLine & vbNewLine & "Θελετε να διαγραφούν οι εγγραφές ώστε να φορτωθεί ξανά το αρχείο ? Παρακαλώ επιλέξτε 'YES'"
                Answer = MsgBox(MSG, vbYesNo + vbCritical, "Επιλογή από τον χρήστη")
                LoggingRepositoryObject.LogMessage(DateTime.Now, LoggingReferenceCode.LoadingNewMinistryData.ToString, MSG)


                If Answer = vbYes Then
                    LoggingRepositoryObject.LogMessage(DateTime.Now, LoggingReferenceCode.LoadingNewMinistryData.ToString, "User Applied 'YES'")
                    ' The deleted-row count is shown to the user; a failed backup or delete stops the load.
                    result = BackupAndDelete(FileNameForSearching) 'Delete existing records of the file
                    MSG = "Από τον πίνακα του συστήματος έχουν διαγραφεί (" & result.Item2.ToString & ") εγγραφές."
                    MsgBox(MSG, vbInformation, "Ενημέρωση")
                    LoggingRepositoryObject.LogMessage(DateTime.Now, LoggingReferenceCode.LoadingNewMinistryData.ToString, MSG)
                    Complete = result.Item1
                Else
                    Complete = False
                End If
            Else
                ' No earlier load of this file name was found, so the import goes on.
                Complete = True
            End If
        End If

        If Complete Then
            If fileDialog.FileName IsNot Nothing AndAlso fileDialog.FileName.Trim <> "" Then

                ' Re-checks the path the user originally picked, not the reformatted file. If it
                ' has gone missing, the handler exits without writing the final success or failure
                ' line.
                If IO.File.Exists(fileDialog.FileName) = False Then
                    MSG = "Το αρχείο που έχετε επιλέξει δεν υπάρχει !"
                    MsgBox(MSG, vbInformation, "Ενημέρωση")
                    LoggingRepositoryObject.LogMessage(DateTime.Now, LoggingReferenceCode.LoadingNewMinistryData.ToString, MSG)
                    UpdateStatusLabel(1, MSG, Color.Red)
                    Exit Sub
                Else
                    If tmpDailyTaxDT IsNot Nothing Or tmpDailyTaxDT.Rows.Count > 1 Then


                        ' Bulk-copies the in-memory table, including any moved dates and minus any
                        ' deleted rows, into [DailyTax]. On failure, the ErrorModuleLog text is
                        ' shown on the SQL label and in a dialog.
                        If SqlBulkCopyDataToSQL("[DailyTax]", tmpDailyTaxDT) = False Then
                            MSG = "Το αρχείο δεν φορτώθηκε λόγω προβλημάτων " & vbNewLine & vbNewLine & ErrorModuleLog
                            UpdateStatusLabel(2, "Το αρχείο δεν φορτώθηκε λόγω προβλημάτων : " & ErrorModuleLog, Color.Red)
                            MsgBox(MSG, vbCritical, "Αναφορά προβλήματος")
                            LoggingRepositoryObject.LogMessage(DateTime.Now, LoggingReferenceCode.LoadingNewMinistryData.ToString, MSG)

                        Else
                            MSG = "Το αρχείο φορτώθηκε με επιτυχία. Σύνολο εγγραφών : " & tmpDailyTaxDT.Rows.Count.ToString
                            UpdateStatusLabel(2, MSG, Color.LightGreen)
                            MsgBox(MSG, vbInformation, "Ενημέρωση")
                            LoggingRepositoryObject.LogMessage(DateTime.Now, LoggingReferenceCode.LoadingNewMinistryData.ToString, MSG)
                        End If
                    End If
                End If

            Else
                UpdateStatusLabel(1, "Δεν επιλέχθηκε αρχείο από τον χρήστη !", Color.Red)
                LoggingRepositoryObject.LogMessage(DateTime.Now, LoggingReferenceCode.LoadingNewMinistryData.ToString, "Δεν επιλέχθηκε αρχείο από τον χρήστη.")
                Exit Sub
            End If
        End If

        If Complete Then

            Dim CarCodeKvdikosOximatos As New VehicleInfoFromTaxToAllRevClass
            ' A positive code from this property is required before the car-code stored procedure
            ' can run. Zero or less sets Complete to False and writes a warning.
            Dim UpdatedFromAllRevCode As Integer = CarCodeKvdikosOximatos.UpdatingDailyTaxKvdikosOximatosFromCarCode
            UpdateScreenLog(vbNewLine, Color.Black)
            If UpdatedFromAllRevCode > 0 Then

                Dim TMP_Error As String = String.Empty
                MSG = "Έναρξη ενημέρωσης κωδικών οχημάτων παρακαλώ περιμένετε..."
                UpdateScreenLog(MSG, Color.Black)

                ' Parameters are passed as name and value pairs, with unused slots set to Nothing.
                ' Rows from this import are picked out by the upper-cased, trimmed name of the
                ' reformatted file.
                Dim dt As DataTable = ExecuteSPToDataTable(TMP_Error, "UpdateDailyTaxCarCodeFromCarCodesSP", "ImportedFromFile", FileNameForSearching, "UpdatedFromAllRevCode", UpdatedFromAllRevCode, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
                ' Any text in TMP_Error after the call is treated as failure, whatever the
                ' returned table holds.
                If Not String.IsNullOrEmpty(TMP_Error) Then
                    Complete = False
                    UpdateStatusLabel(1, "⚠Αδυναμία εκτέλεσης της ExecuteSPToDataTableSP " & TMP_Error & ErrorModuleLog, Color.IndianRed)
                Else
                    ' Success needs at least one returned row with a RowsUpdated column. The first
                    ' row's value is the count that gets reported.
                    If dt IsNot Nothing AndAlso dt.Rows.Count > 0 AndAlso dt.Columns.Contains("RowsUpdated") = True Then
                        Complete = True
                        MSG = "'Εγινε ενημέρωση σε : " & Convert.ToInt32(dt.Rows(0)("RowsUpdated")).ToString & " κωδικoύς οχημάτων."
                        UpdateScreenLog(MSG, Color.Black)

                    Else
                        Complete = False
                    End If
                End If

                ' On failure the warning is shown, but the closing "end of update" line is still
                ' written below.
                If Complete = False Then
                    UpdateStatusLabel(1, "⚠Αδυναμία εκτέλεσης ενημέρωσης κωδικών οχημάτων !", Color.IndianRed)
                    MSG = "Δεν έγινε καμία ενημέρωση σε κωδικoύς οχημάτων ! "
                    UpdateScreenLog(MSG, Color.Red)

                End If
                MSG = "Τέλος ενημέρωσης κωδικών οχημάτων παρακαλώ περιμένετε..."
                UpdateScreenLog(MSG, Color.Black)

            Else
                Complete = False
                UpdateStatusLabel(1, "⚠Αδυναμία λήψης κωδικού για ενημέρωση της UpdateDailyTaxCarCodeFromCarCodesSP." & ErrorModuleLog, Color.IndianRed)
            End If


        End If

        If Complete = True Then
            UpdateScreenLog(vbNewLine, Color.Black)
            Dim PlaceUpdatingDataToSQL As New VehicleInfoFromTaxToAllRevClass
            ' The second pass takes its code from a different property of the same class and
            ' passes it to UpdateSpecificDailyTaxFromAllRevSP.
            Dim ReturnMSG_UpdatedFromAllRevCode As Integer = PlaceUpdatingDataToSQL.DuringImportingNewDataFromUpdatedFromAllRevCode
            Dim RowsEffected As Integer

            If String.IsNullOrEmpty(ReturnMSG_UpdatedFromAllRevCode) Then
                UpdateStatusLabel(1, "⚠Αδυναμία λυψης κωδικού από τον πίνακα κατά την εκτέλεση της εντολής 'DuringImportingNewDataFromUpdatedFromAllRevCode'", Color.IndianRed)
                Exit Sub
            Else
                'Exports any new records that does not exists in DailyTax, but exist in AllRev with the UpdatedFromAllRevCode value and has same ImportedFromFile value

                UpdateStatusLabel(1, "!!!Ενημέρωση εγγραφών παρακαλώ περιμένετε.'", Color.Azure)

                ' The current cursor is kept so it can be put back once the update call returns.
                Dim SaveCursor As Cursor = Cursor
                Cursor = Cursors.WaitCursor
                ' Uses the same upper-cased, trimmed file name as the other ImportedFromFile
                ' lookups, so this update touches the rows recorded for the file just loaded.
                RowsEffected = UpdateSpecificDailyTaxFromAllRevSP(FileNameForSearching.ToUpper.Trim, Nothing, ReturnMSG_UpdatedFromAllRevCode)

                UpdateStatusLabel(1, "", Control.DefaultBackColor)
                Cursor = SaveCursor
            End If
            ' The reported total is the value UpdateSpecificDailyTaxFromAllRevSP returned.
            MSG = "Στο αρχείο έγινε ενημέρωση στοιχείων που ήδη υπάρχουν στον AllRev. Σύνολο εγγραφών που ενημερώθηκαν : " & RowsEffected.ToString

            UpdateStatusLabel(2, MSG, Color.LightGreen)
            LoggingRepositoryObject.LogMessage(DateTime.Now, LoggingReferenceCode.LoadingNewMinistryData.ToString, MSG)
            UpdateScreenLog(vbNewLine & vbNewLine, Color.Black)
            UpdateScreenLog(MSG, Color.Black)

            UpdateScreenLog("Τερματισμός διαδικασίας εισαγωγής αρχείου υπουργείου", Color.Black)

        End If


        ' The final verdict line is always written, even when earlier stages set Complete to False
        ' rather than exiting.
        If Complete = True Then
            UpdateScreenLog("Η διαδικασία ήταν επιτυχής", Color.Black)
        Else
            UpdateScreenLog("Η διαδικασία ήταν ανεπιτυχής ! ! !", Color.Red)
        End If

        ' The chart is rebuilt after every admin run so newly loaded or deleted dates show up.
        If IsAdmin = True Then
            LoadChartData()
        End If
    End Sub

    ''' <summary>
    ''' Returns one summary per distinct registration date, with its state and row count, ordered by
    ''' row count from highest to lowest and then by date. It returns Nothing if anything throws.
    ''' </summary>
    Private Function GetUniqueDatesOnFileAndProvideIfDataBeforeCurrentMonthOrYearShouldBeDeleted(ByVal InputDailyTaxDT As DataTable) As List(Of DateStateSummaryClass)

        Dim dateStateMap As New Dictionary(Of DateTime, DateState)

        ' Rows are grouped by the exact DateTime value of the date column, so two values on the
        ' same day with different times form separate groups. The groups are sorted by row count,
        ' highest first.
        Try

        ' Step 1: classify each unique date
        Dim groupedDates As List(Of DateTaxClass) =
        InputDailyTaxDT.AsEnumerable() _
            .GroupBy(Function(row As DataRow) row.Field(Of DateTime)("Ημερομηνία Ταξινόμησης")) _
            .Select(Function(g As IGrouping(Of DateTime, DataRow))
                        ' Pairs each distinct date with the number of file rows that carry it.
                        Dim tmp As New DateTaxClass()
                        tmp.DateOfRegistration = g.Key
                        tmp.RecordCount = g.Count
                        Return tmp
                    End Function) _
            .OrderByDescending(Function(x) x.RecordCount) _
            .ToList()

        ' a) Previous-year rule
        For Each item As DateTaxClass In groupedDates
            ' Any date whose year is last year or earlier is marked PreviousYear. Everything else
            ' is held as Unknown until the month rule below settles it.
            If item.DateOfRegistration.Year <= DateTime.Today.Year - 1 Then
                dateStateMap(item.DateOfRegistration) = DateState.PreviousYear
            Else
                dateStateMap(item.DateOfRegistration) = DateState.Unknown
            End If
        Next

        ' b) Current-month rule
        Dim firstGroup As DateTaxClass = groupedDates.FirstOrDefault()
        ' The reference is the date with the most rows. OrderByDescending is a stable sort, so on
        ' a tie the date seen first in the file wins. An empty table falls back to MinValue, but
        ' then there are no Unknown dates to compare.
        Dim referenceDate As DateTime =
        If(firstGroup IsNot Nothing,
           firstGroup.DateOfRegistration,
           DateTime.MinValue)

        ' iterate over all entries still marked Unknown
        Dim datesForCurrentMonthOrYearCheck As List(Of DateTime) = (From kv In dateStateMap
                                                                    Where kv.Value = DateState.Unknown
                                                                    Select kv.Key).ToList

        ' The tests run in a fixed order: a different month gives PreviousDate, then a later
        ' moment gives FutureMoment, and anything else gives CurrentMonth. For example, if the
        ' busiest date is in March, a February date becomes PreviousDate, and a March date later
        ' than now becomes FutureMoment.
        For Each d As DateTime In datesForCurrentMonthOrYearCheck
            If IsSameMonth(d, referenceDate) = False Then
                'A date with a different month than the date with the most records in the file
                dateStateMap(d) = DateState.PreviousDate
            ElseIf IsFutureMoment(d) Then
                ' date is in the future relative to now
                dateStateMap(d) = DateState.FutureMoment
            Else
                ' same month as the “reference” date
                dateStateMap(d) = DateState.CurrentMonth
            End If
        Next d

        ' Step 2: build your result list
        Return groupedDates _
                    .Select(Function(x) New DateStateSummaryClass With {
                                .Date = x.DateOfRegistration,
                                .State = dateStateMap(x.DateOfRegistration),
                                .RowCount = x.RecordCount}) _
                    .OrderByDescending(Function(s) s.RowCount) _
                    .ThenBy(Function(s) s.Date) _
                    .ToList

        Catch ex As Exception
            ' Any exception is shown and logged, and Nothing is returned, which makes the caller
            ' stop the load.
            MsgBox(ex.Message)
            LoggingRepositoryObject.LogMessage(DateTime.Now, LoggingReferenceCode.LoadingNewMinistryData.ToString, "Exception Error at GetUniqueDatesOnFileAndProvideIfDataBeforeCurrentMonthOrYearShouldBeDeleted :  " & ex.Message)
            Return Nothing
        End Try


    End Function
    ''' <summary>
    ''' Compares against the current moment, including the time of day, so a date at midnight
    ''' tomorrow is in the future but today's midnight is not. A null input returns False.
    ''' </summary>
    Function IsFutureMoment(d As DateTime?) As Boolean
        Return d.HasValue AndAlso d.Value > DateTime.Now
    End Function
    ''' <summary>
    ''' Only the month numbers are compared, and the year is not part of the test, so a date in
    ''' March of one year matches a March reference from any other year. With no reference passed,
    ''' today is used.
    ''' </summary>
    Public Function IsSameMonth(d As DateTime, Optional reference As DateTime? = Nothing) As Boolean
        ' if no reference passed, use today's date
        Dim refDate1 As DateTime = If(reference.HasValue, reference.Value, DateTime.Today)

        Return d.Month = refDate1.Month
    End Function

    ''' <summary>
    ''' Builds one readable line for each distinct file date that already has rows in [DailyTax].
    ''' The caller shows these lines and asks for confirmation. An empty list means there is no
    ''' overlap.
    ''' </summary>
    Private Function CheckifDateOfTaxExistsInDailyTax(ByVal InputDailyTaxDT As DataTable) As List(Of String)

        Dim DateResult As New DateTime
        Dim RowCounts As Integer = 0

        Dim ExistingLoadedDailyTaxList As New List(Of String)

        Dim distinctValues = InputDailyTaxDT.AsEnumerable().Select(Function(row) row.Field(Of DateTime)("Ημερομηνία Ταξινόμησης")).Distinct()

        For Each UniqueDatesOnFile As DateTime In distinctValues

            ' Each distinct date that the first count lookup reports as present adds a line with
            ' its count.
            RowCounts = GetRecordCounts(UniqueDatesOnFile)
            If RowCounts > 0 Then
                ExistingLoadedDailyTaxList.Add("Στην ημερομηνία Ταξινόμησης : " & UniqueDatesOnFile.ToString & " αντιστοιχούν (" & RowCounts.ToString & ")")
            End If
            If DateTime.TryParseExact(UniqueDatesOnFile, "M/d/yyyy", CultureInfo.InvariantCulture, DateTimeStyles.None, DateResult) Then
                RowCounts = WorkingModule.GetRecordCounts(DateResult)
                If RowCounts > 0 Then
                    ' The same text is added only once, so when both lookups give the same count
                    ' for a date it appears a single time.
                    If Not ExistingLoadedDailyTaxList.Contains("Στην ημερομηνία Ταξινόμησης : " & UniqueDatesOnFile.ToString & " αντιστοιχούν (" & RowCounts.ToString & ")") Then
                        ExistingLoadedDailyTaxList.Add("Στην ημερομηνία Ταξινόμησης : " & UniqueDatesOnFile.ToString & " αντιστοιχούν (" & RowCounts.ToString & ")")

                    End If
                End If
            End If

        Next
        Return ExistingLoadedDailyTaxList
    End Function

    ''' <summary>
    ''' Backs up the entire [DailyTax] table, not only this file's rows, to a tab-separated UTF-8
    ''' text file, then deletes the rows whose ImportedFromFile matches. It returns the success flag
    ''' and the number of deleted rows. An exception returns False with whatever count had been
    ''' reached.
    ''' </summary>
    Private Function BackupAndDelete(ByVal ImportedFromFile As String) As Tuple(Of Boolean, Integer)
        Dim sqlConnString As String = My.Settings.VehicleStatsConnectionString
        Dim tableName As String = "[DailyTax]"
        Dim selectQuery As String
        Dim filePath As String = String.Empty
        Dim Complete As Boolean = True
        Dim DeletedRowsCount As Integer = 0

        Try
            'Διαγραφή των εγγραφών που έχουν φορτωθεί με το ίδιο αρχείο 
            'Αντιγραφή των εγγραφών του πίνακα σε αρχείο κειμένου. 
            'Έλεγχος για την απαραίτητη διαδρομή του αρχείου, και δημιουργία φακέλου αρχείων backup.

            If CheckIfFolderCanBeCreated(UserAppDataPath & "\Backups\") Then filePath = UserAppDataPath & "\Backups\DailyTax_Backup_" & DateTime.Now.ToString("yyyyMMdd_HHmmss") & ".txt" Else filePath = SelectBackupFolder()
            LoggingRepositoryObject.LogMessage(DateTime.Now, LoggingReferenceCode.LoadingNewMinistryData.ToString, "Func --> BackupAndDelete : " & filePath)

            If Not String.IsNullOrEmpty(filePath) Then
                ' Connect to SQL Server and execute query to fetch data
                Using backupConnection As New SqlClient.SqlConnection(sqlConnString)
                    backupConnection.Open()

                    ' Define your SQL select query here
                    selectQuery = "SELECT * FROM " & tableName

                    ' Fetch data from SQL Server
                    Dim backupTable As New DataTable()
                    Using sqlAdapter As New SqlClient.SqlDataAdapter(selectQuery, backupConnection)
                        sqlAdapter.Fill(backupTable)
                    End Using

                    ' Write data to text file
                    Using writer As New IO.StreamWriter(filePath, False, System.Text.Encoding.UTF8)
                        ' Write column headers
                        Dim headers As String = String.Join("" & vbTab, backupTable.Columns.Cast(Of DataColumn)().Select(Function(c) c.ColumnName))
                        writer.WriteLine(headers)

                        ' Write data rows
                        For Each backupRow As DataRow In backupTable.Rows
                            Dim rowData As String = String.Join("" & vbTab, backupRow.ItemArray.Select(Function(f) f.ToString))
                            writer.WriteLine(rowData)
                        Next
                    End Using

                    If IO.File.Exists(filePath) = True Then
                        Dim fileINfo As System.IO.FileInfo = New System.IO.FileInfo(filePath)
                        ' The delete runs only if the backup exceeds 2048 bytes, so a backup
                        ' holding little more than the header line blocks it. For example, a
                        ' 1500-byte file cancels the delete with a message.
                        If fileINfo.Length > 2048 Then
                            ' Define the DELETE query
                            Dim deleteQuery As String = "DELETE FROM " & tableName & " WHERE ImportedFromFile = @ImportedFromFile"

                            ' Create and execute the command
                            Using deleteCommand As New SqlClient.SqlCommand(deleteQuery, backupConnection)
                                ' Add parameter to the SQL command to avoid SQL injection
                                deleteCommand.Parameters.AddWithValue("@ImportedFromFile", ImportedFromFile)

                                ' Execute the DELETE command
                                DeletedRowsCount = deleteCommand.ExecuteNonQuery()
                                Complete = True
                            End Using

                        Else
                            MSG = "Το αρχείο που έχει δημιουργηθεί είναι < 2048 bytes και δεν μπορεί να χρησιμοποιηθεί για την διαγραφή των εγγραφών. Παρακαλώ ελέγξτε το αρχείο : " & filePath
                            MsgBox(MSG, vbInformation, "Cancelled")
                            LoggingRepositoryObject.LogMessage(DateTime.Now, LoggingReferenceCode.LoadingNewMinistryData.ToString, MSG)
                            Complete = False
                        End If
                    End If


                End Using
            Else
                MSG = "Η διεύθυνση του φακέλου είναι κενή και δεν μπορεί να εκτελεστεί η μεταφορά καθώς και η διαγραφή."
                MsgBox(MSG, vbInformation, "Cancelled")
                LoggingRepositoryObject.LogMessage(DateTime.Now, LoggingReferenceCode.LoadingNewMinistryData.ToString, MSG)
                Complete = False
            End If


        Catch ex As Exception
            Complete = False
            LoggingRepositoryObject.LogMessage(DateTime.Now, LoggingReferenceCode.LoadingNewMinistryData.ToString, "Exception Error at BackupAndDelete :  " & ex.Message)
        End Try
        Return Tuple.Create(Complete, DeletedRowsCount)
    End Function
    ''' <summary>
    ''' Asks SQL Server whether any [DailyTax] row has this ImportedFromFile value. EXISTS yields 1
    ''' or 0, which converts to True or False. Any exception is swallowed, and the default False is
    ''' returned.
    ''' </summary>
    Private Function CheckIfTheFileIsAlreadyLoaded(ByVal SeekingFileName As String) As Boolean
        Dim Results As Boolean = False


        Try
            ' Define SQL query with parameter placeholder
            Dim query As String = "SELECT CASE 
                                WHEN EXISTS (
                                SELECT 1 
                                FROM [DailyTax] 
                                WHERE ImportedFromFile = @SeekingFileName
                                ) THEN 1 ELSE 0 
                                END"

            ' Create SqlConnection and SqlCommand objects
            Using connection As New SqlClient.SqlConnection(My.Settings.VehicleStatsConnectionString), command As New SqlClient.SqlCommand(query, connection)
                ' Add parameter to the SQL command to avoid SQL injection
                command.Parameters.AddWithValue("@SeekingFileName", SeekingFileName)

                ' Open the connection and execute the query
                connection.Open()
                ' Execute the query and get the result
                Results = Convert.ToBoolean(command.ExecuteScalar())

            End Using

        Catch ex As Exception
        End Try

        Return Results
    End Function

    ''' <summary>
    ''' Clears and rebuilds the chart from the daily table: a column series per date in the upper
    ''' area and a monthly total series, derived from the same rows, in the lower area.
    ''' </summary>
    Private Sub BindCombinedCharts(ByVal dt As DataTable)

        Chart1.Series.Clear()
        Chart1.ChartAreas.Clear()
        Chart1.Titles.Clear()

        ' Add Legend
        Chart1.Legends.Clear()
        ' The legend is recreated after the clear because the With block below looks it up by the
        ' name "Legend".
        Chart1.Legends.Add(New DataVisualization.Charting.Legend("Legend"))

        ' Legend Properties
        With Chart1.Legends("Legend")
            .Docking = DataVisualization.Charting.Docking.Bottom
            .Alignment = StringAlignment.Center
            .IsDockedInsideChartArea = False
        End With

        ' Daily Chart Area
        Dim dailyArea As New DataVisualization.Charting.ChartArea("Daily")
        dailyArea.AxisX.Interval = 1
        dailyArea.AxisX.MajorGrid.Enabled = False
        dailyArea.AxisX.LabelStyle.Angle = -45
        dailyArea.AxisX.Title = "Ημερομηνία Ταξινόμησης (Εμφανίζονται οι 90 πιο πρόσφατες ημερομηνίες ταξινόμησης.)"
        dailyArea.AxisX.TitleForeColor = Color.Red
        dailyArea.AxisY.MajorGrid.LineDashStyle = DataVisualization.Charting.ChartDashStyle.Dash
        dailyArea.AxisY.Title = "Εγγραφές (Ημερησίως)"
        Chart1.ChartAreas.Add(dailyArea)

        ' Daily Data Series
        Dim dailySeries As New DataVisualization.Charting.Series("Ημερήσιες Εγγραφές")
        dailySeries.ChartType = DataVisualization.Charting.SeriesChartType.Column
        dailySeries.ChartArea = "Daily"
        dailySeries.IsValueShownAsLabel = True
        dailySeries.XValueType = DataVisualization.Charting.ChartValueType.String
        dailySeries.YValueType = DataVisualization.Charting.ChartValueType.Int32
        dailySeries.ToolTip = "#VALX: #VAL"

        ' Column 0 must hold the date and column 1 the count, matching the column order of the
        ' 90-day query. Dates become yyyy-MM-dd string labels so each one gets its own axis slot.
        For Each row As DataRow In dt.Rows
            Dim strDate As String = CDate(row(0)).ToString("yyyy-MM-dd")

            Dim intAmount As Int32 = CInt(row(1))
            dailySeries.Points.AddXY(strDate, intAmount)
        Next
        Chart1.Series.Add(dailySeries)

        ' Monthly Chart Area
        Dim monthlyArea As New DataVisualization.Charting.ChartArea("Monthly")
        monthlyArea.AxisX.Interval = 1
        monthlyArea.AxisX.MajorGrid.Enabled = False
        monthlyArea.AxisX.LabelStyle.Angle = 0
        monthlyArea.AxisX.Title = "Μήνας"

        monthlyArea.AxisY.MajorGrid.LineDashStyle = DataVisualization.Charting.ChartDashStyle.Dash
        monthlyArea.AxisY.Title = "Εγγραφές (Ανά Μήνα)"
        Chart1.ChartAreas.Add(monthlyArea)

        ' Monthly Data Series
        Dim monthlySeries As New DataVisualization.Charting.Series("Μηνιαίες Εγγραφές")
        monthlySeries.ChartType = DataVisualization.Charting.SeriesChartType.Column
        monthlySeries.ChartArea = "Monthly"
        monthlySeries.IsValueShownAsLabel = True
        monthlySeries.XValueType = DataVisualization.Charting.ChartValueType.String
        monthlySeries.YValueType = DataVisualization.Charting.ChartValueType.Int32
        monthlySeries.ToolTip = "#VALX: #VAL"
        ' Monthly totals are computed in memory from the same daily rows, so both series always
        ' cover the same period.
        Dim dtMonthly As DataTable = GetMonthlySummary(dt)

        For Each row As DataRow In dtMonthly.Rows
            Dim strMonth As String = CStr(row("Μήνας"))
            Dim intAmount As Int32 = CInt(row("Εγγραφές_Ανά_Μήνα"))

            monthlySeries.Points.AddXY(strMonth, intAmount)
        Next
        Chart1.Series.Add(monthlySeries)

        ' Resize chart areas
        With Chart1.ChartAreas("Daily").Position
            ' Positions are percentages of the chart: the daily area spans 3 to 58 and the monthly
            ' area 60 to 97 vertically, and both start at 3 and are 94 wide.
            .X = 3
            .Y = 3
            .Width = 94
            .Height = 55
        End With

        With Chart1.ChartAreas("Monthly").Position
            .X = 3
            .Y = 60
            .Width = 94
            .Height = 37
        End With
        ' Aligns the monthly area's plot with the daily area so the two stacked charts line up.
        Chart1.ChartAreas("Monthly").AlignWithChartArea = "Daily"

        ' Add single chart title
        Chart1.Titles.Add(New DataVisualization.Charting.Title("Εγγραφές: Ημερήσια & Μηνιαία Σύνολα"))
    End Sub

    ''' <summary>
    ''' Groups the daily rows by year and month and sums column 1. Labels are year and zero-padded
    ''' month, so month 3 becomes "-03" after the year, and sorting by year then month keeps the
    ''' chart in time order.
    ''' </summary>
    Private Function GetMonthlySummary(ByVal dt As DataTable) As DataTable
        Dim dtMonthly As New DataTable()
        dtMonthly.Columns.Add("Μήνας", GetType(String))
        dtMonthly.Columns.Add("Εγγραφές_Ανά_Μήνα", GetType(Integer))

        ' LINQ to group rows by Year-Month and sum the counts
        Dim grouped = From r In dt.AsEnumerable()
                      Let d = r.Field(Of Date)(0)
                      Group r By y = d.Year, m = d.Month Into grp = Group
                      Order By y, m
                      Select Label = $"{y}-{m:00}",
                             Total = grp.Sum(Function(x) x.Field(Of Integer)(1))

        ' Fill the monthly summary DataTable
        For Each item In grouped
            dtMonthly.Rows.Add(item.Label, item.Total)
        Next

        Return dtMonthly
    End Function


    ''' <summary>
    ''' Returns one row per registration date within 90 days of the current moment, with its row
    ''' count. The CASTs make the columns datetime and int, which GetMonthlySummary's Field(Of Date)
    ''' and Field(Of Integer) reads and the chart's CDate and CInt conversions depend on.
    ''' </summary>
    Private Function GetDailyCountsOfLast90Days() As DataTable
        Dim query As String = "SELECT DISTINCT CAST([Ημερομηνία Ταξινόμησης] AS datetime) AS [Ημερομηνία Ταξινόμησης],
                  CAST(count(*) AS int) as 'Εγγραφές Ανά Ημερομηνία Ταξινόμησης' 
                  FROM [DailyTax] 
                  WHERE [Ημερομηνία Ταξινόμησης] >= DATEADD(DAY, -90, GETDATE())
                  GROUP BY [Ημερομηνία Ταξινόμησης] 
                  ORDER BY [Ημερομηνία Ταξινόμησης] ASC;"
        Dim dt As New DataTable()

        Using conn As New SqlClient.SqlConnection(My.Settings.VehicleStatsConnectionString)
            Using cmd As New SqlClient.SqlCommand(query, conn)
                Using adapter As New SqlClient.SqlDataAdapter(cmd)
                    conn.Open()
                    adapter.Fill(dt)
                End Using
            End Using
        End Using

        Return dt
    End Function

    ''' <summary>
    ''' After the delete-files dialog closes, the chart is requeried so that removed dates
    ''' disappear. This happens whether or not the user is an admin.
    ''' </summary>
    Private Sub ToolStripButton1_Click(sender As Object, e As EventArgs) Handles ToolStripButton1.Click
        DeleteMinistryFilesForm.ShowDialog()
        LoadChartData()
    End Sub
End Class
