' Looks up car rules for a make, model and car code and checks each rule against content fetched
' from a URL. It then decides which make, model and range to apply. GetAnyRelatedCarRule runs the
' stored procedure and tests each returned row. For every matching row it calls AddItem, which
' fills the shared ReturnedIDMakeModelDictionary, keyed by rule ID. The collected entries go to
' CarRulesClass.FilterAndCheck, and when more than one ID is left, to CheckMakeModelRange, which
' accepts them only if all agree. FilterDictionary is a separate helper that removes all-empty
' tuples from a string-tuple dictionary.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Runtime.InteropServices.WindowsRuntime
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports System.Windows.Forms.VisualStyles.VisualStyleElement.ProgressBar
Imports AdvancedDataGridView
Imports ExcelDataReader
Imports HtmlAgilityPack
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports VehicleStats.DepreciationClass
Imports System.Net.Http
Imports Microsoft.Web.WebView2.Core
Imports System.Data.Common
Imports System.Windows.Forms.LinkLabel
Imports System.Windows.Forms
Imports System.Data.DataRow

Partial Public Class MainForm
    Inherits Form

    ''' <summary>
    ''' Returns (success, make, model, range, rule ID, message). When no rule rows come back, or
    ''' nothing decisive is found, the result is the default of True with empty strings and ID 0.
    ''' </summary>
    Private Function GetAnyRelatedCarRule(InitialMake As String, InitialModel As String, InitialCarCode As String, URL As String) As Tuple(Of Boolean, String, String, String, Integer, String)
        Dim Output As New Tuple(Of Boolean, String, String, String, Integer, String)(True, String.Empty, String.Empty, String.Empty, 0, String.Empty)
        Dim SetMake As String
        Dim SetModel As String
        Dim SetRange As String

        Dim CarRulesTB As New DataTable
        Dim SetID As Integer? = Nothing
        Dim CoditionOK As Boolean
        Dim FullFills As Boolean = True
        Dim FullFillsRetrieving As Boolean = True
        Dim CarRulesClass As New CarRulesClass
        Dim HowManyCntAlreadyImported As Integer
        Dim AdditionMessage As String
        Try
            Dim FUNCTIONRETURNVALUE As String = String.Empty
            CarRulesTB = ExecuteSPToDataTable(FUNCTIONRETURNVALUE, "SeekingCarRuleSP", "ProvidingMake", InitialMake, "ProvidingModel", InitialModel, "ProvidingCarCode", InitialCarCode)

            If CarRulesTB Is Nothing OrElse CarRulesTB.Rows.Count <= 0 Then
                Return Output
            End If

            ' Replaced on each call so entries from an earlier lookup are not counted again;
            ' AddItem and CheckMakeModelRange both work on this field.
            ReturnedIDMakeModelDictionary = New Dictionary(Of Integer, List(Of (Integer, Integer, String, String, String)))()
            For Each CarRulesRW As DataRow In CarRulesTB.Rows
                AdditionMessage = String.Empty
                Dim ID As Integer = CarRulesRW("ID")

                CarRulesClass.ID = ID
                HowManyCntAlreadyImported = 1 ' Pass default =1 always with current! Later will be changed if same exists several times on the chain
                CarRulesClass.CriteriaWebSeakString = If(CarRulesRW.IsNull("CriteriaWebSeakString"), String.Empty, CarRulesRW.Field(Of String)("CriteriaWebSeakString"))
                CarRulesClass.CriteriaWebRetrieveString = If(CarRulesRW.IsNull("CriteriaWebRetrieveString"), String.Empty, CarRulesRW.Field(Of String)("CriteriaWebRetrieveString"))
                ' A null value becomes -1 rather than 0.
                CarRulesClass.CriteriaAnyRetrieveContent = If(CarRulesRW.IsNull("CriteriaAnyRetrieveContent"), -1, CarRulesRW("CriteriaAnyRetrieveContent"))

                CarRulesClass.CNTPerID = If(CarRulesRW.IsNull("CNTPerID"), 0, CarRulesRW("CNTPerID"))
                CarRulesClass.SearchingCommand = (If(CarRulesRW.IsNull("SearchingCommand"), String.Empty, CarRulesRW.Field(Of String)("SearchingCommand"))).Trim()
                Dim ValueFind As String = String.Empty
                ' The value read from the URL using the row's criterion string. An empty result
                ' means the criterion was not found there, and the row adds nothing.
                ValueFind = ScrapperModule.GetSeekingValue(URL, CarRulesClass.CriteriaWebSeakString, 1500)
                If Not String.IsNullOrEmpty(ValueFind) Then
                    Dim op As CarRulesClass.SearchOp = CarRulesClass.ParseOp(CarRulesClass.SearchingCommand)
                    ' Both sides are upper-cased, so the chosen operator compares without regard
                    ' to letter case.
                    CoditionOK = CarRulesClass.Matches(op, ValueFind.ToUpper(), CarRulesClass.CriteriaWebRetrieveString.ToUpper)

                    If CoditionOK Then
                        ' Make and class are all key!
                        SetMake = If(CarRulesRW.IsNull("SetMake"), String.Empty, CarRulesRW.Field(Of String)("SetMake"))
                        SetModel = If(CarRulesRW.IsNull("SetModel"), String.Empty, CarRulesRW.Field(Of String)("SetModel"))
                        SetRange = If(CarRulesRW.IsNull("SetRange"), String.Empty, CarRulesRW.Field(Of String)("SetRange"))

                        ' SetID holds the previous row's ID, so the count only grows across
                        ' consecutive rows with the same ID. Rows 7,7,7 that all match get counts
                        ' 1,2,3. Rows 7,8,7 get 1,1,1 even though ID 7 already has an entry.
                        If Not SetID Is Nothing AndAlso ID = SetID Then
                            If ReturnedIDMakeModelDictionary.ContainsKey(ID) Then
                                ' One more than the number of entries already stored for the ID.
                                HowManyCntAlreadyImported = ReturnedIDMakeModelDictionary(ID).Count + 1
                            Else
                                HowManyCntAlreadyImported = 1
                            End If
                        Else
                            HowManyCntAlreadyImported = 1
                        End If

                        AddItem(ID, HowManyCntAlreadyImported, CarRulesClass.CNTPerID, SetMake, SetModel, SetRange)
                    End If
                Else
                    FullFillsRetrieving = False
                End If
                ' Set for every row, including rows whose value was not found or did not match.
                SetID = ID
            Next

            ' The same CarRulesClass instance is reused for every row, so the CNTPerID passed here
            ' is the one from the last row read.
            Dim Filtering = CarRulesClass.FilterAndCheck(CarRulesClass.CNTPerID, ReturnedIDMakeModelDictionary)
            If Filtering.Item1.Count = 1 Then
                Dim ID = Filtering.Item1.Single
                ' A direct answer needs exactly one remaining ID holding exactly one entry. One ID
                ' with several entries leaves the default output unchanged.
                If ID.Value.Count = 1 Then
                    ' Result = True, it means it will be USED ONLY!
                    With ID.Value.Single
                        ' The returned ID is the only key left after filtering.
                        Output = New Tuple(Of Boolean, String, String, String, Integer, String)(True, .Item3, .Item4, .Item5, Filtering.Item1.Keys.First, "")
                    End With
                End If
            Else
                ' Veke tuka ima samo elementi so ist id i ova dodavanje go sostojuva toa del od recnikot shto ima elementi so 
                If ReturnedIDMakeModelDictionary.Count > 0 Then
                    ' When no row matched, the dictionary is empty and the default output is kept.
                    ' Otherwise all collected entries must agree on make, model and range.
                    Dim AdditionalMessage As String = String.Empty
                    Dim MakeModelRangeTuble = CheckMakeModelRange(ReturnedIDMakeModelDictionary, AdditionalMessage)
                    If Not MakeModelRangeTuble.HasValue Then
                        Output = New Tuple(Of Boolean, String, String, String, Integer, String)(False, "", "", "", -1, AdditionalMessage)
                    Else
                        Output = New Tuple(Of Boolean, String, String, String, Integer, String)(True, MakeModelRangeTuble.Value.Item1, MakeModelRangeTuble.Value.Item2, MakeModelRangeTuble.Value.Item3, MakeModelRangeTuble.Value.Item4, AdditionalMessage)
                    End If
                End If
            End If
        Catch ex As Exception
            ' An error is returned as failure with ID -1 and the error text.
            Output = New Tuple(Of Boolean, String, String, String, Integer, String)(False, "", "", "", -1, ex.Message)
            ' Besides returning the failure, the error is also shown to the user with a beep and a
            ' message box.
            Beep()
            MsgBox(ex.Message)
        End Try
        Return Output
    End Function

    ''' <summary>
    ''' Returns Nothing, with a reason in message, when the dictionary is empty, holds only empty
    ''' lists, or any entry differs from the reference. For example, {5:[("A","X","R")],
    ''' 9:[("a","x","r")]} passes because the comparison ignores case, and returns ("A","X","R",9).
    ''' </summary>
    Public Function CheckMakeModelRange(dict As Dictionary(Of Integer, List(Of (Integer, Integer, String, String, String))), ByRef message As String) As (String, String, String, Integer)?
        message = String.Empty ' Initialize message to empty by default
        ' Step 0: Check if dictionary is empty
        If dict Is Nothing OrElse dict.Count = 0 Then
            message = "Dictionary is empty."
            Return Nothing
        End If

        ' Step 1: Use first available item as base tuple data
        Dim refMake, refModel, refRange As String
        Dim foundFirst = False
        ' The reference is the first entry of the first non-empty list, in the dictionary's
        ' enumeration order.
        For Each kvp In dict
            If kvp.Value IsNot Nothing AndAlso kvp.Value.Count > 0 Then
                Dim firstItem = kvp.Value(0)
                refMake = firstItem.Item3
                refModel = firstItem.Item4
                refRange = firstItem.Item5
                foundFirst = True
                Exit For
            End If
        Next

        If Not foundFirst Then
            message = "Dictionary contains no usable items in any of its lists."
            Return Nothing
        End If

        ' Step 2: Check all keys/entries for mismatch
        Dim badKeys As New List(Of Integer)
        For Each kvp In dict
            ' The inner loop is left at the first mismatch, so each key is added to badKeys at
            ' most once.
            For Each tup In kvp.Value
                If Not (tup.Item3.Equals(refMake, StringComparison.OrdinalIgnoreCase) AndAlso
                        tup.Item4.Equals(refModel, StringComparison.OrdinalIgnoreCase) AndAlso
                        tup.Item5.Equals(refRange, StringComparison.OrdinalIgnoreCase)) Then
                    badKeys.Add(kvp.Key)
                    Exit For
                End If
            Next
        Next

        If badKeys.Count > 0 Then
            message = "Different Make/Model/Range detected for keys: " & String.Join(", ", badKeys.Distinct())
            Return Nothing
        End If

        ' Step 3: Return highest key and base tuple
        Dim maxKey = dict.Keys.Max()
        ' The highest key is returned, which is not necessarily the key whose entry supplied the
        ' reference values.
        Return (refMake, refModel, refRange, maxKey)
    End Function

    ''' <summary>
    ''' Creates the list for a new ID on first use and appends one entry per call. No duplicate
    ''' check is made, so the same values can be stored more than once.
    ''' </summary>
    Public Sub AddItem(id As Integer, HowManyCntAlreadyImported As Integer, HowManyCntShouldExistsPerID As Integer, ByVal make As String, ByVal model As String, ByVal range As String)
        If Not ReturnedIDMakeModelDictionary.ContainsKey(id) Then
            ReturnedIDMakeModelDictionary(id) = New List(Of (Integer, Integer, String, String, String))()
        End If
        ' Items 3 to 5 are read back as make, model and range by CheckMakeModelRange and
        ' GetAnyRelatedCarRule, so the tuple order must stay as it is.
        ReturnedIDMakeModelDictionary(id).Add((HowManyCntAlreadyImported, HowManyCntShouldExistsPerID, make, model, range))
    End Sub

    ''' <summary>
    ''' Builds a new dictionary and leaves the input unchanged. Within each list, tuple order is
    ''' kept.
    ''' </summary>
    Public Function FilterDictionary(dict As Dictionary(Of Integer, List(Of Tuple(Of String, String, String)))) As Dictionary(Of Integer, List(Of Tuple(Of String, String, String)))
        Dim filteredDict As New Dictionary(Of Integer, List(Of Tuple(Of String, String, String)))()

        For Each pair In dict
            Dim tupleList As List(Of Tuple(Of String, String, String)) = pair.Value

            ' Filter out tuples where all three strings are empty
            Dim filtered = tupleList.
            Where(Function(t) Not (String.IsNullOrEmpty(t.Item1) AndAlso String.IsNullOrEmpty(t.Item2)) OrElse Not String.IsNullOrEmpty(t.Item3)).
            ToList()

            ' Keys whose tuples were all empty are left out of the result entirely.
            If filtered.Count > 0 Then
                ' Optional check: see if the distinct combined strings are more than one
                Dim distinctStrings = filtered.
                Select(Function(t) $"{t.Item1}|{t.Item2}|{t.Item3}").
                Distinct().
                ToList()

                ' Tuples are compared by their three strings joined with "|". For example,
                ' ("A","","") and ("A","B","") count as two values and trigger the warning.
                If distinctStrings.Count > 1 Then
                    ' This is only a console warning; the differing tuples are still kept in the
                    ' result.
                    Console.WriteLine($"⚠ Key {pair.Key} has multiple different values!")
                End If

                filteredDict.Add(pair.Key, filtered)
            End If
        Next

        Return filteredDict
    End Function
End Class
