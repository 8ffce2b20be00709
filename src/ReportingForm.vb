' Reporting screen for vehicle registration figures: the user picks a start and an end day on
' MonthCalendar1 in two clicks, which fills pickedStart and pickedEnd and enables the action
' buttons, and each button then runs stored procedures through WorkingModule.ExecuteSPToDataTable
' for that range. CreateReportsButton puts each result in the shared field dt, binds it to
' ReportingDGV and exports the grid to PDF through ReportingClass; XlsButton does the same into an
' EPPlus workbook. CompareReport fills dt1–dt3 and a tab-separated text view, which the clipboard
' button and the ClosedXML workbook button reuse later, so those two buttons depend on a prior
' comparison run. Database and export errors travel through the shared ExecutionError string into
' the two status labels. The HTML builders turn BRAND/region tables into Chart.js pages, and
' RenderAndExportHtml prints one of them to PDF through a hidden WebView2.
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports ClosedXML.Excel
Imports System.Reflection
Imports Microsoft.Web.WebView2.WinForms
Imports Microsoft.Web.WebView2.Core
Imports OfficeOpenXml
Imports OfficeOpenXml.Style
Imports OfficeOpenXml.Table

Public Class ReportingForm

    ''' <summary>
    ''' Start and end of the chosen range; both stay Nothing until the user has clicked twice.
    ''' pickedEnd names the export folder and is the only day the daily reports query, so both must
    ''' hold values before any action button runs, which the DateSelected handler ensures by
    ''' enabling the buttons only when both are set.
    ''' </summary>
    Private pickedStart As Date? = Nothing
    Private pickedEnd As Date? = Nothing
    ''' <summary>
    ''' Two-state toggle for the calendar: True means the next click sets the start, False means the
    ''' next click closes the range. Each completed pair flips it back to True.
    ''' </summary>
    Private isPickingStart As Boolean = True
    Private updatingSelection As Boolean = False  ' guard against re-entrancy
    ''' <summary>
    ''' Error text shared with WorkingModule.ExecuteSPToDataTable, which receives it as its first
    ''' argument, and with ExportDataToPDFFile, which appends to it; handlers read it after each
    ''' query to build their status message.
    ''' </summary>
    Public ExecutionError As String
    ''' <summary>
    ''' Days that have imported data, as loaded by BoldAllowedDates; the set is used only to bold
    ''' those days on the calendar, not to restrict which days can be picked.
    ''' </summary>
    Private AllowedDates As New HashSet(Of Date)
    ''' <summary>
    ''' Result of the most recent report query. CreateReportsButton_Click and XlsButton_Click
    ''' overwrite it per query and bind it to ReportingDGV, and the PDF and Excel exporters read the
    ''' grid, not this table.
    ''' </summary>
    Private dt As DataTable
    ''' <summary>
    ''' Comparison tables filled by CompareReport_Click and read again by ButtonOpenXLS_Click, so
    ''' the workbook reflects the last comparison run rather than the current calendar selection.
    ''' </summary>
    Private dt1, dt2, dt3 As DataTable


    Private Sub ExitToolTipButton_Click(sender As Object, e As EventArgs) Handles ExitToolTipButton.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Pulls a day into the calendar's MinDate..MaxDate window and drops the time part, so
    ''' SetSelectionRange never receives an out-of-range value. A day after MaxDate, for example,
    ''' comes back as MaxDate's date.
    ''' </summary>
    Private Function ClampToCalendarBounds(d As Date) As Date
        Dim minD = MonthCalendar1.MinDate.Date
        Dim maxD = MonthCalendar1.MaxDate.Date
        Dim x = d.Date
        If x < minD Then x = minD
        If x > maxD Then x = maxD
        Return x
    End Function

    ''' <summary>
    ''' Two-click range picker. The first click stores a single start day; the second builds the
    ''' range from that start to the clicked day, swapping them if the click is earlier, then trims
    ''' the span to MaxSelectionCount and the calendar bounds. After either click the three action
    ''' buttons are enabled with a green border only when both ends exist in order, and are
    ''' otherwise disabled with a red border.
    ''' </summary>
    Private Sub MonthCalendar1_DateSelected(sender As Object, e As DateRangeEventArgs) Handles MonthCalendar1.DateSelected
        ' Returns at once while a previous call is still running, so a selection change made
        ' inside this handler cannot start a nested pass that would flip isPickingStart a second
        ' time.
        If updatingSelection Then Return
        updatingSelection = True
        Try

            If isPickingStart Then
                ' Pick START (single day)
                Dim s = ClampToCalendarBounds(e.Start)
                ' Clearing pickedEnd disables the buttons below until the range is closed again,
                ' since the enabling check needs both values.
                pickedStart = s
                pickedEnd = Nothing

                ' Collapses the calendar's highlight to the single start day, discarding whatever
                ' span the click itself produced.
                MonthCalendar1.SetSelectionRange(s, s)

                ' Bolding only the start day replaces the data-day bolding from BoldAllowedDates;
                ' those days come back only when CreateAndExportPDF calls BoldAllowedDates again.
                MonthCalendar1.RemoveAllBoldedDates()
                MonthCalendar1.AddBoldedDate(s)

                MonthCalendar1.UpdateBoldedDates()
                Label1.Text = "Ημερομηνία αρχής : " & s.ToShortDateString

                ' <-- Start selection step completed, switch to waiting for END
                isPickingStart = False

            Else
                ' Known START: build a range START..(clicked END), respecting MaxSelectionCount
                Dim endClamped = ClampToCalendarBounds(e.Start)

                ' Falls back to the calendar's current selection start if pickedStart is empty; in
                ' the normal flow the first click has already set it.
                Dim startDate As Date = If(pickedStart.HasValue, pickedStart.Value, MonthCalendar1.SelectionStart.Date)
                Dim finalEnd As Date = endClamped

                ' Ensure ascending order
                If finalEnd < startDate Then
                    ' Swap so a click before the start still gives a valid range: a start on the
                    ' 10th and a click on the 3rd yield the range 3rd..10th.
                    Dim tmp = startDate : startDate = finalEnd : finalEnd = tmp
                End If

                ' Enforce MaxSelectionCount
                Dim max = Math.Max(1, MonthCalendar1.MaxSelectionCount)
                ' Inclusive day count. With MaxSelectionCount 366, set in the Load handler, a
                ' start on 1 January of a leap year and a click on 1 March of the next year count
                ' 426 days, so finalEnd becomes start plus 365 days, which is 31 December of the
                ' starting year and exactly 366 days.
                Dim days As Integer = CInt((finalEnd - startDate).TotalDays) + 1
                If days > max Then
                    finalEnd = startDate.AddDays(max - 1)
                End If

                ' Respect min/max dates in the control
                startDate = ClampToCalendarBounds(startDate)
                ' Clamped after trimming so both ends land inside the control even when the
                ' swapped start or the trimmed end fell outside it.
                finalEnd = ClampToCalendarBounds(finalEnd)
                ' pickedStart is rewritten because the swap may have moved the start to the
                ' clicked day.
                pickedStart = startDate
                Label1.Text = "Ημερομηνία αρχής : " & startDate.ToShortDateString

                ' Apply selection and UI
                MonthCalendar1.SetSelectionRange(startDate, finalEnd)

                ' Only the two range edges are bolded; the data-day bolding stays cleared until
                ' BoldAllowedDates runs again.
                MonthCalendar1.RemoveAllBoldedDates()
                MonthCalendar1.AddBoldedDate(startDate)
                MonthCalendar1.AddBoldedDate(finalEnd)

                MonthCalendar1.UpdateBoldedDates()
                Label2.Text = "Ημερομηνία τέλους : " & finalEnd.ToShortDateString
                ' ---- Save the picked END for query purposes ----
                pickedEnd = finalEnd
                ' <-- Pair complete, next click starts a new pair
                isPickingStart = True
            End If

            ' Enable buttons when a START–END pair is ready (and start <= end)
            If pickedStart.HasValue AndAlso pickedEnd.HasValue AndAlso pickedStart.Value <= pickedEnd.Value Then
                ' Enabled state: all three buttons get the same flat style with a green border.
                ' The disabled branch below differs only by Enabled = False and the red border
                ' colour.
                With CreateReportsButton
                    .Enabled = True
                    .FlatStyle = FlatStyle.Flat
                    .FlatAppearance.BorderSize = 2
                    .FlatAppearance.BorderColor = Color.Green
                    .FlatAppearance.MouseOverBackColor = Color.Honeydew
                    .FlatAppearance.MouseDownBackColor = Color.LightGreen
                End With
                With XlsButton
                    .Enabled = True
                    .FlatStyle = FlatStyle.Flat
                    .FlatAppearance.BorderSize = 2
                    .FlatAppearance.BorderColor = Color.Green
                    .FlatAppearance.MouseOverBackColor = Color.Honeydew
                    .FlatAppearance.MouseDownBackColor = Color.LightGreen
                End With
                With CompareReport
                    .Enabled = True
                    .FlatStyle = FlatStyle.Flat
                    .FlatAppearance.BorderSize = 2
                    .FlatAppearance.BorderColor = Color.Green
                    .FlatAppearance.MouseOverBackColor = Color.Honeydew
                    .FlatAppearance.MouseDownBackColor = Color.LightGreen
                End With
            Else
                With CreateReportsButton
                    .Enabled = False
                    .FlatStyle = FlatStyle.Flat
                    .FlatAppearance.BorderSize = 2
                    .FlatAppearance.BorderColor = Color.IndianRed
                    .FlatAppearance.MouseOverBackColor = Color.Honeydew
                    .FlatAppearance.MouseDownBackColor = Color.LightGreen
                End With
                With XlsButton
                    .Enabled = False
                    .FlatStyle = FlatStyle.Flat
                    .FlatAppearance.BorderSize = 2
                    .FlatAppearance.BorderColor = Color.IndianRed
                    .FlatAppearance.MouseOverBackColor = Color.Honeydew
                    .FlatAppearance.MouseDownBackColor = Color.LightGreen
                End With
                With CompareReport
                    .Enabled = False
                    .FlatStyle = FlatStyle.Flat
                    .FlatAppearance.BorderSize = 2
                    .FlatAppearance.BorderColor = Color.IndianRed
                    .FlatAppearance.MouseOverBackColor = Color.Honeydew
                    .FlatAppearance.MouseDownBackColor = Color.LightGreen
                End With

            End If

        Catch ex As Exception
            ' Any exception during selection is shown and swallowed; the Finally block still
            ' releases the guard so the next click is handled.
            MessageBox.Show("Date selection error: " & ex.Message)
        Finally
            ' Must run on every path, otherwise a single failure would make the guard check ignore
            ' every later click.
            updatingSelection = False
        End Try
    End Sub

    ''' <summary>
    ''' Writes to one of two status labels: ID 1 targets StatusLabel, ID 2 targets StatusSQLLabel,
    ''' and any other ID changes nothing. Application.DoEvents lets the label repaint while a long
    ''' synchronous job is still running on the UI thread, which is how the Excel export shows its
    ''' progress steps.
    ''' </summary>
    Public Sub UpdateStatusLabel(ID As SByte, InputText As String, Optional SelectedColor As Color = Nothing)
        If ID = 1 Then
            StatusLabel.Text = InputText
            StatusLabel.BackColor = SelectedColor
        ElseIf ID = 2 Then
            StatusSQLLabel.Text = InputText
            StatusSQLLabel.BackColor = SelectedColor
        End If
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Sets the title from the assembly version, caps a selection at 366 days, bolds the data days,
    ''' and starts with every action button disabled behind a red border until a full range is
    ''' picked. The clipboard and Open-XLS buttons stay off until CompareReport_Click has produced
    ''' data.
    ''' </summary>
    Private Sub ReportingForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Update Text
        Dim BuildVersion As Version = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version
        Me.Text = "Φόρμα δημιουργίας Report : " & BuildVersion.Major.ToString & "." & BuildVersion.Minor.ToString & "." & BuildVersion.Build.ToString & "." & BuildVersion.Revision.ToString
        ReportingDGV.DataSource = Nothing
        MonthCalendar1.MaxSelectionCount = 366
        Label1.Text = ""
        Label2.Text = ""
        ' Gives the left splitter panel room for the calendar plus a 20-pixel margin.
        SplitContainer1.SplitterDistance = MonthCalendar1.Width + 20
        BoldAllowedDates()
        ReportGraph.Clear()
        ReportGraph.Text = ""
        Clipboardbutton.Enabled = False
        ButtonOpenXLS.Enabled = False

        With CreateReportsButton
            .Enabled = False
            .FlatStyle = FlatStyle.Flat
            .FlatAppearance.BorderSize = 3
            .FlatAppearance.BorderColor = Color.IndianRed
            .FlatAppearance.MouseOverBackColor = Color.Honeydew
            .FlatAppearance.MouseDownBackColor = Color.LightGreen
        End With
        With XlsButton
            .Enabled = False
            .FlatStyle = FlatStyle.Flat
            .FlatAppearance.BorderSize = 3
            .FlatAppearance.BorderColor = Color.IndianRed
            .FlatAppearance.MouseOverBackColor = Color.Honeydew
            .FlatAppearance.MouseDownBackColor = Color.LightGreen
        End With
        With CompareReport
            .Enabled = False
            .FlatStyle = FlatStyle.Flat
            .FlatAppearance.BorderSize = 3
            .FlatAppearance.BorderColor = Color.IndianRed
            .FlatAppearance.MouseOverBackColor = Color.Honeydew
            .FlatAppearance.MouseDownBackColor = Color.LightGreen
        End With
        ' DefaultBackColor is the form's default background, so both labels start empty with a
        ' neutral look.
        UpdateStatusLabel(2, "", DefaultBackColor)
        UpdateStatusLabel(1, "", DefaultBackColor)
    End Sub

    ''' <summary>
    ''' Replaces all calendar bolding with the days returned by
    ''' WorkingModule.LoadUniqueDatesIntoSet. With an empty set nothing is assigned, so the calendar
    ''' ends with no bolded days after the removal above. UpdateBoldedDates makes the control
    ''' repaint the change.
    ''' </summary>
    Private Sub BoldAllowedDates()
        MonthCalendar1.RemoveAllBoldedDates()
        ' The field is replaced rather than merged, so days that no longer come back from the
        ' source lose their bolding on the next call.
        AllowedDates = WorkingModule.LoadUniqueDatesIntoSet()
        If AllowedDates.Count > 0 Then
            MonthCalendar1.BoldedDates = AllowedDates.Select(Function(d) d.Date).ToArray()
        End If
        MonthCalendar1.UpdateBoldedDates()
    End Sub

    ''' <summary>
    ''' Produces a standalone Chart.js polar-area page from a BRAND/TOTAL table. Rows lacking either
    ''' column, with null values, or holding the GRAND TOTAL summary are dropped, and the rest are
    ''' sorted by total, largest first. TOTAL goes through SafeInt, so text that is not a plain
    ''' integer counts as 0.
    ''' </summary>
    Private Function BuildHtmlPolarArea(dt As DataTable, Optional topN As Integer = 12, Optional groupOthers As Boolean = True) As String
        ' dt contains columns "BRAND" and "TOTAL".  We only use individual brands, not GRAND TOTAL.
        Dim Stats = dt.AsEnumerable().
            Where(Function(r) dt.Columns.Contains("BRAND") AndAlso dt.Columns.Contains("TOTAL") AndAlso
                          Not IsDBNull(r("BRAND")) AndAlso Not IsDBNull(r("TOTAL")) AndAlso
                          Not String.Equals(CStr(r("BRAND")), "GRAND TOTAL", StringComparison.OrdinalIgnoreCase)).
            Select(Function(r) New With {.Brand = CStr(r("BRAND")), .Total = SafeInt(r("TOTAL"))}).
            OrderByDescending(Function(x) x.Total).
            ToList()

        ' Optionally collapse the tail into “Others”
        Dim labels As New List(Of String)
        Dim values As New List(Of Integer)

        ' An empty result still gets one slice so Chart.js has something to draw; its value of 1
        ' carries no meaning.
        If Stats.Count = 0 Then
            labels.Add("No data") : values.Add(1)
        ElseIf topN > 0 AndAlso Stats.Count > topN Then
            ' With 15 brands and topN 12, the top 12 are kept and the remaining 3 are summed into
            ' one "Other" slice, which is left out if that sum is 0 or groupOthers is False. A
            ' topN of 0 or less skips the cut and falls to the branch that keeps every brand.
            labels.AddRange(Stats.Take(topN).Select(Function(x) x.Brand))
            values.AddRange(Stats.Take(topN).Select(Function(x) x.Total))
            If groupOthers Then
                Dim rest = Stats.Skip(topN).Sum(Function(x) x.Total)
                If rest > 0 Then
                    labels.Add("Other") : values.Add(rest)
                End If
            End If
        Else
            labels.AddRange(Stats.Select(Function(x) x.Brand))
            values.AddRange(Stats.Select(Function(x) x.Total))
        End If

        ' Labels become a JavaScript array literal; only double quotes are backslash-escaped, so a
        ' brand written A"B appears as "A\"B".
        Dim labelsJs As String = "[" & String.Join(",", labels.Select(Function(s) """" & s.Replace("""", "\""") & """")) & "]"
        ' Integers are joined with commas, giving for instance [120,85,40].
        Dim valuesJs As String = "[" & String.Join(",", values) & "]"

        Dim sb As New System.Text.StringBuilder()
        sb.AppendLine("<!doctype html><html><head>")
        sb.AppendLine("<meta charset='utf-8'/>")
        sb.AppendLine("<meta name='viewport' content='width=device-width, initial-scale=1'/>")
        sb.AppendLine("<title>Car Registrations – Polar Area</title>")

        ' Chart.js 4 UMD build (no ESM import)
        sb.AppendLine("<script src='https://cdn.jsdelivr.net/npm/chart.js@4.4.1/dist/chart.umd.min.js'></script>")

        sb.AppendLine("<style>")
        sb.AppendLine("body{font-family:Segoe UI,Arial,sans-serif;background:#f7f9fb;margin:0;padding:40px}")
        sb.AppendLine(".card{max-width:900px;margin:0 auto;background:#fff;border-radius:18px;box-shadow:0 12px 30px rgba(0,0,0,.08);padding:28px}")
        sb.AppendLine("h2{margin:0 0 6px 0;font-weight:700;text-align:center}.sub{color:#6b7280;text-align:center;margin-bottom:20px}")
        sb.AppendLine("canvas{max-width:780px;max-height:780px;display:block;margin:0 auto}")
        sb.AppendLine("</style></head><body>")

        sb.AppendLine("<div class='card'>")
        sb.AppendLine("<h2>Car Registrations by Brand</h2>")
        ' The subtitle shows the day the page is generated, not the queried range.
        sb.AppendLine("<div class='sub'>Date: " & DateTime.Now.ToString("dd/MM/yyyy") & "</div>")
        sb.AppendLine("<canvas id='polar'></canvas></div>")

        ' Build chart in classic script (no type=module)
        sb.AppendLine("<script>")
        sb.AppendLine("const labels=" & labelsJs & "; const values=" & valuesJs & ";")
        ' Hue steps of 29 degrees spread the colours: slice 0 gets hue 0, slice 1 hue 29, and
        ' slice 13 hue 377 mod 360 = 17.
        sb.AppendLine("const colors = labels.map((_,i)=>`hsl(${(i*29)%360} 75% 60%)`);")
        sb.AppendLine("new Chart(document.getElementById('polar'),{type:'polarArea',")
        sb.AppendLine(" data:{labels,datasets:[{data:values,backgroundColor:colors}]},")
        ' Radial tick labels are hidden, so slice sizes are read against the legend on the right.
        sb.AppendLine(" options:{plugins:{legend:{position:'right'}}, scales:{r:{ticks:{display:false}}}, animation:{duration:900}}});")
        sb.AppendLine("</script></body></html>")

        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Builds a two-ring Chart.js doughnut page: the inner ring has one slice per brand, the outer
    ''' ring one slice per non-zero region value of each brand, listed brand by brand in the same
    ''' order as the inner slices. Missing BRAND or TOTAL columns throw; the GRAND TOTAL row and
    ''' brands with a null or zero TOTAL are excluded.
    ''' </summary>
    Private Function BuildHtmlNestedDoughnut(dt As DataTable) As String

        ' Region column names looked up in the table; a missing one contributes 0 for every brand.
        Dim regionColumns() As String = {"ATHENS", "SALONICA", "EPIRUS", "THESSALY", "THRACE",
                                 "CRETE", "MACEDONIA", "AEGEAN ISL", "IONIAN ISL", "PELOPONESE", "CENTRAL GR"}

        If Not dt.Columns.Contains("BRAND") OrElse Not dt.Columns.Contains("TOTAL") Then
            Throw New Exception("Expected columns 'BRAND' and 'TOTAL' not found in DataTable.")
        End If

        Dim brandRows = dt.AsEnumerable().
        Where(Function(r) Not IsDBNull(r("BRAND")) AndAlso
                      Not String.Equals(CStr(r("BRAND")), "GRAND TOTAL", StringComparison.OrdinalIgnoreCase) AndAlso
                      Not IsDBNull(r("TOTAL")) AndAlso
                      SafeInt(r("TOTAL")) > 0).ToList()

        Dim brandLabels = brandRows.Select(Function(r) CStr(r("BRAND"))).ToList()
        Dim brandValues = brandRows.Select(Function(r) SafeInt(r("TOTAL"))).ToList()

        Dim brandColors As New List(Of String)
        For i = 0 To brandRows.Count - 1
            ' Hue step of 47 per brand: brand 0 gets hue 0 and brand 8 gets 376 mod 360 = 16. The
            ' same hue is reused below for that brand's regions.
            brandColors.Add($"hsl({(i * 47) Mod 360},80%,55%)")
        Next

        ' =========================================================
        ' ===== REGION DATA EXTRACTION (provinces) ================
        ' =========================================================
        Dim allReg As New List(Of String)
        Dim allVals As New List(Of Integer)
        Dim allCols As New List(Of String)

        For brandIndex = 0 To brandRows.Count - 1
            Dim br = brandRows(brandIndex)
            ' Region slices share their brand's hue so the outer ring groups visually with the
            ' matching inner slice.
            Dim hue = (brandIndex * 47) Mod 360

            ' Collect regions for this brand (skip zeros/missing)
            Dim k As Integer = 0
            For Each reg In regionColumns
                ' A region counts only when its column exists and the cell is not null; text that
                ' SafeInt cannot read becomes 0 and is then skipped.
                Dim v As Integer = If(dt.Columns.Contains(reg) AndAlso Not IsDBNull(br(reg)), SafeInt(br(reg)), 0)
                If v > 0 Then
                    allReg.Add(reg)
                    allVals.Add(v)
                    ' Lightness rises 3 points per region position, and k counts every region
                    ' including skipped ones, so a region keeps the same shade across brands: for
                    ' brand index 2, hue 94, CRETE at position 5 becomes hsl(94,70%,55%).
                    allCols.Add($"hsl({hue},70%,{40 + k * 3}%)")
                End If
                k += 1
            Next

        Next

        ' Serialize region arrays
        Dim regLabelsJs As String = "[" & String.Join(",", allReg.Select(Function(s) """" & s.Replace("""", "\""") & """")) & "]"
        ' The three region arrays stay index-aligned: entry n of labels, values and colours
        ' describes the same outer slice.
        Dim regValuesJs As String = "[" & String.Join(",", allVals) & "]"
        Dim regColorsJs As String = "[" & String.Join(",", allCols.Select(Function(s) """" & s & """")) & "]"

        Dim brandLabelsJs As String = "[" & String.Join(",", brandLabels.Select(Function(s) """" & s.Replace("""", "\""") & """")) & "]"
        Dim brandValuesJs As String = "[" & String.Join(",", brandValues) & "]"
        Dim brandColorsJs As String = "[" & String.Join(",", brandColors.Select(Function(s) """" & s & """")) & "]"

        ' --- Final HTML (with hover tooltips for provinces ring) ---
        Dim html As String =
        $"<!DOCTYPE html>
<html>
<head>
  <meta charset='UTF-8'>
  <script src='https://cdn.jsdelivr.net/npm/chart.js@4.4.1/dist/chart.umd.min.js'></script>
  <script src='https://cdn.jsdelivr.net/npm/chartjs-plugin-datalabels@2'></script>
  <style>
    body{{font-family:Segoe UI,Arial,sans-serif;background:#f7f9fb;margin:0;padding:24px}}
   .wrap{{width:1240px;max-width:98vw;margin:0 auto;text-align:center}}
    canvas{{width:100%;max-width:3000px;max-height:780px}}
    .note{{margin-top:10px;font-size:14px;color:#555;font-style:italic;}}
  </style>
</head>
<body>
  <div class='wrap'>
    <canvas id='chart'></canvas>
<div class='note'>* Brands under 2% are not displayed on the chart.</div>
  </div>
  <script>
    Chart.register(ChartDataLabels);

    const brandLabels = {brandLabelsJs};
    const brandValues = {brandValuesJs};
    const brandColors = {brandColorsJs};

    const provLabels = {regLabelsJs};
    const provValues = {regValuesJs};
    const provColors = {regColorsJs};

    const brandTotalSum = (brandValues || []).reduce((a,b)=>a+b,0) || 1;

    function sliceRatio(ctx) {{
      const meta = ctx.chart.getDatasetMeta(ctx.datasetIndex);
      const el = meta.data[ctx.dataIndex];
      if (!el) return 0;
      return el.circumference / (2*Math.PI);
    }}

    new Chart(document.getElementById('chart'), {{
      type: 'doughnut',
      data: {{
        datasets: [
          // OUTER ring: Provinces — labels OUTSIDE
          {{
            label: 'Provinces',
            data: provValues,
            backgroundColor: provColors,
            borderColor: 'black',
            borderWidth: 1,
            spacing: 0,

            radius: '100%',
            cutout: '55%',

            datalabels: {{
              display: true,
              color: '#111',
              textStrokeColor: 'white',
              textStrokeWidth: 3,
              font: {{ weight: '100', size: 10 }},
              formatter: (value, ctx) => value ? (provLabels[ctx.dataIndex] + ' - ' + value) : '',
              anchor: 'top',
              align: 'top',
              offset: 5,
              clamp: true,
              clip: false
            }}
          }},
          // INNER ring: Brands — labels inside
          {{
            label: 'Brands',
            data: brandValues,
            backgroundColor: brandColors,
            borderColor: 'black',
            borderWidth: 1,
            spacing: 0,

            radius: '150%',
            cutout: '0%',

            datalabels: {{
              display: true,
              color: '#fff',
              font: {{ weight: 'bold', size: 13 }},
              formatter: (value, ctx) => {{
                const name = brandLabels[ctx.dataIndex] || '';
                const pct = Math.round((value / brandTotalSum) * 100);
                if (pct < 2) return '';
                return name + ' ' + pct + '% (' + value + ')';
              }},
              anchor: 'center',
              align: 'center',
              offset: 600,  // push outward from ring center
              rotation: (ctx) => {{
                const meta = ctx.chart.getDatasetMeta(ctx.datasetIndex);
                const arc  = meta.data[ctx.dataIndex];
                if (!arc) return 0;
                // mid-angle in degrees
                let deg = ((arc.startAngle + arc.endAngle) / 2) * 180 / Math.PI;
                // keep upright: flip if facing left
                if (deg > 90 && deg < 270) deg += 180;
                return deg;
              }},
              clamp: true,
              clip: false
            }}
          }}
        ]
      }},
      options: {{
        responsive: true,
        maintainAspectRatio: false,
        animation: {{ duration: 0 }},
        plugins: {{
          legend: {{
            position: 'right',
            labels: {{
              generateLabels: function(chart) {{
                const ds = chart.data.datasets[1] || {{ data: [], backgroundColor: [] }};
                const data = ds.data || [];
                const sum = data.reduce((a,b)=>a+b,0) || 1;
                return data.map((v,i) => {{
                  const pct = Math.round((v / sum) * 100);
                  return {{
                    text: brandLabels[i] + ' — ' + pct + '%',
                    fillStyle: ds.backgroundColor[i],
                    strokeStyle: '#000',
                    lineWidth: 1,
                    hidden: false,
                    index: i
                  }};
                }});
              }}
            }}
          }},
          tooltip: {{
            enabled: true,
            callbacks: {{
              title: (items) => {{
                const ctx = items[0];
                if (ctx.datasetIndex === 1) {{
                  return brandLabels[ctx.dataIndex] || '';
                }} else if (ctx.datasetIndex === 0) {{
                  return provLabels[ctx.dataIndex] || '';
                }}
                return '';
              }},
              label: (ctx) => {{
                const value = ctx.parsed;
                if (ctx.datasetIndex === 1) {{
                  const pct = Math.round((value / (brandTotalSum || 1)) * 100);
                  return `${{value}} (${{pct}}%)`;
                }} else if (ctx.datasetIndex === 0) {{
                  return `${{value}}`;
                }}
                return `${{value}}`;
              }}
            }}
          }}
        }}
      }}
    }});
  </script>
</body>
</html>"

        ' The interpolated page doubles literal braces. In it, brand percentages are taken against
        ' the sum of brand values, or 1 when that sum is 0, which avoids dividing by zero; inner
        ' labels under 2% are blanked, the legend is built only from the inner ring, and inner
        ' labels are rotated to the slice's mid-angle and turned 180 degrees when facing left so
        ' the text stays upright.
        Return html
    End Function

    ''' <summary>
    ''' Builds a grouped bar chart page: one bar group per brand, one bar per region, and a black
    ''' outline bar behind each group at that brand's region total. Unlike the doughnut builder,
    ''' every region column is required and a missing one throws. Empty input, an all-zero table and
    ''' a table where no brand reaches 2% return short placeholder HTML instead of a chart.
    ''' </summary>
    Private Function BuildHtmlGroupedBarsWithFrame(dt As DataTable) As String
        If dt Is Nothing OrElse dt.Rows.Count = 0 Then
            Return "<p>No data.</p>"
        End If

        Dim regionColumns() As String = {"ATHENS", "SALONICA", "EPIRUS", "THESSALY", "THRACE",
                                     "CRETE", "MACEDONIA", "AEGEAN ISL", "IONIAN ISL", "PELOPONESE", "CENTRAL GR"}

        If Not dt.Columns.Contains("BRAND") Then Throw New Exception("Expected column 'BRAND' not found in DataTable.")
        For Each r In regionColumns
            If Not dt.Columns.Contains(r) Then Throw New Exception($"Expected region column '{r}' not found in DataTable.")
        Next

        ' --- Build rows first ---
        Dim allRows = dt.AsEnumerable().
        Where(Function(r) Not IsDBNull(r("BRAND")) AndAlso
                        Not String.Equals(CStr(r("BRAND")), "GRAND TOTAL", StringComparison.OrdinalIgnoreCase)).
        Select(Function(r)
                   ' Trimmed so a brand name with surrounding spaces is labelled the same as one
                   ' without.
                   Dim brandName As String = CStr(r("BRAND")).Trim()
                   Dim vals As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
                   Dim rowTotal As Integer = 0
                   For Each reg In regionColumns
                       ' Null region cells count as 0. The row total here is the sum of the
                       ' regions; this builder never reads the TOTAL column.
                       Dim v As Integer = If(IsDBNull(r(reg)), 0, SafeInt(r(reg)))
                       vals(reg) = v
                       rowTotal += v
                   Next
                   Return New With {.Brand = brandName, .Vals = vals, .Total = rowTotal}
               End Function).
        Where(Function(x) x.Total > 0).
        ToList()

        ' --- Compute grand total before filtering ---
        Dim grandTotal As Integer = allRows.Sum(Function(x) x.Total)
        ' Zero-total brands were already removed, so an empty list, whose sum is 0, is what
        ' normally lands here.
        If grandTotal <= 0 Then
            Return "<p>No data.</p>"
        End If

        ' --- Keep only brands ≥ 2% of grand total ---
        Dim filtered = allRows.
        Where(Function(x) (x.Total / grandTotal) >= 0.02).
        OrderByDescending(Function(x) x.Total).
        ToList()

        ' The 2% test above divides two Integers with /, which in VB yields a Double, so it is a
        ' true ratio: with a grand total of 5000, a brand at 99 (1.98%) is dropped and one at 100
        ' (2.00%) is kept. The survivors are ordered by total, largest first.
        If filtered.Count = 0 Then
            Return "<p>No brands meet the 2% threshold.</p>"
        End If

        ' --- Flatten rows ---
        Dim brandLabels As List(Of String) = filtered.Select(Function(x) x.Brand).ToList()

        ' One list per region, each holding one value per kept brand in brandLabels order, so
        ' index i in every list refers to brand i.
        Dim regionDataByReg As New Dictionary(Of String, List(Of Integer))(StringComparer.OrdinalIgnoreCase)
        For Each reg In regionColumns
            regionDataByReg(reg) = New List(Of Integer)
        Next

        For Each x In filtered
            For Each reg In regionColumns
                regionDataByReg(reg).Add(x.Vals(reg))
            Next
        Next

        Dim brandLabelsJs As String = "[" & String.Join(",", brandLabels.Select(Function(s) """" & s.Replace("""", "\""") & """")) & "]"
        Dim regionObj As New StringBuilder
        regionObj.Append("{")
        For i = 0 To regionColumns.Length - 1
            Dim reg = regionColumns(i)
            Dim arr = "[" & String.Join(",", regionDataByReg(reg)) & "]"
            ' Writes "REGION":[v0,v1,...], producing an object literal keyed by region name that
            ' the page reads as REGION_DATA[reg].
            regionObj.Append("""").Append(reg.Replace("""", "\""")).Append(""":").Append(arr)
            If i < regionColumns.Length - 1 Then regionObj.Append(",")
        Next
        regionObj.Append("}")

        ' Eleven colours, one per region column. The page picks REGION_COLORS[i mod length] before
        ' dropping empty regions, so region i keeps colour i even when earlier all-zero regions
        ' get no dataset.
        Dim palette() As String = {"#5B8FF9", "#61DDAA", "#65789B",
                               "#F6BD16", "#7262fd", "#78D3F8",
                               "#9661BC", "#F6903D", "#1E9493",
                               "#F08BB4", "#6DC8EC"}
        Dim palJs As String = "[" & String.Join(",", palette.Select(Function(s) """" & s & """")) & "]"

        ' In the page, zero values become null so no empty stubs are drawn and tooltips and data
        ' labels skip them, regions that are zero for every brand get no dataset, and the frame
        ' dataset sums each brand's region values. The frame uses full bar and category width so
        ' it encloses the narrower region bars. Legend, tooltip and datalabels all recognise the
        ' frame by the label 'Total Frame', so that text must change everywhere at once.
        Dim html As String =
    $"<!DOCTYPE html>
<html>
<head>
  <meta charset='UTF-8'>
  <script src='https://cdn.jsdelivr.net/npm/chart.js@4.4.1/dist/chart.umd.min.js'></script>
  <script src='https://cdn.jsdelivr.net/npm/chartjs-plugin-datalabels@2'></script>
  <style>
    body{{font-family:Segoe UI,Arial,sans-serif;background:#f7f9fb;margin:0;padding:24px}}
    .wrap{{width:1240px;max-width:98vw;margin:0 auto;text-align:center}}
    canvas{{width:100%;max-width:3000px;max-height:780px}}
    .note{{margin-top:10px;font-size:14px;color:#555;font-style:italic;}}
  </style>
</head>
<body>
  <div class='wrap'>
    <canvas id='chart'></canvas>
    <div class='note'>* Brands under 2% are not displayed on the chart.</div>
  </div>
  <script>
    Chart.register(ChartDataLabels);

    const REGIONS = {ToJsonStringArrayInline(regionColumns)};
    const BRAND_LABELS = {brandLabelsJs};
    const REGION_DATA = {regionObj.ToString()};
    const REGION_COLORS = {palJs};

    // --- Region datasets (grouped bars) ---
    // - convert 0 -> null to hide per-point empty bars
    // - skip regions that are entirely zero/null
    const regionDatasets = REGIONS.map((reg, i) => {{
      const raw = REGION_DATA[reg] || [];
      const cleaned = raw.map(v => {{
        const n = Number(v);
        return (isNaN(n) || n === 0) ? null : n;
      }});
      if (!cleaned.some(v => v !== null)) return null;

      const color = REGION_COLORS[i % REGION_COLORS.length];
      return {{
        label: reg,
        data: cleaned,
        backgroundColor: (ctx) => (ctx.raw == null ? 'rgba(0,0,0,0)' : color),
        borderColor:     (ctx) => (ctx.raw == null ? 'rgba(0,0,0,0)' : '#ccc'),
        borderWidth:     (ctx) => (ctx.raw == null ? 0 : 1),
        barPercentage: 0.85,
        categoryPercentage: 0.7,
        order: 1   // draw above the frame
      }};
    }}).filter(ds => ds !== null);

    // --- Brand frame dataset (transparent fill, border only) ---
    const brandTotals = BRAND_LABELS.map((_, i) =>
      REGIONS.reduce((s, r) => s + ((REGION_DATA[r]?.[i] ?? 0) || 0), 0)
    );

    const frameDataset = {{
      label: 'Total Frame',
      data: brandTotals,
      backgroundColor: 'rgba(0,0,0,0)',
      borderColor: '#000',    // frame color (black); change if you like
      borderWidth: 2,
      barPercentage: 1.0,
      categoryPercentage: 1.0,
      order: 0                // draw behind region bars
    }};

    const datasets = [...regionDatasets, frameDataset];
    const data = {{ labels: BRAND_LABELS, datasets }};

    const chart = new Chart(document.getElementById('chart'), {{
      type: 'bar',
      data,
      options: {{
        indexAxis: 'x',
        responsive: true,
        maintainAspectRatio: false,
        animation: {{ duration: 0 }},
        scales: {{
          x: {{ stacked: false, title: {{ display: true, text: 'Brand' }} }},
          y: {{ stacked: false, title: {{ display: true, text: 'Units' }} }}
        }},
        plugins: {{
          legend: {{
            position: 'top',
            labels: {{
              boxWidth: 12,
              // hide the frame from the legend
              filter: (item) => item.text !== 'Total Frame'
            }}
          }},
          tooltip: {{
            mode: 'index',
            intersect: false,
            // hide frame dataset and any null points from tooltip
            filter: (item) => item.dataset?.label !== 'Total Frame' && item.raw != null,
            callbacks: {{
              title: (items) => items?.[0]?.label ?? '',
              afterBody: (items) => {{
                const i = items?.[0]?.dataIndex ?? -1;
                if (i < 0) return '';
                const total = regionDatasets.reduce((s, ds) => s + ((ds.data[i] ?? 0) || 0), 0);
                return 'Total: ' + total;
              }}
            }}
          }},
          datalabels: {{
            // show values only for real bars (not frame, not null)
            display: (ctx) => ctx.dataset?.label !== 'Total Frame' && ctx.raw != null,
            color: '#111',
            textStrokeColor: 'white',
            textStrokeWidth: 2,
            clamp: true,
            align: 'end',
            anchor: 'end',
            formatter: (value) => value ?? '',
            font: (ctx) => {{
              const cats = ctx.chart?.data?.labels?.length || 0;
              return {{ size: cats > 20 ? 9 : 11 }};
            }}
          }}
        }}
      }}
    }});
  </script>
</body>
</html>"

        Return html
    End Function

    ''' <summary>
    ''' Serialises strings into a JavaScript array literal. A null entry becomes an empty string, a
    ''' comma precedes every item except the first, and double quotes are backslash-escaped, so
    ''' {"A", Nothing} gives ["A",""].
    ''' </summary>
    Private Function ToJsonStringArrayInline(values As IEnumerable(Of String)) As String
        Dim sb = New StringBuilder()
        sb.Append("[")
        Dim first = True
        For Each v In values
            If Not first Then sb.Append(",") Else first = False
            sb.Append("""").Append(If(v, String.Empty).Replace("""", "\""")).Append("""")
        Next
        sb.Append("]")
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Lenient integer conversion for table cells: Nothing and DBNull give 0, and any other value
    ''' is converted through its text with Integer.TryParse under the current culture, returning 0
    ''' when parsing fails. "42" gives 42, while "4.5" or a number beyond Integer range gives 0.
    ''' </summary>
    Private Function SafeInt(value As Object) As Integer
        If value Is Nothing OrElse IsDBNull(value) Then Return 0
        Dim n As Integer
        If Integer.TryParse(value.ToString(), n) Then Return n
        Return 0
    End Function

    ''' <summary>
    ''' Builds a simple pie chart page from BRAND/TOTAL rows. Unlike the other builders, TOTAL goes
    ''' through Convert.ToInt32 rather than SafeInt, so every row other than GRAND TOTAL needs a
    ''' TOTAL that converts. RenderAndExportHtml calls it with topN 10.
    ''' </summary>
    Private Function BuildHtmlPie(dt As DataTable, Optional topN As Integer = 10, Optional groupOthers As Boolean = True) As String
        Dim allStats As New List(Of KeyValuePair(Of String, Integer))
        For Each row As DataRow In dt.Rows
            Dim brand As String = row("BRAND").ToString()
            ' ToUpper makes the summary-row test case-insensitive, matching the OrdinalIgnoreCase
            ' tests in the other builders.
            If brand.ToUpper() = "GRAND TOTAL" Then Continue For
            Dim total As Integer = Convert.ToInt32(row("TOTAL"))
            allStats.Add(New KeyValuePair(Of String, Integer)(brand, total))
        Next
        Dim sorted = allStats.OrderByDescending(Function(x) x.Value).ToList()
        Dim stats As New List(Of KeyValuePair(Of String, Integer))
        ' With 14 brands, topN 10 and groupOthers True, the top 10 are kept plus an "Others" slice
        ' summing the last 4. With groupOthers False every brand is kept and topN has no effect.
        ' An empty table yields empty arrays.
        If groupOthers AndAlso sorted.Count > topN Then
            stats.AddRange(sorted.Take(topN))
            stats.Add(New KeyValuePair(Of String, Integer)("Others", sorted.Skip(topN).Sum(Function(x) x.Value)))
        Else
            stats = sorted
        End If

        ' Labels are single-quoted JavaScript strings, so backslashes are doubled first and
        ' apostrophes escaped second; the reverse order would double the backslash just inserted
        ' before each apostrophe.
        Dim labelsJs = String.Join(",", stats.Select(Function(x) $"'{x.Key.Replace("\", "\\").Replace("'", "\'")}'"))
        Dim valuesJs = String.Join(",", stats.Select(Function(x) x.Value))

        ' This page loads Chart.js and the datalabels plugin without a version in the address,
        ' unlike the polar and doughnut pages, and supplies ten fixed slice colours.
        Dim html = $"<!DOCTYPE html>
<html>
<head>
    <meta charset='UTF-8'>
    <script src='https://cdn.jsdelivr.net/npm/chart.js'></script>
    <script src='https://cdn.jsdelivr.net/npm/chartjs-plugin-datalabels'></script>
</head>
<body>
    <canvas id='myChart' style='width:100%;max-width:700px;height:400px'></canvas>
    <script>
        const ctx = document.getElementById('myChart');
        new Chart(ctx, {{
            type: 'pie',
            data: {{
                labels: [{labelsJs}],
                datasets: [{{
                    data: [{valuesJs}],
                    backgroundColor: [
                        '#FF6384','#36A2EB','#FFCE56','#4BC0C0','#9966FF',
                        '#FF9F40','#C9CBCF','#8BC34A','#F44336','#00BCD4'
                    ]
                }}]
            }},
            options: {{
                plugins: {{
                    legend: {{ position: 'right' }},
                    datalabels: {{
                        color: '#fff',
                        formatter: (value, ctx) => value
                    }}
                }}
            }}
        }});
    </script>
</body>
</html>"
        Return html
    End Function

    Private Sub ExportToPDFToolTipButton_Click(sender As Object, e As EventArgs)

    End Sub

    ''' <summary>
    ''' Takes a text snapshot of the grid: header texts, and each cell as a string, with null cells
    ''' as "". Any exception is added to ExecutionError and returns False.
    ''' </summary>
    Private Function ExportDataToPDFFile(Spread As Boolean, HeaderTitle As String, PathToExportData As String, TodaysDay As String, ReportDate As String) As Boolean
        ' The PDF itself is written by ReportingClass.ExportDailyTerritoryReport; this method only
        ' assembles its inputs from ReportingDGV, so the grid must already be bound to the report
        ' data, as CreateAndExportPDF does before calling it.
        Try
            Dim MyReporting As New ReportingClass
            Dim ColumnNames As New List(Of String)
            Dim p As Integer

            ' A missing grid returns False without adding anything to ExecutionError.
            If ReportingDGV Is Nothing Then
                Return False
            End If

            ' Extract column headers
            For Each col As DataGridViewColumn In ReportingDGV.Columns
                ColumnNames.Add(col.HeaderText)
            Next

            ' Extract row data
            Dim DGVData As New List(Of String())()

            For Each row As DataGridViewRow In ReportingDGV.Rows
                ' Skips the placeholder row the grid shows when users may add rows.
                If row.IsNewRow Then Continue For
                ' VB array bounds are inclusive, so Columns.Count - 1 sizes the array to exactly
                ' one slot per column.
                Dim rowData(ReportingDGV.Columns.Count - 1) As String
                For p = 0 To ReportingDGV.Columns.Count - 1
                    rowData(p) = If(row.Cells(p).Value IsNot Nothing, row.Cells(p).Value.ToString(), "")
                Next
                DGVData.Add(rowData)
            Next
            Dim CompanyName As String = "NORTHWIND TRADE FEDERATION"
            ' The company name and this fixed notice are passed to ExportDailyTerritoryReport
            ' together with the grid snapshot.
            Dim InstructionString As String = "ΟΙ ΠΙΝΑΚΕΣ ΒΑΣΙΖΟΝΤΑΙ ΣΕ ΕΝΔΕΙΚΤΙΚΑ ΣΤΟΙΧΕΙΑ ΤΟΥ ΥΜΕ ΚΑΙ ΔΙΑΝΕΜΟΝΤΑΙ ΜΟΝΟ ΓΙΑ ΕΣΩΤΕΡΙΚΗ ΧΡΗΣΗ."
            ' Generate PDF
            MyReporting.ExportDailyTerritoryReport(Spread, PathToExportData, TodaysDay, ReportDate, HeaderTitle, ColumnNames, DGVData, CompanyName, InstructionString)

        Catch ex As Exception
            ' The output path is prefixed so a combined error message shows which of several files
            ' failed.
            ExecutionError &= " " & PathToExportData & ": " & ex.Message
            Return False
        End Try

        Return True
    End Function
    ''' <summary>
    ''' Creates an iTextSharp table cell holding one paragraph. A padding of 0 still gets 2 points
    ''' at top and bottom, and spacingAfter extends only the bottom: padding 0 with spacingAfter 4
    ''' gives top 2 and bottom 6, while padding 3 with spacingAfter 0 gives 3 on every side.
    ''' </summary>
    Private Function MakeCell(text As String, f As Font, hAlign As Integer, border As Integer, padding As Single, Optional spacingAfter As Single = 0) As PdfPCell
        Dim para As New Paragraph(text, f)
        Dim cell As New PdfPCell(para)

        cell.Border = border
        cell.HorizontalAlignment = hAlign
        cell.Padding = padding
        ' If padding = 0, use a minimal vertical padding
        cell.PaddingTop = If(padding = 0, 2, padding)
        cell.PaddingBottom = If(padding = 0, 2, padding)
        cell.MinimumHeight = 0
        cell.Colspan = 1

        If spacingAfter > 0 Then cell.PaddingBottom += spacingAfter
        Return cell
    End Function

    ''' <summary>
    ''' Returns a label like "JULY '25" or "JUNE-JULY '24" from two DateTime objects.
    ''' </summary>
    Public Function GetMonthLabel(startDate As DateTime, endDate As DateTime) As String
        ' Force English culture for all month names
        Dim startMonth As String = startDate.ToString("MMMM", System.Globalization.CultureInfo.InvariantCulture).ToUpper()
        Dim endMonth As String = endDate.ToString("MMMM", System.Globalization.CultureInfo.InvariantCulture).ToUpper()
        ' The year comes from startDate only, so a range running from December into January
        ' carries the starting year's two digits.
        Dim yearString As String = startDate.ToString("yy")

        ' Same month in a different year does not count as the same month: December to December of
        ' the next year gives "DECEMBER-DECEMBER" plus the starting year.
        If startDate.Month = endDate.Month AndAlso startDate.Year = endDate.Year Then
            ' Same month
            Return $"{startMonth} '{yearString}"
        Else
            ' Different month
            Return $"{startMonth}-{endMonth} '{yearString}"
        End If
    End Function


    ''' <summary>
    ''' Shared step for every PDF in CreateReportsButton_Click: binds the field dt to the grid,
    ''' because ExportDataToPDFFile reads the grid rather than the table, then writes the file. The
    ''' folder is ExportPDFDirectory plus the end day as yyyy_MM_dd and the file name is InputName
    ''' followed by the end day as yyyy-MM-dd, so all ten reports of a run share one folder. It
    ''' returns True whatever the export outcome; failures reach callers only through
    ''' ExecutionError.
    ''' </summary>
    Private Function CreateAndExportPDF(Spread As Boolean, InputName As String, Header As String, ParagraphHeader As String, StringAfterParagraphHeader As String) As Boolean
        Dim PdfLocation As String = String.Empty
        ' First clear the GRID from the previous report and bind the new data
        ReportingDGV.DataSource = Nothing
        ' Clearing the source first drops the previous table's columns before the new table is
        ' bound.
        ReportingDGV.DataSource = dt
        ReportingDGV.RowsDefaultCellStyle.BackColor = Color.White
        ReportingDGV.AlternatingRowsDefaultCellStyle.BackColor = Color.LightBlue
        PdfLocation = Path.Combine(WorkingModule.SettingsObject.ExportPDFDirectory, pickedEnd.Value.ToString("yyyy_MM_dd"), $"{InputName}{pickedEnd.Value.ToString("yyyy-MM-dd")}.pdf")
        ' CreateDirectory also creates any missing parent folders; the check only avoids a
        ' needless call.
        If Not Directory.Exists(Path.GetDirectoryName(PdfLocation)) Then Directory.CreateDirectory(Path.GetDirectoryName(PdfLocation))

        ' Then export to PDF
        ExportDataToPDFFile(Spread, Header, PdfLocation, ParagraphHeader, StringAfterParagraphHeader)

        ' Then restore the bolded dates
        BoldAllowedDates()
        Return True
    End Function

    ''' <summary>
    ''' Produces ten PDFs in a fixed order: for each of five vehicle groups (passenger cars, light
    ''' commercial up to 3500 kg, medium 3501–8000 kg, heavy from 8001 kg, buses) a daily territory
    ''' report for pickedEnd alone with Spread True, then a period report from pickedStart to
    ''' pickedEnd with Spread False and the English month label. Each stored procedure result
    ''' replaces dt before its export.
    ''' </summary>
    Private Sub CreateReportsButton_Click(sender As Object, e As EventArgs) Handles CreateReportsButton.Click
        Dim ErrorString As String = String.Empty

        ExecutionError = String.Empty
        ' Daily reports pass pickedEnd as both start and end, so only the last day of the range is
        ' queried.
        dt = WorkingModule.ExecuteSPToDataTable(ExecutionError, "CreateDailyReportingWithPercentanceSP", "DateStartImported", pickedEnd, "DateEndImported", pickedEnd,
                                                "GroupingForExporting", WorkingModule.ReportingGroups.PC)
        ' The date text uses day/month/year without leading zeros, so the 5th of March appears as
        ' 5/3/ followed by the four-digit year.
        CreateAndExportPDF(True, "PCTERRITORY-DAILY ", "DAILY PROVISIONAL PASSENGER CAR REGISTRATIONS BY TERRITORY", "TODAY'S DATE: ", Date.Parse(pickedEnd).ToString("d/M/yyyy"))
        ' ErrorString gathers the shared ExecutionError after each report so the final status can
        ' list the problems.
        If Not String.IsNullOrEmpty(ExecutionError) Then ErrorString &= ExecutionError & vbCrLf

        dt = WorkingModule.ExecuteSPToDataTable(ExecutionError, "CreateMonthlyReportingWithPercentanceSP", "DateStartImported", pickedStart, "DateEndImported", pickedEnd,
                                                "GroupingForExporting", WorkingModule.ReportingGroups.PC)
        CreateAndExportPDF(False, "PCMONTH-DAILY ", "DAILY PROVISIONAL PASSENGER CAR REGISTRATIONS", "MONTH: ", GetMonthLabel(pickedStart, pickedEnd))
        If Not String.IsNullOrEmpty(ExecutionError) Then ErrorString &= ExecutionError & vbCrLf

        ' Truck groups are split by GVWlow/GVWhigh into the bands 0–3500, 3501–8000 and
        ' 8001–999999999, which do not overlap.
        dt = WorkingModule.ExecuteSPToDataTable(ExecutionError, "CreateDailyReportingWithPercentanceSP", "DateStartImported", pickedEnd, "DateEndImported", pickedEnd,
                                                "GroupingForExporting", WorkingModule.ReportingGroups.Trucks, "GVWlow", 0, "GVWhigh", 3500)
        CreateAndExportPDF(True, "LCVTERRITORY-DAILY ", "DAILY PROVISIONAL LIGHT COMMERCIAL VEHICLE REGISTRATIONS BY TERRITORY", "TODAY'S DATE: ", Date.Parse(pickedEnd).ToString("d/M/yyyy"))
        If Not String.IsNullOrEmpty(ExecutionError) Then ErrorString &= ExecutionError & vbCrLf

        dt = WorkingModule.ExecuteSPToDataTable(ExecutionError, "CreateMonthlyReportingWithPercentanceSP", "DateStartImported", pickedStart, "DateEndImported", pickedEnd,
                                                "GroupingForExporting", WorkingModule.ReportingGroups.Trucks, "GVWlow", 0, "GVWhigh", 3500)
        ' The truck and bus period tables drop TOTAL_NUM before binding so it does not reach the
        ' PDF; the passenger car period table keeps every column its procedure returns.
        If dt.Columns.Contains("TOTAL_NUM") Then dt.Columns.Remove("TOTAL_NUM")
        CreateAndExportPDF(False, "LCVMONTH-DAILY ", "DAILY PROVISIONAL LIGHT COMMERCIAL VEHICLE REGISTRATIONS", "MONTH: ", GetMonthLabel(pickedStart, pickedEnd))
        If Not String.IsNullOrEmpty(ExecutionError) Then ErrorString &= ExecutionError & vbCrLf

        dt = WorkingModule.ExecuteSPToDataTable(ExecutionError, "CreateDailyReportingWithPercentanceSP", "DateStartImported", pickedEnd, "DateEndImported", pickedEnd,
                                                "GroupingForExporting", WorkingModule.ReportingGroups.Trucks, "GVWlow", 3501, "GVWhigh", 8000)
        CreateAndExportPDF(True, "HCV1TERRITORY-DAILY ", "DAILY PROVISIONAL MEDIUM COMMERCIAL VEHICLE (GVW: 3501kg-8000kg) REGISTRATIONS BY TERRITORY", "TODAY'S DATE: ", Date.Parse(pickedEnd).ToString("d/M/yyyy"))
        If Not String.IsNullOrEmpty(ExecutionError) Then ErrorString &= ExecutionError & vbCrLf

        dt = WorkingModule.ExecuteSPToDataTable(ExecutionError, "CreateMonthlyReportingWithPercentanceSP", "DateStartImported", pickedStart, "DateEndImported", pickedEnd,
                                                "GroupingForExporting", WorkingModule.ReportingGroups.Trucks, "GVWlow", 3501, "GVWhigh", 8000)
        If dt.Columns.Contains("TOTAL_NUM") Then dt.Columns.Remove("TOTAL_NUM")
        CreateAndExportPDF(False, "HCV1MONTH-DAILY ", "DAILY PROVISIONAL MEDIUM COMMERCIAL VEHICLE (GVW: 3501kg-8000kg) REGISTRATIONS", "MONTH: ", GetMonthLabel(pickedStart, pickedEnd))
        If Not String.IsNullOrEmpty(ExecutionError) Then ErrorString &= ExecutionError & vbCrLf

        dt = WorkingModule.ExecuteSPToDataTable(ExecutionError, "CreateDailyReportingWithPercentanceSP", "DateStartImported", pickedEnd, "DateEndImported", pickedEnd,
                                                "GroupingForExporting", WorkingModule.ReportingGroups.Trucks, "GVWlow", 8001, "GVWhigh", 999999999)
        CreateAndExportPDF(True, "HCV2TERRITORY-DAILY ", "DAILY PROVISIONAL HEAVY COMMERCIAL VEHICLE (GVW>=8001kg) REGISTRATIONS BY TERRITORY", "TODAY'S DATE: ", Date.Parse(pickedEnd).ToString("d/M/yyyy"))
        If Not String.IsNullOrEmpty(ExecutionError) Then ErrorString &= ExecutionError & vbCrLf

        dt = WorkingModule.ExecuteSPToDataTable(ExecutionError, "CreateMonthlyReportingWithPercentanceSP", "DateStartImported", pickedStart, "DateEndImported", pickedEnd,
                                                "GroupingForExporting", WorkingModule.ReportingGroups.Trucks, "GVWlow", 8001, "GVWhigh", 999999999)
        If dt.Columns.Contains("TOTAL_NUM") Then dt.Columns.Remove("TOTAL_NUM")
        CreateAndExportPDF(False, "HCV2MONTH-DAILY ", "DAILY PROVISIONAL HEAVY COMMERCIAL VEHICLE (GVW>=8001kg) REGISTRATIONS", "MONTH: ", GetMonthLabel(pickedStart, pickedEnd))
        If Not String.IsNullOrEmpty(ExecutionError) Then ErrorString &= ExecutionError & vbCrLf

        dt = WorkingModule.ExecuteSPToDataTable(ExecutionError, "CreateDailyReportingWithPercentanceSP", "DateStartImported", pickedEnd, "DateEndImported", pickedEnd,
                                                "GroupingForExporting", WorkingModule.ReportingGroups.Bus)
        CreateAndExportPDF(True, "BUSESTERRITORY-DAILY ", "DAILY PROVISIONAL BUSES REGISTRATIONS BY TERRITORY", "TODAY'S DATE: ", Date.Parse(pickedEnd).ToString("d/M/yyyy"))
        If Not String.IsNullOrEmpty(ExecutionError) Then ErrorString &= ExecutionError & vbCrLf

        dt = WorkingModule.ExecuteSPToDataTable(ExecutionError, "CreateMonthlyReportingWithPercentanceSP", "DateStartImported", pickedStart, "DateEndImported", pickedEnd,
                                                "GroupingForExporting", WorkingModule.ReportingGroups.Bus)
        If dt.Columns.Contains("TOTAL_NUM") Then dt.Columns.Remove("TOTAL_NUM")
        CreateAndExportPDF(False, "BUSESMONTH-DAILY ", "DAILY PROVISIONAL BUSES REGISTRATIONS", "MONTH: ", GetMonthLabel(pickedStart, pickedEnd))
        If Not String.IsNullOrEmpty(ExecutionError) Then ErrorString &= ExecutionError & vbCrLf
        ' Unbinding leaves the grid empty after the run; the PDFs have already been written.
        ReportingDGV.DataSource = Nothing
        If Not String.IsNullOrEmpty(ErrorString) Then
            ' Failures go to the SQL status label in red; otherwise the normal label shows the
            ' output folder in green.
            UpdateStatusLabel(2, "⚠Αδυναμία παραγωγής στοιχείων " & ErrorString, Color.IndianRed)
        Else
            UpdateStatusLabel(1, "Τα αρχεία έχουν παραχθεί στο " & Path.Combine(WorkingModule.SettingsObject.ExportPDFDirectory, pickedEnd.Value.ToString("yyyy_MM_dd")), Color.LightGreen)
        End If
    End Sub

    ''' <summary>
    ''' Reformats numbers in the first row whose BRAND is GRAND TOTAL, compared case-insensitively:
    ''' every other non-null cell that parses under Greek culture with an absolute value of at least
    ''' 1000 is rewritten with Greek digit grouping, so 12345 becomes "12.345" while 999 stays as it
    ''' was. A missing table, an empty table or a missing BRAND column leaves everything untouched.
    ''' </summary>
    Private Sub FormatGrandTotalRow(dt As DataTable)
        If dt Is Nothing OrElse dt.Rows.Count = 0 Then Exit Sub
        If Not dt.Columns.Contains("BRAND") Then Exit Sub
        ' -- For formating numbers --
        For Each row As DataRow In dt.Rows
            If row("BRAND").ToString().ToUpper() = "GRAND TOTAL" Then
                For Each col As DataColumn In dt.Columns
                    If col.ColumnName = "BRAND" Then Continue For
                    If row(col) IsNot DBNull.Value Then
                        Dim val As Decimal
                        ' Under el-GR a dot is read as a grouping separator, so a cell already
                        ' showing "1.234" parses to 1234 and is rewritten to the same text.
                        If Decimal.TryParse(row(col).ToString(), Globalization.NumberStyles.Any, New CultureInfo("el-GR"), val) Then
                            If Math.Abs(val) >= 1000 Then
                                ' Format as number
                                row(col) = val.ToString("N0", New CultureInfo("el-GR"))
                            End If
                        End If
                    End If
                Next
                ' Stops after the first GRAND TOTAL row; any later one keeps its raw values.
                Exit For
            End If
        Next
    End Sub
    ''' <summary>
    ''' Get a Greek month label (genitive) for the calendar month that covers most of the period.
    ''' </summary>
    ''' <param name="startDate">The start date</param>
    ''' <param name="endDate">The end date</param>
    ''' <returns>E.g. "ΜΑΪΟΥ '25"</returns>

    Public Function GetGreekMonthLabel(startDate As DateTime, endDate As DateTime) As String
        ' Work at day-level
        startDate = startDate.Date
        ' Time parts are dropped so the day counts below are whole numbers.
        endDate = endDate.Date

        ' Equal dates are allowed; only a reversed range throws.
        If endDate < startDate Then
            Throw New ArgumentException("endDate must be after startDate")
        End If

        ' We’ll track whichever calendar month gets the most straight days
        Dim bestMonth As Integer = startDate.Month
        ' Starts at the start month so a range that never enters the loop, such as a single day
        ' falling on the 1st of a month, still gets a label.
        Dim bestYear As Integer = startDate.Year
        ' -1 lets the first month visited win even when it contributes 0 days, which is what
        ' happens for a one-day range.
        Dim bestDays As Integer = -1

        ' Walk from the first day of the start month through the last month the range touches
        Dim current As New Date(startDate.Year, startDate.Month, 1)
        ' Months are half-open spans from their first day to the next month's first day, and the
        ' end date itself is not counted. From 28 April to 3 May, April gets 3 days (28 April to 1
        ' May) and May 2 days (1 May to 3 May), so April wins. On a tie the strict > keeps the
        ' earlier month: 30 April to 2 May gives 1 day each and returns April.
        Do While current < endDate
            Dim monthEnd As Date = current.AddMonths(1)  ' first day of next month

            ' Overlap segment of [startDate,endDate] with [current,monthEnd)
            Dim segStart As Date = If(startDate > current, startDate, current)
            Dim segEnd As Date = If(endDate < monthEnd, endDate, monthEnd)

            ' Days in this month’s window
            Dim daysInMonth As Integer = 0
            If segEnd > segStart Then
                daysInMonth = CInt((segEnd - segStart).TotalDays)
            End If

            If daysInMonth > bestDays Then
                bestDays = daysInMonth
                bestMonth = current.Month
                bestYear = current.Year
            End If

            ' Advance to the next month
            current = monthEnd
        Loop

        ' Now format the label
        Dim greekMonth As String = GetGreekMonthGenitive(bestMonth)
        ' Two-digit year padded by the 00 format, so a year ending in 05 prints as '05.
        Dim yy2 As Integer = bestYear Mod 100

        Return $"{greekMonth} '{yy2:00}"
    End Function

    ''' <summary>
    ''' Maps 1–12 to the uppercase genitive Greek month name used in the Excel title; any other
    ''' number throws ArgumentOutOfRangeException.
    ''' </summary>
    Private Function GetGreekMonthGenitive(month As Integer) As String
        Select Case month
            Case 1 : Return "ΙΑΝΟΥΑΡΙΟΥ"
            Case 2 : Return "ΦΕΒΡΟΥΑΡΙΟΥ"
            Case 3 : Return "ΜΑΡΤΙΟΥ"
            Case 4 : Return "ΑΠΡΙΛΙΟΥ"
            Case 5 : Return "ΜΑΪΟΥ"
            Case 6 : Return "ΙΟΥΝΙΟΥ"
            Case 7 : Return "ΙΟΥΛΙΟΥ"
            Case 8 : Return "ΑΥΓΟΥΣΤΟΥ"
            Case 9 : Return "ΣΕΠΤΕΜΒΡΙΟΥ"
            Case 10 : Return "ΟΚΤΩΒΡΙΟΥ"
            Case 11 : Return "ΝΟΕΜΒΡΙΟΥ"
            Case 12 : Return "ΔΕΚΕΜΒΡΙΟΥ"
            Case Else : Throw New ArgumentOutOfRangeException(NameOf(month))
        End Select
    End Function

    ''' <summary>
    ''' Single-workbook export: runs CreateXLSReportSP over the whole picked range, binds the result
    ''' to the grid and writes the grid, not the table, with ExportGridToExcel. The file goes to the
    ''' same dated folder as the PDFs and is named after the header title, which combines a fixed
    ''' Greek prefix, the Greek month label of the range and the end day. On success the file and
    ''' its folder are opened; problems end up on the SQL status label.
    ''' </summary>
    Private Sub XlsButton_Click(sender As Object, e As EventArgs) Handles XlsButton.Click
        Dim ErrorString As String = String.Empty
        Dim PdfLocation As String = String.Empty
        Dim HeaderTitle As String = String.Empty
        Try
            Cursor.Current = Cursors.WaitCursor
            HeaderTitle = "ΕΝΔΕΙΚΤΙΚΑ ΚΑΘΗΜΕΡΙΝΑ ΣΤΟΙΧΕΙΑ " & GetGreekMonthLabel(pickedStart, pickedEnd) & " (" & pickedEnd.Value.ToString("yyyy-MM-dd") & ")"
            ExecutionError = String.Empty
            UpdateStatusLabel(1, "Έναρξη παραγωγής Xls Report", Color.Azure)
            Application.DoEvents()
            ' The header title becomes the file name, so every character in it has to be valid in
            ' a file name; the date part uses dashes.
            PdfLocation = Path.Combine(WorkingModule.SettingsObject.ExportPDFDirectory, pickedEnd.Value.ToString("yyyy_MM_dd"), $"{HeaderTitle}.xlsx")
            If Not Directory.Exists(Path.GetDirectoryName(PdfLocation)) Then Directory.CreateDirectory(Path.GetDirectoryName(PdfLocation))

            ReportingDGV.DataSource = Nothing
            UpdateStatusLabel(1, "Παραγωγή στοιχείων....", Color.Azure)
            Application.DoEvents()
            dt = WorkingModule.ExecuteSPToDataTable(ExecutionError, "CreateXLSReportSP", "DateStartImported", pickedStart, "DateEndImported", pickedEnd)
            ReportingDGV.DataSource = dt
            ' Nothing or an empty result skips the export and records a no-data message instead.
            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                Try
                    UpdateStatusLabel(1, "Εξαγωγή στο xls....", Color.Azure)
                    ' ExportGridToExcel shows its own message box before returning False, so a
                    ' failed export also adds a second message here.
                    If ExportGridToExcel(ReportingDGV, PdfLocation) Then

                        Application.DoEvents()
                        UpdateStatusLabel(1, "Το αρχείο Excel δημιουργήθηκε επιτυχώς: " & PdfLocation, Color.LightGreen)

                        ' Open the file and its folder
                        OpenWithShell(PdfLocation)
                        OpenWithShell(Path.GetDirectoryName(PdfLocation))
                        Application.DoEvents()
                    Else
                        ErrorString &= "Σφάλμα κατά την εξαγωγή στο Excel." & vbCrLf
                    End If
                Catch ex As Exception
                    ErrorString &= "Σφάλμα κατά την εξαγωγή στο Excel: " & ex.Message & vbCrLf
                End Try
            Else
                ErrorString &= "Δεν υπάρχουν δεδομένα για εξαγωγή στο Excel." & vbCrLf
            End If
            ' Errors reported by the database call through ExecutionError are appended after any
            ' export message.
            If Not String.IsNullOrEmpty(ExecutionError) Then ErrorString &= ExecutionError & vbCrLf
            If Not String.IsNullOrEmpty(ErrorString) Then
                UpdateStatusLabel(2, "⚠Αδυναμία παραγωγής στοιχείων " & ErrorString, Color.IndianRed)
            End If
        Catch ex As Exception
            ' Unexpected exceptions go to the normal status label rather than the SQL one.
            Cursor.Current = Cursors.Default
            UpdateStatusLabel(1, "⚠Αδυναμία παραγωγής στοιχείων " & ex.Message, Color.IndianRed)
        End Try
        ' Runs after both success and a handled failure, since the Catch above does not rethrow.
        Cursor.Current = Cursors.Default
    End Sub

    ''' <summary>
    ''' Copies a grid to a one-sheet .xlsx with EPPlus: header texts in bold on row 1, cell values
    ''' from row 2 down exactly as the grid holds them, then column formatting and save. Any
    ''' exception shows a warning box and returns False instead of propagating, so True means the
    ''' file was saved.
    ''' </summary>
    Public Function ExportGridToExcel(grid As DataGridView, filePath As String) As Boolean
        Dim Response As Boolean = True
        Try
            Using package As New ExcelPackage()
                ' Create a worksheet
                Dim worksheet As ExcelWorksheet = package.Workbook.Worksheets.Add("Sheet1")

                ' Export header
                For i As Integer = 0 To grid.Columns.Count - 1
                    worksheet.Cells(1, i + 1).Value = grid.Columns(i).HeaderText
                    worksheet.Cells(1, i + 1).Style.Font.Bold = True
                Next

                ' Export rows
                For i As Integer = 0 To grid.Rows.Count - 1
                    If Not grid.Rows(i).IsNewRow Then ' Skip empty new row
                        For j As Integer = 0 To grid.Columns.Count - 1
                            ' The i + 2 offset skips the header row. The new-row placeholder, when
                            ' present, is the last grid row, so skipping it leaves no gap.
                            worksheet.Cells(i + 2, j + 1).Value = grid.Rows(i).Cells(j).Value
                        Next
                    End If
                Next

                ' The first column gets a date format, which changes only how cells holding date
                ' values display.
                worksheet.Column(1).Style.Numberformat.Format = "yyyy-MM-dd"
                ' Auto-fit columns based on content (with fallback)
                If worksheet.Dimension IsNot Nothing Then
                    Try
                        ' Runs only when the sheet has cells, since Dimension is Nothing
                        ' otherwise. Auto-fit keeps each width between 10 and 80; if it throws,
                        ' every used column falls back to width 20.
                        worksheet.Cells(worksheet.Dimension.Address).AutoFitColumns(10, 80)
                    Catch
                        ' Fallback silently
                        For i As Integer = 1 To worksheet.Dimension.End.Column
                            worksheet.Column(i).Width = 20 ' Default width
                        Next
                    End Try
                End If

                ' Save the file
                Dim fi As New FileInfo(filePath)
                ' Saving happens inside the Using block, before the package is disposed.
                package.SaveAs(fi)
            End Using

        Catch ex As Exception
            MessageBox.Show("Πρόβλημα στην εξαγωγή του αρχείου (XLS) μέσω της ExportGridToExcel " & vbCrLf & vbCrLf &
                            ex.Message, "Πληροφορία", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Response = False
        End Try
        Return Response
    End Function

    ''' <summary>
    ''' Renders a table as tab-separated text: a header line of column names, then one line per row.
    ''' </summary>
    Private Function DataTableToTsv(dt As DataTable) As String
        Dim sb As New StringBuilder()

        ' Add headers
        For i As Integer = 0 To dt.Columns.Count - 1
            sb.Append(dt.Columns(i).ColumnName)
            If i < dt.Columns.Count - 1 Then sb.Append(vbTab)
        Next
        sb.AppendLine()

        ' Add rows
        For Each row As DataRow In dt.Rows
            For i As Integer = 0 To dt.Columns.Count - 1
                ' Tabs and line breaks become spaces so a cell cannot split a column or a row.
                ' vbCrLf is replaced before vbLf and vbCr so a Windows line break turns into one
                ' space rather than two.
                Dim cell As String = row(i).ToString()
                ' Replace tabs and line breaks in cell text safely
                cell = cell.Replace(vbTab, " ").Replace(vbCrLf, " ").Replace(vbLf, " ").Replace(vbCr, " ")
                sb.Append(cell)
                If i < dt.Columns.Count - 1 Then sb.Append(vbTab)
            Next
            sb.AppendLine()
        Next

        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Runs three comparison queries over the picked range: passenger cars with
    ''' IndividualAndCompany True, passenger cars by location codes, and light commercial vehicles
    ''' up to 3500 kg with IndividualAndCompany False. Each result is written to ReportGraph as a
    ''' titled tab-separated block and kept in dt1–dt3 for the workbook button. The clipboard and
    ''' Open-XLS buttons are enabled even when queries reported errors, which are then shown in a
    ''' message box.
    ''' </summary>
    Private Sub CompareReport_Click(sender As Object, e As EventArgs) Handles CompareReport.Click
        ReportGraph.Clear()
        Dim ErrorString As String = String.Empty
        Try
            dt1 = New DataTable
            dt2 = New DataTable
            dt3 = New DataTable
            dt1 = WorkingModule.ExecuteSPToDataTable(ExecutionError, "CreateXLSForGrapphReportSP", "DateStartImported", pickedStart, "DateEndImported", pickedEnd, "GroupingForExporting", WorkingModule.ReportingGroups.PC, "IndividualAndCompany", True)

            If Not String.IsNullOrEmpty(ExecutionError) Then ErrorString &= ExecutionError & vbCrLf
            dt2 = WorkingModule.ExecuteSPToDataTable(ExecutionError, "CreateXLSForGrapphWithLocationCodesReportSP", "DateStartImported", pickedStart, "DateEndImported", pickedEnd, "GroupingForExporting", WorkingModule.ReportingGroups.PC)
            If Not String.IsNullOrEmpty(ExecutionError) Then ErrorString &= ExecutionError & vbCrLf
            dt3 = WorkingModule.ExecuteSPToDataTable(ExecutionError, "CreateXLSForGrapphReportSP", "DateStartImported", pickedStart, "DateEndImported", pickedEnd, "GroupingForExporting", WorkingModule.ReportingGroups.Trucks, "IndividualAndCompany", False, "GVWlow", 0, "GVWhigh", 3500)
            If Not String.IsNullOrEmpty(ExecutionError) Then ErrorString &= ExecutionError & vbCrLf
            ReportGraph.AppendText("'ΣΥΓΚΡΙΣΗ ΗΜΕΡΗΣΙΩΝ ΕΠΙΒΑΤΙΚΑ" & Environment.NewLine)
            ReportGraph.AppendText("'----------------------------" & Environment.NewLine)
            ReportGraph.AppendText(DataTableToTsv(dt1) & Environment.NewLine & Environment.NewLine)
            ReportGraph.AppendText("'ΣΥΓΚΡΙΣΗ ΗΜΕΡΗΣΙΩΝ ΕΠΙΒΑΤΙΚΑ ΑΝΑ ΓΕΩΓΡΑΦΙΑ" & Environment.NewLine)
            ReportGraph.AppendText("'------------------------------------------" & Environment.NewLine)
            ReportGraph.AppendText(DataTableToTsv(dt2) & Environment.NewLine & Environment.NewLine)
            ReportGraph.AppendText("'ΣΥΓΚΡΙΣΗ ΗΜΕΡΗΣΙΩΝ ΕΛΑΦΡΑ ΦΟΡΤΗΓΑ (<=3500)" & Environment.NewLine)
            ReportGraph.AppendText("'---------------------------------" & Environment.NewLine)
            ReportGraph.AppendText(DataTableToTsv(dt3) & Environment.NewLine)
            Clipboardbutton.Enabled = True
            ButtonOpenXLS.Enabled = Clipboardbutton.Enabled
            If Not String.IsNullOrEmpty(ErrorString) Then
                MessageBox.Show("Πρόβλημα στην παραγωγή των Reports " & vbCrLf & vbCrLf &
                                           ErrorString, "Πληροφορία", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        Catch ex As Exception
            ' Only an exception reaches the status label; query errors alone were shown in the
            ' message box above.
            UpdateStatusLabel(2, "⚠ Αδυναμία παραγωγής στοιχείων λόγω προβλήματος : " & ex.Message & ErrorString, Color.IndianRed)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the comparison text to the clipboard, retrying up to five times 50 ms apart because
    ''' SetDataObject throws while another process holds the clipboard open. Passing True keeps the
    ''' data on the clipboard after this application exits. After five failures the status label
    ''' reports it instead of a message box.
    ''' </summary>
    Private Sub Clipboardbutton_Click(sender As Object, e As EventArgs) Handles Clipboardbutton.Click
        Try
            If String.IsNullOrEmpty(ReportGraph.Text) Then
                MessageBox.Show("Δεν υπάρχουν στοιχεία για αντιγραφή.")
                Return
            End If

            Dim retryCount As Integer = 0
            While retryCount < 5
                Try
                    Clipboard.SetDataObject(ReportGraph.Text, True)
                    MessageBox.Show("Στοιχεία αντιγράφηκαν στο Clipboard.", "Πληροφορία", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    UpdateStatusLabel(1, "✅ Στοιχεία αντιγράφηκαν στο Clipboard", Color.LightGreen)
                    Exit Sub
                Catch
                    retryCount += 1
                    Threading.Thread.Sleep(50)
                End Try
            End While
            UpdateStatusLabel(1, "⚠ Αδυναμία αντιγραφής στοιχείων στο Clipboard", Color.IndianRed)
        Catch ex As Exception
            UpdateStatusLabel(1, "⚠ Αδυναμία αντιγραφής στοιχείων λόγω προβλήματος : " & ex.Message, Color.IndianRed)
        End Try
    End Sub

    ''' <summary>
    ''' Builds a new workbook from the last comparison tables in the temp folder and opens it. The
    ''' name carries the time to the second, so clicks in different seconds create separate files.
    ''' </summary>
    Private Sub ButtonOpenXLS_Click(sender As Object, e As EventArgs) Handles ButtonOpenXLS.Click
        Try
            Dim tempFile = Path.Combine(Path.GetTempPath(), "Report_" & DateTime.Now.ToString("yyyyMMdd_HHmmss") & ".xlsx")
            Cursor.Current = Cursors.WaitCursor
            Application.DoEvents()
            UpdateStatusLabel(1, "Παρακαλώ περιμένετε...", Color.Azure)

            ' Create Excel Report from dt1-dt3
            CreateExcelReport(tempFile, dt1, dt2, dt3)
            OpenWithShell(tempFile)
            UpdateStatusLabel(1, "", DefaultBackColor)
            Cursor.Current = Cursors.Default
        Catch ex As Exception
            UpdateStatusLabel(1, "⚠ Αδυναμία παραγωγής Excel λόγω προβλήματος : " & ex.Message, Color.IndianRed)
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Stacks the three comparison tables on one ClosedXML sheet named Report, each section
    ''' starting at the row the previous call returned, then sizes all columns to their content and
    ''' saves to filePath.
    ''' </summary>
    Private Sub CreateExcelReport(filePath As String, dt1 As DataTable, dt2 As DataTable, dt3 As DataTable)
        Using wb As New XLWorkbook()
            Dim ws = wb.Worksheets.Add("Report")
            Dim currentRow As Integer = 1

            ' Write first section
            currentRow = WriteSectionToWorksheet(ws, currentRow, "ΣΥΓΚΡΙΣΗ ΗΜΕΡΗΣΙΩΝ ΕΠΙΒΑΤΙΚΑ", dt1)

            ' Write second section
            currentRow = WriteSectionToWorksheet(ws, currentRow, "ΣΥΓΚΡΙΣΗ ΗΜΕΡΗΣΙΩΝ ΕΠΙΒΑΤΙΚΑ ΑΝΑ ΓΕΩΓΡΑΦΙΑ", dt2)

            ' Write third section
            currentRow = WriteSectionToWorksheet(ws, currentRow, "ΣΥΓΚΡΙΣΗ ΗΜΕΡΗΣΙΩΝ ΕΛΑΦΡΑ ΦΟΡΤΗΓΑ (<=3500)", dt3)

            ' Adjust columns for all written data
            ws.Columns().AdjustToContents()

            ' Save file
            wb.SaveAs(filePath)
        End Using
    End Sub

    ''' <summary>
    ''' Writes one titled section and returns the next free row. Starting at row 1 with a 3-column,
    ''' 5-row table: title on row 1, dashed underline on row 2, headers on row 3, data on rows 4–8,
    ''' and the return is 11, leaving rows 9 and 10 empty before the next section.
    ''' </summary>
    Private Function WriteSectionToWorksheet(ws As IXLWorksheet, startRow As Integer, title As String, dt As DataTable) As Integer
        Dim row As Integer = startRow
        ' At least 1 so the title merge still spans a valid range when the table has no columns.
        Dim maxCol As Integer = Math.Max(1, dt.Columns.Count)

        ' Write title row
        ws.Cell(row, 1).Value = title
        ws.Range(row, 1, row, maxCol).Merge()
        ws.Cell(row, 1).Style.Font.Bold = True
        ws.Cell(row, 1).Style.Font.FontSize = 14
        row += 1

        ' Underline below title
        ws.Cell(row, 1).Value = New String("-"c, title.Length)
        ws.Range(row, 1, row, maxCol).Merge()
        ws.Cell(row, 1).Style.Font.FontColor = XLColor.Gray
        row += 1

        ' Write headers
        For col As Integer = 0 To dt.Columns.Count - 1
            ws.Cell(row, col + 1).Value = dt.Columns(col).ColumnName
            ws.Cell(row, col + 1).Style.Font.Bold = True
            ws.Cell(row, col + 1).Style.Fill.BackgroundColor = XLColor.LightGray
            ws.Cell(row, col + 1).Style.Border.OutsideBorder = XLBorderStyleValues.Thin
            ws.Cell(row, col + 1).Style.Border.InsideBorder = XLBorderStyleValues.Thin
        Next
        row += 1

        ' Write rows
        For Each r As DataRow In dt.Rows
            For col As Integer = 0 To dt.Columns.Count - 1
                Dim cell As String = r(col).ToString()
                cell = cell.Replace(vbTab, " ").Replace(vbCrLf, " ").Replace(vbLf, " ").Replace(vbCr, " ")
                ' Values are written as cleaned text, so numbers land in the sheet as strings,
                ' matching the tab-separated view in ReportGraph.
                ws.Cell(row, col + 1).Value = cell
                ws.Cell(row, col + 1).Style.Border.OutsideBorder = XLBorderStyleValues.Thin
                ws.Cell(row, col + 1).Style.Border.InsideBorder = XLBorderStyleValues.Thin
            Next
            row += 1
        Next

        ' Add 2 empty rows for spacing
        row += 2

        Return row
    End Function

    ''' <summary>
    ''' Once the form first appears, a duplicate-record check runs; if it returns rows, the user is
    ''' warned that reports may be inaccurate and those rows are shown in the grid. The local dt
    ''' hides the form's dt field, so the report table is untouched.
    ''' </summary>
    Private Sub ReportingForm_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        ' Check for duplicate records
        Dim dt As DataTable = WorkingModule.ExecuteSPToDataTable(ExecutionError, "LocateTheDoublicateRecordsInAllRevSP")
        If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
            MessageBox.Show("Παρακαλείσθε όπως λάβετε υπόψη ότι έχουν εντοπιστεί διπλοεγγραφές στον πίνακα Allrev. " &
                    "Ως εκ τούτου, υπάρχει πιθανότητα τα παραγόμενα reports να μην είναι ακριβή." & vbCrLf & vbCrLf &
                    "Παρακαλούμε να προβείτε σε έλεγχο των εγγραφών που εμφανίζονται στον πίνακα, πραγματοποιήσετε τις απαραίτητες διορθώσεις " &
                    "και στη συνέχεια να επιστρέψετε στη συγκεκριμένη φόρμα προκειμένου να προχωρήσετε στην παραγωγή των reports.",
                    "Πληροφορία", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ReportingDGV.DataSource = Nothing
            ReportingDGV.DataSource = dt
        End If
    End Sub

    ''' <summary>
    ''' Renders the pie page from BuildHtmlPie with topN 10 in a hidden WebView2 and prints it to
    ''' pdfPath. The control is added to the form for initialisation and removed and disposed at the
    ''' end.
    ''' </summary>
    Private Async Function RenderAndExportHtml(dt As DataTable, pdfPath As String) As Task
        Dim html As String = BuildHtmlPie(dt, 10, True)

        ' Hidden browser used to render the chart
        Dim webView As New WebView2 With {.Dock = DockStyle.Fill, .Visible = False}
        Me.Controls.Add(webView)
        Await webView.EnsureCoreWebView2Async(Nothing, Nothing)
        webView.CoreWebView2.Settings.IsWebMessageEnabled = True

        Dim navigationDone As New TaskCompletionSource(Of Boolean)()
        ' Both handlers are attached before NavigateToString so a fast navigation or message
        ' cannot fire before anything listens; TrySetResult tolerates the event firing more than
        ' once.
        AddHandler webView.CoreWebView2.NavigationCompleted,
            Sub(sender2 As Object, e2 As CoreWebView2NavigationCompletedEventArgs)
                navigationDone.TrySetResult(True)
            End Sub

        Dim chartReady As New TaskCompletionSource(Of Boolean)()
        AddHandler webView.CoreWebView2.WebMessageReceived,
            Sub(sender2 As Object, e2 As CoreWebView2WebMessageReceivedEventArgs)
                If e2.TryGetWebMessageAsString() = "chart-ready" Then chartReady.TrySetResult(True)
            End Sub

        webView.NavigateToString(html)
        Await navigationDone.Task

        ' Wait for the chart, at most 5 seconds
        Await Task.WhenAny(chartReady.Task, Task.Delay(5000))

        ' Reached when either a 'chart-ready' web message arrives or the 5-second delay ends,
        ' whichever comes first. No error is raised on timeout; printing goes ahead with whatever
        ' has rendered.
        Dim env As CoreWebView2Environment = webView.CoreWebView2.Environment
        Dim printSettings As CoreWebView2PrintSettings = env.CreatePrintSettings()
        printSettings.Orientation = CoreWebView2PrintOrientation.Portrait
        printSettings.ScaleFactor = 1
        ' Writes the PDF to pdfPath in portrait orientation at scale factor 1.
        Await webView.CoreWebView2.PrintToPdfAsync(pdfPath, printSettings)

        Me.Controls.Remove(webView)
        webView.Dispose()

    End Function


End Class
