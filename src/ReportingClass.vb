' Builds a landscape A4 PDF report from a list of column headers and rows of strings, writes it to
' pdfPath and then passes the path to OpenWithShell. ExportDailyTerritoryReport sets up fonts, the
' document and a writer with a footer page event, draws a logo, and adds a one-column title block
' followed by the data table. In the data table each cell is blanked, reformatted by
' FormatNumericWithDot or kept raw, depending on its value and column. MakeCell builds the title
' block's spacer cell.
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Globalization

Public Class ReportingClass

    ''' <summary>
    ''' Padding defaults to 0 on each side; bg is applied only when given, otherwise the cell keeps
    ''' its default background.
    ''' </summary>
    Private Shared Function MakeCell(text As String,
                                     f As iTextSharp.text.Font,
                                     hAlign As Integer, border As Integer,
                                     Optional padTop As Single = 0,
                                     Optional padBottom As Single = 0,
                                     Optional padLeft As Single = 0,
                                     Optional padRight As Single = 0,
                                     Optional bg As BaseColor = Nothing) As PdfPCell
        Dim c As New PdfPCell(New Phrase(text, f)) With
            {.HorizontalAlignment = hAlign, .Border = border,
             .PaddingTop = padTop, .PaddingBottom = padBottom,
             .PaddingLeft = padLeft, .PaddingRight = padRight}
        If bg IsNot Nothing Then c.BackgroundColor = bg
        Return c
    End Function

    Public Sub ExportDailyTerritoryReport(Spread As Boolean,
                                     pdfPath As String,
                                     TodaysDay As String,
                                     ReportDate As String,
                                     HeaderTitle As String,
                                     headers As List(Of String),
                                     rows As List(Of String()),
                                     footerNote1 As String,
                                     footerNote2 As String)

        ' IDENTITY_H encoding with embedding lets any Unicode character present in the configured
        ' font file appear in the PDF.
        Dim bf As BaseFont = BaseFont.CreateFont(My.Settings.PdfFontPath, BaseFont.IDENTITY_H, True)
        Dim fontTitle As New Font(bf, 11.5F, Font.BOLD)
        Dim fontHdr As New Font(bf, 10.0F, Font.NORMAL)
        Dim fontDate As New Font(bf, 8.0F, Font.BOLD, New BaseColor(150, 150, 150))
        Dim fontTbl As New Font(bf, 7.0F, Font.BOLD)
        Dim fontFooter As New Font(bf, 7.5F, Font.BOLD Or Font.ITALIC Or Font.UNDERLINE)
        Dim fontCopy As New Font(bf, 6.0F, Font.NORMAL)

        Dim fontDayDate As New Font(bf, 10.0F, Font.BOLD)

        ' Rotated A4 is 842 by 595 points; with 20 point side margins the usable width is 802
        ' points.
        Dim doc As New Document(PageSize.A4.Rotate(), 20, 20, 25, 30)

        ' doc.Close runs inside this block so the writer flushes into the stream before the stream
        ' is disposed; FileMode.Create overwrites an existing file.
        Using fs As New FileStream(pdfPath, FileMode.Create, FileAccess.Write, FileShare.None)
            Dim writer As PdfWriter = PdfWriter.GetInstance(doc, fs)
            writer.CompressionLevel = 0
            writer.PageEvent = New PdfFooterEvent(footerNote1, footerNote2, fontFooter, fontCopy)

            doc.Open()

            Dim pageW As Single = doc.PageSize.Width
            Dim pageH As Single = doc.PageSize.Height

            ' Any failure loading or placing the logo is caught and ignored, so the report is
            ' still produced without it.
            Try
                Using bmp As Bitmap = My.Resources.lanvomex_logo155_1
                Using ms As New MemoryStream()
                    bmp.Save(ms, ImageFormat.Png)
                    Dim logo = iTextSharp.text.Image.GetInstance(ms.ToArray())
                    ' The image keeps its aspect ratio inside a 72 by 48 point box, and its
                    ' top-right corner is set at the top-right corner of the margins. It is drawn
                    ' directly on the page, outside the flow of added elements.
                    logo.ScaleToFit(72, 48)
                    Dim posX As Single = pageW - doc.RightMargin - logo.ScaledWidth
                    Dim posY As Single = pageH - doc.TopMargin - logo.ScaledHeight
                    logo.SetAbsolutePosition(posX, posY)
                    writer.DirectContent.AddImage(logo)
                End Using
                End Using
            Catch
            End Try

            Dim leftBlock As New PdfPTable(1) With {
                .TotalWidth = doc.PageSize.Width - doc.LeftMargin - doc.RightMargin,
                .LockedWidth = True,
                .HorizontalAlignment = Element.ALIGN_CENTER
            }
            leftBlock.DefaultCell.Border = Rectangle.NO_BORDER

            Dim titleChunk As New Chunk(HeaderTitle, fontTitle)
            titleChunk.SetUnderline(1.4F, -2.0F)
            leftBlock.AddCell(New PdfPCell(New Paragraph(titleChunk)) With {.Border = 0, .HorizontalAlignment = 0, .PaddingTop = 0, .PaddingBottom = 5})


            ' Empty cell used only for its 3 point bottom padding.
            leftBlock.AddCell(MakeCell("", fontHdr, Element.ALIGN_CENTER, Rectangle.NO_BORDER, 0, 3))

            Dim myCell As New Phrase()

            myCell.Add(New Chunk(TodaysDay.ToString(), fontDayDate))
            myCell.Add(New Chunk(ReportDate.ToString(), fontDayDate))

            leftBlock.AddCell(New PdfPCell(myCell) With {.Border = 0, .HorizontalAlignment = 0, .PaddingTop = 0, .PaddingBottom = 20})

            doc.Add(leftBlock)

            Dim colCount As Integer = headers.Count
            Dim table As New PdfPTable(colCount) With {
            .HeaderRows = 1,
            .HorizontalAlignment = Element.ALIGN_LEFT,
            .SpacingBefore = 5,
            .SpacingAfter = 5
        }
            ' Without Spread the width percentage grows with the column count: 10 columns give
            ' 3.571428*10 + 10.7143 = 46.43 percent and 25 columns give exactly 100, so more than
            ' 25 columns are capped at 100.
            If Spread Then
                table.TotalWidth = doc.PageSize.Width - doc.LeftMargin - doc.RightMargin
                table.LockedWidth = True
            Else
                If colCount > 25 Then
                    table.WidthPercentage = 100.0F
                Else
                    table.WidthPercentage = (3.571428F * CSng(colCount)) + 10.7143F
                End If
                table.LockedWidth = False
            End If

            ' The first column weighs 1.5 against 0.5 for each other column, making it three times
            ' as wide; with 5 columns it takes 1.5/3.5, about 43 percent.
            If colCount >= 2 Then
                Dim widths(colCount - 1) As Single
                For i As Integer = 0 To colCount - 1
                    widths(i) = 0.5F
                Next
                widths(0) = 1.5F
                table.SetWidths(widths)
            End If


            ' With HeaderRows = 1 this row repeats on every page the table spans.
            For c As Integer = 0 To headers.Count - 1
                Dim cell As New PdfPCell(New Phrase(headers(c), fontDate)) With {
                    .HorizontalAlignment = Element.ALIGN_CENTER,
                .Border = Rectangle.NO_BORDER,
                .Padding = 0.0
            }

                If c = 0 Then
                    cell.HorizontalAlignment = Element.ALIGN_LEFT
                    cell.NoWrap = True
                ElseIf c = headers.Count - 1 Then
                    cell.HorizontalAlignment = Element.ALIGN_CENTER
                    cell.NoWrap = True
                End If
                table.AddCell(cell)
            Next

            For r As Integer = 0 To rows.Count - 1

                Dim row = rows(r)
                ' Rows alternate white and light blue, but the last row is grey whatever its
                ' index.
                Dim bg As BaseColor = If(r Mod 2 = 0, BaseColor.WHITE, New BaseColor(230, 240, 255))
                If r = rows.Count - 1 Then
                    bg = New BaseColor(220, 220, 220)
                End If

                For c As Integer = 0 To colCount - 1

                    ' Short rows and Nothing entries give empty cells, so every row fills colCount
                    ' cells.
                    Dim raw As String = If(c < row.Length AndAlso row(c) IsNot Nothing, row(c), "")

                    Dim cellText As String = raw

                    ' Trimmed values of 0 or 0.0 show as empty; other values go through
                    ' FormatNumericWithDot, except in the last column, which keeps its text as
                    ' given.
                    Select Case cellText.Trim()
                        Case "0", "0.0"
                            cellText = ""
                        Case Else
                            If c <> colCount - 1 Then
                                cellText = FormatNumericWithDot(raw)
                            Else
                                cellText = raw
                            End If
                    End Select


                    Dim cell As New PdfPCell(New Phrase(cellText, fontTbl)) With {
                    .VerticalAlignment = Element.ALIGN_LEFT,
                    .Padding = 2.0
                }

                    cell.Border = Rectangle.NO_BORDER
                    cell.BackgroundColor = bg

                    If c = 0 Then
                        cell.HorizontalAlignment = Element.ALIGN_LEFT
                        cell.NoWrap = False
                    ElseIf c = colCount - 1 Then
                        cell.HorizontalAlignment = Element.ALIGN_LEFT
                        cell.NoWrap = True
                    Else
                        cell.HorizontalAlignment = Element.ALIGN_CENTER
                    End If

                    table.AddCell(cell)
                Next
            Next

            doc.Add(table)

            doc.Close()
        End Using

        OpenWithShell(pdfPath)
    End Sub
    ''' <summary>
    ''' Parses with the invariant culture and NumberStyles.Any. Magnitudes of 1000 or more are
    ''' rounded to whole numbers with a dot as group separator, so 12345.6 becomes 12.346. Smaller
    ''' values keep invariant formatting, such as 12.5, and unparsable text comes back unchanged.
    ''' </summary>
    Private Function FormatNumericWithDot(value As String) As String
        Dim dec As Decimal
        If Decimal.TryParse(value, NumberStyles.Any, CultureInfo.InvariantCulture, dec) Then

            If Math.Abs(dec) >= 1000 Then
                Return dec.ToString("#,0", New CultureInfo("el-GR"))
            Else
                Return dec.ToString(CultureInfo.InvariantCulture)
            End If
        Else
            Return value
        End If
    End Function

End Class
