' Stand-in for the ExcelDataReader.DataSet package (not the real ExcelDataReader.DataSet): reads every sheet into a DataSet.
Imports System.Collections.Generic
Imports System.Data
Imports System.Runtime.CompilerServices

Namespace Global.ExcelDataReader

    ''' <summary>How AsDataSet builds the DataSet.</summary>
    Public Class ExcelDataSetConfiguration
        ''' <summary>True: a column takes the type of its values when they all share one; False: every column is Object.</summary>
        Public Property UseColumnDataType As Boolean = True
        ''' <summary>Called once per sheet, with the reader positioned on that sheet, to configure its table.</summary>
        Public Property ConfigureDataTable As Func(Of IExcelDataReader, ExcelDataTableConfiguration)
    End Class

    ''' <summary>How one sheet becomes a DataTable.</summary>
    Public Class ExcelDataTableConfiguration
        ''' <summary>True: the first row gives the column names and is not a data row.</summary>
        Public Property UseHeaderRow As Boolean
    End Class

    Public Module ExcelDataReaderDataSetExtensions

        ''' <summary>One DataTable per sheet, named after the sheet. Empty rows at a sheet's end are dropped.</summary>
        <Extension()>
        Public Function AsDataSet(reader As IExcelDataReader, Optional configuration As ExcelDataSetConfiguration = Nothing) As DataSet
            If configuration Is Nothing Then configuration = New ExcelDataSetConfiguration()
            reader.Reset()
            Dim ds As New DataSet()
            Do
                Dim tableConf = If(configuration.ConfigureDataTable?.Invoke(reader), New ExcelDataTableConfiguration())
                Dim name = If(String.IsNullOrEmpty(reader.Name), "Table" & (ds.Tables.Count + 1), reader.Name)
                Dim n = 1
                Dim unique = name
                While ds.Tables.Contains(unique)
                    n += 1 : unique = name & "_" & n
                End While
                ds.Tables.Add(ReadSheet(reader, tableConf, configuration.UseColumnDataType, unique))
            Loop While reader.NextResult()
            Return ds
        End Function

        Private Function ReadSheet(reader As IExcelDataReader, conf As ExcelDataTableConfiguration, typed As Boolean, name As String) As DataTable
            Dim header As Object() = Nothing
            Dim rows As New List(Of Object())
            Dim width = 0, lastUsed = -1
            While reader.Read()
                Dim values(reader.FieldCount - 1) As Object
                Dim used = False
                For i = 0 To values.Length - 1
                    values(i) = reader.GetValue(i)
                    If values(i) IsNot Nothing AndAlso Not (TypeOf values(i) Is String AndAlso CStr(values(i)) = "") Then used = True
                Next
                width = Math.Max(width, values.Length)
                If header Is Nothing AndAlso conf.UseHeaderRow Then header = values : Continue While
                rows.Add(values)
                If used Then lastUsed = rows.Count - 1
            End While

            Dim dt As New DataTable(name)
            For c = 0 To width - 1
                Dim colName = If(header IsNot Nothing AndAlso c < header.Length, Convert.ToString(header(c)), "")
                If String.IsNullOrEmpty(colName) Then colName = "Column" & c
                Dim unique = colName, k = 1
                While dt.Columns.Contains(unique)
                    unique = colName & "_" & k : k += 1
                End While
                dt.Columns.Add(unique, If(typed, ColumnType(rows, c, lastUsed), GetType(Object)))
            Next
            dt.BeginLoadData()
            For r = 0 To lastUsed
                Dim row = dt.NewRow()
                For c = 0 To rows(r).Length - 1
                    row(c) = If(rows(r)(c), DBNull.Value)
                Next
                dt.Rows.Add(row)
            Next
            dt.EndLoadData()
            Return dt
        End Function

        ' The one type of all the column's values, or Object when they differ or there are none.
        Private Function ColumnType(rows As List(Of Object()), c As Integer, lastUsed As Integer) As Type
            Dim found As Type = Nothing
            For r = 0 To lastUsed
                Dim v = If(c < rows(r).Length, rows(r)(c), Nothing)
                If v Is Nothing Then Continue For
                If found Is Nothing Then
                    found = v.GetType()
                ElseIf found IsNot v.GetType() Then
                    Return GetType(Object)
                End If
            Next
            Return If(found, GetType(Object))
        End Function

    End Module

End Namespace
