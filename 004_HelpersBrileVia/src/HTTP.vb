Imports System.IO
Imports System.Net

''' <summary>Posts to other servers and writes byte answers to the current response.</summary>
Public Class HTTP

    Public Enum ResponseType
        attachment
        application_ZIP
        application_GPOZIP
    End Enum

    ''' <summary>
    ''' POSTs the bytes to url and puts the answer's bytes in response. Returns "" on success,
    ''' else the error text; status is "" on success, else the error text.
    ''' </summary>
    Public Shared Function RequestPostFromURL(url As String, data As Byte(), timeoutSeconds As Integer, ByRef response As Byte(), ByRef status As String) As String
        Try
            Dim request As HttpWebRequest = CType(WebRequest.Create(url), HttpWebRequest)
            request.Method = "POST"
            request.ContentType = "application/octet-stream"
            request.Timeout = timeoutSeconds * 1000
            request.ContentLength = data.Length
            Using stream As Stream = request.GetRequestStream
                stream.Write(data, 0, data.Length)
            End Using
            Using answer As HttpWebResponse = CType(request.GetResponse, HttpWebResponse)
                status = ""
                Using ms As New MemoryStream
                    answer.GetResponseStream.CopyTo(ms)
                    response = ms.ToArray
                End Using
            End Using
            Return ""
        Catch ex As Exception
            status = ex.Message
            Return ex.Message
        End Try
    End Function

    Public Shared Sub ResponseBYTE(data As Byte())
        ResponseBYTE(data, "", ResponseType.attachment, Nothing)
    End Sub

    ''' <summary>Writes the bytes as the whole response (ending it, so a page renders nothing after them); with a file name, as a download of that name.</summary>
    Public Shared Sub ResponseBYTE(data As Byte(), fileName As String, type As ResponseType, Optional contentType As String = Nothing)
        Dim response As HttpResponse = HttpContext.Current.Response
        response.Clear()
        response.ContentType = If(contentType, If(type = ResponseType.attachment, "application/octet-stream", "application/zip"))
        If fileName <> "" Then
            If type <> ResponseType.attachment AndAlso Not fileName.EndsWith(".zip", StringComparison.OrdinalIgnoreCase) Then fileName &= ".zip"
            response.AddHeader("Content-Disposition", "attachment; filename=""" & Path.GetFileName(fileName) & """")
        End If
        ' Sent before the flush, so the answer has a length (a peer's dbSync reads exactly that many bytes).
        response.AddHeader("Content-Length", data.Length.ToString)
        response.BinaryWrite(data)
        response.End()
    End Sub

    ''' <summary>The first IPv4 address of this machine (the loopback address when it has no other).</summary>
    Public Shared Function GetLocalHostAddress() As String
        For Each address As IPAddress In Dns.GetHostAddresses(Dns.GetHostName)
            If address.AddressFamily = Sockets.AddressFamily.InterNetwork AndAlso Not IPAddress.IsLoopback(address) Then Return address.ToString
        Next
        Return "127.0.0.1"
    End Function

End Class
