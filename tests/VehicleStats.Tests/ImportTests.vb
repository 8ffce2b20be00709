Imports System.Text

Public Class ImportTests
    Private Shared ReadOnly Greek As Encoding = Encoding.GetEncoding(1253)

    Public Sub New()
        UseTestConfiguration()
    End Sub

    <Fact>
    Public Sub ReformattedMinistryFileLoadsItsVehiclesAndSkipsTheRest()
        Dim FilePath As String = Path.Combine(Path.GetTempPath(), "REF_reg_v2_test.csv")
        File.WriteAllLines(FilePath, {
            "AREA$VCODE$FACTORY$TYPE$MAKE$MODEL$WB$CC$GVW$SEATS$FUEL$CO2$V9$COMPANY$DOORS$REGDATE$COUNT",
            "01$PC$04512$T01$TOYOTA$YARIS$2550$1490$1565$5$01$120$EURO6$1$5$20260714$3",
            "02$PC$04513$27C$ΦΙΑΤ$PANDA$2300$1242$1.400$4$01$115$EURO6$2$5$20260715$x",
            "03$PC$04514$T03$BMW$X1$2300$1242$1400$4$01$115$EURO6$2$5$14/07/2026$1",
            "04$PC$04514$T03$BMW$X1"}, Greek)

        Dim Loaded As DataTable = WorkingModule.LoadNewVehiclesFromCSV(FilePath)

        Assert.Equal(2, Loaded.Rows.Count)
        Dim Fiat As DataRow = Loaded.Rows(1)
        Assert.Equal("ΦΙΑΤ", Fiat("Make"))
        Assert.Equal("PANDA", Fiat("Range"))
        Assert.Equal(0, Fiat("Μεικτό Βάρος"))
        Assert.Equal(0, Fiat("Πλήθος Ταξινομήσεων"))
        Assert.Equal(New Date(2026, 7, 15), Fiat("Ημερομηνία Ταξινόμησης"))
        Assert.Equal("REF_REG_V2_TEST.CSV", Fiat("ImportedFromFile"))
        Assert.Equal(1565, Loaded.Rows(0)("Μεικτό Βάρος"))
        Assert.Contains("1.400", WorkingModule.ErrorModuleLog)
    End Sub

    <Fact>
    Public Sub MinistryFileIsReformattedLoadedCodedAndDeleted()
        Dim RawFile As String = Path.Combine(Path.GetTempPath(), "import_v2_0301.csv")
        File.WriteAllLines(RawFile, {
            "Region Code$Vehicle Category Code$Manufacturer Code$Type Approval Code$Make$Model$Wheelbase$Engine Capacity$Gross Vehicle Weight$Number of Seats$Fuel Code$CO2 Emissions$Environmental Directive$Owner Type Code$Number of Doors$Registration Date$Number of Registrations$New or Used Code$International Registration Date same as Registration Date",
            "1$X$04512$T01$ΤΟΥΟΤΑ$YARIS$2550$1490$1565$5$01$120$EURO6$1$5$20260302$3$Κ$1",
            "2$E$04513$T02$FIAT$PANDA$2300$1242$1400$4$01$115$EURO6$2$5$20260302$1$Μ$1",
            "3$E$04513$T02$FIAT$PANDA$2300$1242$1400$4$01$115$EURO6$2$5$20260302$1$Κ$0",
            "4$E$04513$T02$FIAT$PANDA$2300$1242$1400$4$01$115$EURO6$2$5$20260302$1$X$1"}, Greek)

        Dim Reformat As New ReformatInputFilesClass
        Assert.True(Reformat.ConvertFile(RawFile))
        Dim Vehicles As DataTable = WorkingModule.LoadNewVehiclesFromCSV(Reformat.ReformattedFile)
        Assert.Equal(2, Vehicles.Rows.Count)
        Assert.True(WorkingModule.SqlBulkCopyDataToSQL("[DailyTax]", Vehicles))

        Dim FileName As String = Path.GetFileName(Reformat.ReformattedFile).ToUpper
        Dim Err As String = String.Empty
        Dim Coded As DataTable = WorkingModule.ExecuteSPToDataTable(Err, "UpdateDailyTaxCarCodeFromCarCodesSP", "ImportedFromFile", FileName,
                                                                    "UpdatedFromAllRevCode", New VehicleInfoFromTaxToAllRevClass().UpdatingDailyTaxKvdikosOximatosFromCarCode())
        Assert.Equal(1, CInt(Coded.Rows(0)("RowsUpdated")))
        Dim Stored As DataTable = Query("SELECT Make, [Κωδικός Οχήματος], [OriginalΚωδικόςΟχήματος] FROM DailyTax WHERE ImportedFromFile = @p0 ORDER BY Make DESC", FileName)
        Assert.Equal("ΤΟΥΟΤΑ", Stored.Rows(0)("Make"))
        Assert.Equal("E", Stored.Rows(0)("Κωδικός Οχήματος"))
        Assert.Equal("X", Stored.Rows(0)("OriginalΚωδικόςΟχήματος"))

        Dim Deleted As DataTable = WorkingModule.ExecuteSPToDataTable(Err, "DeleteDailyTaxByFileSP", "ImportedFromFile", FileName)
        Assert.Equal(2, CInt(Deleted.Rows(0)("RecordsAffected")))
    End Sub
End Class
