' Builds Excel workbooks with ClosedXML that lay out a monthly working-day comparison across three
' consecutive years, and the form's button produces one workbook per month of a fixed year.
' CreateNewAnalysisFile gets the month's working days for the chosen year and the two years before
' it from WorkingModule. It writes a styled five-row header and one row per key of the largest of
' the three sets. Each year's date column is filled from the bottom up, so the three sets line up
' on the last row, and rows a shorter year does not reach get a dark fill. RemoveGreekTones
' prepares the Greek month name used as the title.
Imports System.Text
Imports ClosedXML.Excel

Public Class ReportingExtraForm

    Private Sub ExitToolTipButton_Click(sender As Object, e As EventArgs) Handles ExitToolTipButton.Click
        Me.Close()
    End Sub
    Private Sub ReportingExtraForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim appVersion As Version = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version
        Me.Text = ("Φόρμα δημιουργίας Συμπληρωματικών Report : " & appVersion.Major.ToString() & "." & appVersion.Minor.ToString() & "." & appVersion.Build.ToString() & "." & appVersion.Revision.ToString())
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        For month As Integer = 1 To 12
            ' Writes twelve files, one per month of 2026, with the month number in the file name,
            ' e.g. month 3 gives ReportAnalysis__3__2026.xlsx. Each call builds and saves its own
            ' workbook, so an exception in one month stops the months after it.
            CreateNewAnalysisFile("C:\Users\user\source\repos\VehicleReports\Reports\ReportAnalysis__" & month.ToString & "__2026.xlsx", month, 2026)
        Next
    End Sub

    Public Shared Sub CreateNewAnalysisFile(filePath As String, month As Integer, year As Integer)

        ' This check runs before any directory or file work, so an invalid month leaves nothing on
        ' disk.
        If month < 1 OrElse month > 12 Then Throw New ArgumentOutOfRangeException(NameOf(month))

        Dim selectedsYear = year
        ' The two comparison years come from subtracting 1 and 2, e.g. year 2026 compares 2026,
        ' 2025 and 2024.
        Dim prevsYear = selectedsYear - 1
        Dim prevsYear2 = selectedsYear - 2

        ' Each call returns a dictionary for the same month of a different year. Its sorted keys
        ' label the rows in column A, and its values are written as dates in that year's date
        ' column.
        Dim selectedDates = WorkingModule.GetWorkingDaysForMonthAndYear(selectedsYear, month)
        Dim prevDates = WorkingModule.GetWorkingDaysForMonthAndYear(prevsYear, month)
        Dim prevDates2 = WorkingModule.GetWorkingDaysForMonthAndYear(prevsYear2, month)


        ' Find the dictionary with the maximum number of days for the given month
        Dim maxDateDict = selectedDates
        ' Strict greater-than means a tie keeps the earlier candidate: the selected year wins a
        ' tie, then the previous year beats two years before. Only the key count decides which set
        ' supplies the row labels.
        If prevDates.Count > maxDateDict.Count Then maxDateDict = prevDates
        If prevDates2.Count > maxDateDict.Count Then maxDateDict = prevDates2

        Dim el As New System.Globalization.CultureInfo("el-GR")
        ' Accents are stripped before upper-casing, so the title appears in unaccented capitals.
        ' The Greek culture is passed to ToUpper so Greek casing rules apply.
        Dim monthName As String = RemoveGreekTones(el.DateTimeFormat.GetMonthName(month)).ToUpper(el)

        ' ΔΗΜΙΟΥΡΓΙΑΣ ΦΑΚΕΛΟΥ (αν δοθεί path με directory)
        Dim dir = System.IO.Path.GetDirectoryName(filePath)
        ' A bare file name gives an empty directory, so no folder is created and the path is used
        ' as given.
        If Not String.IsNullOrWhiteSpace(dir) AndAlso Not System.IO.Directory.Exists(dir) Then
            System.IO.Directory.CreateDirectory(dir)
        End If

        Using wb As New XLWorkbook
            Dim ws = wb.Worksheets.Add("Ανάλυση_" & year.ToString & "_" & month.ToString)

            ' Γενική γραμματοσειρά για όλο το worksheet
            ws.Style.Font.FontName = "Calibri"

            ws.Cell("A1").Value = monthName
            ' The value goes into A1 before the merge, and the merged range shows that top-left
            ' content across columns A to Q over two rows.
            ws.Range("A1:Q2").Merge()

            With ws.Cell("A1").Style
                .Font.FontName = "Calibri"
                .Font.FontSize = 28
                .Font.Bold = True
                .Alignment.Horizontal = XLAlignmentHorizontalValues.Center
                .Alignment.Vertical = XLAlignmentVerticalValues.Center
            End With

            ws.Range("A3:A5").Merge()
            ws.Cell("A3").Value = "Εργάσιμη"
            With ws.Range("A3:A5").Style
                .Font.FontName = "Calibri"
                .Font.FontSize = 12
                .Font.Bold = True
                .Alignment.Horizontal = XLAlignmentHorizontalValues.Center
                .Alignment.Vertical = XLAlignmentVerticalValues.Center
            End With

            ws.Cell("B3").Value = "Ταξινομήσεις " & prevsYear2
            ws.Cell("F3").Value = "Ταξινομήσεις " & prevsYear
            ws.Cell("J3").Value = "Ταξινομήσεις " & selectedsYear

            Dim cellN3 = ws.Cell("N3")
            ' Clearing the cell, including any merge, leaves an empty cell for the rich text that
            ' follows, so the two runs below are N3's only content.
            cellN3.Clear(
            XLClearOptions.Contents Or
            XLClearOptions.NormalFormats Or
            XLClearOptions.ConditionalFormats Or
            XLClearOptions.Comments Or
            XLClearOptions.DataValidation Or
            XLClearOptions.MergedRanges Or
            XLClearOptions.Sparklines)

            Dim rtN3 = cellN3.GetRichText()

            ' The two runs make up one cell value: an underlined label followed directly by the
            ' comparison, e.g. for 2026 the second run reads "* 2026 vs. 2024".
            rtN3.AddText("Δ (σωρευτικό)").SetUnderline(XLFontUnderlineValues.Single).SetBold().SetFontSize(16)
            rtN3.AddText("* " & selectedsYear & " vs. " & prevsYear2).SetBold().SetFontSize(16)

            Dim cellP3 = ws.Cell("P3")
            cellP3.Clear(
            XLClearOptions.Contents Or
            XLClearOptions.NormalFormats Or
            XLClearOptions.ConditionalFormats Or
            XLClearOptions.Comments Or
            XLClearOptions.DataValidation Or
            XLClearOptions.MergedRanges Or
            XLClearOptions.Sparklines)

            Dim rtP3 = cellP3.GetRichText()
            rtP3.AddText("Δ (σωρευτικό)").SetUnderline(XLFontUnderlineValues.Single).SetBold().SetFontSize(16)
            rtP3.AddText("* " & selectedsYear & " vs. " & prevsYear).SetBold().SetFontSize(16)

            ws.Range("B3:E3").Merge()
            ws.Range("F3:I3").Merge()
            ws.Range("J3:M3").Merge()

            ws.Range("B3:E3").Style.Font.Underline = XLFontUnderlineValues.Single
            ws.Range("F3:I3").Style.Font.Underline = XLFontUnderlineValues.Single
            ws.Range("J3:M3").Style.Font.Underline = XLFontUnderlineValues.Single

            ' These merges happen after the rich text is set, and N3 and P3 stay the top-left
            ' cells that hold it.
            ws.Range("N3:O3").Merge()
            ws.Range("P3:Q3").Merge()

            ' These range-wide settings give B3, F3 and J3 their size, bold and centring, since
            ' those cells got only a value above.
            ws.Range("B3:Q3").Style.Font.FontSize = 16
            ws.Range("A3:Q3").Style.Font.Bold = True
            ws.Range("A3:Q3").Style.Alignment.Horizontal = XLAlignmentHorizontalValues.Center
            ws.Range("A3:Q3").Style.Alignment.Vertical = XLAlignmentVerticalValues.Center

            ws.Cell("B4").Value = "Ημερομηνία"
            ws.Cell("C4").Value = "Συνολικές"

            ws.Cell("F4").Value = "Ημερομηνία"
            ws.Cell("G4").Value = "Συνολικές"
            ws.Cell("J4").Value = "Ημερομηνία"
            ws.Cell("K4").Value = "Συνολικές"

            ws.Cell("N4").Value = "Συνολικές"
            ws.Cell("P4").Value = "Συνολικές"

            ' In each year block, Ημερομηνία spans rows 4 and 5, while the count columns have a
            ' row 4 label above three row 5 sub-labels.
            For Each r In {"B4:B5", "F4:F5", "J4:J5"}
                With ws.Range(r).Style.Font
                    .Bold = True
                    .FontSize = 12
                    .FontName = "Calibri"
                End With
            Next

            ws.Range("B4:B5").Merge()
            ws.Range("F4:F5").Merge()
            ws.Range("J4:J5").Merge()

            For Each r In {"C4:E4", "G4:I4", "K4:M4", "N4:O4", "P4:Q4"}
                With ws.Range(r).Style.Font
                    .Bold = True
                    .FontSize = 14
                    .FontName = "Calibri"
                End With
            Next

            ws.Range("C4:E4").Merge()
            ws.Range("G4:I4").Merge()
            ws.Range("K4:M4").Merge()
            ws.Range("N4:O4").Merge()
            ws.Range("P4:Q4").Merge()

            ws.Cell("C5").Value = "Ημέρας"
            ws.Cell("D5").Value = "Προοδευτικό"
            ws.Cell("E5").Value = "Μ.Ο."
            ws.Cell("G5").Value = "Ημέρας"
            ws.Cell("H5").Value = "Προοδευτικό"
            ws.Cell("I5").Value = "Μ.Ο."
            ws.Cell("K5").Value = "Ημέρας"
            ws.Cell("L5").Value = "Προοδευτικό"
            ws.Cell("M5").Value = "Μ.Ο."
            ws.Cell("N5").Value = "Ταξινομήσεις"
            ws.Cell("O5").Value = "%"
            ws.Cell("P5").Value = "Ταξινομήσεις"
            ws.Cell("Q5").Value = "%"

            With ws.Range("C5:Q5").Style.Font
                .Bold = True
                .FontSize = 12
                .FontName = "Calibri"
            End With



            ' Applied last to the whole header block, this sets one font, centring, wrapping, thin
            ' borders and a light gray fill over rows 1 to 5.
            Dim rng = ws.Range("A1:Q5")
            rng.Style.Font.FontName = "Calibri"
            rng.Style.Alignment.Horizontal = XLAlignmentHorizontalValues.Center
            rng.Style.Alignment.Vertical = XLAlignmentVerticalValues.Center
            rng.Style.Alignment.WrapText = True
            rng.Style.Border.OutsideBorder = XLBorderStyleValues.Thin
            rng.Style.Border.InsideBorder = XLBorderStyleValues.Thin
            rng.Style.Fill.BackgroundColor = XLColor.LightGray

            ws.Row(1).Height = 28
            ws.Row(2).Height = 28
            ws.Row(3).Height = 24
            ws.Row(4).Height = 22
            ws.Row(5).Height = 22

            ' Προαιρετικά: πλάτη στηλών για καλύτερη εμφάνιση
            ws.Column("A").Width = 11
            ws.Column("B").Width = 14
            ws.Column("C").Width = 10
            ws.Column("D").Width = 14
            ws.Column("E").Width = 8
            ws.Column("F").Width = 14
            ws.Column("G").Width = 10
            ws.Column("H").Width = 14
            ws.Column("I").Width = 8
            ws.Column("J").Width = 14
            ws.Column("K").Width = 10
            ws.Column("L").Width = 14
            ws.Column("M").Width = 8
            ws.Column("N").Width = 25
            ws.Column("O").Width = 12
            ws.Column("P").Width = 25
            ws.Column("Q").Width = 12

            ' Data starts at row 6, just below the five header rows. The later loops and ranges
            ' also start at 6.
            Dim row = 6

            Dim startRow = row

            ' Writes one row per key of the largest dictionary in ascending order, e.g. 22 keys
            ' fill A6 to A27.
            For Each k In maxDateDict.Keys.OrderBy(Function(d) d)
                ws.Cell(row, "A").Value = k
                row += 1
            Next

            ' endRow is the last data row, 27 in that example. With an empty dictionary it is 5,
            ' below startRow, so the styling block is skipped.
            Dim endRow = row - 1
            If endRow >= startRow Then
                With ws.Range($"A{startRow}:A{endRow}").Style
                    .Font.FontName = "Calibri"
                    .Font.FontSize = 12
                    .Font.Bold = True
                    .Alignment.Horizontal = XLAlignmentHorizontalValues.Center
                    .Alignment.Vertical = XLAlignmentVerticalValues.Center
                End With
            End If

            ' Βρες το αντίστοιχο εύρος του προηγούμενου έτους με την ίδια λογική:
            ' γράψε ΜΟΝΟ τα διαβάσιμα (working) κελιά της selectedsYear.
            Dim prevDateStartRow As Integer = endRow
            Dim prevDateEndRow As Integer = prevDateStartRow

            ' Dates are written from endRow upward in descending key order, so each year's latest
            ' entry lands on the last row. A year with 20 entries against 22 rows fills rows 27
            ' down to 8 and leaves B6 and B7 empty.
            For Each k In prevDates2.Keys.OrderByDescending(Function(d) d)

                ws.Cell(prevDateEndRow, "B").Value = prevDates2(k)
                ws.Cell(prevDateEndRow, "B").Style.DateFormat.Format = "d-mmm"
                prevDateEndRow -= 1
            Next

            ' Βρες το αντίστοιχο εύρος του προηγούμενου έτους με την ίδια λογική:
            ' γράψε ΜΟΝΟ τα διαβάσιμα (working) κελιά της selectedsYear.
            Dim prevDateStartRow2 As Integer = endRow
            Dim prevDateEndRow2 As Integer = prevDateStartRow2

            ' The previous year uses the same bottom-up placement in column F.
            For Each k In prevDates.Keys.OrderByDescending(Function(d) d)

                ws.Cell(prevDateEndRow2, "F").Value = prevDates(k)
                ws.Cell(prevDateEndRow2, "F").Style.DateFormat.Format = "d-mmm"

                prevDateEndRow2 -= 1
            Next

            Dim prevDateStartRow3 As Integer = endRow
            Dim prevDateEndRow3 As Integer = prevDateStartRow3

            ' The selected year is placed the same way in column J. Its top cells stay empty when
            ' another year has more entries.
            For Each k In selectedDates.Keys.OrderByDescending(Function(d) d)

                ws.Cell(prevDateEndRow3, "J").Value = selectedDates(k)
                ws.Cell(prevDateEndRow3, "J").Style.DateFormat.Format = "d-mmm"

                prevDateEndRow3 -= 1
            Next

            Dim startRow2 = 6

            ws.Range($"B{startRow2}:B{endRow}").Style.Alignment.Horizontal = XLAlignmentHorizontalValues.Center
            ws.Range($"F{startRow2}:F{endRow}").Style.Alignment.Horizontal = XLAlignmentHorizontalValues.Center
            ws.Range($"J{startRow2}:J{endRow}").Style.Alignment.Horizontal = XLAlignmentHorizontalValues.Center

            ws.Range($"B{startRow2}:B{endRow}").Style.Alignment.Vertical = XLAlignmentVerticalValues.Center
            ws.Range($"F{startRow2}:F{endRow}").Style.Alignment.Vertical = XLAlignmentVerticalValues.Center
            ws.Range($"J{startRow2}:J{endRow}").Style.Alignment.Vertical = XLAlignmentVerticalValues.Center

            ' Thin borders cover every data cell from A to Q, including cells that were never
            ' written.
            Dim borderRange = ws.Range($"A6:Q{endRow}")
            With borderRange.Style.Border
                .OutsideBorder = XLBorderStyleValues.Thin
                .InsideBorder = XLBorderStyleValues.Thin
            End With

            'Βαψιμο
            Dim maxRow = endRow
            ' A row is painted when the year's date cell is empty. With bottom-up filling, that
            ' happens only in the top rows where a year has fewer entries than the longest set.
            ' The fill covers that year's four columns.
            For r = 6 To maxRow

                Dim cellF As IXLCell = ws.Cell(r, "F")

                If cellF.IsEmpty() Then
                    Dim targetRangeF As IXLRange = ws.Range($"F{r}:I{r}")
                    targetRangeF.Style.Fill.BackgroundColor = XLColor.FromHtml("#404040")
                End If

                If ws.Cell(r, "B").IsEmpty() Then
                    ws.Range($"B{r}:E{r}").Style.Fill.BackgroundColor = XLColor.FromHtml("#404040")
                End If

            Next
            'Βαψιμο
            Dim maxRow2 = endRow
            ' The same rule is applied to the selected year's block, J to M, over the same rows.
            For r = 6 To maxRow2

                Dim cellJ As IXLCell = ws.Cell(r, "J")

                If cellJ.IsEmpty() Then
                    Dim targetRangeJ As IXLRange = ws.Range($"J{r}:M{r}")
                    targetRangeJ.Style.Fill.BackgroundColor = XLColor.FromHtml("#404040")
                End If

            Next

            ' Saving happens inside the Using block, before the workbook is disposed.
            wb.SaveAs(filePath)
        End Using
    End Sub

    ''' <summary>
    ''' FormD splits each accented letter into a base letter plus combining marks, which are
    ''' NonSpacingMark characters. Dropping those marks and recomposing with FormC leaves the bare
    ''' letters, e.g. "Μάρτιος" becomes "Μαρτιος".
    ''' </summary>
    Private Shared Function RemoveGreekTones(text As String) As String
        Dim formD = text.Normalize(NormalizationForm.FormD)
        Dim sb As New StringBuilder()
        For Each ch In formD
            Dim uc As Globalization.UnicodeCategory = Char.GetUnicodeCategory(ch)
            If uc <> Globalization.UnicodeCategory.NonSpacingMark Then
                sb.Append(ch)
            End If
        Next
        Return sb.ToString().Normalize(NormalizationForm.FormC)
    End Function

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Dim dic = WorkingModule.GetWorkingDaysForMonthAndYear(2025, 1)
    End Sub
End Class
