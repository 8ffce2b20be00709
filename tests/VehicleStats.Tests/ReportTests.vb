Imports System.Text
Imports System.Text.RegularExpressions
Imports iTextSharp.text.pdf
Imports OfficeOpenXml

Public Class ReportTests
    ''' <summary>
    ''' Windows code page 1253 (Greek), used when the tests write their own CSV files so the Greek
    ''' letters in those lines are stored as single-byte Greek characters.
    ''' </summary>
    Private Shared ReadOnly Greek As Encoding = Encoding.GetEncoding(1253)

    ''' <summary>
    ''' xUnit builds a new instance for every test, so each test starts with a fresh settings object
    ''' and a logging repository built on ConnectionString after the test configuration has been
    ''' applied.
    ''' </summary>
    Public Sub New()
        UseTestConfiguration()
        WorkingModule.SettingsObject = New SettingsClass
        WorkingModule.LoggingRepositoryObject = New LoggingRepositoryClass(ConnectionString)
    End Sub

    ''' <summary>Loads the lines again on every run: the file's earlier rows are deleted first.</summary>
    Private Shared Sub Reimport(fileName As String, ParamArray lines As String())
        Dim Err As String = String.Empty
        ' Rows are matched by the upper-cased file name, which is why later queries compare
        ' ImportedFromFile with names such as "REP_V2_0602.CSV"; any error text returned in Err is
        ' not checked.
        WorkingModule.ExecuteSPToDataTable(Err, "DeleteDailyTaxByFileSP", "ImportedFromFile", fileName.ToUpper)
        ' With no lines the call only clears the file's earlier rows, which lets the import test
        ' load the raw file itself through the form.
        If lines.Length > 0 Then ImportReformattedLines(fileName, lines)
    End Sub

    ''' <summary>Shows the report form and picks start and end on its calendar, as two clicks do.</summary>
    Private Shared Function OpenReports(start As Date, [end] As Date) As ReportingForm
        Dim Form As New ReportingForm
        ' Showing the form and pumping messages lets its load-time work finish before the calendar
        ' handler is called.
        Form.Show()
        Application.DoEvents()
        For Each Day As Date In {start, [end]}
            ' Each date is passed as a one-day range, so the first call picks the start and the
            ' second call picks the end.
            CallPrivate(Form, "MonthCalendar1_DateSelected", Form.MonthCalendar1, New DateRangeEventArgs(Day, Day))
        Next
        Return Form
    End Function

    <Fact>
    Public Sub TenPdfReportsCarryTheFiguresOfTheirBandsWithGreekTextAndTheGrandTotalLast()
        ' Fields are separated by "$"; the last two fields are the registration date (yyyyMMdd)
        ' and the number of registrations. The 2026-06-08 row falls only in the month reports, so
        ' 2026-06-10 holds 1.200 + 3 = 1.203 for the first car brand plus 2 for the second, giving
        ' 1.205.
        Reimport("rep_v2_pdf.csv",
            "1$E$04512$T01$TOYOTA$YARIS$2550$1490$1565$5$01$120$EURO6$1$5$20260610$1200",
            "2$E$04512$T01$TOYOTA$YARIS$2550$1490$1565$5$01$120$EURO6$2$5$20260610$3",
            "11$E$04513$T02$FIAT$PANDA$2300$1242$1400$4$01$115$EURO6$1$5$20260610$2",
            "3$E$04512$T01$TOYOTA$YARIS$2550$1490$1565$5$01$120$EURO6$1$5$20260608$5",
            "4$F$04520$F01$FORD$TRANSIT$3300$1995$3000$3$02$190$EURO6$2$4$20260610$2",
            "5$F$04521$F02$IVECO$EUROCARGO$3900$5880$7500$3$02$400$EURO6$2$2$20260610$1",
            "6$F$04522$F03$MAN$TGX$3900$12400$18000$2$02$800$EURO6$2$2$20260610$4",
            "7$B$04523$B01$SETRA$S515$6000$10700$18500$49$02$900$EURO6$2$2$20260610$1")
        ' Reports go to a folder named after the end date; it is deleted first so the count of ten
        ' PDFs covers this run only.
        Dim Folder As String = Path.Combine(WorkingModule.SettingsObject.ExportPDFDirectory, "2026_06_10")
        If Directory.Exists(Folder) Then Directory.Delete(Folder, True)
        Dim Bound As New List(Of DataTable)
        Using Answers As New UserAnswers(), Form As ReportingForm = OpenReports(New Date(2026, 6, 8), New Date(2026, 6, 10))
            ' Every table bound to the grid while the reports are built is copied, which keeps
            ' each one as it was when bound, in binding order.
            AddHandler Form.ReportingDGV.DataSourceChanged, Sub() If Form.ReportingDGV.DataSource IsNot Nothing Then Bound.Add(CType(Form.ReportingDGV.DataSource, DataTable).Copy())
            Form.CreateReportsButton.PerformClick()
            ' The status message reports the folder the files were written to.
            Assert.Equal("Τα αρχεία έχουν παραχθεί στο " & Folder, Form.StatusLabel.Text)
        End Using

        ' Worked example: 1.203 / 1.205 = 99.83% and 2 / 1.205 = 0.17%; in the month report the
        ' first brand has 5 on 08/06 plus 1.203 on 10/06, which is 1.208 of 1.210, also 99.83%.
        ' Thousands use "." as shown in the PDFs.
        Dim Expected As New Dictionary(Of String, String) From {
            {"PCTERRITORY-DAILY", "|TOYOTA|1.200|3|1.203|99.83%|FIAT|2|2|0.17%|GRAND TOTAL|1.200|3|2|1.205|100.00%|"},
            {"PCMONTH-DAILY", "|08/06|10/06|TOTAL|%|TOYOTA|5|1.203|1.208|99.83%|FIAT|2|2|0.17%|GRAND TOTAL|5|1.205|1.210|100.00%|"},
            {"LCVTERRITORY-DAILY", "|FORD|2|2|100.00%|GRAND TOTAL|2|2|100.00%|"}, {"LCVMONTH-DAILY", "|FORD|2|2|100.00%|GRAND TOTAL|"},
            {"HCV1TERRITORY-DAILY", "|IVECO|1|1|100.00%|GRAND TOTAL|"}, {"HCV1MONTH-DAILY", "|IVECO|1|1|100.00%|GRAND TOTAL|"},
            {"HCV2TERRITORY-DAILY", "|MAN|4|4|100.00%|GRAND TOTAL|"}, {"HCV2MONTH-DAILY", "|MAN|4|4|100.00%|GRAND TOTAL|"},
            {"BUSESTERRITORY-DAILY", "|SETRA|1|1|100.00%|GRAND TOTAL|"}, {"BUSESMONTH-DAILY", "|SETRA|1|1|100.00%|GRAND TOTAL|"}}
        ' Ten files means five vehicle categories, each with a territory report and a month
        ' report.
        Assert.Equal(10, Directory.GetFiles(Folder, "*.pdf").Length)
        For Each Report In Expected
            Dim Text As String = PdfText(Path.Combine(Folder, Report.Key & " 2026-06-10.pdf"))
            ' Because PdfText puts "|" after every shown string, each expected value must appear
            ' as whole, consecutive cells in page order.
            Assert.Contains(Report.Value, Text)
            ' Every report must end with the same two footer strings.
            Assert.EndsWith("|NORTHWIND TRADE FEDERATION|ΟΙ ΠΙΝΑΚΕΣ ΒΑΣΙΖΟΝΤΑΙ ΣΕ ΕΝΔΕΙΚΤΙΚΑ ΣΤΟΙΧΕΙΑ ΤΟΥ ΥΜΕ ΚΑΙ ΔΙΑΝΕΜΟΝΤΑΙ ΜΟΝΟ ΓΙΑ ΕΣΩΤΕΡΙΚΗ ΧΡΗΣΗ.|", Text)
        Next
        ' The third table bound during the run must hold 2 in the THESSALY column of its first
        ' row.
        Assert.Equal(2, CInt(Bound(2).Rows(0)("THESSALY")))
        ' Each bound table ends with the grand-total row, and none keeps a TOTAL_NUM column.
        Assert.All(Bound, Sub(t) Assert.Equal("GRAND TOTAL", t.Rows(t.Rows.Count - 1)("BRAND")))
        Assert.All(Bound, Sub(t) Assert.False(t.Columns.Contains("TOTAL_NUM")))
    End Sub

    <Fact>
    Public Sub ExcelReportHasOneRowPerRegistrationDay()
        Reimport("rep_v2_xls.csv",
            "1$E$04512$T01$TOYOTA$YARIS$2550$1490$1565$5$01$120$EURO6$1$5$20260615$3",
            "1$F$04520$F01$FORD$TRANSIT$3300$1995$3000$3$02$190$EURO6$2$4$20260615$1",
            "7$B$04523$B01$SETRA$S515$6000$10700$18500$49$02$900$EURO6$2$2$20260616$2",
            "2$E$04512$T01$TOYOTA$YARIS$2550$1490$1565$5$01$120$EURO6$1$5$20260617$4",
            "2$F$04522$F03$MAN$TGX$3900$12400$9000$2$02$800$EURO6$2$2$20260617$1")
        ' The workbook sits in the end date's folder under a Greek name that contains the month
        ' and the end date; any copy from an earlier run is removed so that the file opened below
        ' comes from this click.
        Dim Workbook As String = Path.Combine(WorkingModule.SettingsObject.ExportPDFDirectory, "2026_06_17", "ΕΝΔΕΙΚΤΙΚΑ ΚΑΘΗΜΕΡΙΝΑ ΣΤΟΙΧΕΙΑ ΙΟΥΝΙΟΥ '26 (2026-06-17).xlsx")
        If File.Exists(Workbook) Then File.Delete(Workbook)
        Using Answers As New UserAnswers(), Form As ReportingForm = OpenReports(New Date(2026, 6, 15), New Date(2026, 6, 17))
            Form.XlsButton.PerformClick()
            Assert.Equal("Το αρχείο Excel δημιουργήθηκε επιτυχώς: " & Workbook, Form.StatusLabel.Text)
        End Using

        Using Package As New ExcelPackage(New FileInfo(Workbook))
            Dim Sheet As ExcelWorksheet = Package.Workbook.Worksheets("Sheet1")
            ' One header row plus one row for each of the three days, 15 to 17 June; the 16th
            ' appears even though it has only a bus.
            Assert.Equal(4, Sheet.Dimension.End.Row)
            Assert.Equal({"RegistrationDate", "PASSENGER CARS", "LCV (GVW<=3500)", "MCV (GVW 3501-8000)", "HCV (GVW>=8001)", "BUSES", "CARAVANS", "TOTAL"},
                         Enumerable.Range(1, 8).Select(Function(c) Sheet.Cells(1, c).Text))
            Assert.Equal({"2026-06-15", "2026-06-16", "2026-06-17"}, Enumerable.Range(2, 3).Select(Function(r) Sheet.Cells(r, 1).Text))
            ' 15 June: three passenger cars and one light commercial vehicle give a total of 4.
            Assert.Equal({"3", "1", "0", "0", "0", "0", "4"}, Enumerable.Range(2, 7).Select(Function(c) Sheet.Cells(2, c).Text))
            ' 17 June: the truck row has a gross vehicle weight of 9000, so it counts in the HCV
            ' (>=8001) column, giving 4 + 1 = 5.
            Assert.Equal({"4", "0", "0", "1", "0", "0", "5"}, Enumerable.Range(2, 7).Select(Function(c) Sheet.Cells(4, c).Text))
            ' The 16 June bus count is read as a number, so the cell must hold a numeric value and
            ' not only text that shows 2.
            Assert.Equal(2.0, Sheet.Cells(3, 6).GetValue(Of Double)())
        End Using
    End Sub

    <Fact>
    Public Sub ComparisonGivesTheDailyCarsByOwnerAndRegionAndTheLightTrucksAsTextAndWorkbook()
        Reimport("rep_v2_cmp.csv",
            "1$E$04512$T01$TOYOTA$YARIS$2550$1490$1565$5$01$120$EURO6$1$5$20260622$2",
            "2$E$04512$T01$TOYOTA$YARIS$2550$1490$1565$5$01$120$EURO6$2$5$20260622$1",
            "1$F$04520$F01$FORD$TRANSIT$3300$1995$3000$3$02$190$EURO6$2$4$20260622$1",
            "1$F$04522$F03$MAN$TGX$3900$12400$9000$2$02$800$EURO6$2$2$20260622$5",
            "1$E$04512$T01$TOYOTA$YARIS$2550$1490$1565$5$01$120$EURO6$1$5$20260623$3")
        ' Moving the start time back one second keeps the workbook written during this test from
        ' being missed through coarse file timestamps.
        Dim Started As Date = Date.Now.AddSeconds(-1)
        Dim Text As String
        ' The range ends on 24 June, which has no rows, so the comparison lists only the 22nd and
        ' the 23rd.
        Using Answers As New UserAnswers(), Form As ReportingForm = OpenReports(New Date(2026, 6, 22), New Date(2026, 6, 24))
            Form.CompareReport.PerformClick()
            Text = Form.ReportGraph.Text
            Form.ButtonOpenXLS.PerformClick()
        End Using

        ' The dates use the current culture's default format, matching the date text expected in
        ' the report.
        Dim Day1 As String = New Date(2026, 6, 22).ToString(), Day2 As String = New Date(2026, 6, 23).ToString()
        ' On 22 June, owner type 1 has 2 cars and owner type 2 has 1, giving 3 = 2 individual + 1
        ' company; on 23 June all 3 cars belong to owner type 1.
        Assert.Contains(String.Join(vbLf, "'ΣΥΓΚΡΙΣΗ ΗΜΕΡΗΣΙΩΝ ΕΠΙΒΑΤΙΚΑ", "'----------------------------", "RegistrationDate	TotalSum	IndividualCount	CompanyCount",
                                    Day1 & "	3	2	1", Day2 & "	3	3	0"), Text)
        ' By region on 22 June, region 1 has 2 cars and region 2 has 1; on 23 June region 1 has 3
        ' and region 2 has 0.
        Assert.Contains(String.Join(vbLf, "Registrationdate	Αττική	Θεσσαλονίκη", Day1 & "	2	1", Day2 & "	3	0"), Text)
        ' Only the light truck counts as light; the truck with a weight of 9000 is left out. The
        ' trailing empty string requires a line feed after the last row.
        Assert.Contains(String.Join(vbLf, "'ΣΥΓΚΡΙΣΗ ΗΜΕΡΗΣΙΩΝ ΕΛΑΦΡΑ ΦΟΡΤΗΓΑ (<=3500)", "'---------------------------------", "RegistrationDate	TotalSum", Day1 & "	1", ""), Text)
        ' Single fails if no workbook, or more than one, matching Report_*.xlsx has been written
        ' to the temp folder since Started.
        Dim Workbook As FileInfo = New DirectoryInfo(Path.GetTempPath()).GetFiles("Report_*.xlsx").Where(Function(f) f.LastWriteTime >= Started).Single()
        Using Package As New ExcelPackage(Workbook)
            Dim Sheet As ExcelWorksheet = Package.Workbook.Worksheets("Report")
            ' The first block has its title in row 1, its header in row 3 and its first data row
            ' in row 4; the region block starts at row 8 and the light-truck block at row 15.
            Assert.Equal({"ΣΥΓΚΡΙΣΗ ΗΜΕΡΗΣΙΩΝ ΕΠΙΒΑΤΙΚΑ", "RegistrationDate", Day1, "3"}, {Sheet.Cells(1, 1).Text, Sheet.Cells(3, 1).Text, Sheet.Cells(4, 1).Text, Sheet.Cells(4, 2).Text})
            Assert.Equal({"ΣΥΓΚΡΙΣΗ ΗΜΕΡΗΣΙΩΝ ΕΠΙΒΑΤΙΚΑ ΑΝΑ ΓΕΩΓΡΑΦΙΑ", "Αττική"}, {Sheet.Cells(8, 1).Text, Sheet.Cells(10, 2).Text})
            Assert.Equal({"ΣΥΓΚΡΙΣΗ ΗΜΕΡΗΣΙΩΝ ΕΛΑΦΡΑ ΦΟΡΤΗΓΑ (<=3500)", "1"}, {Sheet.Cells(15, 1).Text, Sheet.Cells(18, 2).Text})
        End Using
        ' The workbook lives in the shared temp folder, so it is removed to keep later runs'
        ' Single lookup unambiguous.
        Workbook.Delete()
    End Sub

    <Fact>
    Public Sub ReportFormShowsTheDuplicatedAllrevRows()
        ' @p4 fills both TYPE columns and @p6 fills both MODEL and RANGE, so twelve values cover
        ' fourteen columns.
        Const Insert As String = "INSERT INTO Allrev (ID, COUNTRY, FACTORY, CODE, [TYPE], [TYPE FOR REPORTING], MAKE, MODEL, [RANGE], CC, GVW, SEATS, DOORS, FUEL) " &
                                 "VALUES (@p0, @p1, @p2, @p3, @p4, @p4, @p5, @p6, @p6, @p7, @p8, @p9, @p10, @p11)"
        Try
            ' The two rows differ only in ID, so they are duplicates in every other column.
            For Each ID As Integer In {900001, 900002}
                Query(Insert, ID, "45", "12", "R99", "E", "REPDUP", "TWIN", 1000, 1300, 4, 5, "1")
            Next
            Using Answers As New UserAnswers(), Form As New ReportingForm
                Form.Show()
                Application.DoEvents()
                ' Both inserted rows must be in the grid after loading, in ID order.
                Assert.Equal({900001, 900002}, CType(Form.ReportingDGV.DataSource, DataTable).Select("MAKE = 'REPDUP'").Select(Function(r) CInt(r("ID"))))
                ' Exactly one prompt must be answered while the form loads.
                Assert.Equal(1, Answers.Answered)
            End Using
        Finally
            ' The inserted rows are deleted even when an assertion fails.
            Query("DELETE FROM Allrev WHERE ID IN (@p0, @p1)", 900001, 900002)
        End Try
    End Sub

    <Fact>
    Public Sub EachDateOfALoadedFileGetsItsState()
        Dim Today As Date = Date.Today, Tomorrow As Date = Date.Today.AddDays(1)
        ' OtherMonth is the first day of a month other than the current one in the same year;
        ' LastYear is the last day of the previous year.
        Dim OtherMonth As New Date(Today.Year, If(Today.Month = 1, 2, 1), 1), LastYear As New Date(Today.Year - 1, 12, 31)
        Dim FilePath As String = Path.Combine(Path.GetTempPath(), "rep_v2_states.csv")
        ' Six lines, with Today appearing three times, written in the Greek code page.
        File.WriteAllLines(FilePath, {Today, Today, Today, Tomorrow, OtherMonth, LastYear}.Select(
                           Function(d) $"1$E$04512$T01$TOYOTA$YARIS$2550$1490$1565$5$01$120$EURO6$1$5${d:yyyyMMdd}$1"), Greek)
        Using Form As New LoadNewDataForm
            Dim States = CType(CallPrivate(Form, "GetUniqueDatesOnFileAndProvideIfDataBeforeCurrentMonthOrYearShouldBeDeleted", WorkingModule.LoadNewVehiclesFromCSV(FilePath)), List(Of DateStateSummaryClass))
            Dim StateOf = Function(d As Date) States.Single(Function(s) s.Date = d).State
            ' The first summary belongs to Today, whose three lines open the file.
            Assert.Equal(3, States(0).RowCount)
            Assert.Equal(WorkingModule.DateState.CurrentMonth, StateOf(Today))
            ' When today is the last day of its month, tomorrow falls in another month and is
            ' expected as PreviousDate; otherwise it is FutureMoment.
            Assert.Equal(If(Tomorrow.Month = Today.Month, WorkingModule.DateState.FutureMoment, WorkingModule.DateState.PreviousDate), StateOf(Tomorrow))
            Assert.Equal(WorkingModule.DateState.PreviousDate, StateOf(OtherMonth))
            Assert.Equal(WorkingModule.DateState.PreviousYear, StateOf(LastYear))
        End Using
    End Sub

    <Fact>
    Public Sub ImportRemovesThePreviousYearRowsAndLoadsTheRest()
        ' A Tuesday and Wednesday of this year's June, and a day of last year.
        Dim Tuesday As Date = Enumerable.Range(1, 7).Select(Function(d) New Date(Date.Today.Year, 6, d)).First(Function(d) d.DayOfWeek = DayOfWeek.Tuesday)
        Dim RawFile As String = Path.Combine(Path.GetTempPath(), "rep_v2_0602.csv")
        ' Unlike the other tests' lines, this file has a header row and 19 fields, adding the
        ' new-or-used code and a flag saying whether the international registration date is the
        ' same as the registration date.
        File.WriteAllLines(RawFile, {
            "Region Code$Vehicle Category Code$Manufacturer Code$Type Approval Code$Make$Model$Wheelbase$Engine Capacity$Gross Vehicle Weight$Number of Seats$Fuel Code$CO2 Emissions$Environmental Directive$Owner Type Code$Number of Doors$Registration Date$Number of Registrations$New or Used Code$International Registration Date same as Registration Date",
            $"1$E$04512$T01$TOYOTA$YARIS$2550$1490$1565$5$01$120$EURO6$1$5${Tuesday:yyyyMMdd}$2$Κ$1",
            $"3$E$04512$T01$TOYOTA$YARIS$2550$1490$1565$5$01$120$EURO6$1$5${Tuesday:yyyyMMdd}$1$Κ$1",
            $"2$E$04513$T02$FIAT$PANDA$2300$1242$1400$4$01$115$EURO6$2$5${Tuesday.AddDays(1):yyyyMMdd}$1$Μ$1",
            $"4$E$04513$T02$FIAT$PANDA$2300$1242$1400$4$01$115$EURO6$2$5${Tuesday.AddYears(-1):yyyyMMdd}$1$Κ$1"}, Greek)
        Reimport("rep_v2_0602.csv")
        WorkingModule.IsAdmin = False
        ' The default form instance is used here, so it is closed explicitly once the log has been
        ' read.
        Dim Form As LoadNewDataForm = VehicleStats.My.MyProject.Forms.LoadNewDataForm
        Form.Show()
        Using Answers As New UserAnswers(RawFile)
            Form.LoadToolTipButton.PerformClick()
            ' Loading the file must raise exactly three prompts.
            Assert.Equal(3, Answers.Answered)
        End Using
        Dim Log As String = Form.Logging.Text
        Form.Close()

        ' The log reports that one record was deleted, and the only row dated last year is the
        ' fourth line of the file.
        Assert.Contains("Έχει γίνει διαγραφή σε 1 εγγραφή.", Log)
        Assert.Contains("Η διαδικασία ήταν επιτυχής", Log)
        ' The two Tuesday rows and the Wednesday row remain, ordered by date; the row from last
        ' year is not loaded.
        Assert.Equal({Tuesday, Tuesday, Tuesday.AddDays(1)},
                     Query("SELECT [Ημερομηνία Ταξινόμησης] FROM DailyTax WHERE ImportedFromFile = @p0 ORDER BY 1", "REP_V2_0602.CSV").Rows.Cast(Of DataRow)().Select(Function(r) CDate(r(0))))
    End Sub

    <Fact>
    Public Sub AdminChartShowsTheDailyAndMonthlyRegistrations()
        Reimport("rep_v2_chart.csv",
            "1$E$04512$T01$TOYOTA$YARIS$2550$1490$1565$5$01$120$EURO6$1$5$20260629$2",
            "2$E$04512$T01$TOYOTA$YARIS$2550$1490$1565$5$01$120$EURO6$1$5$20260629$1",
            "2$E$04512$T01$TOYOTA$YARIS$2550$1490$1565$5$01$120$EURO6$1$5$20260630$1")
        ' The chart is only checked in admin mode; the finally block restores non-admin mode for
        ' the tests that follow.
        WorkingModule.IsAdmin = True
        Try
            Using Form As New LoadNewDataForm
                Form.Show()
                Application.DoEvents()
                Dim Recent As DataTable = Query("SELECT COUNT(DISTINCT [Ημερομηνία Ταξινόμησης]) FROM DailyTax WHERE [Ημερομηνία Ταξινόμησης] >= @p0", Date.Now.AddDays(-90))
                Assert.True(Form.Chart1.Visible)
                ' The daily series has one point for each distinct registration date in the last
                ' 90 days across all of DailyTax.
                Assert.Equal(CInt(Recent.Rows(0)(0)), Form.Chart1.Series("Ημερήσιες Εγγραφές").Points.Count)

                ' Rebinding with this file's rows only gives known points; N is COUNT(*), the
                ' number of rows, not the sum of registrations.
                CallPrivate(Form, "BindCombinedCharts", Query("SELECT CAST([Ημερομηνία Ταξινόμησης] AS datetime) AS D, CAST(COUNT(*) AS int) AS N FROM DailyTax WHERE ImportedFromFile = @p0 GROUP BY [Ημερομηνία Ταξινόμησης] ORDER BY 1", "REP_V2_CHART.CSV"))
                Dim Daily = Form.Chart1.Series("Ημερήσιες Εγγραφές").Points, Monthly = Form.Chart1.Series("Μηνιαίες Εγγραφές").Points
                ' 29 June has two rows (with 2 and 1 registrations), so its point is 2; 30 June
                ' has one row, so its point is 1.
                Assert.Equal({"2026-06-29:2", "2026-06-30:1"}, Daily.Select(Function(p) p.AxisLabel & ":" & p.YValues(0)))
                ' The monthly point adds the daily points of June: 2 + 1 = 3.
                Assert.Equal({"2026-06:3"}, Monthly.Select(Function(p) p.AxisLabel & ":" & p.YValues(0)))
                Assert.Equal({"Daily", "Monthly"}, Form.Chart1.ChartAreas.Select(Function(a) a.Name))
            End Using
        Finally
            WorkingModule.IsAdmin = False
        End Try
    End Sub

    <Fact>
    Public Sub WeekendDatesAreMappedToTheWorkingDaysTheUserPicks()
        Using Form As New AlternationLoadingDatesForm
            Form.AlterDataGridView.Rows.Add(New Date(2026, 6, 6), "Weekend", Nothing)
            Form.AlterDataGridView.Rows.Add(New Date(2026, 6, 7), "Weekend", Nothing)
            Form.Show()
            Application.DoEvents()
            ' The picker starts on 5 June, one day before the first weekend row.
            Assert.Equal(New Date(2026, 6, 5), Form.NewDatePicker.Value.Date)
            ' OK stays disabled until every row has a working date.
            Assert.False(Form.OKButton.Enabled)
            ' The first click gives 6 June the picked 5 June; the second click, after the picker
            ' changes, gives 7 June the date 8 June.
            Form.SetDateButton.PerformClick()
            Form.NewDatePicker.Value = New Date(2026, 6, 8)
            Form.SetDateButton.PerformClick()
            Form.OKButton.PerformClick()

            Assert.True(Form.AllDatesAreBeenUpdated)
            ' Each weekend date must map to the working day set for it, in row order.
            Assert.Equal({"2026-06-06>2026-06-05", "2026-06-07>2026-06-08"}, Form.AlteredDatesFromUserSelection.Select(Function(p) $"{p.Key:yyyy-MM-dd}>{p.Value:yyyy-MM-dd}"))
        End Using
    End Sub

    ''' <summary>The text shown on a PDF's first page, "|" after each shown string, decoded through its font's ToUnicode map; the font must be the embedded DejaVuSans.</summary>
    Private Shared Function PdfText(pdfPath As String) As String
        Dim Reader As New PdfReader(pdfPath)
        ' Only the fonts of page 1 are read, matching the text taken from page 1's content stream.
        Dim Fonts As PdfDictionary = Reader.GetPageN(1).GetAsDict(PdfName.Resources).GetAsDict(PdfName.Font)
        Dim Glyphs As New Dictionary(Of Integer, Char)
        For Each Key As PdfName In Fonts.Keys
            ' The base font name must end in "+DejaVuSans", the form used for an embedded subset.
            Assert.EndsWith("+DejaVuSans", Fonts.GetAsDict(Key).Get(PdfName.Basefont).ToString())
            ' The ToUnicode CMap is read as ASCII text, since its entries are hex numbers in angle
            ' brackets.
            Dim CMap As String = Encoding.ASCII.GetString(PdfReader.GetStreamBytes(CType(Fonts.GetAsDict(Key).GetDirectObject(PdfName.Tounicode), PrStream)))
            ' Only three-part range entries of the form <first><last><unicode> are read into the
            ' glyph map.
            For Each Range As Match In Regex.Matches(CMap, "<(\w+)><(\w+)><(\w+)>")
                Dim First As Integer = Convert.ToInt32(Range.Groups(1).Value, 16)
                For Glyph As Integer = First To Convert.ToInt32(Range.Groups(2).Value, 16)
                    ' Codes in a range map to consecutive characters; for example,
                    ' <0003><0005><0041> maps 3 to "A", 4 to "B" and 5 to "C".
                    Glyphs(Glyph) = ChrW(Convert.ToInt32(Range.Groups(3).Value, 16) + Glyph - First)
                Next
            Next
        Next
        Dim Text As New StringBuilder("|")
        Dim Parser As New PdfContentParser(New PrTokeniser(Reader.GetPageContent(1)))
        Dim Operands As New List(Of PdfObject)
        ' Parse fills Operands with one operator's operands followed by the operator itself, and
        ' returns an empty list at the end of the stream.
        While Parser.Parse(Operands).Count > 0
            Dim Op As String = Operands.Last().ToString()
            If Op <> "Tj" AndAlso Op <> "TJ" Then Continue While
            ' Tj shows a single string; TJ shows an array that mixes strings with spacing numbers,
            ' which OfType drops.
            Dim Shown As IEnumerable(Of PdfObject) = If(Op = "Tj", {Operands(0)}, CType(Operands(0), PdfArray).ArrayList)
            For Each Bytes As Byte() In Shown.OfType(Of PdfString)().Select(Function(s) s.GetBytes())
                ' Each glyph is two bytes, high byte first; an odd trailing byte is ignored, and a
                ' code not in the map throws.
                For i As Integer = 0 To Bytes.Length - 2 Step 2
                    Text.Append(Glyphs(Bytes(i) * 256 + Bytes(i + 1)))
                Next
            Next
            ' A separator follows each show operator, so all the strings of one TJ array form a
            ' single cell.
            Text.Append("|")
        End While
        Return Text.ToString()
    End Function
End Class
