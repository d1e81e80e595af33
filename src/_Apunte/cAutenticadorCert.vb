Imports System.Text.RegularExpressions
Imports _Comunes

Namespace _Apunte

    ''' <summary>
    ''' Entrada por certificado de cliente (ASPX_DEFCERT): el DNI es el SERIALNUMBER del sujeto del certificado que
    ''' el servidor web ya ha verificado. El sujeto viene del certificado de la petición o, tras un proxy, de la
    ''' variable de servidor nombrada en el valor de la clave (p. ej. HTTP_X_SSL_CLIENT_S_DN).
    ''' </summary>
    Public Class cAutenticadorCert
        Protected pCom As cComunArea
        Protected pPagina As Page
        Protected ClaveConfig As String = "ASPX_DEFCERT"
        Public ReadOnly Property ValidUser As String = String.Empty

        Public Sub New(ByVal Com As cComunArea, ByVal Pagina As Page)
            pCom = Com
            pPagina = Pagina
        End Sub

        Public Function Autenticar(ByRef Mensaje As String) As Boolean
            Dim Sujeto As String = String.Empty
            If pPagina.Request.ClientCertificate.IsPresent Then
                Sujeto = pPagina.Request.ClientCertificate.Subject
            ElseIf cUtilCadena.IsNotNull(pCom.Get_ConfigValue2(ClaveConfig)) Then
                Sujeto = pPagina.Request.ServerVariables(pCom.Get_ConfigValue2(ClaveConfig).Trim)
            End If
            If cUtilCadena.IsNull(Sujeto) Then
                Mensaje &= pCom.GetWord("¬No se ha recibido el certificado del usuario", Nothing)
                Return False
            End If
            _ValidUser = DNIDelSujeto(Sujeto)
            If cUtilCadena.IsNull(ValidUser) Then
                Mensaje &= pCom.GetWord("¬El certificado no identifica al usuario", Nothing) & " " & Sujeto
                Return False
            End If
            Return True
        End Function

        ''' <summary>Cifras del SERIALNUMBER del sujeto (SERIALNUMBER=IDCES-12345678Z da 12345678).</summary>
        Protected Overridable Function DNIDelSujeto(ByVal Sujeto As String) As String
            Dim M As Match = Regex.Match(Sujeto, "SERIALNUMBER\s*=\s*[^,/0-9]*([0-9]+)", RegexOptions.IgnoreCase)
            Return If(M.Success, CInt(M.Groups(1).Value).ToString, String.Empty)
        End Function
    End Class

    ''' <summary>
    ''' Entrada por certificado de cliente (ASPX_DEFCERTSENAIN): el DNI es el NIF que lleva el nombre común del
    ''' certificado (CN=APELLIDOS NOMBRE - NIF 12345678Z).
    ''' </summary>
    Public Class cAutenticadorCertValroria
        Inherits cAutenticadorCert

        Public Sub New(ByVal Com As cComunArea, ByVal Pagina As Page)
            MyBase.New(Com, Pagina)
            ClaveConfig = "ASPX_DEFCERTSENAIN"
        End Sub

        Protected Overrides Function DNIDelSujeto(ByVal Sujeto As String) As String
            Dim M As Match = Regex.Match(Sujeto, "CN\s*=[^,/]*-\s*NIF\s*([0-9]+)", RegexOptions.IgnoreCase)
            Return If(M.Success, CInt(M.Groups(1).Value).ToString, String.Empty)
        End Function
    End Class

End Namespace
