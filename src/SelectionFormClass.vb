''' <summary>
''' Holds selection and search state as plain auto-properties with no logic: search words, six-part
''' tuples of checkbox flags and input strings, column names, a retrieved value with its flag, an
''' editable-fields object and a dictionary of DataTables keyed by string. String properties start
''' empty rather than Nothing, and the object and dictionary are created per instance, while the
''' array and tuple properties start as Nothing. SetNewRuleClass is a separate record of one rule.
''' </summary>
Public Class SelectionFormClass

    Public Property WebSearchingWords() As String()

    Public Property CriteriaOfCheckBoxSelection() As System.Tuple(Of Boolean, Boolean, Boolean, Boolean, Boolean, Boolean)
    Public Property SeekingColumnName As String = String.Empty
    Public Property NameOfSearchingField As String = String.Empty
    Public Property KodikosOximatosStringValue As String = String.Empty

    Public Property DailyTaxEditableFieldsObject As DailyTaxEditableFieldsClass = New DailyTaxEditableFieldsClass

    Public Property SeekingInputValues() As System.Tuple(Of String, String, String, String, String, String)
    Public Property RetrieveSeekingValueFromWEBpageGet As String = String.Empty

    Public Property RetrieveSeekingValueFromWEBpageGetBoolean As Boolean = False

    Public Property WorkingColumn As String = String.Empty
    Public Property AliasWorkingColumn As String = String.Empty

    Public Property CanFuelBeAltered As Boolean = False

    Public Property DistinctMakeModelRangeDictionary As Dictionary(Of String, DataTable) = New Dictionary(Of String, DataTable)


End Class

''' <summary>
''' Holds an ID, a car code, the initial make and model, and two criteria groups A and B, each with
''' a search string, a retrieve string and a nullable byte. For each of make, model and range it
''' holds a target value, an alter flag, additions and a join character code. The nullable types let
''' an unset value be told apart from False or 0.
''' </summary>
Public Class SetNewRuleClass

    Public Property ID As Integer

    Public Property CarCode As String

    Public Property InitialMake As String
    Public Property InitialModel As String

    Public Property ACriteriaWebSeakString As String
    Public Property ACriteriaWebRetrieveString As String
    Public Property ACriteriaAnyRetrieveContent As Byte?
    Public Property BCriteriaWebSeakString As String
    Public Property BCriteriaWebRetrieveString As String
    Public Property BCriteriaAnyRetrieveContent As Byte?

    Public Property SetMake As String
    Public Property SetModel As String
    Public Property SetRange As String
    Public Property AlteringMake As Boolean?
    Public Property AdditionsToMake As String
    Public Property JoinCharacterToMakeCode As Integer?
    Public Property AlteringModel As Boolean?
    Public Property AdditionsToModel As String
    Public Property JoinCharacterToModelCode As Integer?
    Public Property AlteringRange As Boolean?
    Public Property AdditionsToRange As String
    Public Property JoinCharacterToRangeCode As Integer?

End Class
