Imports System.Security.Cryptography
Imports System.Text

Public Class Crypt

    ''' <summary>The buffer cipher the NinjaTools component uses, so both ends of an exchange agree.</summary>
    Public Class NinjaToolsXWCG

        ''' <summary>
        ''' Encrypting and decrypting make the same Transform call with the same arguments, so both
        ''' ends only need to share the key text.
        ''' </summary>
        Public Shared Function EncryptBuffer(data As Byte(), key As String) As Byte()
            Return NinjaTools.NinjaComTools.Transform(data, key)
        End Function

        Public Shared Function DecryptBuffer(data As Byte(), key As String) As Byte()
            Return NinjaTools.NinjaComTools.Transform(data, key)
        End Function

    End Class

    ''' <summary>Triple DES (CBC, PKCS7) with key and IV taken from the SHA-256 of the key text.</summary>
    Public Class TripleDES

        Private Shared Function Create(key As String) As System.Security.Cryptography.TripleDES
            ' SHA-256 of the UTF-8 key text gives 32 bytes; a null key is hashed as empty text,
            ' and the same key text always yields the same key and IV.
            Dim hash As Byte() = SHA256.Create.ComputeHash(Encoding.UTF8.GetBytes(If(key, "")))
            Dim des As System.Security.Cryptography.TripleDES = System.Security.Cryptography.TripleDES.Create()
            ' Bytes 0-23 become the 24-byte Triple DES key and bytes 24-31 the 8-byte IV, so the
            ' whole hash is used without overlap.
            des.Key = hash.Take(24).ToArray
            des.IV = hash.Skip(24).Take(8).ToArray
            Return des
        End Function

        Public Shared Function EncryptBuffer(data As Byte(), key As String) As Byte()
            Using des = Create(key)
                ' The whole buffer goes through one TransformFinalBlock call, which adds the
                ' padding; the algorithm object is disposed when the Using block ends.
                Return des.CreateEncryptor.TransformFinalBlock(data, 0, data.Length)
            End Using
        End Function

        Public Shared Function DecryptBuffer(data As Byte(), key As String) As Byte()
            Using des = Create(key)
                ' Input must be EncryptBuffer output made with the same key text to decrypt back
                ' to the original bytes.
                Return des.CreateDecryptor.TransformFinalBlock(data, 0, data.Length)
            End Using
        End Function

    End Class

    Public Class MD5

        Public Enum MD5Format
            Hex = 0
        End Enum

        Public Shared Function MD5Hash(value As String, Optional format As MD5Format = MD5Format.Hex) As String
            Dim hash As Byte() = System.Security.Cryptography.MD5.Create.ComputeHash(Encoding.UTF8.GetBytes(If(value, "")))
            ' BitConverter gives pairs like "0A-FF"; dropping the dashes and lowering the case
            ' yields 32 lowercase hex characters for the 16-byte hash.
            Return BitConverter.ToString(hash).Replace("-", "").ToLower
        End Function

    End Class

End Class
