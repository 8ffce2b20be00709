' Handles mouse-down on the NewDataAVGView grid. It refuses rows already changed by a rule and,
' once a selection window exists, refuses columns not found in the editable-fields dictionary. For
' an editable cell it gathers the row's vehicle attributes and runs a column-specific stored
' procedure to fetch candidate values. The result table and a SelectionFormClass settings object
' go to one shared SelectionForm placed under the cell, whose ValuePicked event is routed to
' OnSelectionValuePicked. SelectionFormInstance and _lastRightClickedCell persist across clicks,
' and a second handler re-applies row highlighting after each data binding unless
' _suppressHandlers is set.
Imports Microsoft.Web.WebView2.Core
Imports ExcelDataReader
Imports System.Data.SqlClient



Partial Public Class MainForm
    Inherits Form

    ' Class-level variable within MainForm



#Region "Context Menu Functions"


#Region "Alternative Function"
    ''' <summary>
    ''' Runs for any mouse button, but only left and right clicks on a real cell can lead to the
    ''' window. Everything sits inside one Try, so any failure ends as a status-label message.
    ''' </summary>
    Private Sub NewDataAVGView_CellMouseDown(sender As Object, e As DataGridViewCellMouseEventArgs) Handles NewDataAVGView.CellMouseDown

        ' Stays empty for the fuel-code and vehicle-code columns, which run no query, so the
        ' window then receives an empty table. ResultDt below is this same variable, because VB
        ' names are case-insensitive.
        Dim resultdt As New DataTable
        Dim WorkingTablename As String = String.Empty
        Dim infosusingWEBpageGet As String = String.Empty
        Dim RetrieveSeekingValueFromWEBpageGet As Boolean = False

        Dim ShowMessageBool As Boolean = True
        Dim WhatIsChanged As New Tuple(Of Boolean, Boolean, Boolean, Boolean, Boolean, Boolean, Boolean)(True, True, True, True, True, True, True)

        Dim dailyTaxEditableFields As New DailyTaxEditableFieldsClass
        Dim SelectionFormObject As New SelectionFormClass


        ' -1 means no rule was applied. An empty or whitespace RuleID cell also maps to -1, while
        ' a value such as "12" gives 12 and blocks the edit.
        Dim RuleIDCellValue As Integer = -1
        Try
            ' RowIndex -1 is the column header row, which has no RuleID to read.
            If e.RowIndex <> -1 Then 'RuleID
                RuleIDCellValue = If(String.IsNullOrEmpty(NewDataAVGView.Rows(e.RowIndex).Cells("RuleID").Value.ToString().Trim), -1, CInt(NewDataAVGView.Rows(e.RowIndex).Cells("RuleID").Value))
            End If

            ' Rows already changed by a rule are locked: the warning names the rule and the
            ' handler stops before any window logic. Otherwise the status text is cleared.
            If RuleIDCellValue <> -1 Then
                UpdateStatusLabel(1, $"⚠ Δεν επιτρέπεται μεταβολή των στοιχείων που έχουν αλλάξει βάση του κανόνα : {RuleIDCellValue.ToString}", Color.LightCoral)
                Exit Sub
            Else
                UpdateStatusLabel(1, "", Control.DefaultBackColor)
            End If


            ' This editability check only runs while a selection window exists, so a right click
            ' made before any window has opened skips it.
            If e.RowIndex >= 0 AndAlso e.ColumnIndex >= 0 AndAlso SelectionFormInstance IsNot Nothing Then
                Dim column = NewDataAVGView.Columns(e.ColumnIndex)
                ' The test is a substring match: a clicked column named "Model" becomes "MODEL"
                ' and passes if any dictionary key merely contains "MODEL", not only a key equal
                ' to it.
                Dim validcolumnname = column.Name

                ' Determine if the selected column exists within DailyTaxEditableFieldsDict
                If Not WorkingModule.DailyTaxEditableFieldsObject.DailyTaxEditableFieldsDict.Keys.Any(Function(key) key.Contains(validcolumnname.Trim.ToUpper())) Then
                    UpdateStatusLabel(1, $"⚠Η κολώνα '{validcolumnname}' δεν είναι επεξεργάσιμη για αλλαγή στοιχείων ! ", Color.LightCyan)
                    ' Simulate cell click
                    Dim tempEventArgs As New DataGridViewCellEventArgs(e.ColumnIndex, e.RowIndex)
                    ' Non-editable columns fall back to ordinary click handling by calling the
                    ' CellClick handler with equivalent arguments, and the selection window is
                    ' left untouched.
                    NewDataAVGView_CellClick(Me.NewDataAVGView, tempEventArgs)
                    Exit Sub
                Else
                    UpdateStatusLabel(1, $"Επιλογή για επεξεργασία κολώνα : {validcolumnname}", Control.DefaultBackColor)
                End If

            End If



            ' Decision table: a left click on a cell shows the window only if one already exists
            ' and is not disposed. A right click on a cell always shows it. Header clicks and
            ' other buttons never do.
            Dim ShowSelectionFormWhenLeftClickIsPressed As Boolean
            Dim ShowSelectionFormWhenRightClick As Boolean
            Dim ShowSelectionForm As Boolean
            If (e.Button = MouseButtons.Left And (e.RowIndex >= 0 And e.ColumnIndex >= 0)) Then
                If (SelectionFormInstance Is Nothing OrElse SelectionFormInstance.IsDisposed) Then
                    ShowSelectionFormWhenLeftClickIsPressed = False
                Else
                    ' Both outcomes set True, so whether this is the same cell as the previous one
                    ' does not change the result.
                    If Object.ReferenceEquals(NewDataAVGView.Rows(e.RowIndex).Cells(e.ColumnIndex), _lastRightClickedCell) Then
                        ShowSelectionFormWhenLeftClickIsPressed = True
                    Else
                        ShowSelectionFormWhenLeftClickIsPressed = True
                    End If
                End If

            Else
                ' When the left-click branch runs, this flag keeps its default False, and the
                ' reverse also holds, so the combination below amounts to an OR of the two flags.
                If (e.Button = MouseButtons.Right And (e.RowIndex >= 0 And e.ColumnIndex >= 0)) Then
                    ShowSelectionFormWhenRightClick = True

                Else
                    ShowSelectionFormWhenRightClick = False
                End If
            End If

            If ShowSelectionFormWhenLeftClickIsPressed Then
                ShowSelectionForm = ShowSelectionFormWhenLeftClickIsPressed
            Else
                If ShowSelectionFormWhenRightClick Then
                    ShowSelectionForm = ShowSelectionFormWhenRightClick
                Else
                    ShowSelectionForm = False
                End If
            End If

            If ShowSelectionForm Then
                ' Remembered at form level across clicks. The current cell and the whole row are
                ' selected so the user sees which row the window refers to.
                _lastRightClickedCell = NewDataAVGView.Rows(e.RowIndex).Cells(e.ColumnIndex)

                NewDataAVGView.CurrentCell = _lastRightClickedCell
                ' Select the entire row
                NewDataAVGView.Rows(e.RowIndex).Selected = True
                Dim SelectedRow As System.Windows.Forms.DataGridViewRow = NewDataAVGView.Rows(e.RowIndex)


                ' Highlight the selected cell and row
                NewDataAVGView.CurrentCell = NewDataAVGView.Rows(e.RowIndex).Cells(e.ColumnIndex)

                ' Select the entire row
                NewDataAVGView.Rows(e.RowIndex).Selected = True

                ' Get the bounds of the selected cell
                Dim cellRectangle As Rectangle = NewDataAVGView.GetCellDisplayRectangle(e.ColumnIndex, e.RowIndex, True)

                ' The anchor is the cell's bottom-left corner, converted to screen coordinates and
                ' then moved 10 pixels lower so the window opens just below the cell.
                Dim location As New Point(cellRectangle.Left, cellRectangle.Bottom)

                ' Convert the location to screen coordinates
                Dim screenLocation As Point = NewDataAVGView.PointToScreen(location)

                ' Offset the location to fit the screen, if necessary
                screenLocation.Offset(0, 10) ' Adjust the offset as needed


                'Retrieving Values
                Dim KODIKOS_OXIMATOSStringValue As String = Convert.ToString(NewDataAVGView.Rows(e.RowIndex).Cells("Κωδικός Οχήματος").Value).Trim
                Dim ModelStringValue As String = Convert.ToString(NewDataAVGView.Rows(e.RowIndex).Cells("Model").Value).Trim
                Dim MakeStringValue As String = Convert.ToString(NewDataAVGView.Rows(e.RowIndex).Cells("Make").Value).Trim


                ' A blank fuel code becomes -1; for example " 7 " trims to "7" and gives 7.
                Dim Fuel As Integer? = If(String.IsNullOrEmpty(NewDataAVGView.Rows(e.RowIndex).Cells("Κωδικός Καυσίμου").Value.ToString().Trim), -1, CInt(NewDataAVGView.Rows(e.RowIndex).Cells("Κωδικός Καυσίμου").Value))

                ' The factory code must parse as an integer; a non-numeric value makes CInt throw,
                ' and the outer Catch turns that into a status message.
                Dim FACTORY As String = NewDataAVGView.Rows(e.RowIndex).Cells("Κωδικός Εργοστασίου").Value
                Dim COUNTRYFACTORY As Integer? = CInt(FACTORY.ToString)
                Dim RangeStringValue As String = Convert.ToString(NewDataAVGView.Rows(e.RowIndex).Cells("Range").Value).Trim



                Dim MinistryWordSelection As String = String.Empty
                ' SeekingColumnName is the grid's internal column name, while SeekingColumn in
                ' each branch comes from the header text, upper-cased for dictionary lookups.
                Dim SeekingColumnName = NewDataAVGView.Columns(e.ColumnIndex).Name

                ' Item1 holds the clicked value, followed by factory, fuel, make, model and range
                ' as strings. The fuel and vehicle-code branches fill only Item1.
                Dim SeekingInputValues As New Tuple(Of String, String, String, String, String, String)("", "", "", "", "", "")
                Dim SeekingColumn As String = String.Empty 'Alias
                Dim WorkingColumnAlias As String = String.Empty
                If NewDataAVGView.Columns(e.ColumnIndex).HeaderText = "Model" Or NewDataAVGView.Columns(e.ColumnIndex).Name = "Model" Then
                    SeekingColumn = NewDataAVGView.Columns(e.ColumnIndex).HeaderText.ToUpper.Trim
                    WorkingColumnAlias = "Μοντέλου"
                    ' The tuple is built before any filter is switched off, so it carries the
                    ' row's original factory and fuel codes; an empty fuel cell shows as -1.
                    SeekingInputValues = New Tuple(Of String, String, String, String, String, String)(ModelStringValue, COUNTRYFACTORY.Value, Fuel.Value, MakeStringValue, ModelStringValue, RangeStringValue)

                    ' Per-column settings can switch filters off. A flag that is explicitly False
                    ' sets that filter to Nothing, while a flag that is True or unset keeps the
                    ' row value. For example, SeekingFuelCode = False sends Fuel as Nothing to the
                    ' procedure.
                    If WorkingModule.DailyTaxEditableFieldsObject.DailyTaxEditableFieldsDict.Keys.Any(Function(Key) Key.Contains(SeekingColumn)) Then
                        dailyTaxEditableFields = WorkingModule.DailyTaxEditableFieldsObject.DailyTaxEditableFieldsDict(SeekingColumn.Trim.ToUpper())

                        COUNTRYFACTORY = If(dailyTaxEditableFields.SeekingFactoryCode.HasValue AndAlso dailyTaxEditableFields.SeekingFactoryCode.Value = False, Nothing, COUNTRYFACTORY)
                        Fuel = If(dailyTaxEditableFields.SeekingFuelCode.HasValue AndAlso dailyTaxEditableFields.SeekingFuelCode.Value = False, Nothing, Fuel)
                        ' The search word itself, here the model text, can also be switched off.
                        ' Without a dictionary entry it stays an empty string.
                        MinistryWordSelection = If(dailyTaxEditableFields.SeekingMinistryWord.HasValue AndAlso dailyTaxEditableFields.SeekingMinistryWord.Value = False, Nothing, ModelStringValue)
                        MakeStringValue = If(dailyTaxEditableFields.SeekingMakeCode.HasValue AndAlso dailyTaxEditableFields.SeekingMakeCode.Value = False, Nothing, MakeStringValue)
                        ModelStringValue = If(dailyTaxEditableFields.SeekingModelCode.HasValue AndAlso dailyTaxEditableFields.SeekingModelCode.Value = False, Nothing, ModelStringValue)
                        RangeStringValue = If(dailyTaxEditableFields.SeekingRangeCode.HasValue AndAlso dailyTaxEditableFields.SeekingRangeCode.Value = False, Nothing, RangeStringValue)
                    End If

                    ' Looks up, by the row's UniqueID, which attributes were already fixed. Item2
                    ' is read as make fixed and Item4 as range fixed.
                    Dim WhatIsChanged45 As Tuple(Of Boolean, Boolean, Boolean, Boolean, Boolean) = GetWhatIsChanged(NewDataAVGView.Rows(e.RowIndex).Cells("UniqueID").Value)
                    Dim IsRangeFixed As Boolean = WhatIsChanged45.Item4
                    Dim IsMakeFixed As Boolean = WhatIsChanged45.Item2

                    ExecutionError = String.Empty

                    ' With both make and range fixed, fuel, make and range are re-read directly
                    ' from the grid, so flags that nulled them are ignored and the search stays
                    ' tied to this row's values. Otherwise the possibly nulled filters are passed.
                    If IsRangeFixed And IsMakeFixed Then 'Εάν έχει οριστεί Range και ο Κατασκευαστής (Make) οποτε για να μην ψάξει και αλλού,δεν θα πάρει ολα τα αποτελέσματα αλλά μόνο τα 

                        ResultDt = ExecuteSPToDataTable(ExecutionError, "SeekingModelSP", "SeekingModel", MinistryWordSelection, "GivingCOUNTRYFACTORY", COUNTRYFACTORY, "GivingFuel", If(String.IsNullOrEmpty(NewDataAVGView.Rows(e.RowIndex).Cells("Κωδικός Καυσίμου").Value.ToString().Trim), -1, CInt(NewDataAVGView.Rows(e.RowIndex).Cells("Κωδικός Καυσίμου").Value)), "GivingMake", Convert.ToString(NewDataAVGView.Rows(e.RowIndex).Cells("Make").Value).Trim, "GivingRange", Convert.ToString(NewDataAVGView.Rows(e.RowIndex).Cells("Range").Value).Trim, "GivingCarType", KODIKOS_OXIMATOSStringValue _
                                                        , "IsRangeFixed", IsRangeFixed, "IsMakeFixed", IsMakeFixed)
                    Else

                        ResultDt = ExecuteSPToDataTable(ExecutionError, "SeekingModelSP", "SeekingModel", MinistryWordSelection, "GivingCOUNTRYFACTORY", COUNTRYFACTORY, "GivingFuel", Fuel, "GivingMake", MakeStringValue, "GivingRange", RangeStringValue, "GivingCarType", KODIKOS_OXIMATOSStringValue, "IsRangeFixed", IsRangeFixed, "IsMakeFixed", IsMakeFixed)

                    End If
                    ' ExecutionError is cleared before the call and filled by it on failure.
                    ' Failures go to status slot 2, and the window still opens with whatever table
                    ' was returned.
                    If Not String.IsNullOrEmpty(ExecutionError) Then
                        UpdateStatusLabel(2, $"⚠Προβλημα στην εύρεση Model >> {ExecutionError}", Color.LightCoral)
                    End If

                    WorkingTablename = "Αναζήτηση βάση Model"

                ElseIf NewDataAVGView.Columns(e.ColumnIndex).HeaderText = "Make" Or NewDataAVGView.Columns(e.ColumnIndex).Name = "Make" Then
                    SeekingColumn = NewDataAVGView.Columns(e.ColumnIndex).HeaderText.ToUpper.Trim
                    WorkingColumnAlias = "Κατασκευαστή"
                    ' Same layout as the Model branch, except that the make filter is never nulled
                    ' here and the procedure receives the model as a filter instead of the make.
                    SeekingInputValues = New Tuple(Of String, String, String, String, String, String)(MakeStringValue, COUNTRYFACTORY.Value, Fuel.Value, MakeStringValue, ModelStringValue, RangeStringValue)

                    If WorkingModule.DailyTaxEditableFieldsObject.DailyTaxEditableFieldsDict.Keys.Any(Function(Key) Key.Contains(SeekingColumn)) Then
                        dailyTaxEditableFields = WorkingModule.DailyTaxEditableFieldsObject.DailyTaxEditableFieldsDict(SeekingColumn.Trim.ToUpper())

                        COUNTRYFACTORY = If(dailyTaxEditableFields.SeekingFactoryCode.HasValue AndAlso dailyTaxEditableFields.SeekingFactoryCode.Value = False, Nothing, COUNTRYFACTORY)
                        Fuel = If(dailyTaxEditableFields.SeekingFuelCode.HasValue AndAlso dailyTaxEditableFields.SeekingFuelCode.Value = False, Nothing, Fuel)
                        ' The search word is the make text unless its flag is explicitly False.
                        MinistryWordSelection = If(dailyTaxEditableFields.SeekingMinistryWord.HasValue AndAlso dailyTaxEditableFields.SeekingMinistryWord.Value = False, Nothing, MakeStringValue)
                        ModelStringValue = If(dailyTaxEditableFields.SeekingModelCode.HasValue AndAlso dailyTaxEditableFields.SeekingModelCode.Value = False, Nothing, ModelStringValue)
                        RangeStringValue = If(dailyTaxEditableFields.SeekingRangeCode.HasValue AndAlso dailyTaxEditableFields.SeekingRangeCode.Value = False, Nothing, RangeStringValue)
                    End If

                    ExecutionError = String.Empty
                    ResultDt = ExecuteSPToDataTable(ExecutionError, "SeekingMakeSP", "SeekingMake", MinistryWordSelection, "GivingCOUNTRYFACTORY", COUNTRYFACTORY, "GivingFuel", Fuel, "GivingModel", ModelStringValue, "GivingRange", RangeStringValue, "GivingCarType", KODIKOS_OXIMATOSStringValue)
                    If Not String.IsNullOrEmpty(ExecutionError) Then
                        UpdateStatusLabel(2, $"⚠Προβλημα στην εύρεση Make >> {ExecutionError}", Color.LightCoral)
                    End If
                    WorkingTablename = "Αναζήτηση βάση Κατασκευαστή (Make)"

                ElseIf NewDataAVGView.Columns(e.ColumnIndex).HeaderText = "Range" Or NewDataAVGView.Columns(e.ColumnIndex).Name = "Range" Then
                    SeekingColumn = NewDataAVGView.Columns(e.ColumnIndex).HeaderText.ToUpper.Trim
                    WorkingColumnAlias = "Range"
                    SeekingInputValues = New Tuple(Of String, String, String, String, String, String)(RangeStringValue, COUNTRYFACTORY.Value, Fuel.Value, MakeStringValue, ModelStringValue, RangeStringValue)

                    If WorkingModule.DailyTaxEditableFieldsObject.DailyTaxEditableFieldsDict.Keys.Any(Function(Key) Key.Contains(SeekingColumn)) Then
                        dailyTaxEditableFields = WorkingModule.DailyTaxEditableFieldsObject.DailyTaxEditableFieldsDict(SeekingColumn.Trim.ToUpper())

                        COUNTRYFACTORY = If(dailyTaxEditableFields.SeekingFactoryCode.HasValue AndAlso dailyTaxEditableFields.SeekingFactoryCode.Value = False, Nothing, COUNTRYFACTORY)
                        Fuel = If(dailyTaxEditableFields.SeekingFuelCode.HasValue AndAlso dailyTaxEditableFields.SeekingFuelCode.Value = False, Nothing, Fuel)
                        MakeStringValue = If(dailyTaxEditableFields.SeekingMakeCode.HasValue AndAlso dailyTaxEditableFields.SeekingMakeCode.Value = False, Nothing, MakeStringValue)
                        ' For ranges the search word is the range text. Factory and fuel may be
                        ' nulled here, but only the make and vehicle code are passed to
                        ' SeekingRangeSP.
                        MinistryWordSelection = If(dailyTaxEditableFields.SeekingMinistryWord.HasValue AndAlso dailyTaxEditableFields.SeekingMinistryWord.Value = False, Nothing, RangeStringValue)
                    End If

                    ExecutionError = String.Empty
                    ResultDt = ExecuteSPToDataTable(ExecutionError, "SeekingRangeSP", "SeekingRange", MinistryWordSelection, "GivingMake", MakeStringValue, "GivingCarType", KODIKOS_OXIMATOSStringValue)
                    If Not String.IsNullOrEmpty(ExecutionError) Then
                        UpdateStatusLabel(2, $"⚠Προβλημα στην εύρεση Range >> {ExecutionError}", Color.LightCoral)
                    End If
                    WorkingTablename = "Αναζήτηση βάση Range"

                ElseIf NewDataAVGView.Columns(e.ColumnIndex).HeaderText = "Κωδικός Καυσίμου" Or NewDataAVGView.Columns(e.ColumnIndex).Name = "Κωδικός Καυσίμου" Then
                    ' Fuel-code and vehicle-code columns run no query. They only set the title,
                    ' alias and clicked value, and attach the dictionary entry if one matches.
                    WorkingTablename = "Αναζήτηση βάση Κωδικό Καυσίμου"
                    WorkingColumnAlias = "Κωδικό Καυσίμου"
                    SeekingColumn = NewDataAVGView.Columns(e.ColumnIndex).HeaderText.ToUpper.Trim
                    SeekingInputValues = New Tuple(Of String, String, String, String, String, String)(Fuel.Value, "", "", "", "", "")

                    If WorkingModule.DailyTaxEditableFieldsObject.DailyTaxEditableFieldsDict.Keys.Any(Function(Key) Key.Contains(SeekingColumn)) Then
                        dailyTaxEditableFields = WorkingModule.DailyTaxEditableFieldsObject.DailyTaxEditableFieldsDict(SeekingColumn.Trim.ToUpper())
                    End If
                ElseIf NewDataAVGView.Columns(e.ColumnIndex).HeaderText = "Κωδικός Οχήματος" Or NewDataAVGView.Columns(e.ColumnIndex).Name = "Κωδικός Οχήματος" Then
                    WorkingTablename = "Αναζήτηση βάση Κωδικό Οχήματος"
                    WorkingColumnAlias = "Κωδικό Οχήματος"
                    SeekingColumn = NewDataAVGView.Columns(e.ColumnIndex).HeaderText.ToUpper.Trim
                    SeekingInputValues = New Tuple(Of String, String, String, String, String, String)(KODIKOS_OXIMATOSStringValue, "", "", "", "", "")

                    If WorkingModule.DailyTaxEditableFieldsObject.DailyTaxEditableFieldsDict.Keys.Any(Function(Key) Key.Contains(SeekingColumn)) Then
                        dailyTaxEditableFields = WorkingModule.DailyTaxEditableFieldsObject.DailyTaxEditableFieldsDict(SeekingColumn.Trim.ToUpper())
                    End If
                End If

                Try
                    ' The cell is expected to hold a three-string tuple, of which only Item1 is
                    ' shown. A missing value gives a fixed "no information" text, and an empty
                    ' Item1 gives an empty string.
                    If NewDataAVGView.Rows(e.RowIndex).Cells("SeekingInfosFromWebTao").Value Is Nothing Then
                        infosusingWEBpageGet = "Δεν υπάρχει πληροφορία από το Webtao.gr"
                    Else
                        Dim SeekingInfosFromWebTao As Tuple(Of String, String, String) = NewDataAVGView.Rows(e.RowIndex).Cells("SeekingInfosFromWebTao").Value

                        If Not String.IsNullOrEmpty(SeekingInfosFromWebTao.Item1.ToString()) Then
                            infosusingWEBpageGet = SeekingInfosFromWebTao.Item1.ToString()
                        Else
                            infosusingWEBpageGet = String.Empty
                        End If
                    End If

                Catch ex As Exception
                    ' Any failure while reading the tuple, such as a missing column or a value of
                    ' another type, produces a message that depends on
                    ' DoesTheRuleCodeIsBeenExecuted. After the rules have run it reports no
                    ' information; before that, it asks for the rules to be executed.
                    If DoesTheRuleCodeIsBeenExecuted = True Then
                        infosusingWEBpageGet = "Δεν υπάρχει πληροφορία από το Webtao.gr"
                    Else
                        infosusingWEBpageGet = "Πρέπει να εκτελεστούν οι κανόνες."
                    End If
                End Try
                ' A fresh settings object is built on every click. The web search words are always
                ' make, model and range from the row, whichever column was clicked.
                SelectionFormObject = New SelectionFormClass
                SelectionFormObject.WebSearchingWords = {Convert.ToString(NewDataAVGView.Rows(e.RowIndex).Cells("Make").Value).Trim, Convert.ToString(NewDataAVGView.Rows(e.RowIndex).Cells("Model").Value).Trim, Convert.ToString(NewDataAVGView.Rows(e.RowIndex).Cells("Range").Value).Trim}
                SelectionFormObject.SeekingInputValues = SeekingInputValues
                SelectionFormObject.SeekingColumnName = SeekingColumnName.ToString
                SelectionFormObject.KodikosOximatosStringValue = KODIKOS_OXIMATOSStringValue
                SelectionFormObject.DailyTaxEditableFieldsObject = dailyTaxEditableFields
                ' RetrieveSeekingValueFromWEBpageGet is never set to True in this handler, so
                ' False is always passed.
                SelectionFormObject.RetrieveSeekingValueFromWEBpageGetBoolean = RetrieveSeekingValueFromWEBpageGet
                SelectionFormObject.RetrieveSeekingValueFromWEBpageGet = infosusingWEBpageGet
                SelectionFormObject.WorkingColumn = SeekingColumn

                SelectionFormObject.AliasWorkingColumn = WorkingColumnAlias
                SelectionFormObject.DistinctMakeModelRangeDictionary = DistinctMakeModelRangeDictionary

                ' True only when the cell value is non-null, not DBNull, not blank and converts to
                ' True. The guards keep Convert.ToBoolean from ever receiving a null or blank
                ' value.
                SelectionFormObject.CanFuelBeAltered = Not NewDataAVGView.Rows(e.RowIndex).Cells("CanFuelBeAltered").Value Is Nothing AndAlso Not IsDBNull(NewDataAVGView.Rows(e.RowIndex).Cells("CanFuelBeAltered").Value) AndAlso Not String.IsNullOrWhiteSpace(NewDataAVGView.Rows(e.RowIndex).Cells("CanFuelBeAltered").Value.ToString()) AndAlso Convert.ToBoolean(NewDataAVGView.Rows(e.RowIndex).Cells("CanFuelBeAltered").Value)
                ' A missing or disposed window is replaced by a new one. Removing the handler
                ' before adding it keeps repeated clicks from stacking duplicate ValuePicked
                ' subscriptions.
                If SelectionFormInstance Is Nothing OrElse SelectionFormInstance.IsDisposed Then
                    SelectionFormInstance = New SelectionForm()
                    RemoveHandler SelectionFormInstance.ValuePicked, AddressOf OnSelectionValuePicked
                    AddHandler SelectionFormInstance.ValuePicked, AddressOf OnSelectionValuePicked
                    SelectionFormInstance.Text = WorkingTablename
                    SelectionFormInstance.SelectionFormObject = SelectionFormObject
                    SelectionFormInstance.LoadData(resultdt)
                    SelectionFormInstance.ReconfigureTheCheckBoxes()

                    ' The window is placed under the clicked cell only when it is first created
                    ' and only when its stay-here option is off. Reused windows keep their current
                    ' position.
                    If Not SelectionFormInstance.StayHereCheckBoxSelection Then
                        SelectionFormInstance.StartPosition = FormStartPosition.Manual
                        SelectionFormInstance.Location = screenLocation
                    End If


                    ' Show(Me) opens the window modelessly with MainForm as its owner, so it stays
                    ' above the main form while the grid remains usable.
                    SelectionFormInstance.Show(Me)
                Else
                    ' Reuse path: re-subscribe in the same way, unhide the window if it is hidden,
                    ' then swap in the new settings, title and data before bringing it to the
                    ' front.
                    RemoveHandler SelectionFormInstance.ValuePicked, AddressOf OnSelectionValuePicked
                    AddHandler SelectionFormInstance.ValuePicked, AddressOf OnSelectionValuePicked
                    If Not SelectionFormInstance.Visible Then
                        SelectionFormInstance.Visible = True
                    End If
                    SelectionFormInstance.SelectionFormObject = SelectionFormObject
                    SelectionFormInstance.Text = WorkingTablename
                    SelectionFormInstance.LoadData(resultdt)
                    SelectionFormInstance.ReconfigureTheCheckBoxes()
                    SelectionFormInstance.BringToFront()
                End If
            End If

        Catch ex As Exception
            ' Any exception in the handler, including parse and dictionary lookup failures, ends
            ' here as a status message instead of propagating.
            UpdateStatusLabel(1, $"⚠Αδυναμία εκτέλεσης εντολής λόγω προβλήματος : {ex.Message}", Color.IndianRed)
        End Try
    End Sub

    ''' <summary>
    ''' Runs after every binding of the grid. _suppressHandlers lets bulk operations skip the
    ''' re-highlighting, which otherwise uses the selected daily-tax date.
    ''' </summary>
    Private Sub NewDataAVGView_DataBindingComplete(sender As Object, e As DataGridViewBindingCompleteEventArgs) Handles NewDataAVGView.DataBindingComplete
        ' Re-highlight rows after any filter or sorting operation

        If _suppressHandlers Then Return
        HighlightRows(Me.NewDataAVGView, "NoCorrelationIsNeeded" _
                      , _SelectedDateFromDailyTax)
    End Sub


#End Region

#End Region

End Class
