Imports System.Text

''' <summary>
''' Each test writes its own '$'-separated files in the temp folder and checks what the load, the
''' reformatting and the import screen keep.
''' </summary>
Public Class ImportTests
    ''' <summary>
    ''' Code page 1253 is the Windows Greek code page; the files are written in it so Greek makes
    ''' and codes survive the round trip.
    ''' </summary>
    Private Shared ReadOnly Greek As Encoding = Encoding.GetEncoding(1253)

    ''' <summary>
    ''' The raw file's 19 columns; reformatted lines keep only the first 17, through the number of
    ''' registrations.
    ''' </summary>
    Private Const Header As String = "Region Code$Vehicle Category Code$Manufacturer Code$Type Approval Code$Make$Model$Wheelbase$Engine Capacity$Gross Vehicle Weight$Number of Seats$Fuel Code$CO2 Emissions$Environmental Directive$Owner Type Code$Number of Doors$Registration Date$Number of Registrations$New or Used Code$International Registration Date same as Registration Date"

    Public Sub New()
        UseTestConfiguration()
        WorkingModule.LoggingRepositoryObject = New LoggingRepositoryClass(ConnectionString)
    End Sub

    <Fact>
    Public Sub ReformattedMinistryFileLoadsItsVehiclesAndSkipsTheRest()
        Dim FilePath As String = Path.Combine(Path.GetTempPath(), "REF_reg_v2_test.csv")
        ' After the header: one valid vehicle, one with the weight "1.400" and the count "x", one
        ' whose date uses slashes, one with a stray quote, and one cut after the model.
        File.WriteAllLines(FilePath, {
            "AREA$VCODE$FACTORY$TYPE$MAKE$MODEL$WB$CC$GVW$SEATS$FUEL$CO2$V9$COMPANY$DOORS$REGDATE$COUNT",
            "01$PC$04512$T01$TOYOTA$YARIS$2550$1490$1565$5$01$120$EURO6$1$5$20260714$3",
            "02$PC$04513$27C$ΦΙΑΤ$PANDA$2300$1242$1.400$4$01$115$EURO6$2$5$20260715$x",
            "03$PC$04514$T03$BMW$X1$2300$1242$1400$4$01$115$EURO6$2$5$14/07/2026$1",
            "05$PC$04514$T03$""BMW$X1$2300$1242$1400$4$01$115$EURO6$2$5$20260714$1",
            "04$PC$04514$T03$BMW$X1"}, Greek)

        Dim Loaded As DataTable = WorkingModule.LoadNewVehiclesFromCSV(FilePath)

        ' Only the valid vehicle and the one with bad numbers load; the other three lines are
        ' skipped.
        Assert.Equal(2, Loaded.Rows.Count)
        Dim Fiat As DataRow = Loaded.Rows(1)
        Assert.Equal("ΦΙΑΤ", Fiat("Make"))
        ' Range is filled from the model.
        Assert.Equal("PANDA", Fiat("Range"))
        ' Unparsable numbers become 0 and the row is kept, with the bad weight written to
        ' ErrorModuleLog.
        Assert.Equal(0, Fiat("Μεικτό Βάρος"))
        Assert.Equal(0, Fiat("Πλήθος Ταξινομήσεων"))
        Assert.Equal(New Date(2026, 7, 15), Fiat("Ημερομηνία Ταξινόμησης"))
        ' ImportedFromFile holds the file name upper-cased.
        Assert.Equal("REF_REG_V2_TEST.CSV", Fiat("ImportedFromFile"))
        Assert.Equal(1565, Loaded.Rows(0)("Μεικτό Βάρος"))
        Assert.Contains("1.400", WorkingModule.ErrorModuleLog)
    End Sub

    <Fact>
    Public Sub MinistryFileIsReformattedLoadedCodedAndDeleted()
        ' Model stands before Make in this file: each value goes under its own column all the same.
        Dim RawFile As String = Path.Combine(Path.GetTempPath(), "import_v2_0301.csv")
        Query("DELETE FROM DailyTax WHERE ImportedFromFile = @p0", "IMPORT_V2_0301.CSV") ' left by an interrupted run
        File.WriteAllLines(RawFile, {
            Header.Replace("Make$Model", "Model$Make"),
            "1$X$04512$T01$YARIS$ΤΟΥΟΤΑ$2550$1490$1565$5$01$120$EURO6$1$5$20260302$3$Κ$1",
            "2$E$04513$T02$PANDA$FIAT$2300$1242$1400$4$01$115$EURO6$2$5$20260302$1$Μ$1",
            "3$E$04513$T02$PANDA$FIAT$2300$1242$1400$4$01$115$EURO6$2$5$20260302$1$Κ$0",
            "4$E$04513$T02$PANDA$FIAT$2300$1242$1400$4$01$115$EURO6$2$5$20260302$1$X$1"}, Greek)

        Dim Reformat As New ReformatInputFilesClass
        ' ConvertFile writes a reformatted copy, named by ReformattedFile, and that copy is what
        ' gets loaded.
        Assert.True(Reformat.ConvertFile(RawFile))
        Dim Vehicles As DataTable = WorkingModule.LoadNewVehiclesFromCSV(Reformat.ReformattedFile)
        ' Of the four data lines, only two reach the table.
        Assert.Equal(2, Vehicles.Rows.Count)
        Assert.True(WorkingModule.SqlBulkCopyDataToSQL("[DailyTax]", Vehicles))

        Dim FileName As String = Path.GetFileName(Reformat.ReformattedFile).ToUpper
        Dim Err As String = String.Empty
        ' The coding procedure is limited to this file and stamped with the code
        ' UpdatingDailyTaxKvdikosOximatosFromCarCode returns.
        Dim Coded As DataTable = WorkingModule.ExecuteSPToDataTable(Err, "UpdateDailyTaxCarCodeFromCarCodesSP", "ImportedFromFile", FileName,
                                                                    "UpdatedFromAllRevCode", New VehicleInfoFromTaxToAllRevClass().UpdatingDailyTaxKvdikosOximatosFromCarCode())
        ' Only one row is recoded: the Toyota, imported with category X, shows E and keeps X as
        ' its original.
        Assert.Equal(1, CInt(Coded.Rows(0)("RowsUpdated")))
        ' ORDER BY Make DESC puts the Greek-letter make before FIAT.
        Dim Stored As DataTable = Query("SELECT Make, [Κωδικός Οχήματος], [OriginalΚωδικόςΟχήματος], Model FROM DailyTax WHERE ImportedFromFile = @p0 ORDER BY Make DESC", FileName)
        Assert.Equal("ΤΟΥΟΤΑ", Stored.Rows(0)("Make"))
        Assert.Equal("YARIS", Stored.Rows(0)("Model"))
        Assert.Equal("E", Stored.Rows(0)("Κωδικός Οχήματος"))
        Assert.Equal("X", Stored.Rows(0)("OriginalΚωδικόςΟχήματος"))

        Dim Deleted As DataTable = WorkingModule.ExecuteSPToDataTable(Err, "DeleteDailyTaxByFileSP", "ImportedFromFile", FileName)
        ' Deleting by file removes both stored rows, which also leaves the table clear for the
        ' next run.
        Assert.Equal(2, CInt(Deleted.Rows(0)("RecordsAffected")))
    End Sub

    ''' <summary>An admin's imports from the screen: a name without "v2" is refused (though its folder has it), a .txt file loaded again replaces its rows, and the date's rows of all files are counted.</summary>
    <Fact>
    Public Sub ImportScreenRefusesANameWithoutV2AndLoadsATextFileOnce()
        Dim Tuesday As Date = Enumerable.Range(1, 7).Select(Function(d) New Date(Date.Today.Year, 9, d)).First(Function(d) d.DayOfWeek = DayOfWeek.Tuesday)
        ' The folder's name contains "v2", so only the file name can cause the refusal.
        Dim Folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "imp_v2")).FullName
        Dim Lines As String() = {Header,
            $"1$E$04512$T01$FORD$PUMA$2550$999$1565$5$01$120$EURO6$1$5${Tuesday:yyyyMMdd}$2$Κ$1",
            $"2$E$04512$T01$FORD$PUMA$2550$999$1565$5$01$120$EURO6$1$5${Tuesday:yyyyMMdd}$1$Κ$1",
            $"3$E$04512$T01$FORD$PUMA$2550$999$1565$5$01$120$EURO6$2$5${Tuesday:yyyyMMdd}$1$Μ$1",
            $"4$E$04512$T01$FORD$PUMA$2550$999$1565$5$01$120$EURO6$2$5${Tuesday:yyyyMMdd}$1$X$1"}
        File.WriteAllLines(Path.Combine(Folder, "imp_0901.txt"), Lines, Greek)
        File.WriteAllLines(Path.Combine(Folder, "imp_v2_0901.txt"), Lines, Greek)
        ' Clears earlier runs of this file and of the other file of the same date.
        Query("DELETE FROM DailyTax WHERE ImportedFromFile IN (@p0, @p1)", "IMP_V2_0901.CSV", "IMP_V2_OTHER.CSV")
        ' Twenty rows of another file on that date; they also make the backup taken before a deletion big enough to be trusted (2 KB).
        ImportReformattedLines("imp_v2_other.csv", Enumerable.Repeat($"1$E$04512$T01$FORD$PUMA$2550$999$1565$5$01$120$EURO6$1$5${Tuesday:yyyyMMdd}$1", 20).ToArray())
        ' One second back, so log entries stamped in the second the test starts still pass the
        ' LoggingDate filter.
        Dim Started As Date = Date.Now.AddSeconds(-1)
        WorkingModule.IsAdmin = True
        ' The project's default form instance is used and closed in Finally.
        Dim Form As LoadNewDataForm = VehicleStats.My.MyProject.Forms.LoadNewDataForm
        Form.Show()
        ' IsAdmin and UserAppDataPath are module-wide, so Finally restores them even when an
        ' assert fails.
        Try
            ' Paths are handed out in order: the name without v2 for the first click, then the v2
            ' file for the second and third.
            Using Answers As New UserAnswers(Path.Combine(Folder, "imp_0901.txt"), Path.Combine(Folder, "imp_v2_0901.txt"), Path.Combine(Folder, "imp_v2_0901.txt"))
                Form.LoadToolTipButton.PerformClick()
                ' The first dialog shows the folder picker's start folder, the second the refusal.
                Assert.Equal({"/tmp/VehicleStats/Downloads", "Μη έγκυρη επιλογή"}, Answers.Seen.Take(2))
                Form.LoadToolTipButton.PerformClick()
                Form.LoadToolTipButton.PerformClick()
            End Using
            ' The file holds 4 lines after its header; 3 of them end up stored, as checked below.
            Assert.Contains("Το αρχείο περιέχει : 4" & Environment.NewLine, Form.Logging.Text)
            ' No backup folder can be made and the user cancels the choice of one: the old rows stay, and the file is not loaded again.
            WorkingModule.UserAppDataPath = "/dev/null"
            Using Answers As New UserAnswers(Path.Combine(Folder, "imp_v2_0901.txt"))
                Form.LoadToolTipButton.PerformClick()
                Assert.Contains("Browse For Folder", Answers.Seen)
            End Using
        Finally
            WorkingModule.UserAppDataPath = Nothing
            WorkingModule.IsAdmin = False
            Form.Close()
        End Try
        ' Three rows: loading the file again replaced its rows rather than adding to them, and the
        ' cancelled choice of a backup folder kept them.
        Assert.Equal(3, Query("SELECT * FROM DailyTax WHERE ImportedFromFile = @p0", "IMP_V2_0901.CSV").Rows.Count)
        Dim Logged As String() = Query("SELECT LoggingText FROM LoggingCommandsAndActions WHERE LoggingReferenceCode = @p0 AND LoggingDate >= @p1", "LoadingNewMinistryData", Started).
            Rows.Cast(Of DataRow)().Select(Function(r) CStr(r(0))).ToArray()
        ' 23 is the 20 rows of the other file plus these 3, all on the same date.
        Assert.Contains(Logged, Function(t) t.Contains("αντιστοιχούν (23)"))
        Assert.Contains(Logged, Function(t) t.Contains("έχει ήδη φορτωθεί"))
    End Sub
End Class
