' Stand-in for the NinjaTools COM component (NinjaComTools). It is not the original cipher: it is a
' length-keeping stream cipher (SHA-256 of salt and block counter, XORed over the data), so
' encrypting and decrypting with the same salt round-trip, and every user of this stand-in agrees.
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography
Imports System.Text

Public Enum BufferCryptType
    XWCG = 0
End Enum

<ComVisible(True), Guid("019C2D47-7B0B-4BBD-8EFB-A2A2B021215B"), ProgId("NinjaTools.NinjaComTools")>
Public Class NinjaComTools

    Public Shared Function Transform(data As Byte(), salt As String) As Byte()
        Dim result(data.Length - 1) As Byte
        Dim saltBytes As Byte() = Encoding.UTF8.GetBytes(If(salt, ""))
        Using sha As SHA256 = SHA256.Create()
            Dim block As Byte() = Nothing
            For i As Integer = 0 To data.Length - 1
                If i Mod 32 = 0 Then
                    Dim counter As Byte() = BitConverter.GetBytes(i \ 32)
                    Dim input(saltBytes.Length + counter.Length - 1) As Byte
                    saltBytes.CopyTo(input, 0)
                    counter.CopyTo(input, saltBytes.Length)
                    block = sha.ComputeHash(input)
                End If
                result(i) = data(i) Xor block(i Mod 32)
            Next
        End Using
        Return result
    End Function

    Public Function EncryptString(plain As String, salt As String) As String
        Return Convert.ToBase64String(Transform(Encoding.UTF8.GetBytes(If(plain, "")), salt))
    End Function

    Public Function DecryptString(encrypted As String, salt As String) As String
        Return Encoding.UTF8.GetString(Transform(Convert.FromBase64String(If(encrypted, "")), salt))
    End Function

    Public Sub EncryptBuffer(inBuff As Byte(), ByRef outBuff As Byte(), salt As String, cryptType As BufferCryptType)
        Transform(inBuff, salt).CopyTo(outBuff, 0)
    End Sub

    Public Sub DecryptBuffer(inBuff As Byte(), ByRef outBuff As Byte(), salt As String, cryptType As BufferCryptType)
        Transform(inBuff, salt).CopyTo(outBuff, 0)
    End Sub

End Class
