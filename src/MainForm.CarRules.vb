' Matches car rules from a stored procedure against a value taken from a URL, and settles on one
' make, model and range along with the rule ID that produced them. GetAnyRelatedCarRule tests each
' rule row and records every hit through AddItem. Hits go into the form-level
' ReturnedIDMakeModelDictionary, which it recreates before the loop. It then filters that
' dictionary with CarRulesClass.FilterAndCheck. When several rule IDs survive, CheckMakeModelRange
' requires them to agree. FilterDictionary is a separate helper on another dictionary shape that
' drops blank entries and logs keys with conflicting values.
Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns (success, make, model, range, rule ID, message). With no rows, or a single matching
    ''' ID holding several entries, the defaults remain: True with empty fields and ID 0. An
    ''' exception gives False with empty fields, ID -1 and the error message.
    ''' </summary>
    Private Function GetAnyRelatedCarRule(InitialMake As String, InitialModel As String, InitialCarCode As String, URL As String) As Tuple(Of Boolean, String, String, String, Integer, String)
        Dim ReturningResult As Tuple(Of Boolean, String, String, String, Integer, String) = New Tuple(Of Boolean, String, String, String, Integer, String)(True, String.Empty, String.Empty, String.Empty, 0, String.Empty)
        Dim SetMake As String
        Dim SetModel As String
        Dim SetRange As String
        Dim dt As New DataTable

        ' Holds the ID of the row read just before, whether it matched or not, so a per-ID count
        ' only continues while rows of one ID arrive one after another.
        Dim PreviousID As Integer? = Nothing

        Dim ValueSeeking As String
        Dim EverySucceded As Boolean = True
        Dim WasOK As Boolean = True
        ' One instance serves every row and its fields are overwritten each time, so after the
        ' loop c.CNTPerID holds the value from the last row read, and that is what FilterAndCheck
        ' receives.
        Dim c As New CarRulesClass
        Dim CntAlreadyImported As Integer

        Dim Message As String


        Try
            Message = String.Empty

            dt = WorkingModule.ExecuteSPToDataTable(Message, "SeekingCarRuleSP", "ProvidingMake", InitialMake, "ProvidingModel", InitialModel, "ProvidingCarCode", InitialCarCode, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then

                ' Recreated only when rows come back; with no rows the dictionary keeps whatever
                ' an earlier call left in it. It must exist before AddItem runs, because AddItem
                ' indexes it directly.
                ReturnedIDMakeModelDictionary = New Dictionary(Of Integer, List(Of (Integer, Integer, String, String, String)))

                For Each dr As DataRow In dt.Rows
                    ValueSeeking = String.Empty
                    Dim ID As Integer = CInt(dr("ID"))
                    c.ID = ID
                    CntAlreadyImported = 1

                    ' Null columns fall back to empty strings, to -1 for
                    ' CriteriaAnyRetrieveContent and to 0 for CNTPerID, so later calls never see
                    ' DBNull.
                    c.CriteriaWebSeakString = If(dr.IsNull("CriteriaWebSeakString"), String.Empty, dr.Field(Of String)("CriteriaWebSeakString"))
                    c.CriteriaWebRetrieveString = If(dr.IsNull("CriteriaWebRetrieveString"), String.Empty, dr.Field(Of String)("CriteriaWebRetrieveString"))
                    c.CriteriaAnyRetrieveContent = If(dr.IsNull("CriteriaAnyRetrieveContent"), -1, CInt(dr("CriteriaAnyRetrieveContent")))
                    c.CNTPerID = If(dr.IsNull("CNTPerID"), 0, CInt(dr("CNTPerID")))
                    ' Trimmed so that surrounding spaces in the stored command do not reach
                    ' ParseOp.
                    c.SearchingCommand = If(dr.IsNull("SearchingCommand"), String.Empty, dr.Field(Of String)("SearchingCommand")).Trim
                    ValueSeeking = GetSeekingValue(URL, c.CriteriaWebSeakString, ValueSeekingInWebtaoConst)
                    ' A rule whose seek value comes back empty is skipped and never reaches
                    ' AddItem.
                    If Not String.IsNullOrEmpty(ValueSeeking) Then

                        Dim op As CarRulesClass.SearchOp = c.ParseOp(c.SearchingCommand)
                        ' Both sides are upper-cased first, so letter case alone does not decide
                        ' the match.
                        Dim Matched As Boolean = c.Matches(op, ValueSeeking.ToUpper, c.CriteriaWebRetrieveString.ToUpper)

                        If Matched Then
                            SetMake = If(dr.IsNull("SetMake"), String.Empty, dr.Field(Of String)("SetMake"))
                            SetModel = If(dr.IsNull("SetModel"), String.Empty, dr.Field(Of String)("SetModel"))
                            SetRange = If(dr.IsNull("SetRange"), String.Empty, dr.Field(Of String)("SetRange"))
                            ' The count comes from the list size, not from a running counter.
                            ' Example: three consecutive rows with ID 7 where the second fails to
                            ' match give counts 1 and then 2, because the second row added nothing
                            ' to the list.
                            If PreviousID.HasValue AndAlso ID = PreviousID.Value Then
                                If ReturnedIDMakeModelDictionary.ContainsKey(ID) Then
                                    ' One more than the criteria of this rule matched so far.
                                    CntAlreadyImported = ReturnedIDMakeModelDictionary(ID).Count + 1
                                Else
                                    CntAlreadyImported = 1
                                End If
                            Else
                                CntAlreadyImported = 1
                            End If
                            AddItem(ID, CntAlreadyImported, c.CNTPerID, SetMake, SetModel, SetRange)


                        End If
                    Else
                        EverySucceded = False
                    End If
                    PreviousID = ID

                Next

                Dim FilterResult As (Dictionary(Of Integer, List(Of (Integer, Integer, String, String, String))), Dictionary(Of Integer, List(Of (Integer, Integer, String, String, String)))) = c.FilterAndCheck(c.CNTPerID, ReturnedIDMakeModelDictionary)
                ' With one surviving ID, its only entry is returned together with that ID. If that
                ' ID holds several entries nothing is assigned here and the default result stays.
                If FilterResult.Item1.Count = 1 Then
                    Dim kv As KeyValuePair(Of Integer, List(Of (Integer, Integer, String, String, String))) = FilterResult.Item1.Single

                    If kv.Value.Count = 1 Then
                        Dim MatchEntry As (Integer, Integer, String, String, String) = kv.Value.Single
                        ReturningResult = New Tuple(Of Boolean, String, String, String, Integer, String)(True, MatchEntry.Item3, MatchEntry.Item4, MatchEntry.Item5, FilterResult.Item1.Keys.First, "")
                    End If
                Else
                    ' Otherwise the rules whose criteria all matched must agree on make, model and range.
                    If FilterResult.Item1.Count > 0 Then
                        Dim ErrorMessage As String = String.Empty
                        ' On agreement this yields the shared make, model and range plus the
                        ' largest surviving ID; on disagreement the message lists the conflicting
                        ' IDs.
                        Dim result = CheckMakeModelRange(FilterResult.Item1, ErrorMessage)

                        If Not result.HasValue Then
                            ' result is Nothing => meaning there is an issue
                            ReturningResult = New Tuple(Of Boolean, String, String, String, Integer, String)(False, "", "", "", -1, ErrorMessage)  'mark it as multiple candidate
                        Else
                            ' OK => we know make/model/range and the max key
                            ReturningResult = New Tuple(Of Boolean, String, String, String, Integer, String)(True, result.Value.Item1, result.Value.Item2, result.Value.Item3, result.Value.Item4, ErrorMessage)
                        End If
                    End If
                End If

            End If
        Catch ex As Exception
            ' The error is shown to the user and a failed result is returned.
            Beep()
            ' MsgBox blocks until the user dismisses it, so the failed result is returned only
            ' afterwards.
            MsgBox(ex.Message)
            ReturningResult = New Tuple(Of Boolean, String, String, String, Integer, String)(False, "", "", "", -1, ex.Message)
        End Try

        Return ReturningResult
    End Function

    ''' <summary>
    ''' Make, Model and Range are stored by AddItem. Returns Nothing with a message when empty or inconsistent.
    ''' </summary>
    Public Function CheckMakeModelRange(dict As Dictionary(Of Integer, List(Of (CntAlreadyImported As Integer, CntShouldExistsPerID As Integer, Make As String, Model As String, Range As String))), ByRef message As String) As (String, String, String, Integer)?
        message = String.Empty

        ' Both Nothing and an empty dictionary give Nothing with a message, so callers test
        ' HasValue rather than catching an error.
        If dict Is Nothing OrElse dict.Count = 0 Then
            message = "Dictionary is empty."
            Return Nothing
        End If

        Dim referenceMake As String = Nothing
        Dim referenceModel As String = Nothing
        Dim referenceRange As String = Nothing
        Dim isInitialized As Boolean = False

        ' The reference values come from the first non-empty list in the dictionary's enumeration
        ' order. Its casing is what gets returned, even though later comparisons ignore case.
        For Each kvp In dict
            If kvp.Value IsNot Nothing AndAlso kvp.Value.Count > 0 Then
                Dim first = kvp.Value(0)
                referenceMake = first.Make
                referenceModel = first.Model
                referenceRange = first.Range
                isInitialized = True
                Exit For
            End If
        Next

        If Not isInitialized Then
            message = "Dictionary contains no usable items in any of its lists."
            Return Nothing
        End If

        Dim differentKeys As New List(Of Integer)()

        For Each kvp In dict
            For Each item In kvp.Value
                ' A difference in any one of the three fields, ignoring case, flags the key, and
                ' Exit For stops at the first mismatch so each key is listed once. Example: key 5
                ' holds ("FORD","Focus","MK3") and key 9 holds ("ford","FOCUS","mk3"); nothing is
                ' flagged and the result is ("FORD","Focus","MK3",9).
                If Not (item.Make.Equals(referenceMake, StringComparison.OrdinalIgnoreCase) AndAlso
                    item.Model.Equals(referenceModel, StringComparison.OrdinalIgnoreCase)) OrElse
                    Not item.Range.Equals(referenceRange, StringComparison.OrdinalIgnoreCase) Then
                    differentKeys.Add(kvp.Key)
                    Exit For
                End If
            Next
        Next

        If differentKeys.Count > 0 Then
            message = $"Different Make/Model/Range detected for keys: {String.Join(", ", differentKeys.Distinct)}"
            Return Nothing
        End If

        ' The maximum is taken over every key, including keys whose lists were empty and supplied
        ' no reference values.
        Dim maxKey As Integer = dict.Keys.Max()

        Return (referenceMake, referenceModel, referenceRange, maxKey)
    End Function

    Public Sub AddItem(ByVal id As Integer, HowManyCntAlreadyImported As Integer, HowManyCntShouldExistsPerID As Integer, ByVal make As String, ByVal model As String, ByVal range As String)
        ' The list for an ID is created on its first hit; later hits for the same ID append to it,
        ' so its length is what GetAnyRelatedCarRule reads back as the count so far.
        If Not ReturnedIDMakeModelDictionary.ContainsKey(id) Then
            ReturnedIDMakeModelDictionary(id) = New List(Of (CntAlreadyImported As Integer, CntShouldExistsPerID As Integer, Make As String, Model As String, Range As String))()
        End If

        ' Tuple of the counts and (make, model, range)
        Dim makeModelPair = (HowManyCntAlreadyImported, HowManyCntShouldExistsPerID, make, model, range)

        ' Add it to the list
        ReturnedIDMakeModelDictionary(id).Add(makeModelPair)

    End Sub

    Public Function FilterDictionary(ByVal dict As Dictionary(Of Integer, List(Of Tuple(Of String, String, String)))) As Dictionary(Of Integer, List(Of Tuple(Of String, String, String)))
        Dim filteredDict As New Dictionary(Of Integer, List(Of Tuple(Of String, String, String)))()

        ' Each key is handled on its own, and the input dictionary is left unchanged; a new
        ' dictionary is built.
        For Each kvp In dict
            Dim originalList As List(Of Tuple(Of String, String, String)) = kvp.Value

            ' Filter out entries where both Item1 and Item2 are empty, unless Item3 is set
            Dim filteredList = originalList _
            .Where(Function(t) Not (String.IsNullOrEmpty(t.Item1) AndAlso String.IsNullOrEmpty(t.Item2)) OrElse Not String.IsNullOrEmpty(t.Item3) _
            ).ToList()

            ' A tuple is dropped only when all three items are empty: ("","","") goes, while
            ' ("","","R") and ("A","","") stay. A key whose list ends up empty is left out of the
            ' result.
            If filteredList.Count > 0 Then
                ' Check for multiple different values and log them
                Dim uniqueValues As List(Of String) = filteredList.Select(Function(t) $"{t.Item1}|{t.Item2}|{t.Item3}").Distinct().ToList()

                If uniqueValues.Count > 1 Then
                    Console.WriteLine($"⚠ Key {kvp.Key} has multiple different values!")
                End If

                filteredDict.Add(kvp.Key, filteredList)
            End If
        Next

        Return filteredDict
    End Function

End Class
