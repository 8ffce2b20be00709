' Checks and corrects one grid row of imported vehicle data against reference tables, rules and
' values read from the vehicle's web page. Results go into three places: a status in
' GeneralIssues, accumulated text in IssuesInformation, and one line per problem in the caller's
' ErrorLogging. ValidateRow gets the lookup pair from CreateURLFromCellClick and passes it to
' GetDataFromWeb. It then applies any car rule to Make, Model and Range, compares the web vehicle
' code with CarRelationDictionary, and applies fuel rules, which can set a new fuel code and
' decide CanFuelBeAltered. When the fuel code is changeable, or the row's rule matches a
' model-altering rule, ExecuteUpdateOnkWat reads a kW value from the page and appends it and a
' rule word to Model. Every change is also recorded through AlterUserSelectionsOnCellsDictionary.
Imports System.Data.OleDb
Imports System.Runtime.InteropServices
Imports AKRegistrationClassLibrary
Imports ExcelDataReader
Imports ExcelDataReader.Log
Imports iTextSharp.text.pdf
Imports Zuby.ADGV

Partial Public Class MainForm
    Inherits Form

    ''' <summary>
    ''' ErrorLogging is passed by reference so the caller gathers messages across many rows.
    ''' Corrections are written straight into the row's cells.
    ''' </summary>
    Private Sub ValidateRow(row As DataGridViewRow, ByVal MakeDictionary As Dictionary(Of String, List(Of String)), ByVal ModelDictionary As Dictionary(Of String, List(Of String)), ByVal RangeDictionary As Dictionary(Of String, List(Of String)), ByVal FuelRulesDictionary As Dictionary(Of Integer, FuelChargingInfoClass), ByVal ApplyOnlyWhenIAmCommingBackFromRules As Boolean, ByRef ErrorLogging As String)


        Dim CountryFactoryCode As String = String.Empty
        Dim MakeImported As String = String.Empty
        Dim OriginalMakeImported As String = String.Empty
        Dim ModelImported As String = String.Empty
        Dim OriginalModelImported As String = String.Empty
        Dim RangeImported As String = String.Empty
        Dim OriginalRangeImported As String = String.Empty
        Dim OriginalCarTypeCodeImported As String = String.Empty
        Dim FuelCodeImported As String = String.Empty
        Dim CarTypeCodeImported As String = String.Empty

        Dim NewCarTypeCode As String = String.Empty
        Dim NewFuelCode As String = String.Empty
        Dim ValueSeekingInWebtao As String = String.Empty
        Dim GoToNext As Integer = 0

        Dim NoSiteFound As Boolean = False
        Dim Altered As Boolean = False
        Dim FuelAltered As Boolean = False

        Dim SeekingInfosFromWebTao As Tuple(Of String, String, String) = New Tuple(Of String, String, String)("", "", "")
        ' The factory code goes through CInt first, so a cell holding 0042 becomes "42". An empty
        ' or non-numeric cell makes CInt throw before any check runs.
        CountryFactoryCode = CInt(row.Cells("Κωδικός Εργοστασίου").Value).ToString().Trim()
        ' The ?. operator yields Nothing only when the cell value itself is Nothing; that case is
        ' what the null checks further down handle.
        MakeImported = row.Cells("Make").Value?.ToString().Trim()
        OriginalMakeImported = row.Cells("OriginalMake").Value?.ToString().Trim()
        ModelImported = row.Cells("Model").Value?.ToString().Trim()
        OriginalModelImported = row.Cells("OriginalModel").Value?.ToString().Trim()
        RangeImported = row.Cells("Range").Value?.ToString().Trim()
        OriginalRangeImported = row.Cells("OriginalRange").Value?.ToString().Trim()
        OriginalCarTypeCodeImported = row.Cells("OriginalΚωδικόςΟχήματος").Value?.ToString().Trim()
        FuelCodeImported = row.Cells("Κωδικός Καυσίμου").Value?.ToString().Trim()
        CarTypeCodeImported = row.Cells("Κωδικός Οχήματος").Value?.ToString().Trim()
        Dim RowAsDataView = CType(row.DataBoundItem, DataRowView)
        ' Both status cells are cleared first, so a row that is validated again shows only this
        ' run's findings.
        row.Cells("GeneralIssues").Value = String.Empty
        row.Cells("IssuesInformation").Value = String.Empty
        ' A code listed in EditableCarTypeCode is shown bold and registered with all flags False.
        ' Any other code, or an empty cell, gets a light coral background.
        If row.Cells("Κωδικός Οχήματος").Value IsNot Nothing AndAlso EditableCarTypeCode.ContainsKey(row.Cells("Κωδικός Οχήματος").Value.ToString().Trim()) Then
            row.Cells("Κωδικός Οχήματος").Style.Font = New Font(NewDataAVGView.Font, FontStyle.Bold)
            AlterUserSelectionsOnCellsDictionary(row.DataGridView.Columns("Κωδικός Οχήματος"), RowAsDataView, Nothing, False, False, False)
        Else
            row.Cells("Κωδικός Οχήματος").Style.BackColor = Color.LightCoral
            row.Cells("Κωδικός Οχήματος").Style.Font = New Font(NewDataAVGView.Font, FontStyle.Regular)
        End If


        ' A code that is missing from CarRelationDictionary is reported as missing. The length
        ' warning is reached only for codes longer than two characters that are in the dictionary.
        ' An empty code passes both checks.
        If CarTypeCodeImported.Trim().Length >= 1 AndAlso Not CarRelationDictionary.ContainsKey(CarTypeCodeImported.Trim().ToUpper()) Then
            ErrorLogging &= String.Format("Η εγγραφή στην γραμμή {0} δεν έχει καταχωρημένο κωδικό οχήματος.{1}", row.Index, vbCrLf)
            row.Cells("GeneralIssues").Value = GeneralError.MissingFromReferencesTable
            row.Cells("IssuesInformation").Value &= String.Format("Δεν υπάρχει καταχώρηση για τον κωδικό οχήματος >{0}< στο πίνακα CarCodes.{1}", CarTypeCodeImported, vbCrLf)
        ElseIf CarTypeCodeImported.Trim().Length > 2 Then

            ErrorLogging &= String.Format("Η εγγραφή στην γραμμή {0} έχει εύρος > 2 χαρακτήρες .{1}", row.Index, vbCrLf)
            row.Cells("GeneralIssues").Value = GeneralError.Unknown
            row.Cells("IssuesInformation").Value &= String.Format("Το >{0}< θα έπρεπε να είναι 1 χαρακτήρας και μόνο.{1}", CarTypeCodeImported, vbCrLf)

        End If

        ' Item1 is the key every later GetSeekingValue call uses. When it is blank the row is
        ' logged and returns with only the checks above done, skipping rules, the web comparison
        ' and the fuel-code checks at the end.
        Dim CarTypeCodeAndWebData As Tuple(Of String, String) = CreateURLFromCellClick(row)
        If String.IsNullOrWhiteSpace(CarTypeCodeAndWebData.Item1) Then
            ErrorLogging &= String.Format("Η εγγραφή στην γραμμή {0} δεν μπορεί να αναζητηθεί στην σελίδα webtao.yme.gov.gr{1}", row.Index, vbCrLf)
            Return
        Else
            ' Make, Model and Range are registered before any rule changes them. They are
            ' registered again below with the altered flag when a car rule applies.
            AlterUserSelectionsOnCellsDictionary(row.DataGridView.Columns("Make"), RowAsDataView, Nothing, Nothing, Nothing, False)
            AlterUserSelectionsOnCellsDictionary(row.DataGridView.Columns("Model"), RowAsDataView, Nothing, Nothing, Nothing, False)
            AlterUserSelectionsOnCellsDictionary(row.DataGridView.Columns("Range"), RowAsDataView, Nothing, Nothing, Nothing, False)
        End If
        GetDataFromWeb(CarTypeCodeAndWebData.Item1, CarTypeCodeAndWebData.Item2)

        ' Rules are matched on the original imported make, model and vehicle code plus the web
        ' key, not on the current cells, so validating a row twice finds the same rule.
        Dim RuleResultCar = GetAnyRelatedCarRule(OriginalMakeImported, OriginalModelImported, OriginalCarTypeCodeImported, CarTypeCodeAndWebData.Item1)
        ' A rule replaces the values only when it matched and supplies all three of Make, Model
        ' and Range. The tooltips keep the values the cells held before.
        If RuleResultCar.Item1 AndAlso Not String.IsNullOrEmpty(RuleResultCar.Item2) AndAlso Not String.IsNullOrEmpty(RuleResultCar.Item3) AndAlso Not String.IsNullOrEmpty(RuleResultCar.Item4) Then
            row.Cells("GeneralIssues").Value = GeneralError.AlteringMakeModelRange
            row.Cells("Make").Value = RuleResultCar.Item2
            row.Cells("Model").Value = RuleResultCar.Item3
            row.Cells("Range").Value = RuleResultCar.Item4
            row.Cells("Make").Style.BackColor = Color.White
            row.Cells("Model").Style.BackColor = Color.White
            row.Cells("Range").Style.BackColor = Color.White

            row.Cells("Make").ToolTipText = "Ο κωδικός κατασκευαστή από το αρχείο του υπουργείου ήταν " & MakeImported
            row.Cells("Model").ToolTipText = "Ο κωδικός μοντέλου από το αρχείο του υπουργείου ήταν " & ModelImported
            row.Cells("Range").ToolTipText = "Ο κωδικός range από το αρχείο του υπουργείου ήταν " & RangeImported
            row.Cells("RuleID").Value = RuleResultCar.Item5
            ' The rule number is named only when Item6 is non-empty.
            If String.IsNullOrEmpty(RuleResultCar.Item6) Then
                row.Cells("IssuesInformation").Value &= "Άλλαξε ο κατασκευαστής,μοντέλο,Range βάση των κανόνων." & vbCrLf
            Else
                row.Cells("IssuesInformation").Value &= "Άλλαξε ο κατασκευαστής,μοντέλο,Range βάση του κανόνα : " & RuleResultCar.Item5.ToString() & vbCrLf
            End If


            Altered = True

            AlterUserSelectionsOnCellsDictionary(row.DataGridView.Columns("Make"), RowAsDataView, Nothing, Altered, Nothing, True)
            AlterUserSelectionsOnCellsDictionary(row.DataGridView.Columns("Model"), RowAsDataView, Nothing, Altered, Nothing, True)
            AlterUserSelectionsOnCellsDictionary(row.DataGridView.Columns("Range"), RowAsDataView, Nothing, Altered, Nothing, True)
        ElseIf Not String.IsNullOrEmpty(RuleResultCar.Item6) Then
            row.Cells("IssuesInformation").Value &= "Πρόβλημα στους κανόνες ! " & RuleResultCar.Item6.ToString() & vbCrLf
            row.Cells("GeneralIssues").Value = GeneralError.ErrorInCarRules
        End If
        ' Three values are read from the fetched page using the search strings loaded at form
        ' start, in the tuple's order. Item3 is the one compared with the vehicle code below.
        SeekingInfosFromWebTao = New Tuple(Of String, String, String)(GetSeekingValue(CarTypeCodeAndWebData.Item1, SeekingStringsFromwebtaoTuple.Item1, ValueSeekingInWebtaoConst), GetSeekingValue(CarTypeCodeAndWebData.Item1, SeekingStringsFromwebtaoTuple.Item2, ValueSeekingInWebtaoConst), GetSeekingValue(CarTypeCodeAndWebData.Item1, SeekingStringsFromwebtaoTuple.Item3, ValueSeekingInWebtaoConst))
        row.Cells("SeekingInfosFromWebTao").Value = SeekingInfosFromWebTao
        ' The page counts as not found only when all three values come back empty; one non-empty
        ' value is enough to go on to the fuel rules.
        If {SeekingInfosFromWebTao.Item1, SeekingInfosFromWebTao.Item2, SeekingInfosFromWebTao.Item3}.All(Function(s) String.IsNullOrEmpty(s)) Then
            row.Cells("GeneralIssues").Value = GeneralError.InternetError
            row.Cells("IssuesInformation").Value &= "Αδυναμία εύρεσης κωδικού οχήματος από το webtao.yme.gov.gr " & vbCrLf
            ErrorLogging &= String.Format("Η εγγραφή στην γραμμή {0} δεν μπορεί να αναζητηθεί στην σελίδα webtao.yme.gov.gr{1}", row.Index, vbCrLf)
            GoToNext += 1
            NoSiteFound = True
        Else
            NoSiteFound = False
        End If


        ' Runs only when the web gave a vehicle code and the imported code is known. The first
        ' entry of its relation list is compared ignoring case, so web x equals relation X.
        If Not String.IsNullOrEmpty(SeekingInfosFromWebTao.Item3) AndAlso CarRelationDictionary.ContainsKey(CarTypeCodeImported.Trim().ToUpper()) Then

            If SeekingInfosFromWebTao.Item3.ToUpper() <> CarRelationDictionary(CarTypeCodeImported.Trim().ToUpper())(0).ToUpper().ToString() Then
                row.Cells("GeneralIssues").Value = GeneralError.Unknown
                row.Cells("IssuesInformation").Value &= "Υπάρχει διαφορά στον κωδικό του οχήματος από το αρχείο του υπουργείου και την σελίδα webtao.yme.gov.gr" & vbCrLf
                ErrorLogging &= String.Format("Η εγγραφή στην γραμμή {0} είναι διαφορετική στον κωδικό του οχήματος από το αρχείο του υπουργείου και την σελίδα webtao.yme.gov.gr{1}", row.Index, vbCrLf)
            End If
        End If

        ' Fuel rules need the page, so they are skipped when nothing was found. CanFuelBeAltered
        ' starts False on each run and only the prefix check below can set it True.
        If Not NoSiteFound Then
            row.Cells("CanFuelBeAltered").Value = False
            For Each element In FuelRulesDictionary
                Try
                    ' Only rules for this row's vehicle code apply. Each fills WebFuelType and
                    ' WebCategoryCharging from the page with its own search strings, so a later
                    ' rule can overwrite what an earlier one wrote.
                    If element.Value.KodikosOximatos.ToUpper().Trim() = CarTypeCodeImported.ToUpper().Trim() Then
                        If Not String.IsNullOrEmpty(element.Value.WebTypeOfFuel) Then row.Cells("WebFuelType").Value = GetSeekingValue(CarTypeCodeAndWebData.Item1, element.Value.WebTypeOfFuel, ValueSeekingInWebtaoConst)
                        If Not String.IsNullOrEmpty(element.Value.WebCategoryOfCharging) Then row.Cells("WebCategoryCharging").Value = GetSeekingValue(CarTypeCodeAndWebData.Item1, element.Value.WebCategoryOfCharging, ValueSeekingInWebtaoConst)
                        If row.Cells("WebCategoryCharging").Value IsNot Nothing AndAlso row.Cells("WebCategoryCharging").Value.ToString().Trim() <> "" Then
                            ' A rule fires when its imported fuel code equals the row's and the
                            ' start of the web charging category equals its search string,
                            ' ignoring case and outer spaces. The length checked is
                            ' HowManyCharactersFromImportedCategoryCharging: with 4 and search
                            ' abcd, category ABCD 2 matches. Mid returns the whole string when it
                            ' is shorter than that count.
                            If element.Value.ImportedFuelCode.ToUpper() = FuelCodeImported AndAlso Mid(row.Cells("WebCategoryCharging").Value.ToString(), 1, element.Value.HowManyCharactersFromImportedCategoryCharging).ToLower().Trim() = element.Value.SeekingStringFromWebCategoryOfCharging.ToLower().Trim() Then
                                ' The code is rewritten and logged only when it differs, so
                                ' reapplying the same rule logs nothing new. Either way the fuel
                                ' cell is registered with the outcome.
                                If row.Cells("Κωδικός Καυσίμου").Value.trim <> element.Value.SettingFuelCode.Trim() Then

                                    row.Cells("Κωδικός Καυσίμου").Value = element.Value.SettingFuelCode.Trim()
                                    row.Cells("GeneralIssues").Value = GeneralError.AlteringFuelCode
                                    row.Cells("IssuesInformation").Value &= "Άλλαξε ο κωδικός καυσίμου βάση του κανόνα με κωδικό " & element.Key.ToString() & vbCrLf
                                    ErrorLogging &= "Στην γραμμή " & row.Index.ToString() & " άλλαξε ο κωδικός καυσίμου βάση του κανόνα με κωδικό " & element.Key.ToString() & vbCrLf
                                    row.Cells("Κωδικός Καυσίμου").Style.BackColor = Color.White
                                    row.Cells("Κωδικός Καυσίμου").ToolTipText = "Ο κωδικός καυσίμου από το αρχείο του υπουργείου ήταν " & FuelCodeImported

                                    FuelAltered = True

                                    AlterUserSelectionsOnCellsDictionary(row.DataGridView.Columns("Κωδικός Καυσίμου"), RowAsDataView, Nothing, Nothing, FuelAltered, True)

                                Else
                                    FuelAltered = False
                                    AlterUserSelectionsOnCellsDictionary(row.DataGridView.Columns("Κωδικός Καυσίμου"), RowAsDataView, Nothing, Nothing, FuelAltered, True)

                                End If
                            End If
                            ' Same fuel code but a different prefix: CanFuelBeAltered becomes True
                            ' only when no rule anywhere in FuelRulesDictionary, for any vehicle
                            ' code, matches this category's prefix.
                            If element.Value.ImportedFuelCode.ToUpper() = FuelCodeImported AndAlso Mid(row.Cells("WebCategoryCharging").Value.ToString(), 1, element.Value.HowManyCharactersFromImportedCategoryCharging).ToLower().Trim() <> element.Value.SeekingStringFromWebCategoryOfCharging.ToLower().Trim() Then

                                Dim canchange = FuelRulesDictionary.Values.Any(Function(s As FuelChargingInfoClass) s.ImportedFuelCode = FuelCodeImported AndAlso Mid(row.Cells("WebCategoryCharging").Value.ToString(), 1, s.HowManyCharactersFromImportedCategoryCharging).ToLower().Trim() = s.SeekingStringFromWebCategoryOfCharging.ToLower().Trim())
                                row.Cells("CanFuelBeAltered").Value = Not canchange
                            End If
                        End If
                    End If
                Catch ex As Exception
                    ' A rule that throws shows a message box naming the row's make, model and
                    ' factory code, and the loop moves on to the next rule.
                    MsgBox("Αποτυχία αλλάγης κωδικού καυσίμου : " & ex.Message & vbCrLf & "Make : " & OriginalMakeImported & vbCrLf & "Model : " & OriginalModelImported & vbCrLf & "CountryFactoryCode : " & CountryFactoryCode & vbCrLf, MsgBoxStyle.Critical, "Error")
                End Try

            Next

            ' When the prefix check left the fuel code changeable, the fuel cell is made bold and
            ' registered as altered. The kW step then runs with the imported model as its base.
            If CBool(row.Cells("CanFuelBeAltered").Value) Then
                row.Cells("Κωδικός Καυσίμου").Style.Font = New Font(NewDataAVGView.Font, FontStyle.Bold)
                FuelAltered = True

                AlterUserSelectionsOnCellsDictionary(row.DataGridView.Columns("Κωδικός Καυσίμου"), RowAsDataView, Nothing, Nothing, FuelAltered, True)

                ExecuteUpdateOnkWat(row, CarTypeCodeImported, CarTypeCodeAndWebData, ModelImported, "", ErrorLogging, False, True)
            End If
            ' RuleId holds the car rule number set above, or whatever the bound row already had. A
            ' model-altering rule whose
            ' AddWordToModelWhenEmptyModelFoundResultedIncludeModelAlongMake equals that number
            ' also triggers the kW step, except when the number is -1.
            Dim Rulerowforcode = row.Cells("RuleId").Value
            If Rulerowforcode IsNot Nothing AndAlso Rulerowforcode IsNot DBNull.Value Then

                Dim resultForceRule = ModelAlteringRulesBasedOnFuelObject.ModelAlteringRulesBasedOnFuelClassDict.Values.Any(Function(item) row.Cells("RuleId").Value = item.AddWordToModelWhenEmptyModelFoundResultedIncludeModelAlongMake)
                If resultForceRule And Rulerowforcode <> -1 Then
                    FuelAltered = True

                    AlterUserSelectionsOnCellsDictionary(row.DataGridView.Columns("Κωδικός Καυσίμου"), RowAsDataView, Nothing, Nothing, FuelAltered, True)
                    ' Built from the rule's model (or the imported one), so a suffix added above is
                    ' not added twice.
                    ExecuteUpdateOnkWat(row, CarTypeCodeImported, CarTypeCodeAndWebData, If(Altered, RuleResultCar.Item3, ModelImported), "", ErrorLogging, False, True)
                End If
            End If
        End If

        ' These checks run for every row that reached the web step. When triggered they replace
        ' the issue text rather than append to it.
        If String.IsNullOrEmpty(FuelCodeImported) Then
            ErrorLogging &= String.Format("Η εγγραφή στην γραμμή {0} δεν έχει κωδικό καυσίμου.{1}", row.Index, vbCrLf)
            row.Cells("GeneralIssues").Value = GeneralError.MissingFromReferencesTable
            row.Cells("IssuesInformation").Value = "Δεν υπάρχει κωδικός καυσίμου."
        End If
        If Not IsNumeric(FuelCodeImported) Then
            ErrorLogging &= String.Format("Η εγγραφή στην γραμμή {0} δεν είναι αριθμός.{1}", row.Index, vbCrLf)
            row.Cells("GeneralIssues").Value = GeneralError.Unknown
            row.Cells("IssuesInformation").Value = "Ο κωδικός καυσίμου δεν είναι αριθμός."
        End If
    End Sub

    ''' <summary>
    ''' Appends the kW value and a rule word to Model for each model-altering rule of this vehicle
    ''' code whose imported fuel code equals the row's current fuel code.
    ''' ResultCreateURLFromCellClick is late-bound, so its Item1 is resolved at run time and must be
    ''' the pair from CreateURLFromCellClick. IsAlteredByRules is set True by reference when Model
    ''' changes.
    ''' </summary>
    Private Sub ExecuteUpdateOnkWat(ByVal row As DataGridViewRow, ByVal KodikosOxhmatos As String, ByVal ResultCreateURLFromCellClick As Object, ByVal SeekingModel As String, ByVal ImportingNewModel As String, ByRef ErrorLogging As String, ByVal IsAlteredByUser As Boolean, ByRef IsAlteredByRules As Boolean, Optional ByVal TriggeredByUsersSelection As Boolean = False)
        Dim UserConfirmed As Boolean = True
        Dim UserAnswer As DialogResult = DialogResult
        Dim ApplyChange As Boolean = False

        For Each element In ModelAlteringRulesBasedOnFuelObject.ModelAlteringRulesBasedOnFuelClassDict
            If element.Value.KodikosOximatos.ToUpper().Trim() = KodikosOxhmatos.ToUpper().Trim() Then
                If Not String.IsNullOrEmpty(element.Value.WebCategoryOfCharging) Then
                    ' The rule's WebCategoryOfCharging is used here as the search string for the
                    ' kW value on the page.
                    Dim KWattValue As String = GetSeekingValue(ResultCreateURLFromCellClick.Item1, element.Value.WebCategoryOfCharging, ValueSeekingInWebtaoConst).ToString()
                    If Not String.IsNullOrEmpty(KWattValue) Then
                        ' Only the whole part before the first dot or comma is kept, so 85.5 and
                        ' 85,5 both give 85. Integer.Parse throws if that part is not a number.
                        row.Cells("Kwatt").Value = Integer.Parse(KWattValue.Split(New Char() {"."c, ","c})(0)).ToString()
                        ' The Kwatt cell is filled for every rule of this vehicle code. Model
                        ' changes only when the rule's imported fuel code equals the row's fuel
                        ' code, which may already be one a fuel rule set.
                        If row.Cells("Κωδικός Καυσίμου").Value.ToString().Trim() = element.Value.ImportedFuelCode.Trim() Then
                            ' This is form-level state; it holds the upper-case word of the last
                            ' rule that matched.
                            KWattWordDefineWhenAlteringElectric = element.Value.AppendToModel.ToString().ToUpper()
                            ApplyChange = True
                            ' Only user-triggered runs ask. If Model already contains the kW
                            ' number or the rule word, an OK/Cancel box decides, and Cancel leaves
                            ' Model as it is for this rule. ValidateRow never passes True here, so
                            ' its runs never ask.
                            If TriggeredByUsersSelection Then
                                If row.Cells("Model").Value.Contains(Integer.Parse(KWattValue.Split(New Char() {"."c, ","c})(0)).ToString()) Or row.Cells("Model").Value.ToString().ToUpper().Contains(element.Value.AppendToModel.ToString().ToUpper()) Then
                                    Dim UserMessage As String = "Η εγγραφή που υπάρχει ήδη " & row.Cells("Model").Value.ToString() & vbCrLf & "περιέχει την λέξη " & Integer.Parse(KWattValue.Split(New Char() {"."c, ","c})(0)).ToString() & vbCrLf & "είτε την λέξη " & element.Value.AppendToModel & vbCrLf & "οι οποίες θα προστεθούν στο τέλος της model που υπάρχει ήδη και θα σχηματιστεί αυτό " & vbCrLf & ImportingNewModel.Trim() & " " & Integer.Parse(KWattValue.Split(New Char() {"."c, ","c})(0)).ToString() & " " & element.Value.AppendToModel & vbCrLf & vbCrLf & "Ελέξτε την λέξη και αποφασίσετε για την τελική επιλογή."
                                    UserAnswer = CType(MsgBox(UserMessage, MsgBoxStyle.OkCancel Or MsgBoxStyle.Question, "Επιλογή από τον χρήστη"), DialogResult)
                                    If UserAnswer = DialogResult.OK Then
                                        ApplyChange = True
                                    ElseIf UserAnswer = DialogResult.Cancel Then
                                        ApplyChange = False
                                    End If
                                End If
                                ApplyChange = ApplyChange And UserConfirmed
                            End If
                            If ApplyChange Then
                                ' Model is rebuilt from ImportingNewModel when given, otherwise
                                ' from SeekingModel, and never from the current cell. For example,
                                ' ALPHA with 85 and EV gives ALPHA 85 EV.
                                If Not String.IsNullOrEmpty(ImportingNewModel) Then
                                    row.Cells("Model").Value = ImportingNewModel.Trim() & " " & Integer.Parse(KWattValue.Split(New Char() {"."c, ","c})(0)).ToString() & " " & element.Value.AppendToModel
                                Else
                                    row.Cells("Model").Value = SeekingModel.Trim() & " " & Integer.Parse(KWattValue.Split(New Char() {"."c, ","c})(0)).ToString() & " " & element.Value.AppendToModel
                                End If
                                row.Cells("GeneralIssues").Value = GeneralError.AddingToModelKwBasedOnRules
                                row.Cells("IssuesInformation").Value &= "Προστέθηκε στο Model το χαρακτηριστικό Kw Βαση του κανόνα." & element.Key.ToString() & vbCrLf
                                ErrorLogging &= "Στην γραμμή " & row.Index.ToString() & " προστέθηκε στο Model το χαρακτηριστικό Kw Βαση του κανόνα. " & element.Key.ToString() & vbCrLf
                                row.Cells("Model").Style.BackColor = Color.LightSkyBlue
                                ' The tooltip shows the base model, plus the imported one when it
                                ' was given.
                                row.Cells("Model").ToolTipText = "Ο κωδικός Model από το αρχείο του υπουργείου ήταν " & SeekingModel & If(String.IsNullOrEmpty(ImportingNewModel), "", " + " & ImportingNewModel)
                                IsAlteredByRules = True
                                Dim RowAsDataView As DataRowView = CType(row.DataBoundItem, DataRowView)
                                ' Registered with the user flag passed in and the rule flag now
                                ' True.
                                AlterUserSelectionsOnCellsDictionary(row.DataGridView.Columns("Model"), RowAsDataView, IsAlteredByUser, IsAlteredByRules, True, True)
                            End If
                        End If
                    End If
                End If
            End If
        Next
    End Sub
End Class
