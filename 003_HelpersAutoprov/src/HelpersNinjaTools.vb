' Keeps one NinjaComTools instance in ASP.NET application state and passes string encryption,
' byte-buffer encryption and key-buffer generation to it. Every public method first calls
' GetNinjaToolsFromSession, which returns the cached instance or creates one and tries to cache it
' for later requests. The buffer methods create the output array themselves and let the component
' fill it.
Option Explicit On
Imports System.Runtime.InteropServices
Imports NinjaTools

Public Class HelpersNinjaTools


    Private Shared Function GetNinjaToolsFromSession() As NinjaTools.NinjaComTools
        Dim ntool As NinjaTools.NinjaComTools = Nothing

        ' If there is no current HTTP context, or the stored value is not a NinjaComTools, this
        ' throws. The empty handler then leaves ntool as Nothing, so a new instance is created
        ' below.
        Try
            ntool = CType(System.Web.HttpContext.Current.Application("Application_NinjaToolsHelper"), NinjaTools.NinjaComTools)
        Catch ex As Exception
        End Try

        If ntool Is Nothing Then
            Dim CLSID_NinjaComTools As New Guid("019C2D47-7B0B-4BBD-8EFB-A2A2B021215B")
            ' The managed NinjaComTools carries this CLSID and is created directly; any other
            ' creation by CLSID requires the component to be registered. A failure here is not
            ' caught.
            ntool = CType(System.Activator.CreateInstance(If(GetType(NinjaTools.NinjaComTools).GUID = CLSID_NinjaComTools, GetType(NinjaTools.NinjaComTools), Marshal.GetTypeFromCLSID(CLSID_NinjaComTools))), NinjaTools.NinjaComTools)

            ' Caching is best effort. If storing fails, the new instance is still returned but not
            ' kept, so the next call creates another.
            Try
                System.Web.HttpContext.Current.Application("Application_NinjaToolsHelper") = ntool
            Catch ex As Exception
            End Try
        End If

        Return ntool
    End Function

    Public Shared Function EncryptString(ByVal PlainStr As String, ByVal SaltKey As String) As String
        Dim ntool As NinjaTools.NinjaComTools = GetNinjaToolsFromSession()
        Return ntool.EncryptString(PlainStr, SaltKey)
    End Function

    Public Shared Function DecryptString(ByVal EncryptedStr As String, ByVal SaltKey As String) As String
        Dim ntool As NinjaTools.NinjaComTools = GetNinjaToolsFromSession()
        Return ntool.DecryptString(EncryptedStr, SaltKey)
    End Function

    Public Shared Function EncryptBuffer(ByVal inBuff() As Byte, ByVal salt As String, ByVal cryptType As NinjaTools.BufferCryptType) As Byte()
        Dim ntool As NinjaTools.NinjaComTools = GetNinjaToolsFromSession()
        ' The result always has the input's length: 16 bytes in gives a 16-byte array, and an
        ' empty input gives an empty array. A Nothing input throws here, before the component is
        ' called.
        Dim outBuff(inBuff.Length - 1) As Byte

        ntool.EncryptBuffer(inBuff, outBuff, salt, cryptType)

        Return outBuff
    End Function

    Public Shared Function DecryptBuffer(ByVal inBuff() As Byte, ByVal salt As String, ByVal cryptType As NinjaTools.BufferCryptType) As Byte()
        Dim ntool As NinjaTools.NinjaComTools = GetNinjaToolsFromSession()
        Dim outBuff(inBuff.Length - 1) As Byte

        ntool.DecryptBuffer(inBuff, outBuff, salt, cryptType)

        Return outBuff
    End Function

    ''' <summary>
    ''' Getting the component sits outside the Try, so a creation failure still throws. Failures
    ''' inside the Try put the message into err and return Nothing instead, so callers must test for
    ''' Nothing. On success err is not touched.
    ''' </summary>
    Public Shared Function GenerateKeyBuffer(ByRef err As String, ByRef paramsWritten As Integer, ByVal TemplateFileName As String, ByVal AllParams As String, Optional ByVal salt As String = "") As Byte()
        Dim ntool As NinjaTools.NinjaComTools = GetNinjaToolsFromSession()
        Try
            Dim SPCAsB64 As String = ntool.CreateBufferBase64(TemplateFileName, AllParams, paramsWritten, salt)
            ' Badly formed Base64 text from the component raises a FormatException, which the
            ' handler below reports through err.
            Return System.Convert.FromBase64String(SPCAsB64)
        Catch ex As Exception
            err = ex.Message
            Return Nothing
        End Try
    End Function

End Class
