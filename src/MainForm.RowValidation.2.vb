' Validates one grid row of imported vehicle data against lookup dictionaries and a web page whose
' URL is built from the row, rewriting cells when configured rules apply. ValidateRow reads the
' row's cells and checks the vehicle code against CarRelationDictionary. It then builds the URL,
' applies any make/model/range rule and scrapes three values. Finally it runs the fuel rules,
' which may change the fuel code and decide whether the kW step runs. ExecuteUpdateOnkWat is that
' step: it scrapes a power figure and appends it, with a word taken from the rule, to the Model
' cell. Outcomes go to the GeneralIssues and IssuesInformation cells, the ByRef ErrorLogging text,
' cell colours and tooltips, and calls to AlterUserSelectionsOnCellsDictionary for each altered
' column of the bound row.
Imports iTextSharp.text.pdf
Imports Renci.SshNet
Imports System.Net.Http
Imports HtmlAgilityPack
Imports Microsoft.Web.WebView2.Core
Imports Zuby


Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs the checks in a fixed order on a single row, and later steps overwrite GeneralIssues,
    ''' so the value left there comes from the last check that fired. The Make, Model and Range
    ''' dictionary parameters are not read here. ApplyOnlyWhenIAmCommingBackFromRules is not read
    ''' here either. ErrorLogging is ByRef, so messages accumulate across calls for many rows.
    ''' </summary>
    Private Sub ValidateRow(ByVal row As DataGridViewRow, ByVal MakeDictionary As Dictionary(Of String, List(Of String)),
            ByVal ModelDictionary As Dictionary(Of String, List(Of String)), ByVal RangeDictionary As Dictionary(Of String, List(Of String)),
                            ByVal FuelRulesDictionary As Dictionary(Of Integer, FuelChargingInfoClass), ByVal ApplyOnlyWhenIAmCommingBackFromRules As Boolean, ByRef ErrorLogging As String)
        Dim κωδικός_Εργοστασίου As String = ""
        Dim Make As String = ""
        Dim OriginalMake As String = ""
        Dim Model As String = ""
        Dim OriginalModel As String = ""
        Dim Range As String = ""
        Dim OriginalRange As String = ""
        Dim OriginalΚωδικόςΟχήματος As String = ""
        Dim KodikosOxhmatos As String = ""
        Dim KodikosKauisou As String = ""
        Dim Eidos As String = ""
        Dim Kwattoras As String = ""
        Dim KwatStr As String = ""
        Dim RowData As DataRowView
        Dim datavalue As Object

        ' Item1 is the lookup URL and is also the key passed to every GetSeekingValue call below;
        ' Item2 goes only to GetDataFromWeb.
        Dim ResultCreateURLFromCellClick As Tuple(Of String, String)
        ' Item1 is a found flag, Items 2 to 4 are the replacement make, model and range, Item5 is
        ' the rule id and Item6 is an error or detail message.
        Dim ResultGetAnyRelatedCarRule As Tuple(Of Boolean, String, String, String, Integer, String)
        Dim errCounter As Integer = 0
        Dim IsSomethingWrong As Boolean = False
        Dim IsAlteredByRules As Boolean = False
        ' Starts as three empty strings, so it holds a value even when the URL branch is skipped.
        Dim TupleFromVehicleInfo As Tuple(Of String, String, String) = New Tuple(Of String, String, String)("", "", "")

        κωδικός_Εργοστασίου = CInt(row.Cells("Κωδικός Εργοστασίου").Value).ToString.Trim
        ' The null-conditional ?. makes these variables Nothing rather than throwing when a cell
        ' is empty. The values read here are the pre-rule values that later tooltips quote.
        Make = row.Cells("Make").Value?.ToString.Trim
        OriginalMake = row.Cells("OriginalMake").Value?.ToString.Trim
        Model = row.Cells("Model").Value?.ToString.Trim
        OriginalModel = row.Cells("OriginalModel").Value?.ToString.Trim
        Dim ModelBeforeKw As String = If(String.IsNullOrEmpty(OriginalModel), Model, OriginalModel)
        Range = row.Cells("Range").Value?.ToString.Trim
        OriginalRange = row.Cells("OriginalRange").Value?.ToString.Trim
        OriginalΚωδικόςΟχήματος = row.Cells("OriginalΚωδικόςΟχήματος").Value?.ToString.Trim
        KodikosKauisou = row.Cells("Κωδικός Καυσίμου").Value?.ToString.Trim
        KodikosOxhmatos = row.Cells("Κωδικός Οχήματος").Value?.ToString.Trim


        ' The bound DataRowView is handed to every AlterUserSelectionsOnCellsDictionary call so
        ' changes are tied to the source row.
        RowData = row.DataBoundItem 'trying to get the source datarow

        ' Clears the issue cells first so that revalidating a row does not append to the text left
        ' by an earlier run.
        row.Cells("GeneralIssues").Value = String.Empty
        row.Cells("IssuesInformation").Value = String.Empty

        ' Vehicle codes found in EditableCarTypeCode are shown bold and registered as a user
        ' selection (flags True, False). Other codes are shown in light coral.
        If row.Cells("Κωδικός Οχήματος").Value IsNot Nothing AndAlso EditableCarTypeCode.ContainsKey(row.Cells("Κωδικός Οχήματος").Value.ToString.Trim) Then
            row.Cells("Κωδικός Οχήματος").Style.Font = New Font(NewDataAVGView.Font, FontStyle.Bold)
            AlterUserSelectionsOnCellsDictionary(row.DataGridView.Columns("Κωδικός Οχήματος"), RowData, Nothing, True, False)
        Else
            row.Cells("Κωδικός Οχήματος").Style.BackColor = Color.LightCoral
            row.Cells("Κωδικός Οχήματος").Style.Font = New Font(NewDataAVGView.Font, FontStyle.Regular)
        End If

        '############ checking if the car code exists in our database yme calculations
        If KodikosOxhmatos.Trim.Length >= 1 AndAlso Not CarRelationDictionary.ContainsKey(KodikosOxhmatos.Trim.ToUpper) Then
            ErrorLogging += String.Format("Η εγγραφή στην γραμμή {0} δεν έχει καταχωρημένο κωδικό οχήματος.{1}", row.Index, vbNewLine)
            row.Cells("GeneralIssues").Value = GeneralError.MissingFromReferencesTable
            row.Cells("IssuesInformation").Value &= String.Format("Δεν υπάρχει καταχώρηση για τον κωδικό οχήματος >{0}< στο πίνακα CarCodes.{1}", KodikosOxhmatos, vbNewLine)
        ElseIf KodikosOxhmatos.Trim.Length > 2 Then
            ErrorLogging += String.Format("Η εγγραφή στην γραμμή {0} έχει εύρος > 2 χαρακτήρες .{1}", row.Index, vbNewLine)
            row.Cells("GeneralIssues").Value = GeneralError.Unknown
            row.Cells("IssuesInformation").Value &= String.Format("Το >{0}< θα έπρεπε να είναι 1 χαρακτήρας και μόνο.{1}", KodikosOxhmatos, vbNewLine)
        End If


        ResultCreateURLFromCellClick = CreateURLFromCellClick(row)



        ' Without a URL the row is only logged. Every check that follows, including the fuel-code
        ' checks at the end, lives in the Else branch and is skipped.
        If String.IsNullOrWhiteSpace(ResultCreateURLFromCellClick.Item1) Then
            ErrorLogging += String.Format("Η εγγραφή στην γραμμή {0} δεν μπορεί να αναζητηθεί στην σελίδα webtao.yme.gov.gr{1}", row.Index, vbNewLine)

        Else
            ' Runs before the rule lookup and the scraping calls, which all reuse the same URL.
            GetDataFromWeb(ResultCreateURLFromCellClick.Item1, ResultCreateURLFromCellClick.Item2)


            ' The rule lookup uses the Original* values, not the current cells, so a row already
            ' rewritten by a rule still matches the same rule.
            ResultGetAnyRelatedCarRule = GetAnyRelatedCarRule(OriginalMake, OriginalModel, OriginalΚωδικόςΟχήματος, ResultCreateURLFromCellClick.Item1)

            ' A rule is applied only when the flag is set and all three replacement values are
            ' non-empty. A partial rule falls through to the error branch if it carries a message.
            If ResultGetAnyRelatedCarRule.Item1 AndAlso Not String.IsNullOrEmpty(ResultGetAnyRelatedCarRule.Item2) AndAlso
                        Not String.IsNullOrEmpty(ResultGetAnyRelatedCarRule.Item3) AndAlso Not String.IsNullOrEmpty(ResultGetAnyRelatedCarRule.Item4) Then
                'RULES.........
                row.Cells("GeneralIssues").Value = GeneralError.AlteringMakeModelRange
                row.Cells("Make").Value = ResultGetAnyRelatedCarRule.Item2
                row.Cells("Model").Value = ResultGetAnyRelatedCarRule.Item3
                ModelBeforeKw = ResultGetAnyRelatedCarRule.Item3
                row.Cells("Range").Value = ResultGetAnyRelatedCarRule.Item4

                row.Cells("Make").Style.BackColor = Color.White
                row.Cells("Model").Style.BackColor = Color.White
                row.Cells("Range").Style.BackColor = Color.White
                ' The tooltips keep the values that were in the cells before the rule, read at the
                ' start of this method.
                row.Cells("Make").ToolTipText = "Ο κωδικός κατασκευαστή από το αρχείο του υπουργείου ήταν " + Make
                row.Cells("Model").ToolTipText = "Ο κωδικός μοντέλου από το αρχείο του υπουργείου ήταν " + Model
                row.Cells("Range").ToolTipText = "Ο κωδικός range από το αρχείο του υπουργείου ήταν " + Range
                row.Cells("RuleID").Value = ResultGetAnyRelatedCarRule.Item5
                If String.IsNullOrEmpty(ResultGetAnyRelatedCarRule.Item6) Then
                    row.Cells("IssuesInformation").Value &= "Άλλαξε ο κατασκευαστής,μοντέλο,Range βάση των κανόνων." + vbNewLine
                Else
                    row.Cells("IssuesInformation").Value &= "Άλλαξε ο κατασκευαστής,μοντέλο,Range βάση του κανόνα : " + ResultGetAnyRelatedCarRule.Item5.ToString + vbNewLine
                End If

                IsAlteredByRules = True

                ' Each rewritten column is registered with both flags True, marking it as altered
                ' by rules.
                AlterUserSelectionsOnCellsDictionary(row.DataGridView.Columns("Make"), RowData, Nothing, IsAlteredByRules, True)
                AlterUserSelectionsOnCellsDictionary(row.DataGridView.Columns("Model"), RowData, Nothing, IsAlteredByRules, True)
                AlterUserSelectionsOnCellsDictionary(row.DataGridView.Columns("Range"), RowData, Nothing, IsAlteredByRules, True)
            ElseIf Not String.IsNullOrEmpty(ResultGetAnyRelatedCarRule.Item6) Then

                row.Cells("IssuesInformation").Value &= "Πρόβλημα στους κανόνες ! " + ResultGetAnyRelatedCarRule.Item6.ToString + vbNewLine
                row.Cells("GeneralIssues").Value = GeneralError.ErrorInCarRules
            End If

            TupleFromVehicleInfo = New Tuple(Of String, String, String)(ScrapperModule.GetSeekingValue(ResultCreateURLFromCellClick.Item1, SeekingStringsFromwebtaoTuple.Item1, 1500),
                                                                        ScrapperModule.GetSeekingValue(ResultCreateURLFromCellClick.Item1, SeekingStringsFromwebtaoTuple.Item2, 1500),
                                                                        ScrapperModule.GetSeekingValue(ResultCreateURLFromCellClick.Item1, SeekingStringsFromwebtaoTuple.Item3, 1500))

            ' The whole tuple is stored in the cell so the scraped values stay with the row.
            row.Cells("SeekingInfosFromWebTao").Value = TupleFromVehicleInfo







            ' When all three values are empty, the page is treated as unreachable.
            ' IsSomethingWrong then stays True, and the whole fuel-rule block below is skipped.
            If {TupleFromVehicleInfo.Item1, TupleFromVehicleInfo.Item2, TupleFromVehicleInfo.Item3}.All(Function(s) String.IsNullOrEmpty(s)) Then
                row.Cells("GeneralIssues").Value = GeneralError.InternetError
                row.Cells("IssuesInformation").Value &= "Αδυναμία εύρεσης κωδικού οχήματος από το webtao.yme.gov.gr " + vbNewLine
                ErrorLogging += String.Format("Η εγγραφή στην γραμμή {0} δεν μπορεί να αναζητηθεί στην σελίδα webtao.yme.gov.gr{1}", row.Index, vbNewLine)
                errCounter += 1
                IsSomethingWrong = True
            Else
                IsSomethingWrong = False
            End If

            ' Compares the scraped code, case-insensitively, with the first entry of the reference
            ' list for the vehicle code. A mismatch is reported but does not stop further
            ' processing.
            If Not String.IsNullOrEmpty(TupleFromVehicleInfo.Item3) AndAlso CarRelationDictionary.ContainsKey(KodikosOxhmatos.Trim.ToUpper) Then
                If TupleFromVehicleInfo.Item3.ToUpper.ToString <> CarRelationDictionary(KodikosOxhmatos.Trim.ToUpper)(0).ToUpper.ToString Then
                    row.Cells("GeneralIssues").Value = GeneralError.Unknown
                    row.Cells("IssuesInformation").Value &= "Υπάρχει διαφορά στον κωδικό του οχήματος από το αρχείο του υπουργείου και την σελίδα webtao.yme.gov.gr" + vbNewLine
                    ErrorLogging += String.Format("Η εγγραφή στην γραμμή {0} είναι διαφορετική στον κωδικό του οχήματος από το αρχείο του υπουργείου και την σελίδα webtao.yme.gov.gr{1}", row.Index, vbNewLine)
                End If
            End If

            '##########################check if we can alter the fuel when the vehicle type code is next to rule

            If Not IsSomethingWrong Then
                ' Reset before the loop. Any matching rule can set it again, and the last rule to
                ' do so decides the value.
                row.Cells("CanFuelBeAltered").Value = False
                Dim HasDictionaryAbleToAlterFuel As Boolean

                ' Only rules whose KodikosOximatos equals the row's vehicle code (trimmed,
                ' upper-case) do anything. Each rule runs in its own Try, so one failing rule does
                ' not stop the others.
                For Each KeyValuePairFromDic As KeyValuePair(Of Integer, FuelChargingInfoClass) In FuelRulesDictionary
                    Try
                        If KeyValuePairFromDic.Value.KodikosOximatos.ToUpper.Trim = KodikosOxhmatos.ToUpper.Trim Then 'checking the Code of vehicle
                            If Not String.IsNullOrEmpty(KeyValuePairFromDic.Value.WebTypeOfFuel) Then
                                ' These scraped values overwrite the web cells for each matching
                                ' rule, so later rules see the values written by earlier ones.
                                row.Cells("WebFuelType").Value = ScrapperModule.GetSeekingValue(ResultCreateURLFromCellClick.Item1, KeyValuePairFromDic.Value.WebTypeOfFuel, 1500)
                            End If
                            If Not String.IsNullOrEmpty(KeyValuePairFromDic.Value.WebCategoryOfCharging) Then
                                row.Cells("WebCategoryCharging").Value = ScrapperModule.GetSeekingValue(ResultCreateURLFromCellClick.Item1, KeyValuePairFromDic.Value.WebCategoryOfCharging, 1500)
                            End If
                            If row.Cells("WebCategoryCharging").Value IsNot Nothing AndAlso row.Cells("WebCategoryCharging").Value.ToString.Trim <> "" Then
                                ' Mid(s, 1, n) takes the first n characters. For example, with a
                                ' charging text "ABCDEF" and n = 3, "abc" is compared with the
                                ' rule's search string. The rule also needs its imported fuel code
                                ' to equal the row's original fuel code.
                                If KeyValuePairFromDic.Value.ImportedFuelCode.ToUpper = KodikosKauisou AndAlso Mid(row.Cells("WebCategoryCharging").Value.ToString, 1, KeyValuePairFromDic.Value.HowManyCharactersFromImportedCategoryCharging).ToLower.Trim = KeyValuePairFromDic.Value.SeekingStringFromWebCategoryOfCharging.ToLower.Trim Then
                                    ' When the cell already holds the target code, no message or
                                    ' recolouring is added, but the column is still registered as
                                    ' rule-altered.
                                    If row.Cells("Κωδικός Καυσίμου").Value <> KeyValuePairFromDic.Value.SettingFuelCode Then 'checking if i didnt  change it myself
                                        row.Cells("Κωδικός Καυσίμου").Value = KeyValuePairFromDic.Value.SettingFuelCode
                                        row.Cells("GeneralIssues").Value = GeneralError.AlteringFuelCode
                                        row.Cells("IssuesInformation").Value &= "Άλλαξε ο κωδικός καυσίμου βάση του κανόνα με κωδικό " + KeyValuePairFromDic.Key.ToString() + vbNewLine
                                        ErrorLogging += "Στην γραμμή " + row.Index.ToString + " άλλαξε ο κωδικός καυσίμου βάση του κανόνα με κωδικό " + KeyValuePairFromDic.Key.ToString + vbNewLine
                                        row.Cells("Κωδικός Καυσίμου").Style.BackColor = Color.White
                                        ' KodikosKauisou still holds the value read at the start,
                                        ' so the tooltip shows the fuel code as imported.
                                        row.Cells("Κωδικός Καυσίμου").ToolTipText = "Ο κωδικός καυσίμου από το αρχείο του υπουργείου ήταν " + KodikosKauisou
                                        IsAlteredByRules = True
                                        AlterUserSelectionsOnCellsDictionary(row.DataGridView.Columns("Κωδικός Καυσίμου"), RowData, Nothing, IsAlteredByRules, True)
                                    Else
                                        IsAlteredByRules = True
                                        AlterUserSelectionsOnCellsDictionary(row.DataGridView.Columns("Κωδικός Καυσίμου"), RowData, Nothing, IsAlteredByRules, True)
                                    End If
                                End If

                                'EXECUTING THE LAST ALTERATION BASED ON DICTIONARY
                                If KeyValuePairFromDic.Value.ImportedFuelCode.ToUpper = KodikosKauisou AndAlso Mid(row.Cells("WebCategoryCharging").Value.ToString, 1, KeyValuePairFromDic.Value.HowManyCharactersFromImportedCategoryCharging).ToLower.Trim <> KeyValuePairFromDic.Value.SeekingStringFromWebCategoryOfCharging.ToLower.Trim Then

                                    HasDictionaryAbleToAlterFuel = FuelRulesDictionary.Values.Any(Function(x As FuelChargingInfoClass)
                                                                                                      Return x.SeekingStringFromWebCategoryOfCharging.ToLower.Trim = Mid(row.Cells("WebCategoryCharging").Value.ToString, 1, x.HowManyCharactersFromImportedCategoryCharging).ToLower.Trim
                                                                                                  End Function)
                                    row.Cells("CanFuelBeAltered").Value = Not HasDictionaryAbleToAlterFuel
                                End If


                            End If
                        End If
                    Catch ex As Exception
                        ' The factory code is shown with the exception message to identify the
                        ' row. The loop then continues with the next rule.
                        MsgBox("Αποτυχία αλλάγης κωδικού καυσίμου : " + ex.Message + vbNewLine + κωδικός_Εργοστασίου, MsgBoxStyle.Critical, "Error")
                    End Try

                Next
                ' A row whose charging category matches no fuel rule is bolded and registered as a
                ' user selection. The kW step then runs with the current Model;
                ' TriggeredByUsersSelection defaults to False, so no dialog appears.
                If CBool(row.Cells("CanFuelBeAltered").Value) Then 'we alter the fuel if can be altered
                    row.Cells("Κωδικός Καυσίμου").Style.Font = New Font(NewDataAVGView.Font, FontStyle.Bold)
                    AlterUserSelectionsOnCellsDictionary(row.DataGridView.Columns("Κωδικός Καυσίμου"), RowData, Nothing, True, False)
                    ExecuteUpdateOnkWat(row, KodikosOxhmatos, ResultCreateURLFromCellClick, Model, "", ErrorLogging, False, True)
                End If
                datavalue = row.Cells("RuleId").Value
                If datavalue IsNot Nothing AndAlso datavalue IsNot DBNull.Value Then
                    ' True when any model-altering rule has HasKwCategoryToAlter equal to str_yes,
                    ' ignoring case. Together with a rule id other than -1, this triggers the kW
                    ' step on the rule's model.
                    Dim HasKwCategory As Boolean = ModelAlteringRulesBasedOnFuelObject.ModelAlteringRulesBasedOnFuelClassDict.Values.Any(Function(O As ModelAlteringRulesBasedOnFuelClass)
                                                                                                                                               Return O.HasKwCategoryToAlter.ToString.ToLower = str_yes.ToString.ToLower
                                                                                                                                           End Function)
                    If HasKwCategory And datavalue <> -1 Then
                        AlterUserSelectionsOnCellsDictionary(row.DataGridView.Columns("Κωδικός Καυσίμου"), RowData, Nothing, True, True)
                        ExecuteUpdateOnkWat(row, KodikosOxhmatos, ResultCreateURLFromCellClick, ModelBeforeKw, "", ErrorLogging, False, True)
                    End If
                End If

            End If


            ' These two checks replace IssuesInformation rather than appending, discarding earlier
            ' text. An empty code also fails IsNumeric, so for an empty code the second message
            ' and GeneralIssues value win.
            If String.IsNullOrEmpty(KodikosKauisou) Then

                ErrorLogging += String.Format("Η εγγραφή στην γραμμή {0} δεν έχει κωδικό καυσίμου.{1}", row.Index, vbNewLine)
                row.Cells("GeneralIssues").Value = GeneralError.MissingFromReferencesTable
                row.Cells("IssuesInformation").Value = "Δεν υπάρχει κωδικός καυσίμου."
            End If
            If Not IsNumeric(KodikosKauisou) Then

                ErrorLogging += String.Format("Η εγγραφή στην γραμμή {0} δεν είναι αριθμός.{1}", row.Index, vbNewLine)
                row.Cells("GeneralIssues").Value = GeneralError.Unknown
                row.Cells("IssuesInformation").Value = "Ο κωδικός καυσίμου δεν είναι αριθμός."
            End If

        End If


    End Sub

    ''' <summary>
    ''' Adds a "&lt;model&gt; &lt;kW&gt; &lt;word&gt;" form to the Model cell for every
    ''' model-altering rule that matches the vehicle code and the current fuel code.
    ''' ResultCreateURLFromCellClick is typed Object, so .Item1 is resolved late-bound at run time.
    ''' IsAlteredByRules is ByRef and is set to True for the caller when the model changes.
    ''' </summary>
    Private Sub ExecuteUpdateOnkWat(ByVal row As DataGridViewRow, ByVal KodikosOxhmatos As String, ByVal ResultCreateURLFromCellClick As Object,
                                    ByVal SeekingModel As String, ByVal ImportingNewModel As String, ByRef ErrorLogging As String, ByVal IsAlteredByUser As Boolean, ByRef IsAlteredByRules As Boolean, Optional ByVal TriggeredByUsersSelection As Boolean = False)
        Dim kwattString As String
        Dim IsAllowedToExecute As Boolean = True
        ' Starts from the form's own DialogResult. It changes only when the confirmation dialog is
        ' shown.
        Dim UserDialogResult As DialogResult = Me.DialogResult
        Dim IsCustomerOk As Boolean = False

        For Each kvp As KeyValuePair(Of Integer, ModelAlteringRulesBasedOnFuelClass) In ModelAlteringRulesBasedOnFuelObject.ModelAlteringRulesBasedOnFuelClassDict

            If kvp.Value.KodikosOximatos.ToUpper.Trim = KodikosOxhmatos.ToUpper.Trim Then

                If Not String.IsNullOrEmpty(kvp.Value.WebCategoryOfCharging) Then
                    ' Scrapes the power figure using the rule's search string. The rule is skipped
                    ' when the page gives nothing.
                    kwattString = ScrapperModule.GetSeekingValue(ResultCreateURLFromCellClick.Item1, kvp.Value.WebCategoryOfCharging, 1500).ToString
                    If Not String.IsNullOrEmpty(kwattString) Then
                        ' Keeps only the integer part. For example, "85.3" or "85,3" splits to
                        ' "85", and Integer.Parse gives 85.
                        row.Cells("Kwatt").Value = Integer.Parse(kwattString.Split("."c, ","c)(0)).ToString
                        ' Compares against the current fuel cell, which the fuel rules in
                        ' ValidateRow may already have changed.
                        If row.Cells("Κωδικός Καυσίμου").Value.ToString.Trim = kvp.Value.ImportedFuelCode.Trim Then
                            ' Stores the rule's word, upper-cased, in a form-level field. It is
                            ' set before confirmation, so it changes even if the user cancels.
                            KWattWordDefineWhenAlteringElectric = kvp.Value.AppendToModel.ToString.ToUpper
                            IsCustomerOk = True

                            If TriggeredByUsersSelection Then
                                ' Asks only on user-triggered runs when the model already contains
                                ' the kW number or the rule word. For example, model "XYZ 85" with
                                ' kW 85 prompts; OK keeps IsCustomerOk True and Cancel clears it.
                                If row.Cells("Model").Value.Contains(Integer.Parse(kwattString.Split("."c, ","c)(0)).ToString) Or row.Cells("Model").Value.ToString.ToUpper.Contains(kvp.Value.AppendToModel.ToString.ToUpper) Then
                                    Dim picText As String = "Η εγγραφή που υπάρχει ήδη " + row.Cells("Model").Value.ToString + vbNewLine +
                                    "περιέχει την λέξη " + Integer.Parse(kwattString.Split("."c, ","c)(0)).ToString + vbNewLine +
                                    "είτε την λέξη " + kvp.Value.AppendToModel + vbNewLine +
                                    "οι οποίες θα προστεθούν στο τέλος της model που υπάρχει ήδη και θα σχηματιστεί αυτό " + vbNewLine +
                                    ImportingNewModel.Trim + " " + Integer.Parse(kwattString.Split("."c, ","c)(0)).ToString + " " + kvp.Value.AppendToModel + vbNewLine + vbNewLine +
                                    "Ελέξτε την λέξη και αποφασίσετε για την τελική επιλογή."
                                    UserDialogResult = MsgBox(picText, MsgBoxStyle.OkCancel + vbQuestion, "Επιλογή από τον χρήστη")

                                    If UserDialogResult = DialogResult.OK Then
                                        IsCustomerOk = True
                                    ElseIf UserDialogResult = DialogResult.Cancel Then
                                        IsCustomerOk = False
                                    End If
                                End If

                                ' IsAllowedToExecute stays True in this method, so only the dialog
                                ' answer decides the result.
                                IsCustomerOk = IsCustomerOk And IsAllowedToExecute


                            End If

                            If IsCustomerOk Then
                                ' A non-empty ImportingNewModel takes precedence as the base. For
                                ' example, base "ABC", kW 85 and word "KW" give "ABC 85 KW".
                                ' ValidateRow always passes an empty string here, so it uses
                                ' SeekingModel.
                                If Not String.IsNullOrEmpty(ImportingNewModel) Then
                                    row.Cells("Model").Value = ImportingNewModel.Trim + " " + Integer.Parse(kwattString.Split("."c, ","c)(0)).ToString + " " + kvp.Value.AppendToModel
                                Else
                                    row.Cells("Model").Value = SeekingModel.Trim + " " + Integer.Parse(kwattString.Split("."c, ","c)(0)).ToString + " " + kvp.Value.AppendToModel
                                End If

                                row.Cells("GeneralIssues").Value = GeneralError.AddingToModelKwBasedOnRules
                                row.Cells("IssuesInformation").Value &= "Προστέθηκε στο Model το χαρακτηριστικό Kw Βαση του κανόνα." + kvp.Key.ToString + vbNewLine
                                ErrorLogging += "Στην γραμμή " + row.Index.ToString + " προστέθηκε στο Model το χαρακτηριστικό Kw Βαση του κανόνα. " + kvp.Key.ToString + vbNewLine
                                row.Cells("Model").Style.BackColor = Color.LightSkyBlue
                                ' The tooltip names the base model and, when given, the imported
                                ' model that replaced it.
                                row.Cells("Model").ToolTipText = "Ο κωδικός Model από το αρχείο του υπουργείου ήταν " + SeekingModel + If(String.IsNullOrEmpty(ImportingNewModel), "", " + " + ImportingNewModel)
                                IsAlteredByRules = True

                                Dim tmp1 As DataRowView
                                tmp1 = row.DataBoundItem
                                ' Re-reads the bound row and passes IsAlteredByUser in the slot
                                ' where ValidateRow passes Nothing.
                                AlterUserSelectionsOnCellsDictionary(row.DataGridView.Columns("Model"), tmp1, IsAlteredByUser, IsAlteredByRules, True)
                            End If

                        End If
                    End If

                End If

            End If

        Next
    End Sub

End Class
