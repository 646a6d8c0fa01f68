' Draws a text challenge image. On the control's Load event, the text is fitted to the set size
' and drawn as a warped outline over a confetti background. Small spots are sprinkled over it, and
' the result is kept as a bitmap that can be read through Image. CaptchaWidth, CaptchaHeight and
' CaptchaText must be set before Load, because GenerateImage reads them then. The control does not
' render the bitmap itself, and it disposes the bitmap when the control is disposed.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Web.UI

<ToolboxData("<{0}:Captcha runat=server></{0}:Captcha>")> _
Public Class Captcha
    Inherits System.Web.UI.WebControls.WebControl

    Private m_image As Bitmap
    Private m_text As String
    ''' <summary>
    ''' Both must be above zero before Load, since a Bitmap with a zero or negative side throws.
    ''' </summary>
    Private m_width, m_height As Integer
    Private familyName As String
    Private random As New Random()

    Public ReadOnly Property Image() As Bitmap
        Get
            Return m_image
        End Get
    End Property

    Public WriteOnly Property CaptchaWidth() As Integer
        Set(value As Integer)
            m_width = value
        End Set
    End Property

    Public WriteOnly Property CaptchaHeight() As Integer
        Set(value As Integer)
            m_height = value
        End Set
    End Property

    Public WriteOnly Property CaptchaText() As String
        Set(value As String)
            m_text = value
        End Set
    End Property

    ''' <summary>
    ''' m_image is Nothing when Load did not run or the image could not be made.
    ''' </summary>
    Private Sub Captcha_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        If m_image IsNot Nothing Then m_image.Dispose()
    End Sub

    Private Sub Captcha_Load(sender As Object, e As EventArgs) Handles Me.Load
        GenerateImage()
    End Sub

    Private Sub GenerateImage()
        Dim bitmap As New Bitmap(m_width, m_height, PixelFormat.Format32bppArgb)
        Dim g As Graphics = Graphics.FromImage(bitmap)

        g.SmoothingMode = SmoothingMode.AntiAlias

        Dim rect As New Rectangle(0, 0, m_width, m_height)
        Dim hatchBrush As New HatchBrush(HatchStyle.SmallConfetti, Color.LightGray, Color.White)

        g.FillRectangle(hatchBrush, rect)

        Dim font As Font
        Dim fsize As SizeF
        ' Starts one above the height, so the first pass of the loop below tries a size equal to
        ' the height.
        Dim fontSize As Single = rect.Height + 1

        ' Shrinks the bold font one step at a time until the measured text is no wider than the
        ' image; for a 200 by 50 image it tries 50, then 49, and so on. If the size reaches zero
        ' before the text fits, New Font throws.
        Do
            fontSize -= 1.0
            If font IsNot Nothing Then font.Dispose()
            font = New Font(familyName, fontSize, FontStyle.Bold)
            fsize = g.MeasureString(m_text, font)
        Loop While (fsize.Width > rect.Width)

        Dim format As New StringFormat()
        format.Alignment = StringAlignment.Center
        format.LineAlignment = StringAlignment.Center

        Dim path As New GraphicsPath()

        path.AddString(m_text, font.FontFamily, CType(font.Style, Integer), font.Size, rect, format)

        ' Each corner may move inward by up to a quarter of a side: for width 200,
        ' random.Next(200) / 4 gives 0 to 49.75.
        Dim v As Single = 4.0

        ' Corners are listed in the order Warp expects: upper-left, upper-right, lower-left,
        ' lower-right.
        Dim points() As PointF = { _
            New PointF(random.Next(rect.Width) / v, random.Next(rect.Height) / v), _
            New PointF(rect.Width - random.Next(rect.Width) / v, random.Next(rect.Height) / v), _
            New PointF(random.Next(rect.Width) / v, rect.Height - random.Next(rect.Height) / v), _
            New PointF(rect.Width - random.Next(rect.Width) / v, rect.Height - random.Next(rect.Height) / v) _
        }

        Dim matrix As New Matrix()

        matrix.Translate(0.0, 0.0)
        path.Warp(points, rect, matrix, WarpMode.Perspective)

        hatchBrush.Dispose()
        hatchBrush = New HatchBrush(HatchStyle.LargeConfetti, Color.LightGray, Color.DarkGray)

        g.FillPath(hatchBrush, path)

        Dim m As Integer = Math.Max(rect.Width, rect.Height)

        ' One spot per 30 pixels of area: 200 by 50 gives 10000 / 30, which rounds to 333 spots.
        For i As Integer = 0 To CInt(rect.Width * rect.Height / 30.0F) - 1
            Dim x As Integer = random.Next(rect.Width)
            Dim y As Integer = random.Next(rect.Height)
            ' Spot sides stay below a fiftieth of the larger side; at 25 or less, CInt rounds that
            ' bound to 0 and Next(0) returns 0.
            Dim w As Integer = random.Next(CInt(m / 50))
            Dim h As Integer = random.Next(CInt(m / 50))

            g.FillEllipse(hatchBrush, x, y, w, h)
        Next

        font.Dispose()
        hatchBrush.Dispose()
        path.Dispose()
        format.Dispose()
        matrix.Dispose()
        g.Dispose()

        m_image = bitmap
    End Sub

End Class
