' Hosts admin utilities: it opens other dialogs, converts a chosen Excel file to CSV, and backs up
' the VehicleStats database and sends the file over SFTP. The backup click handler loads the
' settings, builds a timestamped file name in the backup folder, and then picks a path. When
' connected to Azure, it runs SqlPackage to export a .bacpac; otherwise it runs a T-SQL BACKUP
' over the local connection string. Either way it then uploads the file. The helpers report
' failure by returning False after writing the shared ErrorMessage field, which the caller puts
' into its message box. ImportBacpacToAzure runs the reverse SqlPackage action and keeps its own
' log file.
Imports System.Data.OleDb
Imports System.IO
Imports System.Text
Imports AKRegistrationClassLibrary
Imports System.Net.Mail
Imports Renci.SshNet
Imports AdvancedDataGridView
Imports System.Data.SqlClient

Public Class UtilitiesForm
    ''' <summary>
    ''' Replaced with freshly loaded settings on each backup click; UploadTheBackupFile reads
    ''' DownloadDir from it, so the settings must be loaded before any upload.
    ''' </summary>
    Private LoadAKRegistrationSettingsObject As New AKRegistrationSettingClass
    ''' <summary>
    ''' Shared failure text: each helper overwrites it on its failure paths instead of appending, so
    ''' it holds only the most recent error.
    ''' </summary>
    Private ErrorMessage = String.Empty
    Private Sub UtilitiesForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ToolTip.SetToolTip(ExitButton, "Exit Form")
        ' Both admin-only actions are enabled only when IsAdmin is True at load time.
        ReadXLSConvert2CSV.Enabled = IsAdmin
        UploadSQLTable.Enabled = IsAdmin
    End Sub
    Private Sub ExitButton_Click_1(sender As Object, e As EventArgs) Handles ExitButton.Click
        Me.Close()
    End Sub
    Private Sub ButtonCreateRules_Click(sender As Object, e As EventArgs) Handles ButtonCreateRules.Click
        ' Opens the rules dialog modally, with this form as its owner.
        Dim List As New CreateRulesForm(Nothing, -1, True)
        List.ShowDialog(Me)
    End Sub
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ReportingForm.ShowDialog()
    End Sub
    Private Sub ReadXLSConvert2CSV_Click(sender As Object, e As EventArgs) Handles ReadXLSConvert2CSV.Click

        Dim FullpathList As String = String.Empty
        Using ofd As New OpenFileDialog()
            ofd.Title = "Select Excel File"
            ofd.Filter = "Excel Files|*.xls;*.xlsx"
            If ofd.ShowDialog() <> DialogResult.OK Then Return
            ' Registers the code-page encodings before the workbook is read, so that legacy
            ' encodings are available to the Excel reading.
            System.Text.Encoding.RegisterProvider(System.Text.CodePagesEncodingProvider.Instance)
            Dim dt = ReadFirstSheetAsDataTable(ofd.FileName)
            Using sfd As New SaveFileDialog()
                sfd.Title = "Save CSV As"
                sfd.Filter = "CSV Files|*.csv"
                ' Suggests the source name with a .csv extension, e.g. "Report.xlsx" becomes
                ' "Report.csv".
                sfd.FileName = Path.GetFileNameWithoutExtension(ofd.FileName) & ".csv"
                If sfd.ShowDialog() <> DialogResult.OK Then Return

                ' Cancelling the save dialog returns before anything is written, even though the
                ' Excel file has already been read.
                WriteDataTableToCsv(dt, sfd.FileName, ","c)
                MessageBox.Show("Saved: " & sfd.FileName)
                ' The follow-up CSV processing runs only when the written file is actually
                ' present.
                If File.Exists(sfd.FileName) Then
                    SelectAllRevCSV(sfd.FileName)
                End If
            End Using
        End Using
    End Sub

    Private Sub buttonoximatadiagonismou_Click(sender As Object, e As EventArgs) Handles buttonoximatadiagonismou.Click
        AddNewCarForm.ShowDialog()
    End Sub

    Private Sub UploadSQLTable_Click(sender As Object, e As EventArgs) Handles UploadSQLTable.Click
        Dim DBNAME As String = "Azure"
        ' Reloading here means later edits to the settings take effect without reopening the form.
        LoadAKRegistrationSettingsObject = LoadAKRegistrationSettingsObject.LoadAKRegistrationSettings()
        If Directory.Exists(LoadAKRegistrationSettingsObject.BackupLocation) = False Then Directory.CreateDirectory(LoadAKRegistrationSettingsObject.BackupLocation)
        Dim BackupName As String = String.Empty
        Dim TheFullname As String = String.Empty
        If ISConnectedToAzure = True Then
            ' For example, a machine named "PC01" gives "pc01_" followed by a 14-digit
            ' yyyyMMddHHmmss stamp.
            BackupName = Environment.MachineName.ToLower.ToString & "_" & DateTime.Now.ToString("yyyyMMddHHmmss")
            ' In the Azure branch the bacpac is exported to and uploaded from the timestamped
            ' name with a .bacpac extension.
            TheFullname = Path.Combine(LoadAKRegistrationSettingsObject.BackupLocation, BackupName & ".bacpac")
        Else
            ' The local branch uses the same timestamped name but adds no extension. The SQL
            ' Server resolves this path when it writes the backup, and the upload then reads it
            ' locally, so the path has to point to the same file on both.
            BackupName = Environment.MachineName.ToLower.ToString & "_" & DateTime.Now.ToString("yyyyMMddHHmmss")
            TheFullname = Path.Combine(LoadAKRegistrationSettingsObject.BackupLocation, BackupName)
        End If
        Try
            ' Any exception is caught below and not rethrown, so the cursor reset after the Try
            ' always runs.
            Cursor.Current = Cursors.WaitCursor
            If ISConnectedToAzure = True Then
                ' The export is tried first, and the upload is attempted only if the export
                ' returned True.
                If ExportAzureSqlToBacpac("C:\Program Files\Microsoft SQL Server\170\DAC\bin\SqlPackage.exe", "sqlserver.example", "VehicleStats", "<AZURE_SQL_USER>", "<AZURE_SQL_PASSWORD>", TheFullname) Then
                    If UploadTheBackupFile(TheFullname) Then
                        MsgBox("Το αρχείο της βάσης " & DBNAME & " έχει αποσταλεί με επιτυχία.", MsgBoxStyle.Information, "Επιτυχία αποστολής")
                    Else
                        MsgBox("Το αρχείο της βάσης " & DBNAME & " δεν μπορεί να αποσταλεί λόγω " & vbCrLf & ErrorMessage.ToString, MsgBoxStyle.Exclamation, "Αποτυχία αποστολής")
                    End If
                Else
                    MsgBox("Αδυναμία δημιουργία αντιγράφου βάσης " & DBNAME & " λόγω " & vbCrLf & ErrorMessage.ToString(), MsgBoxStyle.Exclamation, "Αδυναμία δημιουργία αντιγράφου βάσης.")
                End If
            Else
                If BackupDatabase(TheFullname) Then
                    If UploadTheBackupFile(TheFullname) Then
                        MsgBox("Το αρχείο της βάσης έχει αποσταλεί με επιτυχία.", MsgBoxStyle.Information, "Επιτυχία αποστολής")
                    Else
                        MsgBox("Το αρχείο της βάσης δεν μπορεί να αποσταλεί λόγω " & vbCrLf & ErrorMessage.ToString, MsgBoxStyle.Exclamation, "Αποτυχία αποστολής")
                    End If
                Else
                    MsgBox("Αδυναμία δημιουργία αντιγράφου βάσης λόγω " & vbCrLf & ErrorMessage.ToString(), MsgBoxStyle.Exclamation, "Αδυναμία δημιουργία αντιγράφου βάσης.")
                End If
            End If
        Catch ex As Exception
            MsgBox("Αδυναμία εκτέλεσης εντολής λόγω " & vbCrLf & ex.Message, MsgBoxStyle.Exclamation, "Σφάλμα")
        End Try
        Cursor.Current = Cursors.Default
    End Sub
    ''' <summary>
    ''' Runs a full backup of VehicleStats on the server named by the connection string. Returns
    ''' True only when the command completes; otherwise it returns False with the exception text in
    ''' ErrorMessage.
    ''' </summary>
    Public Function BackupDatabase(backupPath As String) As Boolean
        Try

            Dim sql As String =
            "BACKUP DATABASE [VehicleStats] TO DISK = @backupPath WITH INIT, STATS = 10;"
            Using conn As New SqlConnection(My.Settings.VehicleStatsConnectionString)
                Using cmd As New SqlCommand(sql, conn)
                    ' The path is passed as a parameter rather than concatenated into the SQL;
                    ' Nothing becomes an empty string.
                    cmd.Parameters.AddWithValue("@backupPath", If(backupPath, String.Empty))
                    conn.Open()
                    cmd.CommandTimeout = 0 ' unlimited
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
    ''' Runs SqlPackage with the Import action to load a .bacpac into the target server. It logs the
    ''' start, output and outcome to a timestamped file and returns True only for exit code 0.
    ''' </summary>
    Public Function ImportBacpacToAzure(
    ByVal sqlPackageExe As String,
    ByVal serverName As String,
    ByVal databaseName As String,
    ByVal userName As String,
    ByVal password As String,
    ByVal sourceBacpacPath As String,
    Optional ByVal logDirectory As String = Nothing
) As Boolean

        Dim logPath As String = ""

        Try
            ' --- Validations ---
            If Not System.IO.File.Exists(sqlPackageExe) Then
                ErrorMessage = "SqlPackage.exe not found: " & sqlPackageExe
                Return False
            End If

            If Not System.IO.File.Exists(sourceBacpacPath) Then
                ErrorMessage = "BACPAC file not found: " & sourceBacpacPath
                Return False
            End If

            If String.IsNullOrWhiteSpace(logDirectory) Then
                ' With no log folder given, the log goes next to the bacpac, e.g. "D:\B\db.bacpac"
                ' logs into "D:\B".
                logDirectory = System.IO.Path.GetDirectoryName(sourceBacpacPath)
            End If

            If Not System.IO.Directory.Exists(logDirectory) Then
                System.IO.Directory.CreateDirectory(logDirectory)
            End If

            ' Log file for SqlPackage output / errors
            logPath = System.IO.Path.Combine(
            logDirectory,
            String.Format("SqlPackage_Import_{0}_{1:yyyyMMdd_HHmmss}.log",
                          databaseName,
                          DateTime.Now))

            ' --- Build command-line arguments for IMPORT ---
            Dim args As New System.Text.StringBuilder()

            args.Append("/Action:Import ")
            ' Produces a server argument such as "tcp:myserver,1433", forcing TCP on port 1433.
            args.Append("/TargetServerName:""tcp:" & serverName & ",1433"" ")
            args.Append("/TargetDatabaseName:""" & databaseName & """ ")
            args.Append("/TargetUser:""" & userName & """ ")
            args.Append("/TargetPassword:""" & password & """ ")
            args.Append("/SourceFile:""" & sourceBacpacPath & """ ")

            ' Remove timeouts (work just like SSMS CLI)
            args.Append("/p:CommandTimeout=0 ")

            ' --- Start SqlPackage ---
            System.IO.File.AppendAllText(
            logPath,
            "=== SqlPackage Import Started ===" & vbCrLf &
            "Time: " & DateTime.Now & vbCrLf &
            "Server: " & serverName & vbCrLf &
            "Database: " & databaseName & vbCrLf &
            "Source: " & sourceBacpacPath & vbCrLf &
            "Exe: " & sqlPackageExe & vbCrLf &
            "Arguments: " & vbCrLf & args.ToString().Replace("/TargetPassword:""" & password & """ ", "/TargetPassword:""****"" ") & vbCrLf & vbCrLf
        )

            Dim psi As New System.Diagnostics.ProcessStartInfo()
            psi.FileName = sqlPackageExe
            psi.Arguments = args.ToString()
            psi.UseShellExecute = False
            psi.RedirectStandardOutput = True
            psi.RedirectStandardError = True
            psi.CreateNoWindow = True

            Dim stdOut As String = ""
            Dim stdErr As String = ""
            Dim exitCode As Integer

            Using proc As System.Diagnostics.Process = System.Diagnostics.Process.Start(psi)
                ' Stderr is drained asynchronously while stdout is read synchronously. If both
                ' were read synchronously, a full stderr pipe could block the child while this
                ' thread waits on stdout.
                Dim stdErrTask As Task(Of String) = proc.StandardError.ReadToEndAsync()
                stdOut = proc.StandardOutput.ReadToEnd()
                ' Wait unlimited to be like SSMS CLI
                proc.WaitForExit()

                ' The process has exited by now, so the stderr read has reached the end of the
                ' stream and Result returns at once.
                stdErr = stdErrTask.Result
                exitCode = proc.ExitCode
            End Using

            ' Log output
            System.IO.File.AppendAllText(
            logPath,
            "=== Process Completed ===" & vbCrLf &
            "ExitCode: " & exitCode & vbCrLf &
            "--- STDOUT ---" & vbCrLf & stdOut & vbCrLf &
            "--- STDERR ---" & vbCrLf & stdErr & vbCrLf
        )

            ' Any nonzero exit code counts as failure, and the message points to the log rather
            ' than repeating the output.
            If exitCode <> 0 Then
                ErrorMessage =
                "SqlPackage Import failed." & vbCrLf &
                "ExitCode: " & exitCode & vbCrLf &
                "Log file: " & logPath
                Return False
            End If

            ' Success - optional log note
            System.IO.File.AppendAllText(logPath, "=== Import completed successfully ===" & vbCrLf)

            Return True

        Catch ex As Exception
            ' logPath is still empty only if the exception came before the log name was built, so
            ' there is no file to append to.
            If Not String.IsNullOrEmpty(logPath) Then
                System.IO.File.AppendAllText(
                logPath,
                "=== EXCEPTION ===" & vbCrLf & ex.ToString() & vbCrLf
            )
            End If

            ErrorMessage = "Exception at ImportBacpacToAzure" & vbTab & ex.Message & vbCrLf &
                       "Log file: " & logPath
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Exports the database through SqlPackage to a .bacpac at the given path. It returns True only
    ''' when the tool exits with 0 and the file exists afterwards; every failure sets ErrorMessage
    ''' and returns False.
    ''' </summary>
    Public Function ExportAzureSqlToBacpac(ByVal sqlPackageExe As String, ByVal serverName As String, ByVal databaseName As String, ByVal userName As String, ByVal password As String, ByVal targetBacpacPath As String) As Boolean
        Try
            ' --- Validate tool exists ---
            If String.IsNullOrWhiteSpace(sqlPackageExe) OrElse Not System.IO.File.Exists(sqlPackageExe) Then
                ErrorMessage = "SqlPackage.exe not found: " & sqlPackageExe
                Return False
            End If

            ' --- Validate / prepare target ---
            If String.IsNullOrWhiteSpace(targetBacpacPath) Then
                ErrorMessage = "Target path is empty."
                Return False
            End If

            ' Force FULL path (avoids weird relative working dir issues)
            targetBacpacPath = System.IO.Path.GetFullPath(targetBacpacPath)

            Dim targetDir As String = System.IO.Path.GetDirectoryName(targetBacpacPath)
            ' GetDirectoryName yields no folder for a root such as "C:\", which is rejected here.
            If String.IsNullOrWhiteSpace(targetDir) Then
                ErrorMessage = "Invalid target path: " & targetBacpacPath
                Return False
            End If

            If Not System.IO.Directory.Exists(targetDir) Then
                System.IO.Directory.CreateDirectory(targetDir)
            End If

            ' If file exists, remove it so a failed export isn't "ok"
            If System.IO.File.Exists(targetBacpacPath) Then
                System.IO.File.Delete(targetBacpacPath)
            End If

            ' --- Diagnostics file (tool will also write here) ---
            Dim diagFile As String = System.IO.Path.Combine(
            targetDir,
            "SqlPackage_" & DateTime.Now.ToString("yyyyMMdd_HHmmss") & ".log"
        )

            ' --- Build arguments ---
            Dim args As New System.Text.StringBuilder()

            args.Append("/Action:Export ")
            args.Append("/SourceServerName:""tcp:" & serverName & ",1433"" ")
            args.Append("/SourceDatabaseName:""" & databaseName & """ ")
            args.Append("/SourceUser:""" & userName & """ ")
            args.Append("/SourcePassword:""" & password & """ ")
            args.Append("/TargetFile:""" & targetBacpacPath & """ ")
            ' SqlPackage writes its own detailed diagnostics to this file, independent of the
            ' output captured below.
            args.Append("/DiagnosticsFile:""" & diagFile & """ ")

            ' Remove timeouts completely
            args.Append("/p:CommandTimeout=0 ")

            Dim psi As New System.Diagnostics.ProcessStartInfo()
            psi.FileName = sqlPackageExe
            psi.Arguments = args.ToString()

            ' Set working directory to the target folder (helps when target is in C:\Backups)
            psi.WorkingDirectory = targetDir

            psi.UseShellExecute = False
            psi.RedirectStandardOutput = True
            psi.RedirectStandardError = True
            psi.CreateNoWindow = True

            Dim stdOut As String = ""
            Dim stdErr As String = ""

            Using proc As System.Diagnostics.Process = System.Diagnostics.Process.Start(psi)
                ' Stderr is drained asynchronously while stdout is read, as in the import, so
                ' neither pipe can fill and stall the tool.
                Dim stdErrTask As Task(Of String) = proc.StandardError.ReadToEndAsync()
                stdOut = proc.StandardOutput.ReadToEnd()
                proc.WaitForExit()

                stdErr = stdErrTask.Result

                If proc.ExitCode <> 0 Then
                    ' The message carries the exit code, the target path, the diagnostics path and
                    ' both captured streams.
                    ErrorMessage = "SqlPackage Export failed. ExitCode=" & proc.ExitCode & vbCrLf &
                               "Target: " & targetBacpacPath & vbCrLf &
                               "Diag: " & diagFile & vbCrLf &
                               stdOut & vbCrLf & stdErr
                    Return False
                End If
            End Using

            ' Verify the file really exists now
            If Not System.IO.File.Exists(targetBacpacPath) Then
                ErrorMessage = "SqlPackage finished but the .bacpac was NOT created." & vbCrLf &
                           "Target: " & targetBacpacPath & vbCrLf &
                           "Diag: " & diagFile & vbCrLf &
                           stdOut & vbCrLf & stdErr
                Return False
            End If

            Return True

        Catch ex As Exception
            ' Unlike the other helpers, this one records ex.ToString, which includes the stack
            ' trace.
            ErrorMessage = "Exception at ExportAzureSqlToBacpac" & vbTab & ex.ToString
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Connects with the host, port and account from My.Settings and uploads one file into the
    ''' settings' DownloadDir folder. It returns the uploader's result, or False with ErrorMessage
    ''' set if an exception is thrown.
    ''' </summary>
    Private Function UploadTheBackupFile(ByVal FullPath As String) As Boolean
        Dim Success As Boolean = True
        Try
            ' The SFTP server and its account are read from the settings.
            Dim uploader As New SftpUploaderClass(My.Settings.SftpHost, My.Settings.SftpPort, My.Settings.SftpUser, My.Settings.SftpPassword)

            ' Upload single file
            Success = uploader.UploadSingleFile(FullPath, "/" & LoadAKRegistrationSettingsObject.DownloadDir & "/" & Path.GetFileName(FullPath))
        Catch ex As Exception
            Success = False
            ErrorMessage = "Exception at UploadTheBackupFile " & vbTab & ex.Message & vbCrLf
        End Try
        Return Success
    End Function
End Class
