' Stand-in for Microsoft.Office.Interop.Excel (not the real Office interop): there is no COM here.
Namespace Global.Microsoft.Office.Interop.Excel

    ''' <summary>Empty: only lets the field WorkingModule.ExcelApplication compile; no member is used.</summary>
    Public Interface Application
    End Interface

End Namespace
