' Stand-in for Westwind.Utilities.Encryption (the package Westwind.Utilities is not served here):
' only the DecryptString that Core calls. It decrypts what this project encrypts: base64 of a
' 16-byte IV followed by the AES-256-CBC (PKCS7) cipher text, under the 32-byte key given (see the
' README for the openssl command that makes such values).
Imports System.Security.Cryptography

Namespace Westwind.Utilities

    Public NotInheritable Class Encryption

        Public Shared Function DecryptString(encryptedString As String, key As Byte(), useBinHex As Boolean) As String
            Dim data As Byte() = Convert.FromBase64String(encryptedString)
            Using aes As Aes = Aes.Create()
                aes.Key = key
                aes.IV = data.Take(16).ToArray()
                Using decryptor As ICryptoTransform = aes.CreateDecryptor()
                    Return Text.Encoding.UTF8.GetString(decryptor.TransformFinalBlock(data, 16, data.Length - 16))
                End Using
            End Using
        End Function
    End Class

End Namespace
