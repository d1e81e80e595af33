' SaludMadridLDAP: stand-in for the outside library of the same name (not available here), written from its
' callers in Default.aspx.vb. It validates user and password against the directory given as
' "server | base DN | secure | port": finds the entry with uid=user (anonymous search) and binds with it.
Imports System.DirectoryServices

Namespace SaludMadridLDAP

    Public Class SaludMadridLDAP
        Public Function InicializarParametros(ByVal Config As String, ByRef Mensaje As String) As Boolean
            Dim Valores() As String = If(Config, "").Split("|"c)
            If Valores.Length < 2 OrElse Valores(0).Trim = "" OrElse Valores(1).Trim = "" Then
                Mensaje &= "Configuración LDAP no válida: " & Config
                Return False
            End If
            Return True
        End Function

        Public Shared Function stValidarUsuario(ByVal Config As String, ByVal Usuario As String, ByVal Password As String, ByRef Mensaje As String, ByRef MensajeTraza As String) As Boolean
            Dim Valores() As String = Config.Split("|"c)
            Dim Seguro As Boolean = Valores.Length > 2 AndAlso Valores(2).Trim = "1"
            Dim Ruta As String = "LDAP://" & Valores(0).Trim & ":" & If(Valores.Length > 3, Valores(3).Trim, If(Seguro, "636", "389")) & "/"
            Dim Tipo As AuthenticationTypes = If(Seguro, AuthenticationTypes.SecureSocketsLayer, AuthenticationTypes.None)
            Mensaje = "Usuario o contraseña incorrectos"
            If String.IsNullOrEmpty(Usuario) OrElse String.IsNullOrEmpty(Password) Then Return False
            Try
                Dim Filtro As String = "(uid=" & Usuario.Replace("\", "\5c").Replace("*", "\2a").Replace("(", "\28").Replace(")", "\29") & ")"
                ' Entries are not disposed: under Mono, closing the connection under its reader thread ends the process.
                Dim R As SearchResult = New DirectorySearcher(New DirectoryEntry(Ruta & Valores(1).Trim, Nothing, Nothing, Tipo), Filtro).FindOne()
                If R Is Nothing Then
                    MensajeTraza = Usuario & " no está en el directorio"
                    Return False
                End If
                Dim DN As String = R.Path.Substring(Ruta.Length)
                Dim E As New DirectoryEntry(Ruta & DN, DN, Password, Tipo)
                E.RefreshCache(New String() {"objectClass"})
                Mensaje = String.Empty
                MensajeTraza = "Validado " & DN
                Return True
            Catch ex As Exception
                MensajeTraza = ex.Message
                Return False
            End Try
        End Function
    End Class

End Namespace
