Imports _Comunes

Namespace _Apunte

    ''' <summary>Desarrollador identificado en la aplicación (tabla desarrolladores).</summary>
    <Serializable>
    Public Class cDesarrollador
        ''' <summary>
        ''' Because pCom is not serialized, it is Nothing after deserialization, and
        ''' LoadXUsuarioPassword would then fail when it reads pCom.BaseDatos.
        ''' </summary>
        <NonSerialized> Private pCom As cComunArea
        Public Property Nombre As String = String.Empty
        Public Property HerramientasDeDesarrolloVisibles As Boolean = True

        Public Sub New(ByVal Com As cComunArea)
            pCom = Com
        End Sub

        Public Function LoadXUsuarioPassword(ByVal Usuario As String, ByVal Password As String) As Boolean
            ' An empty user or password is rejected without running a query.
            If cUtilCadena.IsNull(Usuario) OrElse cUtilCadena.IsNull(Password) Then Return False
            ' The user name is trimmed and matched without case; the password must match exactly.
            Dim S As New cSelect_(pCom.BaseDatos, "SELECT nombre FROM desarrolladores WHERE lower(usuario) = lower(@usuario) AND password = @password",
                                  "@usuario", Usuario.Trim, "@password", Password)
            ' With no match, Nombre keeps its previous value.
            If S.EOF Then Return False
            Nombre = CStr(S.Campo("nombre"))
            Return True
        End Function
    End Class

    ''' <summary>Desarrollador que se da por identificado al entrar con el selector de base de datos en modo desarrollo.</summary>
    <Serializable>
    Public Class cDesarrolladorXDefecto
        Inherits cDesarrollador

        Public Sub New(ByVal Com As cComunArea)
            MyBase.New(Com)
            ' Fixed name with no database lookup.
            Nombre = "Desarrollador"
        End Sub
    End Class

End Namespace
