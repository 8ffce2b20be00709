' Stand-in for three outside services: api.ipify.org (public address), www.google.com (connectivity check) and the Azure Function UpdateSqlFirewall (not the real services).
' Usage: LocalServicesStandIn [PORT | --port PORT] [--key local-function-key] --allow-list FILE
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Text.Json

Module Program
    Private Port As Integer = 8088
    Private FunctionKey As String = "local-function-key"
    Private AllowListPath As String
    Private ReadOnly AllowListLock As New Object()

    Function Main(args As String()) As Integer
        For i As Integer = 0 To args.Length - 2
            Select Case args(i)
                Case "--port" : Port = Integer.Parse(args(i + 1))
                Case "--key" : FunctionKey = args(i + 1)
                Case "--allow-list" : AllowListPath = Path.GetFullPath(args(i + 1))
            End Select
        Next
        If args.Length > 0 AndAlso IsNumeric(args(0)) Then Port = CInt(args(0))
        If String.IsNullOrEmpty(AllowListPath) Then
            Console.Error.WriteLine("--allow-list FILE is required")
            Return 2
        End If

        Dim listener As New HttpListener()
        listener.Prefixes.Add("http://127.0.0.1:" & Port & "/")
        listener.Start()
        Console.WriteLine("LocalServicesStandIn on http://127.0.0.1:" & Port & "/ allow-list " & AllowListPath)
        Do
            Dim ctx As HttpListenerContext = listener.GetContext()
            Task.Run(Sub() Handle(ctx))
        Loop
    End Function

    Private Sub Handle(ctx As HttpListenerContext)
        Dim req = ctx.Request
        Dim status As Integer = 200
        Dim body As String
        Dim contentType As String = "text/plain; charset=utf-8"
        Try
            Dim route As String = req.Url.AbsolutePath.TrimEnd("/"c).ToLowerInvariant()
            If req.HttpMethod = "GET" AndAlso route = "/ip" Then
                ' ipify answers the caller's address as plain text.
                Dim addr As IPAddress = req.RemoteEndPoint.Address
                If addr.IsIPv4MappedToIPv6 Then addr = addr.MapToIPv4()
                body = addr.ToString()
            ElseIf req.HttpMethod = "GET" OrElse req.HttpMethod = "HEAD" Then
                body = "OK"
            ElseIf req.HttpMethod = "POST" AndAlso route = "/api/updatesqlfirewall" Then
                contentType = "application/json; charset=utf-8"
                ' The key is read only from the x-functions-key header; unlike Azure Functions, a
                ' key given as the code query parameter is refused with 401.
                If req.Headers("x-functions-key") <> FunctionKey Then
                    status = 401
                    body = "{""error"":""Unauthorized""}"
                Else
                    Dim text As String
                    Using reader As New StreamReader(req.InputStream, Encoding.UTF8)
                        text = reader.ReadToEnd()
                    End Using
                    Dim clientIp As String = Nothing, machineName As String = ""
                    Try
                        Using doc = JsonDocument.Parse(text)
                            Dim el As JsonElement
                            If doc.RootElement.TryGetProperty("clientIp", el) Then clientIp = el.GetString()
                            If doc.RootElement.TryGetProperty("machineName", el) Then machineName = el.GetString()
                        End Using
                    Catch ex As JsonException
                    End Try
                    Dim ip As IPAddress = Nothing
                    If String.IsNullOrWhiteSpace(clientIp) OrElse Not IPAddress.TryParse(clientIp.Trim(), ip) Then
                        status = 400
                        body = "{""error"":""clientIp missing or not an IP address""}"
                    Else
                        Dim added As Boolean = AddToAllowList(ip.ToString())
                        body = JsonSerializer.Serialize(New With {.status = If(added, "added", "exists"), .clientIp = ip.ToString(), .machineName = machineName})
                        Console.WriteLine("firewall: " & ip.ToString() & " " & If(added, "added", "already allowed") & " for " & machineName)
                    End If
                End If
            Else
                status = 404
                body = "Not found"
            End If
        Catch ex As Exception
            status = 500
            body = ex.Message
        End Try
        Try
            Dim bytes As Byte() = Encoding.UTF8.GetBytes(body)
            ctx.Response.StatusCode = status
            ctx.Response.ContentType = contentType
            ctx.Response.ContentLength64 = bytes.Length
            ctx.Response.OutputStream.Write(bytes, 0, bytes.Length)
            ctx.Response.Close()
        Catch ex As Exception
            Console.Error.WriteLine(ex.Message)
        End Try
    End Sub

    ''' <summary>Appends ip as a line of the allow-list file unless it is already there.</summary>
    Private Function AddToAllowList(ip As String) As Boolean
        SyncLock AllowListLock
            Dim lines As String() = If(File.Exists(AllowListPath), File.ReadAllLines(AllowListPath), Array.Empty(Of String)())
            If lines.Any(Function(l) l.Trim() = ip) Then Return False
            Dim dir As String = Path.GetDirectoryName(AllowListPath)
            If dir <> "" Then Directory.CreateDirectory(dir)
            Dim prefix As String = If(lines.Length > 0 AndAlso Not File.ReadAllText(AllowListPath).EndsWith(vbLf), vbLf, "")
            File.AppendAllText(AllowListPath, prefix & ip & vbLf)
            Return True
        End SyncLock
    End Function
End Module
