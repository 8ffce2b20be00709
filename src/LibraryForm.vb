' Shows the Allrev table in a grid, lets the user narrow it with a chain of combo boxes (reporting
' type, then make, model and range), and lets the filtered rows' MAKE, MODEL and RANGE values be
' edited and written back. Form load reads the whole table into dtAll, and ApplyFilter puts a
' RowFilter on its default view and keeps it in CurrentFilter. ButtonLock toggles edit mode.
' Entering copies the visible rows into EditTable along with snapshot columns; leaving saves the
' changed rows inside one transaction, reloads dtAll and reapplies CurrentFilter. Administrators
' also get a month picker that replaces the grid's contents with a stored procedure's result for
' that month, and _SuspendHandlers is shared by the combo handlers so that rebinding done in code
' does not cascade into further queries.
Imports System.Data.SqlClient
Imports System.Globalization

Public Class LibraryForm
    Private ErrorLog As String
    ''' <summary>
    ''' Set to True while combo boxes are rebound in code. Each combo handler returns early while it
    ''' is set, so DataSource and SelectedIndex changes made here do not start queries for the next
    ''' combo.
    ''' </summary>
    Private _SuspendHandlers As Boolean
    Private monthPanel As Panel
    Private cboMonth As ComboBox
    Private nudYear As NumericUpDown
    Private drop As ToolStripDropDown
    Private host As ToolStripControlHost
    ''' <summary>
    ''' RowFilter expression last built by ApplyFilter; an empty string shows every row. It is kept
    ''' so ReloadMainTableAndReapplyFilter can restore the same subset after saving.
    ''' </summary>
    Private CurrentFilter As String = ""
    ''' <summary>
    ''' Detached copy of the rows that were visible when edit mode began, plus the EditOriginal
    ''' snapshot columns. It is Nothing outside edit mode.
    ''' </summary>
    Private EditTable As DataTable = Nothing
    Private IsEditingFilteredRows As Boolean = False
    ''' <summary>
    ''' Key sent to the month stored procedure, built by UpdateToolstripTextAndKey as an upper-case
    ''' three-letter invariant month abbreviation followed by a two-digit year.
    ''' </summary>
    Private SelectedMonthKey As String = ""
    Private AllRevWithDailyTaxBS As New BindingSource
    ''' <summary>
    ''' The Greek culture supplies the month names the user sees, while the invariant culture builds
    ''' the procedure key, so the key does not depend on the machine's culture.
    ''' </summary>
    Private ReadOnly gr As New CultureInfo("el-GR")
    Private ReadOnly en As CultureInfo = CultureInfo.InvariantCulture
    ''' <summary>
    ''' Whole Allrev table as loaded by LoadADVAllRev. It becomes Nothing if a reload fails, and
    ''' ApplyFilter then does nothing.
    ''' </summary>
    Private dtAll As New DataTable
    ''' <summary>
    ''' Flipped on every ButtonLock click; True means the grid is meant to show EditTable.
    ''' </summary>
    Private EditModeVariable As Boolean = False
    ''' <summary>
    ''' Startup order matters. _SuspendHandlers is raised before binding and
    ''' LoadComboBoxesForFiltering lowers it again at its end. BuildMonthPicker must run before
    ''' UpdateToolstripTextAndKey, because the latter reads cboMonth and nudYear.
    ''' </summary>
    Private Sub LibraryForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim ver As Version = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version
        Me.Text = "Φόρμα AllRev Πίνακα : " & ver.Major & "." & ver.Minor & "." & ver.Build & "." & ver.Revision

        ' Places the splitter just under the info label, so the top pane fits it with five pixels
        ' to spare.
        SplitContainer1.SplitterDistance = Labelinfo.Bottom + 5
        UpdateStatusLabel(1, "Παρακαλώ περιμένετε...", Color.Azure)
        ' DoEvents lets the waiting message paint before the blocking table load below.
        Application.DoEvents()

        Labelinfo.Text = "Για λόγους ασφάλειας τα πεδία (Make,Model,Range) δέχονται μόνο λατινικούς χαρακτήρες. Συνιστάται η χρήση κεφαλαίων."
        _SuspendHandlers = True
        MainDataGridView.DataSource = Nothing
        UpdateStatusLabel(2, "", Color.Transparent)
        dtAll = LoadADVAllRev()
        ' Editing stays unavailable until ApplyFilter has bound the grid to a filtered view.
        ButtonLock.Enabled = False

        LoadComboBoxesForFiltering()
        ' LoadADVAllRev returns Nothing on failure. An empty table is treated the same way, and
        ' the grid is left unbound with a warning.
        If dtAll IsNot Nothing AndAlso dtAll.Rows.Count > 0 Then
            MainDataGridView.DataSource = dtAll
            UpdateStatusLabel(2, "✔ Συνολικές εγγραφές από τον AllRev : " & dtAll.Rows.Count.ToString(), Color.LightGreen)
        Else
            MainDataGridView.DataSource = Nothing
            UpdateStatusLabel(2, "⚠ Αδυναμία λήψης στοιχείων από τον πίνακα Allrev Table !", Color.LightCoral)
        End If
        UpdateStatusLabel(1, "", Color.Transparent)
        Application.DoEvents()

        ' Only administrators get the month picker and its click handler; for other users cboMonth
        ' and nudYear stay Nothing.
        If WorkingModule.IsAdmin Then
            BuildMonthPicker()
            AddHandler tsddMonth.Click, AddressOf ShowMonthDropDown
            UpdateToolstripTextAndKey()
        End If

    End Sub
    ''' <summary>
    ''' Turns off wrapping and row auto-sizing so rows keep a fixed height, while columns are sized
    ''' to the content of every cell.
    ''' </summary>
    Private Sub ConfigureGridForSmoothScrolling()
        With MainDataGridView
            .SuspendLayout()
            .DefaultCellStyle.WrapMode = DataGridViewTriState.False
            .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.None
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
            .RowHeadersVisible = False
            .ResumeLayout()
        End With
    End Sub
    ''' <summary>
    ''' Doubles single quotes so a value can sit inside a single-quoted literal. It is used both in
    ''' SQL text and in DataView RowFilter expressions; for example, A'B becomes A''B.
    ''' Convert.ToString turns Nothing into an empty string, so an unselected combo yields ''.
    ''' </summary>
    Private Shared Function EscapeQuotes(value As Object) As String
        Return Convert.ToString(value).Replace("'", "''")
    End Function
    ''' <summary>
    ''' Fills the reporting-type combo from CarCodes rows with TenderRelated = 1, showing '(code)
    ''' raw name' while the value is the bare code. It then clears every selection and disables
    ''' make, model and range, so the user has to start the chain from the type.
    ''' </summary>
    Private Sub LoadComboBoxesForFiltering()
        _SuspendHandlers = True
        KodikosOximatosCMB.DropDownStyle = ComboBoxStyle.DropDownList
        KodikosOximatosCMB.DataSource = GetDataTableBySendingACommand("SELECT DISTINCT [Type for Reporting],'('+[Type for Reporting]+') '+[TypeRaw] AS TYPERAW  FROM [CarCodes] WHERE [TenderRelated]=1", ErrorLog)
        KodikosOximatosCMB.DisplayMember = "TYPERAW"
        KodikosOximatosCMB.ValueMember = "Type for Reporting"
        KodikosOximatosCMB.AutoSize = True

        KodikosOximatosCMB.SelectedIndex = -1
        KodikosOximatosCMB.SelectedIndex = -1
        makecmb.SelectedIndex = -1
        modelcmb.SelectedIndex = -1
        rangecmb.SelectedIndex = -1

        makecmb.Enabled = False
        modelcmb.Enabled = False
        rangecmb.Enabled = False

        _SuspendHandlers = False
    End Sub

    ''' <summary>
    ''' First link of the chain. A chosen type loads its distinct makes from Allrev and opens that
    ''' list, and model and range lose their data so they cannot keep values from an earlier type.
    ''' Clearing the type only disables the lower combos; their lists and selections stay as they
    ''' were.
    ''' </summary>
    Private Sub KodikosOximatosCMB_SelectedIndexChanged(sender As Object, e As EventArgs) Handles KodikosOximatosCMB.SelectedIndexChanged
        If _SuspendHandlers Then Return

        UpdateStatusLabel(1, "", Color.Transparent)
        If KodikosOximatosCMB.SelectedIndex > -1 Then
            ' Suspending here stops the make, model and range handlers from firing while their
            ' sources and selections are reset.
            _SuspendHandlers = True
            ' Enabled follows the form's own state rather than being set to True.
            makecmb.Enabled = Me.Enabled
            makecmb.DropDownStyle = ComboBoxStyle.DropDownList
            makecmb.DataSource = GetDataTableBySendingACommand("SELECT DISTINCT MAKE FROM [Allrev] WHERE [TYPE FOR REPORTING]='" + EscapeQuotes(KodikosOximatosCMB.SelectedValue) + "' ORDER BY MAKE", ErrorLog)
            makecmb.DisplayMember = "MAKE"
            makecmb.ValueMember = "MAKE"
            makecmb.AutoSize = True
            makecmb.SelectedIndex = -1
            makecmb.Focus()
            makecmb.DroppedDown = True
            rangecmb.DataSource = Nothing
            modelcmb.DataSource = Nothing
            modelcmb.SelectedIndex = -1
            rangecmb.SelectedIndex = -1
            _SuspendHandlers = False
        Else
            makecmb.Enabled = False
            modelcmb.Enabled = False
            rangecmb.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Second link. A chosen make loads its models, filtered by make alone and not by the type,
    ''' then moves focus to the model list and opens it.
    ''' </summary>
    Private Sub makecmb_SelectedIndexChanged(sender As Object, e As EventArgs) Handles makecmb.SelectedIndexChanged
        If _SuspendHandlers Then Return
        If makecmb.SelectedIndex > -1 Then
            rangecmb.DataSource = Nothing
            modelcmb.DataSource = Nothing
            _SuspendHandlers = True
            modelcmb.Enabled = Me.Enabled
            modelcmb.DropDownStyle = ComboBoxStyle.DropDownList
            modelcmb.DataSource = GetDataTableBySendingACommand("SELECT DISTINCT MODEL FROM [Allrev] WHERE MAKE = '" & EscapeQuotes(makecmb.SelectedValue) & "' ORDER BY MODEL", ErrorLog)
            modelcmb.DisplayMember = "MODEL"
            modelcmb.ValueMember = "MODEL"
            modelcmb.AutoSize = True
            modelcmb.SelectedIndex = -1
            modelcmb.Focus()
            modelcmb.DroppedDown = True
            _SuspendHandlers = False
        Else
            modelcmb.Enabled = False
            rangecmb.Enabled = False
        End If
    End Sub
    ''' <summary>
    ''' Loads the range list whenever a make or a model is selected. The query matches rows whose
    ''' MAKE equals the selected make OR whose MODEL equals the selected model, so the list can
    ''' include ranges of other makes that share the model name. With no model selected,
    ''' SelectedValue is Nothing and the model test compares against an empty string. AlterFocus is
    ''' True only from a selection change, so typing in the model box refreshes the ranges without
    ''' moving focus.
    ''' </summary>
    Private Sub HandleModelChanged(AlterFocus As Boolean)
        If _SuspendHandlers Then Return
        If makecmb.SelectedIndex > -1 Or modelcmb.SelectedIndex > -1 Then
            rangecmb.Enabled = Me.Enabled
            rangecmb.DropDownStyle = ComboBoxStyle.DropDownList
            rangecmb.DataSource = GetDataTableBySendingACommand("SELECT DISTINCT RANGE FROM [Allrev] WHERE MAKE ='" + EscapeQuotes(makecmb.SelectedValue) + "' or MODEL ='" + EscapeQuotes(modelcmb.SelectedValue) + "' ORDER BY RANGE", ErrorLog)
            rangecmb.DisplayMember = "RANGE"
            rangecmb.ValueMember = "RANGE"
            rangecmb.AutoSize = True
            rangecmb.SelectedIndex = -1
            If AlterFocus Then
                rangecmb.Focus()
                rangecmb.DroppedDown = True
            End If
        Else
            rangecmb.Enabled = False
        End If
    End Sub

    Private Sub modelcmb_SelectedIndexChanged(sender As Object, e As EventArgs) Handles modelcmb.SelectedIndexChanged
        HandleModelChanged(True)
    End Sub

    Private Sub modelcmb_TextChanged(sender As Object, e As EventArgs) Handles modelcmb.TextChanged
        HandleModelChanged(False)
    End Sub
    ''' <summary>
    ''' Measures every cell once to size the columns, then switches to DisplayedCells so that later
    ''' automatic sizing only measures the rows on screen.
    ''' </summary>
    Private Sub AutoSizeColumnsOnceThenSmooth()
        With MainDataGridView
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
            .AutoResizeColumns()
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.DisplayedCells
        End With
    End Sub

    ''' <summary>
    ''' Builds the month-and-year chooser: a panel holding a Greek month list, a year spinner and OK
    ''' and Cancel buttons, hosted in a ToolStripDropDown.
    ''' </summary>
    Private Sub BuildMonthPicker()
        monthPanel = New Panel() With {.Width = 260, .Height = 90, .Padding = New Padding(8)}
        cboMonth = New ComboBox() With {.DropDownStyle = ComboBoxStyle.DropDownList, .Left = 8, .Top = 8, .Width = 160}
        ' MonthNames has thirteen entries, the last one empty, so only indexes 0 to 11 are added.
        ' A list index is the month number minus one.
        Dim MM As String() = gr.DateTimeFormat.MonthNames
        For i As Integer = 1 To 12
            cboMonth.Items.Add(MM(i - 1))
        Next
        ' Starts at the current month and year; nudYear accepts 1900 to 2100.
        cboMonth.SelectedIndex = DateTime.Now.Month - 1
        nudYear = New NumericUpDown() With {.Left = 176, .Top = 8, .Width = 70,
        .Minimum = 1900, .Maximum = 2100, .Value = DateTime.Now.Year}
        Dim btnOK As New Button() With {.Text = "OK", .Left = 8, .Top = 45, .Width = 60}
        Dim btnCancel As New Button() With {.Text = "Cancel", .Left = 76, .Top = 45, .Width = 70}
        AddHandler btnOK.Click, AddressOf MonthPickOk
        AddHandler btnCancel.Click, Sub() drop.Close()

        monthPanel.Controls.Add(cboMonth)
        monthPanel.Controls.Add(nudYear)
        monthPanel.Controls.Add(btnOK)
        monthPanel.Controls.Add(btnCancel)

        host = New ToolStripControlHost(monthPanel) With {.AutoSize = False, .Width = monthPanel.Width,
            .Height = monthPanel.Height}
        ' AutoClose is False so the dropdown stays open while the inner combo list or the up/down
        ' control has focus. It closes through the OK and Cancel paths, or with the form.
        drop = New ToolStripDropDown() With {.AutoClose = False}
        drop.Items.Add(host)
        ' The dropdown is not part of the form's control collection, so its closing and disposal
        ' are tied to the form's events here.
        AddHandler Me.FormClosed, Sub() drop.Close()
        AddHandler Me.Disposed, Sub() drop.Dispose()
    End Sub
    ''' <summary>
    ''' Shows the dropdown just below tsddMonth. Bounds is relative to its tool strip, so the point
    ''' is given in LibraryToolStrip's coordinates.
    ''' </summary>
    Private Sub ShowMonthDropDown(sender As Object, e As EventArgs)
        Dim r As Rectangle = tsddMonth.Bounds
        Dim p As New Point(r.Left, r.Bottom)
        drop.Show(LibraryToolStrip, p)
        cboMonth.Focus()
    End Sub
    ''' <summary>
    ''' Loads one month's data. It refreshes the key from the picker, runs the stored procedure with
    ''' it, and rebinds the grid through AllRevWithDailyTaxBS. The Finally block resets the wait
    ''' cursor on every exit path, but exceptions are not caught here and leave the handler.
    ''' </summary>
    Private Sub MonthPickOk(sender As Object, e As EventArgs)
        Try
            UpdateToolstripTextAndKey()
            If String.IsNullOrWhiteSpace(SelectedMonthKey) Then
                drop.Close()
                Exit Sub
            End If
            Cursor.Current = Cursors.WaitCursor
            Me.UseWaitCursor = True
            Application.DoEvents()

            StatusLabel.Text = "Παρακαλώ περιμένετε ... Γίνεται ανάκτηση δεδομένων."
            UpdateStatusLabel(1, StatusLabel.Text, Color.LightGreen)
            UpdateStatusLabel(2, "", Color.Transparent)
            Application.DoEvents()

            Dim ErrorText As String = ""
            ' ExecuteSPToDataTable returns Nothing on failure and fills ErrorText; in that case
            ' the grid keeps its current data.
            Dim dt As DataTable = ExecuteSPToDataTable(ErrorText, "GetAllRevDataAndAlsoDailyDataForSpecificMonthSP", "SelectedMonth", SelectedMonthKey)
            If dt Is Nothing Then
                MessageBox.Show("Αδυναμία λήψης στοιχείων λόγω λάθους : " & ErrorText)
                drop.Close()
                Exit Sub
            End If

            AllRevWithDailyTaxBS.DataSource = dt
            ' Unbinding first makes the grid build its columns again for the procedure's result
            ' set.
            MainDataGridView.DataSource = Nothing
            MainDataGridView.DataSource = AllRevWithDailyTaxBS

            ConfigureGridForSmoothScrolling()
            ColorOriginalColumns()
            ' Coloring runs after binding because it depends on the new column names.
            ColorMakeIfDifferent()

            UpdateStatusLabel(2, "Έχουν φορτωθεί " & MainDataGridView.Rows.Count.ToString & " εγγραφές για την επιλογή : " & SelectedMonthKey, Color.LightGreen)

            drop.Close()
            UpdateStatusLabel(1, "", Color.Transparent)

            Cursor.Current = Cursors.Default
        Finally
            UseWaitCursor = False
            Cursor.Current = Cursors.Default
        End Try
    End Sub
    ''' <summary>
    ''' Builds a date from the picker's month (index + 1) and year and shows it as the Greek month
    ''' name with the year. It also stores the key; for example, cboMonth index 2 gives 'MAR'
    ''' followed by the year's last two digits.
    ''' </summary>
    Private Sub UpdateToolstripTextAndKey()
        Dim MonthSelected As Integer = cboMonth.SelectedIndex + 1
        Dim YearSelected As Integer = Convert.ToInt32(nudYear.Value)
        Dim d As New DateTime(YearSelected, MonthSelected, 1)
        tsddMonth.Text = d.ToString("MMMM yyyy", gr)
        SelectedMonthKey = d.ToString("MMM", en).ToUpperInvariant & d.ToString("yy", en)
    End Sub

    ''' <summary>
    ''' Colors light coral, in both cells and header, every column whose name contains 'Original' in
    ''' any case. In edit mode this includes the EditOriginal snapshot columns.
    ''' EnableHeadersVisualStyles must be False, or header back colors are ignored.
    ''' </summary>
    Private Sub ColorOriginalColumns()
        If MainDataGridView.Columns Is Nothing OrElse MainDataGridView.Columns.Count = 0 Then Return
        MainDataGridView.SuspendLayout()
        MainDataGridView.EnableHeadersVisualStyles = False
        For Each col As DataGridViewColumn In MainDataGridView.Columns
            If col.Name.IndexOf("Original", StringComparison.OrdinalIgnoreCase) >= 0 Then
                col.DefaultCellStyle.BackColor = Color.LightCoral
                col.HeaderCell.Style.BackColor = Color.LightCoral
                col.HeaderCell.Style.ForeColor = Color.Black
            End If
        Next
        MainDataGridView.ResumeLayout()

    End Sub
    ''' <summary>
    ''' ID 1 writes the general status label and ID 2 the database status label; any other ID only
    ''' pumps messages. Every call ends in DoEvents, so the text paints before the caller's next
    ''' blocking step. When no color is given, the back color becomes the empty Color.
    ''' </summary>
    Private Sub UpdateStatusLabel(ID As SByte, InputText As String, Optional SelectedColor As Color = Nothing)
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
    ''' Reads the whole Allrev table, newest ID first. On any exception it returns Nothing and puts
    ''' the message on status label 2, so callers test for Nothing instead of catching.
    ''' </summary>
    Private Function LoadADVAllRev() As DataTable
        Dim dt As DataTable = Nothing
        Dim sql As String = "SELECT * FROM Allrev ORDER BY ID DESC"
        Try
            dt = New DataTable()
            Using conn As New SqlConnection(My.Settings.VehicleStatsConnectionString)
                Using cmd As New SqlCommand(sql, conn)
                    Using da As New SqlDataAdapter(cmd)
                        conn.Open()
                        da.Fill(dt)
                    End Using
                End Using
            End Using
        Catch ex As Exception
            dt = Nothing
            UpdateStatusLabel(2, "Αδυναμία λήψης στοιχείων από τον πίνακα Allrev Table : " & ex.Message, Color.LightCoral)
        End Try
        Return dt
    End Function

    Private Sub ExitToolTipButton_Click(sender As Object, e As EventArgs) Handles ExitToolTipButton.Click
        Me.Close()
    End Sub


    ''' <summary>
    ''' Turns a MAKE, MODEL or RANGE cell light yellow when its trimmed value differs, ignoring
    ''' case, from the matching Original column. For example, 'ABC ' against 'abc' stays uncolored,
    ''' while 'ABC' against 'XYZ' is highlighted. Nothing happens unless all three column pairs
    ''' exist.
    ''' </summary>
    Private Sub ColorMakeIfDifferent()
        If Not (MainDataGridView.Columns.Contains("MAKE") AndAlso MainDataGridView.Columns.Contains("OriginalMake")) Or Not (MainDataGridView.Columns.Contains("MODEL") AndAlso MainDataGridView.Columns.Contains("OriginalMODEL")) Or Not (MainDataGridView.Columns.Contains("RANGE") AndAlso MainDataGridView.Columns.Contains("OriginalRANGE")) Then Return
        MainDataGridView.SuspendLayout()
        For Each row As DataGridViewRow In MainDataGridView.Rows
            ' The new-row placeholder holds no data and is skipped.
            If row.IsNewRow Then Continue For

            If Not String.Equals(Convert.ToString(row.Cells("MAKE").Value).Trim, Convert.ToString(row.Cells("OriginalMake").Value).Trim, StringComparison.OrdinalIgnoreCase) Then
                row.Cells("MAKE").Style.BackColor = Color.LightYellow
                row.Cells("MAKE").Style.ForeColor = Color.Black
            End If

            If Not String.Equals(Convert.ToString(row.Cells("MODEL").Value).Trim, Convert.ToString(row.Cells("OriginalMODEL").Value).Trim, StringComparison.OrdinalIgnoreCase) Then
                row.Cells("MODEL").Style.BackColor = Color.LightYellow
                row.Cells("MODEL").Style.ForeColor = Color.Black
            End If

            If Not String.Equals(Convert.ToString(row.Cells("RANGE").Value).Trim, Convert.ToString(row.Cells("OriginalRANGE").Value).Trim, StringComparison.OrdinalIgnoreCase) Then
                row.Cells("RANGE").Style.BackColor = Color.LightYellow
                row.Cells("RANGE").Style.ForeColor = Color.Black
            End If

        Next
        MainDataGridView.ResumeLayout()
    End Sub

    ''' <summary>
    ''' Reapplies both colorings each time a row is about to paint, so the highlights follow edits
    ''' and rebinding without separate calls.
    ''' </summary>
    Private Sub MainDataGridView_RowPrePaint(sender As Object, e As DataGridViewRowPrePaintEventArgs) Handles MainDataGridView.RowPrePaint
        ColorOriginalColumns()
        ColorMakeIfDifferent()
    End Sub

    Private Sub Changes_Enter(sender As Object, e As EventArgs) Handles Changes.Enter

    End Sub

    Private Sub ApplyFiltering_Click(sender As Object, e As EventArgs) Handles ApplyFiltering.Click
        ApplyFilter()

    End Sub

    ''' <summary>
    ''' Builds a RowFilter from each combo that has a selection, joined with AND. For example, a
    ''' selected type and range give "[TYPE FOR REPORTING] = 'code' AND RANGE = 'value'". With
    ''' nothing selected the filter is empty and every row shows. A new combo selection only takes
    ''' effect when this runs again.
    ''' </summary>
    Private Sub ApplyFilter()
        If dtAll Is Nothing Then Exit Sub

        Try

            Dim TEMPFILTER As String = ""

            If KodikosOximatosCMB.SelectedIndex > -1 Then
                TEMPFILTER = " [TYPE FOR REPORTING] = '" & EscapeQuotes(KodikosOximatosCMB.SelectedValue) & "'"
            End If

            If makecmb.SelectedIndex > -1 Then
                If TEMPFILTER <> "" Then TEMPFILTER &= " AND "
                TEMPFILTER &= " MAKE = '" & EscapeQuotes(makecmb.SelectedValue) & "'"
            End If

            If modelcmb.SelectedIndex > -1 Then
                If TEMPFILTER <> "" Then TEMPFILTER &= " AND "
                TEMPFILTER &= " MODEL = '" & EscapeQuotes(modelcmb.SelectedValue) & "'"
            End If

            If rangecmb.SelectedIndex > -1 Then
                If TEMPFILTER <> "" Then TEMPFILTER &= " AND "
                TEMPFILTER &= " RANGE = '" & EscapeQuotes(rangecmb.SelectedValue) & "'"
            End If

            CurrentFilter = TEMPFILTER
            dtAll.DefaultView.RowFilter = CurrentFilter
            ' Binding to the DataView is what CreateEditableTableFromCurrentView looks for when
            ' edit mode starts.
            MainDataGridView.DataSource = dtAll.DefaultView
            ButtonLock.Enabled = True
            UpdateStatusLabel(1, "✔ εγγραφές με συνθήκες φίλτρου : " & MainDataGridView.Rows.Count.ToString, Color.LightGreen)

        Catch ex As Exception
            ' A malformed filter expression lands here, and editing is then disabled.
            MessageBox.Show(ex.Message)
            ButtonLock.Enabled = False
        End Try
    End Sub

    ''' <summary>
    ''' Toggles edit mode. Entering copies the grid's current rows into EditTable and binds to it
    ''' with only MAKE, MODEL and RANGE writable. Leaving saves EditTable, drops it, reloads dtAll
    ''' with CurrentFilter and reports whether the save worked. FromExit and AllowADDRows are fixed
    ''' here: False makes the grid and the three columns writable, and True makes every other column
    ''' read-only.
    ''' </summary>
    Private Sub ButtonLock_Click(sender As Object, e As EventArgs) Handles ButtonLock.Click
        EditModeVariable = Not EditModeVariable
        Dim FromExit As Boolean = False
        Dim AllowADDRows As Boolean = True

        MainDataGridView.ReadOnly = FromExit
        MainDataGridView.EditMode = DataGridViewEditMode.EditOnKeystrokeOrF2
        MainDataGridView.SelectionMode = DataGridViewSelectionMode.CellSelect

        If EditModeVariable Then
            EditTable = CreateEditableTableFromCurrentView()
            ButtonLock.BackgroundImage = ImageList1.Images(0)
            ButtonLock.ImageAlign = ContentAlignment.MiddleLeft
            ButtonLock.TextImageRelation = TextImageRelation.ImageBeforeText
            ' With no rows to edit, the mode flag goes back to False, so the next click tries to
            ' enter edit mode again.
            If EditTable Is Nothing OrElse EditTable.Rows.Count = 0 Then
                EditModeVariable = False
                MessageBox.Show("Δεν υπάρχουν εγγραφές για επεξεργασία.")
                Exit Sub
            End If

            IsEditingFilteredRows = True
            MainDataGridView.DataSource = Nothing
            MainDataGridView.DataSource = EditTable

            ' Every column is locked first; then the three editable columns are unlocked and
            ' shaded Azure.
            For Each col As DataGridViewColumn In MainDataGridView.Columns
                col.ReadOnly = AllowADDRows
                col.DefaultCellStyle.ForeColor = Color.Black
            Next

            If MainDataGridView.Columns.Contains("MAKE") Then
                With MainDataGridView.Columns("MAKE")
                    .ReadOnly = FromExit
                    .DefaultCellStyle.BackColor = Color.Azure
                    .DefaultCellStyle.ForeColor = Color.Black
                End With
            End If

            If MainDataGridView.Columns.Contains("MODEL") Then
                With MainDataGridView.Columns("MODEL")
                    .ReadOnly = FromExit
                    .DefaultCellStyle.BackColor = Color.Azure
                    .DefaultCellStyle.ForeColor = Color.Black
                End With
            End If

            If MainDataGridView.Columns.Contains("RANGE") Then
                With MainDataGridView.Columns("RANGE")
                    .ReadOnly = FromExit
                    .DefaultCellStyle.BackColor = Color.Azure
                    .DefaultCellStyle.ForeColor = Color.Black
                End With
            End If
            ButtonLock.Text = "Ξεκλείδωμα και Αποθήκευση"
            ' Locking the filter combos, the filter button and the month picker keeps the grid
            ' bound to EditTable until the edits are saved, because ApplyFilter and MonthPickOk
            ' would rebind it.
            LockItems(True)
            UpdateStatusLabel(1, "Λειτουργία επεξεργασίας ενεργή για " & MainDataGridView.Rows.Count.ToString & " φιλτραρισμένες εγγραφές.", Color.Azure)

        Else
            Dim SavedAllOK As Boolean = False

            ' Pending cell edits are pushed into EditTable before it is read.
            MainDataGridView.CommitEdit(DataGridViewDataErrorContexts.Commit)
            MainDataGridView.EndEdit()

            ButtonLock.BackgroundImage = ImageList1.Images(1)
            ButtonLock.ImageAlign = ContentAlignment.MiddleLeft
            ButtonLock.TextImageRelation = TextImageRelation.ImageBeforeText

            If IsEditingFilteredRows AndAlso EditTable IsNot Nothing Then
                SavedAllOK = SaveEditTableToDatabase()
            End If

            ' EditTable is dropped and the main table reloaded whether or not the save worked, so
            ' edits that failed to save disappear from the grid.
            EditTable = Nothing
            IsEditingFilteredRows = False

            ReloadMainTableAndReapplyFilter()
            ' The fresh DataView's columns are locked again and the editing shade is removed.
            For Each col As DataGridViewColumn In MainDataGridView.Columns
                col.ReadOnly = AllowADDRows
                col.DefaultCellStyle.ForeColor = Color.Black
            Next
            If MainDataGridView.Columns.Contains("MAKE") Then MainDataGridView.Columns("MAKE").DefaultCellStyle.BackColor = Color.White
            If MainDataGridView.Columns.Contains("MODEL") Then MainDataGridView.Columns("MODEL").DefaultCellStyle.BackColor = Color.White
            If MainDataGridView.Columns.Contains("RANGE") Then MainDataGridView.Columns("RANGE").DefaultCellStyle.BackColor = Color.White
            ButtonLock.Text = "Επεξεργασία"
            LockItems(False)
            If SavedAllOK Then
                UpdateStatusLabel(1, "✔ Οι αλλαγές αποθηκεύτηκαν και εφαρμόστηκε ξανά το φίλτρο.", Color.LightGreen)
            Else
                UpdateStatusLabel(1, "⚠ Οι αλλαγές δεν αποθηκεύτηκαν. Εφαρμόστηκε ξανά το φίλτρο.", Color.LightCoral)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Reloads Allrev from the database and reapplies CurrentFilter, so the user sees the same
    ''' subset with the saved values. On a failed load the grid is cleared, and status label 2 keeps
    ''' the error written by LoadADVAllRev.
    ''' </summary>
    Private Sub ReloadMainTableAndReapplyFilter()
        dtAll = LoadADVAllRev()
        If dtAll Is Nothing Then
            MainDataGridView.DataSource = Nothing
            Exit Sub
        End If
        dtAll.DefaultView.RowFilter = CurrentFilter
        MainDataGridView.DataSource = dtAll.DefaultView
        ColorOriginalColumns()
        ColorMakeIfDifferent()
        UpdateStatusLabel(2, "✔ Επαναφόρτωση εγγραφών. Εγγραφές φίλτρου: " & MainDataGridView.Rows.Count.ToString(), Color.LightGreen)
    End Sub

    ''' <summary>
    ''' Writes edited MAKE, MODEL and RANGE values back to Allrev inside one transaction. It returns
    ''' True when nothing needed saving or everything committed, and False on any error. For each
    ''' changed row it fills the Previous columns with the values seen when editing began, stamps
    ''' the time and machine name, and logs the change. It also passes the row's ID and new values
    ''' to UpdateDailyTaxMakeModelRangeByIDFromAllRevSP under the same transaction.
    ''' </summary>
    Private Function SaveEditTableToDatabase() As Boolean
        Dim SaveAllFromLibraryToDB As Boolean = True
        Dim TotalUpdatedDailyTaxRecords As Integer = 0
        ' With no EditTable there is nothing to save, and this counts as success.
        If EditTable Is Nothing Then Return True

        Try
            MainDataGridView.CommitEdit(DataGridViewDataErrorContexts.Commit)
            MainDataGridView.EndEdit()
            ' EndCurrentEdit on the table's CurrencyManager finishes any row edit still open in
            ' the binding layer, so that GetChanges sees it.
            If Me.BindingContext(EditTable) IsNot Nothing Then
                CType(Me.BindingContext(EditTable), CurrencyManager).EndCurrentEdit()
            End If
            ' Only rows marked Modified come back. The snapshot values were accepted in
            ' CreateEditableTableFromCurrentView, so only user edits set that state.
            Dim changedRows As DataTable = EditTable.GetChanges(DataRowState.Modified)

            If changedRows Is Nothing OrElse changedRows.Rows.Count = 0 Then
                UpdateStatusLabel(2, "Δεν βρέθηκαν αλλαγές προς αποθήκευση.", Color.LightYellow)
                Return True
            End If

            Using conn As New SqlConnection(My.Settings.VehicleStatsConnectionString)
                conn.Open()
                Using tx As SqlTransaction = conn.BeginTransaction()
                    Try
                        For Each row As DataRow In changedRows.Rows
                            Dim editOriginalMake As String = If(IsDBNull(row("EditOriginalMAKE")), "", row("EditOriginalMAKE").ToString())
                            Dim makeVal As String = If(IsDBNull(row("MAKE")), "", row("MAKE").ToString())
                            Dim editOriginalModel As String = If(IsDBNull(row("EditOriginalMODEL")), "", row("EditOriginalMODEL").ToString())
                            Dim modelVal As String = If(IsDBNull(row("MODEL")), "", row("MODEL").ToString())
                            Dim editOriginalRange As String = If(IsDBNull(row("EditOriginalRANGE")), "", row("EditOriginalRANGE").ToString())
                            Dim rangeVal As String = If(IsDBNull(row("RANGE")), "", row("RANGE").ToString())
                            ' A row that was edited and then typed back to its starting values is
                            ' still Modified, but it is skipped here. This comparison is exact and
                            ' case-sensitive, unlike the highlight in ColorMakeIfDifferent.
                            If editOriginalMake <> makeVal OrElse editOriginalModel <> modelVal OrElse editOriginalRange <> rangeVal Then
                                Dim updateSql As String = "UPDATE [dbo].[Allrev] SET PreviousMake = @PreviousMake, " &
                "    PreviousModel = @PreviousModel, " &
                "    PreviousRange = @PreviousRange, " &
                "    DateUpdateMakeModelRange = @DateUpdateMakeModelRange, " &
                "    UserUpdateMakeModelRange = @UserUpdateMakeModelRange, " &
                "    MAKE = @MAKE, " &
                "    MODEL = @MODEL, " &
                "    RANGE = @RANGE " &
                "WHERE ID = @ID"
                                Using cmd As New SqlCommand(updateSql, conn, tx)
                                    ' Blank or whitespace values are stored as NULL in every text
                                    ' column of the update.
                                    cmd.Parameters.Add("@PreviousMake", SqlDbType.NVarChar).Value = If(String.IsNullOrWhiteSpace(editOriginalMake), DBNull.Value, editOriginalMake)
                                    cmd.Parameters.Add("@PreviousModel", SqlDbType.NVarChar).Value = If(String.IsNullOrWhiteSpace(editOriginalModel), DBNull.Value, editOriginalModel)
                                    cmd.Parameters.Add("@PreviousRange", SqlDbType.NVarChar).Value = If(String.IsNullOrWhiteSpace(editOriginalRange), DBNull.Value, editOriginalRange)
                                    cmd.Parameters.Add("@DateUpdateMakeModelRange", SqlDbType.DateTime).Value = DateTime.Now
                                    ' Mid keeps the first N characters of the machine name, where
                                    ' N is the LoggingMachineName entry of
                                    ' LoggingCommandsAndActionsDictionary.
                                    cmd.Parameters.Add("@UserUpdateMakeModelRange", SqlDbType.NVarChar).Value = Mid(Environment.MachineName.Trim, 1, LoggingCommandsAndActionsDictionary("LoggingMachineName"))
                                    cmd.Parameters.Add("@MAKE", SqlDbType.NVarChar).Value = If(String.IsNullOrWhiteSpace(makeVal), DBNull.Value, makeVal)
                                    cmd.Parameters.Add("@MODEL", SqlDbType.NVarChar).Value = If(String.IsNullOrWhiteSpace(modelVal), DBNull.Value, modelVal)
                                    cmd.Parameters.Add("@RANGE", SqlDbType.NVarChar).Value = If(String.IsNullOrWhiteSpace(rangeVal), DBNull.Value, rangeVal)
                                    ' The key comes from the Original row version, so the WHERE
                                    ' clause uses the ID the row was loaded with.
                                    cmd.Parameters.Add("@ID", SqlDbType.Int).Value = row("ID", DataRowVersion.Original)
                                    cmd.ExecuteNonQuery()
                                End Using
                                UpdateStatusLabel(2, "✔ Αλλαγή εγγραφής ID=" & (row("ID", DataRowVersion.Original)).ToString & " | MAKE: " & editOriginalMake & " -> " & makeVal & " | MODEL: " & editOriginalModel & " -> " & modelVal & " | RANGE: " & editOriginalRange & " -> " & rangeVal, Color.LightGreen)
                                LoggingRepositoryObject.LogMessage(DateTime.Now, LoggingReferenceCode.ChangeMakeModelRangeFromAllRev.ToString,
   "Αλλαγή στον πίνακα AllRev για ID=" & row("ID", DataRowVersion.Original).ToString & ", MAKE: " & editOriginalMake & " -> " & makeVal & ", MODEL: " & editOriginalModel & " -> " & modelVal & ", RANGE: " & editOriginalRange & " -> " & rangeVal & " στις " & DateTime.Now.ToString & " από το μηχάνημα " & Mid(Environment.MachineName.Trim, 1, LoggingCommandsAndActionsDictionary("LoggingMachineName")))

                            Dim ChangesFromAllrev As New VehicleInfoFromTaxToAllRevClass With {.Make = makeVal, .Model = modelVal, .Range = rangeVal}
                            Dim ChangesFromDailyTax As New VehicleInfoFromTaxToAllRevClass
                            Dim UpdatedFromAllRevCode = ChangesFromDailyTax.ChangesFromAllRevImportedToDailyTax()

                            ' Only the registrations of a changed row are rewritten. The return values
                            ' are summed into TotalUpdatedDailyTaxRecords.
                            TotalUpdatedDailyTaxRecords += UpdateDailyTaxMakeModelRangeByIDFromAllRevSP(My.Settings.VehicleStatsConnectionString, ChangesFromAllrev, CInt(row("ID", DataRowVersion.Original)), UpdatedFromAllRevCode, tx)
                            End If
                        Next
                        ' The commit happens only after every row has gone through; AcceptChanges
                        ' then clears the Modified flags on EditTable.
                        tx.Commit()
                        EditTable.AcceptChanges()
                    Catch
                        ' Any failure rolls back every row of this save. Rethrowing sends the
                        ' error to the outer Catch, which shows the message and returns False.
                        tx.Rollback()
                        SaveAllFromLibraryToDB = False
                        Throw
                    End Try
                End Using
            End Using
            ' After a successful commit, editing stays disabled until ApplyFilter runs again.
            ButtonLock.Enabled = False
        Catch ex As Exception
            SaveAllFromLibraryToDB = False
            MessageBox.Show("Σφάλμα κατά την αποθήκευση αλλαγών: " & ex.Message)
            UpdateStatusLabel(2, "⚠ Σφάλμα κατά την αποθήκευση αλλαγών: " & ex.Message, Color.LightCoral)
        End Try
        Return SaveAllFromLibraryToDB

    End Function

    ''' <summary>
    ''' Makes the detached table used in edit mode. The grid's DataView supplies only the rows that
    ''' pass the current filter, in display order. Any other binding, such as the month
    ''' BindingSource, falls back to dtAll.DefaultView. Three EditOriginal columns receive the
    ''' current MAKE, MODEL and RANGE values, with DBNull stored as an empty string.
    ''' </summary>
    Private Function CreateEditableTableFromCurrentView() As DataTable
        Dim view As DataView = Nothing

        If TypeOf Me.MainDataGridView.DataSource Is DataView Then
            view = CType(Me.MainDataGridView.DataSource, DataView)
        ElseIf dtAll IsNot Nothing Then
            view = dtAll.DefaultView
        Else
            Return Nothing
        End If

        If view Is Nothing Then Return Nothing

        Dim t As DataTable = view.ToTable().Copy()
        If Not t.Columns.Contains("EditOriginalMAKE") Then t.Columns.Add("EditOriginalMAKE", GetType(String))
        If Not t.Columns.Contains("EditOriginalMODEL") Then t.Columns.Add("EditOriginalMODEL", GetType(String))
        If Not t.Columns.Contains("EditOriginalRANGE") Then t.Columns.Add("EditOriginalRANGE", GetType(String))

        For Each r As DataRow In t.Rows
            r("EditOriginalMAKE") = If(IsDBNull(r("MAKE")), "", r("MAKE").ToString())
            r("EditOriginalMODEL") = If(IsDBNull(r("MODEL")), "", r("MODEL").ToString())
            r("EditOriginalRANGE") = If(IsDBNull(r("RANGE")), "", r("RANGE").ToString())
        Next

        ' AcceptChanges makes the snapshot the baseline, so rows start Unchanged and only later
        ' edits mark them Modified.
        t.AcceptChanges()
        Return t

    End Function
    ''' <summary>
    ''' True disables the four filter combos, the filter button and the month picker; False enables
    ''' all six, whatever the combos' selections are.
    ''' </summary>
    Private Sub LockItems(ByVal LockThem As Boolean)
        KodikosOximatosCMB.Enabled = Not LockThem
        makecmb.Enabled = Not LockThem
        modelcmb.Enabled = Not LockThem
        rangecmb.Enabled = Not LockThem
        ApplyFiltering.Enabled = Not LockThem
        tsddMonth.Enabled = Not LockThem
    End Sub


    ''' <summary>
    ''' The grid reuses one TextBox as its editing control, so the KeyPress handler is removed first
    ''' and added back only for MAKE, MODEL and RANGE. Without the removal the handler would stack
    ''' up on each edit, and other columns would keep the Greek-character check. Typing is forced to
    ''' upper case unless CheckBoxlowcharacters is checked.
    ''' </summary>
    Private Sub MainDataGridView_EditingControlShowing(sender As Object, e As DataGridViewEditingControlShowingEventArgs) Handles MainDataGridView.EditingControlShowing
        Dim txt = TryCast(e.Control, TextBox)
        If txt Is Nothing Then Exit Sub
        RemoveHandler txt.KeyPress, AddressOf GridTextBox_KeyPress
        Dim colName As String = MainDataGridView.CurrentCell.OwningColumn.Name
        If colName = "MAKE" OrElse colName = "MODEL" OrElse colName = "RANGE" Then
            If CheckBoxlowcharacters.Checked Then
                txt.CharacterCasing = CharacterCasing.Normal
            Else
                txt.CharacterCasing = CharacterCasing.Upper
            End If
            AddHandler txt.KeyPress, AddressOf GridTextBox_KeyPress
        End If
    End Sub

    ''' <summary>
    ''' Lets control keys such as Backspace through. It swallows any character in the Greek and
    ''' Coptic block (U+0370–U+03FF) or the Greek Extended block (U+1F00–U+1FFF) and shows a message
    ''' each time.
    ''' </summary>
    Private Sub GridTextBox_KeyPress(sender As Object, e As KeyPressEventArgs)
        If Char.IsControl(e.KeyChar) Then Exit Sub
        Dim c As Char = e.KeyChar
        If (c >= ChrW(&H370) AndAlso c <= ChrW(&H3FF)) OrElse
           (c >= ChrW(&H1F00) AndAlso c <= ChrW(&H1FFF)) Then
            e.Handled = True
            MessageBox.Show("Δεν επιτρέπονται ελληνικοί χαρακτήρες.")
        End If
    End Sub

    ''' <summary>
    ''' Asks for an xlsx path and hands the grid, as it is currently bound and filtered, to
    ''' ExportDataGridViewToExcel with ProgressBar for progress. The Boolean result picks the status
    ''' message.
    ''' </summary>
    Private Sub ExportButton_Click(sender As Object, e As EventArgs) Handles ExportButton.Click

        Using dialog As New SaveFileDialog()
            dialog.Filter = "Excel Workbook (*.xlsx)|*.xlsx"
            dialog.FileName = "DataGridExport.xlsx"

            If dialog.ShowDialog() = DialogResult.OK Then
                UpdateStatusLabel(1, "'Eναρξη εξαγωγής του AllRev σε Xls, παρακαλώ περιμένετε.", Color.LightGreen)
                Cursor.Current = Cursors.WaitCursor
                If ExportDataGridViewToExcel(MainDataGridView, dialog.FileName, False, ProgressBar, True) Then
                    UpdateStatusLabel(1, "Εξαγωγή ολοκληρώθηκε στο : " & dialog.FileName, Color.LightGreen)
                Else
                    UpdateStatusLabel(1, "⚠ Αποτυχία εξαγωγής του AllRev σε Xls ! " & dialog.FileName, Color.LightCoral)
                End If
                Cursor.Current = Cursors.Default
            End If
        End Using

    End Sub
End Class
