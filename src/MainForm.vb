' Sets up the main form: on load it puts the assembly version in the title and fills shared lookup
' data, some held in WorkingModule and some in the form's own fields. The toolbar stays enabled
' only while each lookup in turn succeeds. A toolbar drop-down holds a month calendar whose bolded
' days come from LoadedDailyTaxDates; the calendar is built once and opened under its button when
' the form is shown. Setting DoesTheRuleCodeIsBeenExecuted raises an event whose handler locks or
' unlocks the grid's Selected check boxes and re-highlights rows. Helpers suspend and resume a
' control's painting and turn on grid double buffering.
Imports ClosedXML
Imports ClosedXML.Excel

Imports Zuby.ADGV

Imports System.Data
Imports System.Data.SqlClient
Imports System.Windows.Forms.DataVisualization
Imports System.Windows.Forms.DataVisualization.Charting
Imports System.Runtime.InteropServices
Imports System.Reflection
Imports Microsoft.VisualBasic.FileIO
Imports System.IO.IsolatedStorage
Imports System.Math

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Both are created in SetupCalendarButton, so they stay Nothing until the load chain reaches
    ''' that step; MainForm_Shown checks for that.
    ''' </summary>
    Private WithEvents CalendarDailyTax As MonthCalendar
    Private WithEvents btnCalendar As ToolStripDropDownButton

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim ver As Version = Assembly.GetExecutingAssembly().GetName().Version
        Text = "Φόρμα συσχετίσεων : " & ver.Major.ToString() & "." & ver.Minor.ToString() & "." & ver.Build.ToString() & "." & ver.Revision.ToString()
        ' The starting cursor is kept so it can be put back after the wait cursor, whichever
        ' branch the load ends in.
        SavedCursor = Me.Cursor
        Me.Cursor = Cursors.WaitCursor
        ' The handler is attached before anything sets DoesTheRuleCodeIsBeenExecuted, so every
        ' later set reaches DoesTheRuleCodeIsBeenExecutedEventSub.
        AddHandler DoesTheRuleCodeIsBeenExecutedEvent, AddressOf DoesTheRuleCodeIsBeenExecutedEventSub
        WorkingModule.CarRelationDictionary = WorkingModule.GetCarRelations()
        SeekingStringsFromwebtaoTuple = WorkingModule.LoadSeekingTuple(My.Settings.VehicleStatsConnectionString)
        InitializeToolStrip()
        UpdateStatusLabel(1, "", Control.DefaultBackColor)
        UpdateStatusLabel(2, "", Control.DefaultBackColor)
        ' A new editable-fields object replaces any earlier one before it loads.
        ' LoadDistinctColumns reads its dictionary, so this step must come first.
        WorkingModule.DailyTaxEditableFieldsObject = New DailyTaxEditableFieldsClass()
        Dim ErrorMessage As String
        ' Each lookup below runs only if the previous one succeeded. Any failure leaves the
        ' toolbar disabled; SavedCursor is restored at the end in every case.
        If Not WorkingModule.DailyTaxEditableFieldsObject.LoadEditableFields(My.Settings.VehicleStatsConnectionString) Then
            UpdateStatusLabel(1, "⚠" & WorkingModule.DailyTaxEditableFieldsObject.ErrorMessage, Color.IndianRed)
            MainToolStrip.Enabled = False
        Else
            UpdateStatusLabel(1, "Επιτυχής Ανάγνωση επεξεργάσιμων πεδίων από τον πίνακα για τις κολόνες που μπορούν να επεξεργαστούν.", Control.DefaultBackColor)
            MainToolStrip.Enabled = True
            ErrorMessage = String.Empty
            If Not LoadDistinctColumns(ErrorMessage) Then
                UpdateStatusLabel(1, "⚠Αποτυχία ανάγνωσης μοναδικών εγγραφών Make,Model,Range " & ErrorMessage, Color.IndianRed)
                MainToolStrip.Enabled = False
            Else
                UpdateStatusLabel(1, "Επιτυχής Ανάγνωση μοναδικών εγγραφών από τα πεδία Make,Model,Range.", Control.DefaultBackColor)
                MainToolStrip.Enabled = True
                EditableFuelCode = WorkingModule.FuelCodesCanUserAlterTheCode()
                If EditableFuelCode Is Nothing Then
                    UpdateStatusLabel(1, "⚠Αποτυχία ανάγνωσης κωδικών καυσίμων που επιτρέπεται η μεταβολή. " & ErrorMessage, Color.IndianRed)
                    MainToolStrip.Enabled = False
                Else
                    UpdateStatusLabel(1, "Επιτυχής Ανάγνωση κωδικών καυσίμων που επιτρέπεται η μεταβολή.", Control.DefaultBackColor)
                    MainToolStrip.Enabled = True
                    WorkingModule.IsRelatedToKWatFuelCode = WorkingModule.IsRelatedToKWatFuelCodeFunc()
                    If WorkingModule.IsRelatedToKWatFuelCode Is Nothing Then
                        UpdateStatusLabel(1, "⚠Αποτυχία ανάγνωσης κωδικών καυσίμων που συσχετίζονται με Kwat. " & ErrorMessage, Color.IndianRed)
                        MainToolStrip.Enabled = False
                    Else
                        UpdateStatusLabel(1, "Επιτυχής Ανάγνωση κωδικών καυσίμων που συσχετίζονται με Kwat.", Control.DefaultBackColor)
                        MainToolStrip.Enabled = True
                        EditableCarTypeCode = WorkingModule.CarTypesCodesCanUserAlterTheCode()
                        If EditableCarTypeCode Is Nothing Then
                            UpdateStatusLabel(1, "⚠Αποτυχία ανάγνωσης τύπων οχημάτων που επιτρέπεται η μεταβολή. " & ErrorMessage, Color.IndianRed)
                            MainToolStrip.Enabled = False
                        Else
                            UpdateStatusLabel(1, "Επιτυχής Ανάγνωση των τύπων οχημάτων που επιτρέπεται η μεταβολή.", Control.DefaultBackColor)
                            MainToolStrip.Enabled = True
                            ' Cell selections start empty, and the grid is left unbound until data
                            ' is loaded.
                            UserSelectionsOnCellsDictionary = New Dictionary(Of Integer, CarRulesClass)()
                            NewDataAVGView.DataSource = Nothing
                            ' A missing connection only writes a warning; loading carries on.
                            If Not WorkingModule.IsInternetActive() Then UpdateStatusLabel(1, "⚠No Internet Connection ! ", Color.IndianRed)
                            LoadedDailyTaxDates = WorkingModule.LoadUniqueDatesIntoSet()
                            ' The calendar button is built only once. On a later pass the existing
                            ' calendar just has its bolded dates replaced, so no second button is
                            ' inserted.
                            If Not _calendarSetupDone Then
                                SetupCalendarButton()
                                _calendarSetupDone = True
                            Else
                                CalendarDailyTax.RemoveAllBoldedDates()
                                If LoadedDailyTaxDates.Count > 0 Then
                                    ' .Date drops the time part, so a value of 14:30 on some day
                                    ' bolds that whole day.
                                    CalendarDailyTax.BoldedDates = LoadedDailyTaxDates.Select(Function(d) d.Date).ToArray()
                                End If
                                CalendarDailyTax.UpdateBoldedDates()
                            End If
                            ' Queued window messages, such as repaints of the status label and
                            ' toolbar, are processed before the label is cleared.
                            Application.DoEvents()
                            StatusLabel.Text = ""
                            Me.Cursor = SavedCursor
                        End If
                    End If
                End If
            End If
        End If
        Me.Cursor = SavedCursor
    End Sub

    ''' <summary>
    ''' Rebuilds the dictionary from empty. For each editable column whose PreloadDistinctDataTable
    ''' is True (Nothing or False skips it), it fetches distinct values as a DataTable using the
    ''' lower-cased name and stores the table under the upper-cased name, so Make becomes MAKE. Two
    ''' names differing only in case map to one key, and Add then throws. Any exception stops the
    ''' loop, returns False and puts the message in ErrorMessage. Tables added before the failure
    ''' remain.
    ''' </summary>
    Public Function LoadDistinctColumns(ByRef ErrorMessage As String) As Boolean
        Dim Result As Boolean = True
        Try
            DistinctMakeModelRangeDictionary = New Dictionary(Of String, DataTable)()
            For Each kvp As KeyValuePair(Of String, DailyTaxEditableFieldsClass) In WorkingModule.DailyTaxEditableFieldsObject.DailyTaxEditableFieldsDict
                Dim ColumnName As String = kvp.Key
                Dim EditableField As DailyTaxEditableFieldsClass = kvp.Value
                If EditableField.PreloadDistinctDataTable.HasValue AndAlso EditableField.PreloadDistinctDataTable.Value Then
                    Dim DistinctTable As DataTable = WorkingModule.GetUniqueImportedFromColumns(Nothing, ColumnName.ToLower())
                    DistinctMakeModelRangeDictionary.Add(ColumnName.ToUpper(), DistinctTable)
                End If
            Next
        Catch ex As Exception
            Result = False
            ErrorMessage = ex.Message
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' Setting the property raises the event even when the value is unchanged, so the grid styling
    ''' is reapplied on every set.
    ''' </summary>
    Public Property DoesTheRuleCodeIsBeenExecuted As Boolean
        Get
            Return _DoesTheRuleCodeIsBeenExecuted
        End Get
        Set(value As Boolean)
            _DoesTheRuleCodeIsBeenExecuted = value
            RaiseEvent DoesTheRuleCodeIsBeenExecutedEvent(value)
        End Set
    End Property

    ''' <summary>
    ''' When True, Selected cells become editable with normal text on light coral; when False, they
    ''' are read-only with gray text on light gray. The new-row placeholder is skipped.
    ''' _suppressHandlers stays True during the restyle and is cleared on both paths. HighlightRows
    ''' runs only when the grid has a Selected check-box column, and only after the flag is cleared.
    ''' </summary>
    Private Sub DoesTheRuleCodeIsBeenExecutedEventSub(newValue As Boolean)
        _suppressHandlers = True
        SelectAllCHK.Enabled = newValue
        Dim SelectedColumn As DataGridViewCheckBoxColumn = TryCast(NewDataAVGView.Columns("Selected"), DataGridViewCheckBoxColumn)
        If SelectedColumn Is Nothing Then
            _suppressHandlers = False
        Else
            For Each row As DataGridViewRow In NewDataAVGView.Rows
                If Not row.IsNewRow Then
                    row.Cells("Selected").ReadOnly = Not newValue
                    row.Cells("Selected").Style.ForeColor = If(newValue, SystemColors.ControlText, Color.Gray)
                    row.Cells("Selected").Style.BackColor = If(newValue, Color.LightCoral, Color.LightGray)
                End If
            Next
            _suppressHandlers = False
            ' _SelectedDateFromDailyTax is wrapped in a Nullable that always has a value here.
            HighlightRows(NewDataAVGView, "NoCorrelationIsNeeded", New Nullable(Of DateTime)(_SelectedDateFromDailyTax))
        End If
    End Sub

    ''' <summary>
    ''' Hosts a MonthCalendar that allows one selected date inside an auto-closing drop-down; a
    ''' click opens it just below the toolbar. LoadedDailyTaxDates must already be loaded, because
    ''' the bolded dates are read from it. The button is placed right after ToolStripSeparator1, or
    ''' at the end of the toolbar if that separator is not among its items.
    ''' </summary>
    Private Sub SetupCalendarButton()
        btnCalendar = New ToolStripDropDownButton("📅")
        CalendarDailyTax = New MonthCalendar() With {.MaxSelectionCount = 1}
        ' With AutoSize off, the fixed 230 by 160 size is kept instead of being recomputed from
        ' the calendar.
        Dim host As New ToolStripControlHost(CalendarDailyTax) With {.AutoSize = False, .Size = New Size(230, 160)}
        dd = New ToolStripDropDown() With {.AutoClose = True}
        dd.Items.Add(host)
        AddHandler btnCalendar.Click, Sub(sender2 As Object, e2 As EventArgs)
                                          dd.Show(MainToolStrip, 0, MainToolStrip.Height)
                                      End Sub
        CalendarDailyTax.RemoveAllBoldedDates()
        If LoadedDailyTaxDates.Count > 0 Then
            CalendarDailyTax.BoldedDates = LoadedDailyTaxDates.Select(Function(d) d.Date).ToArray()
        End If
        CalendarDailyTax.UpdateBoldedDates()
        Dim idx As Integer = MainToolStrip.Items.IndexOf(ToolStripSeparator1)
        If Not (idx < 0) Then
            MainToolStrip.Items.Insert(idx + 1, btnCalendar)
        Else
            MainToolStrip.Items.Add(btnCalendar)
        End If
    End Sub

    ''' <summary>
    ''' Opens the calendar at the button's lower-left corner once the form is visible. Does nothing
    ''' if the load chain stopped before the calendar was built.
    ''' </summary>
    Private Sub MainForm_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        If dd Is Nothing OrElse btnCalendar Is Nothing Then Return
        Dim bounds As Rectangle = btnCalendar.Bounds
        dd.Show(MainToolStrip, New Point(bounds.Left, bounds.Bottom))
    End Sub

    Private Sub SuspendPainting(ctrl As Control)
        ' With WM_SETREDRAW set to 0, the control stops repainting until ResumePainting is called.
        ' user32 is Windows' own; elsewhere (Mono) painting is not suspended.
        If Environment.OSVersion.Platform = PlatformID.Win32NT Then SendMessage(ctrl.Handle, WM_SETREDRAW, 0, 0)
    End Sub

    Private Sub ResumePainting(ctrl As Control)
        If Environment.OSVersion.Platform = PlatformID.Win32NT Then SendMessage(ctrl.Handle, WM_SETREDRAW, 1, 0)
        ' Invalidate and then Refresh repaint at once everything that was skipped while painting
        ' was off.
        ctrl.Invalidate()
        ctrl.Refresh()
    End Sub

    ''' <summary>
    ''' DoubleBuffered is not public on DataGridView, so it is set through reflection with NonPublic
    ''' instance binding. Drawing off-screen first reduces flicker when many cells change.
    ''' </summary>
    Private Sub EnableDoubleBuffering(dgv As DataGridView)
        Dim prop As PropertyInfo = GetType(DataGridView).GetProperty("DoubleBuffered", BindingFlags.Instance Or BindingFlags.NonPublic)
        prop.SetValue(dgv, True, Nothing)
    End Sub

End Class
