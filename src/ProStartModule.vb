Imports System.Data.SqlClient
Imports System.IO
Imports System.IO.Compression
Imports Renci.SshNet

''' <summary>
''' Admin task of IntroForm: fetches the newest database backup that UtilitiesForm's backup job has put in
''' the SFTP server's DownloadDir folder, and restores it into [VehicleStats]. Every step adds a line to Messagelog.
''' </summary>
Module ProStartModule
    Public Messagelog As String = String.Empty

    ' The backup job names its files *.bacpac (a native backup, UtilitiesForm.BackupDatabase); .bak and .zip are also taken.
    Private ReadOnly BackupExtensions As String() = {".bacpac", ".bak", ".zip"}

    Private Sub AddToLog(ByVal text As String)
        Messagelog &= DateTime.Now.ToString("HH:mm:ss") & " " & text & vbCrLf
    End Sub

    ''' <summary>
    ''' allrevExists = True (the tables are already there): the backup is loaded only when it is newer than the
    ''' copy already in BackupLocation, i.e. a file of that name and size is not there yet.
    ''' allrevExists = False (empty or missing database): the newest backup is always loaded, reusing the
    ''' local copy when there is one.
    ''' </summary>
    Public Sub DownloadExtractAndLoadToSQL(ByVal allrevExists As Boolean)
        Messagelog = String.Empty
        Dim DownloadedNow As String = String.Empty
        Try
            Dim Settings = New AKRegistrationClassLibrary.AKRegistrationSettingClass().LoadAKRegistrationSettings()
            If String.IsNullOrWhiteSpace(Settings.DownloadDir) OrElse String.IsNullOrWhiteSpace(Settings.BackupLocation) Then
                AddToLog("Δεν βρέθηκαν οι ρυθμίσεις DownloadDir / BackupLocation. " & Settings.ErrorMessage)
                Exit Sub
            End If
            If Not Directory.Exists(Settings.BackupLocation) Then Directory.CreateDirectory(Settings.BackupLocation)

            Dim RemoteDir As String = "/" & Settings.DownloadDir.Trim("/"c)
            AddToLog("Αναζήτηση νέας έκδοσης SQL πινάκων στον φάκελο " & RemoteDir & " του " & My.Settings.SftpHost & ":" & My.Settings.SftpPort.ToString & ".")

            Using client As New SftpClient(My.Settings.SftpHost, My.Settings.SftpPort, My.Settings.SftpUser, My.Settings.SftpPassword)
                AddHandler client.HostKeyReceived, AddressOf SftpUploaderClass.OnHostKeyReceived
                client.OperationTimeout = TimeSpan.FromMinutes(10)
                client.Connect()
                If Not client.Exists(RemoteDir) Then
                    AddToLog("Ο φάκελος " & RemoteDir & " δεν υπάρχει στον SFTP server.")
                    Exit Sub
                End If

                Dim Candidates = client.ListDirectory(RemoteDir).Where(Function(f) f.IsRegularFile)
                Dim Newest = Candidates.Where(Function(f) BackupExtensions.Contains(Path.GetExtension(f.Name).ToLowerInvariant())).
                                        OrderByDescending(Function(f) f.LastWriteTimeUtc).ThenByDescending(Function(f) f.Name).FirstOrDefault()
                If Newest Is Nothing Then
                    AddToLog("Δεν βρέθηκε αρχείο αντιγράφου βάσης στον φάκελο " & RemoteDir & ".")
                    Exit Sub
                End If
                AddToLog("Νεότερο αρχείο : " & Newest.FullName & " (" & Newest.LastWriteTime.ToString("dd/MM/yyyy HH:mm") & ", " & Newest.Length.ToString & " bytes).")

                Dim LocalFile As String = Path.Combine(Settings.BackupLocation, Newest.Name)
                Dim HaveLocalCopy As Boolean = File.Exists(LocalFile) AndAlso New FileInfo(LocalFile).Length = Newest.Length
                If HaveLocalCopy AndAlso allrevExists Then
                    AddToLog("Δεν υπάρχει νέα έκδοση: το αρχείο " & Newest.Name & " υπάρχει ήδη στο " & Settings.BackupLocation & ".")
                    Exit Sub
                End If
                If HaveLocalCopy Then
                    AddToLog("Χρησιμοποιείται το τοπικό αντίγραφο " & LocalFile & ".")
                Else
                    Using fs As FileStream = File.Create(LocalFile)
                        client.DownloadFile(Newest.FullName, fs)
                    End Using
                    DownloadedNow = LocalFile
                    AddToLog("Κατέβηκε το αρχείο στο " & LocalFile & ".")
                End If
                client.Disconnect()

                Dim BackupFile As String = LocalFile
                If Path.GetExtension(LocalFile).ToLowerInvariant() = ".zip" Then
                    Using archive As ZipArchive = ZipFile.OpenRead(LocalFile)
                        Dim entry = archive.Entries.Where(Function(z) z.Name <> "").OrderByDescending(Function(z) z.Length).FirstOrDefault()
                        If entry Is Nothing Then
                            AddToLog("Το αρχείο " & Newest.Name & " είναι κενό.")
                            Exit Sub
                        End If
                        BackupFile = Path.Combine(Settings.BackupLocation, entry.Name)
                        entry.ExtractToFile(BackupFile, True)
                    End Using
                    AddToLog("Αποσυμπιέστηκε το αρχείο " & BackupFile & ".")
                End If

                ' RESTORE needs the database free: this program's pooled connections are released, and the
                ' command runs from master. The path is read by the SQL Server host (as with BACKUP).
                SqlConnection.ClearAllPools()
                Dim Builder As New SqlConnectionStringBuilder(My.Settings.VehicleStatsConnectionString) With {.InitialCatalog = "master"}
                AddToLog("Φόρτωση του αντιγράφου στη βάση VehicleStats...")
                Using con As New SqlConnection(Builder.ConnectionString)
                    Using cmd As New SqlCommand("RESTORE DATABASE [VehicleStats] FROM DISK = @path WITH REPLACE;", con)
                        cmd.Parameters.AddWithValue("@path", Path.GetFullPath(BackupFile))
                        cmd.CommandTimeout = 0
                        con.Open()
                        cmd.ExecuteNonQuery()
                    End Using
                End Using
                SqlConnection.ClearAllPools()
                AddToLog("Οι SQL πίνακες φορτώθηκαν επιτυχώς από το " & Newest.Name & ".")
                DownloadedNow = String.Empty
            End Using
        Catch ex As Exception
            AddToLog("Η διαδικασία δεν ολοκληρώθηκε λόγω προβλήματος : " & ex.Message)
        Finally
            ' A file fetched in a run that did not load it is removed, so the next run fetches it again.
            If DownloadedNow <> String.Empty Then
                Try
                    File.Delete(DownloadedNow)
                Catch
                End Try
            End If
        End Try
    End Sub
End Module
