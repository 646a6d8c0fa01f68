Imports System
Imports System.IO
Imports System.Drawing
Imports System.Web.UI
Imports System.Drawing.Imaging
Imports HelpersBrileVia.Structures.UploadFile

''' <summary>
''' Static helpers that detect image types from file extensions and scale images down to fit a
''' requested box.
''' </summary>
Public Class Imaging
    ''' <summary>
    ''' Gets the FileTypes object based on a file's extension.
    ''' </summary>
    ''' <param name="extension">The file's extension, dot included (if doesn't, this function will search only the last dot in the extension's string. e.g. example.sys.jpg will be "jpg")</param>
    ''' <returns>The FileTypes object found, or NotSet if not found</returns>
    ''' <remarks></remarks>
    Public Shared Function GetFileType([extension] As String) As FileTypes
        Dim enumValue As FileTypes = FileTypes.NotSet

        ' Only the text after the last dot is compared, so "example.sys.jpg" and ".jpg" both
        ' give "jpg". A value without a dot is compared whole, and Nothing throws here.
        If [extension].Contains(".") Then [extension] = [extension].Substring([extension].LastIndexOf(".") + 1)

        For Each enumItem As FileTypes In [Enum].GetValues(GetType(FileTypes))
            ' The match ignores case and is against the enum member names. An empty or unknown
            ' extension matches nothing and leaves NotSet.
            If [Enum].GetName(GetType(FileTypes), enumItem).ToLower = [extension].ToLower Then
                enumValue = enumItem
                Exit For
            End If
        Next

        Return enumValue
    End Function


    ''' <summary>
    ''' Tells if a file's extension is an image file extension.
    ''' </summary>
    ''' <param name="extension">The file's extension.</param>
    ''' <returns>A boolean value; True if the file pointed by the extension is an image, False if not.</returns>
    ''' <remarks></remarks>
    Public Shared Function FileIsImage(ByVal [extension] As String) As Boolean
        Dim fileType As FileTypes

        fileType = Imaging.GetFileType([extension])

        ' Image status rests only on the numeric value of the FileTypes member, so renumbering
        ' or reordering that enum changes which extensions count as images.
        Return fileType > 0 And fileType < 21
    End Function


    ''' <summary>
    ''' Resizes a Bitmap image using any file extension you want.
    ''' </summary>
    ''' <param name="stream">The bitmap imnage stream. Cannot be null.</param>
    ''' <param name="width">The desired width.</param>
    ''' <param name="height">The desired height.</param>
    ''' <returns>The resized image</returns>
    ''' <remarks></remarks>
    Public Shared Function ResizeImage(stream As Stream, width As Integer, height As Integer) As Bitmap
        Dim img As Image

        img = Image.FromStream(stream)

        ' An image that already fits inside width x height keeps its own size, so images are
        ' never enlarged.
        If (img.Width <= width And img.Height <= height) Then
            width = img.Width
            height = img.Height
        Else
            Dim ratio As Double

            ' Both sides take the smaller of the two scales, so the image keeps its aspect and
            ' fits the box. Source 1600x900 with a requested 400x400 gives ratio 0.25, width
            ' 400 and height 225.
            ratio = Math.Min(width / img.Width, height / img.Height)
            width = Convert.ToInt32(img.Width * ratio)
            height = Convert.ToInt32(img.Height * ratio)
        End If

        ' When the image is larger, a zero or negative requested size reaches here, and the
        ' Bitmap constructor rejects it.
        Dim bm As Bitmap = New Bitmap(width, height)

        Using g As Graphics = Graphics.FromImage(bm)
            g.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
            g.DrawImage(img, 0, 0, width, height)
            g.Dispose()

            ' Only the decoded image is released. The stream stays open and belongs to the
            ' caller, and so does the returned bitmap.
            img.Dispose()
            Return bm
        End Using
    End Function


    ''' <summary>
    ''' Returns a resized bitmap image as a array of bytes.
    ''' </summary>
    ''' <param name="imageBytes">The bytes array reference of a bitmap image.</param>
    ''' <param name="width">The desired width for the image.</param>
    ''' <param name="height">The desired height for the image.</param>
    ''' <returns>The resized image as a byte array.</returns>
    ''' <remarks></remarks>
    Public Shared Function ResizeImageBytes(imageBytes As Byte(), width As Integer, height As Integer) As Byte()
        ' Nothing or an empty array returns Nothing instead of throwing.
        If imageBytes Is Nothing OrElse imageBytes.Length = 0 Then Return Nothing

        ' Image.FromStream needs its stream to stay open while the image is in use, so this
        ' stream must outlive img.
        Dim stream As MemoryStream = New MemoryStream(imageBytes)
        Dim img As Image
        img = Image.FromStream(stream)
        If (img.Width <= width And img.Height <= height) Then
            width = img.Width
            height = img.Height
        Else
            Dim ratio As Double
            ratio = Math.Min(width / img.Width, height / img.Height)
            width = Convert.ToInt32(img.Width * ratio)
            height = Convert.ToInt32(img.Height * ratio)
        End If
        Dim bm As Bitmap
        bm = New Bitmap(width, height)
        Using g As Graphics = Graphics.FromImage(bm)
            g.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
            g.DrawImage(img, 0, 0, width, height)
            img.Dispose()
            Using ms As MemoryStream = New MemoryStream()
                ' The output is always JPEG, whatever the source format, so any transparency
                ' is lost.
                bm.Save(ms, Drawing.Imaging.ImageFormat.Jpeg)
                bm.Dispose()
                ' Save leaves the position at the end. Without rewinding, the Read below would
                ' copy no bytes.
                ms.Position = 0
                ' A VB array bound is the last index, so Length - 1 gives exactly Length
                ' bytes.
                Dim bytes(CInt(ms.Length - 1)) As Byte
                ms.Read(bytes, 0, CInt(ms.Length))
                ms.Dispose()
                ms.Close()
                Return bytes
            End Using
        End Using
    End Function
End Class
