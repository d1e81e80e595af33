Imports System.Collections.Specialized
Imports System.Net
Imports _Comunes

Namespace _Apunte

    ''' <summary>
    ''' Entrada por el servicio de autenticación de Calretia (ASPX_DEFLCALRETIA = url del servicio): se le envían
    ''' usuario y contraseña y responde "OK" o "ERROR|código|mensaje".
    ''' </summary>
    Public Class cAutenticador_Calretia
        Public Property MiCom As cComunArea
        Public ReadOnly Property ErrorParaMostrarAlUsuario As String = String.Empty
        Public ReadOnly Property ErrorParaTraza As String = String.Empty

        Public Function Autenticar_(ByVal Usuario As String, ByVal Password As String, ByVal Com As cComunArea, ByVal ServerVariables As NameValueCollection, ByVal Aplicacion As String, ByVal Dominio As String, ByVal Traza As String) As Boolean
            Try
                Dim Respuesta() As String = cUtilServicioAcceso.Enviar(Com.Get_ConfigValue2("ASPX_DEFLCALRETIA"), "usuario", Usuario, "password", Password, "aplicacion", Aplicacion)
                If Respuesta(0) = "OK" Then Return True
                _ErrorParaMostrarAlUsuario = "¬Usuario o contraseña incorrectos"
                _ErrorParaTraza = Traza & ": " & String.Join(" ", Respuesta)
            Catch ex As Exception
                _ErrorParaMostrarAlUsuario = "¬No se ha podido conectar con el servidor de validación"
                _ErrorParaTraza = Traza & ": " & ex.Message
            End Try
            Return False
        End Function
    End Class

    ''' <summary>
    ''' Entrada por un autenticador propio del cliente (ASPX_DEFCUSTOM = "Espacio.Clase | parámetro"): se crea la
    ''' clase por reflexión con el parámetro y se llama a su Autenticar(usuario, password, ByRef código, ByRef traza).
    ''' </summary>
    Public Class cAutenticadorReflection
        Private pRequest As HttpRequest
        Public Property MiCom As cComunArea
        Public ReadOnly Property CodigoError As String = String.Empty
        Public ReadOnly Property Traza As String = String.Empty

        Public Sub New(ByVal Request As HttpRequest)
            pRequest = Request
        End Sub

        Public Function Autenticar_(ByVal Usuario As String, ByVal Password As String, ByVal Com As cComunArea, ByVal ServerVariables As NameValueCollection, ByVal Aplicacion As String, ByVal Dominio As String, ByVal Traza As String) As Boolean
            Try
                Dim Valores() As String = Com.Get_ConfigValue2("ASPX_DEFCUSTOM").Split("|"c)
                Dim Tipo As Type = AppDomain.CurrentDomain.GetAssemblies().Select(Function(A) A.GetType(Valores(0).Trim)).FirstOrDefault(Function(T) T IsNot Nothing)
                If Tipo Is Nothing Then
                    _CodigoError = "TIPO"
                    _Traza = Traza & ": no se encuentra el autenticador " & Valores(0)
                    Return False
                End If
                Dim Autenticador As Object = Activator.CreateInstance(Tipo, String.Join("|", Valores.Skip(1)).Trim)
                Return CBool(Autenticador.Autenticar(Usuario, Password, _CodigoError, _Traza))
            Catch ex As Exception
                _CodigoError = "EXCEPCION"
                _Traza = Traza & ": " & ex.Message
                Return False
            End Try
        End Function
    End Class

    ''' <summary>
    ''' Validación de usuarios externos de REE: el servicio de la opción REE_URL_ISUSERGROUP_EX comprueba usuario y
    ''' contraseña y que pertenece al grupo de externos; responde "OK" o "ERROR|código|mensaje".
    ''' </summary>
    Public Class cREELoginExt
        Private pCom As cComunArea

        Public Sub New(ByVal Com As cComunArea)
            pCom = Com
        End Sub

        Public Function Validar(ByVal Usuario As String, ByVal Password As String, ByRef Mensaje As String) As Boolean
            Try
                Dim Respuesta() As String = cUtilServicioAcceso.Enviar(pCom.GetOpcionValue("REE_URL_ISUSERGROUP_EX"), "usuario", Usuario, "password", Password)
                If Respuesta(0) = "OK" Then Return True
                Mensaje &= pCom.GetWord("¬Usuario o contraseña incorrectos", Nothing)
            Catch ex As Exception
                Mensaje &= pCom.GetWord("¬No se ha podido conectar con el servidor de validación", Nothing) & " " & ex.Message
            End Try
            Return False
        End Function
    End Class

    ''' <summary>Envío de un formulario a un servicio de acceso; la respuesta es texto separado por "|".</summary>
    Public Module cUtilServicioAcceso
        Public Function Enviar(ByVal Url As String, ByVal ParamArray NombresYValores() As String) As String()
            Dim Datos As New NameValueCollection
            For i As Integer = 0 To NombresYValores.Length - 2 Step 2
                Datos.Add(NombresYValores(i), If(NombresYValores(i + 1), ""))
            Next
            Using C As New WebClient
                Return Text.Encoding.UTF8.GetString(C.UploadValues(Url.Trim, Datos)).Trim.Split("|"c)
            End Using
        End Function
    End Module

End Namespace
