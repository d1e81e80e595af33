Imports System.DirectoryServices
Imports _Comunes

Namespace _Apunte

    ''' <summary>
    ''' Validación de usuario y contraseña contra un directorio LDAP configurado como
    ''' "servidor | dominio | seguro | puerto". Si el servidor no responde, el mensaje es el del modo contingencia.
    ''' </summary>
    Public Class cUtilLoginLDAP
        Public Const MENSAJE_CONTINGENCIA As String = "¬Introduzca las credenciales para el modo contigencia."
        Const MENSAJE_ERROR As String = "Usuario o contraseña incorrectos"

        Protected Servidor As String = String.Empty
        Protected Dominio As String = String.Empty
        Protected Seguro As Boolean
        Protected Puerto As Integer

        Public Function InicializarParametros(ByVal Config As String, ByRef Mensaje As String) As Boolean
            Dim Valores() As String = If(Config, String.Empty).Split("|"c)
            Servidor = Valores(0).Trim
            Dominio = If(Valores.Length > 1, Valores(1).Trim, String.Empty)
            Seguro = Valores.Length > 2 AndAlso "1|true|s|si|sí".Split("|"c).Contains(Valores(2).Trim.ToLower)
            Puerto = If(Valores.Length > 3 AndAlso IsNumeric(Valores(3)), CInt(Valores(3)), If(Seguro, 636, 389))
            If cUtilCadena.IsNull(Servidor) OrElse cUtilCadena.IsNull(Dominio) Then
                Mensaje &= "LDAP sin configurar (servidor | dominio | seguro | puerto): " & Config
                Return False
            End If
            Return True
        End Function

        Public Function ValidarUsuario(ByVal Usuario As String, ByVal Password As String, ByRef Mensaje As String, ByRef MensajeUsuario As String, ByRef MensajeTraza As String) As Boolean
            Dim DN As String = String.Empty
            MensajeUsuario = MENSAJE_ERROR
            Mensaje = MENSAJE_ERROR
            If cUtilCadena.IsNull(Usuario) OrElse cUtilCadena.IsNull(Password) Then Return False
            Try
                If Not ServidorAccesible() Then
                    Mensaje = MENSAJE_CONTINGENCIA
                    MensajeUsuario = "No se ha podido conectar con el servidor de validación"
                    MensajeTraza = "LDAP " & Servidor & ":" & Puerto & " no responde"
                    Return False
                End If
                DN = DNDelUsuario(Usuario.Trim)
                If cUtilCadena.IsNull(DN) Then
                    MensajeTraza = "LDAP: " & Usuario & " no está en " & Dominio
                    Return False
                End If
                Dim E As New DirectoryEntry(Ruta(DN), DN, Password, Autenticacion())
                E.RefreshCache(New String() {"objectClass"})
                Mensaje = String.Empty
                MensajeUsuario = String.Empty
                MensajeTraza = "LDAP: validado " & DN
                Return True
            Catch ex As Exception
                MensajeTraza = "LDAP: " & DN & ": " & ex.Message
                Return False
            End Try
        End Function

        ''' <summary>DN con el que se valida el usuario: uid=usuario,dominio.</summary>
        Protected Overridable Function DNDelUsuario(ByVal Usuario As String) As String
            Return "uid=" & EscaparDN(Usuario) & "," & Dominio
        End Function

        ''' <summary>DN de la primera entrada que cumple el filtro bajo Base (búsqueda anónima), o vacío.</summary>
        Protected Function BuscarDN(ByVal Base As String, ByVal Filtro As String) As String
            Dim R As SearchResult = BuscarEntrada(Base, Filtro)
            If R Is Nothing Then Return String.Empty
            Return R.Path.Substring(R.Path.IndexOf("/"c, R.Path.IndexOf("//") + 2) + 1)
        End Function

        ''' <summary>
        ''' Las entradas no se cierran con Dispose: en Mono, cerrar la conexión bajo su hilo lector termina el
        ''' proceso; el servidor cierra las conexiones ociosas.
        ''' </summary>
        Protected Function BuscarEntrada(ByVal Base As String, ByVal Filtro As String) As SearchResult
            Return New DirectorySearcher(New DirectoryEntry(Ruta(Base), Nothing, Nothing, Autenticacion()), Filtro).FindOne()
        End Function

        ''' <summary>Entrada de la persona con uid=usuario bajo el dominio (cn, givenName, sn, mail, employeeNumber...), o Nothing.</summary>
        Public Function DatosDelUsuario(ByVal Usuario As String) As SearchResult
            Return BuscarEntrada(Dominio, "(uid=" & EscaparFiltro(Usuario) & ")")
        End Function

        Protected Function Ruta(ByVal DN As String) As String
            Return "LDAP://" & Servidor & ":" & Puerto & "/" & DN
        End Function

        Protected Function Autenticacion() As AuthenticationTypes
            Return If(Seguro, AuthenticationTypes.SecureSocketsLayer, AuthenticationTypes.None)
        End Function

        Protected Function ServidorAccesible() As Boolean
            Try
                Using C As New Net.Sockets.TcpClient()
                    Return C.ConnectAsync(Servidor, Puerto).Wait(5000)
                End Using
            Catch ex As Exception
                Return False
            End Try
        End Function

        Public Shared Function EscaparFiltro(ByVal Valor As String) As String
            Return Valor.Replace("\", "\5c").Replace("*", "\2a").Replace("(", "\28").Replace(")", "\29").Replace(Chr(0), "\00")
        End Function

        Public Shared Function EscaparDN(ByVal Valor As String) As String
            Dim S As New Text.StringBuilder
            For Each C As Char In Valor
                If ",+""\<>;=#".IndexOf(C) >= 0 Then S.Append("\"c)
                S.Append(C)
            Next
            Return S.ToString
        End Function
    End Class

    ''' <summary>LDAP (ASPX_DEFLDAP): el usuario se valida como uid=usuario,dominio.</summary>
    Public Class cUtilLoginLDAP0
        Inherits cUtilLoginLDAP
    End Class

    ''' <summary>LDAP2 (ASPX_DEFLDAP2): se busca la entrada con uid=usuario bajo el dominio y se valida con ella.</summary>
    Public Class cUtilLoginLDAP2
        Inherits cUtilLoginLDAP

        Protected Overrides Function DNDelUsuario(ByVal Usuario As String) As String
            Return BuscarDN(Dominio, "(uid=" & EscaparFiltro(Usuario) & ")")
        End Function
    End Class

    ''' <summary>LDAP3 (ASPX_DEFLDAP3): el dominio es un nombre DNS (apunte.local = dc=apunte,dc=local); se busca uid=usuario.</summary>
    Public Class cUtilLoginLDAP3
        Inherits cUtilLoginLDAP

        Protected Overrides Function DNDelUsuario(ByVal Usuario As String) As String
            Return BuscarDN("dc=" & Dominio.Replace(".", ",dc="), "(uid=" & EscaparFiltro(Usuario) & ")")
        End Function
    End Class

    ''' <summary>LDAP Iris (ASPX_DEFLDAP4IRIS): se busca la persona (objectClass=person) con uid=usuario bajo el dominio.</summary>
    Public Class cUtilLoginLDAPIris
        Inherits cUtilLoginLDAP

        Protected Overrides Function DNDelUsuario(ByVal Usuario As String) As String
            Return BuscarDN(Dominio, "(&(objectClass=person)(uid=" & EscaparFiltro(Usuario) & "))")
        End Function
    End Class

End Namespace
