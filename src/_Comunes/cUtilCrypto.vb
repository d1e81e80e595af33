Imports System.Security.Cryptography
Imports System.Text

Namespace _Comunes

    Partial Public Class cUtilCrypto

        ''' <summary>Cifrado AES del texto con la clave y la sal dadas, en Base64; FastDecrypt lo deshace.</summary>
        Public Shared Function FastEncrypt(ByVal Texto As String, ByVal Clave As String, ByVal Sal As String) As String
            ' Nothing is encrypted as an empty text, so the result is never Nothing.
            Using A = ClaveRapida(Clave, Sal), T = A.CreateEncryptor()
                Dim B = Encoding.UTF8.GetBytes(If(Texto, ""))
                Return Convert.ToBase64String(T.TransformFinalBlock(B, 0, B.Length))
            End Using
        End Function

        Public Shared Function FastDecrypt(ByVal Texto As String, ByVal Clave As String, ByVal Sal As String) As String
            Using A = ClaveRapida(Clave, Sal), T = A.CreateDecryptor()
                ' No exception is caught here; text that is not Base64 throws FormatException to
                ' the caller.
                Dim B = Convert.FromBase64String(Texto)
                Return Encoding.UTF8.GetString(T.TransformFinalBlock(B, 0, B.Length))
            End Using
        End Function

        Private Shared Function ClaveRapida(ByVal Clave As String, ByVal Sal As String) As Aes
            Dim A = Aes.Create()
            Using H = SHA256.Create()
                ' SHA-256 of Clave|Sal gives 32 bytes, which makes an AES-256 key. The same Clave
                ' and Sal always rebuild the same key.
                Dim K = H.ComputeHash(Encoding.UTF8.GetBytes(Clave & "|" & Sal))
                A.Key = K
                ' The IV is the first 16 bytes of that hash. The output stores no IV, and
                ' FastDecrypt rebuilds it from Clave and Sal.
                A.IV = K.Take(16).ToArray()
            End Using
            Return A
        End Function

    End Class

End Namespace
