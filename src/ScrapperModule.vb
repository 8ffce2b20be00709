Imports System.Net.Http
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Threading
Imports System.Threading.Tasks
Imports HtmlAgilityPack

''' <summary>
''' Reads values from the ministry's WebTAO page of a vehicle type. The page is a table of CoC
''' fields, one row per field: a cell with the field's label and, beside it, the cell with its value.
''' </summary>
Public Module ScrapperModule

    ' One client for the whole program; each call sets its own time limit through a token.
    Private ReadOnly WebTaoClient As New HttpClient() With {.Timeout = Timeout.InfiniteTimeSpan}

    ''' <summary>
    ''' Fetches the page at url and returns the text of the cell that follows the cell whose text
    ''' is seekingLabel (whitespace collapsed, case ignored, a trailing ":" ignored), trimmed.
    ''' timeoutMs is the time limit of the fetch in milliseconds (0 or less: 100 seconds). Returns an
    ''' empty string, never Nothing, when the label is empty, the page cannot be had in time, the
    ''' page is empty (the site's answer for an unknown type) or the label is not on it; callers
    ''' test the result with IsNullOrEmpty and call ToString on it.
    ''' </summary>
    Public Function GetSeekingValue(ByVal url As String, ByVal seekingLabel As String, ByVal timeoutMs As Integer) As String
        If String.IsNullOrWhiteSpace(url) OrElse String.IsNullOrWhiteSpace(seekingLabel) Then Return String.Empty
        Try
            Dim html As String = DownloadPage(url, If(timeoutMs > 0, timeoutMs, 100000))
            If String.IsNullOrWhiteSpace(html) Then Return String.Empty

            Dim doc As New HtmlDocument()
            doc.LoadHtml(html)
            Dim wanted As String = NormaliseLabel(seekingLabel)
            Dim cells = doc.DocumentNode.SelectNodes("//td|//th")
            If cells Is Nothing Then Return String.Empty

            For Each cell As HtmlNode In cells
                If String.Equals(NormaliseLabel(CellText(cell)), wanted, StringComparison.OrdinalIgnoreCase) Then
                    ' The value is the next cell of the same row.
                    Dim valueCell As HtmlNode = cell.NextSibling
                    While valueCell IsNot Nothing AndAlso Not (valueCell.Name = "td" OrElse valueCell.Name = "th")
                        valueCell = valueCell.NextSibling
                    End While
                    If valueCell IsNot Nothing Then Return CellText(valueCell)
                End If
            Next
        Catch ex As Exception
            ' Timeout, refused connection, HTTP error status or unreadable page: nothing found.
        End Try
        Return String.Empty
    End Function

    ''' <summary>
    ''' GET with a time limit of timeoutMs. The body is decoded with the charset of the response
    ''' header, else with the charset the page declares, else as UTF-8. Throws on a non-2xx status.
    ''' </summary>
    Private Function DownloadPage(ByVal url As String, ByVal timeoutMs As Integer) As String
        Using cts As New CancellationTokenSource(timeoutMs)
            ' Run off the calling (UI) thread, so waiting here cannot deadlock on its context.
            Dim response As HttpResponseMessage = Task.Run(Function() WebTaoClient.GetAsync(url, cts.Token)).GetAwaiter().GetResult()
            Using response
                response.EnsureSuccessStatusCode()
                Dim body As Byte() = Task.Run(Function() response.Content.ReadAsByteArrayAsync()).GetAwaiter().GetResult()
                Dim charset As String = response.Content.Headers.ContentType?.CharSet
                If Not String.IsNullOrWhiteSpace(charset) Then Return Encoding.GetEncoding(charset.Trim(""""c)).GetString(body)

                Dim text As String = Encoding.UTF8.GetString(body)
                Dim declared As Encoding = Nothing
                Try
                    declared = New HtmlDocument().DetectEncodingHtml(text)
                Catch
                End Try
                If declared IsNot Nothing AndAlso declared.CodePage <> Encoding.UTF8.CodePage Then text = declared.GetString(body)
                Return text
            End Using
        End Using
    End Function

    Private Function CellText(ByVal cell As HtmlNode) As String
        Return Regex.Replace(HtmlEntity.DeEntitize(cell.InnerText), "\s+", " ").Trim()
    End Function

    Private Function NormaliseLabel(ByVal label As String) As String
        Return Regex.Replace(label, "\s+", " ").Trim().TrimEnd(":"c).Trim()
    End Function

End Module
