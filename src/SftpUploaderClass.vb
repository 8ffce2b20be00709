Imports Renci.SshNet

''' <summary>
''' Uploads local files and whole folders to an SFTP server through the SSH.NET SftpClient, using
''' the host, port and password credentials fixed at construction. Each public upload builds a fresh
''' client through BuildClient, which hooks the host key check. It then connects, creates any
''' missing remote folders through EnsureRemoteDirectory, streams each file with overwrite on and
''' disconnects, so no connection is shared between calls. GetRemoteDirectory supplies the parent
''' folder of a target path.
''' </summary>
Public Class SftpUploaderClass
    Private ReadOnly _host As String
    Private ReadOnly _port As Integer
    Private ReadOnly _username As String
    Private ReadOnly _password As String

    Sub New(host As String, port As Integer, username As String, password As String)
        _host = host
        _port = port
        _username = username
        _password = password
    End Sub

    ' Πιστοποιητικό
    Friend Shared Sub OnHostKeyReceived(sender As Object, e As Common.HostKeyEventArgs)
        ' Trust μόνο του κλειδιού με το SHA256 fingerprint των ρυθμίσεων (όπως το δίνει το ssh-keygen -lf)
        Using Sha256 As New System.Security.Cryptography.SHA256Managed
            ' The server key is accepted only when its fingerprint string equals the
            ' SftpHostKeyFingerprint setting. The SHA-256 digest of the key bytes is Base64
            ' encoded with its padding removed: a 32-byte digest gives 44 characters ending in one
            ' '=', trimmed to 43, then prefixed with 'SHA256:'.
            e.CanTrust = "SHA256:" & Convert.ToBase64String(Sha256.ComputeHash(e.HostKey)).TrimEnd("="c) = My.Settings.SftpHostKeyFingerprint
        End Using
    End Sub

    ' Δημιουργία του Client 
    Private Function BuildClient() As SftpClient
        Dim c As New SftpClient(_host, _port, _username, _password)
        ' Shared handler, so every client built here applies the same fingerprint check when it
        ' connects.
        AddHandler c.HostKeyReceived, AddressOf OnHostKeyReceived
        Return c
    End Function

    ' Upload μονό αρχείο 
    Public Sub UploadFile(localPath As String, remotePath As String)
        If Not IO.File.Exists(localPath) Then
            Throw New IO.FileNotFoundException("Local file not found", localPath)
        End If

        Using client As SftpClient = BuildClient()
            client.Connect()

            ' Parent folder of the target, e.g. '/in/a.csv' gives '/in'.
            Dim remoteDir As String = GetRemoteDirectory(remotePath)
            ' Δημιουργεί τους φακέλους αν δεν υπάρχουν 
            EnsureRemoteDirectory(client, remoteDir)

            ' Uplodad αρχείο
            Using fs As IO.FileStream = IO.File.OpenRead(localPath)
                ' True overwrites an existing remote file; the last argument is an empty progress
                ' callback, so uploaded byte counts are ignored.
                client.UploadFile(fs, remotePath, True, Sub(uploaded)
                                                        End Sub)
            End Using

            client.Disconnect()
        End Using
    End Sub

    ' Upload ενός φακέλου (recursive)
    Public Sub UploadDirectory(localFolder As String, remoteFolder As String)
        If Not IO.Directory.Exists(localFolder) Then
            Throw New IO.DirectoryNotFoundException(localFolder)
        End If

        Using client As SftpClient = BuildClient()
            client.Connect()

            ' Μιλάμε για ROOT folder 
            EnsureRemoteDirectory(client, remoteFolder)

            ' Λήψη όλων των αρχείων
            For Each filePath As String In IO.Directory.GetFiles(localFolder, "*", IO.SearchOption.AllDirectories)
                ' Each file from all subfolders is made relative to localFolder so the folder tree
                ' keeps its shape on the server.
                Dim relativePath As String = GetRelativePath(localFolder, filePath)
                ' E.g. remoteFolder '/up/' and relative 'sub\a.txt' give '/up/sub/a.txt'; the trim
                ' stops a doubled slash.
                Dim remoteFile As String = remoteFolder.TrimEnd("/"c) & "/" & relativePath.Replace("\", "/")

                ' Δημιουργεί subfolder αν δεν υπάρχει 
                EnsureRemoteDirectory(client, GetRemoteDirectory(remoteFile))

                ' Upload αρχείο
                Using fs As IO.FileStream = IO.File.OpenRead(filePath)
                    client.UploadFile(fs, remoteFile, True)
                End Using
            Next

            client.Disconnect()
        End Using
    End Sub

    '  remote folder 
    Private Sub EnsureRemoteDirectory(client As SftpClient, remoteDir As String)
        If String.IsNullOrWhiteSpace(remoteDir) Then Exit Sub
        remoteDir = remoteDir.Replace("\", "/")

        Dim parts = remoteDir.Split(New Char() {"/"c}, StringSplitOptions.RemoveEmptyEntries)
        ' An absolute path keeps its leading slash, so '/a/b' checks '/a' then '/a/b', while 'a/b'
        ' checks 'a' then 'a/b' and stays relative.
        Dim current = If(remoteDir.StartsWith("/"), "/", "")

        For Each part In parts
            ' Dot segments are dropped rather than resolved, so 'a/../b' creates 'a' and then
            ' 'a/b'.
            If part = "." OrElse part = ".." Then Continue For
            current &= part
            Try
                ' Each level is checked before creation, so folders that already exist are left
                ' alone.
                If Not client.Exists(current) Then client.CreateDirectory(current)
            Catch ex As Exception
                Throw
            End Try
            current &= "/"
        Next
    End Sub

    '  remote folder από remote path
    Private Function GetRemoteDirectory(remotePath As String) As String
        remotePath = remotePath.Replace("\", "/")
        Dim i = remotePath.LastIndexOf("/"c)
        ' A slash at index 0 or no slash at all both yield root: '/a.txt' and 'a.txt' give '/',
        ' while '/x/y/a.txt' gives '/x/y'.
        Return If(i > 0, remotePath.Substring(0, i), "/")
    End Function

    Public Function UploadSingleFile(localPath As String, remoteDirectory As String) As Boolean
        Dim success = True

        If Not IO.File.Exists(localPath) Then
            Throw New IO.FileNotFoundException("Local file not found", localPath)
        End If

        Try
            Using client As SftpClient = BuildClient()
                ' A buffer of 8192 bytes and a ten-minute limit per server operation are set
                ' before Connect.
                client.BufferSize = 8192
                client.OperationTimeout = TimeSpan.FromMinutes(10)
                client.Connect()

                ' Assegurar-se que el directori remot existeix
                EnsureRemoteDirectory(client, remoteDirectory)

                ' Pujar el fitxer
                Dim remoteFile = remoteDirectory.TrimEnd("/"c) & "/" & IO.Path.GetFileName(localPath).Replace("\", "/")
                ' The file keeps its local name inside remoteDirectory, e.g. 'C:\tmp\r.csv' sent
                ' to '/out/' lands at '/out/r.csv'.
                Using fs As IO.FileStream = IO.File.OpenRead(localPath)
                    client.UploadFile(fs, remoteFile, True)
                End Using
                ' Permissions are changed after the stream is closed, on the path just written.
                client.ChangePermissions(remoteFile, 777S)

                client.Disconnect()

                success = True
            End Using
        Catch ex As Exception
            Throw
        End Try
        ' Any failure is rethrown, so the method returns True whenever it returns at all.
        Return success
    End Function

End Class
