' Stand-in for the licence server that 002's Licenser.CustomerLicenseCodes calls at
' <server>/services.aspx?phone_licensing_x. It is not that server and holds no licences: it reads each
' request as the client sends it (same serializer and salt key) and ALWAYS refuses. Reads find nothing
' (an empty list, or an empty body where one code is asked for); creating, updating and unregistering
' are answered 403 Forbidden. It makes no key. It listens on 127.0.0.1 only.
Imports System.IO
Imports System.Net
Imports System.Threading

Public Class Service

    Private ReadOnly listener As New HttpListener
    Private ReadOnly log As TextWriter

    Public Sub New(port As Integer, log As TextWriter)
        listener.Prefixes.Add("http://127.0.0.1:" & port & "/")
        Me.log = log
    End Sub

    Public Sub Start()
        listener.Start()
        Dim worker As New Thread(AddressOf Listen)
        worker.IsBackground = True
        worker.Start()
    End Sub

    Public Sub [Stop]()
        listener.Close()
    End Sub

    Private Sub Listen()
        While listener.IsListening
            Dim context As HttpListenerContext
            Try
                context = listener.GetContext
            Catch ex As Exception
                Exit While
            End Try
            Try
                Answer(context)
            Catch ex As Exception
                log.WriteLine("error: " & ex.Message)
            End Try
        End While
    End Sub

    Private Sub Answer(context As HttpListenerContext)
        Dim response As HttpListenerResponse = context.Response
        Dim url As Uri = context.Request.Url
        If context.Request.HttpMethod <> "POST" OrElse Not url.AbsolutePath.EndsWith("/services.aspx", StringComparison.OrdinalIgnoreCase) OrElse url.Query <> "?phone_licensing_x" Then
            response.StatusCode = 404
            response.Close()
            Return
        End If

        Dim body As Byte()
        Using ms As New MemoryStream
            context.Request.InputStream.CopyTo(ms)
            body = ms.ToArray
        End Using
        Dim req As Structures.Licensing.Request = HelpersBrileVia.Data.DeserializeObject(Of Structures.Licensing.Request)(body, True, Consts.Security.RequestSaltKey)
        If req Is Nothing Then
            log.WriteLine("unreadable request: 400")
            response.StatusCode = 400
            response.Close()
            Return
        End If

        Dim answerBytes As Byte() = New Byte() {}
        Dim told As String
        Select Case req.RequestType
            Case Structures.Licensing.RequestType.GetCustomerLicenseCodes_ALL, Structures.Licensing.RequestType.GetCustomerLicenseCodes
                answerBytes = HelpersBrileVia.Data.SerializeList(Of Structures.LicenseCode)(New List(Of Structures.LicenseCode), True, Consts.Security.RequestSaltKey)
                told = "no licence codes (empty list)"
            Case Structures.Licensing.RequestType.GetCustomerLicenseCodesPhoneIDs
                answerBytes = HelpersBrileVia.Data.SerializeList(Of Structures.LicenseCodesPhoneID)(New List(Of Structures.LicenseCodesPhoneID), True, Consts.Security.RequestSaltKey)
                told = "no phones (empty list)"
            Case Structures.Licensing.RequestType.GetCustomerLicenseCode
                told = "no licence code (empty body)"
            Case Else
                response.StatusCode = 403
                told = "refused (403)"
        End Select
        log.WriteLine("{0:s} {1} customer {2}: {3}", Now, req.RequestType, req.CustomerGUID, told)

        response.ContentType = "application/octet-stream"
        response.ContentLength64 = answerBytes.Length
        response.OutputStream.Write(answerBytes, 0, answerBytes.Length)
        response.Close()
    End Sub

End Class
