''' <summary>
''' Builds a PDF from HTML held in shared settings, and merges finished PDFs into one. The nested
''' classes hold page size, margins, band heights, HTML and flags as shared properties, so a setting
''' changed once affects every later call in the process. PrintPDF turns those millimetre values
''' into rectangles through Converts.MilimeterToDidot. It lays the body HTML over as many chained
''' pages as it needs, optionally pads to an even page count, then stamps the header, footer and
''' watermark. CollectivePDFs takes byte arrays such as PrintPDF returns and appends them into a
''' single document.
''' </summary>
Public Class PDFdevConstructors
    Public Class XLayout

        Public Class Dimensions
            ''' <summary>
            ''' Page size in millimetres. The defaults of 210 by 297 are A4 portrait.
            ''' </summary>
            Public Shared Property PageWidth As Integer = 210
            Public Shared Property PageHeight As Integer = 297
            ''' <summary>
            ''' Margins are in millimetres. Left and Right bound every band horizontally, so with
            ''' the defaults all rects run from 15 mm to 200 mm across.
            ''' </summary>
            Public Class Margin
                Public Shared Property Top As Integer = 10
                Public Shared Property Bottom As Integer = 10
                Public Shared Property Left As Integer = 15
                Public Shared Property Right As Integer = 10
            End Class

        End Class

        Public Class CSS
            ''' <summary>
            ''' This is prefixed to the body and header HTML, but not to the footer HTML.
            ''' </summary>
            Public Shared Property Content As String = ""
        End Class

        Public Class Content
            Public Shared Property Content As String = "&nbsp;"
            ''' <summary>
            ''' When set and the body fills an odd number of pages, one empty page is appended. That
            ''' page gets no header, footer or watermark.
            ''' </summary>
            Public Shared Property AddBlankPageForDuplex As Boolean = False
        End Class

        Public Class Header
            Public Shared Property Show As Boolean = True
            Public Shared Property ShowOnEveryPage As Boolean = False
            Public Shared Property Content As String = "&nbsp;"
            ''' <summary>
            ''' Height in millimetres. It shrinks only the first page's body rect, because chained
            ''' pages use the area up to the top margin.
            ''' </summary>
            Public Shared Property Height As Integer = 75
        End Class

        Public Class Footer
            Public Shared Property Show As Boolean = True
            ''' <summary>
            ''' When False, the footer is drawn on page 1 only.
            ''' </summary>
            Public Shared Property ShowOnEveryPage As Boolean = False
            Public Shared Property Content As String = "&nbsp;"
            Public Shared Property Height As Integer = 20
        End Class

        Public Class Watermark
            Public Shared Property Show As Boolean = False
            Public Shared Property Content As String = ""
        End Class

    End Class
End Class

