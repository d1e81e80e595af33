Imports _Comunes

Namespace _Apunte

    ''' <summary>Token de entrada que se entrega al sistema que ha identificado al usuario (DefWSControl).</summary>
    Public Class cTokenWebSeal
        Private pCom As cComunArea
        Private pServerVariables As String
        Public ReadOnly Property ClaveToken As String = String.Empty

        Public Sub New(ByVal Com As cComunArea, ByVal ServerVariables As String)
            pCom = Com
            pServerVariables = ServerVariables
        End Sub

        ''' <summary>
        ''' Inserts a tokens row with a new 32-hex-digit key, the current contract, tipo "normal"
        ''' and an expiry eight hours from now. These are the table and fields that cToken.Load
        ''' reads.
        ''' </summary>
        Public Function GenerarToken() As Boolean
            Try
                Dim Clave = Guid.NewGuid.ToString("N")
                pCom.BaseDatos.Ejecutar("INSERT INTO tokens (clave, contrato, tipo, caduca, servervariables) VALUES (@clave, @contrato, @tipo, @caduca, @sv)",
                                        "@clave", Clave, "@contrato", pCom.MiContratoId, "@tipo", "normal", "@caduca", Now.AddHours(8), "@sv", pServerVariables)
                ' ClaveToken is set only after the insert succeeds. On failure the exception is
                ' logged, False is returned and ClaveToken stays empty.
                _ClaveToken = Clave
                Return True
            Catch ex As Exception
                pCom.Log(ex)
                Return False
            End Try
        End Function
    End Class

End Namespace
