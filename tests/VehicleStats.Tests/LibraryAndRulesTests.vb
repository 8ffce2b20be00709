Imports System.Data.SqlClient
Imports System.Drawing

''' <summary>Allrev library, segmentation, manual correction and ministry-file listing (registrations of May 2026).</summary>
Public Class LibraryAndRulesTests
    ''' <summary>
    ''' xUnit makes a new instance for each test, so the shared WorkingModule objects are set again
    ''' every time.
    ''' </summary>
    Public Sub New()
        UseTestConfiguration()
        WorkingModule.SettingsObject = New SettingsClass
        WorkingModule.LoggingRepositoryObject = New LoggingRepositoryClass(ConnectionString)
    End Sub

    ''' <summary>Removes what an earlier run left (the file's registrations, the Allrev vehicles of the factory), so reruns on a shared database start alike.</summary>
    Friend Shared Sub Forget(FileName As String, Optional Factory As String = Nothing)
        ' Stored names are upper-cased, so the given name is upper-cased before deleting.
        Query("DELETE FROM DailyTax WHERE ImportedFromFile = @p0", FileName.ToUpper)
        ' Without a factory only DailyTax rows go; the tests pass factories matching their lines'
        ' manufacturer codes, e.g. 91 for 04591 with country 45.
        If Factory IsNot Nothing Then Query("DELETE FROM Allrev WHERE COUNTRY = '45' AND FACTORY = @p0", Factory)
    End Sub

    ''' <summary>Sends one vehicle of the day to Allrev the way MainForm's update does; returns its Allrev ID.</summary>
    Private Shared Function SendToAllRev(Day As Date, Factory As String, Code As String, Make As String, Model As String, Range As String, CC As Integer) As Integer
        ' The MainForm is made only for its insert and link methods and is never shown.
        Using Form As New MainForm
            Dim Vehicle As New VehicleInfoFromTaxToAllRevClass With {
                .Country = "45", .Factory = Factory, .Code = Code, .TypeVal = "E", .TypeForReporting = "E", .Make = Make, .Model = Model,
                .Range = Range, .CC = CC, .GVW = 1600, .Seats = 5, .Doors = "5", .Fuel = "1", .V4x4 = Form.GetMonthYearCodeFor4x4(Day), .NewUSED = "Κ"}
            Dim NewID As Integer = Form.InsertVehicleRecord(ConnectionString, Vehicle)
            Assert.True(NewID > 0)
            ' Links the day's matching DailyTax rows to NewID; the count it returns is not checked
            ' here.
            Form.UpdateSpecificDailyTaxIDFromAllRevSP(ConnectionString, Vehicle, NewID, Vehicle.UserUpdatedDataFromUpdatedFromAllRevCode())
            Return NewID
        End Using
    End Function

    <Fact>
    Public Sub EditOfAnAllRevRowReachesItsRegistrationsAndTheMonthViewShowsTheOriginals()
        Forget("lib_0504.csv", "91")
        ' L26 comes in as two lines with 2 and 1 registrations; L25 is one line, for the vehicle
        ' whose make is typed back unchanged.
        ImportReformattedLines("lib_0504.csv",
            "1$E$04591$L26$LIBMAKE$LIBMODEL$2500$1111$1600$5$01$110$EURO6$1$5$20260504$2",
            "2$E$04591$L26$LIBMAKE$LIBMODEL$2500$1111$1600$5$01$110$EURO6$2$5$20260504$1",
            "3$E$04591$L25$LIBSAME$LIBSAME$2500$1110$1600$5$01$110$EURO6$1$5$20260504$1")
        Dim ID As Integer = SendToAllRev(New Date(2026, 5, 4), "91", "L26", "LIBMAKE", "LIBMODEL", "LIBMODEL", 1111)
        Dim Unchanged As Integer = SendToAllRev(New Date(2026, 5, 4), "91", "L25", "LIBSAME", "LIBSAME", "LIBSAME", 1110)
        WorkingModule.IsAdmin = True
        Using Form As New LibraryForm
            Form.Show()
            Application.DoEvents()
            ' Filtering loads the Allrev rows into the grid; the first ButtonLock_Click allows
            ' editing and the second, below, saves the edits.
            CallPrivate(Form, "ApplyFiltering_Click", Nothing, EventArgs.Empty)
            CallPrivate(Form, "ButtonLock_Click", Nothing, EventArgs.Empty)
            Dim Edited As DataRow = CType(Form.MainDataGridView.DataSource, DataTable).Select("ID = " & ID).Single()
            Edited("MAKE") = "LIBMAKE2"
            Edited("RANGE") = "LIBRANGE"
            ' LIBSAME is written back with the value it already had.
            CType(Form.MainDataGridView.DataSource, DataTable).Select("ID = " & Unchanged).Single()("MAKE") = "LIBSAME"
            CallPrivate(Form, "ButtonLock_Click", Nothing, EventArgs.Empty)

            ' Index 4 is the fifth month in the list, with the year set to match the imported
            ' registrations.
            CType(GetPrivateField(Form, "cboMonth"), ComboBox).SelectedIndex = 4
            CType(GetPrivateField(Form, "nudYear"), NumericUpDown).Value = 2026
            CallPrivate(Form, "MonthPickOk", Nothing, EventArgs.Empty)
            Dim Month As DataGridViewRow = Form.MainDataGridView.Rows.Cast(Of DataGridViewRow)().Single(Function(r) CInt(r.Cells("ID").Value) = ID)
            ' The month view shows each current value beside its original; 3 registrations are the
            ' 2 + 1 of the two L26 lines.
            Assert.Equal(New Object() {"LIBMAKE2", "LIBMAKE", "LIBMODEL", "LIBMODEL", "LIBRANGE", "LIBMODEL", 3},
                         {"MAKE", "OriginalMake", "MODEL", "OriginalMODEL", "RANGE", "OriginalRANGE", "Πλήθος Ταξινομήσεων"}.Select(Function(c) Month.Cells(c).Value))
            ' Only a changed cell is tinted: MAKE changed, MODEL did not.
            Assert.Equal({Color.LightYellow, Color.Empty}, {Month.Cells("MAKE").Style.BackColor, Month.Cells("MODEL").Style.BackColor})
        End Using

        ' Allrev keeps the earlier make and range in PreviousMake and PreviousRange.
        Assert.Equal({"LIBMAKE2", "LIBMODEL", "LIBRANGE", "LIBMAKE", "LIBMODEL"}, Query("SELECT MAKE, MODEL, [RANGE], PreviousMake, PreviousRange FROM Allrev WHERE ID = @p0", ID).Rows(0).ItemArray)
        Dim Registrations As DataTable = Query("SELECT Make, [Range], UpdatedFromAllRevCode FROM DailyTax WHERE IDFromAllRev = @p0", ID)
        Assert.Equal(2, Registrations.Rows.Count)
        ' Both L26 registrations take the new make and range, and their UpdatedFromAllRevCode
        ' turns from 1 to 4.
        Assert.All(Registrations.Rows.Cast(Of DataRow), Sub(r) Assert.Equal(New Object() {"LIBMAKE2", "LIBRANGE", 4}, r.ItemArray))
        ' A value typed back unchanged leaves the vehicle's registrations as they were linked.
        Assert.Equal(1, CInt(Query("SELECT UpdatedFromAllRevCode FROM DailyTax WHERE IDFromAllRev = @p0", Unchanged).Rows(0)(0)))
        ' The LIKE pattern checks that the log lists each field as old -> new, MODEL included
        ' though unchanged.
        Assert.NotEmpty(Query("SELECT ID FROM LoggingCommandsAndActions WHERE LoggingText LIKE @p0", "%AllRev για ID=" & ID & ", MAKE: LIBMAKE -> LIBMAKE2, MODEL: LIBMODEL -> LIBMODEL, RANGE: LIBMODEL -> LIBRANGE %").Rows)

        ' A save that fails on a later row leaves the registrations of the rows before it as they were.
        Using Answers As New UserAnswers(), Form As New LibraryForm
            Form.Show()
            Application.DoEvents()
            CallPrivate(Form, "ApplyFiltering_Click", Nothing, EventArgs.Empty)
            CallPrivate(Form, "ButtonLock_Click", Nothing, EventArgs.Empty)
            ' Both vehicles are edited in one grid, so one save holds both edits.
            Dim Edited As DataRow() = CType(Form.MainDataGridView.DataSource, DataTable).Select("ID IN (" & ID & ", " & Unchanged & ")")
            Edited(0)("MAKE") = "LIBMAKE3"
            ' 101 characters make the save fail; the one dialog answered is that failure.
            Edited(1)("MAKE") = New String("L"c, 101)
            CallPrivate(Form, "ButtonLock_Click", Nothing, EventArgs.Empty)
            Assert.Equal(1, Answers.Answered)
        End Using
        ' The rows still read LIBMAKE2 twice and LIBSAME, so LIBMAKE3 reached no registration.
        Assert.Equal({"LIBMAKE2", "LIBMAKE2", "LIBSAME"}, Query("SELECT Make FROM DailyTax WHERE IDFromAllRev IN (@p0, @p1) ORDER BY Make", ID, Unchanged).Rows.Cast(Of DataRow)().Select(Function(r) r(0)))
    End Sub

    <Fact>
    Public Sub SegmentationFlagsTheVehiclesAndItsFixesReachAllRevAndTheRegistrations()
        Dim Day As New Date(2026, 5, 6)
        ' Factory 92 matches the manufacturer code 04592 of the lines below.
        Forget("lib_seg_0506.csv", "92")
        ' LIBSEGMAKEX is a make with no segment rows; LIBSEG B is a range that LIBSEGMAKE has no
        ' segment for.
        ImportReformattedLines("lib_seg_0506.csv",
            "1$E$04592$L27$LIBSEGMAKEX$LIBSEGA$2500$1112$1600$5$01$110$EURO6$1$5$20260506$1",
            "1$E$04592$L28$LIBSEGMAKE$LIBSEG B$2500$1113$1600$5$01$110$EURO6$1$5$20260506$1")
        Dim MakeWrong As Integer = SendToAllRev(Day, "92", "L27", "LIBSEGMAKEX", "LIBSEGA", "LIBSEGA", 1112)
        Dim RangeWrong As Integer = SendToAllRev(Day, "92", "L28", "LIBSEGMAKE", "LIBSEG B", "LIBSEG B", 1113)
        ' Inserted only when missing, so reruns on the shared database add no duplicate segment
        ' rows.
        If Query("SELECT ID FROM SegmentTable WHERE Make = @p0", "LIBSEGMAKE").Rows.Count = 0 Then
            ' The make LIBSEGMAKE gets two ranges: LIBSEGA in segment B and LIBSEG B SPORT in
            ' segment C.
            Query("INSERT INTO SegmentTable (Make, [Range], Segment) VALUES (@p0, @p1, @p2), (@p0, @p3, @p4)", "LIBSEGMAKE", "LIBSEGA", "B", "LIBSEG B SPORT", "C")
        End If

        Using Form As New SegmentationForm
            Form.Show()
            Application.DoEvents()
            CallPrivate(Form, "MonthCalendar1_DateSelected", Form.MonthCalendar1, New DateRangeEventArgs(Day, Day))
            ' The same day is selected twice; the Single lookups below fail if this doubles the
            ' rows.
            CallPrivate(Form, "MonthCalendar1_DateSelected", Form.MonthCalendar1, New DateRangeEventArgs(Day, Day))
            CallPrivate(Form, "ButtonSegment_Click", Form.ButtonSegment, EventArgs.Empty)
            Application.DoEvents()
            Dim Grid As DataGridView = Form.SegmentationDGV
            Dim RowOf = Function(ID As Integer) Grid.Rows.Cast(Of DataGridViewRow)().Single(Function(r) CInt(r.Cells("ID").Value) = ID)
            ' The wrong make is flagged both to be fixed and as a make issue; the wrong range
            ' below only to be fixed.
            Assert.Equal({1, 1}, {CInt(RowOf(MakeWrong).Cells("ShouldBeFixed").Value), CInt(RowOf(MakeWrong).Cells("ISSUEINMAKE").Value)})
            Assert.Equal({1, 0}, {CInt(RowOf(RangeWrong).Cells("ShouldBeFixed").Value), CInt(RowOf(RangeWrong).Cells("ISSUEINMAKE").Value)})
            ' The address built from the wrong-make row carries its manufacturer code 04592 as
            ' 4592 and its type code L27.
            Assert.Equal("http://127.0.0.1:16004/?Coox=M1&COER=4592&Coty=L27", CType(CallPrivate(Form, "CreateURLFromCellClickForSegment", RowOf(MakeWrong)), Tuple(Of String, String)).Item1)
            Assert.StartsWith("Στο πίνακα υπάρχουν (2) εγγραφές Segments", Form.LabelInfo.Text) ' both rows are cyan

            ' The popup's web search shows its address where no browser starts, and the program goes on.
            CallPrivate(Form, "SegmentationDGV_CellClick", Grid, New DataGridViewCellEventArgs(Grid.Columns("Range").Index, RowOf(RangeWrong).Index))
            Application.DoEvents()
            Using Answers As New UserAnswers()
                ' ActionIcon's OnClick is protected, so it is raised by reflection; UserAnswers
                ' takes the dialog showing the address, and the popup must then be closed.
                CallPrivate(GetPrivateField(Application.OpenForms.OfType(Of SegmentPopupForm)().Single(), "ActionIcon"), "OnClick", EventArgs.Empty)
                Assert.Empty(Application.OpenForms.OfType(Of SegmentPopupForm)())
            End Using

            Dim Pick = Sub(ID As Integer, Column As String, Value As String)
                           CallPrivate(Form, "SegmentationDGV_CellClick", Grid, New DataGridViewCellEventArgs(Grid.Columns(Column).Index, RowOf(ID).Index))
                           Application.DoEvents()
                           Dim Popup As SegmentPopupForm = Application.OpenForms.OfType(Of SegmentPopupForm)().Single()
                           ' The two rows swap places while the popup is open; the pick still goes to the clicked vehicle.
                           Grid.Sort(Grid.Columns("ID"), If(CInt(Grid.Rows(0).Cells("ID").Value) < CInt(Grid.Rows(1).Cells("ID").Value), System.ComponentModel.ListSortDirection.Descending, System.ComponentModel.ListSortDirection.Ascending))
                           ' Chips are the buttons in the popup's one FlowLayoutPanel; the wanted
                           ' one's text starts with the value and a space.
                           Dim Chip As Button = Popup.Controls.OfType(Of FlowLayoutPanel)().Single().Controls.OfType(Of Button)().First(Function(b) b.Text.StartsWith(Value & " "))
                           ' The offered value is expected in LightGreen.
                           Assert.Equal(Color.LightGreen, Chip.BackColor)
                           Chip.PerformClick()
                           Application.DoEvents()
                       End Sub
            Pick(MakeWrong, "Make", "LIBSEGMAKE")
            Pick(RangeWrong, "Range", "LIBSEG B SPORT")
            ' The two picks must enable the update before it is clicked.
            Assert.True(Form.ButtonUpdate.Enabled)
            CallPrivate(Form, "ButtonUpdate_Click", Form.ButtonUpdate, EventArgs.Empty)
        End Using

        ' The make is fixed and PreviousMake keeps LIBSEGMAKEX; the range is untouched.
        Assert.Equal({"LIBSEGMAKE", "LIBSEGA", "LIBSEGMAKEX"}, Query("SELECT MAKE, [RANGE], PreviousMake FROM Allrev WHERE ID = @p0", MakeWrong).Rows(0).ItemArray)
        Assert.Equal({"LIBSEGMAKE", "LIBSEG B SPORT", "LIBSEG B"}, Query("SELECT MAKE, [RANGE], PreviousRange FROM Allrev WHERE ID = @p0", RangeWrong).Rows(0).ItemArray)
        ' Each registration takes its vehicle's fix with UpdatedFromAllRevCode 4, the same as
        ' after a library edit.
        Assert.Equal({"LIBSEGMAKE", "LIBSEGA", 4}, Query("SELECT Make, [Range], UpdatedFromAllRevCode FROM DailyTax WHERE IDFromAllRev = @p0", MakeWrong).Rows(0).ItemArray)
        Assert.Equal({"LIBSEGMAKE", "LIBSEG B SPORT", 4}, Query("SELECT Make, [Range], UpdatedFromAllRevCode FROM DailyTax WHERE IDFromAllRev = @p0", RangeWrong).Rows(0).ItemArray)
    End Sub

    <Fact>
    Public Sub RangeCellOffersTheAllRevRangesAndThePickedOneIsWrittenIntoTheRow()
        Dim Day As New Date(2026, 5, 13)
        ' Factory 94 is only the Allrev vehicle's; the imported line has manufacturer 04513.
        Forget("lib_sel_0513.csv", "94")
        ' The Allrev vehicle supplies the range LIBSEL SPORT under the make LIBSEL; the imported
        ' line's model is LIBSEL.
        SendToAllRev(Day, "94", "L30", "LIBSEL", "LIBSELMODEL", "LIBSEL SPORT", 1115)
        ImportReformattedLines("lib_sel_0513.csv", "1$E$04513$T02$LIBSEL$LIBSEL$2300$1116$1400$4$01$115$EURO6$2$5$20260513$1")
        Using Form As New MainForm
            Form.Show()
            Application.DoEvents()
            CallPrivate(GetPrivateProperty(Form, "CalendarDailyTax"), "OnDateSelected", New DateRangeEventArgs(Day, Day))
            Application.DoEvents()
            Dim Grid As DataGridView = Form.NewDataAVGView
            Dim Row As DataGridViewRow = Grid.Rows.Cast(Of DataGridViewRow)().First(Function(r) r.Cells("OriginalMake").Value.ToString() = "LIBSEL")
            ' A right mouse-down on the Range cell opens the selection form, which the form keeps
            ' in SelectionFormInstance.
            CallPrivate(Form, "NewDataAVGView_CellMouseDown", Grid, New DataGridViewCellMouseEventArgs(Grid.Columns("Range").Index, Row.Index, 0, 0, New MouseEventArgs(MouseButtons.Right, 1, 0, 0, 0)))
            Application.DoEvents()

            ' The Using block disposes the selection form when the test ends.
            Using Selection As SelectionForm = CType(GetPrivateField(Form, "SelectionFormInstance"), SelectionForm)
                ' The combo's first column lists the offered ranges.
                Assert.Contains("LIBSEL SPORT", CType(Selection.UserSeekDataCombo.DataSource, DataTable).Rows.Cast(Of DataRow).Select(Function(r) r(0).ToString()))
                Dim Candidate As DataGridViewRow = Selection.SelectionDataGridView.Rows.Cast(Of DataGridViewRow)().Single(Function(r) r.Cells("RANGE").Value.ToString() = "LIBSEL SPORT")
                ' Clicking the candidate's RANGE cell writes it into the grid row at once and
                ' leaves Make as it was.
                CallPrivate(Selection, "SelectionDataGridView_CellClick", Selection.SelectionDataGridView, New DataGridViewCellEventArgs(Candidate.Cells("RANGE").ColumnIndex, Candidate.Index))
                Assert.Equal("LIBSEL SPORT", Row.Cells("Range").Value)
                Assert.Equal("LIBSEL", Row.Cells("Make").Value)
                Using Answers As New UserAnswers() ' the web search, where no browser starts
                    CallPrivate(Selection, "WebSearchButton_MouseDown", Selection.WebSearchButton, New MouseEventArgs(MouseButtons.Right, 1, 0, 0, 0))
                End Using

                ' A value that is not offered is typed, confirmed with Enter and selected.
                Selection.UserSeekDataCombo.Text = "LIBSEL NEW"
                ' Enter commits the typed value to the combo; ButtonSelect_Click then writes it
                ' into the row.
                CallPrivate(Selection, "UserSeekDataCombo_KeyDown", Selection.UserSeekDataCombo, New KeyEventArgs(Keys.Enter))
                CallPrivate(Selection, "ButtonSelect_Click", Selection.ButtonSelect, EventArgs.Empty)
                Assert.Equal("LIBSEL NEW", Row.Cells("Range").Value)

                ' A Model picked for a row not yet in AllRev (no ID) also goes through the kW step.
                CallPrivate(Form, "NewDataAVGView_CellMouseDown", Grid, New DataGridViewCellMouseEventArgs(Grid.Columns("Model").Index, Row.Index, 0, 0, New MouseEventArgs(MouseButtons.Right, 1, 0, 0, 0)))
                Application.DoEvents()
                Selection.UserSeekDataCombo.Text = "LIBSEL MODEL"
                CallPrivate(Selection, "UserSeekDataCombo_KeyDown", Selection.UserSeekDataCombo, New KeyEventArgs(Keys.Enter))
                CallPrivate(Selection, "ButtonSelect_Click", Selection.ButtonSelect, EventArgs.Empty)
                Assert.Equal("LIBSEL MODEL", Row.Cells("Model").Value)
                ' The pick is kept under the row's UniqueID.
                Dim Picked As CarRulesClass = Form.UserSelectionsOnCellsDictionary(CInt(Row.Cells("UniqueID").Value))
                Assert.Equal({True, False}, {Picked.AlteredByUser, Picked.AlteredByFuelRules}) ' a user's pick, not a fuel rule's
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub DeletionFormListsTheDatesOfAnImportedFileAndDeletesIt()
        ' Each of the three files is cleared before import.
        For Each Name As String In {"lib_del_0505.csv", "lib_del_0506.csv", "lib_del_0508.csv"}
            Forget(Name)
        Next
        ' This file holds two registration dates, so it fills two list rows.
        Dim FileName As String = ImportReformattedLines("lib_del_0505.csv",
            "1$E$04595$L31$LIBDEL$LIBDEL$2500$1117$1600$5$01$110$EURO6$1$5$20260505$1",
            "1$E$04595$L31$LIBDEL$LIBDEL$2500$1117$1600$5$01$110$EURO6$1$5$20260507$1")
        ImportReformattedLines("lib_del_0506.csv", "1$E$04595$L31$LIBDEL$LIBDEL$2500$1117$1600$5$01$110$EURO6$1$5$20260506$1")
        ImportReformattedLines("lib_del_0508.csv", "1$E$04595$L31$LIBDEL$LIBDEL$2500$1117$1600$5$01$110$EURO6$1$5$20260508$1")
        Using Answers As New UserAnswers(), Form As New DeleteMinistryFilesForm
            Form.Show()
            Application.DoEvents()
            ' GetLastColumnValues gives the file's dates as text; they are sorted here because
            ' their order is not under test.
            Assert.Equal({"2026-05-05", "2026-05-07"}, Form.GetLastColumnValues(FileName).OrderBy(Function(d) d))

            ' The newest files come first: 0508, 0506, then 0505's two dates. With 0506 gone, 0508 and 0505 differ in colour.
            Form.DeletedADV.Rows(1).Selected = True
            ' Deletes the selected file's rows; Refresh redraws the grid before its colours are
            ' read.
            Form.DeleteData.PerformClick()
            Form.DeletedADV.Refresh()
            Dim Colours = Form.DeletedADV.Rows.Cast(Of DataGridViewRow)().Take(3).Select(Function(r) r.DefaultCellStyle.BackColor).ToList()
            Assert.Equal({"LIB_DEL_0508.CSV", "LIB_DEL_0505.CSV"}, {Form.DeletedADV.Rows(0).Cells(1).Value, Form.DeletedADV.Rows(1).Cells(1).Value})
            ' Neighbouring files differ in colour, while the two rows of one file share theirs.
            Assert.NotEqual(Colours(0), Colours(1))
            Assert.Equal(Colours(1), Colours(2))
        End Using
        ' No registration of the deleted file is left.
        Assert.Empty(Query("SELECT * FROM DailyTax WHERE ImportedFromFile = @p0", "LIB_DEL_0506.CSV").Rows)
    End Sub
End Class

''' <summary>Car rules: creation, lookup, application to a day's vehicles, deactivation, refusals and hygiene.</summary>
Public Class CarRulesTests
    ''' <summary>
    ''' Trade and TypeLabel are the page labels that criteria A and B look for; PandaPage is the
    ''' page GetAnyRelatedCarRule is handed in the two-criteria test.
    ''' </summary>
    Private Const Trade As String = "0.2.1. Εμπορική ονομασία"
    Private Const TypeLabel As String = "0.2. Τύπος"
    Private Const PandaPage As String = "http://127.0.0.1:16004/?Coox=M1&COER=4513&Coty=T02"

    Public Sub New()
        UseTestConfiguration()
        WorkingModule.SettingsObject = New SettingsClass
        WorkingModule.LoggingRepositoryObject = New LoggingRepositoryClass(ConnectionString)
    End Sub

    ''' <summary>Creates a rule through CreateRulesForm's own insert; B is optional.</summary>
    Private Shared Function CreateRule(Make As String, Model As String, AValue As String, SetRange As String, Optional BValue As String = Nothing) As Integer
        ' Without BValue the B criterion is sent empty with Nothing as its any-content flag; with
        ' one, it looks for that value under TypeLabel. Every rule sets FIAT PANDA plus the given
        ' range and alters no code.
        Dim Rule As New SetNewRuleClass With {
            .CarCode = "E", .InitialMake = Make, .InitialModel = Model,
            .ACriteriaWebSeakString = Trade, .ACriteriaWebRetrieveString = AValue, .ACriteriaAnyRetrieveContent = 0,
            .BCriteriaWebSeakString = If(BValue Is Nothing, "", TypeLabel), .BCriteriaWebRetrieveString = If(BValue, ""), .BCriteriaAnyRetrieveContent = If(BValue Is Nothing, Nothing, CType(0, Byte?)),
            .SetMake = "FIAT", .SetModel = "PANDA", .SetRange = SetRange,
            .AlteringMake = False, .JoinCharacterToMakeCode = 0, .AlteringModel = False, .JoinCharacterToModelCode = 0, .AlteringRange = False, .JoinCharacterToRangeCode = 0}
        ' The form is built only for InsertNewRules, which returns the new rule's ID.
        Using Form As New CreateRulesForm(Nothing, -1, True)
            Return Form.InsertNewRules(ConnectionString, Rule)
        End Using
    End Function

    ''' <summary>Runs a rule procedure with SqlCommand as CreateRulesForm does; returns the SqlException number, or 0.</summary>
    Private Shared Function ProcedureError(Procedure As String, ParamArray NamesAndValues As Object()) As Integer
        ' NamesAndValues alternates parameter names and values, so it needs an even length; an odd
        ' one runs past its end.
        Using Connection As New SqlConnection(ConnectionString), Command As New SqlCommand(Procedure, Connection)
            Command.CommandType = CommandType.StoredProcedure
            For i As Integer = 0 To NamesAndValues.Length - 1 Step 2
                Command.Parameters.AddWithValue(CStr(NamesAndValues(i)), NamesAndValues(i + 1))
            Next
            Connection.Open()
            Try
                Command.ExecuteNonQuery()
                Return 0
            Catch ex As SqlException
                ' Only SqlException is caught; a procedure's own refusal comes back as its number,
                ' such as 50001.
                Return ex.Number
            End Try
        End Using
    End Function

    Private Shared Function Deactivate(ID As Integer) As Integer
        ' Gives 0 when the rule is deactivated; a second call for the same rule gives 50001.
        Return ProcedureError("DeactivateCarRuleSP", "@Id", ID)
    End Function

    Private Shared Function FoundRules(Make As String, Model As String) As DataTable
        Dim Err As String = String.Empty
        ' Looks up the active rules for the make and model with car code E.
        Return WorkingModule.ExecuteSPToDataTable(Err, "SeekingCarRuleSP", "ProvidingMake", Make, "ProvidingModel", Model, "ProvidingCarCode", "E")
    End Function

    <Fact>
    Public Sub RuleIsFoundAppliedToTheDaysVehicleAndDeactivated()
        Dim Day As New Date(2026, 5, 11)
        ' Clears earlier registrations of the file; the rule itself is deactivated in Finally.
        LibraryAndRulesTests.Forget("lib_rule_0511.csv")
        Dim ID As Integer = CreateRule("LIBFIAT", "LIBPANDA", "PANDA", "PANDA CITY")
        Try
            Assert.True(ID > 0)
            Assert.Equal(ID, CInt(FoundRules("LIBFIAT", "LIBPANDA").Rows.Cast(Of DataRow).Single()("ID")))
            ' Two lines of the same make and model, in regions 1 and 2.
            ImportReformattedLines("lib_rule_0511.csv", "1$E$04513$T02$LIBFIAT$LIBPANDA$2300$1114$1400$4$01$115$EURO6$2$5$20260511$1",
                                   "2$E$04513$T02$LIBFIAT$LIBPANDA$2300$1114$1400$4$01$115$EURO6$2$5$20260511$1")
            Using Form As New MainForm
                Form.Show()
                Application.DoEvents()
                CallPrivate(GetPrivateProperty(Form, "CalendarDailyTax"), "OnDateSelected", New DateRangeEventArgs(Day, Day))
                Application.DoEvents()
                Dim Rows As DataGridViewRow() = Form.NewDataAVGView.Rows.Cast(Of DataGridViewRow)().Where(Function(r) r.Cells("OriginalMake").Value.ToString() = "LIBFIAT").ToArray()
                Assert.Equal(2, Rows.Length)
                ' The rule replaced the make and model with FIAT PANDA and set its range.
                Assert.Equal({"FIAT", "PANDA", "PANDA CITY"}, {Rows(0).Cells("Make").Value, Rows(0).Cells("Model").Value, Rows(0).Cells("Range").Value})
                Assert.All(Rows, Sub(r) Assert.Equal(ID, CInt(r.Cells("RuleID").Value)))

                ' The rule is deleted from the rules form while the grid's filter hides the second vehicle: both are reverted.
                Dim Filter As String = "[Κωδικός Περιοχής] <> 2"
                Dim Vehicles As DataRow() = Rows.Select(Function(r) CType(r.DataBoundItem, DataRowView).Row).ToArray()
                Dim Bound As BindingSource = CType(GetPrivateField(Form, "NewDataBindingSource"), BindingSource)
                Bound.Filter = Filter
                Dim Deleted As Boolean = False, Started As Boolean = False
                ' Drive ticks on the UI message loop while the modal rules form holds
                ' RulesFormButton_Click.
                Dim Drive As New Timer With {.Interval = 100}
                AddHandler Drive.Tick, Sub()
                                           ' The last visible modal form is the one in front.
                                           Dim Open As Form = Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(f) f.Modal AndAlso f.Visible)
                                           Dim Rules As CreateRulesForm = TryCast(Open, CreateRulesForm)
                                           If Rules Is Nothing Then
                                               ' Any other modal dialog gets its first button
                                               ' clicked, which answers the prompts the deletion
                                               ' opens.
                                               If Open IsNot Nothing Then Open.Controls.OfType(Of Button)().First().PerformClick()
                                           ElseIf Deleted Then
                                               Rules.Close()
                                           ElseIf Not Started Then
                                               Started = True
                                               Rules.DGVrules.Rows.Cast(Of DataGridViewRow)().Single(Function(r) CInt(r.Cells("ID").Value) = ID).Selected = True
                                               ' Queued with BeginInvoke so this tick returns
                                               ' before the deletion runs; Started keeps later
                                               ' ticks from starting it again, and Deleted is set
                                               ' only after the handler returns, so a later tick
                                               ' closes the form.
                                               Rules.BeginInvoke(New MethodInvoker(Sub()
                                                                                       CallPrivate(Rules, "RuleDisposeButton_Click", Rules, EventArgs.Empty)
                                                                                       Deleted = True
                                                                                   End Sub))
                                           End If
                                       End Sub
                Drive.Start()
                CallPrivate(Form, "RulesFormButton_Click", Form, EventArgs.Empty)
                Drive.Dispose()
                ' The filter set before the rules form opened is in place again after it closes.
                Assert.Equal(Filter, Bound.Filter)
                ' Both vehicles, the hidden one included, are back to LIBFIAT with RuleID -1.
                Assert.All(Vehicles, Sub(r) Assert.Equal(New Object() {"LIBFIAT", -1}, {r("Make"), CInt(r("RuleID"))}))
            End Using
        Finally
            ' Runs even when an assert fails, so the rule does not stay active into the next run.
            Deactivate(ID)
        End Try
        Assert.Equal(0, FoundRules("LIBFIAT", "LIBPANDA").Rows.Count)
        Assert.Equal(50001, Deactivate(ID))
    End Sub

    <Fact>
    Public Sub RuleWithTwoCriteriaAppliesOnlyWhenBothMatch()
        ' Both rules look for PANDA under criterion A; only their B values, 312 and 999, differ.
        Dim BothMatch As Integer = CreateRule("LIBTWO", "BOTH", "PANDA", "PANDA TWO", BValue:="312")
        Dim OnlyA As Integer = CreateRule("LIBTWO", "ONLYA", "PANDA", "PANDA ONE", BValue:="999")
        Try
            Using Form As New MainForm
                ' GetAnyRelatedCarRule is private; Item4 holds the range set and Item5 the rule's
                ' ID.
                Dim Applied = CType(CallPrivate(Form, "GetAnyRelatedCarRule", "LIBTWO", "BOTH", "E", PandaPage), Tuple(Of Boolean, String, String, String, Integer, String))
                Assert.Equal(("PANDA TWO", BothMatch), (Applied.Item4, Applied.Item5))
                Dim NotApplied = CType(CallPrivate(Form, "GetAnyRelatedCarRule", "LIBTWO", "ONLYA", "E", PandaPage), Tuple(Of Boolean, String, String, String, Integer, String))
                ' With no rule applied, the range is empty and the ID 0.
                Assert.Equal(("", 0), (NotApplied.Item4, NotApplied.Item5))
            End Using
        Finally
            Deactivate(BothMatch)
            Deactivate(OnlyA)
        End Try
    End Sub

    <Fact>
    Public Sub DuplicateOrIncompleteRuleIsRefusedWithTheProceduresErrors()
        Dim ID As Integer = CreateRule("LIBDUP", "LIBDUP", "PANDA", "PANDA DUP")
        Try
            ' The same criteria as the rule just created.
            Dim Rule As Object() = {"@CarCode", "E", "@InitialMake", "LIBDUP", "@InitialModel", "LIBDUP",
                                    "@ACriteriaWebSeakString", Trade, "@ACriteriaWebRetrieveString", "PANDA", "@ACriteriaAnyRetrieveContent", 0}
            ' An exact duplicate is refused with 50001.
            Assert.Equal(50001, ProcedureError("InsertNewRules2BothTablesSP", Rule))
            ' Take(4) keeps only @CarCode and @InitialMake, which is refused with 50000.
            Assert.Equal(50000, ProcedureError("InsertNewRules2BothTablesSP", Rule.Take(4).ToArray()))
            ' A B criterion searching the same label as A is refused with 50002.
            Assert.Equal(50002, ProcedureError("InsertNewRules2BothTablesSP", Rule.Concat({"@BCriteriaWebSeakString", Trade, "@BCriteriaWebRetrieveString", "X", "@BCriteriaAnyRetrieveContent", 0}).ToArray()))
        Finally
            Deactivate(ID)
        End Try
    End Sub

    <Fact>
    Public Sub RuleValueEndingInASpaceIsFoundAndTrimmed()
        ' The range to set ends in a space.
        Dim ID As Integer = CreateRule("LIBSPACE", "LIBSPACE", "PANDA", "PANDA SPACE ")
        Try
            Using Form As New CheckNewRulesForm
                ' Load is raised by reflection, filling CheckDGV without the form being shown.
                CallPrivate(Form, "CheckNewRulesForm_Load", Form, EventArgs.Empty)
                Dim Found As DataGridViewRow = Form.CheckDGV.Rows.Cast(Of DataGridViewRow)().Single(Function(r) CInt(r.Cells("ID").Value) = ID)
                ' The issue is reported in SetRange, with "<" placed after the trailing space.
                Assert.Equal({"SetRange", "PANDA SPACE <"}, {Found.Cells("ColumnName").Value, Found.Cells("IssueColumnValue").Value})
                CallPrivate(Form, "FixSpaces_Click", Form, EventArgs.Empty)
            End Using
            ' FixSpaces_Click stored the range trimmed.
            Assert.Equal("PANDA SPACE", Query("SELECT SetRange FROM CarRulesTable WHERE ID = @p0", ID).Rows(0)(0))
        Finally
            Deactivate(ID)
        End Try
    End Sub
End Class
