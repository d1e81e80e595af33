Imports System.Security.Cryptography
Imports System.Text

Namespace _Comunes

    Partial Public Class cUtilCrypto

        ''' <summary>
        ''' AES (CBC) con la clave derivada de la frase y la sal (PBKDF2, Iteraciones; hasta 256 bits
        ''' de KeySize) y el vector IV (16 caracteres); el resultado en Base64.
        ''' </summary>
        Public Shared Function Encrypt(ByVal Texto As String, ByVal Passphrase As String, ByVal Salt As String, ByVal Iteraciones As Integer, ByVal IV As String,
                                       ByVal KeySize As _UtilCr.cUtilCr.KeysizeValue, ByVal Algoritmo As String) As String
            Using A = Aes_(Passphrase, Salt, Iteraciones, IV, KeySize), E = A.CreateEncryptor()
                Dim Bytes = Encoding.UTF8.GetBytes(If(Texto, ""))
                Return Convert.ToBase64String(E.TransformFinalBlock(Bytes, 0, Bytes.Length))
            End Using
        End Function

        ''' <summary>Lo contrario de Encrypt; vacío si el texto no se puede descifrar con esos parámetros.</summary>
        Public Shared Function Decrypt(ByVal Texto As String, ByVal Passphrase As String, ByVal Salt As String, ByVal Iteraciones As Integer, ByVal IV As String,
                                       ByVal KeySize As _UtilCr.cUtilCr.KeysizeValue, ByVal Algoritmo As String) As String
            Try
                Using A = Aes_(Passphrase, Salt, Iteraciones, IV, KeySize), D = A.CreateDecryptor()
                    Dim Bytes = Convert.FromBase64String(Texto)
                    Return Encoding.UTF8.GetString(D.TransformFinalBlock(Bytes, 0, Bytes.Length))
                End Using
            Catch ex As Exception When TypeOf ex Is CryptographicException OrElse TypeOf ex Is FormatException
                Return String.Empty
            End Try
        End Function

        Private Shared Function Aes_(ByVal Passphrase As String, ByVal Salt As String, ByVal Iteraciones As Integer, ByVal IV As String, ByVal KeySize As _UtilCr.cUtilCr.KeysizeValue) As Aes
            Dim A = Aes.Create()
            Using K As New Rfc2898DeriveBytes(Passphrase, Encoding.UTF8.GetBytes(Salt), Iteraciones)
                A.Key = K.GetBytes(Math.Min(CInt(KeySize), 256) \ 8)
            End Using
            A.IV = Encoding.UTF8.GetBytes(IV)
            Return A
        End Function

    End Class

End Namespace
