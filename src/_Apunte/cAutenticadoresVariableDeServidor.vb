Imports System.Collections.Specialized
Imports _Comunes

Namespace _Apunte

    ''' <summary>
    ''' Entrada por la pasarela de identificación de DALRETRA (ASPX_DEFISBAN_GARNOVO): el usuario llega, ya
    ''' identificado, en la variable de servidor nombrada en el valor de la clave (p. ej. HTTP_SM_USER).
    ''' </summary>
    Public Class cAutenticador_DALRETRA_BANKSHERE
        Public Property Pag As Page
        Public Property MiCom As cComunArea
        Public ReadOnly Property ValidUser As String = String.Empty

        Public Function Autenticar(ByRef Mensaje As String) As Boolean
            Dim Variable As String = MiCom.Get_ConfigValue2("ASPX_DEFISBAN_GARNOVO").Trim
            If cUtilCadena.IsNotNull(Variable) Then _ValidUser = If(Pag.Request.ServerVariables(Variable), String.Empty).Trim
            If cUtilCadena.IsNull(ValidUser) Then
                Mensaje &= MiCom.GetWord("¬No se ha podido identificar al usuario entrante", Nothing)
                Return False
            End If
            Return True
        End Function
    End Class

    ''' <summary>
    ''' Entrada por la pasarela de VelnoLia (ASPX_DEFBC): el usuario llega, ya identificado, en la variable de
    ''' servidor nombrada en el valor de la clave (p. ej. HTTP_VL_USER); un dominio delante (DOM\usuario) se quita.
    ''' </summary>
    Public Class CAutenticadorVelnoLia
        Private pRequest As HttpRequest
        Public Property MiCom As cComunArea
        Public ReadOnly Property ValidUser As String = String.Empty
        Public ReadOnly Property ErrorParaMostrarAlUsuario As String = String.Empty

        Public Sub New(ByVal Request As HttpRequest)
            pRequest = Request
        End Sub

        Public Function AutenticarVelnoLia(ByVal Com As cComunArea, ByVal ServerVariables As NameValueCollection, ByVal Aplicacion As String, ByVal Dominio As String, ByVal Traza As String) As Boolean
            Dim Variable As String = Com.Get_ConfigValue2("ASPX_DEFBC").Trim
            Dim Valor As String = If(cUtilCadena.IsNull(Variable), Nothing, ServerVariables(Variable))
            If cUtilCadena.IsNull(Valor) Then
                _ErrorParaMostrarAlUsuario = Com.GetWord("¬No se ha podido identificar al usuario entrante", Nothing)
                Com.Log(Traza & ": sin usuario en " & Variable, "LOGINERR", "CAutenticadorVelnoLia", "")
                Return False
            End If
            _ValidUser = Valor.Substring(Valor.LastIndexOf("\"c) + 1).Trim
            Return True
        End Function
    End Class

End Namespace
