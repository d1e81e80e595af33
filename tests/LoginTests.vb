Imports System.Configuration
Imports System.Web
Imports System.Web.SessionState
Imports _Apunte
Imports _Comunes

''' <summary>J2-J9: the sign-in rules behind the licence check, in-process (Default.aspx stops at cCheckLc).</summary>
Public Class LoginTests

    ''' <summary>
    ''' Fijar drops any configuration item already stored under Clave and adds a fresh one, so Add
    ''' never meets an existing key. A test can then switch a setting on or off, and give it a
    ''' value, in the in-memory configuration of that one cComunArea. Only Clave, Habilitado and
    ''' Valor vary; every other field of the item is fixed.
    ''' </summary>
    Friend Shared Sub Fijar(ByVal Com As cComunArea, ByVal Clave As String, ByVal Habilitado As Boolean, Optional ByVal Valor As String = "")
        Dim Items = Com.Configuracion.Items
        If Items.Contains(Clave) Then Items.Remove(Clave)
        Items.Add(New cItemConfWeb("0", Clave, Habilitado, Valor, "0", cItemConfWeb.eTipo.Texto_but_Chk, False, ""), Clave)
    End Sub

    ''' <summary>
    ''' Mensaje is cleared first, so each assertion sees only the message from that call. The other
    ''' ValidarLogin_XDNI arguments are fixed, so the tests vary only the DNI, the password and
    ''' whether a missing password is detected.
    ''' </summary>
    Private Shared Function Validar(ByVal Com As cComunArea, ByVal Log As cLogin, ByVal Dni As String, ByVal Password As String, ByRef Mensaje As String, Optional ByVal DetectarSinPassword As Boolean = True) As Boolean
        Mensaje = ""
        Return Log.ValidarLogin_XDNI(Dni, Password, "PLANWEB", "", "PLANWEB.login", DetectarSinPassword, False, Mensaje, "ASPX_DEFAULT")
    End Function

    <Fact>
    Public Sub UsuarioNumerico_Alias_YPasswordIncorrecta()
        ' One cLogin is reused for every call in this test, so flags such as ForzarCambioPassword
        ' describe the most recent validation.
        Dim Com = NuevoComunArea(), Log As New cLogin(Com, Nothing), Mensaje = ""
        Assert.True(Validar(Com, Log, "1002", "pepe123", Mensaje))
        Assert.False(Validar(Com, Log, "1002", "otra", Mensaje))
        ' Mensaje comes back as a key rather than display text; GetWord turns that key into the
        ' sentence the user would read.
        Assert.Equal("Usuario o contraseña incorrectos", Com.GetWord(Mensaje))
        Assert.False(Validar(Com, Log, "pepe", "pepe123", Mensaje))
        Dim Us As New cUsuario(Com.BaseDatos)
        Assert.True(Us.LoadXAlias("PEPE"))
        Assert.True(Validar(Com, Log, Us.DNI, "pepe123", Mensaje))
        ' A sign-in with a current password leaves ForzarCambioPassword false, unlike user 1105 in
        ' the next test.
        Assert.False(Log.ForzarCambioPassword)
    End Sub

    <Fact>
    Public Sub UsuarioSinPassword_NoEntra_YCambioForzado()
        Dim Com = NuevoComunArea(), Log As New cLogin(Com, Nothing), Mensaje = ""
        ' User 1104 has no stored password. With detection on (the Validar default), an empty
        ' password is refused and SinPassWord is set.
        Assert.False(Validar(Com, Log, "1104", "", Mensaje))
        Assert.True(Log.SinPassWord)
        ' With detection off, the empty password is still refused. The raw Mensaje keeps its
        ' leading ¬ before the text, because GetWord is not applied here.
        Assert.False(Validar(Com, Log, "1104", "", Mensaje, False))
        Assert.True(Log.SinPassWord)
        Assert.Equal("¬Usuario o contraseña incorrectos", Mensaje)
        ' User 1105 signs in, but its record demands a new password, which shows up as
        ' ForzarCambioPassword.
        Assert.True(Validar(Com, Log, "1105", "caducado123", Mensaje))
        Assert.True(Log.ForzarCambioPassword)
    End Sub

    <Fact>
    Public Sub MensajeRedirect_AbandonaLaSesionSiSeLePide()
        ' Builds a bare request, response and in-process session so MensajeRedirect can run
        ' without a web server. AddHttpSessionStateToContext is what makes C.Session return S.
        Dim C As New HttpContext(New HttpRequest("Default.aspx", "http://127.0.0.1/Default.aspx", ""), New HttpResponse(New IO.StringWriter))
        Dim S As New HttpSessionStateContainer("s", New SessionStateItemCollection, New HttpStaticObjectsCollection, 20, True, HttpCookieMode.UseCookies, SessionStateMode.InProc, False)
        SessionStateUtility.AddHttpSessionStateToContext(C, S)
        ' The test inspects only the session afterwards, not what was written to the response.
        cUtilMisc.MensajeRedirect("¬TOKENCONTROL Acceso no permitido", C.Response, C.Session, "Default.aspx", False, 0, True)
        Assert.True(S.IsAbandoned)
    End Sub

    <Fact>
    Public Sub RecordarCredenciales_CookiePWLCifradaYCaducable()
        ' Mono's HttpCookie reads the web configuration of the application's folder.
        AppDomain.CurrentDomain.SetData(".appVPath", "/")
        ' Both keys are set before any HttpCookie is created, and the Finally block clears them
        ' along with HttpContext.Current, so later tests do not inherit them.
        AppDomain.CurrentDomain.SetData(".appPath", AppDomain.CurrentDomain.BaseDirectory)
        ' cUtilCookies is not handed a context; it works on HttpContext.Current, which is why the
        ' test sets it and reads the response cookies from it.
        HttpContext.Current = New HttpContext(New HttpRequest("Default.aspx", "http://127.0.0.1/Default.aspx", ""), New HttpResponse(New IO.StringWriter))
        Try
            Assert.True(Double.TryParse("30", cUtilCookies.MinutosDeVida))
            Dim Valor = cUtilCrypto.Encrypt("1002&pepe123", "CHANGE_ME_LOGIN_PASSPHRASE", "CHANGE_ME_LOGIN_SALT", 2, "CHANGE_ME_LOGIV1", _UtilCr.cUtilCr.KeysizeValue.n2048, "")
            cUtilCookies.Escribir("PWL", Valor)
            Dim C = HttpContext.Current.Response.Cookies("PWL")
            Assert.DoesNotContain("pepe", C.Value)
            Assert.InRange(C.Expires, Now.AddMinutes(29), Now.AddMinutes(31))
            Assert.Equal("1002&pepe123", cUtilCrypto.Decrypt(C.Value, "CHANGE_ME_LOGIN_PASSPHRASE", "CHANGE_ME_LOGIN_SALT", 2, "CHANGE_ME_LOGIV1", _UtilCr.cUtilCr.KeysizeValue.n2048, ""))
            ' Decrypting with the other key set gives an empty string instead of the original
            ' text.
            Assert.Equal("", cUtilCrypto.Decrypt(C.Value, "CHANGE_ME_APP_PASSPHRASE", "CHANGE_ME_APP_SALT", 2, "CHANGE_ME_APPIV1", _UtilCr.cUtilCr.KeysizeValue.n2048, ""))
            ' Leer reads the request side, so the cookie is placed there. Leer returns the value
            ' unchanged, still encrypted.
            HttpContext.Current.Request.Cookies.Add(New HttpCookie("PWL", Valor))
            Assert.Equal(Valor, cUtilCookies.Leer("PWL"))
            cUtilCookies.Expirar("PWL", False)
            Assert.True(HttpContext.Current.Response.Cookies("PWL").Expires < Now)
            Assert.Equal("", cUtilCookies.Leer("PWL3"))
        Finally
            HttpContext.Current = Nothing
            AppDomain.CurrentDomain.SetData(".appPath", Nothing)
            AppDomain.CurrentDomain.SetData(".appVPath", Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub Captcha_ComparaLaRespuestaConElHashDelNavegador()
        ' Hashes computed by stubs/realPerson/jquery.realperson.js for "ABCDE" and "ZZZZZ" with the salt 123456.
        Dim Cap As New ASP8.cCaptcha("123456", 5, "alphabetic")
        ' HashValue plays the part of the hash the browser posts, and ValidarCaptcha checks a
        ' typed answer against it. The cases show that the comparison ignores letter case (88) and
        ' surrounding spaces (92), and rejects an empty answer (90). The same hash fails under
        ' salt 654321 (93), so the salt takes part in the hash.
        Cap.HashValue = "1176511113"
        Assert.True(Cap.ValidarCaptcha("abcde"))
        Assert.False(Cap.ValidarCaptcha("abcdf"))
        Assert.False(Cap.ValidarCaptcha(""))
        Cap.HashValue = "-1031217348"
        Assert.True(Cap.ValidarCaptcha(" ZZZZZ "))
        Assert.False(New ASP8.cCaptcha("654321", 5, "alphabetic") With {.HashValue = "-1031217348"}.ValidarCaptcha("ZZZZZ"))
        ' The script wires the realperson plugin to the named input, using length 5 and the
        ' uppercase letter set for "alphabetic". It names the hidden hash field after the input
        ' with Cap appended.
        Dim Script = Cap.GetScript("Obtener otro código", "txtCapture")
        Assert.Contains("$('#txtCapture').realperson({length:5,chars:'ABCDEFGHIJKLMNOPQRSTUVWXYZ'", Script)
        Assert.Contains("hashName:'txtCaptureCap'", Script)
    End Sub

    ''' <summary>Runs the selector's grouping in a fresh application domain, whose configuration is Tests.dll.config.</summary>
    Public Class Selector
        Inherits MarshalByRefObject
        ''' <summary>
        ''' Flattens the grouping into "key=v1,v2;key2=…" text, so a plain string crosses the domain
        ''' boundary. Each group's values are read from a SortedList, so their order follows that
        ''' list's keys, not insertion order.
        ''' </summary>
        Public Function Grupos() As String
            Dim G = cUtilMisc.ConexionesAgrupadasALaBaseDeDatos()
            Return String.Join(";", G.Keys.Cast(Of String).Select(Function(K) K & "=" & String.Join(",", CType(G(K), SortedList).Values.Cast(Of String))))
        End Function
    End Class

    <Fact>
    Public Sub SelectorDeBaseDeDatos_AgrupaLasConexionesPorServidor()
        ' The new domain copies the current setup, so it loads the same assemblies. Selector runs
        ' inside it through a proxy, and Unload in Finally removes the domain even when the
        ' assertion fails.
        Dim Dominio = AppDomain.CreateDomain("Selector", Nothing, AppDomain.CurrentDomain.SetupInformation)
        Try
            Dim S = CType(Dominio.CreateInstanceAndUnwrap(GetType(Selector).Assembly.FullName, GetType(Selector).FullName), Selector)
            ' Two groups are expected: connections on "SRV1,1433" (dos listed before uno) and one
            ' under "ZZZ".
            Assert.Equal("SRV1,1433=dos (bd2),uno (bd1);ZZZ=tres (bd3)", S.Grupos())
        Finally
            AppDomain.Unload(Dominio)
        End Try
    End Sub

    <Fact>
    Public Sub Desarrollador_PorUsuarioYPassword()
        Dim Com = NuevoComunArea()
        ' A wrong password makes LoadXUsuarioPassword return False. The right password loads the
        ' developer and fills Nombre. cDesarrolladorXDefecto supplies a fixed name without any
        ' lookup.
        Dim D As New cDesarrollador(Com)
        Assert.False(D.LoadXUsuarioPassword("dev", "mala"))
        Assert.True(D.LoadXUsuarioPassword("DEV", "dev123"))
        Assert.Equal("Desarrollador de pruebas", D.Nombre)
        Assert.Equal("Desarrollador", New cDesarrolladorXDefecto(Com).Nombre)
    End Sub

    <Fact>
    Public Sub TipoVal_AliasDeCabecera_UsuarioPorDefecto_YDeshabilitado()
        Dim Com = NuevoComunArea()
        ' A fresh area resolves to ASPX_DEFAULT and shows the login screen. The steps below enable
        ' options one at a time to show which wins. ASPX_DEFALIAS beats DEFAULT_PLAN_ALIAS (141)
        ' and DEFNVMODE (148). DEFNVMODE is chosen once DEFALIAS is off (150). ASPX_DISABLED beats
        ' whatever is still enabled (158).
        Assert.Equal("ASPX_DEFAULT", Com.EstablecerTipoVal())
        Assert.True(Com.MostarPantallaDeLogin(False))
        Fijar(Com, "ASPX_DEFAULT_PLAN_ALIAS", True)
        ' As Default.aspx chooses, with the shipped web.config.
        Dim Web = ConfigurationManager.OpenMappedExeConfiguration(New ExeConfigurationFileMap With {
            .ExeConfigFilename = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "src", "web.config")}, ConfigurationUserLevel.None)
        ' The ?. yields Nothing when web.config has no config_tipo_acceso. In that case
        ' EstablecerTipoVal decides; either way the expected result is ASPX_DEFAULT_PLAN_ALIAS.
        Dim TipoVal2 = Web.AppSettings.Settings("config_tipo_acceso")?.Value
        Assert.Equal("ASPX_DEFAULT_PLAN_ALIAS", If(TipoVal2 Is Nothing, Com.EstablecerTipoVal(), TipoVal2))
        Fijar(Com, "ASPX_DEFALIAS", True, "iv-user")
        Assert.Equal("ASPX_DEFALIAS", Com.EstablecerTipoVal())
        Assert.True(Com.MostarPantallaDeLogin(False))
        Fijar(Com, "ASPX_DEFAULT", False)
        Fijar(Com, "ASPX_DEFAULT_PLAN_ALIAS", False)
        ' With ASPX_DEFAULT and DEFAULT_PLAN_ALIAS both off, MostarPantallaDeLogin(False) is False
        ' even though DEFALIAS is still on. Passing True still gives True.
        Assert.False(Com.MostarPantallaDeLogin(False))
        Assert.True(Com.MostarPantallaDeLogin(True))
        Fijar(Com, "ASPX_DEFNVMODE", True, "1002")
        Assert.Equal("ASPX_DEFALIAS", Com.EstablecerTipoVal())
        Fijar(Com, "ASPX_DEFALIAS", False)
        Assert.Equal("ASPX_DEFNVMODE", Com.EstablecerTipoVal())
        ' Header alias and default user: the stored password of the user found is what validates.
        Dim Us As New cUsuario(Com.BaseDatos), Mensaje = ""
        ' The value stored with ASPX_DEFNVMODE ("1002", set at 147) is the DNI of the default
        ' user. Validating with that user's own stored password succeeds with detection off.
        Assert.True(Us.LoadXDNI(Com.Get_ConfigValue2("ASPX_DEFNVMODE")))
        Assert.True(New cLogin(Com, Nothing).ValidarLogin_XDNI(Us.DNI, Us.Password, "PLANWEB", "", "", False, False, Mensaje, "ASPX_DEFNVMODE"))
        Assert.True(Us.LoadXAlias("nuevo"))
        ' The same approach fails for the user with alias "nuevo" when validating with type
        ' "iv-user" and missing-password detection on.
        Assert.False(New cLogin(Com, Nothing).ValidarLogin_XDNI(Us.DNI, Us.Password, "PLANWEB", "", "", True, False, Mensaje, "iv-user"))
        Fijar(Com, "ASPX_DISABLED", True)
        Assert.Equal("ASPX_DISABLED", Com.EstablecerTipoVal())
    End Sub

End Class
