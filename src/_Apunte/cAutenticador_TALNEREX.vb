Imports System.DirectoryServices
Imports _Comunes

Namespace _Apunte

    ''' <summary>
    ''' Entrada por la identidad de Windows (ASPX_DEFANAVWIN): el usuario es MiUser sin el dominio. CrearUsuario y
    ''' ActualizarUsuario toman sus datos del directorio ASPX_DEFANAVWIN = "servidor | dominio | seguro | puerto".
    ''' </summary>
    Public Class cAutenticador_TALNEREX
        ''' <summary>
        ''' MiUser and MiCom must be set before Autenticar. Autenticar fills ValidUser, which
        ''' CrearUsuario and ActualizarUsuario then use as the directory account and the alias.
        ''' </summary>
        Public Property MiUser As String = String.Empty
        Public Property ValidUser As String = String.Empty
        Public Property Pag As Page
        Public Property MiCom As cComunArea

        Public Function Autenticar(ByRef Mensaje As String) As Boolean
            If cUtilCadena.IsNull(MiUser) Then
                Mensaje &= MiCom.GetWord("¬No se ha podido identificar al usuario entrante", Nothing)
                Return False
            End If
            ValidUser = MiUser.Substring(MiUser.LastIndexOf("\"c) + 1)
            Return True
        End Function

        ''' <summary>Da de alta el usuario (DNI = employeeNumber) y su empleado con los datos del directorio.</summary>
        Public Function CrearUsuario(ByRef Mensaje As String) As Boolean
            ' Relies on ValidUser having been set by Autenticar.
            Dim P As SearchResult = DatosDelDirectorio(Mensaje)
            If P Is Nothing Then Return False
            Dim DNI As Integer
            ' A missing employeeNumber gives an empty string, which fails the parse, so no rows
            ' are inserted.
            If Not Integer.TryParse(Dato(P, "employeeNumber"), DNI) Then
                Mensaje &= "El usuario no tiene número de empleado en el directorio. "
                Return False
            End If
            MiCom.BaseDatos.Ejecutar("INSERT INTO usuarios (dni, alias, email) VALUES (@dni, @alias, @email)",
                                     "@dni", DNI, "@alias", ValidUser, "@email", Dato(P, "mail"))
            ' The new employee gets a contrato one above the largest existing value, or 1 on an
            ' empty table; e.g. a maximum of 41 gives 42.
            MiCom.BaseDatos.Ejecutar("INSERT INTO empleados (contrato, dni, nombre, apellidos) SELECT COALESCE(MAX(contrato), 0) + 1, @dni, @nombre, @apellidos FROM empleados",
                                     "@dni", DNI, "@nombre", Dato(P, "givenName"), "@apellidos", Dato(P, "sn"))
            MiCom.Log("Alta del usuario " & ValidUser & " desde el directorio", "LOGIN", "cAutenticador_TALNEREX", ValidUser)
            Return True
        End Function

        ''' <summary>Actualiza correo, nombre y apellidos del usuario con los del directorio.</summary>
        Public Function ActualizarUsuario(ByRef Mensaje As String) As Boolean
            Dim P As SearchResult = DatosDelDirectorio(Mensaje)
            If P Is Nothing Then Return False
            ' Users are matched by alias ignoring case; if no row matches, both updates change
            ' nothing and the method still returns True.
            MiCom.BaseDatos.Ejecutar("UPDATE usuarios SET email = @email WHERE lower(alias) = lower(@alias)", "@email", Dato(P, "mail"), "@alias", ValidUser)
            MiCom.BaseDatos.Ejecutar("UPDATE empleados SET nombre = @nombre, apellidos = @apellidos WHERE dni = (SELECT dni FROM usuarios WHERE lower(alias) = lower(@alias))",
                                     "@nombre", Dato(P, "givenName"), "@apellidos", Dato(P, "sn"), "@alias", ValidUser)
            Return True
        End Function

        Private Function DatosDelDirectorio(ByRef Mensaje As String) As SearchResult
            Dim LDAP As New cUtilLoginLDAP
            ' The raw ASPX_DEFANAVWIN value goes to InicializarParametros, which reports problems
            ' through Mensaje; returning Nothing is what callers take as failure.
            If Not LDAP.InicializarParametros(MiCom.Get_ConfigValue2("ASPX_DEFANAVWIN"), Mensaje) Then Return Nothing
            Dim P As SearchResult = LDAP.DatosDelUsuario(ValidUser)
            ' A user absent from the directory also yields Nothing, after appending a message.
            If P Is Nothing Then Mensaje &= "El usuario no está en el directorio. "
            Return P
        End Function

        Private Shared Function Dato(ByVal P As SearchResult, ByVal Atributo As String) As String
            ' An attribute with no values gives an empty string; for a multi-valued attribute only
            ' the first value is returned.
            If P.Properties(Atributo).Count = 0 Then Return String.Empty
            Return CStr(P.Properties(Atributo)(0))
        End Function
    End Class

End Namespace
