' Stand-in for WebSupergoo.ABCpdf9.Doc (HTML to PDF), handing on to PDFsharp.
' Only the members PDF.vb and PDFdev.vb call. Coordinates are points from the bottom-left corner,
' as in the original. AddImageHtml lays out the HTML's text only (tags stripped, paragraphs and
' line breaks kept), wrapped in the current Rect; paged HTML that overflows carries on through
' Chainable/AddImageToChain.
Imports System.IO
Imports System.Text.RegularExpressions
Imports PdfSharp.Pdf
Imports PdfSharp.Pdf.IO
Imports PD = PdfSharp.Drawing

''' <summary>
''' A rectangle given as "x1 y1 x2 y2" (spaces or commas) or by a page size name such as "A4".
''' </summary>
Public Class XRect
    Friend X1, Y1, X2, Y2 As Double

    Public Sub New()
        [String] = "0 0 612 792"
    End Sub

    Public Property [String] As String
        Get
            Return String.Format(Globalization.CultureInfo.InvariantCulture, "{0} {1} {2} {3}", X1, Y1, X2, Y2)
        End Get
        Set(value As String)
            If Char.IsLetter(value.Trim()(0)) Then
                Dim s As PD.XSize = PdfSharp.PageSizeConverter.ToSize(CType([Enum].Parse(GetType(PdfSharp.PageSize), value.Trim, True), PdfSharp.PageSize))
                X1 = 0 : Y1 = 0 : X2 = s.Width : Y2 = s.Height
                Return
            End If
            Dim v As String() = value.Split(New Char() {" "c, ","c}, StringSplitOptions.RemoveEmptyEntries)
            X1 = Double.Parse(v(0), Globalization.CultureInfo.InvariantCulture)
            Y1 = Double.Parse(v(1), Globalization.CultureInfo.InvariantCulture)
            X2 = Double.Parse(v(2), Globalization.CultureInfo.InvariantCulture)
            Y2 = Double.Parse(v(3), Globalization.CultureInfo.InvariantCulture)
        End Set
    End Property

    Public Sub Move(x As Double, y As Double)
        X1 += x : X2 += x
        Y1 += y : Y2 += y
    End Sub
End Class

''' <summary>
''' A colour given as "r g b" (0 to 255), with Alpha 0 (clear) to 255 (solid).
''' </summary>
Public Class XColor
    Public Property [String] As String = "0 0 0"
    Public Property Alpha As Integer = 255

    Friend Function ToXColor() As PD.XColor
        Dim v As String() = [String].Split(New Char() {" "c, ","c}, StringSplitOptions.RemoveEmptyEntries)
        Return PD.XColor.FromArgb(Alpha, CInt(v(0)), CInt(v(1)), CInt(v(2)))
    End Function
End Class

Public Class XTextStyle
    ''' <summary>0 left, 0.5 centred, 1 right.</summary>
    Public Property Justification As Double
    Public Property Bold As Boolean
    Public Property Size As Double = 10
End Class

''' <summary>
''' The rotation applied to what AddText draws next: anticlockwise degrees about x, y.
''' </summary>
Public Class XTransform
    Friend Angle, X, Y As Double

    Public Sub Rotate(angle As Double, x As Double, y As Double)
        Me.Angle += angle
        Me.X = x
        Me.Y = y
    End Sub
End Class

Public Class Doc
    ''' <summary>The size HTML text is laid out in, in points.</summary>
    Private Const HtmlFontSize As Double = 10

    Public ReadOnly Property MediaBox As New XRect
    Public ReadOnly Property Rect As New XRect
    Public ReadOnly Property Color As New XColor
    Public ReadOnly Property TextStyle As New XTextStyle
    Public ReadOnly Property Transform As New XTransform
    Public Property Font As Integer

    Private pdf As New PdfDocument
    Private fonts As New List(Of String) From {"Verdana"}
    Private chains As New Dictionary(Of Integer, List(Of String))
    Private lastId As Integer
    Private current As Integer

    Shared Sub New()
        If PdfSharp.Fonts.GlobalFontSettings.FontResolver Is Nothing Then PdfSharp.Fonts.GlobalFontSettings.FontResolver = New DejaVuFontResolver
    End Sub

    ''' <summary>The current page; page IDs here are the page numbers.</summary>
    Public Property Page As Integer
        Get
            Return current
        End Get
        Set(value As Integer)
            current = value
        End Set
    End Property

    Public Property PageNumber As Integer
        Get
            Return current
        End Get
        Set(value As Integer)
            current = value
        End Set
    End Property

    Public ReadOnly Property PageCount As Integer
        Get
            Return pdf.PageCount
        End Get
    End Property

    Public Function AddPage() As Integer
        Dim p As PdfPage = pdf.AddPage()
        p.Width = PD.XUnit.FromPoint(MediaBox.X2 - MediaBox.X1)
        p.Height = PD.XUnit.FromPoint(MediaBox.Y2 - MediaBox.Y1)
        Return pdf.PageCount
    End Function

    ''' <summary>
    ''' Lays out the HTML's text in Rect on the current page. When paged, what does not fit is kept
    ''' for AddImageToChain under the returned ID.
    ''' </summary>
    Public Function AddImageHtml(html As String, paged As Boolean, width As Integer, disableCache As Boolean) As Integer
        Dim rest As List(Of String) = Flow(HtmlToParagraphs(html), New PD.XFont("Verdana", HtmlFontSize), PD.XColors.Black, 0, False)
        lastId += 1
        If paged Then chains(lastId) = rest
        Return lastId
    End Function

    Public Function Chainable(id As Integer) As Boolean
        Return chains.ContainsKey(id) AndAlso chains(id).Count > 0
    End Function

    Public Function AddImageToChain(id As Integer) As Integer
        Dim rest As List(Of String) = Flow(chains(id), New PD.XFont("Verdana", HtmlFontSize), PD.XColors.Black, 0, False)
        chains.Remove(id)
        lastId += 1
        chains(lastId) = rest
        Return lastId
    End Function

    Public Sub Flatten()
    End Sub

    Public Function AddFont(name As String) As Integer
        fonts.Add(name)
        Return fonts.Count - 1
    End Function

    ''' <summary>
    ''' Writes text in Rect on the current page with TextStyle, Color, Font and Transform.
    ''' </summary>
    Public Function AddText(text As String) As Integer
        Dim style As PD.XFontStyleEx = If(TextStyle.Bold, PD.XFontStyleEx.Bold, PD.XFontStyleEx.Regular)
        Flow(New List(Of String)(text.Replace(vbCrLf, vbLf).Split(CChar(vbLf))),
             New PD.XFont(fonts(Font), TextStyle.Size, style), Color.ToXColor, TextStyle.Justification, True)
        lastId += 1
        Return lastId
    End Function

    Public Sub Read(data As Byte())
        pdf = PdfReader.Open(New MemoryStream(data), PdfDocumentOpenMode.Modify)
        current = If(pdf.PageCount > 0, 1, 0)
    End Sub

    ''' <summary>Adds the other document's pages after this one's.</summary>
    Public Sub Append(other As Doc)
        Dim source As PdfDocument = PdfReader.Open(New MemoryStream(other.GetData()), PdfDocumentOpenMode.Import)
        For Each p As PdfPage In source.Pages
            pdf.AddPage(p)
        Next
    End Sub

    ''' <summary>
    ''' The document as PDF bytes. PDFsharp saves a document only once, so it is read back from
    ''' those bytes to stay open for more drawing and saving.
    ''' </summary>
    Public Function GetData() As Byte()
        Dim data As Byte()
        Using ms As New MemoryStream
            pdf.Save(ms, False)
            data = ms.ToArray
        End Using
        pdf = PdfReader.Open(New MemoryStream(data), PdfDocumentOpenMode.Modify)
        Return data
    End Function

    ''' <summary>
    ''' The text of an HTML snippet as paragraphs: style, script and head parts dropped, block tags
    ''' and br start a new paragraph, other tags stripped, white space collapsed, entities decoded.
    ''' </summary>
    Private Shared Function HtmlToParagraphs(html As String) As List(Of String)
        Dim s As String = Regex.Replace(html, "<!--.*?-->|<(style|script|head|title)\b.*?</\1\s*>", " ", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        s = Regex.Replace(s, "\s+", " ")
        s = Regex.Replace(s, "<br\b[^>]*>", vbLf, RegexOptions.IgnoreCase)
        s = Regex.Replace(s, "</?(p|div|h[1-6]|tr|li|ul|ol|table|hr|blockquote|pre|center)\b[^>]*>", vbCr, RegexOptions.IgnoreCase)
        s = Regex.Replace(s, "</t[dh]\s*>", " ", RegexOptions.IgnoreCase)
        s = Regex.Replace(s, "<[^>]*>", "")
        Dim result As New List(Of String)
        For Each line As String In s.Split(CChar(vbLf))
            Dim blocks As New List(Of String)
            For Each block As String In line.Split(CChar(vbCr))
                block = Net.WebUtility.HtmlDecode(block.Trim).Replace(ChrW(160), " ")
                If block.Trim <> "" Then blocks.Add(block.Trim)
            Next
            ' A line of br's own keeps its place as an empty line.
            If blocks.Count = 0 Then blocks.Add("")
            result.AddRange(blocks)
        Next
        Return result
    End Function

    ''' <summary>
    ''' Draws the paragraphs, word-wrapped, from the top of Rect down on the current page (adding a
    ''' page when there is none) and returns what did not fit. At least one line goes in each call.
    ''' The page is drawn on only when a line holds text, so blank HTML leaves it untouched.
    ''' </summary>
    Private Function Flow(paragraphs As List(Of String), xfont As PD.XFont, colour As PD.XColor, justification As Double, transformed As Boolean) As List(Of String)
        If pdf.PageCount = 0 Then current = AddPage()
        Dim page As PdfPage = pdf.Pages(current - 1)
        Dim pageHeight As Double = page.Height.Point
        Dim rest As New List(Of String)(paragraphs)
        Dim measure As PD.XGraphics = PD.XGraphics.CreateMeasureContext(New PD.XSize(page.Width.Point, pageHeight), PD.XGraphicsUnit.Point, PD.XPageDirection.Downwards, Nothing)
        Dim gfx As PD.XGraphics = Nothing
        Dim brush As New PD.XSolidBrush(colour)
        Dim lineHeight As Double = xfont.GetHeight()
        Dim left As Double = Rect.X1 - MediaBox.X1
        Dim width As Double = Rect.X2 - Rect.X1
        Dim y As Double = pageHeight - (Rect.Y2 - MediaBox.Y1)
        Dim bottom As Double = pageHeight - (Rect.Y1 - MediaBox.Y1)
        Dim lines As Integer = 0
        Do While rest.Count > 0 AndAlso (lines = 0 OrElse y + lineHeight <= bottom)
            Dim words As String() = rest(0).Split(" "c)
            Dim line As String = words(0)
            Dim used As Integer = 1
            Do While used < words.Length AndAlso measure.MeasureString(line & " " & words(used), xfont).Width <= width
                line &= " " & words(used)
                used += 1
            Loop
            If line.Trim <> "" Then
                If gfx Is Nothing Then
                    gfx = PD.XGraphics.FromPdfPage(page, PD.XGraphicsPdfPageOptions.Append)
                    If transformed AndAlso Transform.Angle <> 0 Then gfx.RotateAtTransform(-Transform.Angle, New PD.XPoint(Transform.X, pageHeight - Transform.Y))
                End If
                Dim lineWidth As Double = measure.MeasureString(line, xfont).Width
                gfx.DrawString(line, xfont, brush, left + (width - lineWidth) * justification, y, PD.XStringFormats.TopLeft)
            End If
            If used < words.Length Then
                rest(0) = String.Join(" ", words, used, words.Length - used)
            Else
                rest.RemoveAt(0)
            End If
            y += lineHeight
            lines += 1
        Loop
        If gfx IsNot Nothing Then gfx.Dispose()
        measure.Dispose()
        Return rest
    End Function
End Class
