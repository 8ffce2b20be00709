' Shows vehicle revision records in a grid and lets admins reload it for a chosen month. On load
' the whole Allrev table is read and bound directly. For admins, a month/year picker is built
' inside a ToolStripDropDown. Pressing OK turns the chosen month into a key such as MAR24, runs a
' stored procedure with it and binds the result through a BindingSource. After binding, and again
' on every row paint, columns named with "Original" are shaded and MAKE, MODEL and RANGE cells
' that differ from their Original counterparts are highlighted.
Imports System.ComponentModel
Imports System.Globalization
Imports System.Windows.Forms
Imports ExcelDataReader

Public Class LibraryForm
    Private monthPanel As Panel
    Private cboMonth As ComboBox
    Private nudYear As NumericUpDown
    Private drop As ToolStripDropDown
    Private host As ToolStripControlHost
    ''' <summary>
    ''' Holds the key from the last call to UpdateToolstripTextAndKey; MonthPickOk reads it after
    ''' refreshing it.
    ''' </summary>
    Private SelectedMonthKey As String = ""
    ''' <summary>
    ''' The same BindingSource is reused for every month pick; only its DataSource changes.
    ''' </summary>
    Private AllRevWithDailyTaxBS As New BindingSource()
    ''' <summary>
    ''' gr supplies Greek month names for display, while en (invariant) builds the key so it does
    ''' not depend on the machine's culture.
    ''' </summary>
    Private ReadOnly gr As New CultureInfo("el-GR")
    Private ReadOnly en As CultureInfo = CultureInfo.InvariantCulture
    ''' <summary>
    ''' The title carries the four assembly version parts. Without admin rights the month picker is
    ''' never built, so cboMonth, nudYear and drop stay Nothing.
    ''' </summary>
    Private Sub LibraryForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim ver As Version = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version
        Me.Text = "Φόρμα AllRev Πίνακα : " & ver.Major & "." & ver.Minor & "." & ver.Build & "." & ver.Revision
        MainDataGridView.DataSource = Nothing
        Dim dt As DataTable = LoadADVAllRev()
        If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
            MainDataGridView.DataSource = dt
            UpdateStatusLabel(2, "Records Loaded From All Revision : " & dt.Rows.Count.ToString, Color.LightGreen)
        Else
            MainDataGridView.DataSource = Nothing
            UpdateStatusLabel(2, "Αδυναμία λήψης στοιχείων από τον πίνακα Allrev Table !", Color.LightCoral)
        End If
        If IsAdmin Then
            BuildMonthPicker()
            AddHandler tsddMonth.Click, AddressOf ShowMonthDropDown
            ' Must come after BuildMonthPicker, because it reads cboMonth and nudYear.
            UpdateToolstripTextAndKey()
        End If
    End Sub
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
    ''' Measures every cell once, then switches to DisplayedCells so later resizing measures only
    ''' visible rows.
    ''' </summary>
    Private Sub AutoSizeColumnsOnceThenSmooth()
        With MainDataGridView
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
            .AutoResizeColumns()
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.DisplayedCells
        End With
    End Sub
    Private Sub BuildMonthPicker()
        monthPanel = New Panel With {.Width = 260, .Height = 90, .Padding = New Padding(8)}
        cboMonth = New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Left = 8, .Top = 8, .Width = 160}
        ' Populate cboMonth with the Greek month names
        Dim monthNames() As String = gr.DateTimeFormat.MonthNames
        ' Indices 0 to 11 are added in order, so a combo index is always the month number minus 1.
        For i As Integer = 1 To 12
            cboMonth.Items.Add(monthNames(i - 1))
        Next
        cboMonth.SelectedIndex = DateTime.Now.Month - 1 ' default current month
        ' The year range keeps the later New DateTime(y, m, 1) within valid years.
        nudYear = New NumericUpDown With {
            .Left = 176,
            .Top = 8,
            .Width = 70,
            .Minimum = 1900,
            .Maximum = 2100,
            .Value = DateTime.Now.Year
        }
        Dim btnSet As New Button With {.Text = "OK", .Left = 8, .Top = 45, .Width = 60}
        Dim btnCancel As New Button With {.Text = "Cancel", .Left = 76, .Top = 45, .Width = 70}
        AddHandler btnSet.Click, AddressOf MonthPickOk
        AddHandler btnCancel.Click, Sub() drop.Close()
        monthPanel.Controls.Add(cboMonth)
        monthPanel.Controls.Add(nudYear)
        monthPanel.Controls.Add(btnSet)
        monthPanel.Controls.Add(btnCancel)
        host = New ToolStripControlHost(monthPanel) With {.AutoSize = False, .Width = monthPanel.Width, .Height = monthPanel.Height}
        ' With AutoClose off, the panel stays open while the user edits the combo and spinner;
        ' only OK, Cancel or closing the form close it.
        drop = New ToolStripDropDown With {.AutoClose = False}
        drop.Items.Add(host)
        ' The drop-down is not in the form's Controls collection, so these handlers close and
        ' dispose it with the form.
        AddHandler Me.FormClosed, Sub() drop.Close()
        AddHandler Me.Disposed, Sub() drop.Dispose()
    End Sub
    Private Sub ShowMonthDropDown(sender As Object, e As EventArgs)
        ' The point is the item's bottom-left corner, so the panel opens just under the month
        ' item, positioned in LibraryToolStrip's coordinates.
        Dim r = tsddMonth.Bounds
        Dim p As New Point(r.Left, r.Bottom)
        drop.Show(LibraryToolStrip, p)
        cboMonth.Focus()
    End Sub
    Private Sub MonthPickOk(sender As Object, e As EventArgs)
        Try
            UpdateToolstripTextAndKey()
            If String.IsNullOrWhiteSpace(SelectedMonthKey) Then
                drop.Close()
                Return
            End If
            ' The wait cursor is set and DoEvents lets it paint before the blocking database call;
            ' the Finally block resets it on every exit path, early Returns included.
            Cursor.Current = Cursors.WaitCursor
            UseWaitCursor = True
            Application.DoEvents()
            Dim errMsg As String = ""
            Dim dt As DataTable = ExecuteSPToDataTable(errMsg, "GetAllRevDataAndAlsoDailyDataForSpecificMonthSP", "SelectedMonth", SelectedMonthKey, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' A Nothing result means failure and errMsg is shown. The grid keeps its previous
            ' data.
            If dt Is Nothing Then
                MessageBox.Show("Αδυναμία λήψης στοιχείων λόγω λάθους : " & errMsg)
                drop.Close()
                Return
            End If
            AllRevWithDailyTaxBS.DataSource = dt
            ' After the first pick the grid already points at this BindingSource. Clearing it
            ' first forces a real rebind to the new table.
            MainDataGridView.DataSource = Nothing
            MainDataGridView.DataSource = AllRevWithDailyTaxBS
            ConfigureGridForSmoothScrolling()
            ColorOriginalColumns()
            ColorMakeIfDifferent()
            UpdateStatusLabel(2, "Έχουν φορτωθεί " & MainDataGridView.Rows.Count.ToString & " εγγραφές για την επιλογή : " & SelectedMonthKey, Color.LightGreen)
            drop.Close()
        Finally
            UseWaitCursor = False
            Cursor.Current = Cursors.Default
        End Try
    End Sub
    ''' <summary>
    ''' Example: index 2 and year value 2024 give m = 3. The invariant "MMM" is "Mar", upper-cased
    ''' to "MAR", plus "yy" gives "24", so the key is MAR24. The tool strip shows the Greek name of
    ''' that month followed by 2024.
    ''' </summary>
    Private Sub UpdateToolstripTextAndKey()
        Dim m As Integer = cboMonth.SelectedIndex + 1
        Dim y As Integer = CInt(nudYear.Value)
        Dim d As New DateTime(y, m, 1)
        ' Toolstrip displays Greek month name
        tsddMonth.Text = d.ToString("MMMM yyyy", gr)
        ' Selected month key used elsewhere: MMM (English, 3-letter) + yy (2-digit year)
        SelectedMonthKey = d.ToString("MMM", en).ToUpperInvariant() & d.ToString("yy", en)
    End Sub

    Private Sub ColorOriginalColumns()
        ' Ensure DGV has columns
        If MainDataGridView.Columns Is Nothing OrElse MainDataGridView.Columns.Count = 0 Then Exit Sub

        ' Header back colours only show once EnableHeadersVisualStyles is False.
        MainDataGridView.SuspendLayout()
        ' Header styling
        MainDataGridView.EnableHeadersVisualStyles = False
        ' Color all columns whose name contains "Original"
        For Each col As DataGridViewColumn In MainDataGridView.Columns
            ' Matching is a case-insensitive substring test, so "OriginalMake" and "originalrange"
            ' both match.
            If col.Name.IndexOf("Original", StringComparison.OrdinalIgnoreCase) >= 0 Then
                ' Cell and header cell back colors
                col.DefaultCellStyle.BackColor = Color.LightCoral
                col.HeaderCell.Style.BackColor = Color.LightCoral
                col.HeaderCell.Style.ForeColor = Color.Black
            End If
        Next
        MainDataGridView.ResumeLayout()
    End Sub
    ''' <summary>
    ''' ID 1 targets StatusLabel and ID 2 targets StatusSQLLabel; any other ID changes no label but
    ''' still pumps messages. An omitted colour is Color.Empty.
    ''' </summary>
    Private Sub UpdateStatusLabel(ID As SByte, InputText As String, Optional ByVal SelectedColor As Color = Nothing)
        If ID = 1 Then
            StatusLabel.Text = InputText
            StatusLabel.BackColor = SelectedColor
        ElseIf ID = 2 Then
            StatusSQLLabel.Text = InputText
            StatusSQLLabel.BackColor = SelectedColor
        End If
        ' Force the UI to process the repaint immediately
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Returns all Allrev rows with the highest ID first, or Nothing on any exception, after
    ''' writing the error text to status label 2.
    ''' </summary>
    Private Function LoadADVAllRev() As DataTable
        Dim dt As DataTable = Nothing
        Dim sqlAllRev As String = "SELECT * FROM Allrev ORDER BY ID DESC"

        Try
            dt = New DataTable()
            Using sqlConnection1 As New SqlClient.SqlConnection(My.Settings.VehicleStatsConnectionString)

                Using cmd As New SqlClient.SqlCommand(sqlAllRev, sqlConnection1)
                    Using da As New SqlClient.SqlDataAdapter(cmd)
                        sqlConnection1.Open()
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
    ''' Exits if any of the six columns is missing. Otherwise it compares each current value with
    ''' its Original one after Trim, ignoring case. Convert.ToString turns DBNull and Nothing into
    ''' an empty string, so an empty cell equals an empty original. Only differing cells are
    ''' restyled, and nothing here resets a cell's colour.
    ''' </summary>
    Private Sub ColorMakeIfDifferent()
        ' Basic validation
        If (Not MainDataGridView.Columns.Contains("MAKE") OrElse Not MainDataGridView.Columns.Contains("OriginalMake")) Or
           Not MainDataGridView.Columns.Contains("MODEL") OrElse Not MainDataGridView.Columns.Contains("OriginalMODEL") Or
           Not MainDataGridView.Columns.Contains("RANGE") OrElse Not MainDataGridView.Columns.Contains("OriginalRANGE") Then
            Exit Sub 'Required columns are not present, nothing to compare
        End If

        MainDataGridView.SuspendLayout()
        For Each dr As DataGridViewRow In MainDataGridView.Rows
            ' The placeholder row for new entries holds no data to compare.
            If dr.IsNewRow Then Continue For
            ' Read values safely (handles DBNull)
            Dim mainMake As String = Convert.ToString(dr.Cells("MAKE").Value).Trim()
            Dim originMake As String = Convert.ToString(dr.Cells("OriginalMake").Value).Trim()

            Dim mainModel As String = Convert.ToString(dr.Cells("MODEL").Value).Trim()
            Dim originModel As String = Convert.ToString(dr.Cells("OriginalMODEL").Value).Trim()

            Dim mainRange As String = Convert.ToString(dr.Cells("RANGE").Value).Trim()
            Dim originRange As String = Convert.ToString(dr.Cells("OriginalRANGE").Value).Trim()

            ' Compare and color if different (case-insensitive)
            If Not String.Equals(mainMake, originMake, StringComparison.OrdinalIgnoreCase) Then
                dr.Cells("MAKE").Style.BackColor = Color.LightYellow
                dr.Cells("MAKE").Style.ForeColor = Color.Black
            End If

            If Not String.Equals(mainModel, originModel, StringComparison.OrdinalIgnoreCase) Then
                dr.Cells("MODEL").Style.BackColor = Color.LightYellow
                dr.Cells("MODEL").Style.ForeColor = Color.Black
            End If

            If Not String.Equals(mainRange, originRange, StringComparison.OrdinalIgnoreCase) Then
                dr.Cells("RANGE").Style.BackColor = Color.LightYellow
                dr.Cells("RANGE").Style.ForeColor = Color.Black
            End If
        Next
        MainDataGridView.ResumeLayout()
    End Sub

    ''' <summary>
    ''' Fires before each row is painted, and each call reruns both passes over all columns and
    ''' rows, so the colours are reapplied after sorting or rebinding.
    ''' </summary>
    Private Sub MainDataGridView_RowPrePaint(sender As Object, e As System.Windows.Forms.DataGridViewRowPrePaintEventArgs) Handles MainDataGridView.RowPrePaint
        ColorOriginalColumns()
        ColorMakeIfDifferent()
    End Sub
End Class
