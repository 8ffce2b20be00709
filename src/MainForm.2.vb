' Loads the reference data the grid work needs at start-up (car relations, web search strings,
' editable-field definitions, distinct column values, editable fuel and vehicle-type codes, and
' fuel codes tied to kW), one step after another. The chain stops at the first failure, shows a
' red warning in the first status label and disables the tool strip. When every step succeeds, a
' tool-strip calendar drop-down is built once, with the already loaded dates bolded, and the Shown
' handler opens it when the form first appears. Setting the rule-execution property raises an
' event whose handler locks or unlocks the grid's selection checkboxes. Helpers for suspending
' painting and double-buffering grids sit alongside.
Imports System
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.SqlClient
Imports Renci.SshNet
Imports Zuby.ADGV
Imports System.ComponentModel
Imports System.Drawing
Imports OfficeOpenXml
Imports ExcelDataReader
Imports HtmlAgilityPack
Imports VehicleStats.WorkingModule


''' <summary>
''' Κυρίως Φόρμα της Εφαρμογής
''' </summary>
Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Text = "Φόρμα συσχετίσεων : " & System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.Major.ToString() & "." & System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.Minor.ToString() & "." & System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.Build.ToString() & "." & System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.Revision.ToString()


        Dim RecheckOriginalValue As Boolean = True
        ' The cursor is saved before the wait cursor is set. It is restored at the end of the
        ' success path and again after the whole chain, so every failure branch also gets it back.
        SavedCursor = Cursor
        Cursor = Cursors.WaitCursor

        ' The handler is subscribed before anything can set DoesTheRuleCodeIsBeenExecuted, so the
        ' first change already reaches the checkbox handler.
        AddHandler DoesTheRuleCodeIsBeenExecutedEvent, AddressOf DoesTheRuleCodeIsBeenExecutedEventSub

        CarRelationDictionary = GetCarRelations()

        SeekingStringsFromwebtaoTuple = WorkingModule.LoadSeekingTuple(My.Settings.VehicleStatsConnectionString)

        InitializeToolStrip()

        UpdateStatusLabel(1, "", Windows.Forms.Control.DefaultBackColor)
        UpdateStatusLabel(2, "", Windows.Forms.Control.DefaultBackColor)

        DailyTaxEditableFieldsObject = New DailyTaxEditableFieldsClass

        ' Each load below sits inside the previous one's success branch, so a failure ends the
        ' chain there: the status label keeps that reason and the tool strip stays disabled.
        If DailyTaxEditableFieldsObject.LoadEditableFields(My.Settings.VehicleStatsConnectionString) = False Then
            UpdateStatusLabel(1, "⚠" & DailyTaxEditableFieldsObject.ErrorMessage, Color.IndianRed)
            MainToolStrip.Enabled = False
        Else
            UpdateStatusLabel(1, "Επιτυχής Ανάγνωση επεξεργάσιμων πεδίων από τον πίνακα για τις κολόνες που μπορούν να επεξεργαστούν.", Windows.Forms.Control.DefaultBackColor)
            MainToolStrip.Enabled = True

            Dim ErrorMessage As String = String.Empty
            ' Φόρτωσε Τα άνω και κάτω για το dataview στο Autoallagikartadrop.
            If LoadDistinctColumns(ErrorMessage:=ErrorMessage) = False Then
                UpdateStatusLabel(1, "⚠Αποτυχία ανάγνωσης μοναδικών εγγραφών Make,Model,Range " & ErrorMessage, Color.IndianRed)
                MainToolStrip.Enabled = False
            Else
                UpdateStatusLabel(1, "Επιτυχής Ανάγνωση μοναδικών εγγραφών από τα πεδία Make,Model,Range.", Windows.Forms.Control.DefaultBackColor)
                MainToolStrip.Enabled = True

                ' This lookup and the next two report failure by returning Nothing rather than
                ' False.
                EditableFuelCode = FuelCodesCanUserAlterTheCode()
                If EditableFuelCode Is Nothing Then
                    UpdateStatusLabel(1, "⚠Αποτυχία ανάγνωσης κωδικών καυσίμων που επιτρέπεται η μεταβολή. " & ErrorMessage, Color.IndianRed)
                    MainToolStrip.Enabled = False
                Else
                    UpdateStatusLabel(1, "Επιτυχής Ανάγνωση κωδικών καυσίμων που επιτρέπεται η μεταβολή.", Windows.Forms.Control.DefaultBackColor)
                    MainToolStrip.Enabled = True

                    IsRelatedToKWatFuelCode = IsRelatedToKWatFuelCodeFunc()
                    If IsRelatedToKWatFuelCode Is Nothing Then
                        UpdateStatusLabel(1, "⚠Αποτυχία ανάγνωσης κωδικών καυσίμων που συσχετίζονται με Kwat. " & ErrorMessage, Color.IndianRed)
                        MainToolStrip.Enabled = False
                    Else
                        UpdateStatusLabel(1, "Επιτυχής Ανάγνωση κωδικών καυσίμων που συσχετίζονται με Kwat.", Windows.Forms.Control.DefaultBackColor)
                        MainToolStrip.Enabled = True

                        EditableCarTypeCode = CarTypesCodesCanUserAlterTheCode()
                        If EditableCarTypeCode Is Nothing Then
                            UpdateStatusLabel(1, "⚠Αποτυχία ανάγνωσης τύπων οχημάτων που επιτρέπεται η μεταβολή. " & ErrorMessage, Color.IndianRed)
                            MainToolStrip.Enabled = False
                        Else
                            UpdateStatusLabel(1, "Επιτυχής Ανάγνωση των τύπων οχημάτων που επιτρέπεται η μεταβολή.", Windows.Forms.Control.DefaultBackColor)
                            MainToolStrip.Enabled = True
                            ' Per-row user selections start empty and the grid is unbound, so no
                            ' earlier rows or selections stay on screen.
                            UserSelectionsOnCellsDictionary = New Dictionary(Of Integer, CarRulesClass)
                            Me.NewDataAVGView.DataSource = Nothing

                            ' A missing connection only writes a warning; unlike the failures
                            ' above, it neither disables the tool strip nor stops loading.
                            If Not IsInternetActive() Then
                                UpdateStatusLabel(1, "⚠No Internet Connection ! ", Color.IndianRed)
                            End If

                            LoadedDailyTaxDates = LoadUniqueDatesIntoSet()
                            ' The calendar button is built only on the first successful load.
                            ' Later loads only refresh the bolded days, so a second button is
                            ' never inserted into the tool strip.
                            If Not _calendarSetupDone Then
                                SetupCalendarButton()
                                _calendarSetupDone = True
                            Else
                                CalendarDailyTax.RemoveAllBoldedDates()
                                If LoadedDailyTaxDates.Count > 0 Then
                                    CalendarDailyTax.BoldedDates = LoadedDailyTaxDates.Select(Function(d) d.Date).ToArray()
                                End If
                                CalendarDailyTax.UpdateBoldedDates()
                            End If

                            ' Pending window messages are processed so the status updates get
                            ' painted before the label is cleared.
                            Application.DoEvents()
                            StatusLabel.Text = ""
                            Cursor = SavedCursor



                        End If
                    End If
                End If
            End If
        End If
        Cursor = SavedCursor
    End Sub

    ''' <summary>
    ''' Φορτώνει Τα άνω κάτω για το Dataview στο Autoallagikartadrop
    ''' </summary>
    ''' <returns></returns>
    Function LoadDistinctColumns(ByRef ErrorMessage As String) As Boolean
        ' Rebuilds DistinctMakeModelRangeDictionary from scratch. For each editable field flagged
        ' PreloadDistinctDataTable, the distinct values are fetched with the field name passed in
        ' lower case and stored under it in upper case; e.g. field Make is queried as make and
        ' stored as MAKE. Any exception returns False with its message and leaves the dictionary
        ' partly filled. This includes the Add failing for two field names that differ only in
        ' case.
        Dim Result As Boolean = True
        Dim DistinctDataTable As DataTable = Nothing

        Try
            ' Dictionary für evtl. spätere Zwecke - z. B. zur Übergabe an Filter-Combos
            DistinctMakeModelRangeDictionary = New Dictionary(Of String, DataTable)()

            For Each kvp In DailyTaxEditableFieldsObject.DailyTaxEditableFieldsDict
                Dim fieldKey As String = kvp.Key
                Dim fieldObj As DailyTaxEditableFieldsClass = kvp.Value

                ' Wenn das Objekt für das Vorladen von Distinct-Spalten aufgezeichnet wurde...
                If fieldObj.PreloadDistinctDataTable.HasValue AndAlso fieldObj.PreloadDistinctDataTable.Value Then


                    ' In diesem Fall verwenden wir den Feldnamen als Kolonnenname in der DB für die Abfrage
                    DistinctDataTable = WorkingModule.GetUniqueImportedFromColumns(
                        Nothing,
                        fieldKey.ToLower()
                    )

                    ' Und fügen ihn ins Dictionary ein
                    DistinctMakeModelRangeDictionary.Add(fieldKey.ToUpper(), DistinctDataTable)

                End If
            Next

        Catch Exception As Exception
            Result = False : ErrorMessage = Exception.Message
        End Try

        Return Result
    End Function

    Public Property DoesTheRuleCodeIsBeenExecuted As Boolean
        Get
            Return _DoesTheRuleCodeIsBeenExecuted
        End Get
        Set(value As Boolean)
            _DoesTheRuleCodeIsBeenExecuted = value
            ' The event is raised on every set, even when the value does not change, so the grid
            ' is restyled each time.
            RaiseEvent DoesTheRuleCodeIsBeenExecutedEvent(value)
        End Set
    End Property

    ''' <summary>
    ''' Wird getriggert, wenn Autodrop übernommen wird. - Die die Coderegelnapplied auf true gesetzt wird.
    ''' </summary>
    ''' <param name="newValue"></param>
    Private Sub DoesTheRuleCodeIsBeenExecutedEventSub(newValue As Boolean)
        ' _suppressHandlers stays True while the cells are changed and is cleared on both exits,
        ' the early one and the normal one.
        _suppressHandlers = True

        Me.SelectAllCHK.Enabled = newValue

        'deaktiviere gleich die Checkboxen im Grid
        Dim SetOfValidRows As DataGridViewCheckBoxColumn = TryCast(Me.NewDataAVGView.Columns("Selected"), DataGridViewCheckBoxColumn)
        ' Without a Selected checkbox column in the grid, only the select-all checkbox follows the
        ' new value.
        If SetOfValidRows Is Nothing Then
            _suppressHandlers = False
            Exit Sub
        End If

        For Each row As DataGridViewRow In Me.NewDataAVGView.Rows

            ' The new-row placeholder is skipped because it holds no data row.
            If row.IsNewRow Then
                Continue For
            End If

            ' For False the checkbox cells become read-only with gray text on light gray; for True
            ' they become editable on a light coral background.
            row.Cells("Selected").ReadOnly = Not newValue
            row.Cells("Selected").Style.ForeColor = If(newValue, SystemColors.ControlText, Color.Gray)
            row.Cells("Selected").Style.BackColor = If(newValue, Color.LightCoral, Color.LightGray)

        Next
        _suppressHandlers = False

        ' Row highlighting is redone after the flag is cleared. It is passed the
        ' NoCorrelationIsNeeded column name and _SelectedDateFromDailyTax.
        HighlightRows(NewDataAVGView, "NoCorrelationIsNeeded", _SelectedDateFromDailyTax)

    End Sub

    ''' <summary>
    ''' Called once from MainForm_Load after LoadedDailyTaxDates is filled. It builds the calendar
    ''' drop-down, bolds those dates, and places the button right after ToolStripSeparator1, or at
    ''' the end of the tool strip when that separator is not in it.
    ''' </summary>
    Private Sub SetupCalendarButton()
        ' Button erzeugen
        btnCalendar = New ToolStripDropDownButton("📅")

        ' Kalender selbst erstellen
        CalendarDailyTax = New MonthCalendar() With {
        .MaxSelectionCount = 1
    }
        ' In einen Host einbetten, damit es im DropDown erscheint
        Dim host As New ToolStripControlHost(CalendarDailyTax) With {
        .AutoSize = False,
        .Size = New Size(230, 160)
    }
        ' Dropdown aufbauen
        dd = New ToolStripDropDown() With {
        .AutoClose = True
    }
        ' AutoSize is off on the host, so the calendar keeps the fixed 230 by 160 size inside the
        ' drop-down.
        dd.Items.Add(host)

        ' Klick öffnet das Dropdown unter dem Button
        AddHandler btnCalendar.Click, Sub(sender2, e2)
                                          ' A click opens the drop-down at the tool strip's left
                                          ' edge, just below its bottom, rather than aligned with
                                          ' the button.
                                          dd.Show(MainToolStrip, 0, MainToolStrip.Height)
                                      End Sub

        ' Fette Tage setzen:
        ' deine Menge von DateTime (HashSet(Of Date))
        CalendarDailyTax.RemoveAllBoldedDates()
        ' Without loaded dates the bold list stays empty after RemoveAllBoldedDates. Taking .Date
        ' drops any time part, so each day is bolded by its date alone.
        If LoadedDailyTaxDates.Count > 0 Then
            CalendarDailyTax.BoldedDates = LoadedDailyTaxDates.Select(Function(d) d.Date).ToArray()
        End If

        ' Aktualisiere den Kalender, damit die Boldings angezeigt werden
        CalendarDailyTax.UpdateBoldedDates()

        Dim sepIndex = MainToolStrip.Items.IndexOf(ToolStripSeparator1)
        If sepIndex >= 0 Then
            MainToolStrip.Items.Insert(sepIndex + 1, btnCalendar)
        Else
            MainToolStrip.Items.Add(btnCalendar)
        End If
    End Sub

    ''' <summary>
    ''' Runs when the form is first displayed. If Load stopped before the calendar was built, dd and
    ''' btnCalendar are Nothing and nothing opens; otherwise the drop-down opens at the button's
    ''' bottom-left corner in tool-strip coordinates.
    ''' </summary>
    Private Sub MainForm_Shown(sender As Object, e As EventArgs) Handles Me.Shown

        ' dd nur Anzeigen wenn nicht leer. =null

        If dd Is Nothing OrElse btnCalendar Is Nothing Then Return
        ' Definiert die linke obere Ecke relativ zum Button
        Dim r = btnCalendar.Bounds
        ' Öffnet das Dropdown unter dem Button
        dd.Show(MainToolStrip, New Point(r.Left, r.Bottom))

    End Sub

    ''' <summary>
    ''' Must be paired with ResumePainting on the same control; until then the control does not
    ''' redraw.
    ''' </summary>
    Private Sub SuspendPainting(ctrl As Control)
        ' WM_SETREDRAW mit 0 = aus
        SendMessage(ctrl.Handle, WM_SETREDRAW, 0, 0)
    End Sub

    Private Sub ResumePainting(ctrl As Control)
        ' WM_SETREDRAW mit 1 = ein
        SendMessage(ctrl.Handle, WM_SETREDRAW, 1, 0)
        ' Jetzt einmal ordentlich neu zeichnen
        ctrl.Invalidate()
        ' Invalidate and Refresh together force an immediate full repaint, because changes made
        ' while redraw was off were never drawn.
        ctrl.Refresh()
    End Sub

    ''' <summary>
    ''' DoubleBuffered is a protected member of Control, so it is set through reflection with
    ''' non-public instance binding. This is the usual way to cut flicker when a grid repaints
    ''' often.
    ''' </summary>
    Private Sub EnableDoubleBuffering(ByVal dgv As DataGridView)
        ' 1) Property per Reflection holen
        Dim pi As System.Reflection.PropertyInfo =
        GetType(DataGridView).GetProperty(
            "DoubleBuffered",
            Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic
        )

        ' 2) Wert auf True setzen
        pi.SetValue(dgv, True, Nothing)
    End Sub
End Class
