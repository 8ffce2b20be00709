''' <summary>
''' Shows the CarRulesClass records held in UserSelectionsOnCellsDictionary in a grid, colors the
''' cells to mark which fields changed, and can export the grid with its colors to an Excel
''' workbook. Callers fill the dictionary before the form loads. Load then binds its values to
''' ChangesDGV and colorizes them, after which HighLightIt or HighLightItMultipleEntries can mark
''' whole rows by key. Every lookup pairs a grid row's ID cell with a dictionary key, so the two
''' must agree. The export button writes the visible columns, their cell colors and a color legend
''' through ClosedXML.
''' </summary>
Public Class ChangesForm
    Public UserSelectionsOnCellsDictionary As New Dictionary(Of Integer, CarRulesClass)

    Private Sub ChangesForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The title carries all four parts of the executing assembly's version
        ' (Major.Minor.Build.Revision), so a screenshot or report shows which build produced it.
        Dim currentVersion As Version = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version

        Me.Text = "Φόρμα παρουσιάσης μεταβολών στις συσχετίσεις : " & currentVersion.Major.ToString & "." & currentVersion.Minor.ToString & "." & currentVersion.Build.ToString & "." & currentVersion.Revision.ToString

        ' Binding and coloring happen once here, so entries added to the dictionary after Load do
        ' not appear until LoadDictionaryIntoGrid is called again.
        LoadDictionaryIntoGrid()
    End Sub

    Public Sub HighLightIt(keyToCheck As Integer)

        ' A key missing from the dictionary is ignored silently, even if the grid still has a row
        ' with that ID.
        If UserSelectionsOnCellsDictionary.ContainsKey(keyToCheck) Then
            Dim WhatIsChanged As Tuple(Of Boolean, Boolean, Boolean, Boolean, Boolean) = UserSelectionsOnCellsDictionary(keyToCheck).WhatIsChanged

            ' Find the corresponding row in the DataGridView
            For Each row As DataGridViewRow In ChangesDGV.Rows
                ' Locate the row containing the key in the "ID" column
                If row.Cells("ID").Value IsNot Nothing AndAlso CInt(row.Cells("ID").Value) = keyToCheck Then
                    'make the whole row YELLOW
                    row.DefaultCellStyle.BackColor = Color.Yellow
                    ' Only the first row whose ID matches is marked. Cells that
                    ' ColorizeDifferences already gave their own Style.BackColor keep that color,
                    ' because a cell's own style overrides the row's DefaultCellStyle; the bold
                    ' font still applies to the whole row.
                    row.DefaultCellStyle.Font = New Font(ChangesDGV.Font, FontStyle.Bold)
                    Exit For
                End If
            Next
        End If
    End Sub


    Public Sub HighLightItMultipleEntries(keyList As List(Of Integer))
        ' Each key is handled on its own, so a duplicate key just marks the same row again, and an
        ' empty list changes nothing.
        For Each entry In keyList
            HighLightIt(entry)
        Next

    End Sub

    Public Sub LoadDictionaryIntoGrid()

        ' Bind the list to the DataGridView
        ChangesDGV.AutoGenerateColumns = True
        ' ToList hands the grid a separate list of the current values. AutoGenerateColumns names
        ' each column after a CarRulesClass property, and the column names used below and in
        ' ColorizeDifferences rely on that.
        ChangesDGV.DataSource = UserSelectionsOnCellsDictionary.Values.ToList()

        With ChangesDGV
            ' Each Contains check keeps a missing property from throwing, so the grid still loads
            ' if one of these hidden columns does not exist.
            If .Columns.Contains("CriteriaWebSeakString") Then .Columns("CriteriaWebSeakString").Visible = False
            If .Columns.Contains("CriteriaWebRetrieveString") Then .Columns("CriteriaWebRetrieveString").Visible = False
            If .Columns.Contains("CriteriaAnyRetrieveContent") Then .Columns("CriteriaAnyRetrieveContent").Visible = False
            If .Columns.Contains("SearchingDefinition") Then .Columns("SearchingDefinition").Visible = False
            If .Columns.Contains("SearchingCommand") Then .Columns("SearchingCommand").Visible = False
            If .Columns.Contains("CNTPerID") Then .Columns("CNTPerID").Visible = False
        End With


        ' AllCells sizes each column to its widest value, and with wrapping off and fixed row
        ' heights every record stays on one line.
        ChangesDGV.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
        ChangesDGV.AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.None
        ChangesDGV.DefaultCellStyle.WrapMode = DataGridViewTriState.False

        ' Coloring must follow binding, because it reads the cells that binding has just created.
        ColorizeDifferences(ChangesDGV)
    End Sub

    Private Sub ExitToolTipButton_Click(sender As Object, e As EventArgs) Handles ExitToolTipButton.Click
        Me.Close()
    End Sub

    Public Sub ColorizeDifferences(dgv As System.Windows.Forms.DataGridView)
        For Each row As System.Windows.Forms.DataGridViewRow In dgv.Rows
            ' The placeholder row for new entries has no bound record and no ID to look up, so it
            ' is skipped.
            If row.IsNewRow Then Continue For

            ' Every remaining row's ID must be a numeric key of the dictionary, or CInt or the
            ' dictionary indexer throws and coloring stops partway.
            Dim WhatIsChanged As Tuple(Of Boolean, Boolean, Boolean, Boolean, Boolean) = UserSelectionsOnCellsDictionary(CInt(row.Cells("ID").Value)).WhatIsChanged

            ' The tuple items pair in order with CarCode, InitialMake, InitialModel, InitialRange
            ' and InitialFuelCode. Unchanged fields turn Azure, while changed Make, Model and
            ' Range turn Yellow.
            If WhatIsChanged.Item1 = False Then
                row.Cells("CarCode").Style.BackColor = Color.Azure
            End If

            If WhatIsChanged.Item2 = False Then
                row.Cells("InitialMake").Style.BackColor = Color.Azure
            Else
                row.Cells("InitialMake").Style.BackColor = Color.Yellow
            End If
            If WhatIsChanged.Item3 = False Then
                row.Cells("InitialModel").Style.BackColor = Color.Azure
            Else
                row.Cells("InitialModel").Style.BackColor = Color.Yellow
            End If
            If WhatIsChanged.Item4 = False Then
                row.Cells("InitialRange").Style.BackColor = Color.Azure
            Else
                row.Cells("InitialRange").Style.BackColor = Color.Yellow
            End If
            If WhatIsChanged.Item5 = False Then
                row.Cells("InitialFuelCode").Style.BackColor = Color.Azure
            End If
            '=====================================================================================================================
            If row.Cells("SetCarCode").Value Is Nothing Then
                row.Cells("SetCarCode").Style.BackColor = Color.White 'Do not alter anything. cell remain empty
            Else
                ' The chosen value is compared as text with its initial value. For example,
                ' SetCarCode "A" against CarCode "B" turns light green, but "A" against "A" stays
                ' white. VB string comparison also treats a Nothing initial value as equal to an
                ' empty chosen value.
                If row.Cells("SetCarCode").Value?.ToString() <> row.Cells("CarCode").Value?.ToString() Then
                    row.Cells("SetCarCode").Style.BackColor = Color.LightGreen 'Light Green
                Else
                    row.Cells("SetCarCode").Style.BackColor = Color.White
                End If
            End If
            '-----------------------------------------------------------------------
            If row.Cells("SetMake").Value Is Nothing Then
                row.Cells("SetMake").Style.BackColor = Color.White 'Do not alter anything. cell remain empty
            Else
                If row.Cells("SetMake").Value?.ToString() <> row.Cells("InitialMake").Value?.ToString() Then
                    row.Cells("SetMake").Style.BackColor = Color.LightGreen ' Light Green
                Else
                    row.Cells("SetMake").Style.BackColor = Color.White
                End If
            End If
            '-----------------------------------------------------------------------
            If row.Cells("SetModel").Value Is Nothing Then
                row.Cells("SetModel").Style.BackColor = Color.White 'Do not alter anything. cell remain empty
            Else
                If row.Cells("SetModel").Value?.ToString() <> row.Cells("InitialModel").Value?.ToString() Then
                    row.Cells("SetModel").Style.BackColor = Color.LightGreen ' Light Green
                Else
                    row.Cells("SetModel").Style.BackColor = Color.White
                End If
            End If
            '-----------------------------------------------------------------------
            If row.Cells("SetRange").Value Is Nothing Then
                row.Cells("SetRange").Style.BackColor = Color.White 'Do not alter anything. cell remain empty
            Else
                If row.Cells("SetRange").Value?.ToString() <> row.Cells("InitialRange").Value?.ToString() Then
                    row.Cells("SetRange").Style.BackColor = Color.LightGreen ' Light Green
                Else
                    row.Cells("SetRange").Style.BackColor = Color.White
                End If
            End If
            '-----------------------------------------------------------------------
            If row.Cells("SetFuelCode").Value Is Nothing Then
                row.Cells("SetFuelCode").Style.BackColor = Color.White 'Do not alter anything. cell remain empty
            Else
                If row.Cells("SetFuelCode").Value?.ToString() <> row.Cells("InitialFuelCode").Value?.ToString() Then
                    row.Cells("SetFuelCode").Style.BackColor = Color.LightGreen ' Light Green
                Else
                    row.Cells("SetFuelCode").Style.BackColor = Color.White
                End If
            End If
            '=====================================================================================================================

        Next
    End Sub

    Public Function ExportDataGridViewToExcel(dgv As System.Windows.Forms.DataGridView,
                                          filePath As String, Optional DisplayInfoMessage As Boolean = False) As Boolean
        Dim WasSuccessful As Boolean = True
        Try
            Using workbook As New ClosedXML.Excel.XLWorkbook()
                ' The time-stamped sheet name differs on each export, but the whole workbook is
                ' saved to filePath, replacing any file of that name.
                Dim worksheet = workbook.Worksheets.Add("Export_" & DateTime.Now.ToString("yyyyMMdd_HHmmss"))
                ' Write headers
                Dim rowIndex = 1
                Dim colIndex = 1
                For Each col As DataGridViewColumn In dgv.Columns
                    ' Only visible columns are written, so the hidden columns are left out and the
                    ' sheet columns run on without gaps.
                    If col.Visible Then
                        worksheet.Cell(rowIndex, colIndex).Value = col.HeaderText
                        worksheet.Cell(rowIndex, colIndex).Style.Font.Bold = True
                        colIndex += 1
                    End If
                Next

                ' Move to next row after headers
                rowIndex += 1

                ' Write data rows
                For Each row As DataGridViewRow In dgv.Rows
                    If Not row.IsNewRow Then
                        colIndex = 1
                        For Each col As DataGridViewColumn In dgv.Columns
                            If col.Visible Then
                                ' col.Index reads the grid cell, while colIndex counts only the
                                ' visible columns written so far, so the two can differ.
                                Dim cell As DataGridViewCell = row.Cells(col.Index)
                                Dim xlCell = worksheet.Cell(rowIndex, colIndex)

                                ' Value
                                If cell.Value IsNot Nothing Then
                                    ' Each value is written as its ToString text, so numbers and
                                    ' dates arrive in Excel as text rather than typed values.
                                    xlCell.Value = cell.Value.ToString()
                                Else
                                    xlCell.Value = ""
                                End If

                                ' Apply background color
                                Dim bgColor As Color = cell.InheritedStyle.BackColor
                                Dim fgColor As Color = cell.InheritedStyle.ForeColor

                                ' InheritedStyle gives the color the user actually sees, including
                                ' the row highlight. The default window background is skipped, so
                                ' uncolored cells stay unfilled in Excel.
                                If bgColor <> Color.Empty AndAlso bgColor <> SystemColors.Window Then
                                    xlCell.Style.Fill.BackgroundColor = ClosedXML.Excel.XLColor.FromColor(bgColor)
                                End If
                                If fgColor <> Color.Empty Then
                                    xlCell.Style.Font.FontColor = ClosedXML.Excel.XLColor.FromColor(fgColor)
                                End If

                                colIndex += 1
                            End If
                        Next
                        rowIndex += 1
                    End If
                Next

                ' Auto-fit columns
                worksheet.Columns().AdjustToContents()

                ' rowIndex now points to the row after the last data row. With 3 data rows it is
                ' 5, so the legend title goes in row 10 and its three entries in rows 11 to 13.
                ' Column A was auto-fitted before the legend existed, which is why it is widened
                ' by hand below, while column B is fitted again after the notes are written.
                Dim StartRow As Integer = rowIndex + 5

                worksheet.Cell(StartRow, 1).Value = "Υπόμνημα"
                worksheet.Cell(StartRow, 1).Style.Font.Bold = True

                ' The three swatches repeat the Azure, Yellow and LightGreen colors that
                ' ColorizeDifferences and HighLightIt apply, each with its note in column B.
                worksheet.Cell(StartRow + 1, 1).Style.Fill.BackgroundColor = ClosedXML.Excel.XLColor.Azure
                worksheet.Cell(StartRow + 1, 1).Style.Border.OutsideBorder =
                                                  ClosedXML.Excel.XLBorderStyleValues.Thin
                worksheet.Cell(StartRow + 1, 2).Value = "Εγγραφές που δεν έγινε καμία μεταβολή."

                worksheet.Cell(StartRow + 2, 1).Style.Fill.BackgroundColor = ClosedXML.Excel.XLColor.Yellow
                worksheet.Cell(StartRow + 2, 1).Style.Border.OutsideBorder =
                                                  ClosedXML.Excel.XLBorderStyleValues.Thin
                worksheet.Cell(StartRow + 2, 2).Value = "Εγγραφές που είτε από τον χρήστη είτε αυτόματα έγιναν αλλαγές."

                worksheet.Cell(StartRow + 3, 1).Style.Fill.BackgroundColor = ClosedXML.Excel.XLColor.LightGreen
                worksheet.Cell(StartRow + 3, 1).Style.Border.OutsideBorder =
                                                  ClosedXML.Excel.XLBorderStyleValues.Thin
                worksheet.Cell(StartRow + 3, 2).Value = "Εγγραφές που η αρχική εγγραφή είναι διαφορετική από την τελική."

                ' Manually ensure column A is wide enough for both header and notes
                If worksheet.Column(1).Width < 12 Then worksheet.Column(1).Width = 12 ' Set to a bit wider than "Υπόμνημα"

                ' Let column B adjust to its content (your longest note)
                worksheet.Column(2).AdjustToContents()
                ' Save to file
                workbook.SaveAs(filePath)
            End Using

            ' The success message is optional, while a failure is always reported below.
            If DisplayInfoMessage Then
                MessageBox.Show("Η εξαγωγή ολοκληρώθηκε επιτυχώς." & vbCrLf &
                                "Αρχείο παράχθηκε στο : " & vbCrLf &
                                filePath, "Εξαγωγή σε Excel", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If

        Catch ex As Exception
            MessageBox.Show("Η εξαγωγή απέτυχε:" & Environment.NewLine & ex.Message,
                            "Σφάλμα εξαγωγής", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' On any exception, including a failed save, the user sees the message and the
            ' function returns False instead of passing the error on.
            WasSuccessful = False
        End Try

        Return WasSuccessful
    End Function

    Private Sub ExportToxls_Click(sender As Object, e As EventArgs) Handles ExportToxls.Click
        Using saveFileDialog As New SaveFileDialog()
            saveFileDialog.Filter = "Excel Workbook (*.xlsx)|*.xlsx"
            saveFileDialog.FileName = "DataGridExport.xlsx"

            If saveFileDialog.ShowDialog() = DialogResult.OK Then
                ' The button handler passes False, so a successful export shows no confirmation
                ' message, and the Boolean result is not used.
                ExportDataGridViewToExcel(ChangesDGV, saveFileDialog.FileName, False)
            End If
        End Using
    End Sub
End Class
