''' <summary>
''' Holds program-wide state shared across modules: the user data path, logging and settings
''' objects, a DailyTaxEditableFieldsClass instance, last error text, an Excel instance and CSV
''' constants.
''' </summary>
Public Module WorkingModule
    Public Const CSVFileExtentionConst As String = "csv"

    Public UserAppDataPath As String
    Public LoggingRepositoryObject As LoggingRepositoryClass
    Public SettingsObject As SettingsClass

    Public DailyTaxEditableFieldsObject As DailyTaxEditableFieldsClass

    Public ExecutionError As String

    Public ExcelApplication As Microsoft.Office.Interop.Excel.Application

    Private Const CsvCharSplitterConst As String = "$"

End Module
