' Stand-in for the licence server (see Service.vb): starts it on 127.0.0.1 and runs until killed.
' Port: the first argument, else LICENSE_SERVER_PORT, else 8091.
Imports System.Threading

Module Program

    Sub Main(args As String())
        Dim port As Integer = 8091
        If args.Length > 0 Then
            port = CInt(args(0))
        ElseIf Environment.GetEnvironmentVariable("LICENSE_SERVER_PORT") > "" Then
            port = CInt(Environment.GetEnvironmentVariable("LICENSE_SERVER_PORT"))
        End If

        Dim server As New Service(port, Console.Out)
        server.Start()
        Console.WriteLine("Licence-server stand-in (always refuses) on http://127.0.0.1:{0}/services.aspx?phone_licensing_x", port)
        Thread.Sleep(Timeout.Infinite)
    End Sub

End Module
