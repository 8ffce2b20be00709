''' <summary>
''' Drives MainForm and UtilitiesForm end to end against the test database to check how a day's
''' imported registrations are matched with AllRev vehicles. Each test first deletes what an earlier
''' run left under its file name and imports '$'-separated lines for one day. It then opens the form
''' and raises the calendar's date selection and the click handlers by reflection, as a user's
''' clicks would. Assertions read grid cells, status labels, and the DailyTax, Allrev and logging
''' rows afterwards. UserAnswers and timers answer or close the dialogs the forms open, so no person
''' is needed; the constructor resets the shared WorkingModule settings and logging objects for each
''' test instance.
''' </summary>
Public Class CorrelationTests
    Public Sub New()
        UseTestConfiguration()
        WorkingModule.SettingsObject = New SettingsClass
        WorkingModule.LoggingRepositoryObject = New LoggingRepositoryClass(ConnectionString)
    End Sub

    ''' <summary>
    ''' Finds the row by its OriginalMake cell; First throws when no row has that make and an empty
    ''' cell makes ToString fail, so each test imports every make it looks up.
    ''' </summary>
    Private Shared Function Row(Grid As DataGridView, Make As String) As DataGridViewRow
        Return Grid.Rows.Cast(Of DataGridViewRow)().First(Function(r) r.Cells("OriginalMake").Value.ToString() = Make)
    End Function

    <Fact>
    Public Sub PickedDayIsLoadedAndTheRulesReadTheWebTaoPages()
        Dim Day As New Date(2026, 3, 4)
        ' Stored file names are upper-cased, so the upper-cased name is deleted to let a rerun
        ' import the three lines afresh.
        Query("DELETE FROM DailyTax WHERE ImportedFromFile = @p0", "CORR_V2_0304.CSV")
        ' Fields follow the reformatted layout: region, category, manufacturer, type, make, model,
        ' wheelbase, cc, weight, seats, fuel code, CO2, directive, owner type, doors, registration
        ' date, registrations; the BMW has fuel 06 and 0 cc, while the Golf and the Toyota both
        ' have fuel 05.
        ImportReformattedLines("corr_v2_0304.csv",
            "1$E$04514$T03$BMW$IX1$2900$0$2100$5$06$0$EURO6$1$5$20260304$2",
            "1$E$06893$27C$VOLKSWAGEN$GOLF$2600$1395$1900$5$05$30$EURO6$2$5$20260304$1",
            "2$E$04515$T04$TOYOTA$C-HR$2640$1987$1870$5$05$110$EURO6$1$5$20260304$1")
        Using Form As New MainForm
            Form.Show()
            Application.DoEvents()
            ' OnDateSelected is protected, so it is invoked by reflection with a one-day range,
            ' loading that day as a click on the calendar would.
            CallPrivate(GetPrivateProperty(Form, "CalendarDailyTax"), "OnDateSelected", New DateRangeEventArgs(Day, Day))
            Application.DoEvents()

            Dim Bmw As DataGridViewRow = Row(Form.NewDataAVGView, "BMW")
            Assert.Equal("Ηλεκτρισμός", Bmw.Cells("WebFuelType").Value)
            Assert.Equal("iX1 xDrive30", CType(Bmw.Cells("SeekingInfosFromWebTao").Value, Tuple(Of String, String, String)).Item1)
            Dim Golf As DataGridViewRow = Row(Form.NewDataAVGView, "VOLKSWAGEN")
            ' The Golf came in with fuel code 05 and is expected with 07 and an AlteringFuelCode
            ' issue, while the Toyota below keeps 05 and is only marked as alterable.
            Assert.Equal("07", Golf.Cells("Κωδικός Καυσίμου").Value)
            Assert.Equal("AlteringFuelCode", Golf.Cells("GeneralIssues").Value.ToString())
            Dim Hybrid As DataGridViewRow = Row(Form.NewDataAVGView, "TOYOTA")
            Assert.Equal("05", Hybrid.Cells("Κωδικός Καυσίμου").Value)
            Assert.True(CBool(Hybrid.Cells("CanFuelBeAltered").Value))
            Assert.Equal("72", Hybrid.Cells("Kwatt").Value)
            Assert.True(Form.ToolStripUpdateAllRev.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub VehicleGoesIntoAllRevOnceAndItsRegistrationsAreLinked()
        Dim Day As New Date(2026, 3, 5)
        ' Both deletes run as one batch; removing the OPEL CORSA from Allrev lets the first insert
        ' below create a new vehicle.
        Query("DELETE FROM DailyTax WHERE ImportedFromFile = @p0; DELETE FROM Allrev WHERE MAKE = @p1 AND MODEL = @p2", "ALLREV_V2_0305.CSV", "OPEL", "CORSA")
        Dim FileName As String = ImportReformattedLines("allrev_v2_0305.csv",
            "1$E$04520$A11$OPEL$CORSA$2500$1199$1600$5$01$110$EURO6$1$5$20260305$2",
            "3$E$04520$A11$OPEL$CORSA$2500$1199$1600$5$01$110$EURO6$2$5$20260305$1")
        Using Form As New MainForm
            Dim Vehicle As New VehicleInfoFromTaxToAllRevClass With {
                .Country = "45", .Factory = "20", .Code = "A11", .TypeVal = "E", .TypeForReporting = "E", .Make = "OPEL", .Model = "CORSA",
                .Range = "CORSA", .CC = 1199, .GVW = 1600, .Seats = 5, .Doors = "5", .Fuel = "1", .V4x4 = Form.GetMonthYearCodeFor4x4(Day), .NewUSED = "Κ"}
            ' InsertVehicleRecord returns the Allrev ID; the second call with the same vehicle
            ' must return that ID rather than add a row.
            Dim NewID As Integer = Form.InsertVehicleRecord(ConnectionString, Vehicle)
            Assert.True(NewID > 0)
            Assert.Equal(NewID, Form.InsertVehicleRecord(ConnectionString, Vehicle))
            ' Expects 2: both imported lines of this file are linked to the new ID.
            Assert.Equal(2, Form.UpdateSpecificDailyTaxIDFromAllRevSP(ConnectionString, Vehicle, NewID, Vehicle.UserUpdatedDataFromUpdatedFromAllRevCode()))
            ' A blank field is sent as NULL and still finds the row it made.
            Vehicle.Doors = ""
            Assert.Equal(Form.InsertVehicleRecord(ConnectionString, Vehicle), Form.InsertVehicleRecord(ConnectionString, Vehicle))
        End Using
        Dim Err As String = String.Empty
        ' The procedure lists the day's available vehicles; the DataTable Select narrows them to
        ' this file's rows.
        Dim Linked = WorkingModule.ExecuteSPToDataTable(Err, "GetAnyAvaliableNewVehicleFromAllRevsSP", "DateImportedFromMinistry", Day).Select("ImportedFromFile = '" & FileName & "'")
        Assert.All(Linked, Sub(r) Assert.Equal(1, CInt(r("NoCorrelationIsNeeded"))))
        ' The [4X4] column holds what GetMonthYearCodeFor4x4 gave for Day, its month and two-digit
        ' year.
        Assert.Equal("MAR26", Query("SELECT [4X4] FROM Allrev WHERE ID = @p0", Linked(0)("ID")).Rows(0)(0))
    End Sub

    <Fact>
    Public Sub TickedRowGoesIntoAllRevFromTheToolbarWithItsReportOfChanges()
        Dim Day As New Date(2026, 3, 10)
        Query("DELETE FROM DailyTax WHERE ImportedFromFile = @p0; DELETE FROM Allrev WHERE MAKE = @p1 AND MODEL = @p2", "TOOLBAR_V2_0310.CSV", "SEAT", "IBIZA")
        Dim FileName As String = ImportReformattedLines("toolbar_v2_0310.csv", "4$E$04531$T77$SEAT$IBIZA$2560$999$1500$5$01$110$EURO6$2$5$20260310$1")
        ' UserAnswers answers the dialogs the transfer opens with its default, and is disposed
        ' with the form when the block ends.
        Using Answers As New UserAnswers(), Form As New MainForm
            Form.Show()
            Application.DoEvents()
            CallPrivate(GetPrivateProperty(Form, "CalendarDailyTax"), "OnDateSelected", New DateRangeEventArgs(Day, Day))
            Row(Form.NewDataAVGView, "SEAT").Cells("Selected").Value = True
            CallPrivate(Form, "ToolStripUpdateAllRev_Click", Form, EventArgs.Empty)
            ' Exactly two dialogs are expected on the way to the report.
            Assert.Equal(2, Answers.Answered)
            Assert.StartsWith("Επιτυχία εξαγωγής Report", Form.StatusSQLLabel.Text)
        End Using
        ' The join goes through IDFromAllRev, so a row comes back only if the transfer linked the
        ' registration to its new Allrev vehicle.
        Dim Linked As DataTable = Query("SELECT a.MAKE, a.MODEL, a.[4X4] FROM DailyTax d JOIN Allrev a ON a.ID = d.IDFromAllRev WHERE d.ImportedFromFile = @p0", FileName)
        Assert.Equal("SEAT IBIZA MAR26", String.Join(" ", Linked.Rows(0).ItemArray))
    End Sub

    ''' <summary>Clicks on the grid as the toolkit delivers them: a row header opens its rule's prompt, each tick counts at once, Refresh keeps a motorcycle settled, and Cancel at the transfer leaves AllRev and the report alone.</summary>
    <Fact>
    Public Sub GridClicksReachTheRowHeaderAndTheTicksAndCancelStopsTheTransfer()
        Dim Day As New Date(2026, 3, 11)
        Query("DELETE FROM DailyTax WHERE ImportedFromFile = @p0", "CLICK_V2_0311.CSV")
        Dim FileName As String = ImportReformattedLines("click_v2_0311.csv",
            "4$E$04533$T80$CUPRA$BORN$2770$1498$2200$5$01$120$EURO6$2$5$20260311$1",
            "4$E$04533$T81$CUPRA$FORMENTOR$2680$1498$1900$5$01$140$EURO6$2$5$20260311$1",
            "4$K$04534$T82$HONDA$CBR$1400$650$400$2$01$90$EURO5$2$0$20260311$1")
        ' With Cancel set, every prompt is declined.
        Using Answers As New UserAnswers() With {.Cancel = True}, Form As New MainForm
            Form.Show()
            Application.DoEvents()
            CallPrivate(GetPrivateProperty(Form, "CalendarDailyTax"), "OnDateSelected", New DateRangeEventArgs(Day, Day))
            Application.DoEvents()
            Dim Grid As DataGridView = Form.NewDataAVGView
            ' The HONDA line has category K and 0 doors; its checks below need rows that need no
            ' correlation to be shown.
            CType(GetPrivateField(Form, "ViewRecordsNeededForCorrelationsCHK"), CheckBox).Checked = False ' all rows shown
            Assert.Equal(1, CInt(CType(Row(Grid, "HONDA").DataBoundItem, DataRowView)("NoCorrelationIsNeeded")))
            CallPrivate(Form, "ToolStripRefresh_Click", Form, EventArgs.Empty)
            ' Refresh reloads the day, and the flag must survive the reload.
            Assert.Equal(1, CInt(CType(Row(Grid, "HONDA").DataBoundItem, DataRowView)("NoCorrelationIsNeeded")))

            ' Column index -1 is the row header.
            ClickCell(Grid, -1, Row(Grid, "CUPRA").Index)
            Assert.Equal(1, Answers.Answered) ' not every field is accepted yet: the offer to see which is declined
            For Each Cupra As DataGridViewRow In Grid.Rows.Cast(Of DataGridViewRow)().Where(Function(r) r.Cells("OriginalMake").Value.ToString() = "CUPRA").ToList()
                ClickCell(Grid, Grid.Columns("Selected").Index, Cupra.Index)
            Next
            Assert.Contains("επιλεγεί 2 εγγραφές", Form.StatusLabel.Text)
            ' Reads the Current version of the bound DataRows, so the ticks must already be
            ' committed to the table, not just held in the cells.
            Assert.Equal(2, Grid.Rows.Cast(Of DataGridViewRow)().Count(Function(r) CBool(CType(r.DataBoundItem, DataRowView).Row("Selected", DataRowVersion.Current)))) ' committed to the table

            CallPrivate(Form, "ToolStripUpdateAllRev_Click", Form, EventArgs.Empty)
            ' The second answer, the cancel, is given at the transfer prompt.
            Assert.Equal(2, Answers.Answered)
            Assert.DoesNotContain("Report", Form.StatusSQLLabel.Text)
        End Using
        Assert.Empty(Query("SELECT * FROM DailyTax WHERE ImportedFromFile = @p0 AND IDFromAllRev IS NOT NULL", FileName).Rows)
        Assert.Contains("προσθήκη 2 εγγραφών", CStr(Query("SELECT TOP 1 LoggingText FROM LoggingCommandsAndActions WHERE LoggingReferenceCode = @p0 ORDER BY ID DESC",
                                                          "UpdatingAllRevDataFromTaxData").Rows(0)(0)))
    End Sub

    ''' <summary>The rules form opened from the utilities screen closes with its Exit and gives its owner back.</summary>
    <Fact>
    Public Sub RulesFormExitGivesItsOwnerBack()
        ' Closer polls every 200 ms; the null-conditional call does nothing until a
        ' CreateRulesForm is open.
        Using Form As New UtilitiesForm, Closer As New Timer With {.Interval = 200}
            AddHandler Closer.Tick, Sub() Application.OpenForms.OfType(Of CreateRulesForm)().FirstOrDefault()?.ExitToolTipButton.PerformClick()
            Form.Show()
            Closer.Start()
            ' The asserts after this call need the rules form gone once it returns, which Closer's
            ' tick brings about while the click waits.
            CallPrivate(Form, "ButtonCreateRules_Click", Form.ButtonCreateRules, EventArgs.Empty)
            Closer.Stop()
            Assert.Empty(Application.OpenForms.OfType(Of CreateRulesForm)())
            Assert.True(Form.Enabled)
        End Using
    End Sub
End Class
