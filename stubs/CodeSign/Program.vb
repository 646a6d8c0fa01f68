' Stand-in for the code-signing tool the setup builder runs on a built setup when the licence has signing on
' (HelpersAutoprov.Software). It holds no certificate and makes no Authenticode signature:
'   CodeSign.exe sign <file>
'       appends a signature block to the file: a line naming this stand-in and the SHA-256 of the file's
'       bytes before it. Exit code 0 on success, else 1 with the error on stderr.
Imports System.Security.Cryptography

Module Program

    Function Main(args As String()) As Integer
        Try
            If args.Length <> 2 OrElse args(0) <> "sign" Then
                Console.Error.WriteLine("usage: CodeSign sign <file>")
                Return 1
            End If
            Dim hash As Byte()
            Using sha As SHA256 = SHA256.Create(), f As FileStream = File.OpenRead(args(1))
                hash = sha.ComputeHash(f)
            End Using
            File.AppendAllText(args(1), String.Format("{0}CodeSign stand-in; SHA-256 {1}{0}", vbCrLf, BitConverter.ToString(hash).Replace("-", "")))
            Return 0
        Catch ex As Exception
            Console.Error.WriteLine(ex.Message)
            Return 1
        End Try
    End Function

End Module
