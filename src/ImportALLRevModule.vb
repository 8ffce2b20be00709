Imports System.Data.SqlClient
Imports System.Text
Imports Microsoft.VisualBasic.FileIO

''' <summary>
''' UtilitiesForm "Load Allrev.xls": the sheet, saved as CSV (header row = column names), becomes the new
''' content of [Allrev]. The old rows are replaced in one transaction, so a failure leaves the table as it was.
''' </summary>
Module ImportALLRevModule

    Public Sub SelectAllRevCSV(ByVal csvPath As String)
        Dim Title As String = "Φόρτωση Allrev"
        Try
            Using con As New SqlConnection(My.Settings.VehicleStatsConnectionString)
                con.Open()
                ' The table's own columns and types decide how every CSV field is read.
                Dim AllRevDT As New DataTable
                Using cmd As New SqlCommand("SELECT * FROM [Allrev] WHERE 1=0", con)
                    AllRevDT.Load(cmd.ExecuteReader())
                End Using
                Dim Columns As DataColumn()
                Using parser As New TextFieldParser(csvPath, Encoding.UTF8) With {.TextFieldType = FieldType.Delimited, .HasFieldsEnclosedInQuotes = True, .TrimWhiteSpace = True}
                    parser.SetDelimiters(",")
                    ' Headers are matched to the table's columns by name, case-insensitively; others are left out.
                    Columns = parser.ReadFields().Select(Function(h) If(AllRevDT.Columns.Contains(h.Trim(ChrW(&HFEFF))), AllRevDT.Columns(h.Trim(ChrW(&HFEFF))), Nothing)).ToArray()
                    While Not parser.EndOfData
                        Dim Fields As String() = parser.ReadFields()
                        Dim NewRow As DataRow = AllRevDT.NewRow()
                        For i As Integer = 0 To Math.Min(Fields.Length, Columns.Length) - 1
                            If Columns(i) IsNot Nothing AndAlso Fields(i) <> "" Then NewRow(Columns(i)) = Fields(i)
                        Next
                        AllRevDT.Rows.Add(NewRow)
                    End While
                End Using

                If MessageBox.Show("Οι εγγραφές του πίνακα Allrev θα αντικατασταθούν από τις " & AllRevDT.Rows.Count.ToString & " εγγραφές του αρχείου." & vbCrLf & vbCrLf & "Συνέχεια ;",
                                   Title, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) <> DialogResult.Yes Then Exit Sub

                Using tx As SqlTransaction = con.BeginTransaction()
                    Using cmd As New SqlCommand("DELETE FROM [Allrev]", con, tx)
                        cmd.ExecuteNonQuery()
                    End Using
                    Using bulk As New SqlBulkCopy(con, SqlBulkCopyOptions.Default, tx) With {.DestinationTableName = "[Allrev]", .BulkCopyTimeout = 0}
                        For Each col As DataColumn In Columns.Where(Function(c) c IsNot Nothing)
                            bulk.ColumnMappings.Add(col.ColumnName, col.ColumnName)
                        Next
                        bulk.WriteToServer(AllRevDT)
                    End Using
                    tx.Commit()
                End Using
            End Using
            MessageBox.Show("Φορτώθηκαν οι εγγραφές του αρχείου στον πίνακα Allrev.", Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            MessageBox.Show("Το αρχείο δεν φορτώθηκε στον πίνακα Allrev λόγω " & vbCrLf & ex.Message, Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
End Module
