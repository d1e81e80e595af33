Imports System.IO
Imports System.Web
Imports System.Web.Hosting
Imports System.Web.SessionState
Imports System.Web.UI
Imports _Apunte

''' <summary>
''' J8, J10, J11: the header, directory and identity sign-in that Default.aspx calls for each mode, against the
''' slapd directory and the sign-in services stand-in started by start.sh (people pepe, john, admin, luis).
''' </summary>
Public Class DirectorioTests
    Implements IDisposable

    ''' <summary>
    ''' Mono aborts the reader thread of an LDAP connection that is finalized while still open, and that abort can
    ''' end the process. After each test, slapd closes the idle connections (idletimeout 3, checked every 1.5 s)
    ''' before they are finalized.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Five seconds covers slapd's worst case of 3 s idle plus up to 1.5 s until the next check
        ' (4.5 s). By then every connection left open by the test has been closed by the server
        ' before the collection below finalizes it.
        Threading.Thread.Sleep(5000)
        ' Collecting and then waiting for finalizers makes the leftover connections finalize here,
        ' after the server has dropped them, instead of at some later point during another test.
        GC.Collect()
        GC.WaitForPendingFinalizers()
    End Sub

    ''' <summary>Common area with the mode's keys enabled, as when the mode is configured.</summary>
    Private Shared Function ComCon(ByVal ParamArray Claves() As String) As cComunArea
        ' A fresh common area is built on each call, so the keys enabled below apply only to the
        ' area handed to one test.
        Dim Com = NuevoComunArea()
        For Each Clave In Claves
            ' Each key must exist in the configuration and hold a cItemConfWeb, or this cast
            ' fails; setting Value to True is what enables the mode for the code under test.
            CType(Com.Configuracion.Items(Clave), cItemConfWeb).Value = True
        Next
        Return Com
    End Function

    ''' <summary>A request as the host hands it in: headers (server variables HTTP_*) and form fields.</summary>
    Private Class Peticion
        Inherits SimpleWorkerRequest
        ''' <summary>
        ''' Extra headers as name/value pairs; ASP.NET exposes each one both in Request.Headers and
        ''' as a server variable, so "iv-user" is also readable as HTTP_IV_USER.
        ''' </summary>
        Private ReadOnly Cabeceras As Dictionary(Of String, String)
        Private ReadOnly Cuerpo As Byte()

        Public Sub New(ByVal Cabeceras As Dictionary(Of String, String), ByVal Formulario As String)
            ' Application at "/" rooted in the test output directory, page Default.aspx with no
            ' query string; response output goes to a StringWriter nobody reads.
            MyBase.New("/", AppDomain.CurrentDomain.BaseDirectory, "Default.aspx", "", New StringWriter)
            Me.Cabeceras = Cabeceras
            ' The form is kept as UTF-8 bytes because the length and body below are counted in
            ' bytes, not characters: "iv-user=admin" gives 13.
            Cuerpo = Text.Encoding.UTF8.GetBytes(Formulario)
        End Sub
        Public Overrides Function GetHttpVerbName() As String
            Return "POST"
        End Function
        Public Overrides Function GetKnownRequestHeader(ByVal index As Integer) As String
            ' Only content type and length are answered, which is enough for HttpRequest.Form to
            ' parse the body as url-encoded fields.
            If index = HeaderContentType Then Return "application/x-www-form-urlencoded"
            If index = HeaderContentLength Then Return Cuerpo.Length.ToString
            Return Nothing
        End Function
        Public Overrides Function GetUnknownRequestHeaders() As String()()
            ' Turns each dictionary entry into the {name, value} pair shape HttpWorkerRequest uses
            ' for headers it has no index for.
            Return Cabeceras.Select(Function(C) New String() {C.Key, C.Value}).ToArray
        End Function
        Public Overrides Function GetPreloadedEntityBody() As Byte()
            Return Cuerpo
        End Function
        ''' <summary>
        ''' Declaring the whole body preloaded makes HttpRequest take it from GetPreloadedEntityBody
        ''' without reading from a connection.
        ''' </summary>
        Public Overrides Function IsEntireEntityBodyIsPreloaded() As Boolean
            Return True
        End Function
    End Class

    Private Shared Function Pagina(Optional ByVal Cabeceras As Dictionary(Of String, String) = Nothing, Optional ByVal Formulario As String = "", Optional ByVal P As Page = Nothing) As Page
        ' The previous test's context is dropped before the page is created, so the page does not
        ' start out bound to it.
        HttpContext.Current = Nothing
        If P Is Nothing Then P = New Page
        ' A missing header dictionary becomes an empty one, since Peticion enumerates it whenever
        ' headers are asked for.
        HttpContext.Current = New HttpContext(New Peticion(If(Cabeceras, New Dictionary(Of String, String)), Formulario))
        ' Page normally gets its context and request during ProcessRequest; writing the private
        ' fields by reflection makes P.Request work without running the page lifecycle.
        ' HttpContext.Current is left on the new context on return.
        GetType(Page).GetField("_context", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(P, HttpContext.Current)
        GetType(Page).GetField("_request", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(P, HttpContext.Current.Request)
        Return P
    End Function

    <Fact>
    Public Sub LDAP_CadaModoValidaEnElDirectorioYRechazaOtraContrasena()
        ' Each mode key maps to the class that handles it, so one loop checks all of them against
        ' the same directory.
        Dim Modos As New Dictionary(Of String, cUtilLoginLDAP) From {
            {"ASPX_DEFLDAP", New cUtilLoginLDAP0}, {"ASPX_DEFLDAP2", New cUtilLoginLDAP2},
            {"ASPX_DEFLDAP3", New cUtilLoginLDAP3}, {"ASPX_DEFLDAP4IRIS", New cUtilLoginLDAPIris}}
        Dim Com = ComCon(Modos.Keys.ToArray)
        For Each Modo In Modos
            Dim M As String = "", MU As String = "", MT As String = ""
            ' The key is appended to each assertion message so a failure names the mode; MT
            ' carries the technical detail of a failed valid login.
            Assert.True(Modo.Value.InicializarParametros(Com.Get_ConfigValue2(Modo.Key), M), Modo.Key & M)
            Assert.True(Modo.Value.ValidarUsuario("pepe", "ldappepe", M, MU, MT), Modo.Key & MT)
            Assert.False(Modo.Value.ValidarUsuario("pepe", "pepe123", M, MU, MT), Modo.Key)
            ' MU is the text meant for the user after a wrong password.
            Assert.Equal("Usuario o contraseña incorrectos", MU)
            Assert.False(Modo.Value.ValidarUsuario("nadie", "ldappepe", M, MU, MT), Modo.Key)
            ' "*" is the LDAP filter wildcard; its rejection shows a user name is not let through
            ' as a pattern matching any entry.
            Assert.False(Modo.Value.ValidarUsuario("*", "ldappepe", M, MU, MT), Modo.Key)
        Next
    End Sub

    <Fact>
    Public Sub LDAP_MultipleSigueConLaSiguienteOpcion_YSinServidorPideElModoContingencia()
        Dim Com = ComCon("ASPX_DEFLDAP_MULTIPLE", "ASPX_CONTINGENCIA")
        Dim M As String = "", MU As String = "", MT As String = ""
        Dim Caido As New cUtilLoginLDAP2, Bueno As New cUtilLoginLDAP2
        ' The value starts with the mode to use, a 1, and the option prefix that the two lookups
        ' below extend.
        Assert.StartsWith("ASPX_DEFLDAP2|1|LDAP_MULTIPLE", Com.Get_ConfigValue2("ASPX_DEFLDAP_MULTIPLE"))
        Assert.True(Caido.InicializarParametros(Com.GetOpcionValue("LDAP_MULTIPLE"), M))
        Assert.False(Caido.ValidarUsuario("john", "ldapjohn", M, MU, MT))
        ' Validation through the first option fails with the contingency message in M instead of
        ' the wrong-credentials text, and the contingency key names the mode to fall back to.
        Assert.Equal(cUtilLoginLDAP.MENSAJE_CONTINGENCIA, M)
        Assert.Equal("ASPX_DEFAULT_PLAN_ALIAS", Com.Get_ConfigValue2("ASPX_CONTINGENCIA"))
        ' LDAP_MULTIPLE_1 is the next option; a separate instance is used so nothing from the
        ' failed attempt carries over.
        Assert.True(Bueno.InicializarParametros(Com.GetOpcionValue("LDAP_MULTIPLE_1"), M))
        Assert.True(Bueno.ValidarUsuario("john", "ldapjohn", M, MU, MT), MT)
        Assert.False(Bueno.ValidarUsuario("john", "ldappepe", M, MU, MT))
        Assert.False(New cUtilLoginLDAP2().InicializarParametros("", M))
    End Sub

    <Fact>
    Public Sub Alias_LaCabeceraDelProxyGanaAlCampoDelFormulario()
        Dim P = CType(Pagina(New Dictionary(Of String, String) From {{"iv-user", "pepe"}}, "iv-user=admin", New _Default), _Default)
        ' The method under test stores the resulting common area in Session("VariablesGlobales"),
        ' so an in-process session container is attached to the fake context first.
        SessionStateUtility.AddHttpSessionStateToContext(HttpContext.Current, New HttpSessionStateContainer("s", New SessionStateItemCollection, New HttpStaticObjectsCollection, 20, True, HttpCookieMode.UseCookies, SessionStateMode.InProc, False))
        Dim Com = NuevoComunArea()
        ' PAux is private to the page; it is filled by reflection with the common area and a
        ' cLogin built from the fake request, whose header and form carry the two competing
        ' aliases.
        GetType(_Default).GetField("PAux", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(P, New cDefaultAux_ With {.pb_Com = Com, .Log = New cLogin(Com, P.Request)})
        Dim M As String = ""
        ' The page keeps its own context; without a current one the configuration is the tests' own.
        HttpContext.Current = Nothing
        Assert.True(P.ValidacionXAliasDORNETEC(M, False), M)
        ' The header named pepe and the form named admin; DNI 1002 is the number expected for the
        ' header's user.
        Assert.Equal(1002, CType(P.Session("VariablesGlobales"), cComunArea).MiDNI)
    End Sub

    <Fact>
    Public Sub SaludMadridLDAP_ValidaEnElDirectorio()
        Dim Config = ComCon("ASPX_DEFSALUDMADRIDLDAP").Get_ConfigValue2("ASPX_DEFSALUDMADRIDLDAP")
        Dim M As String = "", MT As String = ""
        Assert.True(New SaludMadridLDAP.SaludMadridLDAP().InicializarParametros(Config, M))
        ' The shared method takes the settings on each call; M carries the user message and MT the
        ' technical detail.
        Assert.True(SaludMadridLDAP.SaludMadridLDAP.stValidarUsuario(Config, "admin", "ldapadmin", M, MT), MT)
        Assert.False(SaludMadridLDAP.SaludMadridLDAP.stValidarUsuario(Config, "admin", "admin123", M, MT))
        Assert.Equal("Usuario o contraseña incorrectos", M)
    End Sub

    <Fact>
    Public Sub UFLogin_TicketDelServicioYUsuarioPassword()
        Dim Config = ComCon("ASPX_DEFUFLDAP").Get_ConfigValue2("ASPX_DEFUFLDAP")
        ' The first pipe-separated setting is the validation address; swapping its "/validar" for
        ' "/ticket" reaches the endpoint that issues a ticket for a user and password, and element
        ' 1 of the reply is that ticket.
        Dim Portal = _Apunte.cUtilServicioAcceso.Enviar(Config.Split("|"c)(0).Replace("/validar", "/ticket"), "usuario", "john", "password", "ldapjohn")
        Dim UF As New cUFLogin
        UF.InicializaParametros(Nothing, Config)
        ' Logon returns True when it ran to an answer; acceptance is reported separately in Ok and
        ' ErrMsg. The ticket was issued for john but the form names pepe, so Ok stays False.
        Assert.True(UF.Logon(Pagina(Nothing, "user=pepe&ticket=" & Portal(1)), Portal(1), Nothing, UF.Acronimo, "127.0.0.1"))
        Assert.False(UF.Ok)
        ' A new ticket is requested for the matching attempt rather than reusing the first one.
        Portal = _Apunte.cUtilServicioAcceso.Enviar(Config.Split("|"c)(0).Replace("/validar", "/ticket"), "usuario", "john", "password", "ldapjohn")
        Assert.True(UF.Logon(Pagina(Nothing, "user=john&ticket=" & Portal(1)), Portal(1), Nothing, UF.Acronimo, "127.0.0.1"))
        Assert.True(UF.Ok, UF.ErrMsg)
        ' With a user but no ticket in the posted form, the sign-in is refused even though a
        ' ticket is passed as an argument.
        Assert.True(UF.Logon(Pagina(Nothing, "user=john"), Portal(1), Nothing, UF.Acronimo, "127.0.0.1"))
        Assert.False(UF.Ok)
        ' Logon2 is the user-and-password path and reports its outcome the same way through Ok.
        Assert.True(UF.Logon2(Nothing, "john", "ldapjohn", UF.Servidor, "127.0.0.1"))
        Assert.True(UF.Ok, UF.ErrMsg)
        Assert.True(UF.Logon2(Nothing, "john", "john123", UF.Servidor, "127.0.0.1"))
        Assert.False(UF.Ok)
    End Sub

    <Fact>
    Public Sub Windows_TALNEREX_IdentidadAltaYActualizacionDesdeElDirectorio()
        Dim Com = ComCon("ASPX_DEFANAVWIN", "ASPX_DEFAUTOALTA", "ASPX_DEFAUTOACT")
        Dim M As String = ""
        ' Deleting DNI 1004 both before and in Finally lets the test create luis from scratch on
        ' every run, even after a failed run left rows behind.
        Dim Quitar = Sub() Com.BaseDatos.Ejecutar("DELETE FROM empleados WHERE dni = 1004; DELETE FROM usuarios WHERE dni = 1004")
        Quitar()
        Try
            Dim A As New cAutenticador_TALNEREX With {.MiCom = Com, .MiUser = "APUNTE\luis"}
            Assert.True(A.Autenticar(M))
            Assert.Equal("luis", A.ValidUser)
            Assert.True(A.CrearUsuario(M), M)
            Dim Us As New cUsuario(Com.BaseDatos)
            Assert.True(Us.LoadXAlias("luis"))
            Assert.Equal("1004", Us.DNI)
            ' The name is overwritten with X so the update can be seen restoring the directory's
            ' value "Luis".
            Com.BaseDatos.Ejecutar("UPDATE empleados SET nombre = 'X' WHERE dni = 1004")
            Assert.True(A.ActualizarUsuario(M), M)
            Assert.Equal("Luis", New _Comunes.cSelect_(Com.BaseDatos, "SELECT nombre FROM empleados WHERE dni = 1004").Campo(0))
            ' An empty identity does not authenticate, and an alias absent from the directory
            ' cannot be created.
            Assert.False(New cAutenticador_TALNEREX With {.MiCom = Com, .MiUser = ""}.Autenticar(M))
            Assert.False(New cAutenticador_TALNEREX With {.MiCom = Com, .ValidUser = "nadie"}.CrearUsuario(M))
        Finally
            Quitar()
        End Try
    End Sub

    <Fact>
    Public Sub Certificados_DNIDelSujetoQueEntregaElServidor()
        Dim Com = ComCon("ASPX_DEFCERT", "ASPX_DEFCERTSENAIN")
        Dim M As String = ""
        ' The subject DN reaches the authenticators as the X-SSL-Client-S-DN header of a fake
        ' request.
        Dim Sujeto = Function(S As String) Pagina(New Dictionary(Of String, String) From {{"X-SSL-Client-S-DN", S}})
        Dim C As New cAutenticadorCert(Com, Sujeto("C=ES,SERIALNUMBER=IDCES-00001002Z,CN=PEREZ JOSE"))
        Assert.True(C.Autenticar(M), M)
        ' From SERIALNUMBER=IDCES-00001002Z the prefix, leading zeros and final letter are
        ' dropped, leaving 1002.
        Assert.Equal("1002", C.ValidUser)
        Dim V As New cAutenticadorCertValroria(Com, Sujeto("C=ES,CN=SMITH JOHN - NIF 1003Z"))
        Assert.True(V.Autenticar(M), M)
        ' This class takes the number from the NIF part of the CN: "SMITH JOHN - NIF 1003Z" gives
        ' 1003, while a subject with only a SERIALNUMBER is refused.
        Assert.Equal("1003", V.ValidUser)
        Assert.False(New cAutenticadorCertValroria(Com, Sujeto("C=ES,SERIALNUMBER=1003Z")).Autenticar(M))
        Assert.False(New cAutenticadorCert(Com, Pagina()).Autenticar(M))
    End Sub

    <Fact>
    Public Sub Pasarelas_DALRETRAYVelnoLia_UsuarioDeLaVariableDeServidor()
        Dim Com = ComCon("ASPX_DEFISBAN_GARNOVO", "ASPX_DEFBC")
        Dim M As String = ""
        Dim D As New cAutenticador_DALRETRA_BANKSHERE With {.MiCom = Com, .Pag = Pagina(New Dictionary(Of String, String) From {{"SM-USER", "pepe"}})}
        Assert.True(D.Autenticar(M))
        Assert.Equal("pepe", D.ValidUser)
        Assert.False(New cAutenticador_DALRETRA_BANKSHERE With {.MiCom = Com, .Pag = Pagina()}.Autenticar(M))
        Dim P = Pagina(New Dictionary(Of String, String) From {{"VL-USER", "APUNTE\john"}})
        Dim V As New CAutenticadorVelnoLia(P.Request) With {.MiCom = Com}
        Assert.True(V.AutenticarVelnoLia(Com, P.Request.ServerVariables, "PLANWEB", "", "PLANWEB.login"))
        Assert.Equal("john", V.ValidUser)
        P = Pagina()
        V = New CAutenticadorVelnoLia(P.Request) With {.MiCom = Com}
        Assert.False(V.AutenticarVelnoLia(Com, P.Request.ServerVariables, "PLANWEB", "", "PLANWEB.login"))
        ' A failure also sets a message for the user, not just the False result.
        Assert.NotEmpty(V.ErrorParaMostrarAlUsuario)
    End Sub

    <Fact>
    Public Sub Servicios_CalretiaYAutenticadorPropio()
        Dim Com = ComCon("ASPX_DEFLCALRETIA", "ASPX_DEFCUSTOM")
        Dim P = Pagina()
        Dim C As New cAutenticador_Calretia With {.MiCom = Com}
        Assert.True(C.Autenticar_("pepe", "ldappepe", Com, P.Request.ServerVariables, "PLANWEB", "", "PLANWEB.login"), C.ErrorParaTraza)
        Assert.False(C.Autenticar_("pepe", "pepe123", Com, P.Request.ServerVariables, "PLANWEB", "", "PLANWEB.login"))
        ' The user-facing message keeps a leading ¬, the same form the licence messages take.
        Assert.Equal("¬Usuario o contraseña incorrectos", C.ErrorParaMostrarAlUsuario)
        Dim R As New cAutenticadorReflection(P.Request) With {.MiCom = Com}
        Assert.True(R.Autenticar_("john", "ldapjohn", Com, P.Request.ServerVariables, "PLANWEB", "", "PLANWEB.login"), R.Traza)
        Assert.False(R.Autenticar_("john", "x", Com, P.Request.ServerVariables, "PLANWEB", "", "PLANWEB.login"))
        Assert.Equal("CREDENCIALES", R.CodigoError)
    End Sub

    <Fact>
    Public Sub REE_ExternosDelGrupoYRegistroDeAcceso()
        Dim Com = ComCon("ASPX_DEFSYSPROCESSREE", "ASPX_DEFLDAP2")
        Dim M As String = ""
        ' With both this mode and an LDAP mode enabled, the first key is the one chosen.
        Assert.Equal("ASPX_DEFSYSPROCESSREE", Com.EstablecerTipoVal())
        Assert.True(New cREELoginExt(Com).Validar("pepe", "ldappepe", M), M)
        ' john is refused even with his correct directory password, so more than the password is
        ' checked.
        Assert.False(New cREELoginExt(Com).Validar("john", "ldapjohn", M))
        Assert.False(New cREELoginExt(Com).Validar("pepe", "x", M))
        ' The access is then recorded through the web service whose address and application code
        ' come from configuration options.
        Assert.True(__ExWs.ExWs.REE_RegistroUsuario(Com.GetOpcionValue("REE_URLWS_IREGISTROSERVICE"), "pepe", Com.GetOpcionValue("REE_APPCODE_IREGISTROSERVICE"), M), M)
    End Sub
End Class
