Imports System.Data.SqlClient
Imports System.IO.Compression
Imports System.Net.Sockets
Imports ClosedXML.Excel

''' <summary>Start form, holidays, tender vehicles, backup and restore, the Azure firewall and export, and the grid export.</summary>
Public Class StartAndAdminTests
    ''' <summary>
    ''' Loaded once for the whole class and shared by the backup, upload and export tests; those
    ''' tests read its BackupLocation and DownloadDir, and hand it to UtilitiesForm through its
    ''' private field.
    ''' </summary>
    Private Shared ReadOnly Settings As AKRegistrationClassLibrary.AKRegistrationSettingClass =
        New AKRegistrationClassLibrary.AKRegistrationSettingClass().LoadAKRegistrationSettings()

    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test starts with the test connection
    ''' string and a logging repository bound to it, before any form is created.
    ''' </summary>
    Public Sub New()
        UseTestConfiguration()
        WorkingModule.LoggingRepositoryObject = New LoggingRepositoryClass(ConnectionString)
    End Sub

    ''' <summary>Pumps the message loop until done() holds or the time limit passes.</summary>
    Private Shared Sub WaitFor(done As Func(Of Boolean), seconds As Integer)
        ' The deadline is fixed once, so the loop ends after the given seconds however long each
        ' done() check takes.
        Dim Limit As Date = Date.Now.AddSeconds(seconds)
        While Not done() AndAlso Date.Now < Limit
            ' Pumping messages lets the form's timers, Load handlers and UserAnswers' ticker run
            ' on this thread while the test waits.
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
        ' done() is evaluated once more after the loop, so a timeout fails the test with an
        ' assertion rather than returning silently.
        Assert.True(done())
    End Sub

    ''' <summary>Five holidays of next year, so that the start-up reminder after 10 December does not ask.</summary>
    Private Shared Sub HolidaysOfNextYear()
        ' Taken from today's date, so the dates stay in the year after the current one whenever
        ' the suite runs.
        Dim NextYear As Integer = Date.Today.Year + 1
        For Each Holiday In {New Date(NextYear, 1, 6), New Date(NextYear, 3, 25), New Date(NextYear, 10, 28), New Date(NextYear, 12, 25), New Date(NextYear, 12, 26)}
            ' The count check makes the inserts repeatable: a later run finds the active rows and
            ' adds no duplicates.
            If CInt(Query("SELECT COUNT(*) FROM VacationTable WHERE VacationDate = @p0 AND Active = 1", Holiday).Rows(0)(0)) = 0 Then
                Query("INSERT INTO VacationTable (VacationDate, Notes, Active, ImportedDate, UserImported) VALUES (@p0, @p1, 1, @p2, @p3)",
                      Holiday, "adm " & Holiday.ToString("dd/MM"), Date.Now, Environment.MachineName)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Checks that the start form, on a PC listed in AdminRights, turns on admin mode, enables all
    ''' three buttons, loads the settings and logs its own start with the machine name and host.
    ''' </summary>
    <Fact>
    Public Sub IntroLoadsAsAdminLogsItsStartAndReadsTheSettings()
        HolidaysOfNextYear()
        ' Inserted only when missing, so repeated runs keep a single admin row for this machine.
        If CInt(Query("SELECT COUNT(*) FROM AdminRights WHERE PCName = @p0 AND FullAccess = 1", Environment.MachineName).Rows(0)(0)) = 0 Then
            Query("INSERT INTO AdminRights (PCName, FullAccess) VALUES (@p0, 1)", Environment.MachineName)
        End If
        ' The shared module state is cleared first, so each assertion below can only pass if
        ' IntroForm set that value itself.
        WorkingModule.IsAdmin = False
        WorkingModule.SettingsObject = Nothing
        WorkingModule.PublicIp = String.Empty
        WorkingModule.LoggingCommandsAndActionsDictionary = New Dictionary(Of String, Integer)
        ' One second earlier, so a log row written within the same second as this line still
        ' passes the LoggingDate >= filter.
        Dim Started As Date = Date.Now.AddSeconds(-1)

        Using Form As New IntroForm
            Form.Show()
            ' Both conditions are needed: the settings object and the IP label may be filled at
            ' different moments while the form loads.
            WaitFor(Function() WorkingModule.SettingsObject IsNot Nothing AndAlso Form.IP.Text = "127.0.0.1", 30)
            Assert.Equal("Version : 2.0.0.12", Form.Text)
            Assert.True(WorkingModule.IsAdmin)
            Assert.True(Form.ButtonEnter.Enabled AndAlso Form.ButtonLoadMinistryData.Enabled AndAlso Form.ButtonUtilities.Enabled)
            Assert.Equal("http://127.0.0.1:16004/", WorkingModule.SettingsObject.WebAddress)
            ' The dictionary was emptied above, so a value here shows that the form reloaded the
            ' column lengths itself.
            Assert.Equal(100, WorkingModule.LoggingCommandsAndActionsDictionary("LoggingMachineName"))
        End Using
        Dim Logged As DataTable = Query("SELECT LoggingMachineName + ' ' + LoggingHostName FROM LoggingCommandsAndActions WHERE LoggingReferenceCode = @p0 AND LoggingDate >= @p1",
                                        "IntroApplicationLoadedForm", Started)
        ' The row is matched on the machine name and host joined by a space, as the SELECT
        ' concatenates them.
        Assert.Contains(Environment.MachineName & " 127.0.0.1", Logged.Rows.Cast(Of DataRow)().Select(Function(r) CStr(r(0))))
    End Sub

    ''' <summary>
    ''' Points the program at a port where the start cannot connect, and checks that it shows
    ''' exactly one "SQL Error" box, leaves every button disabled and does not enter admin mode.
    ''' </summary>
    <Fact>
    Public Sub UnreachableServerClosesTheStartWithItsMessage()
        Dim Local As String = ConnectionString
        ' The short ConnectTimeout keeps each failed attempt brief; the generous wait below still
        ' allows for the form's own retries.
        VehicleStats.My.MySettings.Default("VehicleStatsConnectionString") = New SqlConnectionStringBuilder(Local) With {.DataSource = "127.0.0.1,14338", .ConnectTimeout = 5}.ConnectionString
        WorkingModule.IsAdmin = False
        Try
            ' The Using disposes the form before UserAnswers, so its ticker keeps answering boxes
            ' raised while the form closes.
            Using Answers As New UserAnswers(), Form As New IntroForm
                Form.Show()
                WaitFor(Function() Answers.Answered >= 1, 120)
                Assert.Equal({"SQL Error"}, Answers.Seen)
                Assert.False(Form.ButtonEnter.Enabled OrElse Form.ButtonLoadMinistryData.Enabled OrElse Form.ButtonUtilities.Enabled)
                Assert.False(WorkingModule.IsAdmin)
            End Using
        Finally
            ' Restored in Finally because the setting is global and the next test, run serially,
            ' reads the same connection string.
            VehicleStats.My.MySettings.Default("VehicleStatsConnectionString") = Local
        End Try
    End Sub

    <Fact>
    Public Sub PastedHolidaysLeaveTheWorkingDaysUntilDeactivated()
        ' Both dates are weekdays of the same month, so each one removes exactly one working day.
        Dim GoodFriday As New Date(2026, 4, 10), EasterMonday As New Date(2026, 4, 13)
        Using Form As New VacationsForm
            Form.Show()
            Application.DoEvents()
            ' Return values are ignored here: these calls only clear what an earlier run may have
            ' left active.
            Form.DeactivateVacationTableVacationDate(ConnectionString, GoodFriday) ' left by an interrupted run
            Form.DeactivateVacationTableVacationDate(ConnectionString, EasterMonday)
            ' The empty line between the two entries checks that the import skips blank lines in
            ' pasted text.
            Form.importdata.Text = "2026/04/10" & vbTab & "Μεγάλη Παρασκευή" & vbCrLf & vbCrLf & "2026/04/13" & vbTab & "Δευτέρα του Πάσχα"
            Assert.True(Form.ButtonCheckAndInsert.Enabled)
            ' ImportVacationData is private, so it is reached through reflection, as the form's
            ' button handler would reach it.
            Assert.True(CBool(CallPrivate(Form, "ImportVacationData")))

            Dim Notes As Dictionary(Of Date, String) = WorkingModule.LoadVacationNotes()
            Assert.Equal("Μεγάλη Παρασκευή", WorkingModule.GetVacationOrWeekendNote(GoodFriday, Notes))
            ' The day after the first holiday is a Saturday, so its note comes from the weekday,
            ' not from VacationTable.
            Assert.Equal("Weekend", WorkingModule.GetVacationOrWeekendNote(New Date(2026, 4, 11), Notes))
            Dim April As Dictionary(Of Integer, Date) = WorkingModule.GetWorkingDaysForMonthAndYear(2026, 4)
            ' The month has 22 weekdays; the two active holidays take it to 20, which the count
            ' after deactivation confirms.
            Assert.Equal(20, April.Count)
            Assert.DoesNotContain(EasterMonday, April.Values)

            Assert.True(CBool(Form.DeactivateVacationTableVacationDate(ConnectionString, GoodFriday)))
            Assert.True(CBool(Form.DeactivateVacationTableVacationDate(ConnectionString, EasterMonday)))
            Assert.Equal(22, WorkingModule.GetWorkingDaysForMonthAndYear(2026, 4).Count)
            Assert.Equal(String.Empty, WorkingModule.GetVacationOrWeekendNote(GoodFriday, WorkingModule.LoadVacationNotes()))
            ' ORDER BY ID DESC picks the newest row for that date, since each run inserts and
            ' deactivates its own row.
            Assert.Equal(Environment.MachineName, Query("SELECT TOP 1 UserDeactivated FROM VacationTable WHERE VacationDate = @p0 ORDER BY ID DESC", GoodFriday).Rows(0)(0))
        End Using
    End Sub

    ''' <summary>
    ''' Each call gets a Range stamped with the time down to milliseconds, so every test inserts a
    ''' vehicle the table does not yet hold.
    ''' </summary>
    Private Shared Function TenderVehicle() As TenderClass
        Return New TenderClass With {
            .AreaCode = 99, .VehicleCode = "E", .FactoryCode = 99999, .TypeCode = 999, .Make = "TOYOTA", .Model = "YARIS",
            .Range = "ADM" & Date.Now.ToString("HHmmssfff"), .EngineCC = 1490, .GrossWeight = 1565, .PassengerCount = 5, .FuelCode = 1,
            .Co2 = 0, .CompanyCode = 2, .Doors = 5, .RegistrationCount = 1, .RegistrationDate = New Date(2026, 4, 7), .DateRegistered = Date.Today}
    End Function

    ''' <summary>
    ''' Checks that a complete vehicle is inserted once, refused the second time with the duplicate
    ''' message, and shown in AddNewCarForm's grid.
    ''' </summary>
    <Fact>
    Public Sub TenderVehicleIsStoredOnceAndShown()
        Dim Vehicle As TenderClass = TenderVehicle()
        Dim Message As String = String.Empty
        Assert.True(Vehicle.IsComplete().Item1)
        Assert.True(Vehicle.ImportTenderRecord(Vehicle, ConnectionString, Message), Message)
        Assert.False(Vehicle.ImportTenderRecord(Vehicle, ConnectionString, Message))
        Assert.Equal("Η εγγραφή υπάρχει ήδη, δεν μπορεί να γίνει εισαγωγή.", Message)
        Using Form As New AddNewCarForm
            Form.Show()
            Application.DoEvents()
            ' Exactly one grid row with this Range shows that the refused second import wrote
            ' nothing.
            Assert.Single(CType(Form.TenderDGV.DataSource, DataTable).Select("Range = '" & Vehicle.Range & "'"))
        End Using
    End Sub

    ''' <summary>A tender vehicle deleted from the form can be entered again.</summary>
    <Fact>
    Public Sub DeletedTenderVehicleCanBeEnteredAgain()
        Dim Vehicle As TenderClass = TenderVehicle()
        Dim Message As String = String.Empty
        Assert.True(Vehicle.ImportTenderRecord(Vehicle, ConnectionString, Message), Message)
        Using Form As New AddNewCarForm
            ' The form is never shown; its deactivation method is called directly with the
            ' TenderID looked up by Range.
            Assert.True(CBool(Form.DeactivateTenderByID(ConnectionString, CInt(Query("SELECT TenderID FROM TenderTable WHERE [Range] = @p0", Vehicle.Range).Rows(0)(0)))))
        End Using
        ' Succeeding again shows that the duplicate check ignores a deactivated row.
        Assert.True(Vehicle.ImportTenderRecord(Vehicle, ConnectionString, Message), Message)
    End Sub

    ''' <summary>Restores the database it has just backed up: other developers' rows written meanwhile are lost, so run it rarely.</summary>
    <Fact>
    Public Sub BackupIsUploadedAndRestoredByTheTableDownload()
        ' The machine name and a timestamp to the second keep backups from different PCs and runs
        ' apart.
        Dim FileName As String = "adm_" & Environment.MachineName.ToLower & "_" & Date.Now.ToString("yyyyMMddHHmmss") & ".bacpac"
        Dim LocalFile As String = Path.Combine(Settings.BackupLocation, FileName)
        Dim RemoteDir As String = Path.Combine("/srv/vehiclestats-sftp", Settings.DownloadDir)
        ' Logged before the backup, so this mark is inside the backup and survives the restore,
        ' while the "after" mark, written later, must vanish.
        WorkingModule.LoggingRepositoryObject.LogMessage(Date.Now, "adm_backup", FileName & " before")
        Try
            Using Form As New UtilitiesForm
                ' The form is not shown, so the settings its upload reads are placed into its
                ' private field directly.
                SetPrivate(Form, "LoadAKRegistrationSettingsObject", Settings)
                Assert.True(Form.BackupDatabase(LocalFile))
                Assert.True(CBool(CallPrivate(Form, "UploadTheBackupFile", LocalFile)))
            End Using
            ' The newest file in the server's download folder is the one the restore will take.
            Dim Newest As FileSystemInfo = New DirectoryInfo(RemoteDir).GetFileSystemInfos().OrderByDescending(Function(f) f.LastWriteTimeUtc).First()
            Assert.Equal(FileName, Newest.Name) ' the download takes the newest: only this backup may be restored
            ' Equal sizes show that the upload wrote the whole file.
            Assert.Equal(New FileInfo(LocalFile).Length, New FileInfo(Newest.FullName).Length)
            WorkingModule.LoggingRepositoryObject.LogMessage(Date.Now, "adm_backup", FileName & " after")

            ' The first call, with True, must only report that there is no new version and name
            ' this file; the second, with False, restores it.
            ProStartModule.DownloadExtractAndLoadToSQL(True)
            Assert.Contains("Δεν υπάρχει νέα έκδοση: το αρχείο " & FileName, ProStartModule.Messagelog)
            ProStartModule.DownloadExtractAndLoadToSQL(False)
            Assert.Contains("Οι SQL πίνακες φορτώθηκαν επιτυχώς από το " & FileName, ProStartModule.Messagelog)
            ' The "before" mark present and the "after" mark gone prove the database was replaced
            ' by this backup.
            Dim Marks As DataTable = Query("SELECT LoggingText FROM LoggingCommandsAndActions WHERE LoggingReferenceCode = @p0", "adm_backup")
            Assert.Contains(FileName & " before", Marks.Rows.Cast(Of DataRow)().Select(Function(r) CStr(r(0))))
            Assert.DoesNotContain(FileName & " after", Marks.Rows.Cast(Of DataRow)().Select(Function(r) CStr(r(0))))
        Finally
            ' File.Delete does not throw for a missing file, so cleanup also runs after a failure
            ' before the upload.
            File.Delete(LocalFile)
            File.Delete(Path.Combine(RemoteDir, FileName))
        End Try
    End Sub

    ''' <summary>
    ''' Checks that a wrong password and a host key that does not match both stop the upload and
    ''' leave the reason in the form's ErrorMessage.
    ''' </summary>
    <Fact>
    Public Sub FailedUploadTellsWhy()
        Dim LocalFile As String = Path.Combine(Path.GetTempPath(), "adm_upload.bacpac")
        ' Three bytes are enough: neither upload in this test gets as far as sending the file.
        File.WriteAllText(LocalFile, "adm")
        ' Kept as Object so the saved value can be written back unchanged in Finally.
        Dim Password As Object = VehicleStats.My.MySettings.Default("SftpPassword")
        VehicleStats.My.MySettings.Default("SftpPassword") = "adm-wrong"
        Try
            Using Form As New UtilitiesForm
                SetPrivate(Form, "LoadAKRegistrationSettingsObject", Settings)
                Assert.False(CBool(CallPrivate(Form, "UploadTheBackupFile", LocalFile)))
                Assert.Contains("Permission denied", CStr(GetPrivateField(Form, "ErrorMessage")))
                ' A server whose host key is not the one in the settings gets neither the password nor the file.
                VehicleStats.My.MySettings.Default("SftpPassword") = Password
                VehicleStats.My.MySettings.Default("SftpHostKeyFingerprint") = "SHA256:" & Convert.ToBase64String(New Byte(31) {}).TrimEnd("="c)
                Assert.False(CBool(CallPrivate(Form, "UploadTheBackupFile", LocalFile)))
                Assert.Contains("Key exchange negotiation failed", CStr(GetPrivateField(Form, "ErrorMessage")))
            End Using
        Finally
            VehicleStats.My.MySettings.Default("SftpPassword") = Password
            ' The fingerprint goes back to the default declared for the setting rather than to a
            ' saved value.
            VehicleStats.My.MySettings.Default("SftpHostKeyFingerprint") = VehicleStats.My.MySettings.Default.Properties("SftpHostKeyFingerprint").DefaultValue
        End Try
    End Sub

    ''' <summary>A second SQL Server stand-in with an allow-list plays Azure SQL; the firewall function's stand-in (8088) writes that list. IntroForm offers to register the address.</summary>
    <Fact>
    Public Sub BlockedAddressIsRegisteredThroughTheFirewallFunction()
        ' The environment variable overrides the fixed path, so the test and the server it starts
        ' share one allow-list file.
        Dim AllowList As String = If(Environment.GetEnvironmentVariable("VEHICLESTATS_ALLOW_LIST"), "/tmp/VehicleStats/allow-list.txt")
        ' The list starts empty, so the first IntroForm finds this machine's address blocked.
        File.WriteAllText(AllowList, "")
        Dim Root As New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        ' Walks up from the test binaries until it reaches the folder holding stubs, wherever the
        ' build put them.
        While Not Directory.Exists(Path.Combine(Root.FullName, "stubs"))
            Root = Root.Parent
        End While
        Dim StandIn As Process = Process.Start(New ProcessStartInfo("dotnet",
            """" & Path.Combine(Root.FullName, "stubs/SqlServerStandIn/bin/Release/net10.0/SqlServerStandIn.dll") & """ --port 14339" &
            " --pg ""Host=127.0.0.1;Port=5432;Username=vehiclestats;Password=vehiclestats;Database=vehiclestats""" &
            " --database VehicleStats --user vehiclestats --password vehiclestats --allow-list """ & AllowList & """") With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True})
        ' Reading both redirected streams asynchronously drains them, so the child process cannot
        ' stall on a full output pipe.
        StandIn.BeginOutputReadLine()
        StandIn.BeginErrorReadLine()
        Try
            ' Polls until the port accepts a TCP connection, then closes the probe at once.
            WaitFor(Function()
                        Try
                            Using Probe As New TcpClient("127.0.0.1", 14339)
                                Return True
                            End Using
                        Catch ex As SocketException
                            Return False
                        End Try
                    End Function, 60)
            ' Next year's holidays keep the start-up reminder from adding a dialog to the counts
            ' below.
            HolidaysOfNextYear()
            Dim Local As String = ConnectionString
            VehicleStats.My.MySettings.Default("VehicleStatsConnectionString") = New SqlConnectionStringBuilder(Local) With {.DataSource = "127.0.0.1,14339"}.ConnectionString
            Try
                ' A registration that the function refuses leaves the start closed.
                VehicleStats.My.MySettings.Default("FirewallFunctionKey") = "adm-wrong-key"
                Using Answers As New UserAnswers(), Form As New IntroForm
                    Form.Show()
                    ' At least three boxes must be answered on the refused path before its end
                    ' state is checked.
                    WaitFor(Function() Answers.Answered >= 3, 30)
                    Dim Settled As Date = Date.Now.AddSeconds(3)
                    ' The condition turns true only after the three-second pause, so this is a
                    ' plain wait that keeps pumping messages while late work settles.
                    WaitFor(Function() Date.Now > Settled, 10)
                    Assert.False(Form.ButtonEnter.Enabled OrElse Form.ButtonLoadMinistryData.Enabled OrElse Form.ButtonUtilities.Enabled)
                    ' The version label must match the window title, and the cursor must be back
                    ' to default, so the refused path left no wait state behind.
                    Assert.Equal(Form.Text, Form.VerNumber.Text)
                    Assert.Equal(Cursors.Default, Form.Cursor)
                End Using
                Assert.Equal("", File.ReadAllText(AllowList).Trim)

                ' With the function's key the address is registered and the start goes on.
                VehicleStats.My.MySettings.Default("FirewallFunctionKey") = "local-function-key"
                ' Cleared so the wait below can only end once this second form has loaded the
                ' settings.
                WorkingModule.SettingsObject = Nothing
                Using Answers As New UserAnswers(), Form As New IntroForm
                    Form.Show()
                    WaitFor(Function() WorkingModule.SettingsObject IsNot Nothing, 30)
                    ' Exactly two boxes on the accepted path, against at least three when the key
                    ' is refused.
                    Assert.Equal(2, Answers.Answered)
                    Assert.True(Form.ButtonEnter.Enabled AndAlso Form.ButtonLoadMinistryData.Enabled AndAlso Form.ButtonUtilities.Enabled)
                End Using
                Assert.Equal("127.0.0.1", File.ReadAllText(AllowList).Trim)
            Finally
                VehicleStats.My.MySettings.Default("VehicleStatsConnectionString") = Local
                ' Set to the test's key rather than restored from a saved value; the accepted path
                ' above uses the same key.
                VehicleStats.My.MySettings.Default("FirewallFunctionKey") = "local-function-key"
            End Try
        Finally
            ' Killed in Finally so a failed assertion does not leave the server holding its port
            ' for the next run.
            StandIn.Kill()
            StandIn.WaitForExit(10000)
        End Try
    End Sub

    <Fact>
    Public Sub AzureExportWritesTheDatabaseIntoItsFile()
        Dim Target As String = Path.Combine(Settings.BackupLocation, "adm_export", "adm_export.bacpac")
        Dim Source As New SqlConnectionStringBuilder(ConnectionString)
        Using Form As New UtilitiesForm
            ' The data source is reduced to the host name: a value of the form tcp:host,port loses
            ' its prefix and everything from the comma on.
            Assert.True(Form.ExportAzureSqlToBacpac(VehicleStats.My.MySettings.Default.SqlPackagePath, Source.DataSource.Replace("tcp:", "").Split(","c)(0),
                                                    Source.InitialCatalog, Source.UserID, Source.Password, Target))
        End Using
        ' A bacpac is a zip archive; the entry ending in .ConfigTable.tsv holds that table's rows,
        ' which must include the configured web address.
        Using Zip As ZipArchive = ZipFile.OpenRead(Target), Reader As New StreamReader(Zip.Entries.First(Function(z) z.FullName.EndsWith(".ConfigTable.tsv")).Open())
            Assert.Contains("http://127.0.0.1:16004/", Reader.ReadToEnd())
        End Using
        Directory.Delete(Path.GetDirectoryName(Target), True) ' with SqlPackage's diagnostics log
    End Sub

    <Fact>
    Public Sub GridIsExportedToExcelWithItsVisibleCellsAndColours()
        Dim Table As New DataTable
        Table.Columns.Add("ID", GetType(Integer))
        Table.Columns.Add("MAKE", GetType(String))
        Table.Columns.Add("Μεικτό Βάρος", GetType(Integer))
        Table.Rows.Add(1, "TOYOTA", 1565)
        Table.Rows.Add(2, "ΦΙΑΤ", 1400)
        Dim Target As String = Path.Combine(Path.GetTempPath(), "adm_grid.xlsx")
        ' The grid is placed on a shown form, because the binding creates its columns and rows
        ' only once the control is on screen.
        Using Form As New Form, Grid As New DataGridView With {.DataSource = Table, .Dock = DockStyle.Fill}
            Form.Controls.Add(Grid)
            Form.Show()
            Application.DoEvents()
            ' With ID hidden, MAKE becomes the sheet's first column and the third column stays
            ' empty.
            Grid.Columns("ID").Visible = False
            ' Grid row 1 is the second data row; under the header it lands on sheet row 3, where
            ' the colour is checked.
            Grid.Rows(1).Cells("MAKE").Style.BackColor = Drawing.Color.Yellow
            Assert.True(WorkingModule.ExportDataGridViewToExcel(Grid, Target, False))
        End Using
        Using Book As New XLWorkbook(Target)
            Dim Sheet As IXLWorksheet = Book.Worksheet(1)
            ' Numbers are compared through GetString, so 1565 is read back as the text "1565".
            Assert.Equal({"MAKE", "Μεικτό Βάρος", "TOYOTA", "1565", "ΦΙΑΤ", "1400"},
                         {Sheet.Cell(1, 1), Sheet.Cell(1, 2), Sheet.Cell(2, 1), Sheet.Cell(2, 2), Sheet.Cell(3, 1), Sheet.Cell(3, 2)}.Select(Function(c) c.GetString()))
            Assert.True(Sheet.Cell(1, 3).IsEmpty())
            Assert.Equal(XLColor.FromColor(Drawing.Color.Yellow), Sheet.Cell(3, 1).Style.Fill.BackgroundColor)
        End Using
    End Sub

    <Fact>
    Public Sub AllRevSheetReplacesTheAllRevRows()
        Dim Sheet As String = Path.Combine(Path.GetTempPath(), "adm_allrev.xlsx")
        Dim Csv As String = Path.Combine(Path.GetTempPath(), "adm_allrev.csv")
        ' Deleted first, so a CSV left by an earlier run cannot stand in for the one this run must
        ' write.
        File.Delete(Csv)
        Using Book As New XLWorkbook()
            Dim Ws As IXLWorksheet = Book.Worksheets.Add("Allrev")
            ' The extra Unknown column and a model that contains a comma check that the conversion
            ' drops unknown columns and keeps quoted commas intact.
            Dim Rows As Object()() = {New Object() {"ID", "COUNTRY", "FACTORY", "CODE", "TYPE", "MAKE", "MODEL", "RANGE", "CC", "Unknown"},
                                      New Object() {7001, "45", "12", "T01", "E", "TOYOTA", "YARIS", "YARIS", 1490, "x"},
                                      New Object() {7002, "45", "13", "T02", "E", "FIAT", "PANDA, CROSS", "PANDA", 1242, "y"}}
            For r As Integer = 0 To Rows.Length - 1
                For c As Integer = 0 To Rows(r).Length - 1
                    Ws.Cell(r + 1, c + 1).Value = XLCellValue.FromObject(Rows(r)(c))
                Next
            Next
            Book.SaveAs(Sheet)
        End Using
        ' The two paths are given to the file dialogs in order: the sheet to read first, then the
        ' CSV to write.
        Using Answers As New UserAnswers(Sheet, Csv), Form As New UtilitiesForm
            CallPrivate(Form, "ReadXLSConvert2CSV_Click", Form, EventArgs.Empty)
            ' Five dialogs: the two file dialogs and three message boxes.
            Assert.Equal(5, Answers.Answered)
        End Using
        Dim Loaded As DataTable = Query("SELECT ID, MAKE, MODEL, CC FROM Allrev ORDER BY ID")
        ' The second row comes back with "PANDA, CROSS" whole, so the comma did not split the
        ' field.
        Assert.Equal({"7001 TOYOTA YARIS 1490", "7002 FIAT PANDA, CROSS 1242"}, Loaded.Rows.Cast(Of DataRow)().Select(Function(r) String.Join(" ", r.ItemArray)))
    End Sub

    <Fact>
    Public Sub SevenClicksOnTheVersionRunTheAdminTasks()
        ' The row is removed first, so the value checked at the end can only come from the reset
        ' the clicks run.
        Query("DELETE FROM ModelAlteringRulesBasedOnFuel WHERE ID = 4")
        Using Answers As New UserAnswers(), Form As New IntroForm
            ' A PC that the start did not find in AdminRights stays out of admin mode; one that it found runs the tasks.
            For Each Admin As Boolean In {False, True}
                WorkingModule.IsAdmin = Admin
                For Click As Integer = 1 To 7
                    CallPrivate(Form, "VerNumber_Click", Form, EventArgs.Empty)
                Next
                Assert.Equal(If(Admin, 2, 0), Answers.Answered)
                Assert.Equal(Admin, WorkingModule.IsAdmin)
            Next
            ' The memo collects the task messages, beginning with the reset's success line and
            ' ending with the import messages.
            Assert.StartsWith("Η διαδικασία ResetModelAlteringRulesBasedOnFuelTable εκτελέσθηκε επιτυχώς.", Form.memo.Text)
            Assert.EndsWith(ProStartModule.Messagelog.Trim, Form.memo.Text.Trim)
        End Using
        Assert.Equal("T", Query("SELECT KodikosOximatos FROM ModelAlteringRulesBasedOnFuel WHERE ID = 4").Rows(0)(0))
        ' Both procedures must exist once the admin tasks have run.
        Assert.Equal(2, Query("SELECT COUNT(*) FROM INFORMATION_SCHEMA.ROUTINES WHERE ROUTINE_NAME IN (@p0, @p1)", "CreateXLSForGrapphReportSP", "InsertDataFromDailyTaxToAllRevsSP").Rows(0)(0))
    End Sub
End Class
