' Lets the user pick a date range on a calendar, loads the segmentation status rows for that range
' from a stored procedure into a grid, and helps correct each row's Make or Range before writing
' the corrections back to the database. A calendar click sets pickedStart and pickedEnd and
' enables ButtonSegment. ButtonSegment_Click fills ReportingDGVDT through
' ReportingDGVBindingSource. A click on a Make or Range cell opens SegmentPopupForm with
' candidates ranked by ScoreRangeMatch, and its ValueSelected handler writes the choice into the
' grid and sets the FIXEDMAKE or FIXEDRANGE and OldMake or OldRange cells. Any cell change
' re-checks those flags to enable ButtonUpdate, whose click sends every qualifying row to Allrev
' and DailyTax inside a single SQL transaction.
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports Microsoft.Web.WebView2.Core
Imports OfficeOpenXml
Imports Renci.SshNet

Public Class SegmentationForm
    ''' <summary>
    ''' Range the user built with two calendar clicks. pickedEnd stays Nothing until the second
    ''' click, and both values are passed as the stored procedure's date parameters in
    ''' ButtonSegment_Click.
    ''' </summary>
    Private pickedStart As Date? = Nothing
    Private pickedEnd As Date? = Nothing
    ''' <summary>
    ''' When True, the next calendar click sets the start date; each click flips it, so clicks
    ''' alternate between start and end.
    ''' </summary>
    Private isPickingStart As Boolean = True
    ''' <summary>
    ''' Re-entrancy guard for MonthCalendar1_DateSelected, which changes the calendar's own
    ''' selection and bolded dates while it runs.
    ''' </summary>
    Private updatingSelection As Boolean = False
    ''' <summary>
    ''' Passed as the first argument to every WorkingModule.ExecuteSPToDataTable call in this form.
    ''' </summary>
    Public ExecutionError As String
    ''' <summary>
    ''' Dates returned by WorkingModule.LoadUniqueDatesIntoSet, used only to bold the calendar days
    ''' that have data.
    ''' </summary>
    Private AllowedDates As New HashSet(Of Date)()
    ''' <summary>
    ''' Sits between ReportingDGVDT and the grid so the checkbox can filter rows through its Filter
    ''' property without changing the table itself.
    ''' </summary>
    Private ReportingDGVBindingSource As New BindingSource()
    Private ReportingDGVDT As DataTable
    ''' <summary>
    ''' When True, SegmentationDGV_CellClick returns right after clearing the second status label.
    ''' </summary>
    Private _suppressHandlers As Boolean = False
    ''' <summary>
    ''' At most one popup is kept: it is closed and disposed before a new one is opened, and closed
    ''' when this form closes.
    ''' </summary>
    Private SegmentPopUpFormObject As SegmentPopupForm
    ''' <summary>
    ''' Holds the last result of RetrieveRangeProvidingMakeFromSegmentTableSP; it is reused for both
    ''' the Range lookup and the Make lookup in CellClick.
    ''' </summary>
    Private ResultsRetrieveRangeProvidingMakeFromSegmentTableSP As DataTable
    ''' <summary>
    ''' These four values are filled in CellClick just before the popup is built and are passed to
    ''' the SegmentPopupForm constructor.
    ''' </summary>
    Private matchedValues As New List(Of SegmentPopupForm.RangeMatchOption)()
    Private makeValue As String = String.Empty
    Private modelValue As String = String.Empty
    Private rangeValue As String = String.Empty
    ''' <summary>
    ''' Created on first use in CellFormatting and reused for every formatted cell, so painting does
    ''' not allocate a Font per cell; it is disposed in FormClosed.
    ''' </summary>
    Private boldGridFont As Font

    Private Sub ExitToolTipButton_Click(sender As Object, e As EventArgs) Handles ExitToolTipButton.Click
        Me.Close()
    End Sub

    Private Sub SegmentationForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        'Set Form Version & Title
        Dim CurrentAssembly = System.Reflection.Assembly.GetExecutingAssembly

        Dim CurrentVersion = CurrentAssembly.GetName.Version
        Me.Text = "Φόρμα διαχείρησης Segmentation : " & CurrentVersion.Major.ToString & "." & CurrentVersion.Minor.ToString & "." & CurrentVersion.Build.ToString & "." & CurrentVersion.Revision.ToString()

        ButtonSegment.BackColor = Color.LightGray
        CheckBoxFilterSegmentation.AutoSize = True
        'ensures max width and wraps text
        CheckBoxFilterSegmentation.MaximumSize = New Size(300, 0)
        CheckBoxFilterSegmentation.Dock = DockStyle.Fill
        'sets control text
        CheckBoxFilterSegmentation.Text = "Φιλτράρισμα εγγραφών χωρίς σχέση μεταξύ των πινάκων Allrev και Segment, με στόχο τη διόρθωση των σχετικών δεδομένων."


        ' The grid starts with no data until ButtonSegment_Click runs.
        ReportingDGVBindingSource.DataSource = Nothing

        'Set License

        'Days Selection MonthCalendar
        MonthCalendar1.MaxSelectionCount = 366

        'Labels Text
        Label1.Text = ""
        Label2.Text = ""
        LabelInfo.Text = ""
        '  ------------------ Bold the allowed dates ------------------
        BoldAllowedDates()
        'Select range
        With ButtonSegment
            ' ButtonSegment stays disabled until a complete start/end range has been chosen in
            ' MonthCalendar1_DateSelected.
            .Enabled = False
            .FlatStyle = FlatStyle.Flat
            .FlatAppearance.BorderSize = 3
            .FlatAppearance.BorderColor = Color.IndianRed
            .FlatAppearance.MouseOverBackColor = Color.Honeydew
            .FlatAppearance.MouseDownBackColor = Color.LightGreen
            .BackColor = Color.Gray
            .ForeColor = Color.DarkGray
        End With

        'Import  Button
        With ButtonUpdate
            ' ButtonUpdate stays disabled until CheckIfButtonShouldBeEnabled finds a row with a
            ' fixed Make or Range.
            .Enabled = False
            .FlatStyle = FlatStyle.Flat
            .FlatAppearance.BorderSize = 3
            .FlatAppearance.BorderColor = Color.IndianRed
            .FlatAppearance.MouseOverBackColor = Color.Honeydew
            .FlatAppearance.MouseDownBackColor = Color.LightGreen
            .BackColor = Color.Gray
            .ForeColor = Color.DarkGray
        End With

        CheckBoxFilterSegmentation.Checked = False

        UpdateStatusLabel(2, "", Control.DefaultBackColor)
        UpdateStatusLabel(1, "", Control.DefaultBackColor)
        ' The filter checkbox follows ButtonSegment, so it is disabled here; ButtonSegment_Click
        ' enables it once the missing-segment count is known.
        CheckBoxFilterSegmentation.Enabled = ButtonSegment.Enabled
    End Sub

    Private Sub SegmentationForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Closes a popup that is still alive so it does not outlive this form.
        If Not SegmentPopUpFormObject Is Nothing Then
            If SegmentPopUpFormObject.IsDisposed = False Then
                SegmentPopUpFormObject.Close()
            End If
        End If
    End Sub

    Private Sub SegmentationForm_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' Releases the bold font that CellFormatting created on demand.
        If boldGridFont IsNot Nothing Then boldGridFont.Dispose()
        boldGridFont = Nothing
    End Sub

    ''' <summary>
    ''' ID 1 writes to the general status label and ID 2 to the SQL/action status label; any other
    ''' ID changes nothing. DoEvents lets the label repaint while the caller keeps running
    ''' synchronous work on the UI thread.
    ''' </summary>
    Sub UpdateStatusLabel(ByVal ID As SByte, ByVal InputText As String, Optional SelectedColor As Color = Nothing)
        If ID = 1 Then
            StatusLabel.Text = InputText
            StatusLabel.BackColor = SelectedColor
        ElseIf ID = 2 Then
            StatusSQLLabel.Text = InputText
            StatusSQLLabel.BackColor = SelectedColor
        End If
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Clears all bolded dates, then bolds every date in the set. With an empty set the calendar is
    ''' left with no bolded dates; UpdateBoldedDates repaints in both cases.
    ''' </summary>
    Private Sub BoldAllowedDates()
        MonthCalendar1.RemoveAllBoldedDates()
        AllowedDates = WorkingModule.LoadUniqueDatesIntoSet()
        If AllowedDates.Count > 0 Then
            ' Time parts are dropped so each bolded date matches a whole calendar day.
            MonthCalendar1.BoldedDates = AllowedDates.Select(Function(d) d.Date).ToArray()
        End If
        MonthCalendar1.UpdateBoldedDates()
    End Sub

    Private Sub MonthCalendar1_DateSelected(sender As Object, e As DateRangeEventArgs) Handles MonthCalendar1.DateSelected
        ' A DateSelected raised while this handler is still running is ignored, so the two-click
        ' start/end logic is not applied twice.
        If updatingSelection Then Exit Sub
        updatingSelection = True

        Try
            ' First click of a pair: the clicked day becomes the start, any earlier end is
            ' cleared, and the calendar shows and bolds only that day.
            If isPickingStart Then
                ' Set the start date
                Dim s As Date = ClampToCalendarBounds(e.Start)
                pickedStart = s
                pickedEnd = Nothing  ' reset
                ' Update selection: only start date is selected for now
                MonthCalendar1.SetSelectionRange(s, s)
                MonthCalendar1.RemoveAllBoldedDates()
                MonthCalendar1.AddBoldedDate(s)
                MonthCalendar1.UpdateBoldedDates()
                Label1.Text = "Ημερομηνία αρχής : " & s.ToShortDateString
                isPickingStart = False
            Else
                ' Set the end date
                ' Rule: if end date is before start date, swap them
                Dim newClicked As Date = ClampToCalendarBounds(e.Start)
                Dim Start As Date
                Dim EndDate As Date
                ' Falls back to the calendar's current selection start when pickedStart has no
                ' value.
                Start = If(pickedStart, MonthCalendar1.SelectionStart.Date)
                EndDate = newClicked

                If EndDate < Start Then
                    Dim tmp = Start : Start = EndDate : EndDate = tmp
                End If

                ' Check max days restriction
                Dim maxDays As Integer = Math.Max(1, MonthCalendar1.MaxSelectionCount)
                ' The count is inclusive: the same day gives 1, and the 1st to the 10th gives 10.
                Dim diffDays As Integer = CInt((EndDate - Start).TotalDays) + 1
                ' With MaxSelectionCount 366, a range longer than 366 days is cut to the start
                ' plus 365 days.
                If diffDays > maxDays Then
                    EndDate = Start.AddDays(maxDays - 1)
                End If

                ' Disallow end dates outside the calendar's range
                Start = ClampToCalendarBounds(Start)
                EndDate = ClampToCalendarBounds(EndDate)

                MonthCalendar1.SetSelectionRange(Start, EndDate)
                MonthCalendar1.RemoveAllBoldedDates()
                MonthCalendar1.AddBoldedDate(Start)
                MonthCalendar1.AddBoldedDate(EndDate)
                MonthCalendar1.UpdateBoldedDates()
                Label2.Text = "Ημερομηνία τέλους : " & EndDate.ToShortDateString
                ' The stored values are the swapped and clamped ones, so pickedStart is never
                ' after pickedEnd.
                pickedStart = Start
                pickedEnd = EndDate
                isPickingStart = True
            End If

            ' Activate buttons when a complete interval is selected
            If Not pickedStart Is Nothing AndAlso Not pickedEnd Is Nothing AndAlso
               pickedStart <= pickedEnd Then

                With ButtonSegment
                    .Enabled = True
                    .FlatStyle = FlatStyle.Flat
                    .FlatAppearance.BorderSize = 2
                    .FlatAppearance.BorderColor = Color.Green
                    .FlatAppearance.MouseOverBackColor = Color.Honeydew
                    .FlatAppearance.MouseDownBackColor = Color.LightGreen
                    .BackColor = Color.Green
                    .ForeColor = Color.White
                End With

            Else

                With ButtonSegment
                    .Enabled = False
                    .FlatStyle = FlatStyle.Flat
                    .FlatAppearance.BorderSize = 2
                    .FlatAppearance.BorderColor = Color.IndianRed
                    .FlatAppearance.MouseOverBackColor = Color.Honeydew
                    .FlatAppearance.MouseDownBackColor = Color.LightGreen
                    .BackColor = Color.Gray
                    .ForeColor = Color.DarkGray
                End With

            End If

        Catch ex As Exception
            ' Any error while updating the calendar is shown to the user, and the Finally block
            ' still releases the re-entrancy guard.
            MessageBox.Show("Date selection error: " & ex.Message)
        Finally
            updatingSelection = False
        End Try
    End Sub

    ' Ensure date stays within MonthCalendar bounds
    Private Function ClampToCalendarBounds(d As Date) As Date
        ' Drops the time part and clamps into the calendar's MinDate..MaxDate. For example, with
        ' MaxDate 31 Dec, 5 Jan of the next year returns 31 Dec.
        Dim minD As Date = MonthCalendar1.MinDate.Date
        Dim maxD As Date = MonthCalendar1.MaxDate.Date
        Dim check As Date = d.Date
        If check < minD Then check = minD
        If check > maxD Then check = maxD
        Return check
    End Function

    ''' <summary>
    ''' Iterates ReportingDGVBindingSource.List, so an active filter limits the count to the visible
    ''' rows. A missing column throws inside the loop and is reported as -1.
    ''' </summary>
    Private Function CountOfMissingSegments() As Integer
        ' Counts rows where segment make, segment range and segment are all null/empty.

        Dim count As Integer = 0
        Try
            For Each rowView As DataRowView In ReportingDGVBindingSource.List
                ' A value counts as missing when it is DBNull or only whitespace; all three
                ' columns must be missing for the row to be counted.
                Dim makeNull As Boolean = (rowView("Segment Make") Is DBNull.Value) OrElse String.IsNullOrWhiteSpace(rowView("Segment Make").ToString())
                Dim rangeNull As Boolean = (rowView("Segment Range") Is DBNull.Value) OrElse String.IsNullOrWhiteSpace(rowView("Segment Range").ToString())
                Dim segmentNull As Boolean = (rowView("Segment") Is DBNull.Value) OrElse String.IsNullOrWhiteSpace(rowView("Segment").ToString())

                If makeNull AndAlso rangeNull AndAlso segmentNull Then
                    count += 1
                End If
            Next
        Catch ex As Exception
            ' If column names do not exist or any error occurs, return -1 to indicate failure/unknown.
            Return -1
        End Try

        Return count
    End Function

    Private Sub ButtonSegment_Click(sender As Object, e As EventArgs) Handles ButtonSegment.Click

        ' The grid is unbound first so it shows no stale rows while the new data is loading.
        SegmentationDGV.DataSource = Nothing

        ' Provide visual feedback
        Cursor = Cursors.WaitCursor

        ' The Handles clause subscribes CellFormatting once. Removing it here and adding it back
        ' at the end keeps a single subscription and skips per-cell formatting while the grid is
        ' rebound.
        RemoveHandler SegmentationDGV.CellFormatting, AddressOf SegmentationDGV_CellFormatting

        ' Initialaze buttons
        With ButtonSegment
            .Enabled = False
            .FlatStyle = FlatStyle.Flat
            .FlatAppearance.BorderSize = 2
            .FlatAppearance.BorderColor = Color.IndianRed
            .FlatAppearance.MouseOverBackColor = Color.Honeydew
            .FlatAppearance.MouseDownBackColor = Color.LightGreen
            .BackColor = Color.Gray
            .ForeColor = Color.DarkGray
        End With

        'Update Segmentation Filter
        CheckBoxFilterSegmentation.Checked = False

        'Update Label
        UpdateStatusLabel(2, "", Control.DefaultBackColor)
        UpdateStatusLabel(1, "", Control.DefaultBackColor)
        CheckBoxFilterSegmentation.Enabled = ButtonSegment.Enabled
        UpdateStatusLabel(1, "Παραγωγή στοιχείων....", Color.Azure)
        Application.DoEvents()

        ' Parameters go as name/value pairs; pickedStart and pickedEnd are the nullable dates from
        ' the calendar.
        ReportingDGVDT = WorkingModule.ExecuteSPToDataTable(ExecutionError, "RetrieveSegmentationStatusSP",
                                                                 "DateStartImported", pickedStart, "DateEndImported", pickedEnd)
        ReportingDGVBindingSource.DataSource = ReportingDGVDT
        SegmentationDGV.DataSource = ReportingDGVBindingSource

        ' If the stored procedure gave Nothing, the binding source has no data and the grid has no
        ' rows, so the failure message below is shown.
        If (SegmentationDGV.DataSource IsNot Nothing) AndAlso (SegmentationDGV.Rows.Count > 0) Then
            ' Set Dgv Columns to fill Autosize Column Mode
            SegmentationDGV.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill

            'Label Info
            Dim MissingCount As Integer = CountOfMissingSegments()
            ' A result of -1 means the expected columns were missing, so the missing-count text is
            ' skipped and the filter checkbox stays disabled.
            If MissingCount <> -1 Then
                LabelInfo.Text = "Στο πίνακα υπάρχουν (" & MissingCount.ToString & ") εγγραφές Segments που πρέπει να διορθωθούν, αυτά χρωματίζονται με κυανό χρώμα." & vbCrLf
                CheckBoxFilterSegmentation.Enabled = True
            End If

            ' Counted on the DataTable itself, so the number ignores any binding-source filter;
            ' rows where ISSUEINMAKE is null are not counted.
            Dim countMakeMissMatching As Integer = ReportingDGVDT.AsEnumerable().
                Count(Function(r) Not r.IsNull("ISSUEINMAKE") AndAlso Convert.ToInt32(r("ISSUEINMAKE")) = 1)

            If countMakeMissMatching > 0 Then
                LabelInfo.Text &= "Επίσης υπάρχουν (" & countMakeMissMatching.ToString & ") " _
                    & If(countMakeMissMatching = 1, "εγγραφή,", "εγγραφές,") _
                    & " όπου το Make δεν υπάρχει στο SegmentTable αυτά χρωματίζονται με κόκκινο χρώμα." & vbCrLf
            Else
                LabelInfo.Text &= "Επίσης δεν υπάρχουν προβλήματα στην κολώνα Make." & vbCrLf
            End If
            ' These two lines describe the left-click (popup) and right-click actions on the cyan
            ' cells.
            LabelInfo.Text &= "Πατώντας αριστερό κλικ πάνω στα κυανά κελιά εμφανίζεται νέα φόρμα με στοιχεία που βοηθούν στην ορθότερη επιλογή Range (με μεγαλύτερο ποσοστό πιθανόν να είναι η ορθή επιλογή), καθώς και αλλαγή στο Make σε όποια χρειάζεται." & vbCrLf & vbCrLf
            LabelInfo.Text &= "Πατώντας δεξί κλικ πάνω στα κυανά κελιά ενεργοποιείται η διαδικασία εισαγωγής της εγγραφής στον πίνακα των Segments. (συνήθως νέο μοντέλο.)" & vbCrLf & vbCrLf

            ' The reported count is the full table row count.
            UpdateStatusLabel(1, "Φορτώθηκαν " & ReportingDGVDT.Rows.Count.ToString & " εγγραφές.", Color.LightGreen)
        Else
            UpdateStatusLabel(1, "Δεν φορτώθηκαν εγγραφές.", Color.Coral)
        End If

        Cursor = Cursors.Default
        ' Re-subscribes the formatting handler that was removed at the start of this method.
        AddHandler SegmentationDGV.CellFormatting, AddressOf SegmentationDGV_CellFormatting

    End Sub

    Private Sub SegmentationDGV_DataBindingComplete(sender As Object, e As DataGridViewBindingCompleteEventArgs) Handles SegmentationDGV.DataBindingComplete

        ' Exits while the binding has no ShouldBeFixed column yet. The other five helper columns
        ' are looked up without a check, so they must come in the same result set.
        If Not SegmentationDGV.Columns.Contains("ShouldBeFixed") Then Exit Sub

        ' Hide only if the column exists (sometimes this event fires before columns are created)
        SegmentationDGV.Columns("ShouldBeFixed").Visible = False
        SegmentationDGV.Columns("ISSUEINMAKE").Visible = False
        SegmentationDGV.Columns("FIXEDMAKE").Visible = False
        SegmentationDGV.Columns("FIXEDRANGE").Visible = False
        SegmentationDGV.Columns("OLDMAKE").Visible = False
        SegmentationDGV.Columns("OLDRANGE").Visible = False

        ' Colours rows cyan when ShouldBeFixed is 1 and white otherwise, then paints the Make cell
        ' red and bold when ISSUEINMAKE is 1. Null values count as not set.
        For Each dgvrw As DataGridViewRow In SegmentationDGV.Rows
            ' Skip the special "new row" (editing placeholder)
            If dgvrw.IsNewRow Then
                Continue For
            End If

            Dim shouldBeFixedValue = dgvrw.Cells("ShouldBeFixed").Value

            ' Treat NULL (DbNull) or NULL as False
            If shouldBeFixedValue IsNot Nothing AndAlso shouldBeFixedValue IsNot DBNull.Value AndAlso Convert.ToInt32(shouldBeFixedValue) = 1 Then
                dgvrw.DefaultCellStyle.BackColor = Color.Cyan
                dgvrw.DefaultCellStyle.ForeColor = Color.Black
            Else
                dgvrw.DefaultCellStyle.BackColor = Color.White
                dgvrw.DefaultCellStyle.ForeColor = Color.Black
            End If

            Dim ISSUEINMAKEValue As Object = dgvrw.Cells("ISSUEINMAKE").Value
            If ISSUEINMAKEValue IsNot Nothing AndAlso ISSUEINMAKEValue IsNot DBNull.Value AndAlso Convert.ToInt32(ISSUEINMAKEValue) = 1 Then
                With dgvrw.Cells("Make").Style
                    .ForeColor = Color.Red
                    .Font = New Font(SegmentationDGV.Font, FontStyle.Bold)
                End With
            Else
                With dgvrw.Cells("Make").Style
                    .ForeColor = Color.Black
                    .Font = New Font(SegmentationDGV.Font, FontStyle.Regular)
                End With
            End If
        Next
    End Sub

    ''' <summary>
    ''' Any click on a data row first loads that vehicle's web page. Only Make and Range cells go on
    ''' to open the correction popup, and a Range cell is blocked while the row still has a Make
    ''' issue.
    ''' </summary>
    Private Sub SegmentationDGV_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles SegmentationDGV.CellClick
        Dim SelectedDataGridViewRow As New DataGridViewRow
        Dim ValidDataExists As Boolean = False
        Dim Segment_UpdateFromChoosenFromPopUp As Boolean = False

        ' The action status label is cleared on every click, even when the handler then exits
        ' early.
        UpdateStatusLabel(2, "", Control.DefaultBackColor)

        If _suppressHandlers Then Exit Sub

        'Create Search URL & Retrieve From Web
        If e.RowIndex >= 0 Then
            SelectedDataGridViewRow = SegmentationDGV.Rows(e.RowIndex)

            'Create URL
            Dim CreateWebURL = CreateURLFromCellClickForSegment(SelectedDataGridViewRow)

            'Retrieve Data From WebPage
            GetDataFromWeb(CreateWebURL.Item1, CreateWebURL.Item2)

            SegmentationDGV.SelectionMode = DataGridViewSelectionMode.CellSelect
        End If

        'Only handle cell clicks on valid cells (skip header row or row selector)
        If e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Exit Sub

        'Only Range and Make columns can be changed
        If (SegmentationDGV.Columns(e.ColumnIndex).Name.ToUpper = "RANGE") Or (SegmentationDGV.Columns(e.ColumnIndex).Name.ToUpper = "MAKE") Then
            'Show warning if clicked on Range while issueInMake = 1
            If Not SelectedDataGridViewRow.Cells("ISSUEINMAKE").Value Is DBNull.Value AndAlso
                    Not SelectedDataGridViewRow.Cells("ISSUEINMAKE").Value Is Nothing Then

                ' The Make has to be corrected first, because the Range candidates are looked up
                ' by the row's Make.
                If (CBool(SelectedDataGridViewRow.Cells("ISSUEINMAKE").Value) = True) AndAlso
                        (SegmentationDGV.Columns(e.ColumnIndex).Name.ToUpper = "RANGE") Then

                    If Not (SegmentPopUpFormObject Is Nothing) Then
                        SegmentPopUpFormObject.Close()
                        SegmentPopUpFormObject.Dispose()
                    End If


                    MessageBox.Show("Για να είναι δυνατή η χρήση και η τροποποίηση του Range, θα πρέπει προηγουμένως να έχει διορθωθεί το Make." & Environment.NewLine & Environment.NewLine &
                                    "Παρακαλούμε διορθώστε πρώτα το Make, ώστε να μπορέσει να συνεχιστεί η διαδικασία.",
                                    "Απαιτείται Διόρθωση Make", MessageBoxButtons.OK, MessageBoxIcon.Warning)

                    Exit Sub
                End If
            Else
                ' A null ISSUEINMAKE value ends the click silently, without a popup.
                Exit Sub
            End If

            ' Get cell display rectangle relative to DataGridView
            Dim cellRect As Rectangle = SegmentationDGV.GetCellDisplayRectangle(e.ColumnIndex, e.RowIndex, True)

            ' Compute screen coordinates
            Dim screenPoint As Point = Me.SegmentationDGV.PointToScreen(New Point(cellRect.Left,
                                                                                  cellRect.Bottom + 5))

            ' Check if PopUp is Open
            If Not (SegmentPopUpFormObject Is Nothing) Then
                SegmentPopUpFormObject.Close()
                SegmentPopUpFormObject.Dispose()
            End If

            ' Show Popup
            If SegmentationDGV.Columns(e.ColumnIndex).Name.ToUpper = "RANGE" Then   'If Range Then 
                ' With SeekingRange True the procedure is given the row's Make; the distinct
                ' non-null Range values it returns become the candidate list.
                ResultsRetrieveRangeProvidingMakeFromSegmentTableSP = WorkingModule.ExecuteSPToDataTable(ExecutionError, "RetrieveRangeProvidingMakeFromSegmentTableSP",
                                                                                         "Make", SelectedDataGridViewRow.Cells("Make").Value,
                                                                                         "@SeekingRange", True)
                If ResultsRetrieveRangeProvidingMakeFromSegmentTableSP IsNot Nothing AndAlso
                    ResultsRetrieveRangeProvidingMakeFromSegmentTableSP.Rows.Count > 0 Then
                    ' True marks this as a Range edit. The ValueSelected lambda captures this
                    ' local and uses it to choose between the Range and Make flags.
                    Segment_UpdateFromChoosenFromPopUp = True
                    Dim RangeList As List(Of String) = ResultsRetrieveRangeProvidingMakeFromSegmentTableSP.
                                    AsEnumerable().
                                    Where(Function(r) Not r.IsNull("Range")).
                                    Select(Function(r) r("Range").ToString()).
                                    Distinct().
                                    ToList()

                    Dim RangeExisting = SegmentationDGV.Rows(e.RowIndex).Cells("Range").Value.ToString

                    'Collect these 3 varaibles to be Shared with Segmentation PopUp Form
                    makeValue = SegmentationDGV.Rows(e.RowIndex).Cells("Make").Value.ToString
                    modelValue = SegmentationDGV.Rows(e.RowIndex).Cells("Model").Value.ToString
                    rangeValue = RangeExisting


                    ' A new list on every click, so the list handed to an earlier popup is never
                    ' changed.
                    matchedValues = New List(Of SegmentPopupForm.RangeMatchOption)

                    Dim Score As Integer
                    ' Each candidate is scored against the row's current Range. For example, a
                    ' current "PANDA" and a candidate "PANDA 4X4" normalise so that one contains
                    ' the other, which scores 98.
                    For Each RangeValue_Provided As String In RangeList
                        Score = ScoreRangeMatch(RangeExisting, RangeValue_Provided)
                        matchedValues.Add(
                            New SegmentPopupForm.RangeMatchOption With {
                            .RangeValue = RangeValue_Provided,
                            .Score = Score
                            }
                            )
                    Next

                    ' Sort descending by score (best matches first)
                    matchedValues = matchedValues.OrderByDescending(Function(x) x.Score).ToList()

                    ValidDataExists = True
                End If
            Else
                'Search Make & Model & Range if "ISSUEINMAKE" = 1
                ' ------------------ Dropdown filling -----------------

                If Not SelectedDataGridViewRow.Cells("ISSUEINMAKE").Value Is DBNull.Value AndAlso
                        Not SelectedDataGridViewRow.Cells("ISSUEINMAKE").Value Is Nothing Then
                    'Minor Problem for Make

                    If CBool(SelectedDataGridViewRow.Cells("ISSUEINMAKE").Value) = True Then

                        'Retrieve SegmentationRecords based on Make only, but make sure Make is matching 100%
                        ResultsRetrieveRangeProvidingMakeFromSegmentTableSP = WorkingModule.ExecuteSPToDataTable(ExecutionError, "RetrieveRangeProvidingMakeFromSegmentTableSP",
                                                                                                 "Make", SelectedDataGridViewRow.Cells("Make").Value,
                                                                                                 "@SeekingRange", False)
                        If ResultsRetrieveRangeProvidingMakeFromSegmentTableSP IsNot Nothing AndAlso
                            ResultsRetrieveRangeProvidingMakeFromSegmentTableSP.Rows.Count > 0 Then
                            ' False marks this as a Make edit for the ValueSelected lambda.
                            Segment_UpdateFromChoosenFromPopUp = False
                            Dim MakeList As List(Of String) = ResultsRetrieveRangeProvidingMakeFromSegmentTableSP.
                                            AsEnumerable().
                                            Where(Function(r) Not r.IsNull("Make")).
                                            Select(Function(r) r("Make").ToString()).
                                            Distinct().
                                            ToList()

                            'This list should have 1 record , otherwise something is weird..
                            If MakeList.Count > 0 Then
                                Dim RangeExisting = SegmentationDGV.Rows(e.RowIndex).Cells("Range").Value.ToString

                                'Collect these 3 varaibles to be Shared with Segmentation PopUp Form
                                makeValue = SegmentationDGV.Rows(e.RowIndex).Cells("Make").Value.ToString
                                modelValue = SegmentationDGV.Rows(e.RowIndex).Cells("Model").Value.ToString
                                rangeValue = RangeExisting


                                matchedValues = New List(Of SegmentPopupForm.RangeMatchOption)

                                Dim Score As Integer
                                ' Every Make candidate is stored with a score of 100, so after
                                ' sorting they stay in the procedure's order.
                                For Each MakeValueProvided As String In MakeList
                                    Score = ScoreRangeMatch(RangeExisting, MakeValueProvided)
                                    matchedValues.Add(
                                    New SegmentPopupForm.RangeMatchOption With {
                                    .RangeValue = MakeValueProvided,
                                    .Score = 100
                                    }
                                    )
                                Next

                                ' Sort descending by score (best matches first)
                                matchedValues = matchedValues.OrderByDescending(Function(x) x.Score).ToList()

                                ValidDataExists = True
                            End If
                        End If

                    End If

                End If
            End If

            ' Show the form only when valid data is distinguished
            If ValidDataExists = True Then
                ' Apply the event handler for Value_Selected Event to do the following.
                ' 1. Initiate Color, Change Text, capture old value
                '    https://stackoverflow.com/questions/1015613/disabling-specific-control-events-in-c-sharp
                '    https://stackoverflow.com/questions/8871947/temporarily-suppress-event-handler-of-wpf-window
                ' 2. Change Values and Apply the corect text change, apply the check Boxs status.

                Dim boundRowLocal As DataRow = DirectCast(SegmentationDGV.Rows(e.RowIndex).DataBoundItem, DataRowView).Row
                ' The bound data row and the column index are captured at click time. The handler
                ' looks the grid row up again when a value is chosen, so sorting the grid while the
                ' popup is open does not change which record is written; a row hidden by the
                ' filter is left untouched.
                Dim columnIndexLocal = e.ColumnIndex

                Dim cellRectAtShowTime As Rectangle = SegmentationDGV.GetCellDisplayRectangle(e.ColumnIndex, e.RowIndex, True)


                ' The popup gets the ranked candidates together with the row's current Make, Model
                ' and Range.
                SegmentPopUpFormObject = New SegmentPopupForm(matchedValues, makeValue, modelValue, rangeValue)
                SegmentPopUpFormObject.StartPosition = FormStartPosition.Manual
                SegmentPopUpFormObject.Location = New Point(screenPoint.X + 5, screenPoint.Y)
                SegmentPopUpFormObject.BackColor = Color.LightGray

                ' Runs when the user picks a value. It finds the row again by its DataRow,
                ' compares old and new text, writes the value and sets the tracking cells that
                ' ButtonUpdate_Click reads later.
                AddHandler SegmentPopUpFormObject.ValueSelected,
                    Sub(selectedValue As String)
                        Dim rowIndexLocal As Integer = FindGridRowIndex(boundRowLocal)
                        ' Returns -1 when the row is no longer among the grid's rows, for example
                        ' after a reload; the choice is then dropped.
                        If rowIndexLocal < 0 Then Exit Sub
                        Dim cellLocal As DataGridViewCell = SegmentationDGV.Rows(rowIndexLocal).Cells(columnIndexLocal)
                        ' 2. Read previous text (with null/whitespace handling)
                        Dim oldText As String = If(cellLocal.Value Is Nothing, "", cellLocal.Value.ToString().Trim())
                        Dim newText As String = If(selectedValue Is Nothing, "", selectedValue.Trim())

                        ' If values are the same, do nothing (avoid marking as changed/cyan)
                        If String.Equals(oldText, newText, StringComparison.OrdinalIgnoreCase) Then
                            UpdateStatusLabel(2,
                                    "⚠Η παλία με την νέα τιμή είναι ίδιες, δεν μπορεί να γίνει μεταβολή των στοιχείων.",
                                    Color.Coral)
                            Beep()
                            Exit Sub
                        End If

                        ' 3. Apply new value (assign NEW value, not oldText)
                        cellLocal.Value = selectedValue

                        ' 4. Style adjustments
                        If Segment_UpdateFromChoosenFromPopUp = False Then
                            ' Clearing ISSUEINMAKE unlocks Range edits for this row and lets
                            ' ButtonUpdate_Click accept it.
                            SegmentationDGV.Rows(rowIndexLocal).Cells("ISSUEINMAKE").Value = 0
                            SegmentationDGV.Rows(rowIndexLocal).Cells("FIXEDMAKE").Value = 1
                            ' OldMake and OldRange keep the text that was shown just before this
                            ' edit; ButtonUpdate_Click writes it to Allrev as the previous value.
                            SegmentationDGV.Rows(rowIndexLocal).Cells("OldMake").Value = oldText.Trim
                        Else
                            SegmentationDGV.Rows(rowIndexLocal).Cells("FIXEDRANGE").Value = 1
                            SegmentationDGV.Rows(rowIndexLocal).Cells("OldRange").Value = oldText.Trim
                        End If

                        ' CellFormatting also paints the whole row yellow and bold once either
                        ' fixed flag is 1.
                        cellLocal.Style.BackColor = Color.Yellow
                        cellLocal.Style.ForeColor = Color.Black
                        cellLocal.Style.Font = New Font(SegmentationDGV.Font, FontStyle.Bold)

                        ' 5. Refresh UI
                        SegmentationDGV.EndEdit()
                        SegmentationDGV.Refresh()

                    End Sub

                ' Non-modal, so the grid stays usable while the popup is open.
                SegmentPopUpFormObject.Show()
            End If
        Else
            ' Reached for clicks on any column other than Make or Range.
            UpdateStatusLabel(2, "⚠Δεν Επιτρέπονται μεταβολές σε αυτήν την κολώνα παρά μόνο στις Make και Range", Color.Coral)
            Beep()
        End If
    End Sub

    ''' <summary>
    ''' Looks up the row's ID in Allrev through a stored procedure and returns a tuple of the page
    ''' address and a file name of the form webCode-countryFactory-carCode. Both are empty when the
    ''' ID is null, no row is found or any step throws.
    ''' </summary>
    Private Function CreateURLFromCellClickForSegment(ByVal InputDataGridViewRow As DataGridViewRow) As Tuple(Of String, String)
        'Retrieve Data from Selected Row (Cell ID)
        'Return Data (Web URL & Filename to save
        Dim CreateReturnTuple As Tuple(Of String, String) = New Tuple(Of String, String)("", "")
        Dim webCode As String
        Dim countryFactory As String
        Dim carCode As String

        Dim IDPassed As Integer
        Dim AllRevWebPath As String = String.Empty
        Dim FileNameSavedHtml As String = String.Empty

        Try
            'Only create URL if there is ID
            If InputDataGridViewRow.Cells("ID").Value IsNot DBNull.Value AndAlso
                    InputDataGridViewRow.Cells("ID").Value IsNot Nothing Then

                'Take ID out 
                IDPassed = CInt(InputDataGridViewRow.Cells("ID").Value.ToString)

                'Pull Info from ALLRev , based on this ID
                Dim GetCarCodeDT As DataTable = WorkingModule.ExecuteSPToDataTable(ExecutionError, "GetCarInformationFromAllRevUsingIDSP",
                         "ID", IDPassed)
                If Not GetCarCodeDT Is Nothing Then
                    If GetCarCodeDT.Rows.Count > 0 Then
                        webCode = GetCarCodeDT.Rows(0).Item("WebCode").ToString
                        ' The round trip through an integer drops leading zeros; for example "007"
                        ' becomes "7". Non-numeric text throws and empties both results.
                        countryFactory = CStr(CInt(GetCarCodeDT.Rows(0).Item("COUNTRYFACTORY").ToString))
                        carCode = GetCarCodeDT.Rows(0).Item("CODE").ToString

                        ' The query string carries three parameters taken from the first returned
                        ' row.
                        AllRevWebPath = WorkingModule.SettingsObject.WebAddress.ToString.Trim & "?Coox=" & webCode & "&COER=" & countryFactory & "&Coty=" & carCode
                        FileNameSavedHtml = (webCode.ToString & "-" & countryFactory.ToString & "-" & carCode.ToString)

                    End If
                End If
            End If

        Catch ex As Exception
            AllRevWebPath = String.Empty
            FileNameSavedHtml = String.Empty
            UpdateStatusLabel(2, "⚠Αδυναμία δημιουργίας URL " & ex.Message, Color.IndianRed)
        End Try
        ' GetDataFromWeb skips navigation when the address is empty, so a failed lookup leaves the
        ' web view unchanged.
        Return New Tuple(Of String, String)(AllRevWebPath, FileNameSavedHtml)
    End Function

    Private Sub CheckBoxFilterSegmentation_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxFilterSegmentation.CheckedChanged
        ' Provide visual feedback
        Cursor = Cursors.WaitCursor

        ' The filter uses DataColumn expression syntax on the bound DataTable, and the status
        ' shows the binding source's row count after filtering.
        If CheckBoxFilterSegmentation.Checked = True Then
            'Filter mode is active: display only rows where [ShouldBeFixed] = 1.

            ReportingDGVBindingSource.Filter = "[ShouldBeFixed] = 1"
            UpdateStatusLabel(1, "Εφαρμογή φίλτρου , εμφανίζονται : " & ReportingDGVBindingSource.Count.ToString & " εγγραφές.", Color.LightGreen)
        Else
            ' Normal mode: show ALL rows from ReportingDGVDT (remove filter).

            ReportingDGVBindingSource.RemoveFilter()
            UpdateStatusLabel(1, "Αναίρεση φίλτρου , εμφανίζονται : " & ReportingDGVBindingSource.Count.ToString & " εγγραφές.", Color.LightGreen)
        End If

        ' Reset cursor after UI updates
        Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Upper-cases the text, turns - _ / , . into spaces and collapses runs of whitespace. For
    ''' example, " Panda-4x4/Cross " becomes "PANDA 4X4 CROSS". Null or whitespace input gives "".
    ''' </summary>
    Private Function NormalizeForCompare(value As String) As String
        If String.IsNullOrWhiteSpace(value) Then Return ""
        ' Uppercase, trim, replace separators with a space
        Dim s = value.ToUpper().Trim()
        s = s.Replace("-", " ").Replace("_", " ").Replace("/", " ").Replace(",", " ").Replace(".", " ")
        ' Collapse multiple spaces into one
        s = Regex.Replace(s, "\s+", " ")
        Return s.Trim()
    End Function

    ''' <summary>
    ''' Scoring tiers: 100 for equal, 98 when one contains the other, 95 for a shared word, 85 for a
    ''' word of 3 or more characters inside another such word, and otherwise the Levenshtein
    ''' percentage.
    ''' </summary>
    Private Function ScoreRangeMatch(inputText As String, rangeValue As String) As Integer
        ' Assign a score 0–100 based on string overlap.

        Dim s As String = NormalizeForCompare(inputText)
        Dim p As String = NormalizeForCompare(rangeValue)

        ' Case 1: Exact match (after normalization) -> full score
        If s = p Then Return 100

        ' Case 2: One contains the other -> high score
        If s.Contains(p) OrElse p.Contains(s) Then Return 98

        ' Case 3: Compare word lists for partial matches
        Dim sWords As List(Of String) = s.Split(" "c).
            Where(Function(x) x.Trim() <> "").ToList()
        Dim pWords As List(Of String) = p.Split(" "c).
            Where(Function(x) x.Trim() <> "").ToList()

        ' Check for exactly equal words within the lists
        For Each sw In sWords
            For Each pw In pWords
                ' For example, "FIAT PANDA" against "PANDA CROSS" has no containment but shares
                ' "PANDA", so it scores 95.
                If sw = pw Then Return 95
            Next
        Next

        ' Check for partial (substring) matches between words
        For Each sw In sWords
            For Each pw In pWords
                ' Example: "PANDA" vs "PANDA1"
                If sw.Length >= 3 AndAlso pw.Length >= 3 AndAlso (sw.Contains(pw) OrElse pw.Contains(sw)) Then
                    Return 85   ' high score for partial word match
                End If
            Next
        Next

        ' Case 4: No obvious match -> use Levenshtein distance-based percentage
        Return SimilarityPercent(s, p)
    End Function

    ''' <summary>
    ''' Only upper-cases and trims, without NormalizeForCompare. The score is 100 only when the
    ''' input contains the candidate, and otherwise the Levenshtein percentage. Ties keep the
    ''' earlier candidate, and an empty list returns ("", 0).
    ''' </summary>
    Private Function FindBestRangeMatch(inputText As String, ranges As List(Of String)) As Tuple(Of String, Integer)
        ' Attempts to find the best matching Range value from the given ranges.
        ' Returns a tuple (BestRangeName, Score 0–100)
        ' Prioritizes whole-string matches over partial matches.

        Dim bestMatch As String = ""
        Dim bestScore As Integer = 0
        Dim s As String = inputText.ToUpper().Trim()

        For Each rangeValue In ranges
            Dim p As String = rangeValue.ToUpper().Trim()

            ' --- Measure match score ---
            ' Case 1: Exact match or full contained string
            If s.Contains(p) Then
                Dim score1 As Integer = 100
                If score1 > bestScore Then
                    bestScore = score1
                    bestMatch = rangeValue
                End If
                Continue For
            End If

            ' Case 2: Levenshtein similarity
            Dim score2 As Integer = SimilarityPercent(s, p)
            If score2 > bestScore Then
                bestScore = score2
                bestMatch = rangeValue
            End If
        Next

        Return Tuple.Create(bestMatch, bestScore)
    End Function

    ''' <summary>
    ''' Gives 100 when both strings are empty. Otherwise it is (1 − distance / longer length) × 100,
    ''' rounded by CInt to the nearest integer with ties going to even; for example, a distance of 1
    ''' over 8 characters gives 87.5, which rounds to 88.
    ''' </summary>
    Private Function SimilarityPercent(s1 As String, s2 As String) As Integer
        ' Returns a rough similarity metric (0–100) using Levenshtein distance
        Dim level As Integer = LevenshteinDistance(s1, s2)
        Dim maxLen As Integer = Math.Max(s1.Length, s2.Length)
        If maxLen = 0 Then Return 100
        Return CInt((1 - (CDbl(level) / maxLen)) * 100)
    End Function

    ''' <summary>
    ''' Uses a dynamic-programming table. Characters are compared exactly and case-sensitively, so
    ''' callers upper-case the strings first; for example, "KITTEN" and "SITTING" give 3.
    ''' </summary>
    Private Function LevenshteinDistance(source As String, target As String) As Integer
        ' Classic Levenshtein edit distance algorithm (returns difference between 2 strings)
        If String.IsNullOrEmpty(source) Then
            Return If(String.IsNullOrEmpty(target), 0, target.Length)
        End If
        If String.IsNullOrEmpty(target) Then
            Return source.Length
        End If

        Dim sLen = source.Length
        Dim tLen = target.Length
        ' VB array bounds are inclusive, so the table is (sLen+1) × (tLen+1), with row 0 and
        ' column 0 holding the distances from the empty string.
        Dim d(sLen, tLen) As Integer

        For i As Integer = 0 To sLen
            d(i, 0) = i
        Next
        For j As Integer = 0 To tLen
            d(0, j) = j
        Next

        For i As Integer = 1 To sLen
            For j As Integer = 1 To tLen
                Dim cost As Integer = If(source(i - 1) = target(j - 1), 0, 1)
                ' Each cell takes the cheapest of a deletion, an insertion, or a substitution that
                ' costs 0 when the characters match.
                d(i, j) = Math.Min(
                    Math.Min(d(i - 1, j) + 1, d(i, j - 1) + 1),
                    d(i - 1, j - 1) + cost)
            Next
        Next

        Return d(sLen, tLen)
    End Function

    Private Sub SegmentationDGV_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles SegmentationDGV.CellValueChanged
        ' Any cell change re-scans all rows, so the update button follows the current fixed flags.
        CheckIfButtonShouldBeEnabled()
    End Sub

    ''' <summary>
    ''' Enables ButtonUpdate as soon as one row has FIXEDMAKE or FIXEDRANGE equal to 1; null values
    ''' count as 0. The rest of the button's appearance follows that result.
    ''' </summary>
    Private Sub CheckIfButtonShouldBeEnabled()
        Dim btnEnabled As Boolean = False

        ' Loop through rows to see if any qualifies
        For Each dgvRow As DataGridViewRow In SegmentationDGV.Rows
            If dgvRow.IsNewRow Then Continue For

            ' Convert.ToInt32 turns a Boolean True into 1, so Boolean and numeric flag values both
            ' qualify.
            Dim FixedMake As Integer = If(Not IsDBNull(dgvRow.Cells("FIXEDMAKE").Value) AndAlso dgvRow.Cells("FIXEDMAKE").Value IsNot Nothing, Convert.ToInt32(dgvRow.Cells("FIXEDMAKE").Value), 0)
            Dim FixedRange As Integer = If(Not IsDBNull(dgvRow.Cells("FIXEDRANGE").Value) AndAlso dgvRow.Cells("FIXEDRANGE").Value IsNot Nothing, Convert.ToInt32(dgvRow.Cells("FIXEDRANGE").Value), 0)

            If FixedMake = 1 OrElse FixedRange = 1 Then
                btnEnabled = True
                Exit For
            End If

        Next

        ButtonUpdate.Enabled = btnEnabled
        ' Style button
        If btnEnabled Then
            With ButtonUpdate
                .Enabled = True
                .FlatStyle = FlatStyle.Flat
                .FlatAppearance.BorderSize = 2
                .FlatAppearance.BorderColor = Color.Green
                .BackColor = Color.White
            End With
        Else
            With ButtonUpdate
                .Enabled = False
                .FlatStyle = FlatStyle.Flat
                .FlatAppearance.BorderSize = 2
                .FlatAppearance.BorderColor = Color.IndianRed
                .BackColor = Color.Black
            End With
        End If
    End Sub

    ''' <summary>
    ''' Runs for every cell that is painted and overrides the row colours set in
    ''' DataBindingComplete. Rows with a fixed Make or Range turn yellow and bold; the Make cell
    ''' then turns red and bold when ISSUEINMAKE is still set, because that step runs second.
    ''' </summary>
    Private Sub SegmentationDGV_CellFormatting(sender As Object, e As DataGridViewCellFormattingEventArgs) Handles SegmentationDGV.CellFormatting
        ' Safety checks
        If e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Exit Sub

        Dim row As DataGridViewRow = SegmentationDGV.Rows(e.RowIndex)

        ' --- Read flags safely ---
        Dim isFixedMake As Boolean = SafeBool(row.Cells("FIXEDMAKE").Value)
        Dim isFixedRange As Boolean = SafeBool(row.Cells("FIXEDRANGE").Value)

        ' Created here because the grid's Font is known at runtime; it is reused for every cell
        ' afterwards.
        If boldGridFont Is Nothing Then boldGridFont = New Font(SegmentationDGV.Font, FontStyle.Bold)

        ' --- 1. Highlight fixed cells (Make or Range) ---
        If isFixedMake OrElse isFixedRange Then
            e.CellStyle.BackColor = Color.Yellow
            e.CellStyle.ForeColor = Color.Black
            e.CellStyle.Font = boldGridFont
        End If

        ' --- 2. Highlight Make column if ISSUEINMAKE = 1 ---
        If SafeBool(row.Cells("ISSUEINMAKE").Value) AndAlso
           SegmentationDGV.Columns(e.ColumnIndex).Name = "Make" Then
            e.CellStyle.ForeColor = Color.Red
            e.CellStyle.Font = boldGridFont
        End If
    End Sub

    ''' <summary>
    ''' Nothing and DBNull give False and a Boolean is returned as is. A numeric value is True only
    ''' when it equals 1, so 2 gives False; any other text is True only when it trims to "1".
    ''' </summary>
    Private Function SafeBool(value As Object) As Boolean
        If value Is Nothing OrElse value Is DBNull.Value Then Return False

        ' If it's already a Boolean, just return it
        If TypeOf value Is Boolean Then Return CBool(value)

        ' If it's numeric (1/0), convert
        If IsNumeric(value) Then Return Convert.ToInt32(value) = 1

        ' If it's text like "1"
        Return value.ToString().Trim() = "1"
    End Function

    ''' <summary>
    ''' Matches rows by DataRow reference, so the right row is found after sorting. It returns -1
    ''' when the row is hidden by the filter or no longer bound.
    ''' </summary>
    Private Function FindGridRowIndex(boundRow As DataRow) As Integer
        For Each dgvRow As DataGridViewRow In SegmentationDGV.Rows
            Dim rowView As DataRowView = TryCast(dgvRow.DataBoundItem, DataRowView)
            If rowView IsNot Nothing AndAlso rowView.Row Is boundRow Then Return dgvRow.Index
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Sends the grid corrections to the database over one connection and one transaction. A row
    ''' qualifies when ShouldBeFixed is set, ISSUEINMAKE is clear, FIXEDMAKE or FIXEDRANGE is set,
    ''' its ID is non-zero and its Make and Range are not blank. An error in any row rolls back
    ''' every row, including earlier ones.
    ''' </summary>
    Private Sub ButtonUpdate_Click(sender As Object, e As EventArgs) Handles ButtonUpdate.Click
        Dim affectedRows As Integer = 0
        Dim executionSuccess As Boolean = True

        Using connection As New SqlConnection(My.Settings.VehicleStatsConnectionString)
            connection.Open()

            ' Begin a transaction so you can rollback if anything fails
            Using transaction As SqlTransaction = connection.BeginTransaction()
                Try
                    For Each row As DataGridViewRow In SegmentationDGV.Rows
                        If executionSuccess = True Then
                            ' Skip rows that are new or don't qualify
                            If row.IsNewRow Then Continue For

                            ' --------------------------
                            ' Condition 1: ShouldBeFixed = True
                            ' --------------------------
                            Dim shouldBeFixed As Boolean =
                                (row.Cells("ShouldBeFixed").Value IsNot Nothing AndAlso
                                 Not IsDBNull(row.Cells("ShouldBeFixed").Value) AndAlso
                                 CBool(row.Cells("ShouldBeFixed").Value))

                            ' The conditions are checked in order, and the first one that fails
                            ' skips the row.
                            If Not shouldBeFixed Then Continue For

                            ' --------------------------
                            ' Condition 2: ISSUEINMAKE = False
                            ' --------------------------
                            Dim issueInMake As Boolean =
                                    (row.Cells("ISSUEINMAKE").Value IsNot Nothing AndAlso
                                     Not IsDBNull(row.Cells("ISSUEINMAKE").Value) AndAlso
                                     CBool(row.Cells("ISSUEINMAKE").Value))
                            ' Rows whose Make has not been fixed yet are never written.
                            If issueInMake Then Continue For

                            ' --------------------------
                            ' Condition 3: FIXEDMAKE or FIXEDRANGE = True (depending on update type)
                            ' --------------------------
                            Dim fixedMake As Boolean =
                                    (row.Cells("FIXEDMAKE").Value IsNot Nothing AndAlso
                                     Not IsDBNull(row.Cells("FIXEDMAKE").Value) AndAlso
                                     CBool(row.Cells("FIXEDMAKE").Value))

                            Dim fixedRange As Boolean =
                                    (row.Cells("FIXEDRANGE").Value IsNot Nothing AndAlso
                                     Not IsDBNull(row.Cells("FIXEDRANGE").Value) AndAlso
                                     CBool(row.Cells("FIXEDRANGE").Value))

                            ' Must qualify for at least one of the two updates
                            If Not (fixedMake OrElse fixedRange) Then Continue For

                            ' --------------------------
                            ' Extract values
                            ' --------------------------
                            Dim id As Integer = If(row.Cells("ID").Value IsNot Nothing AndAlso Not IsDBNull(row.Cells("ID").Value),
                                           Convert.ToInt32(row.Cells("ID").Value), 0)
                            ' An ID of 0 or null cannot be matched in Allrev, so the row is
                            ' skipped.
                            If id = 0 Then Continue For  ' Skip if no valid record ID

                            Dim OldMake As String =
                                If(row.Cells("OldMake").Value IsNot Nothing AndAlso Not IsDBNull(row.Cells("OldMake").Value),
                                    row.Cells("OldMake").Value.ToString().Trim(), "")

                            Dim OldRange As String =
                                If(row.Cells("OldRange").Value IsNot Nothing AndAlso Not IsDBNull(row.Cells("OldRange").Value),
                                    row.Cells("OldRange").Value.ToString().Trim(), "")

                            Dim newMake As String =
                                    If(row.Cells("MAKE").Value IsNot Nothing AndAlso Not IsDBNull(row.Cells("MAKE").Value),
                                       row.Cells("MAKE").Value.ToString().Trim(), "")

                            Dim newModel As String =
                                    If(row.Cells("MODEL").Value IsNot Nothing AndAlso Not IsDBNull(row.Cells("MODEL").Value),
                                       row.Cells("MODEL").Value.ToString().Trim(), "")

                            Dim newRange As String =
                                    If(row.Cells("RANGE").Value IsNot Nothing AndAlso Not IsDBNull(row.Cells("RANGE").Value),
                                       row.Cells("RANGE").Value.ToString().Trim(), "")

                            ' ---------- Check Allrev Table for Updates (Current Record) -------

                            Dim SegmentMakeToUpdate As String = newMake
                            Dim SegmentModelToUpdate As String = newModel
                            Dim SegmentRangeToUpdate As String = newRange

                            ' A blank Make or Range skips the row entirely, including the DailyTax
                            ' update.
                            If String.IsNullOrWhiteSpace(SegmentMakeToUpdate) OrElse String.IsNullOrWhiteSpace(SegmentRangeToUpdate) Then Continue For

                            ' This comparison is exact and case-sensitive. A blank OldMake against
                            ' a non-blank new Make counts as a change, so the Allrev update then
                            ' runs.
                            If OldMake <> SegmentMakeToUpdate OrElse
                           OldRange <> SegmentRangeToUpdate Then

                                ' ---------- Update AllRev Information becuase there is an Update ---------- 

                                Dim AllRevUpdateQuery As String = "UPDATE [dbo].[Allrev] " &
                                        "SET PreviousMake = @PreviousMake, " &
                                        "    PreviousRange = @PreviousRange, " &
                                        "    DateUpdateMakeModelRange = @DateUpdateMakeModelRange, " &
                                        "    UserUpdateMakeModelRange = @UserUpdateMakeModelRange, " &
                                        "    MAKE = @MAKE, " &
                                        "    RANGE = @RANGE " &
                                        "WHERE ID = @ID"

                                ' Blank previous or new values are written as NULL. The change
                                ' date is the local time, and the user column holds the machine
                                ' name cut to the length stored under LoggingMachineName.
                                Using command As New SqlCommand(AllRevUpdateQuery, connection, transaction)
                                    command.Parameters.Add("@PreviousMake", SqlDbType.NVarChar).Value = If(Not String.IsNullOrWhiteSpace(OldMake), OldMake, DBNull.Value)
                                    command.Parameters.Add("@PreviousRange", SqlDbType.NVarChar).Value = If(Not String.IsNullOrWhiteSpace(OldRange), OldRange, DBNull.Value)
                                    command.Parameters.Add("@DateUpdateMakeModelRange", SqlDbType.DateTime).Value = Date.Now
                                    command.Parameters.Add("@UserUpdateMakeModelRange", SqlDbType.NVarChar).Value = Mid(Environment.MachineName.Trim, 1, WorkingModule.LoggingCommandsAndActionsDictionary.Item("LoggingMachineName"))
                                    command.Parameters.Add("@MAKE", SqlDbType.NVarChar).Value = If(Not String.IsNullOrWhiteSpace(SegmentMakeToUpdate), SegmentMakeToUpdate, DBNull.Value)
                                    command.Parameters.Add("@RANGE", SqlDbType.NVarChar).Value = If(Not String.IsNullOrWhiteSpace(SegmentRangeToUpdate), SegmentRangeToUpdate, DBNull.Value)
                                    command.Parameters.Add("@ID", SqlDbType.Int).Value = id
                                    command.ExecuteNonQuery()
                                End Using

                                ' The status shows each written row as ID | MAKE old -> new |
                                ' RANGE old -> new.
                                UpdateStatusLabel(2, "✔ Αλλαγή εγγραφής ID = " & id & " | " &
                                                  "MAKE: " & OldMake & " -> " & SegmentMakeToUpdate & " | " &
                                                  "RANGE: " & OldRange & " -> " & SegmentRangeToUpdate, Color.LightGreen)

                                ' One log entry is written for each changed Allrev row, with the
                                ' same old and new values.
                                WorkingModule.LoggingRepositoryObject.LogMessage(Date.Now, WorkingModule.LoggingReferenceCode.ChangeMakeRangeFromAllSegment.ToString,
                                      "Αλλαγή στον πίνακα AllRev (από Segment Form)" &
                                      " για ID = " & id & ", " &
                                      "MAKE: " & OldMake & " -> " & SegmentMakeToUpdate & ", " &
                                      "RANGE: " & OldRange & " -> " & SegmentRangeToUpdate & " " &
                                      "στις " & Date.Now.ToString & " από το μηχάνημα " & Mid(Environment.MachineName.Trim, 1, WorkingModule.LoggingCommandsAndActionsDictionary.Item("LoggingMachineName")))

                            End If

                            ' Update DailyTax from Allrev , making same changes
                            Dim CarInfoToUpdate As New VehicleInfoFromTaxToAllRevClass
                            ' Carries the row's new Make, Model and Range to the DailyTax update.
                            CarInfoToUpdate.Make = SegmentMakeToUpdate
                            CarInfoToUpdate.Model = SegmentModelToUpdate
                            CarInfoToUpdate.Range = SegmentRangeToUpdate

                            Dim VehicleSearchFromBasicInfo As New VehicleInfoFromTaxToAllRevClass

                            'Update DailyTax from AllRev (updated information) Via SP
                            Dim UpdatedFromAllRevCode As Integer = VehicleSearchFromBasicInfo.ChangesFromAllRevImportedToDailyTax()

                            ' Runs for every row that passed the checks above, whether or not the
                            ' Allrev UPDATE ran, within this connection's transaction.
                            affectedRows += WorkingModule.UpdateDailyTaxMakeModelRangeByIDFromAllRevSP(My.Settings.VehicleStatsConnectionString, CarInfoToUpdate, id, UpdatedFromAllRevCode, transaction)

                        End If
                    Next

                    ' Commit all successful updates
                    transaction.Commit()
                Catch ex As Exception
                    ' Rollback if anything fails
                    transaction.Rollback()
                    executionSuccess = False
                    UpdateStatusLabel(2, "⚠Αδυναμία εκτέλεσης ενημέρωσης αλλαγών λόγω λαθών." & ex.Message, Color.IndianRed)
                End Try
            End Using
        End Using


    End Sub

    ''' <summary>
    ''' Async Sub: CellClick does not wait for it, so the page may still be loading when the click
    ''' handler has already returned; exceptions are caught here and shown on the second status
    ''' label.
    ''' </summary>
    Private Async Sub GetDataFromWeb(InputPath As String, FileNameOfSavedHtml As String)
        Try
            ' Navigate to the given URL
            If Not String.IsNullOrWhiteSpace(InputPath) Then
                ' The WebView2 core must be initialised before Source is set; an empty address
                ' skips both steps.
                Await WebViewSegmentation.EnsureCoreWebView2Async()
                WebViewSegmentation.Source = New Uri(InputPath)

            End If

        Catch ex As Exception
            UpdateStatusLabel(2, "⚠Αδυναμία λήψης στοιχείων από την σελίδα '" & InputPath & "'" & ex.Message, Color.IndianRed)
        End Try

    End Sub
End Class
