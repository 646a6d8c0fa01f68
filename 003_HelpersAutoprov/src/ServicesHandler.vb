Imports System.Web

''' <summary>
''' services.aspx: the peer's end of the licence sync. dbSync.PhoneLicensing.SendSyncRequest posts
''' to services.aspx?sync_lic; that request goes to ReceiveSyncRequest and its answer back through
''' StreamSyncResponse. Nothing else is served here.
''' </summary>
Public Class ServicesHandler
    Implements IHttpHandler

    Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
        Get
            Return True
        End Get
    End Property

    Public Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
        If context.Request.Url.Query <> "?sync_lic" Then
            context.Response.StatusCode = 404
            Return
        End If
        dbSync.PhoneLicensing.StreamSyncResponse(dbSync.PhoneLicensing.ReceiveSyncRequest(context.Request.InputStream, context.Request.ContentLength))
    End Sub

End Class
