' Shows a borderless, always-on-top popup that lists scored range matches as rounded chip buttons,
' highest score first, and lets the user pick one, cancel, or run a web search. The constructor
' builds the controls in a fixed order: it fills the flow panel with chips, sizes the form from
' the panel's preferred height, places the cancel button and the globe icon against that final
' size, and then clips the form to a rounded shape. A chip click raises ValueSelected with its
' range value. An icon click raises ActionIconClicked and searches for the stored make, model and
' range. Every one of these clicks closes the form.
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms
Imports System.Diagnostics

Partial Public Class SegmentPopupForm : Inherits Form

#Region "Class Members"

    ' Event Declarations 
    Public Event ValueSelected(value As String)
    ''' <summary>
    ''' Raised with no arguments before the search opens; the form closes right after.
    ''' </summary>
    Public Event ActionIconClicked()
    Dim Flow As New FlowLayoutPanel()
    Dim BtnCancel As New Button()
    Private Const ChipMinWidth As Integer = 105
    Private Const ChipMaxWidth As Integer = 460
    Private Const ChipHeight As Integer = 30
    Private Const ChipMargin As Integer = 4

    ''' <summary>
    ''' Used only to build the search text when the icon is clicked.
    ''' </summary>
    Private _make As String
    Private _model As String
    Private _range As String
    Private Const CancelWidth As Integer = 85
    Private Const CancelHeight As Integer = 28
    Dim ActionIcon As New PictureBox()

#End Region


#Region "Custom Classes"

    ''' <summary>
    ''' Holds one candidate range with its score; the score is shown as a percentage and drives both
    ''' chip order and highlighting.
    ''' </summary>
    Public Class RangeMatchOption
        Public Property RangeValue As String
        Public Property Score As Integer
    End Class

#End Region


#Region "Form Constructor"

    Public Sub New(options As List(Of RangeMatchOption), make As String, model As String, rangeValue As String)
        _make = make
        _model = model
        _range = rangeValue
        ' Form appearance
        FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        StartPosition = FormStartPosition.Manual
        ShowInTaskbar = False
        TopMost = True
        BackColor = Color.White
        ' Set before any chips are added, because the panel width cap, the cancel position and the
        ' icon position are all derived from it.
        Width = 520

        ' FlowLayoutPanel for chips
        Flow.Dock = DockStyle.Top
        ' The 38 px top padding keeps the chips below the icon, which sits at y 10 and is 24 px
        ' tall.
        Flow.Padding = New Padding(15, 38, 15, 15) ' small top padding
        Flow.WrapContents = True
        Flow.AutoScroll = False
        Flow.FlowDirection = FlowDirection.LeftToRight
        Me.Controls.Add(Flow)

        ' BEST MATCH SCORE FINDER 
        Dim bestScore As Integer = 0
        ' With null or empty options bestScore stays 0, which keeps Max from throwing on an empty
        ' sequence.
        If options IsNot Nothing AndAlso options.Count > 0 Then
            bestScore = options.Max(Function(x) x.Score)
        End If

        If options IsNot Nothing Then
            ' Best matches wrap in first; the sort is stable, so equal scores keep their list
            ' order.
            For Each opt In options.OrderByDescending(Function(x) x.Score)
                Dim btn As New Button()
                btn.Text = $"{opt.RangeValue}  {opt.Score}" + "%"

                Dim textSize As Size
                Using measureFont As New Font("Segoe UI", 7, FontStyle.Bold)
                    textSize = TextRenderer.MeasureText(btn.Text, measureFont)
                End Using
                ' Width is the measured text plus 24 px, clamped to 105..460. Text measuring 60 px
                ' gives 84, raised to 105; text measuring 500 px gives 524, cut to 460 with no
                ' ellipsis.
                btn.Width = Math.Min(Math.Max(textSize.Width + 24, ChipMinWidth), ChipMaxWidth)
                btn.Height = ChipHeight
                btn.FlatStyle = FlatStyle.Flat
                btn.Cursor = Cursors.Hand
                btn.Margin = New Padding(ChipMargin)
                btn.Font = New Font("Segoe UI", 7, FontStyle.Bold)
                btn.TextAlign = ContentAlignment.MiddleCenter
                btn.AutoEllipsis = False


                ' Every option tied with the top score gets this style, so several chips can be
                ' green.
                If opt.Score = bestScore Then
                    btn.BackColor = Color.LightGreen
                    btn.ForeColor = Color.Black
                    btn.FlatAppearance.BorderSize = 2
                    btn.FlatAppearance.BorderColor = Color.Green
                Else
                    btn.BackColor = Color.White
                    btn.ForeColor = Color.Black
                    btn.FlatAppearance.BorderSize = 1
                    btn.FlatAppearance.BorderColor = Color.LightGray
                End If

                btn.FlatAppearance.MouseOverBackColor = Color.AliceBlue

                ' Must follow the final Width and Height, since the region is cut from the
                ' button's current size.
                MakeRoundedButton(btn, 12)

                ' The handler captures this local, so each chip raises its own range value.
                Dim selectedRange As String = opt.RangeValue
                AddHandler btn.Click, Sub()
                                          RaiseEvent ValueSelected(selectedRange)
                                          Me.Close()
                                      End Sub

                Flow.Controls.Add(btn)
            Next
        End If

        ' Runs after all chips exist so their wrapped height counts, and before the cancel button
        ' and icon are placed, because both use the resulting size.
        CalculateDynamicSize(options)

        ' Cancel Button 
        BtnCancel.Text = "Άκυρο"
        BtnCancel.Width = CancelWidth
        BtnCancel.Height = CancelHeight
        ' Places the button 20 px from the right edge and 14 px from the bottom of the sized form.
        BtnCancel.Location = New Point(Width - CancelWidth - 20, Height - CancelHeight - 14)

        BtnCancel.FlatStyle = FlatStyle.Flat
        BtnCancel.BackColor = Color.RoyalBlue
        BtnCancel.ForeColor = Color.White
        BtnCancel.Font = New Font("Segoe UI", 8, FontStyle.Bold)
        BtnCancel.Cursor = Cursors.Hand
        BtnCancel.FlatAppearance.BorderSize = 0

        MakeRoundedButton(BtnCancel, 10)
        ' Cancel raises no event, so listeners see no selection.
        AddHandler BtnCancel.Click, Sub() Me.Close()
        Me.Controls.Add(BtnCancel)

        ' ====== ActionIcon added here ======
        ActionIcon.Width = 24
        ActionIcon.Height = 24
        ActionIcon.SizeMode = PictureBoxSizeMode.Zoom
        ActionIcon.Cursor = Cursors.Hand
        ActionIcon.BackColor = Color.Transparent

        ' Load embedded resource image
        ActionIcon.Image = My.Resources.Globe

        ' Position it top-right with some padding
        ActionIcon.Location = New Point(ClientSize.Width - ActionIcon.Width - 12, 10)
        ActionIcon.Anchor = AnchorStyles.Top Or AnchorStyles.Right

        ' Add click handler
        AddHandler ActionIcon.Click, Sub()
                                         RaiseEvent ActionIconClicked()

                                         ' The three values are joined with spaces and the whole
                                         ' text is escaped, so it stays one query parameter.
                                         Dim searchText As String = $"{_make} {_model} {_range}"
                                         Dim encoded As String = Uri.EscapeDataString(searchText)
                                         Dim googleUrl As String = "https://www.google.com/search?q=" & encoded

                                         ' Opens the URL in the default browser, or shows it
                                         ' where no browser starts.
                                         AzureSqlAccess.OpenUrl(googleUrl)
                                         Me.Close()
                                     End Sub

        Me.Controls.Add(ActionIcon)
        ' Controls added later sit behind earlier ones, so without this the top-docked panel would
        ' cover the icon.
        ActionIcon.BringToFront()

        ' Runs last so the clip matches the height set during sizing.
        MakeRoundedForm(20)
    End Sub

