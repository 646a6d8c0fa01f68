''' <summary>
''' SAMPLE USE:
'''        HelpersBrileVia.PDF.Dimensions.PageWidth = 170
'''        HelpersBrileVia.PDF.Dimensions.Margin.Left = 10
'''        HelpersBrileVia.PDF.Layout.Header.Content = Header
'''        HelpersBrileVia.PDF.Layout.CSS.Content = CSS
'''        HelpersBrileVia.PDF.Layout.Content.Content = Content
'''        Dim PDFs As New ArrayList From {HelpersBrileVia.PDF.PrintPDF}
'''        Return HelpersBrileVia.PDF.CollectivePDFs(PDFs)
''' </summary>
Public Class PDF

    ''' <summary>
    ''' Holds the page box and the four area rectangles that DefineAreas builds and PrintPDF reads,
    ''' so DefineAreas must run before any of them is used. They are shared, so they always hold the
    ''' values from the most recent call. The media box is comma-separated, while each area is
    ''' space-separated in the order left, bottom, right, top.
    ''' </summary>
    Private Shared _mediaBox As String = ""
    Private Shared _areaHeader As String = ""
    Private Shared _areaFooter As String = ""
    Private Shared _areaContent1 As String = ""
    Private Shared _areaContent2 As String = ""

    ''' <summary>
    ''' Page size in millimetres, A4 portrait by default (210 by 297). The properties are
    ''' write-only, so code inside the library reads pPageWidth and pPageHeight directly. Every
    ''' setting is shared, so a value set for one document stays in force for every later PrintPDF
    ''' call.
    ''' </summary>
    Public Class Dimensions
        Friend Shared pPageWidth As Integer = 210
        Friend Shared pPageHeight As Integer = 297
        Public Shared WriteOnly Property PageWidth As Integer
            Set(value As Integer)
                pPageWidth = value
            End Set
        End Property
        Public Shared WriteOnly Property PageHeight As Integer
            Set(value As Integer)
                pPageHeight = value
            End Set
        End Property
        ''' <summary>
        ''' Margins in millimetres. By default the bottom margin is 0 and the left is 15, and the
        ''' footer band starts at the bottom margin.
        ''' </summary>
        Public Class Margin
            Friend Shared pTop As Integer = 10
            Friend Shared pBottom As Integer = 0
            Friend Shared pLeft As Integer = 15
            Friend Shared pRight As Integer = 10
            Public Shared WriteOnly Property Top As Integer
                Set(value As Integer)
                    pTop = value
                End Set
            End Property
            Public Shared WriteOnly Property Bottom As Integer
                Set(value As Integer)
                    pBottom = value
                End Set
            End Property
            Public Shared WriteOnly Property Left As Integer
                Set(value As Integer)
                    pLeft = value
                End Set
            End Property
            Public Shared WriteOnly Property Right As Integer
                Set(value As Integer)
                    pRight = value
                End Set
            End Property
        End Class
    End Class

    Public Class Layout
        ''' <summary>
        ''' The setter wraps the value in a style element before storing it. PrintPDF puts this
        ''' block in front of the body HTML and the header HTML, but not in front of the footer
        ''' HTML.
        ''' </summary>
        Public Class CSS
            Friend Shared pContent As String = ""
            Public Shared WriteOnly Property Content As String
                Set(value As String)
                    pContent = String.Format("<style type=""text/css"">{0}</style>", value)
                End Set
            End Property
        End Class
        Public Class Content
            ''' <summary>
            ''' Defaults to a non-breaking space, so the HTML renderer always gets some markup even
            ''' when no content was set.
            ''' </summary>
            Friend Shared pContent As String = "&nbsp;"
            Public Shared WriteOnly Property Content As String
                Set(value As String)
                    pContent = value
                End Set
            End Property
            ''' <summary>
            ''' When True, PrintPDF pads an odd page count to an even one by adding one blank page
            ''' at the end.
            ''' </summary>
            Friend Shared pAddBlankPageForDuplex As Boolean
            Public Shared WriteOnly Property AddBlankPageForDuplex As Boolean
                Set(value As Boolean)
                    pAddBlankPageForDuplex = value
                End Set
            End Property
        End Class

        ''' <summary>
        ''' Setting Show to False also sets Height to 0, which makes the first-page body area reach
        ''' up to the top margin. Setting Show back to True does not restore the old height. A later
        ''' Height assignment brings the band back.
        ''' </summary>
        Public Class Header
            Friend Shared pShow As Boolean = True
            Public Shared WriteOnly Property Show As Boolean
                Set(value As Boolean)
                    pShow = value
                    If value = False Then Height = 0
                End Set
            End Property
            ''' <summary>
            ''' False by default, so the header is drawn on the first page only.
            ''' </summary>
            Friend Shared pShowOnEveryPage As Boolean = False
            Public Shared WriteOnly Property ShowOnEveryPage As Boolean
                Set(value As Boolean)
                    pShowOnEveryPage = value
                End Set
            End Property
            Friend Shared pContent As String = "&nbsp;"
            ''' <summary>
            ''' In millimetres. DefineAreas subtracts this, together with the top margin, from the
            ''' page height to find where the first-page body area ends.
            ''' </summary>
            Friend Shared pHeight As Integer = 75
            Public Shared WriteOnly Property Height As Integer
                Set(value As Integer)
                    pHeight = value
                End Set
            End Property
            Public Shared WriteOnly Property Content As String
                Set(value As String)
                    pContent = value
                End Set
            End Property
        End Class

        ''' <summary>
        ''' Follows the same rule as the header: hiding the footer sets its height to 0, so the body
        ''' areas then start at the bottom margin.
        ''' </summary>
        Public Class Footer
            Friend Shared pShow As Boolean = True
            Public Shared WriteOnly Property Show As Boolean
                Set(value As Boolean)
                    pShow = value
                    If value = False Then Height = 0
                End Set
            End Property
            ''' <summary>
            ''' True by default, unlike the header, so the footer repeats on every content page.
            ''' </summary>
            Friend Shared pShowOnEveryPage As Boolean = True
            Public Shared WriteOnly Property ShowOnEveryPage As Boolean
                Set(value As Boolean)
                    pShowOnEveryPage = value
                End Set
            End Property
            Friend Shared pContent As String = "&nbsp;"
            Public Shared WriteOnly Property Content As String
                Set(value As String)
                    pContent = value
                End Set
            End Property
            Friend Shared pHeight As Integer = 20
            Public Shared WriteOnly Property Height As Integer
                Set(value As Integer)
                    pHeight = value
                End Set
            End Property
        End Class

        ''' <summary>
        ''' Off by default. When on, PrintPDF writes this content as rotated, semi-transparent red
        ''' text on each content page.
        ''' </summary>
        Public Class Watermark
            Friend Shared pShow As Boolean = False
            Public Shared WriteOnly Property Show As Boolean
                Set(value As Boolean)
                    pShow = value
                End Set
            End Property
            Friend Shared pContent As String = "&nbsp;"
            Public Shared WriteOnly Property Content As String
                Set(value As String)
                    pContent = value
                End Set
            End Property
        End Class
    End Class

    ''' <summary>
    ''' Turns the millimetre settings into rectangles, with vertical positions measured up from the
    ''' bottom of the page. With the defaults: header band 15, 212, 200, 287 (212 is 297-10-75);
    ''' first-page body 15, 20, 200, 212; later-page body 15, 20, 200, 287; footer 15, 0, 200, 20.
    ''' Each value goes through Converts.MilimeterToDidot.
    ''' </summary>
    Private Shared Sub DefineAreas()
        Dim mediaBox, areaHeader, areaContent1, areaContent2, areaFooter As String()
        mediaBox = {Converts.MilimeterToDidot(0), Converts.MilimeterToDidot(0),
                 Converts.MilimeterToDidot(Dimensions.pPageWidth), Converts.MilimeterToDidot(Dimensions.pPageHeight)}
        areaHeader = {Converts.MilimeterToDidot(Dimensions.Margin.pLeft),
                  Converts.MilimeterToDidot(Dimensions.pPageHeight - Dimensions.Margin.pTop - Layout.Header.pHeight),
                  Converts.MilimeterToDidot(Dimensions.pPageWidth - Dimensions.Margin.pRight),
                  Converts.MilimeterToDidot(Dimensions.pPageHeight - Dimensions.Margin.pTop)}
        ' The first page's body stops under the header band. The later-page area below reaches up
        ' to the top margin, because by default the header appears only on page 1.
        areaContent1 = {Converts.MilimeterToDidot(Dimensions.Margin.pLeft),
                  Converts.MilimeterToDidot(PDF.Dimensions.Margin.pBottom + Layout.Footer.pHeight),
                  Converts.MilimeterToDidot(Dimensions.pPageWidth - Dimensions.Margin.pRight),
                  Converts.MilimeterToDidot(Dimensions.pPageHeight - Dimensions.Margin.pTop - Layout.Header.pHeight)}
        areaContent2 = {Converts.MilimeterToDidot(Dimensions.Margin.pLeft),
                  Converts.MilimeterToDidot(Dimensions.Margin.pBottom + Layout.Footer.pHeight),
                  Converts.MilimeterToDidot(Dimensions.pPageWidth - Dimensions.Margin.pRight),
                  Converts.MilimeterToDidot(Dimensions.pPageHeight - Dimensions.Margin.pTop)}
        areaFooter = {Converts.MilimeterToDidot(Dimensions.Margin.pLeft),
                  Converts.MilimeterToDidot(PDF.Dimensions.Margin.pBottom),
                  Converts.MilimeterToDidot(Dimensions.pPageWidth - Dimensions.Margin.pRight),
                  Converts.MilimeterToDidot(Dimensions.Margin.pBottom + Layout.Footer.pHeight)}
        ' The media box uses commas and the areas use spaces. Each String.Format receives the
        ' four-element array as its argument list.
        _mediaBox = String.Format("{0},{1},{2},{3}", mediaBox)
        _areaHeader = String.Format("{0} {1} {2} {3}", areaHeader)
        _areaContent1 = String.Format("{0} {1} {2} {3}", areaContent1)
        _areaContent2 = String.Format("{0} {1} {2} {3}", areaContent2)
        _areaFooter = String.Format("{0} {1} {2} {3}", areaFooter)
    End Sub

    ''' <summary>
    ''' Renders the body HTML across as many pages as it needs, then draws the header, the footer
    ''' and the watermark over those pages. It returns the finished PDF as bytes. All input comes
    ''' from the shared settings above.
    ''' </summary>
    Public Shared Function PrintPDF() As Byte()

        DefineAreas()

        Dim thePage As Integer
        Dim theDoc As New WebSupergoo.ABCpdf9.Doc
        Dim theAbsolutePages As Integer
        Dim theID As Integer = 0
        theAbsolutePages = 0
        thePage = 0
        theDoc.MediaBox.String = _mediaBox
        theDoc.Rect.String = _areaContent1
        ' The first render goes into the first-page body rectangle. True as the second argument
        ' lets ABCpdf paginate the HTML, and the returned ID lets the loop below continue the same
        ' content.
        theID = theDoc.AddImageHtml(PDF.Layout.CSS.pContent & PDF.Layout.Content.pContent, True, 0, True)

        ' Chainable stays true while rendered HTML is left over. Each pass adds a page and
        ' continues the content into the taller later-page body area.
        Do While theDoc.Chainable(theID)
            theDoc.Page = theDoc.AddPage()
            theDoc.Rect.String = _areaContent2
            theID = theDoc.AddImageToChain(theID)
        Loop
        ' Each page is flattened before the overlays are drawn.
        For thePage = 1 To theDoc.PageCount
            theDoc.PageNumber = thePage
            theDoc.Flatten()
        Next

        ' Stores the content page count before the duplex page is added. The header, footer and
        ' watermark loops stop at this count, so a padding page stays blank. For example, 3
        ' content pages give 3 here and 4 after padding.
        theAbsolutePages = theDoc.PageCount

        'Print blank page for Duplex pring
        If PDF.Layout.Content.pAddBlankPageForDuplex Then
            If theAbsolutePages Mod 2 = 1 Then theDoc.Page = theDoc.AddPage
        End If

        ' The header is rendered unpaginated (False) into its band, with the same CSS block in
        ' front of it.
        If PDF.Layout.Header.pShow = True Then
            theDoc.Rect.String = _areaHeader
            If PDF.Layout.Header.pShowOnEveryPage Then
                For thePage = 1 To theAbsolutePages
                    theDoc.PageNumber = thePage
                    theID = theDoc.AddImageHtml(PDF.Layout.CSS.pContent & PDF.Layout.Header.pContent, False, 0, True)
                Next
                ' This pass runs to PageCount rather than theAbsolutePages, so it also flattens
                ' the blank duplex page.
                For thePage = 1 To theDoc.PageCount
                    theDoc.PageNumber = thePage
                    theDoc.Flatten()
                Next
            Else
                ' With ShowOnEveryPage off, only page 1 gets the header.
                theDoc.PageNumber = 1
                theID = theDoc.AddImageHtml(PDF.Layout.CSS.pContent & PDF.Layout.Header.pContent, False, 0, True)
                theDoc.Flatten()
            End If
        End If

        ' The footer HTML is rendered without the CSS block in front of it, so styles set through
        ' Layout.CSS do not reach it.
        If PDF.Layout.Footer.pShow = True Then
            theDoc.Rect.String = _areaFooter
            If PDF.Layout.Footer.pShowOnEveryPage Then
                For thePage = 1 To theAbsolutePages
                    theDoc.PageNumber = thePage
                    theID = theDoc.AddImageHtml(PDF.Layout.Footer.pContent, False, 0, True)
                Next
                For thePage = 1 To theDoc.PageCount
                    theDoc.PageNumber = thePage
                    theDoc.Flatten()
                Next
            Else
                theDoc.PageNumber = 1
                theID = theDoc.AddImageHtml(PDF.Layout.Footer.pContent, False, 0, True)
                theDoc.Flatten()
            End If
        End If

        ' Red at alpha 128, bold 52-point Verdana, centred text in a box the size of the whole
        ' page. The box is rotated -30 degrees about the origin and then shifted.
        If PDF.Layout.Watermark.pShow = True Then
            theDoc.Color.String = "210 0 0"
            theDoc.Color.Alpha = 128
            theDoc.TextStyle.Justification = 1 / 2
            theDoc.TextStyle.Bold = True
            theDoc.TextStyle.Size = 52
            theDoc.Font = theDoc.AddFont("Verdana")
            theDoc.Rect.String = _mediaBox
            theDoc.Transform.Rotate(-30, 0, 0)
            theDoc.Rect.Move(-200, -280)
            ' The watermark goes only onto content pages, never onto the duplex padding page.
            For thePage = 1 To theAbsolutePages
                theDoc.PageNumber = thePage
                theDoc.AddText(PDF.Layout.Watermark.pContent)
            Next
        End If

        Return theDoc.GetData
    End Function

    ''' <summary>
    ''' Joins several PDFs, each given as a byte array, into one document in list order and returns
    ''' its bytes.
    ''' </summary>
    Public Shared Function CollectivePDFs(pdfs As ArrayList) As Byte()
        Dim LEADoc As New WebSupergoo.ABCpdf9.Doc
        ' Every item in the list must be a Byte array; any other item type makes the cast in the
        ' loop throw.
        For Each page As Byte() In pdfs
            Dim doc As New WebSupergoo.ABCpdf9.Doc
            doc.Read(page)
            LEADoc.Append(doc)
        Next
        Return LEADoc.GetData
    End Function
End Class

''' <summary>
''' A second form of the PDF builder in which settings are passed as constructed objects. All fields
''' and properties are still shared, so constructing an object overwrites the class-wide values that
''' PrintPDF then reads. The layout flow and the page defaults match the PDF class.
''' </summary>
Public Class PDF__TODO
    Public Class Dimensions
        ''' <summary>
        ''' Writes the given sizes into the shared fields, so the most recently constructed
        ''' Dimensions sets the size for every later document.
        ''' </summary>
        Public Sub New(aPageWidth As Integer, aPageHeight As Integer)
            Dimensions.PageWidth = aPageWidth
            Dimensions.PageHeight = aPageHeight
        End Sub
        Friend Shared Margin As Margin
        Friend Shared PageWidth As Integer = 210
        Friend Shared PageHeight As Integer = 297
    End Class

    Public Class Margin
        ''' <summary>
        ''' As with Dimensions, each constructor call replaces the shared margins.
        ''' </summary>
        Public Sub New(aTop As Integer, aBottom As Integer, aLeft As Integer, aRight As Integer)
            Margin.Top = aTop
            Margin.Bottom = aBottom
            Margin.Left = aLeft
            Margin.Right = aRight
        End Sub
        Friend Shared Top As Integer = 10
        Friend Shared Bottom As Integer = 0
        Friend Shared Left As Integer = 15
        Friend Shared Right As Integer = 10
    End Class

    ''' <summary>
    ''' Plain auto-properties: setting Show to False here leaves Height as it is, so the header band
    ''' still takes up space in the first-page body area.
    ''' </summary>
    Public Class Header
        Public Shared Property Show As Boolean = True
        Public Shared Property ShowOnEveryPage As Boolean = False
        Public Shared Property Content As String = "&nbsp;"
        Public Shared Property Height As Integer = 75

    End Class

    Public Class Content
        Public Shared Property Content As String = "&nbsp;"
        Public Shared Property AddBlankPageForDuplex As Boolean = False
    End Class

    Public Class Footer
        Public Shared Property Show As Boolean = True
        Public Shared Property ShowOnEveryPage As Boolean = True
        Public Shared Property Content As String = "&nbsp;"
        Public Shared Property Height As Integer = 20
    End Class

    Public Class Watermark
        Public Shared Property Show As Boolean = False
        Public Shared Property Content As String = "&nbsp;"
    End Class

    Public Class Layout
        ''' <summary>
        ''' Stores the parts in shared fields. Their own properties are shared, so PrintPDF reads
        ''' them through the class names and not through these instances.
        ''' </summary>
        Public Sub New(aHeader As Header, aContent As Content, aFooter As Footer, aWatermark As Watermark)
            Layout.header = aHeader
            Layout.content = aContent
            Layout.footer = aFooter
            Layout.watermark = aWatermark
        End Sub
        Friend Shared header As Header
        Friend Shared content As Content
        Friend Shared footer As Footer
        Friend Shared watermark As Watermark

        ''' <summary>
        ''' Has no default and no wrapping: the value is put in front of the HTML exactly as given.
        ''' When it was never set, VB's concatenation treats the Nothing as an empty string.
        ''' </summary>
        Public Class CSS
            Public Shared Property Content As String
        End Class
    End Class

    ''' <summary>
    ''' Set by DefineAreas and read by PrintPDF, in the same formats as the PDF class's area fields.
    ''' </summary>
    Private Shared pMediaBox As String = ""
    Private Shared pAreaHeader As String = ""
    Private Shared pAreaFooter As String = ""
    Private Shared pAreaContent1 As String = ""
    Private Shared pAreaContent2 As String = ""

    ''' <summary>
    ''' VB names are case-insensitive, so Dimensions and Margin here resolve to the parameters. The
    ''' members read through them are shared, so the results always come from the class-wide values.
    ''' </summary>
    Private Shared Sub DefineAreas(ByVal dimensions As PDF__TODO.Dimensions, ByVal margin As PDF__TODO.Margin, ByVal layout As PDF__TODO.Layout)

        Dim mediaBox, areaHeader, areaContent1, areaContent2, areaFooter As String()
        mediaBox = {Converts.MilimeterToDidot(0), Converts.MilimeterToDidot(0), Converts.MilimeterToDidot(Dimensions.PageWidth), Converts.MilimeterToDidot(Dimensions.PageHeight)}
        areaHeader = {Converts.MilimeterToDidot(Margin.Left),
                  Converts.MilimeterToDidot(Dimensions.PageHeight - Margin.Top - PDF__TODO.Header.Height),
                  Converts.MilimeterToDidot(Dimensions.PageWidth - Margin.Right),
                  Converts.MilimeterToDidot(Dimensions.PageHeight - Margin.Top)}
        areaContent1 = {Converts.MilimeterToDidot(Margin.Left),
                  Converts.MilimeterToDidot(Margin.Bottom + PDF__TODO.Footer.Height),
                  Converts.MilimeterToDidot(Dimensions.PageWidth - Margin.Right),
                  Converts.MilimeterToDidot(Dimensions.PageHeight - Margin.Top - Header.Height)}
        areaContent2 = {Converts.MilimeterToDidot(Margin.Left),
                  Converts.MilimeterToDidot(Margin.Bottom + Footer.Height),
                  Converts.MilimeterToDidot(Dimensions.PageWidth - Margin.Right),
                  Converts.MilimeterToDidot(Dimensions.PageHeight - Margin.Top)}
        areaFooter = {Converts.MilimeterToDidot(Margin.Left),
                  Converts.MilimeterToDidot(Margin.Bottom),
                  Converts.MilimeterToDidot(Dimensions.PageWidth - Margin.Right),
                  Converts.MilimeterToDidot(Margin.Bottom + Footer.Height)}

        pMediaBox = String.Format("{0},{1},{2},{3}", mediaBox)
        pAreaHeader = String.Format("{0} {1} {2} {3}", areaHeader)
        pAreaContent1 = String.Format("{0} {1} {2} {3}", areaContent1)
        pAreaContent2 = String.Format("{0} {1} {2} {3}", areaContent2)
        pAreaFooter = String.Format("{0} {1} {2} {3}", areaFooter)
    End Sub

    ''' <summary>
    ''' Follows the same steps as PDF.PrintPDF: paginated body, flatten, optional duplex padding,
    ''' then header, footer and watermark over the content pages only.
    ''' </summary>
    Public Shared Function PrintPDF(ByVal dimensions As PDF__TODO.Dimensions, ByVal margin As PDF__TODO.Margin, ByVal layout As PDF__TODO.Layout) As Byte()

        DefineAreas(dimensions, margin, layout)

        Dim thePage As Integer
        Dim theDoc As New WebSupergoo.ABCpdf9.Doc
        Dim theAbsolutePages As Integer
        Dim theID As Integer = 0
        theAbsolutePages = 0
        thePage = 0
        theDoc.MediaBox.String = pMediaBox
        theDoc.Rect.String = pAreaContent1
        theID = theDoc.AddImageHtml(Layout.CSS.Content & PDF__TODO.Content.Content, True, 0, True)

        Do While theDoc.Chainable(theID)
            theDoc.Page = theDoc.AddPage()
            theDoc.Rect.String = pAreaContent2
            theID = theDoc.AddImageToChain(theID)
        Loop
        For thePage = 1 To theDoc.PageCount
            theDoc.PageNumber = thePage
            theDoc.Flatten()
        Next

        ' Counted before any padding page is added, so the overlays below skip the blank duplex
        ' page.
        theAbsolutePages = theDoc.PageCount

        'Print blank page for Duplex pring
        If PDF__TODO.Content.AddBlankPageForDuplex Then
            If theAbsolutePages Mod 2 = 1 Then theDoc.Page = theDoc.AddPage
        End If

        If PDF__TODO.Header.Show = True Then
            theDoc.Rect.String = pAreaHeader
            If PDF__TODO.Header.ShowOnEveryPage Then
                For thePage = 1 To theAbsolutePages
                    theDoc.PageNumber = thePage
                    theID = theDoc.AddImageHtml(Layout.CSS.Content & PDF__TODO.Header.Content, False, 0, True)
                Next
                For thePage = 1 To theDoc.PageCount
                    theDoc.PageNumber = thePage
                    theDoc.Flatten()
                Next
            Else
                theDoc.PageNumber = 1
                theID = theDoc.AddImageHtml(Layout.CSS.Content & PDF__TODO.Header.Content, False, 0, True)
                theDoc.Flatten()
            End If
        End If

        ' As in the PDF class, the footer gets no CSS block in front of it.
        If PDF__TODO.Footer.Show = True Then
            theDoc.Rect.String = pAreaFooter
            If PDF__TODO.Footer.ShowOnEveryPage Then
                For thePage = 1 To theAbsolutePages
                    theDoc.PageNumber = thePage
                    theID = theDoc.AddImageHtml(PDF__TODO.Footer.Content, False, 0, True)
                Next
                For thePage = 1 To theDoc.PageCount
                    theDoc.PageNumber = thePage
                    theDoc.Flatten()
                Next
            Else
                theDoc.PageNumber = 1
                theID = theDoc.AddImageHtml(PDF__TODO.Footer.Content, False, 0, True)
                theDoc.Flatten()
            End If
        End If

        ' The same watermark styling and geometry as in the PDF class, drawn on each content page.
        If PDF__TODO.Watermark.Show = True Then
            theDoc.Color.String = "210 0 0"
            theDoc.Color.Alpha = 128
            theDoc.TextStyle.Justification = 1 / 2
            theDoc.TextStyle.Bold = True
            theDoc.TextStyle.Size = 52
            theDoc.Font = theDoc.AddFont("Verdana")
            theDoc.Rect.String = pMediaBox
            theDoc.Transform.Rotate(-30, 0, 0)
            theDoc.Rect.Move(-200, -280)
            For thePage = 1 To theAbsolutePages
                theDoc.PageNumber = thePage
                theDoc.AddText(PDF__TODO.Watermark.Content)
            Next
        End If

        Return theDoc.GetData
    End Function

    ''' <summary>
    ''' Appends each byte-array PDF in list order and returns the merged bytes. Any list item that
    ''' is not a Byte array throws at the cast.
    ''' </summary>
    Public Shared Function CollectivePDFs(pdfs As ArrayList) As Byte()
        Dim LEADoc As New WebSupergoo.ABCpdf9.Doc
        For Each page As Byte() In pdfs
            Dim doc As New WebSupergoo.ABCpdf9.Doc
            doc.Read(page)
            LEADoc.Append(doc)
        Next
        Return LEADoc.GetData
    End Function

End Class
