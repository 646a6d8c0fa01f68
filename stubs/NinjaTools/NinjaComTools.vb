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

    ''' <summary>
    ''' Key buffer (APR file) from a template file and params ("name=value" entries separated by "|"
    ''' or line breaks): the template's bytes followed by the params, one per CR LF line, the params
    ''' part encrypted with the salt. A missing template throws, as the COM object does.
    ''' </summary>
    Public Function CreateBufferBase64(templateFileName As String, allParams As String, ByRef paramsWritten As Integer, salt As String) As String
        Dim template As Byte() = IO.File.ReadAllBytes(templateFileName)
        Dim lines As New List(Of String)
        For Each entry As String In If(allParams, "").Split(New String() {"|", vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries)
            If entry.IndexOf("=") > 0 Then lines.Add(entry)
        Next
        paramsWritten = lines.Count
        Dim paramsPart As Byte() = Transform(Encoding.UTF8.GetBytes(String.Join(vbCrLf, lines)), salt)
        Dim buffer(template.Length + paramsPart.Length - 1) As Byte
        template.CopyTo(buffer, 0)
        paramsPart.CopyTo(buffer, template.Length)
        Return Convert.ToBase64String(buffer)
    End Function

End Class
