' Stand-in for Microsoft.Web.WebView2.WinForms.WebView2 (not the real WebView2): shows the page that Source names as plain text.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Threading.Tasks
Imports System.Windows.Forms
Imports Microsoft.Web.WebView2.Core

Namespace Global.Microsoft.Web.WebView2.WinForms

    ''' <summary>Accepted and ignored (the designer sets it to Nothing).</summary>
    Public Class CoreWebView2CreationProperties
    End Class

    ''' <summary>A read-only text box that shows the text of the page it navigates to.</summary>
    Public Class WebView2
        Inherits Control
        Implements ISupportInitialize

        Private ReadOnly _box As New TextBox With {.Multiline = True, .AutoSize = False, .ReadOnly = True, .WordWrap = True,
            .ScrollBars = ScrollBars.Vertical, .BackColor = Color.White}
        Private _core As CoreWebView2
        Private _zoom As Double = 1

        Public Sub New()
            Controls.Add(_box)
        End Sub

        Public Property AllowExternalDrop As Boolean = True
        Public Property CreationProperties As CoreWebView2CreationProperties

        Public Property DefaultBackgroundColor As Color
            Get
                Return _box.BackColor
            End Get
            Set(value As Color)
                _box.BackColor = value
            End Set
        End Property

        ''' <summary>Scales the text's font.</summary>
        Public Property ZoomFactor As Double
            Get
                Return _zoom
            End Get
            Set(value As Double)
                If value <= 0 Then Throw New ArgumentOutOfRangeException(NameOf(value))
                _zoom = value
                _box.Font = New Font(Font.FontFamily, CSng(Font.Size * value))
            End Set
        End Property

        ''' <summary>Nothing until EnsureCoreWebView2Async (or Source) has created it, as with the real control.</summary>
        <Browsable(False)>
        Public ReadOnly Property CoreWebView2 As CoreWebView2
            Get
                Return _core
            End Get
        End Property

        <Browsable(False)>
        Public Property Source As Uri
            Get
                Return If(_core Is Nothing, Nothing, New Uri(_core.Source))
            End Get
            Set(value As Uri)
                If value Is Nothing Then Throw New ArgumentNullException(NameOf(value))
                EnsureCore()
                _core.Navigate(value.AbsoluteUri)
            End Set
        End Property

        Public Function EnsureCoreWebView2Async(Optional environment As CoreWebView2Environment = Nothing) As Task
            EnsureCore()
            Return Task.CompletedTask
        End Function

        Public Function EnsureCoreWebView2Async(environment As CoreWebView2Environment, controllerOptions As CoreWebView2ControllerOptions) As Task
            Return EnsureCoreWebView2Async(environment)
        End Function

        Public Sub NavigateToString(htmlContent As String)
            EnsureCore()
            _core.NavigateToString(htmlContent)
        End Sub

        ' The text fills the control (set here: Mono left a docked multiline box one line high).
        Protected Overrides Sub OnLayout(e As LayoutEventArgs)
            MyBase.OnLayout(e)
            _box.SetBounds(0, 0, ClientSize.Width, ClientSize.Height)
        End Sub

        Private Sub EnsureCore()
            If _core Is Nothing Then _core = New CoreWebView2(Me, Sub(text) _box.Text = text)
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

    End Class

End Namespace
