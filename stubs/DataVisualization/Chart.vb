' Stand-in for the DataVisualization Chart control (not the real Chart): paints the titles, a legend line and each series as plain columns.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Drawing2D

Namespace Global.System.Windows.Forms.DataVisualization.Charting

    Public Class Chart
        Inherits Control
        Implements ISupportInitialize

        Private _initializing As Boolean
        Public ReadOnly Property Series As ChartNamedElementCollection(Of Series)
        Public ReadOnly Property ChartAreas As ChartNamedElementCollection(Of ChartArea)
        Public ReadOnly Property Titles As ChartNamedElementCollection(Of Title)
        Public ReadOnly Property Legends As ChartNamedElementCollection(Of Legend)
        Public Property Palette As ChartColorPalette = ChartColorPalette.BrightPastel

        Private Shared ReadOnly BrightColors As Color() = {Color.Green, Color.Blue, Color.Purple, Color.Lime, Color.Fuchsia, Color.Teal, Color.Orange, Color.Gray}
        Private Shared ReadOnly PastelColors As Color() = {Color.FromArgb(65, 140, 240), Color.FromArgb(252, 180, 65), Color.FromArgb(224, 64, 10), Color.FromArgb(5, 100, 146), Color.FromArgb(191, 191, 191)}

        Public Sub New()
            Series = New ChartNamedElementCollection(Of Series)(Me)
            ChartAreas = New ChartNamedElementCollection(Of ChartArea)(Me)
            Titles = New ChartNamedElementCollection(Of Title)(Me)
            Legends = New ChartNamedElementCollection(Of Legend)(Me)
            SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw, True)
            BackColor = Color.White
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
            _initializing = True
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            _initializing = False
            Invalidate()
        End Sub

        Private Function SeriesColor(index As Integer) As Color
            Dim colors = If(Palette = ChartColorPalette.Bright, BrightColors, PastelColors)
            Return colors(index Mod colors.Length)
        End Function

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            If _initializing Then Return
            Dim g = e.Graphics
            Dim r As Rectangle = Rectangle.Inflate(ClientRectangle, -4, -4)
            Using titleFont As New Font(Font.FontFamily, 11, FontStyle.Bold), fmt As New StringFormat With {.Alignment = StringAlignment.Center}
                For Each t As Title In Titles
                    Dim h = CInt(g.MeasureString(t.Text, titleFont, r.Width).Height) + 2
                    g.DrawString(t.Text, titleFont, Brushes.Black, New RectangleF(r.X, r.Y, r.Width, h), fmt)
                    r = New Rectangle(r.X, r.Y + h, r.Width, Math.Max(0, r.Height - h))
                Next
            End Using
            ' Only Legends(0) is painted, and it lists every series whatever its Legend property
            ' says, whereas the real Chart paints every legend and puts each series in the legend
            ' it names.
            If Legends.Count > 0 AndAlso Series.Count > 0 Then r = PaintLegend(g, Legends(0), r)
            ' Areas with a set Position take it in percent of what is left; the others share it top to bottom.
            Dim autoAreas = ChartAreas.Where(Function(a) a.Position.Auto).ToList()
            Dim plots As New Dictionary(Of String, Rectangle)
            ' One width for the Y labels of every area, so that aligned areas keep their labels clear.
            Dim yLabelW = 4 + CInt(ChartAreas.Select(Function(a) g.MeasureString(AxisYMax(a).ToString("N0"), Font).Width).DefaultIfEmpty(0).Max())
            For Each area As ChartArea In ChartAreas
                Dim ar As Rectangle
                If area.Position.Auto Then
                    Dim h = r.Height \ autoAreas.Count
                    ar = New Rectangle(r.X, r.Y + h * autoAreas.IndexOf(area), r.Width, h)
                Else
                    With area.Position
                        ar = Rectangle.Round(New RectangleF(r.X + r.Width * .X / 100, r.Y + r.Height * .Y / 100, r.Width * .Width / 100, r.Height * .Height / 100))
                    End With
                End If
                PaintArea(g, area, ar, plots, yLabelW)
            Next
        End Sub

        Private Function PaintLegend(g As Graphics, legend As Legend, r As Rectangle) As Rectangle
            Dim fh = Font.Height
            Dim widths = Series.Select(Function(s) fh + 4 + CInt(g.MeasureString(s.Name, Font).Width) + 12).ToList()
            Dim total = widths.Sum()
            Dim x = r.X + If(legend.Alignment = StringAlignment.Center, (r.Width - total) \ 2, If(legend.Alignment = StringAlignment.Far, r.Width - total, 0))
            ' Docking.Right, the default, and Docking.Left both put the legend in a row along the
            ' bottom here, whereas the real Chart places such a legend at the left or right side
            ' of the chart.
            Dim y = If(legend.Docking = Docking.Top, r.Y, r.Bottom - fh)
            For i = 0 To Series.Count - 1
                Using b As New SolidBrush(SeriesColor(i))
                    g.FillRectangle(b, x, y + 2, fh - 4, fh - 4)
                End Using
                g.DrawString(Series(i).Name, Font, Brushes.Black, x + fh, y)
                x += widths(i)
            Next
            Return New Rectangle(r.X, If(legend.Docking = Docking.Top, r.Y + fh + 4, r.Y), r.Width, Math.Max(0, r.Height - fh - 4))
        End Function

        Private Function AreaSeries(area As ChartArea) As List(Of Series)
            Return Series.Where(Function(s) s.ChartArea = area.Name OrElse (s.ChartArea = "" AndAlso ChartAreas.IndexOf(area) = 0)).ToList()
        End Function

        ''' <summary>Top of the area's Y axis: four whole, round steps (1, 2, 2.5 or 5 times a power of ten).</summary>
        Private Function AxisYMax(area As ChartArea) As Double
            Dim yMax = 4.0
            For Each s In AreaSeries(area)
                For Each p In s.Points
                    If p.YValues.Length > 0 Then yMax = Math.Max(yMax, p.YValues(0))
                Next
            Next
            Dim magnitude = Math.Pow(10, Math.Floor(Math.Log10(yMax / 4)))
            Return 4 * {1, 2, 2.5, 5, 10}.Select(Function(m) m * magnitude).First(Function(v) v >= yMax / 4 AndAlso v = Math.Floor(v))
        End Function

        Private Sub PaintArea(g As Graphics, area As ChartArea, ar As Rectangle, plots As Dictionary(Of String, Rectangle), yLabelW As Integer)
            Dim own = AreaSeries(area)
            Dim n = If(own.Count = 0, 0, own.Max(Function(s) s.Points.Count))
            Dim yMax = AxisYMax(area)
            Dim fh = Font.Height
            Dim labels = Enumerable.Range(0, n).Select(Function(i) own.Select(Function(s) If(i < s.Points.Count, s.Points(i).AxisLabel, "")).FirstOrDefault(Function(l) l <> "")).ToList()
            Dim labelW = If(n = 0, 0, labels.Max(Function(l) g.MeasureString(If(l, ""), Font).Width))
            Dim angle = area.AxisX.LabelStyle.Angle
            Dim rad = Math.Abs(angle) * Math.PI / 180
            Dim labelH = CInt(Math.Min(If(angle = 0, fh, labelW * Math.Sin(rad) + fh * Math.Cos(rad)), ar.Height * 0.4))
            Dim xTitleH = If(area.AxisX.Title = "", 0, fh)
            Dim yTitleW = If(area.AxisY.Title = "", 0, fh)
            Dim plot As New Rectangle(ar.X + yTitleW + yLabelW, ar.Y + fh, ar.Width - yTitleW - yLabelW - 8, ar.Height - fh - labelH - xTitleH - 6)
            If plots.ContainsKey(area.AlignWithChartArea) Then
                Dim other = plots(area.AlignWithChartArea)
                plot = New Rectangle(other.X, plot.Y, other.Width, plot.Height)
            End If
            plots(area.Name) = plot
            If plot.Width < 10 OrElse plot.Height < 10 Then Return

            Using titleBrush As New SolidBrush(area.AxisX.TitleForeColor), center As New StringFormat With {.Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Center}
                g.DrawString(area.AxisX.Title, Font, titleBrush, New RectangleF(plot.X, ar.Bottom - xTitleH, plot.Width, xTitleH), center)
                If yTitleW > 0 Then
                    Dim state = g.Save()
                    g.TranslateTransform(ar.X + fh / 2.0F, ar.Y + ar.Height / 2.0F)
                    g.RotateTransform(-90)
                    Using b As New SolidBrush(area.AxisY.TitleForeColor), oneLine As New StringFormat(center) With {.FormatFlags = StringFormatFlags.NoWrap, .Trimming = StringTrimming.EllipsisCharacter}
                        g.DrawString(area.AxisY.Title, Font, b, New RectangleF(-ar.Height / 2.0F, -fh / 2.0F, ar.Height, fh), oneLine)
                    End Using
                    g.Restore(state)
                End If
            End Using

            ' Y axis: four steps, grid lines in the axis's dash style.
            Using gridPen As New Pen(Color.Gray) With {.DashStyle = ToDashStyle(area.AxisY.MajorGrid.LineDashStyle)}, right As New StringFormat With {.Alignment = StringAlignment.Far, .LineAlignment = StringAlignment.Center}
                For k = 0 To 4
                    Dim y = plot.Bottom - plot.Height * k / 4.0F
                    If k > 0 AndAlso area.AxisY.MajorGrid.Enabled Then g.DrawLine(gridPen, plot.X, y, plot.Right, y)
                    g.DrawString((yMax * k / 4).ToString("N0"), Font, Brushes.Black, plot.X - 2, y, right)
                Next
            End Using
            g.DrawLine(Pens.Black, plot.X, plot.Y, plot.X, plot.Bottom)
            g.DrawLine(Pens.Black, plot.X, plot.Bottom, plot.Right, plot.Bottom)
            If n = 0 Then Return

            Dim slot = plot.Width / CSng(n)
            Dim colW = slot * 0.8F / own.Count
            Using small As New Font(Font.FontFamily, Math.Max(6, Font.Size - 1)), center As New StringFormat With {.Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Far}
                ' ChartType is never read, so every series is drawn as side-by-side columns,
                ' whereas the real Chart draws each series in its own chart type.
                For si = 0 To own.Count - 1
                    Dim s = own(si)
                    Using b As New SolidBrush(SeriesColor(Series.IndexOf(s)))
                        For i = 0 To s.Points.Count - 1
                            Dim v = If(s.Points(i).YValues.Length > 0, s.Points(i).YValues(0), 0)
                            ' A negative value gives a zero-height column and the Y axis here
                            ' always starts at 0, whereas the real Chart lowers its axis minimum
                            ' below zero and draws such a column downward.
                            Dim h = CSng(plot.Height * Math.Max(0, v) / yMax)
                            Dim x = plot.X + slot * i + slot * 0.1F + colW * si
                            g.FillRectangle(b, x, plot.Bottom - h, Math.Max(1, colW), h)
                            Dim text = v.ToString("N0")
                            If s.IsValueShownAsLabel AndAlso g.MeasureString(text, small).Width <= slot Then
                                g.DrawString(text, small, Brushes.Black, x + colW / 2, plot.Bottom - h, center)
                            End If
                        Next
                    End Using
                Next
            End Using

            ' X labels every step categories, the step being Interval or more when the labels would overlap.
            Dim needed = If(angle = 0, labelW + 4, fh + 2)
            Dim stepN = Math.Max(1, CInt(Math.Max(area.AxisX.Interval, Math.Ceiling(needed / slot))))
            Using fmt As New StringFormat With {.Alignment = If(angle = 0, StringAlignment.Center, If(angle < 0, StringAlignment.Far, StringAlignment.Near)), .LineAlignment = If(angle = 0, StringAlignment.Near, StringAlignment.Center)}
                For i = 0 To n - 1 Step stepN
                    If labels(i) Is Nothing Then Continue For
                    Dim state = g.Save()
                    g.SetClip(New Rectangle(ar.X + yTitleW, plot.Bottom, ar.Width - yTitleW, labelH + 2))
                    g.TranslateTransform(plot.X + slot * (i + 0.5F), plot.Bottom + 3)
                    g.RotateTransform(angle)
                    g.DrawString(labels(i), Font, Brushes.Black, 0, 0, fmt)
                    g.Restore(state)
                Next
            End Using
        End Sub

        Private Shared Function ToDashStyle(style As ChartDashStyle) As DashStyle
            Select Case style
                Case ChartDashStyle.Dash : Return DashStyle.Dash
                Case ChartDashStyle.DashDot : Return DashStyle.DashDot
                Case ChartDashStyle.DashDotDot : Return DashStyle.DashDotDot
                Case ChartDashStyle.Dot : Return DashStyle.Dot
                Case Else : Return DashStyle.Solid
            End Select
        End Function
    End Class

End Namespace
