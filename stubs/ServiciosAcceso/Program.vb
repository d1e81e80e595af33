' ServiciosAcceso: a stand-in for the outside web services that the sign-in classes call (Calretia's and the
' customer's authenticators, the UF ticket service, REE's external-users group service and access registration),
' for this project's tests and runs only. Each answers a form POST with plain text, checking passwords by a bind
' to the project's LDAP directory (slapd): uid=<usuario>,ou=people,<base>.
'   /autenticar  usuario, password           -> OK | ERROR|CREDENCIALES
'   /grupo?grupo=G  usuario, password        -> OK | ERROR|CREDENCIALES | ERROR|GRUPO (member of cn=G,ou=groups,<base>)
'   /ticket      usuario, password           -> OK|<ticket>   (the UF portal's part: issues a one-use ticket)
'   /validar     ticket, acronimo, ip        -> OK|<usuario> | ERROR|Ticket no válido
'   /registro    usuario, aplicacion         -> OK (written to the standard output)
' Arguments: port (3390), LDAP host:port (127.0.0.1:3389), base DN (dc=apunte,dc=local).
Imports System.Collections.Concurrent
Imports System.DirectoryServices
Imports System.IO
Imports System.Net
Imports System.Web

Module Program
    Private Ldap As String = "127.0.0.1:3389"
    Private Base As String = "dc=apunte,dc=local"
    Private ReadOnly Tickets As New ConcurrentDictionary(Of String, String)

    Sub Main(args As String())
        Dim Puerto As String = If(args.Length > 0, args(0), "3390")
        If args.Length > 1 Then Ldap = args(1)
        If args.Length > 2 Then Base = args(2)
        Dim L As New HttpListener
        L.Prefixes.Add("http://127.0.0.1:" & Puerto & "/")
        L.Start()
        Console.WriteLine("ServiciosAcceso en " & Puerto & ", LDAP " & Ldap & " " & Base)
        Do
            Dim C As HttpListenerContext = L.GetContext()
            Threading.Tasks.Task.Run(Sub() Atender(C))
        Loop
    End Sub

    Private Sub Atender(C As HttpListenerContext)
        Dim Respuesta As String
        Try
            Dim F = HttpUtility.ParseQueryString(New StreamReader(C.Request.InputStream).ReadToEnd())
            Dim Usuario As String = If(F("usuario"), "")
            Select Case C.Request.Url.AbsolutePath.ToLower
                Case "/autenticar"
                    Respuesta = If(Validar(Usuario, F("password")), "OK", "ERROR|CREDENCIALES")
                Case "/grupo"
                    If Not Validar(Usuario, F("password")) Then
                        Respuesta = "ERROR|CREDENCIALES"
                    Else
                        Respuesta = If(EsDelGrupo(Usuario, C.Request.QueryString("grupo")), "OK", "ERROR|GRUPO")
                    End If
                Case "/ticket"
                    Respuesta = "ERROR|CREDENCIALES"
                    If Validar(Usuario, F("password")) Then
                        Dim T As String = Guid.NewGuid.ToString("N")
                        Tickets(T) = Usuario
                        Respuesta = "OK|" & T
                    End If
                Case "/validar"
                    Dim U As String = Nothing
                    Respuesta = If(Tickets.TryRemove(If(F("ticket"), ""), U), "OK|" & U, "ERROR|Ticket no válido")
                Case "/registro"
                    Console.WriteLine("registro " & Usuario & " " & F("aplicacion"))
                    Respuesta = "OK"
                Case Else
                    C.Response.StatusCode = 404
                    Respuesta = "ERROR|NO EXISTE"
            End Select
        Catch ex As Exception
            C.Response.StatusCode = 500
            Respuesta = "ERROR|" & ex.Message
        End Try
        Dim B As Byte() = Text.Encoding.UTF8.GetBytes(Respuesta)
        C.Response.ContentType = "text/plain; charset=utf-8"
        C.Response.OutputStream.Write(B, 0, B.Length)
        C.Response.Close()
    End Sub

    Private Function DN(Usuario As String) As String
        Return "uid=" & Usuario & ",ou=people," & Base
    End Function

    Private Function Validar(Usuario As String, Password As String) As Boolean
        If Usuario = "" OrElse String.IsNullOrEmpty(Password) OrElse Usuario.IndexOfAny(",=+\""<>;*()".ToCharArray) >= 0 Then Return False
        Try
            ' Entries are not disposed: under Mono, closing the connection under its reader thread ends the process.
            Dim E As New DirectoryEntry("LDAP://" & Ldap & "/" & DN(Usuario), DN(Usuario), Password, AuthenticationTypes.None)
            E.RefreshCache(New String() {"objectClass"})
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Function EsDelGrupo(Usuario As String, Grupo As String) As Boolean
        Dim E As New DirectoryEntry("LDAP://" & Ldap & "/cn=" & Grupo & ",ou=groups," & Base, Nothing, Nothing, AuthenticationTypes.None)
        For Each M As Object In E.Properties("member")
            If String.Equals(CStr(M), DN(Usuario), StringComparison.OrdinalIgnoreCase) Then Return True
        Next
        Return False
    End Function
End Module
