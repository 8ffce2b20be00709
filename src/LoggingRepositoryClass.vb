' Holds one log entry: the user, the message text, its display color and four integer codes. It
' also groups the integer constants that fill the action and inability codes. The two constant
' groups both start at 1, so a number only has meaning together with the property that holds it.
#Region "Logging Class"
Public Class LoggingRepositoryClass
    Public Property User As String
    Public Property Log As String
    Public Property Color As Color
    ''' <summary>
    ''' CodeAction takes the Code Action constants and CodeUnable takes the Code Unable constants.
    ''' Because both ranges reuse 1 to 7, a value of 3 is "AlteringDataOnDailyTax" in CodeAction but
    ''' "AlteringFuelCode" in CodeUnable.
    ''' </summary>
    Public Property CodeAction As Integer
    Public Property CodeUnable As Integer
    Public Property CodeError As Integer
    Public Property CodeLogRelated As Integer
    Public Property CodeLogFeature As Integer
#Region "Code Action"
    ''' <summary>
    ''' These use the same numbers, 1 to 13, as WorkingModule.LoggingReferenceCode, so the two can
    ''' be converted by casting.
    ''' </summary>
    Public Const LoadingNewMinistryData As Integer = 1
    Public Const ExecutingAnalysisOnDailyTax As Integer = 2
    Public Const AlteringDataOnDailyTax As Integer = 3
    Public Const CreatingReporting As Integer = 4
    Public Const UpdatingAllRevDataFromTaxData As Integer = 5
    Public Const UserMadeChangesToCells As Integer = 6
    Public Const DeletePreviousDailyTaxRecords As Integer = 7
    Public Const IntroApplicationLoadedForm As Integer = 8
    Public Const InternetError As Integer = 9
    Public Const DeleteVacationDates As Integer = 10
    Public Const DeleteTenderCars As Integer = 11
    Public Const ChangeMakeModelRangeFromAllRev As Integer = 12
    Public Const ChangeMakeRangeFromAllSegment As Integer = 13

#End Region
#Region "Code Unable"
    ''' <summary>
    ''' These match the GeneralError members of the same name. The numbering jumps from 7 to 11, and
    ''' GeneralError also has InternetError = 12, which has no constant here.
    ''' </summary>
    Public Const MissingFromReferencesTable As Integer = 1
    Public Const EmptyCodeFromMinistry As Integer = 2
    Public Const AlteringFuelCode As Integer = 3
    Public Const AlteringMakeModelRange As Integer = 4
    Public Const UnableToUpdateAllRevs As Integer = 5
    Public Const AddingToModelKwBasedOnRules As Integer = 6
    Public Const DeleteRuleUndoEditableFields As Integer = 7
    Public Const ErrorInCarRules As Integer = 11
#End Region
End Class

#End Region
