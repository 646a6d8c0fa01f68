Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO
Imports HelpersBrileVia

Public Class ImagingTests

    ''' <summary>A captcha whose Load has run, as on a page.</summary>
    Private Class LoadedCaptcha
        Inherits Captcha
        Public Sub New(width As Integer, height As Integer, text As String)
            ' The sizes and text are set before OnLoad, which the Image assertions rely on.
            CaptchaWidth = width
            CaptchaHeight = height
            CaptchaText = text
            OnLoad(EventArgs.Empty)
        End Sub
    End Class

    <Fact>
    Public Sub Captcha_DrawsItsCodeOnAnImageOfTheAskedSize()
        ' A random five-character code keeps the check from depending on any particular text.
        Dim code As String = Common.GetRandomString(5, Enums.RamdomType.AlphaNumeric)
        Dim image As Bitmap = New LoadedCaptcha(200, 50, code).Image

        Assert.Equal(New Size(200, 50), image.Size)
        ' The code is filled with dark grey over a light background; the noise dots alone darken
        ' about 70 of these 2500 samples.
        Dim dark As Integer = 0
        ' Sampling every other pixel in both directions gives 100 × 25 = 2500 samples, so a count
        ' above 200 needs the drawn code as well as the noise.
        For x As Integer = 0 To 199 Step 2
            For y As Integer = 0 To 49 Step 2
                If image.GetPixel(x, y).GetBrightness < 0.75 Then dark += 1
            Next
        Next
        Assert.True(dark > 200)
    End Sub

    ''' <summary>
    ''' The helper returns a blank bitmap encoded as PNG; only its size matters to the resize
    ''' checks.
    ''' </summary>
    Private Shared Function Png(width As Integer, height As Integer) As Byte()
        Using bm As New Bitmap(width, height), ms As New MemoryStream
            bm.Save(ms, ImageFormat.Png)
            Return ms.ToArray
        End Using
    End Function

    <Fact>
    Public Sub ResizeImage_ScalesTheLongSideDownAndNeverEnlarges()
        Using ms As New MemoryStream(Png(1600, 900))
            ' 1600×900 in a 400×400 box scales by 400/1600 = 0.25, giving 400×225.
            Assert.Equal(New Size(400, 225), HelpersBrileVia.Imaging.ResizeImage(ms, 400, 400).Size)
        End Using
        ' The byte variant gives the mirror result 225×400 for a portrait image and returns it as
        ' JPEG.
        Using portrait As Image = Image.FromStream(New MemoryStream(HelpersBrileVia.Imaging.ResizeImageBytes(Png(900, 1600), 400, 400)))
            Assert.Equal(New Size(225, 400), portrait.Size)
            Assert.Equal(ImageFormat.Jpeg, portrait.RawFormat)
        End Using
        ' An image that already fits the box keeps its size.
        Using small As Image = Image.FromStream(New MemoryStream(HelpersBrileVia.Imaging.ResizeImageBytes(Png(300, 200), 400, 400)))
            Assert.Equal(New Size(300, 200), small.Size)
        End Using
    End Sub

    <Fact>
    Public Sub ResizeImage_FitsANonSquareBoxKeepingTheAspect()
        Using ms As New MemoryStream(Png(1600, 900))
            ' The smaller ratio wins: min(400/1600, 100/900) ≈ 0.111, so 1600 becomes about 177.8,
            ' rounded to 178, and 900 becomes 100.
            Assert.Equal(New Size(178, 100), HelpersBrileVia.Imaging.ResizeImage(ms, 400, 100).Size)
        End Using
        ' Only the width is too large: the image shrinks to it and is not stretched to the height.
        Using wide As Image = Image.FromStream(New MemoryStream(HelpersBrileVia.Imaging.ResizeImageBytes(Png(300, 200), 200, 400)))
            ' 200/300 ≈ 0.667 scales a height of 200 to about 133.3, giving 133.
            Assert.Equal(New Size(200, 133), wide.Size)
        End Using
    End Sub

End Class