#End Region


#Region "Helper Functions"

    ''' <summary>
    ''' A zero maximum height leaves the height unbounded, so PreferredSize reports the wrapped
    ''' height. For a 300 px preferred height and a 1040 px working area, the form is 358 and the
    ''' panel 310 with no scrolling. If the chips needed 1000 px, the form would be 940 and
    ''' scrolling would turn on.
    ''' </summary>
    Private Sub CalculateDynamicSize(options As List(Of RangeMatchOption))
        ' Limit width
        Flow.MaximumSize = New Size(Me.Width, 0)

        ' Calculate preferred height
        Dim preferredHeight As Integer = Flow.PreferredSize.Height + 58
        Dim screenHeight As Integer = Screen.PrimaryScreen.WorkingArea.Height - 100

        ' Adjust form height dynamically
        Me.Height = Math.Min(preferredHeight, screenHeight)
        Flow.Height = Me.Height - 48
        Flow.AutoScroll = preferredHeight > screenHeight
    End Sub

    ''' <summary>
    ''' Joins four corner arcs clockwise from the top-left into one shape. Radius is the size of
    ''' each arc's bounding square, so the visible corner radius is half of it.
    ''' </summary>
    Private Sub MakeRoundedForm(radius As Integer)
        Using path As New GraphicsPath()
            path.AddArc(0, 0, radius, radius, 180, 90)
            path.AddArc(Width - radius, 0, radius, radius, 270, 90)
            path.AddArc(Width - radius, Height - radius, radius, radius, 0, 90)
            path.AddArc(0, Height - radius, radius, radius, 90, 90)
            path.CloseAllFigures()
            Region = New Region(path)
        End Using
    End Sub

    ''' <summary>
    ''' Uses the form's shape at the button's current size; resizing the button afterwards would
    ''' keep the old clip.
    ''' </summary>
    Private Sub MakeRoundedButton(btn As Button, radius As Integer)
        Using path As New GraphicsPath()
            path.AddArc(0, 0, radius, radius, 180, 90)
            path.AddArc(btn.Width - radius, 0, radius, radius, 270, 90)
            path.AddArc(btn.Width - radius, btn.Height - radius, radius, radius, 0, 90)
            path.AddArc(0, btn.Height - radius, radius, radius, 90, 90)
            path.CloseAllFigures()
            btn.Region = New Region(path)
        End Using
    End Sub

#End Region


End Class
