Imports System.IO
Imports HelpersBrileVia

Public Class PdfTests

    ''' <summary>The text of each page, through pdftotext (Debian's poppler-utils).</summary>
    Private Shared Function PageTexts(pdf As Byte(), Optional options As String = "") As String()
        ' pdftotext writes the text to standard output ("-"), and the temporary file is deleted
        ' afterwards.
        Dim file As String = Path.GetTempFileName()
        IO.File.WriteAllBytes(file, pdf)
        Dim p As Process = Process.Start(New ProcessStartInfo("pdftotext", options & " " & file & " -") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Dim text As String = p.StandardOutput.ReadToEnd()
        p.WaitForExit()
        IO.File.Delete(file)
        ' pdftotext ends each page with a form feed, so the split leaves a trailing empty piece
        ' that Take drops; "A\fB\f" gives {"A","B"}.
        Return text.Split(ChrW(12)).Take(text.Split(ChrW(12)).Length - 1).ToArray
    End Function

    Private Shared Function Paragraphs(count As Integer) As String
        ' The paragraphs are numbered so the tests can find the first and the last one on their
        ' pages.
        Return String.Concat(Enumerable.Range(1, count).Select(Function(i) String.Format("<p>Paragraph {0} of the report.</p>", i)))
    End Function

    <Fact>
    Public Sub PrintPDF_PagesHoldContentHeaderFooterAndWatermark()
        ' The layout is set through the PDF.Layout members before PrintPDF builds the document
        ' from them.
        PDF.Layout.CSS.Content = "p { margin: 0 }"
        PDF.Layout.Header.Content = "<h1>Report header</h1>"
        PDF.Layout.Footer.Content = "Footer &amp; page"
        PDF.Layout.Watermark.Show = True
        PDF.Layout.Watermark.Content = "DRAFT"
        ' Sixty paragraphs fill exactly two pages, as the page count assertion expects.
        PDF.Layout.Content.Content = Paragraphs(60)

        Dim data As Byte() = PDF.PrintPDF()
        Dim pages As String() = PageTexts(data)

        Assert.Equal(2, pages.Length)
        Assert.Contains("Report header", pages(0))
        ' The header appears on the first page only, while the footer appears on every page.
        Assert.DoesNotContain("Report header", pages(1))
        Assert.Contains("Paragraph 1 of the report.", pages(0))
        Assert.Contains("Paragraph 60 of the report.", pages(1))
        ' The "&amp;" entity in the footer comes out as a plain "&".
        Assert.All(pages, Sub(t) Assert.Contains("Footer & page", t))
        ' The slanted watermark comes out whole in content stream order.
        Assert.All(PageTexts(data, "-raw"), Sub(t) Assert.Contains("DRAFT", t))
        ' The CSS text is applied as style and never printed.
        Assert.DoesNotContain("margin", String.Concat(pages))
    End Sub

    <Fact>
    Public Sub PDFdev_PrintPDF_PagesHoldTheirParts_AndCollectivePDFsJoinsWithDuplexPage()
        PDFdevConstructors.XLayout.Header.Content = "Dev header"
        PDFdevConstructors.XLayout.Footer.Content = "Dev footer"
        PDFdevConstructors.XLayout.Content.Content = Paragraphs(80)
        ' With AddBlankPageForDuplex set, a document with an odd page count is padded by a blank
        ' page when joined.
        PDFdevConstructors.XLayout.Content.AddBlankPageForDuplex = True
        Dim first As Byte() = PDFdev.PrintPDF(Nothing)
        ' The second document is printed from the same layout after only its content changes, so
        ' it keeps the header, footer and duplex settings.
        PDFdevConstructors.XLayout.Content.Content = "<div>Other<br>document</div>"
        Dim second As Byte() = PDFdev.PrintPDF(Nothing)

        Dim pages As String() = PageTexts(PDFdev.CollectivePDFs(New ArrayList From {first, second}))

        ' 80 paragraphs fill page one below the header and most of page two; the one-page
        ' document gets a blank page to make its count even.
        Assert.Equal(4, pages.Length)
        Assert.StartsWith("Dev header", pages(0))
        Assert.Contains("Paragraph 1 of the report.", pages(0))
        Assert.EndsWith("Dev footer", pages(0).Trim)
        Assert.Contains("Paragraph 80 of the report.", pages(1))
        ' The second page holds neither header nor footer text.
        Assert.DoesNotContain("Dev", pages(1))
        ' The <br> becomes a line break in the extracted text.
        Assert.Contains("Other" & vbLf & "document", pages(2))
        ' The fourth page is the blank duplex page added after the one-page document.
        Assert.Equal("", pages(3).Trim)
    End Sub

    <Fact>
    Public Sub PDF__TODO_PrintPDF_FooterOnThePageOnlyGoesInTheFooterBand()
        PDF__TODO.Header.Content = "Todo header"
        PDF__TODO.Footer.Content = "Todo footer"
        ' This test checks only the first page, with the footer set not to repeat on every page.
        PDF__TODO.Footer.ShowOnEveryPage = False
        PDF__TODO.Content.Content = "<p>Todo content</p>"
        Try
            Dim page As String = PageTexts(PDF__TODO.PrintPDF(Nothing, Nothing, Nothing))(0).Trim
            Assert.StartsWith("Todo header", page)
            Assert.EndsWith("Todo footer", page)
        Finally
            ' ShowOnEveryPage is set back to True so later tests in the same process see the
            ' footer on every page.
            PDF__TODO.Footer.ShowOnEveryPage = True
        End Try
    End Sub

End Class
