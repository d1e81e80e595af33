Imports _Comunes

Namespace _Apunte

    ''' <summary>Registro de las entradas de los usuarios (ASPX_REGISTRO_ACCESO = BD: tabla registro_accesos).</summary>
    Public Class cRegistradorDeAccesos
        Inherits cClaseBaseConCCom

        Public Sub New(ByVal Com As cComunArea)
            MiCom = Com
        End Sub

        ''' <summary>El registrador del tipo configurado; Nothing si el tipo no se conoce.</summary>
        Public Shared Function GetApropiateRegistrador(ByVal Tipo As String, ByVal Com As cComunArea) As cRegistradorDeAccesos
            Select Case If(Tipo, "").Trim.ToUpper
                Case "BD"
                    Return New cRegistradorDeAccesos(Com)
            End Select
            Return Nothing
        End Function

        Public Function RegistrarAcceso(ByRef Mensaje As String, ByVal Pagina As Page, ByVal UsrAlias As String, ByVal Nombre As String) As Boolean
            MiCom.BaseDatos.Ejecutar("INSERT INTO registro_accesos (alias, nombre, ip) VALUES (@alias, @nombre, @ip)",
                                     "@alias", If(UsrAlias, ""), "@nombre", If(Nombre, ""), "@ip", If(Pagina.Request.UserHostAddress, ""))
            Return True
        End Function
    End Class

End Namespace
