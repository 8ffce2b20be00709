' Stand-in for the Microsoft.Web.WebView2.Core types (not the real WebView2): fetches a page and hands its text to the control.
Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions
Imports System.Threading.Tasks
Imports System.Windows.Forms

Namespace Global.Microsoft.Web.WebView2.Core

    Public Enum CoreWebView2PrintOrientation
        Portrait = 0
        Landscape = 1
    End Enum

    Public Class CoreWebView2PrintSettings
        Public Property Orientation As CoreWebView2PrintOrientation = CoreWebView2PrintOrientation.Portrait
        Public Property ScaleFactor As Double = 1
    End Class

    Public Class CoreWebView2Environment
        Public Function CreatePrintSettings() As CoreWebView2PrintSettings
            Return New CoreWebView2PrintSettings()
        End Function
    End Class

    ''' <summary>Accepted and ignored (the control takes no options).</summary>
    Public Class CoreWebView2ControllerOptions
    End Class

    Public Class CoreWebView2Settings
        Public Property IsWebMessageEnabled As Boolean = True
    End Class

    Public Class CoreWebView2NavigationCompletedEventArgs
        Inherits EventArgs
        Public ReadOnly Property IsSuccess As Boolean
        Public ReadOnly Property HttpStatusCode As Integer
        Friend Sub New(success As Boolean, status As Integer)
            IsSuccess = success : HttpStatusCode = status
        End Sub
    End Class

    ''' <summary>Never raised: this stand-in runs no script, so no page posts a message.</summary>
    Public Class CoreWebView2WebMessageReceivedEventArgs
        Inherits EventArgs
        Private ReadOnly _message As String
        Friend Sub New(message As String)
            _message = message
        End Sub
        Public Function TryGetWebMessageAsString() As String
            Return _message
        End Function
    End Class

    ''' <summary>Loads a URL (http, https or file) or an HTML string and shows it as plain text in its control.</summary>
    Public Class CoreWebView2
        Private Shared ReadOnly Http As New HttpClient() With {.Timeout = TimeSpan.FromSeconds(30)}
        Private ReadOnly _owner As Control, _show As Action(Of String)
        Private _navigation As Integer

        Public Event NavigationCompleted As EventHandler(Of CoreWebView2NavigationCompletedEventArgs)
        Public Event WebMessageReceived As EventHandler(Of CoreWebView2WebMessageReceivedEventArgs)

        Public ReadOnly Property Settings As New CoreWebView2Settings()
        Public ReadOnly Property Environment As New CoreWebView2Environment()
        Public ReadOnly Property Source As String = "about:blank"

        Friend Sub New(owner As Control, show As Action(Of String))
            _owner = owner : _show = show
        End Sub

        Public Sub Navigate(uri As String)
            _Source = uri
            Load(uri, Nothing)
        End Sub

        Public Sub NavigateToString(htmlContent As String)
            _Source = "about:blank"
            Load(Nothing, htmlContent)
        End Sub

        Public Function PrintToPdfAsync(resultFilePath As String, Optional printSettings As CoreWebView2PrintSettings = Nothing) As Task(Of Boolean)
            ' Throws NotSupportedException on every call, where the real CoreWebView2 writes the
            ' current page to the given file as a PDF and returns whether that succeeded.
            Throw New NotSupportedException("The WebView2 stand-in cannot print to PDF.")
        End Function

        ' Only the latest navigation is shown; NavigationCompleted follows on the control's thread.
        Private Async Sub Load(uri As String, html As String)
            Dim id = Threading.Interlocked.Increment(_navigation), ok = True, status = 200
            Try
                If uri IsNot Nothing Then
                    Dim u As New Uri(uri)
                    If u.IsFile Then
                        html = Await Task.Run(Function() File.ReadAllText(u.LocalPath))
                    Else
                        Using resp = Await Http.GetAsync(u)
                            status = CInt(resp.StatusCode) : ok = resp.IsSuccessStatusCode
                            html = Await resp.Content.ReadAsStringAsync()
                        End Using
                    End If
                Else
                    Await Task.Yield()
                End If
            Catch ex As Exception
                ' A failed load puts the error message in place of the page text, so it is what
                ' the control then shows.
                ok = False : status = 0 : html = "Cannot open " & uri & ": " & ex.Message
            End Try
            Dim finish As Action = Sub()
                                       If id <> _navigation Then Return
                                       ' Shows the page as plain text made by HtmlToText, where
                                       ' the real WebView2 renders the HTML and runs its scripts.
                                       _show(HtmlToText(html))
                                       RaiseEvent NavigationCompleted(Me, New CoreWebView2NavigationCompletedEventArgs(ok, status))
                                   End Sub
            If _owner.IsHandleCreated AndAlso _owner.InvokeRequired Then _owner.BeginInvoke(finish) Else finish()
        End Sub

        ''' <summary>Drops scripts, styles and tags; line breaks after blocks and rows, a tab after each cell.</summary>
        Friend Shared Function HtmlToText(html As String) As String
            Const Opt = RegexOptions.IgnoreCase Or RegexOptions.Singleline
            Dim s = Regex.Replace(If(html, ""), "<(script|style)\b.*?</\1\s*>|<!--.*?-->", "", Opt)
            s = Regex.Replace(s, "<\s*(br|/p|/div|/tr|/h[1-6]|/li|/table|/title)\b[^>]*>", vbLf, Opt)
            s = Regex.Replace(s, "<\s*/t[dh]\s*>", vbTab, Opt)
            s = WebUtility.HtmlDecode(Regex.Replace(s, "<[^>]*>", ""))
            Dim lines = s.Replace(vbCr, "").Split(ChrW(10)).
                Select(Function(l) Regex.Replace(Regex.Replace(l, "[ \u00A0]+", " "), " ?\t[ \t]*", vbTab).Trim()).
                Where(Function(l) l <> "")
            Return String.Join(vbCrLf, lines)
        End Function
    End Class

End Namespace
