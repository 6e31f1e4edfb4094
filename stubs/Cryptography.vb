' Stand-in for the maker's crypto helper (Tssipl.SecurityHelper), which can't be had here.
' Encrypt gives the ASCII bytes of Base64(AES-128-ECB, PKCS7, a fixed key, UTF-8 text); the database
' stand-in stores passwords the same way with TO_BASE64(AES_ENCRYPT(p, key)).
Imports System.Security.Cryptography
Imports System.Text

Namespace Tssipl.SecurityHelper

    Public Class Cryptography
        Private Const Key As String = "HelpDeskStandIn1"

        Public Shared Function Encrypt(text As String) As Byte()
            Using transform = CreateAes().CreateEncryptor()
                Dim plain = Encoding.UTF8.GetBytes(text)
                Return Encoding.ASCII.GetBytes(Convert.ToBase64String(transform.TransformFinalBlock(plain, 0, plain.Length)))
            End Using
        End Function

        Public Shared Function Decrypt(text As String, isBase64 As Boolean) As String
            Using transform = CreateAes().CreateDecryptor()
                Dim cipher = Convert.FromBase64String(text)
                Return Encoding.UTF8.GetString(transform.TransformFinalBlock(cipher, 0, cipher.Length))
            End Using
        End Function

        Private Shared Function CreateAes() As Aes
            Dim aes = System.Security.Cryptography.Aes.Create()
            aes.Mode = CipherMode.ECB
            aes.Padding = PaddingMode.PKCS7
            aes.Key = Encoding.ASCII.GetBytes(Key)
            Return aes
        End Function
    End Class

End Namespace
