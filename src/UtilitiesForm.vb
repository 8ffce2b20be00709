' Hosts a utilities window that opens other dialogs, converts the first sheet of an Excel workbook
' to CSV and imports it, and backs up the VehicleStats database. The backup route depends on
' ISConnectedToAzure. When it is set, SqlPackage exports a .bacpac into the configured backup
' folder. Otherwise a SQL Server BACKUP DATABASE writes the file and it is then sent over SFTP.
' The helper functions report failure by returning False and writing text into the shared
' ErrorMessage field, which the upload handler then puts into its message boxes.
Imports System.Data.SqlClient
Imports System.Text

Public Class UtilitiesForm


    ''' <summary>
    ''' Holds the registration settings; the upload handler replaces it with a freshly loaded copy
    ''' before reading BackupLocation and DownloadDir.
    ''' </summary>
    Private LoadAKRegistrationSettingsObject As New AKRegistrationClassLibrary.AKRegistrationSettingClass
    ''' <summary>
    ''' Declared without a type, so it is an Object holding the last failure text; it is written
    ''' only on failure paths of the helper functions below.
    ''' </summary>
    Private ErrorMessage = String.Empty

    Private Sub UtilitiesForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ToolTip.SetToolTip(Me.ExitButton, "Exit Form")
        ' The Excel import and the database backup are available only to administrators; every
        ' other button stays enabled for all users.
        ReadXLSConvert2CSV.Enabled = WorkingModule.IsAdmin
        UploadSQLTable.Enabled = WorkingModule.IsAdmin
    End Sub

    Private Sub ExitButton_Click_1(sender As Object, e As EventArgs) Handles ExitButton.Click
        Me.Close()
    End Sub

    Private Sub ButtonCreateRules_Click(sender As Object, e As EventArgs) Handles ButtonCreateRules.Click
        ' The Using block disposes this dialog when it closes, unlike the default form instances
        ' shown by the other buttons.
        Using frm As New CreateRulesForm(Nothing, -1, True)
            frm.ShowDialog(Me)
        End Using
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ReportingForm.ShowDialog()
    End Sub

    Private Sub ReadXLSConvert2CSV_Click(sender As Object, e As EventArgs) Handles ReadXLSConvert2CSV.Click
        Dim iEtos = String.Empty
        Using ofd As New OpenFileDialog With {.Title = "Select Excel File", .Filter = "Excel Files|*.xls;*.xlsx"}
            If ofd.ShowDialog() <> DialogResult.OK Then Exit Sub

            ' On modern .NET the legacy code page encodings used by older .xls files are not
            ' available until this provider is registered, so it must come before the workbook is
            ' read.
            System.Text.Encoding.RegisterProvider(System.Text.CodePagesEncodingProvider.Instance)
            ' Only the first worksheet is read; any other sheets in the workbook are ignored.
            Dim Dt As Data.DataTable = WorkingModule.ReadFirstSheetAsDataTable(ofd.FileName)

            ' The suggested name keeps the workbook's base name, so "Sales.xlsx" is offered as
            ' "Sales.csv".
            Using sfd As New SaveFileDialog With {
                .Title = "Save CSV As",
                .Filter = "CSV Files|*.csv",
                .FileName = IO.Path.GetFileNameWithoutExtension(ofd.FileName) & ".csv"
            }
                ' Cancelling the save dialog leaves without writing anything; the Using blocks
                ' still dispose both dialogs.
                If sfd.ShowDialog() <> DialogResult.OK Then Exit Sub

                ' Writes the CSV with a comma separator, which is the format the import routine
                ' below then reads.
                WorkingModule.WriteDataTableToCsv(Dt, sfd.FileName, ","c)
                MessageBox.Show("Saved: " & sfd.FileName)
                ' The import runs only when the CSV really exists on disk after writing.
                If (System.IO.File.Exists(sfd.FileName)) Then
                    ImportALLRevModule.SelectAllRevCSV(sfd.FileName)


                End If


            End Using
        End Using
    End Sub

    Private Sub buttonoximatadiagonismou_Click(sender As Object, e As EventArgs) Handles buttonoximatadiagonismou.Click
        AddNewCarForm.ShowDialog()
    End Sub

    Private Sub UploadSQLTable_Click(sender As Object, e As EventArgs) Handles UploadSQLTable.Click

        Dim MDBFilename As String = "VehicleStats"

        ' Reloads the settings on every click so a changed backup location or download folder is
        ' picked up without reopening the form.
        LoadAKRegistrationSettingsObject = LoadAKRegistrationSettingsObject.LoadAKRegistrationSettings

        'δημιουργία  φακελου αντιγράφου ασφαλείας

        If Not IO.Directory.Exists(LoadAKRegistrationSettingsObject.BackupLocation) Then
            ' CreateDirectory also creates any missing parent folders of the backup location.
            Call IO.Directory.CreateDirectory(LoadAKRegistrationSettingsObject.BackupLocation)
        End If


        'Ονομασία αντιγράφου ασφαλείας
        Dim BackUpFileName = Environment.MachineName.ToLower & "_" & DateTime.Now.ToString("yyyyMMddHHmmss") & ".bacpac"




        'Φάκελος που θα γραφτεί ο δίσκος

        Dim BackUpDir = LoadAKRegistrationSettingsObject.BackupLocation

        If Not IO.Directory.Exists(BackUpDir) Then
            Call IO.Directory.CreateDirectory(BackUpDir)
        End If


        'Ονομασία πλήρους αντιγράφου ασφαλείας 

        Dim bckName As String
        ' On Azure the export name is the fixed "VehicleStats", so each export replaces the
        ' previous file. A local backup instead gets the lower-cased machine name, an underscore,
        ' a 14-digit timestamp and ".bacpac", e.g. machine "OFFICE-PC" gives "office-pc_" followed
        ' by the timestamp.
        If ISConnectedToAzure AndAlso Not String.IsNullOrEmpty(MDBFilename) Then
            bckName = IO.Path.GetFileName(MDBFilename)
        Else
            bckName = BackUpFileName ' local export
        End If

        Dim bckLocation As String = IO.Path.Combine(BackUpDir, bckName)

        Try

            ' The wait cursor is reset after the Try block; because every exception is caught
            ' here, the reset runs on success and failure alike.
            Cursor.Current = Cursors.WaitCursor

            If ISConnectedToAzure Then
                ' The server name, database, user and password for SqlPackage are all taken from
                ' the same connection string the application uses.
                Dim Source As New SqlConnectionStringBuilder(My.Settings.VehicleStatsConnectionString)
                ' The data source is reduced to the bare host:
                ' "tcp:myserver.database.windows.net,1433" becomes
                ' "myserver.database.windows.net,1433" and then "myserver.database.windows.net".
                ' ExportAzureSqlToBacpac adds the "tcp:" prefix and port 1433 back.
                If ExportAzureSqlToBacpac(
                            My.Settings.SqlPackagePath,
                            Source.DataSource.Replace("tcp:", "").Split(","c)(0),
                            Source.InitialCatalog,
                            Source.UserID,
                            Source.Password,
                            bckLocation) Then

                    MsgBox(
                        "Το αρχείο της βάσης " & MDBFilename & " έχει παραχθεί με επιτυχία." & vbCrLf & vbCrLf & bckLocation & vbCrLf,
                        MsgBoxStyle.Information, "Επιτυχία αποστολής")

                Else

                    MsgBox(
                        "Το αρχείο της βάσης " & MDBFilename & " δεν μπορεί να παραχθεί λόγω " & vbCrLf & ErrorMessage.ToString(),
                        MsgBoxStyle.Exclamation, "Αποτυχία αποστολής")
                End If

            Else

                ' Local route: the upload is attempted only after the backup succeeded, and each
                ' failure shows the text the failing helper left in ErrorMessage.
                If BackupDatabase(bckLocation) Then

                    If UploadTheBackupFile(bckLocation) Then

                        MsgBox(
                            "Το αρχείο της βάσης έχει αποσταλεί με επιτυχία.",
                            MsgBoxStyle.Information, "Επιτυχία αποστολής")

                    Else

                        MsgBox(
                            "Το αρχείο της βάσης δεν μπορεί να αποσταλεί λόγω " & vbCrLf & ErrorMessage.ToString(),
                            MsgBoxStyle.Exclamation, "Αποτυχία αποστολής")
                    End If

                Else

                    MsgBox(
                        "Αδυναμία δημιουργία αντιγράφου βάσης λόγω " & vbCrLf & ErrorMessage.ToString(),
                        MsgBoxStyle.Exclamation, "Αδυναμία δημιουργία αντιγράφου βάσης.")
                End If

            End If

        Catch ex As Exception

            ' Reached only by exceptions raised outside the helpers, since each helper catches its
            ' own exceptions and returns False.
            MsgBox(
                "Αδυναμία εκτέλεσης εντολής λόγω " & vbCrLf & ex.Message,
                MsgBoxStyle.Exclamation, "Σφάλμα")
        End Try

        Cursor.Current = Cursors.Default

    End Sub


    ''' <summary>
    ''' Runs a native SQL Server backup of the VehicleStats database. The path is resolved by the
    ''' SQL Server service on its own machine, not by this client. INIT overwrites any backup sets
    ''' already in that file, and STATS=10 reports progress every ten percent.
    ''' </summary>
    Public Function BackupDatabase(backupPath As String) As Boolean

        Try

            Dim commandText As String =
          "BACKUP DATABASE [VehicleStats] " &
          "TO DISK = @backupPath " &
          "WITH INIT, STATS = 10;"

            Using con As New SqlConnection(My.Settings.VehicleStatsConnectionString)
                Using cmd As New SqlCommand(commandText, con)
                    ' The target path is passed as a parameter rather than concatenated into the
                    ' statement.
                    cmd.Parameters.AddWithValue("@backupPath", backupPath)
                    con.Open()
                    ' A timeout of zero lets the backup run as long as it needs; it is set before
                    ' execution, so setting it after Open still takes effect.
                    cmd.CommandTimeout = 0
                    cmd.ExecuteNonQuery()
                End Using
            End Using

            Return True

        Catch ex As Exception
            ErrorMessage = "Exception at BackupDatabase " & vbTab & ex.Message & vbCrLf
            Return False
        End Try

    End Function





    ''' <summary>
    ''' Imports a .bacpac into a database with SqlPackage and writes a timestamped log per run next
    ''' to the source file or into logDirectory. The arguments are written to the log with the
    ''' password masked, then SqlPackage runs with both output streams captured. Any non-zero exit
    ''' code or exception returns False, with the log path in ErrorMessage.
    ''' </summary>
    Public Function ImportBacpacToAzure(
        sqlPackageExe As String,
        serverName As String,
        databaseName As String,
        userName As String,
        password As String,
        sourceBacpacPath As String,
        Optional logDirectory As String = Nothing
    ) As Boolean

        Dim logFilePath As String = ""

        Try
            If Not IO.File.Exists(sqlPackageExe) Then
                ErrorMessage = "SqlPackage.exe not found: " & sqlPackageExe
                Return False
            End If

            If Not IO.File.Exists(sourceBacpacPath) Then
                ErrorMessage = "BACPAC file not found: " & sourceBacpacPath
                Return False
            End If

            If String.IsNullOrWhiteSpace(logDirectory) Then
                logDirectory = IO.Path.GetDirectoryName(sourceBacpacPath)
            End If

            If Not IO.Directory.Exists(logDirectory) Then
                IO.Directory.CreateDirectory(logDirectory)
            End If

            ' For database "VehicleStats" the log is named "SqlPackage_Import_VehicleStats_"
            ' followed by a date_time stamp and ".log".
            logFilePath = IO.Path.Combine(
            logDirectory,
            String.Format("SqlPackage_Import_{0}_{1:yyyyMMdd_HHmmss}.log",
                          databaseName, DateTime.Now))

            Dim sb As New StringBuilder()
            sb.Append("/Action:Import ")
            sb.Append("/TargetServerName:""tcp:" & serverName & ",1433"" ")
            sb.Append("/TargetDatabaseName:""" & databaseName & """ ")
            sb.Append("/TargetUser:""" & userName & """ ")
            sb.Append("/TargetPassword:""" & password & """ ")
            sb.Append("/SourceFile:""" & sourceBacpacPath & """ ")
            sb.Append("/p:CommandTimeout=0 ")

            ' Replaces the exact password segment of the argument string with "****" before
            ' logging, so the log never holds the plain password.
            IO.File.AppendAllText(logFilePath,
            "=== SqlPackage Import Started ===" & vbCrLf &
            "Time: " & DateTime.Now & vbCrLf &
            "Server: " & serverName & vbCrLf &
            "Database: " & databaseName & vbCrLf &
            "Source: " & sourceBacpacPath & vbCrLf &
            "Exe: " & sqlPackageExe & vbCrLf &
            "Arguments: " & vbCrLf &
            sb.ToString().Replace("/TargetPassword:""" & password & """", "/TargetPassword:""****""") & vbCrLf & vbCrLf)

            Dim psi As New ProcessStartInfo With {
            .FileName = sqlPackageExe,
            .Arguments = sb.ToString(),
            .UseShellExecute = False,
            .RedirectStandardOutput = True,
            .RedirectStandardError = True,
            .CreateNoWindow = True
        }

            Dim stdOut As String = ""
            Dim stdErr As String = ""
            Dim exitCode As Integer

            Using proc As Process = Process.Start(psi)
                ' Standard error is drained asynchronously while standard output is read
                ' synchronously. This keeps either pipe from filling up and blocking SqlPackage,
                ' which could happen if the streams were read one after the other.
                Dim stdErrTask = proc.StandardError.ReadToEndAsync()
                stdOut = proc.StandardOutput.ReadToEnd()
                proc.WaitForExit()
                stdErr = stdErrTask.Result
                exitCode = proc.ExitCode
            End Using

            IO.File.AppendAllText(logFilePath,
            "=== Process Completed ===" & vbCrLf &
            "ExitCode: " & exitCode & vbCrLf &
            "--- STDOUT ---" & vbCrLf &
            stdOut & vbCrLf &
            "--- STDERR ---" & vbCrLf &
            stdErr & vbCrLf)

            ' SqlPackage signals failure through a non-zero exit code; the full output is already
            ' in the log, so the message only points to it.
            If exitCode <> 0 Then
                ErrorMessage =
                "SqlPackage Import failed." & vbCrLf &
                "ExitCode: " & exitCode & vbCrLf &
                "Log file: " & logFilePath

                Return False
            End If

            IO.File.AppendAllText(logFilePath,
            "=== Import completed successfully ===" & vbCrLf)

            Return True

        Catch ex As Exception
            ' If the failure came before the log path was built, there is no log to append to.
            If Not String.IsNullOrEmpty(logFilePath) Then
                IO.File.AppendAllText(logFilePath,
                "=== EXCEPTION ===" & vbCrLf &
                ex.ToString() & vbCrLf)
            End If

            ErrorMessage = "Exception at ImportBacpacToAzure" & vbTab & ex.Message & vbCrLf &
                       "Log file: " & logFilePath
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Exports a database to a .bacpac with SqlPackage. It validates and normalises the target
    ''' path, creates its folder and deletes any existing file. SqlPackage then runs with a
    ''' diagnostics log placed beside the target. Success needs both a zero exit code and the target
    ''' file present afterwards.
    ''' </summary>
    Public Function ExportAzureSqlToBacpac(
    sqlPackageExe As String,
    serverName As String,
    databaseName As String,
    userName As String,
    password As String,
    targetBacpacPath As String
) As Boolean

        Try
            ' Basic validations
            If String.IsNullOrWhiteSpace(sqlPackageExe) OrElse Not IO.File.Exists(sqlPackageExe) Then
                ErrorMessage = "SqlPackage.exe not found: " & sqlPackageExe
                Return False
            End If

            If String.IsNullOrWhiteSpace(targetBacpacPath) Then
                ErrorMessage = "Target path is empty."
                Return False
            End If

            ' Normalize path
            targetBacpacPath = IO.Path.GetFullPath(targetBacpacPath)

            'Φάκελος
            Dim targetDir As String = IO.Path.GetDirectoryName(targetBacpacPath)
            ' GetDirectoryName gives Nothing for a root path, which is rejected here.
            If String.IsNullOrWhiteSpace(targetDir) Then
                ErrorMessage = "Invalid target path: " & targetBacpacPath
                Return False
            End If

            If Not IO.Directory.Exists(targetDir) Then
                IO.Directory.CreateDirectory(targetDir)
            End If

            'Το export δεν επιτρέπει overwrite 
            If IO.File.Exists(targetBacpacPath) Then
                ' An existing file at the target is removed first, since the export will not
                ' overwrite it.
                IO.File.Delete(targetBacpacPath)
            End If

            'δημιουργησε log
            Dim logPath As String = IO.Path.Combine(targetDir, "SqlPackage_" & DateTime.Now.ToString("yyyyMMdd_HHmmss") & ".log")

            'Arguments
            Dim sb As New StringBuilder()
            sb.Append("/Action:Export ")
            sb.Append("/SourceServerName:""tcp:" & serverName & ",1433"" ")
            sb.Append("/SourceDatabaseName:""" & databaseName & """ ")
            sb.Append("/SourceUser:""" & userName & """ ")
            sb.Append("/SourcePassword:""" & password & """ ")
            sb.Append("/TargetFile:""" & targetBacpacPath & """ ")
            ' SqlPackage writes its own diagnostics to this log; its path is included in every
            ' failure message.
            sb.Append("/DiagnosticsFile:""" & logPath & """ ")
            sb.Append("/p:CommandTimeout=0 ")

            Dim psi As New ProcessStartInfo()
            psi.FileName = sqlPackageExe
            psi.Arguments = sb.ToString()
            psi.WorkingDirectory = targetDir
            psi.UseShellExecute = False
            psi.RedirectStandardOutput = True
            psi.RedirectStandardError = True
            psi.CreateNoWindow = True

            Dim stdout As String = ""
            Dim stderr As String = ""

            ' The same stream-draining pattern as the import, so large SqlPackage output cannot
            ' stall the process.
            Using p As Process = Process.Start(psi)
                Dim stderrTask = p.StandardError.ReadToEndAsync()
                stdout = p.StandardOutput.ReadToEnd()
                p.WaitForExit()
                stderr = stderrTask.Result

                If p.ExitCode <> 0 Then
                    ErrorMessage = "SqlPackage Export failed. ExitCode=" & p.ExitCode &
                               vbCrLf & "Target: " & targetBacpacPath &
                               vbCrLf & "Diag: " & logPath &
                               vbCrLf & stdout & vbCrLf & stderr
                    Return False
                End If
            End Using

            ' A zero exit code alone is not trusted; the target file must also exist.
            If Not IO.File.Exists(targetBacpacPath) Then
                ErrorMessage = "SqlPackage finished but the .bacpac was NOT created." &
                           vbCrLf & "Target: " & targetBacpacPath &
                           vbCrLf & "Diag: " & logPath &
                           vbCrLf & stdout & vbCrLf & stderr
                Return False
            End If

            Return True

        Catch ex As Exception
            ' Uses ex.ToString(), so this message includes the stack trace, unlike the other
            ' helpers.
            ErrorMessage = "Exception at ExportAzureSqlToBacpac" & vbTab & ex.ToString()
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Sends the file over SFTP using host, port and credentials from application settings. The
    ''' remote folder is DownloadDir with a leading slash, e.g. "backups" becomes "/backups". An
    ''' exception sets ErrorMessage and returns False; otherwise the uploader's own result is
    ''' returned.
    ''' </summary>
    Private Function UploadTheBackupFile(FullPath As String) As Boolean
        Dim result = True
        Try
            Dim oSSHUploader As New SftpUploaderClass(My.Settings.SftpHost, My.Settings.SftpPort, My.Settings.SftpUser, My.Settings.SftpPassword)

            result = oSSHUploader.UploadSingleFile(FullPath, "/" & LoadAKRegistrationSettingsObject.DownloadDir)

        Catch ex As Exception
            result = False
            ErrorMessage = "Exception at UploadTheBackupFile " & vbTab & ex.Message & vbCrLf
        End Try
        Return result

    End Function

    ''' <summary>
    ''' This button and those below open the default instance of each form modally; the shown code
    ''' does not dispose them.
    ''' </summary>
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        LibraryForm.ShowDialog()
    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        VersionVaultForm.ShowDialog()
    End Sub

    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click
        UnderContructionForm.ShowDialog()
    End Sub

    Private Sub ButtonVacations_Click(sender As Object, e As EventArgs) Handles ButtonVacations.Click
        VacationsForm.ShowDialog()
    End Sub

    Private Sub ButtonSegment_Click(sender As Object, e As EventArgs) Handles ButtonSegment.Click
        SegmentationForm.ShowDialog()
    End Sub
End Class
