' Stand-in for the ministry's WebTAO site (not the real webtao.yme.gov.gr): answers /?Coox=..&COER=..&Coty=.. with the type-approval page of that type from types.tsv.
' Usage: WebTaoStandIn [PORT | --port PORT] [--data FILE]   (defaults 16004 and types.tsv beside the program)
Imports System.IO
Imports System.Net
Imports System.Text

Module Program
    Private Port As Integer = 16004
    Private DataPath As String = Path.Combine(AppContext.BaseDirectory, "types.tsv")

    Sub Main(args As String())
        If args.Length > 0 AndAlso IsNumeric(args(0)) Then Port = CInt(args(0))
        For i As Integer = 0 To args.Length - 2
            If args(i) = "--port" Then Port = Integer.Parse(args(i + 1))
            If args(i) = "--data" Then DataPath = Path.GetFullPath(args(i + 1))
        Next
        Dim listener As New HttpListener()
        listener.Prefixes.Add("http://127.0.0.1:" & Port & "/")
        listener.Start()
        Console.WriteLine("WebTaoStandIn on http://127.0.0.1:" & Port & "/ data " & DataPath)
        Do
            Dim ctx As HttpListenerContext = listener.GetContext()
            Task.Run(Sub() Handle(ctx))
        Loop
    End Sub

    Private Sub Handle(ctx As HttpListenerContext)
        Dim body As String = String.Empty
        Dim status As Integer = 200
        Try
            Dim q = ctx.Request.QueryString
            Dim rows = FindType(q("Coox"), q("COER"), q("Coty"))
            ' The site answers a type it does not know with an empty page.
            If rows.Count > 0 Then body = RenderPage(q("Coox"), q("COER"), q("Coty"), rows)
            Console.WriteLine(ctx.Request.Url.PathAndQuery & " -> " & rows.Count & " fields")
        Catch ex As Exception
            status = 500
            body = WebUtility.HtmlEncode(ex.Message)
        End Try
        Try
            Dim bytes As Byte() = Encoding.UTF8.GetBytes(body)
            ctx.Response.StatusCode = status
            ctx.Response.ContentType = "text/html; charset=utf-8"
            ctx.Response.ContentLength64 = bytes.Length
            ctx.Response.OutputStream.Write(bytes, 0, bytes.Length)
            ctx.Response.Close()
        Catch ex As Exception
            Console.Error.WriteLine(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Label/value pairs of one type, in file order. The data file is read on every request: one
    ''' field a line, tab-separated Coox, COER, Coty, label, value; "#" lines are comments. COER
    ''' compares as a number (the program drops leading zeros), Coox and Coty ignoring case.
    ''' </summary>
    Private Function FindType(coox As String, coer As String, coty As String) As List(Of KeyValuePair(Of String, String))
        Dim result As New List(Of KeyValuePair(Of String, String))
        If String.IsNullOrWhiteSpace(coox) OrElse String.IsNullOrWhiteSpace(coer) OrElse String.IsNullOrWhiteSpace(coty) Then Return result
        For Each line As String In File.ReadAllLines(DataPath, Encoding.UTF8)
            If line.Trim() = "" OrElse line.TrimStart().StartsWith("#") Then Continue For
            Dim f As String() = line.Split(ControlChars.Tab)
            If f.Length < 5 Then Continue For
            If f(0).Trim().Equals(coox.Trim(), StringComparison.OrdinalIgnoreCase) AndAlso
               SameFactory(f(1), coer) AndAlso
               f(2).Trim().Equals(coty.Trim(), StringComparison.OrdinalIgnoreCase) Then
                result.Add(New KeyValuePair(Of String, String)(f(3).Trim(), f(4).Trim()))
            End If
        Next
        Return result
    End Function

    Private Function SameFactory(a As String, b As String) As Boolean
        Dim x, y As Long
        If Long.TryParse(a.Trim(), x) AndAlso Long.TryParse(b.Trim(), y) Then Return x = y
        Return a.Trim().Equals(b.Trim(), StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>A type-approval page: one table row per CoC field, label cell then value cell.</summary>
    Private Function RenderPage(coox As String, coer As String, coty As String, rows As List(Of KeyValuePair(Of String, String))) As String
        Dim sb As New StringBuilder()
        sb.AppendLine("<!DOCTYPE html>")
        sb.AppendLine("<html><head><meta charset=""utf-8""><title>WebTAO - Έγκριση τύπου</title></head><body>")
        sb.AppendLine("<h3>Στοιχεία έγκρισης τύπου οχήματος " & WebUtility.HtmlEncode(coox & "-" & coer & "-" & coty) & "</h3>")
        sb.AppendLine("<table border=""1"" cellpadding=""3"">")
        For Each kv In rows
            sb.AppendLine("<tr><td>" & WebUtility.HtmlEncode(kv.Key) & "</td><td>" & WebUtility.HtmlEncode(kv.Value) & "</td></tr>")
        Next
        sb.AppendLine("</table></body></html>")
        Return sb.ToString()
    End Function
End Module
