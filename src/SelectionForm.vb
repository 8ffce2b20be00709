''' <summary>
''' Lets the user choose a value for one vehicle column, either from a combo box of distinct values
''' or from a result grid, and reports the choice only through the ValuePicked event.
''' SelectionFormObject must be assigned before Load: it supplies the input values, the column being
''' sought, the check box settings and the cached distinct-value tables, and it also stores the
''' six-flag criteria tuple. Load syncs the check boxes with their handlers muted and adds the
''' stay-here box to the tool strip. LoadData fills the combo and grid; each filter check box
''' rebuilds the criteria tuple, and RefilteringData then runs one of three stored procedures and
''' feeds the result back into LoadData.
''' </summary>
Public Class SelectionForm
    ''' <summary>
    ''' Mirrors the tool strip check box. It is public and nothing in this class reads it; after
    ''' Load it is True because Load calls the handler by hand.
    ''' </summary>
    Public StayHereCheckBoxSelection As Boolean
    ''' <summary>
    ''' Passed as the error argument to every stored-procedure call in this form; nothing here reads
    ''' it afterward.
    ''' </summary>
    Public ExecutionError As String
    ''' <summary>
    ''' Every method and handler here dereferences this object with no null check, so it must be set
    ''' before the form is shown.
    ''' </summary>
    Public SelectionFormObject As SelectionFormClass
    ''' <summary>
    ''' True only while ReconfigureTheCheckBoxes assigns Checked values, so the six filter handlers
    ''' ignore changes made by code and refilter only on user clicks.
    ''' </summary>
    Private _suppressHandlers As Boolean = False

    ''' <summary>
    ''' Created in code and not declared WithEvents, so its handler is attached with AddHandler at
    ''' the end of Load.
    ''' </summary>
    Private stayHereCheckBox As New CheckBox
    ''' <summary>
    ''' The form's only output. The Select button, a left click on ModelLabel and a grid cell click
    ''' all raise it with a trimmed value.
    ''' </summary>
    Public Event ValuePicked(sender As Object, value As String)
    ''' <summary>
    ''' The check boxes are synced before anything else, and the stay-here handler is attached last
    ''' so the Checked assignment below raises nothing.
    ''' </summary>
    Private Sub SelectionForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ReconfigureTheCheckBoxes()
        stayHereCheckBox.Text = "Παύση μετακίνησης"
        stayHereCheckBox.Name = "stayhere"
        stayHereCheckBox.BackColor = MainToolStrip.BackColor
        stayHereCheckBox.Checked = True

        ToolTip1.SetToolTip(ModelLabel, "ΑΡΙΣΤΕΡΟ κλικ για ενημέρωση στις συσχετίσεις, ΔΕΞΙ κλικ για αλλαγή περιγραφής.")
        ToolTip1.SetToolTip(SelectionDataGridView, "ΑΡΙΣΤΕΡΟ μονό κλικ για ενημέρωση στις συσχτίσεις.")


        Dim hstBox As New ToolStripControlHost(stayHereCheckBox)
        ' The CheckedChanged handler is not attached yet, so it is called directly to copy the
        ' initial True into StayHereCheckBoxSelection.
        StayHereCheckBox_CheckedChanged(Nothing, EventArgs.Empty)

        hstBox.Alignment = ToolStripItemAlignment.Right
        MainToolStrip.Items.Add(hstBox)

        ' The combo starts editable with autocomplete; LoadData later switches DropDownStyle
        ' according to the manual-selection setting.
        Dim comboSeekingData As ComboBox = UserSeekDataCombo
        With comboSeekingData
            .DropDownStyle = ComboBoxStyle.DropDown
            .AutoCompleteMode = AutoCompleteMode.SuggestAppend
            .AutoCompleteSource = AutoCompleteSource.CustomSource
        End With

        ' The button stays disabled until LoadData finds items or the combo's selection or text
        ' changes.
        ButtonSelect.Enabled = False

        ' The grid has rows here only if LoadData ran before the form was shown. The flag tested
        ' below is set by LoadData when a web value exists.
        If SelectionDataGridView.Rows.Count > 0 Then
            If SelectionFormObject.RetrieveSeekingValueFromWEBpageGetBoolean = True Then
                HighlightCellInGrid(SelectionFormObject.RetrieveSeekingValueFromWEBpageGet)
            End If

        End If
        AddHandler stayHereCheckBox.CheckedChanged, AddressOf StayHereCheckBox_CheckedChanged

    End Sub
    ''' <summary>
    ''' Copies each check box's Checked and Enabled state from DailyTaxEditableFieldsObject. If any
    ''' property access throws, the remaining assignments are skipped and a message box appears.
    ''' </summary>
    Public Sub ReconfigureTheCheckBoxes()
        ' Each Checked assignment that changes state raises CheckedChanged. Without this flag,
        ' that would rebuild the tuple and call RefilteringData up to six times.
        _suppressHandlers = True
        Try

            '' Διασφαλίζουμε ότι τα checkboxes αντιστοιχούν στις επιλογές
            CheckBoxMinistryData.Checked = SelectionFormObject.DailyTaxEditableFieldsObject.SeekingMinistryWord.Value
            CheckBoxFactoryCountryCode.Checked = SelectionFormObject.DailyTaxEditableFieldsObject.SeekingFactoryCode.Value
            CheckBoxFuelCode.Checked = SelectionFormObject.DailyTaxEditableFieldsObject.SeekingFuelCode.Value
            CheckBoxMakeCode.Checked = SelectionFormObject.DailyTaxEditableFieldsObject.SeekingMakeCode.Value
            CheckBoxModelCode.Checked = SelectionFormObject.DailyTaxEditableFieldsObject.SeekingModelCode.Value
            CheckBoxRangeCode.Checked = SelectionFormObject.DailyTaxEditableFieldsObject.SeekingRangeCode.Value

            CheckBoxMinistryData.Enabled = SelectionFormObject.DailyTaxEditableFieldsObject.SeekingMinistryWordEnable.Value
            CheckBoxFactoryCountryCode.Enabled = SelectionFormObject.DailyTaxEditableFieldsObject.SeekingFactoryCodeEnable.Value
            CheckBoxFuelCode.Enabled = SelectionFormObject.DailyTaxEditableFieldsObject.SeekingFuelCodeEnable.Value
            CheckBoxMakeCode.Enabled = SelectionFormObject.DailyTaxEditableFieldsObject.SeekingMakeCodeEnable.Value
            CheckBoxModelCode.Enabled = SelectionFormObject.DailyTaxEditableFieldsObject.SeekingModelCodeEnable.Value
            CheckBoxRangeCode.Enabled = SelectionFormObject.DailyTaxEditableFieldsObject.SeekingRangeCodeEnable.Value
        Catch ex As Exception
            MsgBox("Error : ReconfigureTheCheckBoxes")
        End Try

        ' Placed after the Try so that an exception cannot leave the filter handlers muted.
        _suppressHandlers = False

    End Sub

    ''' <summary>
    ''' Copies the box state into the public field on every toggle.
    ''' </summary>
    Public Sub StayHereCheckBox_CheckedChanged(sender As Object, e As EventArgs)
        StayHereCheckBoxSelection = stayHereCheckBox.Checked

    End Sub

    Private Sub ExitButton_Click(sender As Object, e As EventArgs)
        Me.Close()
    End Sub

    ''' <summary>
    ''' Despite the name, True enables and False disables, and False also blanks ModelLabel. Only
    ''' the first three filter boxes, Panel1 and the grid are affected; the make, model and range
    ''' boxes keep their own state.
    ''' </summary>
    Public Sub DisableAllControls(ByVal SettingValue As Boolean)

        If Not SettingValue Then
            ModelLabel.Text = ""
        End If
        ModelLabel.Enabled = SettingValue

        CheckBoxMinistryData.Enabled = SettingValue
        CheckBoxFactoryCountryCode.Enabled = SettingValue
        CheckBoxFuelCode.Enabled = SettingValue
        Panel1.Enabled = SettingValue

        SelectionDataGridView.Enabled = SettingValue


    End Sub


    ''' <summary>
    ''' Two independent Try blocks. The first fills the combo with distinct values and decides
    ''' whether changing the value is allowed; the second binds the table to the grid. A failure in
    ''' the first shows a message but still lets the grid bind. The table may be Nothing, for
    ''' example from RefilteringData.
    ''' </summary>
    Public Sub LoadData(table As DataTable)
        Try
            Dim SeekingAllowAltering As Boolean = True
            Dim DistinctDataTable As DataTable = New DataTable
            Dim FilterExpression As String = String.Empty
            Dim RowsCollected() As DataRow = Nothing

            ' The dictionary is keyed by the upper-case column name. A hit reuses the cached
            ' table; a miss calls the stored procedure with the vehicle type and column name, and
            ' the result is not added to the dictionary.
            If Not SelectionFormObject.DistinctMakeModelRangeDictionary.ContainsKey(SelectionFormObject.SeekingColumnName.ToUpper) Then
                DistinctDataTable = ExecuteSPToDataTable(ExecutionError,
                "GetDistictFieldsFromAllRevBasedOnTypeSP",
                 "InputType", SelectionFormObject.KodikosOximatosStringValue,
                  "InputField", SelectionFormObject.SeekingColumnName)
            Else
                DistinctDataTable = SelectionFormObject.DistinctMakeModelRangeDictionary.Item(SelectionFormObject.SeekingColumnName.ToUpper)
            End If

            ' Renames the first column so that DisplayMember and ValueMember below find it. A
            ' cached table is the same object, so the rename also changes the dictionary entry.
            DistinctDataTable.Columns(0).ColumnName = SelectionFormObject.SeekingColumnName

            ' The comparison is against an upper-cased literal, so WorkingColumn must already be
            ' upper case to match. For this column, permission comes from CanFuelBeAltered.
            If SelectionFormObject.WorkingColumn = "Κωδικός Καυσίμου".ToUpper Then
                SeekingAllowAltering = SelectionFormObject.CanFuelBeAltered
            End If

            ' For this column, change is refused when any distinct row's third column differs from
            ' the first input value. Example: input "A" and third-column values {"A","B"} give one
            ' row, so SeekingAllowAltering becomes False. With two or fewer columns, change is
            ' allowed.
            If SelectionFormObject.WorkingColumn = "Κωδικός Οχήματος".ToUpper Then
                If DistinctDataTable.Columns.Count > 2 Then

                    ' The column name is bracketed to allow spaces, and single quotes are doubled
                    ' so the value forms a valid DataTable.Select string literal.
                    FilterExpression = "[" & DistinctDataTable.Columns(2).ColumnName & "] <> '" & SelectionFormObject.SeekingInputValues.Item1.Trim.Replace("'", "''") & "'"
                    RowsCollected = DistinctDataTable.Select(FilterExpression)


                Else
                    RowsCollected = Nothing

                End If
                If (Not RowsCollected Is Nothing) AndAlso (RowsCollected.Count > 0) Then
                    SeekingAllowAltering = False
                Else
                    SeekingAllowAltering = True

                End If

            End If

            ' A False result blanks ModelLabel and disables the first three filter boxes, the
            ' panel and the grid.
            DisableAllControls(SeekingAllowAltering)

            If SeekingAllowAltering Then

                ' DataSource is cleared first because WinForms forbids Items.Clear on a bound
                ' combo.
                UserSeekDataCombo.DataSource = Nothing
                UserSeekDataCombo.Items.Clear()
                UserSeekDataCombo.DisplayMember = String.Empty
                UserSeekDataCombo.ValueMember = String.Empty

                ' Επαναφορά του combo σε DropDownList για να μην επιτρέπει εισαγωγή
                UserSeekDataCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList


                ' Συμπληρώνουμε το combo box με τα διαθέσιμα στοιχεία
                UserSeekDataCombo.DataSource = DistinctDataTable

                ' Ορίζουμε το πεδίο που θα εμφανίζεται ως text και τιμή
                If DistinctDataTable.Columns.Contains("DisplayText") Then
                    ' A DisplayText column, when the result has one, is shown to the user, while
                    ' the value stays the sought column.
                    UserSeekDataCombo.DisplayMember = "DisplayText"
                Else
                    UserSeekDataCombo.DisplayMember = SelectionFormObject.SeekingColumnName
                End If
                UserSeekDataCombo.ValueMember = SelectionFormObject.SeekingColumnName


                ' Binding can raise SelectedIndexChanged, which enables the button. This check
                ' runs afterward and sets the final state from the bound row count.
                If UserSeekDataCombo.Items.Count > 0 Then
                    ButtonSelect.Enabled = True
                Else
                    ButtonSelect.Enabled = False
                End If

                ModelLabel.Enabled = True

                ModelLabel.ForeColor = System.Windows.Forms.Control.DefaultBackColor
                ' The flag set in this branch is what Load and the grid block below use to decide
                ' whether to highlight. DoEvents lets the label repaint before the grid is bound.
                If Not String.IsNullOrEmpty(SelectionFormObject.RetrieveSeekingValueFromWEBpageGet) Then
                    ModelLabel.ForeColor = Color.Black
                    ModelLabel.Font = New Font("Arial", 8.25!, FontStyle.Bold)
                    ModelLabel.Text = SelectionFormObject.RetrieveSeekingValueFromWEBpageGet
                    SelectionFormObject.RetrieveSeekingValueFromWEBpageGetBoolean = True
                    Application.DoEvents()
                Else
                    ModelLabel.Text = ""
                    SelectionFormObject.RetrieveSeekingValueFromWEBpageGetBoolean = False

                End If
                ' The search button turns green when there are no rows to pick from the grid.
                If table Is Nothing OrElse table.Rows.Count = 0 Then
                    WebSearchButton.BackColor = Color.LightGreen
                Else
                    WebSearchButton.BackColor = System.Windows.Forms.Control.DefaultBackColor
                End If

            Else
                ' In this branch the combo keeps its previous contents and ManuallyImportLabel is
                ' left unchanged.
                ModelLabel.ForeColor = Color.Red
                ModelLabel.Text = "Δεν επιτρέπεται αλλαγή για " & SelectionFormObject.AliasWorkingColumn.ToLower & " (" & SelectionFormObject.SeekingInputValues.Item1.Trim & ")."
                ModelLabel.Enabled = False


            End If

            ' A non-null character limit makes the combo list-only. The 1-pixel padding exposes
            ' Panel1's red back color as a frame around it. Without a limit, the combo becomes
            ' editable and the panel reverts to the system color. Either setting overrides the
            ' DropDownList set above.
            If SelectionFormObject.DailyTaxEditableFieldsObject.ForManualSelectionOnlyFirstXCharacters IsNot Nothing Then
                UserSeekDataCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
                Panel1.Padding = New Padding(1)
                Panel1.BackColor = Color.IndianRed
                UserSeekDataCombo.FlatStyle = FlatStyle.Flat
                If SeekingAllowAltering Then
                    ManuallyImportLabel.Text = "Χειροκίνητη επιλογή χαρακτηριστικών χωρίς δυνατότητα εισαγωγής."

                End If
            Else
                If SeekingAllowAltering Then
                    ManuallyImportLabel.Text = "Χειροκίνητη επιλογή χαρακτηριστικών χωρίς δυνατότητα εισαγωγής."

                End If

                UserSeekDataCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDown
                Panel1.BackColor = SystemColors.Control
            End If

        Catch ex As Exception
            ' The caption and text name the sought column; the exception itself is not shown.
            MsgBox("Αδυναμία εμφανισης στοιχείων για την κολώνα : " & SelectionFormObject.SeekingColumnName, MsgBoxStyle.Critical, "Δεν υπάρχουν στοιχεία για αυτή την επιλογή.")
        End Try

        Try
            ' Nothing clears the grid. Columns are also cleared so the next binding generates a
            ' fresh set.
            If table Is Nothing Then
                SelectionDataGridView.DataSource = Nothing
                SelectionDataGridView.Columns.Clear()
                SelectionDataGridView.AutoGenerateColumns = True


            Else
                ' Old columns are removed before binding so that columns generated from a previous
                ' table do not remain alongside the new ones.
                Dim bindingSource1 As New BindingSource
                bindingSource1.DataSource = table
                SelectionDataGridView.Columns.Clear()
                SelectionDataGridView.AutoGenerateColumns = True
                SelectionDataGridView.DataSource = bindingSource1

                SelectionDataGridView.DefaultCellStyle.BackColor = System.Windows.Forms.Control.DefaultBackColor

                SelectionDataGridView.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
                SelectionDataGridView.AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.None
                SelectionDataGridView.DefaultCellStyle.WrapMode = DataGridViewTriState.False
                ' Highlighting must follow binding, because the rows exist only once DataSource is
                ' set.
                If SelectionFormObject.RetrieveSeekingValueFromWEBpageGetBoolean = True Then
                    HighlightCellInGrid(SelectionFormObject.RetrieveSeekingValueFromWEBpageGet)
                End If

            End If

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Expects at least two grid columns and compares only column index 1, ignoring case. Rows
    ''' before the first match turn white; the match turns yellow and the loop stops, so later rows
    ''' keep their previous color. Example: values "x","abc","ABC" with searchValue "ABC" make row 0
    ''' white and row 1 yellow.
    ''' </summary>
    Private Sub HighlightCellInGrid(ByVal searchValue As String)
        For Each Arow As DataGridViewRow In SelectionDataGridView.Rows
            ' Εξασφαλίζει ότι η σειρά δεν είναι κενή
            If Not Arow.IsNewRow Then
                ' Ρίχνει το κύτταρο στη στήλη 1 (προερχόμενο από 0) και έλεγχος για την τιμή searchValue
                If Arow.Cells(1).Value IsNot Nothing AndAlso Arow.Cells(1).Value.ToString().Equals(searchValue, StringComparison.OrdinalIgnoreCase) Then
                    ' Αλλάζει το χρώμα του κελιού αν η τιμή ταιριάζει
                    Arow.Cells(1).Style.BackColor = Color.Yellow
                    Return
                Else
                    ' Επαναφορά χρώματος αν το κελί δεν ταιριάζει
                    Arow.Cells(1).Style.BackColor = Color.White
                End If
            End If
        Next
    End Sub

    Private Sub ExitToolTipButton_Click(sender As Object, e As EventArgs) Handles ExitToolTipButton.Click
        MyBase.Dispose()
        Me.Close()
    End Sub

    ''' <summary>
    ''' A left click searches the single word for the sought column: index 0 for Make, 1 for Model,
    ''' 2 for Range; any other column sends an empty query. A right click joins all the words with
    ''' spaces. Other buttons also send an empty query.
    ''' </summary>
    Private Sub WebSearchButton_MouseDown(sender As Object, e As MouseEventArgs) Handles WebSearchButton.MouseDown
        Dim Selectedvaluetopass As String = String.Empty
        If e.Button = MouseButtons.Left Then
            If SelectionFormObject.SeekingColumnName = "Make" Then Selectedvaluetopass = SelectionFormObject.WebSearchingWords(0).ToString
            If SelectionFormObject.SeekingColumnName = "Model" Then Selectedvaluetopass = SelectionFormObject.WebSearchingWords(1).ToString
            If SelectionFormObject.SeekingColumnName = "Range" Then Selectedvaluetopass = SelectionFormObject.WebSearchingWords(2).ToString
        ElseIf e.Button = MouseButtons.Right Then
            Selectedvaluetopass = String.Join(" ", SelectionFormObject.WebSearchingWords).Trim
        End If

        ' Percent-encodes spaces and non-ASCII text; words "A","B","C" joined by a right click
        ' become "A%20B%20C".
        Dim encodedSearch As String = Uri.EscapeDataString(Selectedvaluetopass)
        Dim fullUrl As String = "https://www.google.com/search?q=" & encodedSearch

        ' Opens the URL in the default browser, or shows it where no browser starts.
        AzureSqlAccess.OpenUrl(fullUrl)

    End Sub

    ''' <summary>
    ''' Each filter parameter is the matching input value when its flag is on and Nothing when it is
    ''' off. The procedure is chosen by the sought column, which is not passed as a filter. For any
    ''' other column the table stays Nothing, and LoadData then clears the grid.
    ''' </summary>
    Private Sub RefilteringData()
        Dim WebSeekingData As DataTable = Nothing
        ' Unlike the other five, this flag comes from DailyTaxEditableFieldsObject rather than
        ' from the tuple; GetValueOrDefault treats an unset value as False.
        Dim paramMinistry As String = If(SelectionFormObject.DailyTaxEditableFieldsObject.SeekingMinistryWord.GetValueOrDefault(), SelectionFormObject.SeekingInputValues.Item1, Nothing)
        Dim paramFactoryCountry As String = If(SelectionFormObject.CriteriaOfCheckBoxSelection.Item2, SelectionFormObject.SeekingInputValues.Item2, Nothing)
        Dim paramFuel As String = If(SelectionFormObject.CriteriaOfCheckBoxSelection.Item3, SelectionFormObject.SeekingInputValues.Item3, Nothing)
        Dim paramMake As String = If(SelectionFormObject.CriteriaOfCheckBoxSelection.Item4, SelectionFormObject.SeekingInputValues.Item4, Nothing)
        Dim paramModel As String = If(SelectionFormObject.CriteriaOfCheckBoxSelection.Item5, SelectionFormObject.SeekingInputValues.Item5, Nothing)
        Dim paramRange As String = If(SelectionFormObject.CriteriaOfCheckBoxSelection.Item6, SelectionFormObject.SeekingInputValues.Item6, Nothing)

        If SelectionFormObject.SeekingColumnName = "Model" Then
            WebSeekingData = ExecuteSPToDataTable(ExecutionError,
                      "SeekingModelSP",
                      "SeekingModel", paramMinistry,
                      "GivingCOUNTRYFACTORY", paramFactoryCountry,
                      "GivingFuel", paramFuel,
                      "GivingMake", paramMake,
                      "GivingRange", paramRange,
                      "GivingCarType", SelectionFormObject.KodikosOximatosStringValue)
        ElseIf SelectionFormObject.SeekingColumnName = "Make" Then

            WebSeekingData = ExecuteSPToDataTable(ExecutionError,
                      "SeekingMakeSP",
                      "SeekingMake", paramMinistry,
                      "GivingCOUNTRYFACTORY", paramFactoryCountry,
                      "GivingFuel", paramFuel,
                      "GivingModel", paramModel,
                      "GivingRange", paramRange,
                      "GivingCarType", SelectionFormObject.KodikosOximatosStringValue)
        ElseIf SelectionFormObject.SeekingColumnName = "Range" Then
            WebSeekingData = ExecuteSPToDataTable(ExecutionError,
                                              "SeekingRangeSP",
                                              "SeekingRange", paramMinistry,
                                              "GivingCOUNTRYFACTORY", paramFactoryCountry,
                                              "GivingFuel", paramFuel,
                                              "GivingMake", paramMake,
                                              "GivingModel", paramModel,
                                              "GivingCarType", SelectionFormObject.KodikosOximatosStringValue)
        End If


        LoadData(WebSeekingData)

    End Sub

    ''' <summary>
    ''' All six filter handlers take the same snapshot, in the order ministry, factory country,
    ''' fuel, make, model, range. This gives Item1 to Item6, matching the SeekingInputValues items
    ''' that RefilteringData pairs with them.
    ''' </summary>
    Private Sub CheckBoxMinistryData_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxMinistryData.CheckedChanged
        If _suppressHandlers Then Exit Sub
        SelectionFormObject.CriteriaOfCheckBoxSelection = Tuple.Create(CheckBoxMinistryData.Checked, CheckBoxFactoryCountryCode.Checked, CheckBoxFuelCode.Checked, CheckBoxMakeCode.Checked, CheckBoxModelCode.Checked, CheckBoxRangeCode.Checked)
        RefilteringData()
    End Sub

    ''' <summary>
    ''' Same snapshot and refilter as the ministry handler.
    ''' </summary>
    Private Sub CheckBoxFactoryCountryCode_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxFactoryCountryCode.CheckedChanged
        If _suppressHandlers Then Exit Sub
        SelectionFormObject.CriteriaOfCheckBoxSelection = Tuple.Create(CheckBoxMinistryData.Checked, CheckBoxFactoryCountryCode.Checked, CheckBoxFuelCode.Checked, CheckBoxMakeCode.Checked, CheckBoxModelCode.Checked, CheckBoxRangeCode.Checked)
        RefilteringData()
    End Sub

    ''' <summary>
    ''' Same snapshot and refilter as the ministry handler.
    ''' </summary>
    Private Sub CheckBoxFuelCode_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxFuelCode.CheckedChanged
        If _suppressHandlers Then Exit Sub
        SelectionFormObject.CriteriaOfCheckBoxSelection = Tuple.Create(CheckBoxMinistryData.Checked, CheckBoxFactoryCountryCode.Checked, CheckBoxFuelCode.Checked, CheckBoxMakeCode.Checked, CheckBoxModelCode.Checked, CheckBoxRangeCode.Checked)
        RefilteringData()
    End Sub
    Private Sub UserSeekDataCombo_KeyDown(sender As Object, e As KeyEventArgs) Handles UserSeekDataCombo.KeyDown
        If e.KeyCode = Keys.Enter Then
            Dim ComboBoxNewValue As String = UserSeekDataCombo.Text.Trim
            ' A data-bound list takes no new items; the typed text stays and Select takes it.
            If ComboBoxNewValue.Length > 0 AndAlso UserSeekDataCombo.DataSource Is Nothing AndAlso Not UserSeekDataCombo.Items.Contains(ComboBoxNewValue) Then
                ' The Contains check keeps duplicates out. Selecting the new item raises
                ' SelectedIndexChanged, which enables Select.
                UserSeekDataCombo.Items.Add(ComboBoxNewValue)
                UserSeekDataCombo.SelectedItem = ComboBoxNewValue

            End If
        End If

    End Sub


    ''' <summary>
    ''' Reads Text rather than SelectedValue, so when a DisplayText column is bound, the displayed
    ''' text is what gets sent. Blank or whitespace-only input is rejected.
    ''' </summary>
    Private Sub ButtonSelect_Click(sender As Object, e As EventArgs) Handles ButtonSelect.Click
        Dim selectedValue As String = UserSeekDataCombo.Text

        If selectedValue.Trim().Length = 0 Then
            MessageBox.Show("Παρακαλώ επιλέξτε ή εισάγετε μια τιμή.", "Προσοχή", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        If SelectionFormObject.DailyTaxEditableFieldsObject.ForManualSelectionOnlyFirstXCharacters Is Nothing Then


            RaiseEvent ValuePicked(Me, selectedValue.Trim)
        Else
            ' Mid is 1-based and returns the whole string when it is shorter than the limit.
            ' Example: a limit of 3 turns " ABCDE " into "ABC", and "AB" stays "AB".
            RaiseEvent ValuePicked(Me, Mid(selectedValue.Trim, 1, SelectionFormObject.DailyTaxEditableFieldsObject.ForManualSelectionOnlyFirstXCharacters.Value))

        End If

    End Sub
    ''' <summary>
    ''' Re-enables Select after LoadData disabled it; the blank check in the click handler still
    ''' guards empty text.
    ''' </summary>
    Private Sub UserSeekDataCombo_SelectedIndexChanged(sender As Object, e As EventArgs) Handles UserSeekDataCombo.SelectedIndexChanged
        ButtonSelect.Enabled = True
    End Sub
    ''' <summary>
    ''' Typing or a programmatic Text assignment, such as a right click on ModelLabel, also enables
    ''' Select.
    ''' </summary>
    Private Sub UserSeekDataCombo_TextChanged(sender As Object, e As EventArgs) Handles UserSeekDataCombo.TextChanged
        ButtonSelect.Enabled = True
    End Sub
    ''' <summary>
    ''' Same snapshot and refilter as the ministry handler.
    ''' </summary>
    Private Sub CheckBoxMakeCode_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxMakeCode.CheckedChanged
        If _suppressHandlers Then Exit Sub
        SelectionFormObject.CriteriaOfCheckBoxSelection = Tuple.Create(CheckBoxMinistryData.Checked, CheckBoxFactoryCountryCode.Checked, CheckBoxFuelCode.Checked, CheckBoxMakeCode.Checked, CheckBoxModelCode.Checked, CheckBoxRangeCode.Checked)
        RefilteringData()
    End Sub

    ''' <summary>
    ''' Same snapshot and refilter as the ministry handler.
    ''' </summary>
    Private Sub CheckBoxModelCode_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxModelCode.CheckedChanged
        If _suppressHandlers Then Exit Sub

        SelectionFormObject.CriteriaOfCheckBoxSelection = Tuple.Create(CheckBoxMinistryData.Checked, CheckBoxFactoryCountryCode.Checked, CheckBoxFuelCode.Checked, CheckBoxMakeCode.Checked, CheckBoxModelCode.Checked, CheckBoxRangeCode.Checked)
        RefilteringData()
    End Sub
    ''' <summary>
    ''' Same snapshot and refilter as the ministry handler.
    ''' </summary>
    Private Sub CheckBoxRangeCode_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxRangeCode.CheckedChanged
        If _suppressHandlers Then Exit Sub

        SelectionFormObject.CriteriaOfCheckBoxSelection = Tuple.Create(CheckBoxMinistryData.Checked, CheckBoxFactoryCountryCode.Checked, CheckBoxFuelCode.Checked, CheckBoxMakeCode.Checked, CheckBoxModelCode.Checked, CheckBoxRangeCode.Checked)
        RefilteringData()
    End Sub

    ''' <summary>
    ''' A left click sends the label text only when the editable column is MODEL, ignoring case. A
    ''' right click copies the text into the combo for editing and gives it focus.
    ''' </summary>
    Private Sub ModelLabel_MouseDown(sender As Object, e As MouseEventArgs) Handles ModelLabel.MouseDown
        If e.Button = MouseButtons.Left Then
            If SelectionFormObject.DailyTaxEditableFieldsObject.ColumnNameInTable.ToUpper = "MODEL" Then
                RaiseEvent ValuePicked(Me, ModelLabel.Text.Trim)

            Else
                MessageBox.Show("Επιτρέπεται εισαγωγή μόνο για την κόλώνα 'MODEL'", "Προσοχή", MessageBoxButtons.OK, MessageBoxIcon.Warning)

            End If

        ElseIf e.Button = MouseButtons.Right Then
            UserSeekDataCombo.Text = ModelLabel.Text.Trim
            UserSeekDataCombo.Focus()

        End If


    End Sub
    Private Sub ModelLabel_Click(sender As Object, e As EventArgs) Handles ModelLabel.Click

    End Sub

    ''' <summary>
    ''' Negative indexes come from header clicks and are ignored. Only a cell in the column named by
    ''' ColumnNameInTable, ignoring case, is sent; any other column shows a warning. A DBNull cell
    ''' converts to an empty string.
    ''' </summary>
    Private Sub SelectionDataGridView_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles SelectionDataGridView.CellClick

        If e.RowIndex >= 0 AndAlso e.ColumnIndex >= 0 Then
            ' Λήψη του ονόματος της στήλης από το ColIndex
            Dim selectedColumnName As String = SelectionDataGridView.Columns(e.ColumnIndex).Name.ToUpper()


            If selectedColumnName = SelectionFormObject.DailyTaxEditableFieldsObject.ColumnNameInTable.ToUpper Then
                Dim selectedValue As String = Convert.ToString(SelectionDataGridView.Rows(e.RowIndex).Cells(e.ColumnIndex).Value)?.Trim()

                ' Έλεγχος αν έχει συνδεθεί χειριστής γεγονότος
                RaiseEvent ValuePicked(Me, selectedValue)

            Else
                MessageBox.Show("Παρακαλώ επέλεξε εγγραφή από την κολώνα : " & SelectionFormObject.DailyTaxEditableFieldsObject.ColumnNameInTable, "Προσοχή", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        End If
    End Sub

End Class
