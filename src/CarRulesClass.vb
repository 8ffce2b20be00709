''' <summary>
''' Holds one car rule's initial values, match criteria, replacement values and search settings,
''' together with helpers that apply those rules. ParseOp turns stored operator text into a
''' SearchOp, and Matches applies it as an ordinal, case-insensitive string test. FilterAndCheck
''' keeps each key's qualifying tuples and uses CanonWithMandatory to flag keys whose kept tuples
''' disagree.
''' </summary>
Public Class CarRulesClass

    Public Property ID As Integer
    Public Property CarCode As String
    Public Property InitialMake As String
    Public Property InitialModel As String
    Public Property InitialRange As String
    Public Property InitialFuelCode As String

    Public Property CriteriaWebSeakString As String
    Public Property CriteriaWebRetrieveString As String
    Public Property CriteriaAnyRetrieveContent As Integer

    Public Property SetCarCode As String
    Public Property SetMake As String
    Public Property SetModel As String
    Public Property SetRange As String
    Public Property SetFuelCode As String

    Public Property SearchingDefinition As String
    Public Property SearchingCommand As String

    Public Property CNTPerID As Integer

    Public Property AlteredByUser As Boolean
    Public Property AlteredByCarRules As Boolean
    Public Property AlteredByFuelRules As Boolean

    ''' <summary>
    ''' Defaults to five False flags. A Tuple cannot be modified, so changing one flag means
    ''' assigning a whole new tuple.
    ''' </summary>
    Public Property WhatIsChanged As Tuple(Of Boolean, Boolean, Boolean, Boolean, Boolean) = New Tuple(Of Boolean, Boolean, Boolean, Boolean, Boolean)(False, False, False, False, False)

    Public Enum SearchOp
        Exact
        StartsWith
        Contains
    End Enum

    ''' <summary>
    ''' The match is case-sensitive and untrimmed, so "exact", " Exact" or Nothing all throw
    ''' ArgumentException.
    ''' </summary>
    Public Function ParseOp(dbValue As String) As SearchOp
        Select Case dbValue
            Case "Exact" : Return SearchOp.Exact
            Case "StartsWith" : Return SearchOp.StartsWith
            Case "Contains" : Return SearchOp.Contains
            Case Else : Throw New ArgumentException("Unknown op: " & dbValue)
        End Select
    End Function

    ''' <summary>
    ''' Exact treats two Nothing values as equal. StartsWith and Contains throw on a null source or
    ''' term, and an empty term always matches.
    ''' </summary>
    Public Function Matches(op As SearchOp, source As String, term As String) As Boolean
        Select Case op
            Case SearchOp.Exact
                Return String.Equals(source, term, StringComparison.OrdinalIgnoreCase)
            Case SearchOp.StartsWith
                Return source.StartsWith(term, StringComparison.OrdinalIgnoreCase)
            Case SearchOp.Contains
                Return source.IndexOf(term, StringComparison.OrdinalIgnoreCase) >= 0
            Case Else
                Return False
        End Select
    End Function

    Public Function FilterAndCheck(HowManyCntShouldExistsPerID As Integer, input As Dictionary(Of Integer, List(Of (Integer, Integer, String, String, String)))) _
        As (FilteredDict As Dictionary(Of Integer, List(Of (Integer, Integer, String, String, String))),
        AmbiguousDict As Dictionary(Of Integer, List(Of (Integer, Integer, String, String, String)))
    )
        Dim filtered = New Dictionary(Of Integer, List(Of (Integer, Integer, String, String, String)))()
        Dim ambiguous = New Dictionary(Of Integer, List(Of (Integer, Integer, String, String, String)))()

        For Each kvp In input
            Dim key = kvp.Key
            Dim items = kvp.Value
            ' A tuple is kept only when Item1 equals Item2 and at least one of Item3, Item4 or
            ' Item5 is non-blank. For example, (3,3,"","","X") is kept, while (3,4,"A","","") is
            ' dropped.
            Dim goodItems As List(Of (Integer, Integer, String, String, String)) =
                 items.Where(Function(t) t.Item1 = t.Item2 AndAlso
                         (Not (String.IsNullOrWhiteSpace(t.Item3) AndAlso String.IsNullOrWhiteSpace(t.Item4)) OrElse
                          Not String.IsNullOrWhiteSpace(t.Item5))).
                ToList()
            ' Keys with no kept tuples appear in neither result.
            If goodItems.Count > 0 Then
                filtered(key) = goodItems

                Dim seen = New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
                For Each t In goodItems
                    seen.Add(CanonWithMandatory(t))
                Next

                ' For example, (1,1,"A","","") and (1,1,"a","","") collapse into one entry, but
                ' "A" and "B" make two, so the key is marked ambiguous. Both results then share
                ' the same list instance.
                If seen.Count > 1 Then
                    ambiguous(key) = goodItems
                End If
            End If
        Next

        Return (filtered, ambiguous)
    End Function

    ''' <summary>
    ''' Item1 is left out because kept tuples already have Item1 equal to Item2. Nothing becomes
    ''' empty, so Nothing and "" match, but " " does not match "".
    ''' </summary>
    Private Function CanonWithMandatory(t As (Integer, Integer, String, String, String)) As String
        Dim s1 As String = t.Item2.ToString()
        Dim s2 As String = If(t.Item3, String.Empty)
        Dim s3 As String = If(t.Item4, String.Empty)
        Dim s4 As String = If(t.Item5, String.Empty)
        Return $"{s1}|{s2}|{s3}|{s4}"
    End Function

End Class