Public Class PDFdev
    Public Shared Function PrintPDF(ByVal layout As PDFdevConstructors.XLayout) As Byte()
        Dim footerRect As String, headerRect As String, contentRect As String, chainRect As String
        Dim id As Integer, c As Integer

        ' Each array holds left, bottom, right and top, measured from the lower-left corner of the
        ' page as ABCpdf rects are.
        Dim contentArea(3) As String, headerArea(3) As String, chainArea(3) As String, footerArea(3) As String, media(3) As String

        media(0) = Converts.MilimeterToDidot(0)
        media(1) = Converts.MilimeterToDidot(0)
        media(2) = Converts.MilimeterToDidot(PDFdevConstructors.XLayout.Dimensions.PageWidth)
        media(3) = Converts.MilimeterToDidot(PDFdevConstructors.XLayout.Dimensions.PageHeight)

        headerArea(0) = Converts.MilimeterToDidot(PDFdevConstructors.XLayout.Dimensions.Margin.Left)
        ' With the defaults this is 297 - 10 - 75 = 212 mm.
        headerArea(1) = Converts.MilimeterToDidot(PDFdevConstructors.XLayout.Dimensions.PageHeight - PDFdevConstructors.XLayout.Dimensions.Margin.Top - PDFdevConstructors.XLayout.Header.Height)
        headerArea(2) = Converts.MilimeterToDidot(PDFdevConstructors.XLayout.Dimensions.PageWidth - PDFdevConstructors.XLayout.Dimensions.Margin.Right)
        headerArea(3) = Converts.MilimeterToDidot(PDFdevConstructors.XLayout.Dimensions.PageHeight - PDFdevConstructors.XLayout.Dimensions.Margin.Top)

        contentArea(0) = Converts.MilimeterToDidot(PDFdevConstructors.XLayout.Dimensions.Margin.Left)
        ' The body's first-page rect sits between the footer band and the header band, from 30 mm
        ' to 212 mm with the defaults, so on page 1 the body overlaps neither band.
        contentArea(1) = Converts.MilimeterToDidot(PDFdevConstructors.XLayout.Dimensions.Margin.Bottom + PDFdevConstructors.XLayout.Footer.Height)
        contentArea(2) = Converts.MilimeterToDidot(PDFdevConstructors.XLayout.Dimensions.PageWidth - PDFdevConstructors.XLayout.Dimensions.Margin.Right)
        contentArea(3) = Converts.MilimeterToDidot(PDFdevConstructors.XLayout.Dimensions.PageHeight - PDFdevConstructors.XLayout.Dimensions.Margin.Top - PDFdevConstructors.XLayout.Header.Height)

        chainArea(0) = Converts.MilimeterToDidot(PDFdevConstructors.XLayout.Dimensions.Margin.Left)
        chainArea(1) = Converts.MilimeterToDidot(PDFdevConstructors.XLayout.Dimensions.Margin.Bottom + PDFdevConstructors.XLayout.Footer.Height)
        chainArea(2) = Converts.MilimeterToDidot(PDFdevConstructors.XLayout.Dimensions.PageWidth - PDFdevConstructors.XLayout.Dimensions.Margin.Right)
        ' With the defaults this rect runs from 30 mm to 287 mm. It holds the content on every
        ' chained page.
        chainArea(3) = Converts.MilimeterToDidot(PDFdevConstructors.XLayout.Dimensions.PageHeight - PDFdevConstructors.XLayout.Dimensions.Margin.Top)

        footerArea(0) = Converts.MilimeterToDidot(PDFdevConstructors.XLayout.Dimensions.Margin.Left)
        footerArea(1) = Converts.MilimeterToDidot(PDFdevConstructors.XLayout.Dimensions.Margin.Bottom)
        footerArea(2) = Converts.MilimeterToDidot(PDFdevConstructors.XLayout.Dimensions.PageWidth - PDFdevConstructors.XLayout.Dimensions.Margin.Right)
        ' With the defaults this band runs from 10 mm to 30 mm. It holds the footer.
        footerArea(3) = Converts.MilimeterToDidot(PDFdevConstructors.XLayout.Dimensions.Margin.Bottom + PDFdevConstructors.XLayout.Footer.Height)

        ' These strings are reused below: contentRect for page 1, chainRect for overflow pages,
        ' and headerRect and footerRect for the bands.
        Dim mediaBox = String.Format("{0},{1},{2},{3}", media)
        headerRect = String.Format("{0} {1} {2} {3}", headerArea)
        footerRect = String.Format("{0} {1} {2} {3}", footerArea)
        contentRect = String.Format("{0} {1} {2} {3}", contentArea)
        chainRect = String.Format("{0} {1} {2} {3}", chainArea)

        Dim dc As New WebSupergoo.ABCpdf9.Doc()
        id = 0
        Dim pagesBefore As Integer = 0
        c = 0
        dc.MediaBox.String = mediaBox

        dc.Rect.String = contentRect
        ' Paged rendering returns an id for the chain. Chainable stays true while HTML remains,
        ' and each pass adds a page and pours the rest into chainRect.
        id = dc.AddImageHtml(PDFdevConstructors.XLayout.CSS.Content & PDFdevConstructors.XLayout.Content.Content, True, 0, True)
        Do While dc.Chainable(id)
            dc.Page = dc.AddPage()
            dc.Rect.String = chainRect
            id = dc.AddImageToChain(id)
        Loop

        ' Flatten merges each page's layers, so the headers and footers drawn later sit on top of
        ' a single body layer.
        For c = 1 To dc.PageCount
            dc.PageNumber = c
            dc.Flatten()
        Next

        ' The count is taken before any duplex page is added, so the header, footer and watermark
        ' loops stop at the last body page. For example, 5 body pages become 6 with duplex, and
        ' the stamps go on pages 1 to 5.
        pagesBefore = dc.PageCount

        If PDFdevConstructors.XLayout.Content.AddBlankPageForDuplex Then
            If pagesBefore Mod 2 = 1 Then
                dc.Page = dc.AddPage()
            End If
        End If

        If PDFdevConstructors.XLayout.Header.Show Then
            dc.Rect.String = headerRect
            If PDFdevConstructors.XLayout.Header.ShowOnEveryPage Then
                For c = 1 To pagesBefore
                    dc.PageNumber = c
                    ' With paged set to False, the header HTML is rendered once into headerRect on
                    ' the current page and does not flow beyond the rect.
                    id = dc.AddImageHtml(PDFdevConstructors.XLayout.CSS.Content & PDFdevConstructors.XLayout.Header.Content, False, 0, True)
                Next

                For c = 1 To dc.PageCount
                    dc.PageNumber = c
                    dc.Flatten()
                Next

            Else
                ' Only page 1 gets the header. Later pages have body content reaching into that
                ' band, because chainRect ends at the top margin.
                dc.PageNumber = 1
                id = dc.AddImageHtml(PDFdevConstructors.XLayout.CSS.Content & PDFdevConstructors.XLayout.Header.Content, False, 0, True)
                dc.Flatten()
            End If
        End If

        If PDFdevConstructors.XLayout.Footer.Show Then
            dc.Rect.String = footerRect
            If PDFdevConstructors.XLayout.Footer.ShowOnEveryPage Then
                ' As with the header, only pages up to pagesBefore are stamped.
                For c = 1 To pagesBefore
                    dc.PageNumber = c
                    id = dc.AddImageHtml(PDFdevConstructors.XLayout.Footer.Content, False, 0, True)
                Next

                For c = 1 To dc.PageCount
                    dc.PageNumber = c
                    dc.Flatten()
                Next

            Else
                dc.PageNumber = 1
                id = dc.AddImageHtml(PDFdevConstructors.XLayout.Footer.Content, False, 0, True)
                dc.Flatten()
            End If
        End If

        If PDFdevConstructors.XLayout.Watermark.Show Then
            ' The watermark is semi-transparent red, bold, 52 pt Verdana text. An alpha of 128 is
            ' about half of the 0 to 255 range.
            dc.Color.String = "210 0 0"
            dc.Color.Alpha = 128
            dc.TextStyle.Justification = 0.5
            dc.TextStyle.Bold = True
            dc.TextStyle.Size = 52
            dc.Font = dc.AddFont("Verdana")
            dc.Rect.String = mediaBox
            ' Rotating by -30 degrees about the origin and then moving the rect by -200 and -280
            ' positions the diagonal text. These offsets are in the rect's units, not millimetres.
            dc.Transform.Rotate(-30, 0, 0)
            dc.Rect.Move(-200, -280)
            ' The watermark skips the duplex blank page and is not flattened.
            For c = 1 To pagesBefore
                dc.PageNumber = c
                dc.AddText(PDFdevConstructors.XLayout.Watermark.Content)
            Next
        End If

        ' Serializes the whole document, including all added pages, into the returned byte array.
        Return dc.GetData()
    End Function

    ''' <summary>
    ''' Appends the inputs in list order. Every element must be a Byte() holding a readable PDF, or
    ''' the cast or Read fails.
    ''' </summary>
    Public Shared Function CollectivePDFs(ByVal pdfs As ArrayList) As Byte()
        Dim ps As New WebSupergoo.ABCpdf9.Doc
        For Each pdf As Byte() In pdfs
            Dim fp As New WebSupergoo.ABCpdf9.Doc
            fp.Read(pdf)
            ps.Append(fp)
        Next
        Return ps.GetData()
    End Function
End Class
