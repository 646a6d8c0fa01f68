Imports System.Configuration
Imports System.IO
Imports System.Text
Imports System.Web

''' <summary>
''' services.aspx: the services of this server that Services names.
''' - sync_lic: the peer's end of the licence sync. dbSync.PhoneLicensing.SendSyncRequest posts here; the
'''   request goes to ReceiveSyncRequest and its answer back through StreamSyncResponse. Served only when the
'''   site's licence has licensing on; refused (403) otherwise.
''' - polls_reload, profiles_reload: reload the poll data or the profiles the site keeps in its application state.
''' - brand=&lt;coded scheme&gt;.exe: the scheme's last built setup as a download.
''' Anything else, and an unknown scheme or one with no build, gets 404.
''' </summary>
Public Class ServicesHandler
    Implements IHttpHandler

    Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
        Get
            Return True
        End Get
    End Property

    Public Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
        Select Case context.Request.Url.Query
            Case "?sync_lic"
                Dim license As XLicense.Lic = Application.GetApplicationGlobalVariable("Application_License")
                If Not license.Licensing.Enabled Then
                    context.Response.StatusCode = 403
                    Return
                End If
                dbSync.PhoneLicensing.StreamSyncResponse(dbSync.PhoneLicensing.ReceiveSyncRequest(context.Request.InputStream, context.Request.ContentLength))
            Case "?polls_reload"
                Application.SetApplicationGlobalVariable("Application_PollData", True)
            Case "?profiles_reload"
                Application.SetApplicationGlobalVariable("Application_Profiles", True)
            Case Else
                Dim setup As FileInfo = BrandSetup(context.Request.QueryString("brand"))
                If setup Is Nothing Then
                    context.Response.StatusCode = 404
                    Return
                End If
                HelpersBrileVia.HTTP.ResponseBYTE(File.ReadAllBytes(setup.FullName), setup.Name, HTTP.ResponseType.attachment)
        End Select
    End Sub

    ''' <summary>
    ''' The last build (in the software folder, appSetting sys_softwareFolderPath) of the scheme that the brand
    ''' service's value names: its GUID in URL-safe Base64 with a file extension, as the setup builder codes it.
    ''' Nothing for no value, one that does not decode, an unknown scheme or a scheme with no build.
    ''' </summary>
    Private Shared Function BrandSetup(coded As String) As FileInfo
        If coded = "" Then Return Nothing
        Dim base64 As String = Path.GetFileNameWithoutExtension(coded).Replace("-"c, "+"c).Replace("_"c, "/"c)
        Dim schemeGUID As String
        Try
            schemeGUID = Encoding.UTF8.GetString(Convert.FromBase64String(base64.PadRight(((base64.Length + 3) \ 4) * 4, "="c)))
        Catch ex As FormatException
            Return Nothing
        End Try
        Dim scheme As AutoprovLibs.v2.Structures.DB.Scheme = AutoprovLibs.v2.Queries.Scheme.GetScheme(schemeGUID)
        If scheme.GUID = "" Then Return Nothing
        Return Software.LastBuild(ConfigurationManager.AppSettings("sys_softwareFolderPath"), scheme.GUID)
    End Function

End Class
