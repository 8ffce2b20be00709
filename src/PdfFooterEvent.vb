Imports iTextSharp.text.pdf
Imports iTextSharp.text

Public Class PdfFooterEvent
    Inherits PdfPageEventHelper

    Private ReadOnly _footer1 As String
    Private ReadOnly _footer2 As String
    Private ReadOnly _font1 As Font
    Private ReadOnly _font2 As Font

    Public Sub New(footer1 As String, footer2 As String, font1 As Font, font2 As Font)
        _footer1 = footer1
        _footer2 = footer2
        _font1 = font1
        _font2 = font2
    End Sub

    ''' <summary>
    ''' Called by iTextSharp as each page is finished; draws two left-aligned footer lines on the
    ''' direct content at the left margin, 6 and 20 units below the bottom-margin line, since PDF y
    ''' grows upward from the page bottom.
    ''' </summary>
    Public Overrides Sub OnEndPage(writer As PdfWriter, doc As Document)
        Dim cb = writer.DirectContent
        ColumnText.ShowTextAligned(cb, Element.ALIGN_LEFT, New Phrase(_footer1, _font1),
                                doc.LeftMargin, doc.BottomMargin - 6, 0)
        ColumnText.ShowTextAligned(cb, Element.ALIGN_LEFT, New Phrase(_footer2, _font2),
                                doc.LeftMargin, doc.BottomMargin - 20, 0)
    End Sub
End Class
