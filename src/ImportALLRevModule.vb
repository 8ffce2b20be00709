Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text
Imports Microsoft.VisualBasic.FileIO

''' <summary>
''' UtilitiesForm "Load Allrev.xls": the sheet, saved as CSV (header row = column names), becomes the new
''' content of [Allrev]. The old rows are replaced in one transaction, so a failure leaves the table as it was.
''' </summary>
Module ImportALLRevModule

    Public Sub SelectAllRevCSV(ByVal csvPath As String)
        Dim Title As String = "Φόρτωση Allrev"
        Dim Errors As New List(Of String)
        Dim Ignored As New List(Of String)
        Dim AllRevDT As New DataTable("Allrev")
        Dim Mapped As New List(Of String)
        Dim Identity As New List(Of String)
        Try
            Cursor.Current = Cursors.WaitCursor
            Using con As New SqlConnection(My.Settings.VehicleStatsConnectionString)
                con.Open()
                ' The table's own columns and types decide how every CSV field is read.
                Dim CurrentRows As Integer
                Using cmd As New SqlCommand("SELECT * FROM [Allrev] WHERE 1=0", con)
                    Using reader As SqlDataReader = cmd.ExecuteReader()
                        For Each col As DataRow In reader.GetSchemaTable().Rows
                            AllRevDT.Columns.Add(CStr(col("ColumnName")), CType(col("DataType"), Type))
                            If col("IsAutoIncrement") IsNot DBNull.Value AndAlso CBool(col("IsAutoIncrement")) Then Identity.Add(CStr(col("ColumnName")))
                        Next
                    End Using
                End Using
                Using cmd As New SqlCommand("SELECT COUNT(*) FROM [Allrev]", con)
                    CurrentRows = Convert.ToInt32(cmd.ExecuteScalar())
                End Using

                Using parser As New TextFieldParser(csvPath, Encoding.UTF8)
                    parser.TextFieldType = FieldType.Delimited
                    parser.SetDelimiters(",")
                    parser.HasFieldsEnclosedInQuotes = True
                    parser.TrimWhiteSpace = True
                    If parser.EndOfData Then
                        Errors.Add("Το αρχείο είναι κενό.")
                    Else
                        ' Headers are matched to the table's columns by name, case-insensitively (DataColumnCollection.IndexOf).
                        Dim Headers As String() = parser.ReadFields()
                        Dim Target(Headers.Length - 1) As Integer
                        For i As Integer = 0 To Headers.Length - 1
                            Target(i) = AllRevDT.Columns.IndexOf(Headers(i).Trim(ChrW(&HFEFF), " "c))
                            If Target(i) >= 0 AndAlso (Identity.Contains(AllRevDT.Columns(Target(i)).ColumnName) OrElse Mapped.Contains(AllRevDT.Columns(Target(i)).ColumnName)) Then Target(i) = -1
                            If Target(i) >= 0 Then Mapped.Add(AllRevDT.Columns(Target(i)).ColumnName) Else Ignored.Add(Headers(i))
                        Next
                        If Mapped.Count = 0 Then Errors.Add("Καμία στήλη του αρχείου δεν αντιστοιχεί σε στήλη του πίνακα Allrev.")

                        While Not parser.EndOfData AndAlso Errors.Count < 10
                            Dim LineNo As Long = parser.LineNumber
                            Dim Fields As String() = parser.ReadFields()
                            If Fields Is Nothing OrElse Fields.All(Function(f) f = "") Then Continue While
                            Dim NewRow As DataRow = AllRevDT.NewRow()
                            For i As Integer = 0 To Math.Min(Fields.Length, Headers.Length) - 1
                                If Target(i) < 0 Then Continue For
                                Dim col As DataColumn = AllRevDT.Columns(Target(i))
                                Dim Value As Object = ConvertField(Fields(i), col.DataType)
                                If Value Is Nothing Then
                                    Errors.Add("Γραμμή " & LineNo.ToString & ", στήλη " & col.ColumnName & " : η τιμή '" & Fields(i) & "' δεν είναι " & col.DataType.Name & ".")
                                Else
                                    NewRow(col) = Value
                                End If
                            Next
                            AllRevDT.Rows.Add(NewRow)
                        End While
                    End If
                End Using

                ' Allrev.ID is not an IDENTITY column; a sheet without it gets 1, 2, 3 ... in file order.
                If Errors.Count = 0 AndAlso AllRevDT.Columns.Contains("ID") AndAlso Not Mapped.Contains(AllRevDT.Columns("ID").ColumnName) AndAlso Not Identity.Contains(AllRevDT.Columns("ID").ColumnName) Then
                    For i As Integer = 0 To AllRevDT.Rows.Count - 1
                        AllRevDT.Rows(i)("ID") = i + 1
                    Next
                    Mapped.Add(AllRevDT.Columns("ID").ColumnName)
                End If
                If Errors.Count = 0 AndAlso AllRevDT.Rows.Count = 0 Then Errors.Add("Το αρχείο δεν έχει εγγραφές.")
                If Errors.Count > 0 Then
                    Cursor.Current = Cursors.Default
                    MessageBox.Show("Το αρχείο δεν φορτώθηκε στον πίνακα Allrev." & vbCrLf & vbCrLf & String.Join(vbCrLf, Errors), Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If

                Cursor.Current = Cursors.Default
                If MessageBox.Show("Οι " & CurrentRows.ToString & " εγγραφές του πίνακα Allrev θα αντικατασταθούν από τις " & AllRevDT.Rows.Count.ToString & " εγγραφές του αρχείου." & vbCrLf & vbCrLf & "Συνέχεια ;",
                                   Title, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) <> DialogResult.Yes Then Exit Sub
                Cursor.Current = Cursors.WaitCursor

                Using tx As SqlTransaction = con.BeginTransaction()
                    Try
                        Using cmd As New SqlCommand("DELETE FROM [Allrev]", con, tx)
                            cmd.CommandTimeout = 0
                            cmd.ExecuteNonQuery()
                        End Using
                        Using bulk As New SqlBulkCopy(con, SqlBulkCopyOptions.Default, tx)
                            bulk.DestinationTableName = "[Allrev]"
                            bulk.BulkCopyTimeout = 0
                            For Each name As String In Mapped
                                bulk.ColumnMappings.Add(name, name)
                            Next
                            bulk.WriteToServer(AllRevDT)
                        End Using
                        tx.Commit()
                    Catch
                        tx.Rollback()
                        Throw
                    End Try
                End Using
            End Using
            Cursor.Current = Cursors.Default
            MessageBox.Show("Φορτώθηκαν " & AllRevDT.Rows.Count.ToString & " εγγραφές στον πίνακα Allrev." &
                            If(Ignored.Count > 0, vbCrLf & vbCrLf & "Στήλες του αρχείου που δεν υπάρχουν στον πίνακα : " & String.Join(", ", Ignored), ""),
                            Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            Cursor.Current = Cursors.Default
            MessageBox.Show("Το αρχείο δεν φορτώθηκε στον πίνακα Allrev λόγω " & vbCrLf & ex.Message, Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Empty gives DBNull; numbers are read in the invariant and the current culture (the sheet's values were
    ''' written with the current one); Nothing means the text does not fit the column's type.
    ''' </summary>
    Private Function ConvertField(ByVal text As String, ByVal target As Type) As Object
        If String.IsNullOrWhiteSpace(text) Then Return DBNull.Value
        If target Is GetType(String) Then Return text
        If target Is GetType(Boolean) Then
            Dim b As Boolean
            If Boolean.TryParse(text, b) Then Return b
        End If
        If target Is GetType(DateTime) Then
            Dim d As DateTime
            If DateTime.TryParse(text, CultureInfo.CurrentCulture, DateTimeStyles.None, d) OrElse DateTime.TryParse(text, CultureInfo.InvariantCulture, DateTimeStyles.None, d) Then Return d
            Return Nothing
        End If
        Dim n As Double
        If Double.TryParse(text, NumberStyles.Float, CultureInfo.InvariantCulture, n) OrElse Double.TryParse(text, NumberStyles.Float, CultureInfo.CurrentCulture, n) Then
            Dim Integral As Boolean = {GetType(Byte), GetType(Short), GetType(Integer), GetType(Long)}.Contains(target)
            If Integral AndAlso n <> Math.Truncate(n) Then Return Nothing
            Try
                Return Convert.ChangeType(If(target Is GetType(Decimal), CObj(CDec(n)), CObj(n)), target, CultureInfo.InvariantCulture)
            Catch ex As Exception
                Return Nothing
            End Try
        End If
        Return Nothing
    End Function
End Module
