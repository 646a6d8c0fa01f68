Imports System.Net
Imports System.Threading.Tasks
Imports HelpersBrileVia

Public Class HttpTests

    <Fact>
    Public Sub RequestPostFromURL_PostsTheBytes_AndReturnsTheAnswer()
        Dim port As Integer = New Random().Next(20000, 30000)
        Using listener As New HttpListener
            listener.Prefixes.Add(String.Format("http://127.0.0.1:{0}/", port))
            listener.Start()
            ' The peer answers a single request with the posted bytes reversed, so {3,2,1} shows
            ' both that the body arrived and that the answer came back.
            Dim peer As Task = Task.Run(Sub()
                                            Dim context As HttpListenerContext = listener.GetContext()
                                            Dim body As New IO.MemoryStream
                                            context.Request.InputStream.CopyTo(body)
                                            Dim answer As Byte() = body.ToArray.Reverse.ToArray
                                            context.Response.OutputStream.Write(answer, 0, answer.Length)
                                            context.Response.Close()
                                        End Sub)
            Dim response As Byte() = Nothing
            Dim status As String = ""

            ' A successful call leaves both the returned error and the status empty.
            Dim err As String = HTTP.RequestPostFromURL(String.Format("http://127.0.0.1:{0}/services.aspx", port), {1, 2, 3}, 10, response, status)

            ' The test waits up to 10 seconds for the peer to finish before asserting.
            peer.Wait(10000)
            Assert.Equal("", err)
            Assert.Equal("", status)
            Assert.Equal(New Byte() {3, 2, 1}, response)
        End Using
    End Sub

End Class
