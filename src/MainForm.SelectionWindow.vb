' Handles mouse-downs on the NewDataAVGView grid and opens a lookup popup (SelectionForm) for the
' clicked vehicle row's Model, Make, Range, fuel code or vehicle code. It also re-highlights the
' grid rows after data binding. Rows already changed by a rule, and columns missing from
' DailyTaxEditableFieldsDict, are refused with a status message. For an accepted cell, the handler
' reads the row's codes and uses the column's flags to clear some query filters. It then runs the
' matching stored procedure into a DataTable and packs the row context into a SelectionFormClass.
' One SelectionFormInstance is reused across clicks, and its ValuePicked event is routed to
' OnSelectionValuePicked; the handler also shares _lastRightClickedCell, ExecutionError and
' DistinctMakeModelRangeDictionary with the rest of the form.
Partial Public Class MainForm
    Inherits Form

    ' Δήλωση Instance για το SelectionForm
    ' καθολική μεταβλητή στην φόρμα  
    ' Μεταβλητη σε επίπεδο Φόρμας για αποθήκευση του τελευταίου κελιού που έγινε δεξί κλικ.
    ' Μεταβλητη σωστης συμπεριφορας για εμφανιση του context μενου
    ' αυτό το dictionary δημιουργείται για να συγκρατήσει ώστε να εφαρμοστούν οι κανόνες της Make-Model-Range 

    Private Sub NewDataAVGView_CellMouseDown(sender As Object, e As DataGridViewCellMouseEventArgs) Handles NewDataAVGView.CellMouseDown
        'Δήλωση μεταβλητών σε επίπεδο διαδικασίας 
        Dim MyDataTable As DataTable = New DataTable
        ' Becomes the popup's title; it stays empty when the clicked column matches none of the
        ' five branches below.
        Dim DescriptionGridHeader As String = String.Empty
        Dim _RetriveInfoFromWebPage As String = String.Empty
        ' Nothing in this method changes this flag, so the selection object always receives False
        ' for it.
        Dim _RetrieveSeekingValueFromWEBpageGetBoolean As Boolean = False
        Dim SelectedRow As DataGridViewRow
        ' Holds the clicked column's Name, not its header text, and is later passed on as
        ' SeekingColumnName.
        Dim WantedLabelOrButtonToBePassedInSelectForm As String
        ' The starting True is never used, because every path through the button checks below
        ' assigns this flag again.
        Dim FormFocus As Boolean = True
        Dim SelectionPanelElements As Tuple(Of Boolean, Boolean, Boolean, Boolean, Boolean, Boolean, Boolean) = New Tuple(Of Boolean, Boolean, Boolean, Boolean, Boolean, Boolean, Boolean)(True, True, True, True, True, True, True)
        ' Ετοιμασία Αντικειμενου το οποίο θα ειναι Μελος του SearchingFormClass 
        Dim NewSeekingObject As DailyTaxEditableFieldsClass = New DailyTaxEditableFieldsClass()
        ' Ετοιμασία Αντικειμενου το οποίο θα ειναι Μελος του SelectionFormClass 
        Dim NewSelectionObject As SelectionFormClass = New SelectionFormClass()

        ' εισαγωγή Rule Code 
        Dim _RuleIDInt As Integer = -1
        ' Any exception in the handler, including failed casts of cell values, ends in the Catch
        ' at the bottom, which reports it in status slot 1 and leaves any open popup untouched.
        Try

            ' Clicks on the header row have RowIndex -1, keep the rule ID at -1 and so pass the
            ' rule lock below.
            If e.RowIndex <> -1 Then
                ' A blank RuleID cell maps to -1, meaning no rule; any other value must convert to
                ' Integer, e.g. "7" gives 7 and locks the row.
                _RuleIDInt = If(String.IsNullOrEmpty(NewDataAVGView.Rows(e.RowIndex).Cells("RuleID").Value.ToString().Trim()), -1, CType(NewDataAVGView.Rows(e.RowIndex).Cells("RuleID").Value, Integer))
            End If
            ' Rows changed by a rule are read-only here: the handler stops before any popup work
            ' and names the rule in status slot 1.
            If _RuleIDInt <> -1 Then
                ' ΑΠΑΓΟΡΕΥΣΗ ΜΕΤΑΒΟΛΗΣ ΣΕ ΚΕΛΙΑ ΠΟΥ ΕΧΟΥΝ ΑΛΛΑΞΕΙ ΜΕ RULES 
                UpdateStatusLabel(1, $"⚠ Δεν επιτρέπεται μεταβολή των στοιχείων που έχουν αλλάξει βάση του κανόνα : {_RuleIDInt.ToString()}", Color.LightCoral)
                Return
            Else
                ' Clears status slot 1 so that a warning left by an earlier locked row does not
                ' linger.
                UpdateStatusLabel(1, "", Control.DefaultBackColor)
            End If

            ' The editable-column check runs only while a SelectionFormInstance reference exists;
            ' before the first popup, any data cell goes straight on to the button logic.
            If e.RowIndex >= 0 AndAlso e.ColumnIndex >= 0 AndAlso Me.SelectionFormInstance IsNot Nothing Then

                Dim newColumn As DataGridViewColumn = NewDataAVGView.Columns(e.ColumnIndex)
                Dim newColumnName As String = newColumn.Name

                ' Keys and column name are both trimmed and upper-cased, so a column named "Model
                ' " matches a key "MODEL".
                If Not DailyTaxEditableFieldsObject.DailyTaxEditableFieldsDict.Keys.Any(Function(x) x.Trim.ToUpper = newColumnName.ToUpper.Trim) Then
                    ' εμφανίζει στην κατάσταση την ανεπεξεργάσιμη κολώνα 
                    UpdateStatusLabel(1, $"⚠Η κολώνα '{newColumnName}' δεν είναι επεξεργάσιμη για αλλαγή στοιχείων ! ", Color.LightCyan)
                    ' A non-editable cell is passed to the grid's ordinary CellClick handler with
                    ' a synthesized event for the same cell, so plain clicking on it still behaves
                    ' as usual.
                    Dim e2 As New DataGridViewCellEventArgs(e.ColumnIndex, e.RowIndex)
                    NewDataAVGView_CellClick(NewDataAVGView, e2)
                    Exit Sub
                Else
                    UpdateStatusLabel(1, $"Επιλογή για επεξεργασία κολώνα : {newColumnName}", Control.DefaultBackColor)
                End If
            End If

            ' Decision table: a left click with a live popup gives True; a left click with no
            ' popup, or a disposed one, gives False; a right click on a data cell gives True;
            ' everything else gives False. So the first popup can only be opened with a right
            ' click.
            If e.Button = MouseButtons.Left And e.RowIndex >= 0 And e.ColumnIndex >= 0 Then
                If Me.SelectionFormInstance Is Nothing OrElse Me.SelectionFormInstance.IsDisposed Then
                    FormFocus = False
                Else
                    ' Both outcomes set True, so a left click refreshes the open popup whether or
                    ' not it lands on the last stored cell.
                    If NewDataAVGView.Rows(e.RowIndex).Cells(e.ColumnIndex) Is _lastRightClickedCell Then
                        FormFocus = True
                    Else
                        FormFocus = True
                    End If
                End If
            Else
                If e.Button = MouseButtons.Right And e.RowIndex >= 0 And e.ColumnIndex >= 0 Then
                    FormFocus = True
                Else
                    FormFocus = False
                End If
            End If

            If FormFocus Then
                ' The cell is stored whichever button brought the click here, so
                ' _lastRightClickedCell is really the last cell that reached this point.
                _lastRightClickedCell = NewDataAVGView.Rows(e.RowIndex).Cells(e.ColumnIndex)
                NewDataAVGView.CurrentCell = _lastRightClickedCell
                NewDataAVGView.Rows(e.RowIndex).Selected = True
                SelectedRow = NewDataAVGView.Rows(e.RowIndex)
                NewDataAVGView.CurrentCell = NewDataAVGView.Rows(e.RowIndex).Cells(e.ColumnIndex)
                NewDataAVGView.Rows(e.RowIndex).Selected = True
                ' Worked example: a display rectangle with Left 120 and Bottom 240, on a grid
                ' whose client origin is at screen (300, 200), gives (420, 440). The offset then
                ' places the popup at (420, 450), just below the cell's left edge.
                Dim CellRectangle As Rectangle = NewDataAVGView.GetCellDisplayRectangle(e.ColumnIndex, e.RowIndex, True)
                Dim CellPoint As Point = New Point(CellRectangle.Left, CellRectangle.Bottom)
                CellPoint = NewDataAVGView.PointToScreen(CellPoint)
                CellPoint.Offset(0, 10)

                ' Convert.ToString turns a Nothing or DBNull cell into an empty string, so these
                ' three values are never Nothing before the flag masking below.
                Dim KodikosOximatosStringValue As String = Convert.ToString(NewDataAVGView.Rows(e.RowIndex).Cells("Κωδικός Οχήματος").Value).Trim()
                Dim ModelStringValue As String = Convert.ToString(NewDataAVGView.Rows(e.RowIndex).Cells("Model").Value).Trim()
                Dim KodikosKatasxeuastiStringValue As String = Convert.ToString(NewDataAVGView.Rows(e.RowIndex).Cells("Make").Value).Trim()
                ' A blank fuel cell becomes -1; any other value must convert to Integer.
                Dim NewFuelCodeValueNullable As Integer? = If(String.IsNullOrEmpty(NewDataAVGView.Rows(e.RowIndex).Cells("Κωδικός Καυσίμου").Value.ToString().Trim()), -1, CType(NewDataAVGView.Rows(e.RowIndex).Cells("Κωδικός Καυσίμου").Value, Integer))
                ' Κωδικός Εργοστασίου String
                Dim KodikosErgostasiouStringValue As String = CType(NewDataAVGView.Rows(e.RowIndex).Cells("Κωδικός Εργοστασίου").Value, String)
                ' The factory code must be a numeric string; a non-numeric value throws here and
                ' is reported by the outer Catch.
                Dim KodikosErgostasiouValueNullable As Integer? = CType(KodikosErgostasiouStringValue.ToString(), Integer)
                Dim RangeStringValue As String = Convert.ToString(NewDataAVGView.Rows(e.RowIndex).Cells("Range").Value).Trim()
                ' Stays empty when the column is not in the dictionary; otherwise the
                ' SeekingMinistryWord flag either clears it or fills it with the clicked cell's
                ' own text.
                Dim SourceMinistryString As String = String.Empty

                WantedLabelOrButtonToBePassedInSelectForm = NewDataAVGView.Columns(e.ColumnIndex).Name
                ' The six slots are: sought value, factory code, fuel code, make, model, range.
                ' The fuel-code and vehicle-code branches fill only the first slot and leave the
                ' rest empty.
                Dim SeekingFormElements As Tuple(Of String, String, String, String, String, String) = New Tuple(Of String, String, String, String, String, String)("", "", "", "", "", "")
                Dim WorkingColumnName As String = String.Empty
                Dim seekingdomaincontent As String = String.Empty
                ' A column enters a branch when either its HeaderText or its Name equals the
                ' literal, so renaming only one of the two still selects the branch.
                If NewDataAVGView.Columns(e.ColumnIndex).HeaderText = "Model" Or NewDataAVGView.Columns(e.ColumnIndex).Name = "Model" Then
                    WorkingColumnName = NewDataAVGView.Columns(e.ColumnIndex).HeaderText.ToUpper().Trim()
                    seekingdomaincontent = "Μοντέλου"
                    ' The tuple is built before the masking below, so the popup always receives
                    ' the row's original factory and fuel codes, even when they are cleared from
                    ' the query.
                    SeekingFormElements = New Tuple(Of String, String, String, String, String, String)(ModelStringValue, CType(KodikosErgostasiouValueNullable.Value, String), CType(NewFuelCodeValueNullable.Value, String), KodikosKatasxeuastiStringValue, ModelStringValue, RangeStringValue)
                    ' To Συγκεκριμένο Ακρωνύμιο της στήλης
                    If DailyTaxEditableFieldsObject.DailyTaxEditableFieldsDict.Keys.Any(Function(x) x.Trim.ToUpper = WorkingColumnName.Trim.ToUpper) Then
                        ' The lookup key is the upper-cased, trimmed header text; the flags on the
                        ' returned object decide which row values stay as query filters.
                        NewSeekingObject = DailyTaxEditableFieldsObject.DailyTaxEditableFieldsDict.Item(WorkingColumnName.Trim.ToUpper)
                        ' SeekingFactoryCode
                        If NewSeekingObject.SeekingFactoryCode = False Then
                            ' Each False flag clears its value, so the matching stored-procedure
                            ' parameter receives Nothing instead of the row's value.
                            KodikosErgostasiouValueNullable = Nothing
                        End If
                        ' SeekingFuelCode
                        If NewSeekingObject.SeekingFuelCode = False Then
                            NewFuelCodeValueNullable = Nothing
                        End If
                        ' SeekingMinistryWord
                        If NewSeekingObject.SeekingMinistryWord = False Then
                            SourceMinistryString = Nothing
                        Else
                            ' With SeekingMinistryWord set, the clicked Model text itself becomes
                            ' the SeekingModel search word.
                            SourceMinistryString = ModelStringValue
                        End If

                        ' SeekingMakeCode
                        If NewSeekingObject.SeekingMakeCode = False Then
                            KodikosKatasxeuastiStringValue = Nothing
                        End If

                        ' SeekingModelCode
                        If NewSeekingObject.SeekingModelCode = False Then
                            ModelStringValue = Nothing
                        End If
                        ' SeekingRangeCode
                        If NewSeekingObject.SeekingRangeCode = False Then
                            RangeStringValue = Nothing
                        End If
                    End If
                    ' Πρίν τον εντοπισμό της ρουτίνας ανακτησης απο τον ιστότοπο 
                    Dim WhattoBeChanged As Tuple(Of Boolean, Boolean, Boolean, Boolean, Boolean) = GetWhatIsChanged(CType(NewDataAVGView.Rows(e.RowIndex).Cells("UniqueID").Value, Integer))

                    Dim fixedrange As Boolean = WhattoBeChanged.Item4
                    Dim fixedmake As Boolean = WhattoBeChanged.Item2
                    ' ExecutionError is a form-level field; resetting it before each call keeps a
                    ' message from an earlier query from being reported again.
                    ExecutionError = String.Empty

                    ' When both make and range are fixed, fuel, make and range are read again from
                    ' the cells, bypassing the flag masking, while the factory code and search
                    ' word stay masked. For example, a False SeekingMakeCode still sends the row's
                    ' Make on this path.
                    If fixedrange And fixedmake Then
                        'ΒΑΣΕΙ MODEL
                        MyDataTable = ExecuteSPToDataTable(ExecutionError, "SeekingModelSP",
                                "SeekingModel", SourceMinistryString,
                                "GivingCOUNTRYFACTORY", KodikosErgostasiouValueNullable,
                               "GivingFuel", If(String.IsNullOrEmpty(NewDataAVGView.Rows(e.RowIndex).Cells("Κωδικός Καυσίμου").Value.ToString().Trim()), -1, CType(NewDataAVGView.Rows(e.RowIndex).Cells("Κωδικός Καυσίμου").Value, Integer)),
                                                 "GivingMake", Convert.ToString(NewDataAVGView.Rows(e.RowIndex).Cells("Make").Value).Trim(),
                                                 "GivingRange", Convert.ToString(NewDataAVGView.Rows(e.RowIndex).Cells("Range").Value).Trim(),
                                         "GivingCarType", KodikosOximatosStringValue,
                                         "IsRangeFixed", fixedrange,
                                         "IsMakeFixed", fixedmake)
                    Else

                        ' Otherwise the masked values are sent, so every cleared flag passes
                        ' Nothing for its parameter.
                        MyDataTable = ExecuteSPToDataTable(ExecutionError, "SeekingModelSP",
                                "SeekingModel", SourceMinistryString,
                                "GivingCOUNTRYFACTORY", KodikosErgostasiouValueNullable,
                               "GivingFuel", NewFuelCodeValueNullable,
                                                 "GivingMake", KodikosKatasxeuastiStringValue,
                                                 "GivingRange", RangeStringValue,
                                         "GivingCarType", KodikosOximatosStringValue,
                                         "IsRangeFixed", fixedrange,
                                         "IsMakeFixed", fixedmake)
                    End If

                    ' A failed query only writes to status slot 2; the popup still opens with
                    ' whatever table came back.
                    If Not String.IsNullOrEmpty(ExecutionError) Then
                        UpdateStatusLabel(2, $"⚠Προβλημα στην εύρεση Model >> {ExecutionError}", Color.LightCoral)
                    End If
                    DescriptionGridHeader = "Αναζήτηση βάση Model"
                ElseIf NewDataAVGView.Columns(e.ColumnIndex).HeaderText = "Make" Or NewDataAVGView.Columns(e.ColumnIndex).Name = "Make" Then
                    WorkingColumnName = NewDataAVGView.Columns(e.ColumnIndex).HeaderText.ToUpper().Trim()
                    seekingdomaincontent = "Κατασκευαστή"
                    ' The Make branch has no SeekingMakeCode check because make is the value being
                    ' sought; with SeekingMinistryWord set, its own text becomes the search word.
                    SeekingFormElements = New Tuple(Of String, String, String, String, String, String)(KodikosKatasxeuastiStringValue, CType(KodikosErgostasiouValueNullable.Value, String), CType(NewFuelCodeValueNullable.Value, String), KodikosKatasxeuastiStringValue, ModelStringValue, RangeStringValue)
                    ' To Συγκεκριμένο Ακρωνύμιο της στήλης
                    If DailyTaxEditableFieldsObject.DailyTaxEditableFieldsDict.Keys.Any(Function(x) x.Trim.ToUpper = WorkingColumnName.Trim.ToUpper) Then
                        NewSeekingObject = DailyTaxEditableFieldsObject.DailyTaxEditableFieldsDict.Item(WorkingColumnName.Trim.ToUpper)
                        ' SeekingFactoryCode
                        If NewSeekingObject.SeekingFactoryCode = False Then
                            KodikosErgostasiouValueNullable = Nothing
                        End If
                        ' SeekingFuelCode
                        If NewSeekingObject.SeekingFuelCode = False Then
                            NewFuelCodeValueNullable = Nothing
                        End If
                        ' SeekingMinistryWord
                        If NewSeekingObject.SeekingMinistryWord = False Then
                            SourceMinistryString = Nothing
                        Else
                            SourceMinistryString = KodikosKatasxeuastiStringValue
                        End If

                        ' SeekingModelCode
                        If NewSeekingObject.SeekingModelCode = False Then
                            ModelStringValue = Nothing
                        End If
                        ' SeekingRangeCode
                        If NewSeekingObject.SeekingRangeCode = False Then
                            RangeStringValue = Nothing
                        End If
                    End If

                    ExecutionError = String.Empty
                    ' Each of the three calls fills eight name/value slots: this one uses six real
                    ' pairs plus two Nothing pairs, the Model call uses eight real pairs, and the
                    ' Range call uses three real pairs plus five Nothing pairs.
                    MyDataTable = ExecuteSPToDataTable(ExecutionError, "SeekingMakeSP",
                                "SeekingMake", SourceMinistryString,
                                "GivingCOUNTRYFACTORY", KodikosErgostasiouValueNullable,
                               "GivingFuel", NewFuelCodeValueNullable,
                                                 "GivingModel", ModelStringValue,
                                                 "GivingRange", RangeStringValue,
                                         "GivingCarType", KodikosOximatosStringValue,
                                         Nothing, Nothing, Nothing, Nothing)

                    If Not String.IsNullOrEmpty(ExecutionError) Then
                        UpdateStatusLabel(2, $"⚠Προβλημα στην εύρεση Make >> {ExecutionError}", Color.LightCoral)
                    End If
                    DescriptionGridHeader = "Αναζήτηση βάση Κατασκευαστή (Make)"
                ElseIf NewDataAVGView.Columns(e.ColumnIndex).HeaderText = "Range" Or NewDataAVGView.Columns(e.ColumnIndex).Name = "Range" Then
                    WorkingColumnName = NewDataAVGView.Columns(e.ColumnIndex).HeaderText.ToUpper().Trim()
                    seekingdomaincontent = "Range"
                    ' As in the other branches, this tuple keeps the unmasked factory and fuel
                    ' codes; only the query values below are affected by the flags.
                    SeekingFormElements = New Tuple(Of String, String, String, String, String, String)(RangeStringValue, CType(KodikosErgostasiouValueNullable.Value, String), CType(NewFuelCodeValueNullable.Value, String), KodikosKatasxeuastiStringValue, ModelStringValue, RangeStringValue)
                    ' To Συγκεκριμένο Ακρωνύμιο της στήλης
                    If DailyTaxEditableFieldsObject.DailyTaxEditableFieldsDict.Keys.Any(Function(x) x.Trim.ToUpper = WorkingColumnName.Trim.ToUpper) Then
                        NewSeekingObject = DailyTaxEditableFieldsObject.DailyTaxEditableFieldsDict.Item(WorkingColumnName.Trim.ToUpper)
                        ' SeekingFactoryCode
                        If NewSeekingObject.SeekingFactoryCode = False Then
                            KodikosErgostasiouValueNullable = Nothing
                        End If
                        ' SeekingFuelCode
                        If NewSeekingObject.SeekingFuelCode = False Then
                            NewFuelCodeValueNullable = Nothing
                        End If
                        ' SeekingMakeCode
                        If NewSeekingObject.SeekingMakeCode = False Then
                            KodikosKatasxeuastiStringValue = Nothing
                        End If
                        ' SeekingMinistryWord
                        If NewSeekingObject.SeekingMinistryWord = False Then
                            SourceMinistryString = Nothing
                        Else
                            SourceMinistryString = RangeStringValue
                        End If
                    End If

                    ExecutionError = String.Empty
                    ' The Range query filters only by make and vehicle code, so the masked factory
                    ' and fuel codes computed above are never sent.
                    MyDataTable = ExecuteSPToDataTable(ExecutionError, "SeekingRangeSP",
                                "SeekingRange", SourceMinistryString,
                                "GivingMake", KodikosKatasxeuastiStringValue,
                                         "GivingCarType", KodikosOximatosStringValue,
                                         Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

                    If Not String.IsNullOrEmpty(ExecutionError) Then
                        UpdateStatusLabel(2, $"⚠Προβλημα στην εύρεση Range >> {ExecutionError}", Color.LightCoral)
                    End If
                    DescriptionGridHeader = "Αναζήτηση βάση Range"
                ElseIf NewDataAVGView.Columns(e.ColumnIndex).HeaderText = "Κωδικός Καυσίμου" Or NewDataAVGView.Columns(e.ColumnIndex).Name = "Κωδικός Καυσίμου" Then
                    ' The fuel-code and vehicle-code branches run no query, so the popup receives
                    ' the empty DataTable created at the top of the handler.
                    DescriptionGridHeader = "Αναζήτηση βάση Κωδικό Καυσίμου"
                    seekingdomaincontent = "Κωδικό Καυσίμου"

                    WorkingColumnName = NewDataAVGView.Columns(e.ColumnIndex).HeaderText.ToUpper().Trim()

                    ' For a blank fuel cell this slot holds "-1"; in these two branches the
                    ' column's flags are fetched but no value is masked.
                    SeekingFormElements = New Tuple(Of String, String, String, String, String, String)(CType(NewFuelCodeValueNullable.Value, String), "", "", "", "", "")

                    If DailyTaxEditableFieldsObject.DailyTaxEditableFieldsDict.Keys.Any(Function(x) x.Trim.ToUpper = WorkingColumnName.Trim.ToUpper) Then
                        NewSeekingObject = DailyTaxEditableFieldsObject.DailyTaxEditableFieldsDict.Item(WorkingColumnName.Trim.ToUpper)
                    End If

                ElseIf NewDataAVGView.Columns(e.ColumnIndex).HeaderText = "Κωδικός Οχήματος" Or NewDataAVGView.Columns(e.ColumnIndex).Name = "Κωδικός Οχήματος" Then
                    DescriptionGridHeader = "Αναζήτηση βάση Κωδικό Οχήματος"
                    seekingdomaincontent = "Κωδικό Οχήματος"
                    WorkingColumnName = NewDataAVGView.Columns(e.ColumnIndex).HeaderText.ToUpper().Trim()

                    SeekingFormElements = New Tuple(Of String, String, String, String, String, String)(KodikosOximatosStringValue, "", "", "", "", "")

                    If DailyTaxEditableFieldsObject.DailyTaxEditableFieldsDict.Keys.Any(Function(x) x.Trim.ToUpper = WorkingColumnName.Trim.ToUpper) Then
                        NewSeekingObject = DailyTaxEditableFieldsObject.DailyTaxEditableFieldsDict.Item(WorkingColumnName.Trim.ToUpper)
                    End If

                End If

                Try
                    ' The cell is expected to hold a three-string tuple; only Item1 is shown. An
                    ' empty Item1 yields an empty message, and a Nothing cell yields the "no
                    ' information" text.
                    If Not NewDataAVGView.Rows(e.RowIndex).Cells("SeekingInfosFromWebTao").Value Is Nothing Then
                        Dim SeekingValueFromWEBpageGet As Tuple(Of String, String, String) = CType(NewDataAVGView.Rows(e.RowIndex).Cells("SeekingInfosFromWebTao").Value, Tuple(Of String, String, String))
                        If Not String.IsNullOrEmpty(SeekingValueFromWEBpageGet.Item1.ToString()) Then
                            _RetriveInfoFromWebPage = SeekingValueFromWEBpageGet.Item1.ToString()
                        Else
                            _RetriveInfoFromWebPage = String.Empty
                        End If
                    Else
                        _RetriveInfoFromWebPage = "Δεν υπάρχει πληροφορία από το Webtao.gr"
                    End If
                Catch ex As Exception
                    ' A value of another type, for example DBNull, makes the cast throw. The
                    ' message then depends on DoesTheRuleCodeIsBeenExecuted: "no information" if
                    ' the rules have run, otherwise a prompt to run them.
                    If DoesTheRuleCodeIsBeenExecuted Then
                        _RetriveInfoFromWebPage = "Δεν υπάρχει πληροφορία από το Webtao.gr"
                    Else
                        _RetriveInfoFromWebPage = "Πρέπει να εκτελεστούν οι κανόνες."
                    End If
                End Try

                ' WebSearchingWords are read straight from the cells, so they ignore the flag
                ' masking. CanFuelBeAltered is True only when the cell is not Nothing, not DBNull,
                ' not blank and converts to True; "False" or an empty cell give False.
                NewSelectionObject = New SelectionFormClass() With {
        .WebSearchingWords = {Convert.ToString(NewDataAVGView.Rows(e.RowIndex).Cells("Make").Value).Trim(), Convert.ToString(NewDataAVGView.Rows(e.RowIndex).Cells("Model").Value).Trim(), Convert.ToString(NewDataAVGView.Rows(e.RowIndex).Cells("Range").Value).Trim()},
        .SeekingInputValues = SeekingFormElements,
        .SeekingColumnName = WantedLabelOrButtonToBePassedInSelectForm.ToString(),
        .KodikosOximatosStringValue = KodikosOximatosStringValue,
        .DailyTaxEditableFieldsObject = NewSeekingObject,
       .RetrieveSeekingValueFromWEBpageGetBoolean = _RetrieveSeekingValueFromWEBpageGetBoolean,
        .RetrieveSeekingValueFromWEBpageGet = _RetriveInfoFromWebPage,
        .WorkingColumn = WorkingColumnName,
        .AliasWorkingColumn = seekingdomaincontent,
        .DistinctMakeModelRangeDictionary = DistinctMakeModelRangeDictionary,
        .CanFuelBeAltered =
        (NewDataAVGView.Rows(e.RowIndex).Cells("CanFuelBeAltered").Value IsNot Nothing AndAlso
         Not IsDBNull(NewDataAVGView.Rows(e.RowIndex).Cells("CanFuelBeAltered").Value) AndAlso
         Not String.IsNullOrWhiteSpace(NewDataAVGView.Rows(e.RowIndex).Cells("CanFuelBeAltered").Value.ToString()) AndAlso
         Convert.ToBoolean(NewDataAVGView.Rows(e.RowIndex).Cells("CanFuelBeAltered").Value))
    }

                ' Only one popup is kept: a new one is built only when none exists or the previous
                ' one was closed and disposed; otherwise the open one is refilled in place.
                If Me.SelectionFormInstance Is Nothing OrElse Me.SelectionFormInstance.IsDisposed Then
                    ' Δημιούργησε νέο μόνο αν δεν υπάρχει ή έκλεισε
                    Me.SelectionFormInstance = New SelectionForm()

                    ' --- Αφαίρεσε το προηγούμενο handler αν υπάρχει για να μην έχει διπλό ---
                    RemoveHandler SelectionFormInstance.ValuePicked, AddressOf OnSelectionValuePicked
                    ' Removing before adding keeps exactly one subscription to ValuePicked, so a
                    ' pick is not handled twice; on a freshly created form the removal finds
                    ' nothing to remove.
                    AddHandler SelectionFormInstance.ValuePicked, AddressOf OnSelectionValuePicked
                    ' The order is title, context object, LoadData, then ReconfigureTheCheckBoxes;
                    ' the reuse path below keeps the same LoadData-then-reconfigure order.
                    Me.SelectionFormInstance.Text = DescriptionGridHeader
                    Me.SelectionFormInstance.SelectionFormObject = NewSelectionObject
                    ' Load πρώτα
                    SelectionFormInstance.LoadData(MyDataTable)
                    ' Reconfigure μετά το Load (αν απαιτείται)
                    Me.SelectionFormInstance.ReconfigureTheCheckBoxes()
                    ' Αλλιώς τοποθέτησέ τη κάτω από τη βασική φόρμα
                    If Not SelectionFormInstance.StayHereCheckBoxSelection Then
                        ' A Manual start position is needed for Location to take effect on the
                        ' first Show; otherwise Windows Forms chooses the position itself.
                        SelectionFormInstance.StartPosition = FormStartPosition.Manual
                        SelectionFormInstance.Location = CellPoint
                    End If

                    ' Showing it with the main form as owner keeps the popup modeless and above
                    ' the main form, so the grid stays clickable while it is open.
                    SelectionFormInstance.Show(Me)
                Else
                    ' --- Αφαίρεσε το προηγούμενο handler αν υπάρχει για να μην έχει διπλό ---
                    RemoveHandler SelectionFormInstance.ValuePicked, AddressOf OnSelectionValuePicked
                    AddHandler SelectionFormInstance.ValuePicked, AddressOf OnSelectionValuePicked

                    If Not Me.SelectionFormInstance.Visible Then ' Σε περίπτωση που είναι κρυφό
                        ' A popup that is hidden but not disposed is made visible again instead of
                        ' being recreated.
                        Me.SelectionFormInstance.Visible = True
                    End If
                    ' A reused popup keeps its current position; only its context, title and data
                    ' change.
                    Me.SelectionFormInstance.SelectionFormObject = NewSelectionObject
                    Me.SelectionFormInstance.Text = DescriptionGridHeader
                    Me.SelectionFormInstance.LoadData(MyDataTable)
                    ' Reconfigure μετά το Load (αν απαιτείται)
                    Me.SelectionFormInstance.ReconfigureTheCheckBoxes()
                    ' Raises the reused popup above other windows, since it may have been covered
                    ' since it was last shown.
                    Me.SelectionFormInstance.BringToFront()
                End If
            End If

        Catch ex As Exception
            ' Shows the exception text in status slot 1; the grid selection made earlier in the
            ' handler is not undone.
            UpdateStatusLabel(1, $"⚠Αδυναμία εκτέλεσης εντολής λόγω προβλήματος : {ex.Message}", Color.IndianRed)
        End Try

    End Sub

    Private Sub NewDataAVGView_DataBindingComplete(sender As Object, e As DataGridViewBindingCompleteEventArgs) Handles NewDataAVGView.DataBindingComplete
        ' While _suppressHandlers is set, completed bindings skip the highlight pass.
        If _suppressHandlers Then Exit Sub
        ' After each completed binding, the rows are re-highlighted using the
        ' NoCorrelationIsNeeded column and the date held in _SelectedDateFromDailyTax.
        HighlightRows(NewDataAVGView, "NoCorrelationIsNeeded", _SelectedDateFromDailyTax)
    End Sub

End Class
