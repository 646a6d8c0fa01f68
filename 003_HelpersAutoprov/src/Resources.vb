Imports System.Resources
Imports System.IO
Imports NinjaTools
Imports System.Web
Imports System.Drawing
Imports System.Reflection

Public Class Resources
    ''' <summary>
    '''     Gets an embedded gif resource as image and writes binary ouput to response as jpeg
    ''' </summary>
    Public Shared Sub WriteGifImageToResponse(ByVal context As HttpContext, ByVal resourcePath As String)
        Dim resp As HttpResponse = context.Response
        Dim m_assembly As Assembly = System.Reflection.Assembly.GetExecutingAssembly
        Using m_stream As Stream = m_assembly.GetManifestResourceStream(resourcePath), m_image As System.Drawing.Image = Image.FromStream(m_stream)
            m_image.Save(context.Response.OutputStream, System.Drawing.Imaging.ImageFormat.Jpeg)
        End Using
    End Sub

    ''' <summary>
    '''     Gets a whole file from the resources app
    ''' </summary>
    Public Shared Function GetFile(resourceName As String, encrypted As Boolean, ByVal cryptType As NinjaTools.BufferCryptType) As Byte()
        Dim rm As ResourceManager = New ResourceManager("Resources.res_files", System.Reflection.Assembly.Load("App_GlobalResources"))
        Dim Buffer As Byte() = Nothing
        Try
            Buffer = CType(rm.GetObject(resourceName), Byte())
        Catch ex As Exception

        End Try

        If Buffer IsNot Nothing Then Buffer = HelpersNinjaTools.DecryptBuffer(Buffer, "", cryptType)

        Return Buffer
    End Function

End Class
