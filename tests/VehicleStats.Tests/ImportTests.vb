Imports System.Text

Public Class ImportTests
    Private Shared ReadOnly Greek As Encoding = Encoding.GetEncoding(1253)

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
End Class
