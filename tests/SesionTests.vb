''' <summary>J15, J17-J20, J22, J23: the first way in (DefWSControl) and the session pages.</summary>
Public Class SesionTests

    ''' <summary>
    ''' Sent as request headers to get pages in English.
    ''' </summary>
    Private Shared ReadOnly Ingles As New Dictionary(Of String, String) From {{"Accept-Language", "en-US"}}

    <Fact>
    Public Sub DefWSControl_EntraPorAliasYDevuelveElToken()
        ' A successful entry puts OK in MiRespuesta and returns a 32-character lowercase hex token
        ' in the defwscontrol_value1 header.
        Dim N = Navegador.Entrar("pepe")
        Assert.Equal(200, N.Status)
        Assert.Matches("id=""MiRespuesta"">OK<", N.Cuerpo)
        Assert.Matches("^[0-9a-f]{32}$", N.Cabeceras("defwscontrol_value1"))
        ' The proxy's header wins over a posted field of the same name.
        Dim Campo As New Navegador
        ' WFErr.aspx then redirects, as it does for a non-superadministrator, so the session
        ' belongs to the header's user rather than the posted admin.
        Campo.Post("DefWSControl.aspx?devhtype=movil", New Dictionary(Of String, String) From {{"iv-user", "admin"}}, New Dictionary(Of String, String) From {{"iv-user", "pepe"}})
        Assert.Matches("id=""MiRespuesta"">OK<", Campo.Cuerpo)
        Campo.Get("WFErr.aspx")
        Assert.Equal(302, Campo.Status)
    End Sub

    <Fact>
    Public Sub DefWSControl_AliasDesconocido_RespondeError()
        Dim N = Navegador.Entrar("nadie")
        Assert.Equal(200, N.Status)
        Assert.Matches("id=""MiRespuesta"">ERROR<", N.Cuerpo)
        ' An unknown alias gets ERROR and no token header.
        Assert.Null(N.Cabeceras("defwscontrol_value1"))
    End Sub

    <Fact>
    Public Sub DefWSControl_SinAlias_VaAWFVaciaYWFInfoMuestraLaExcepcionUnaVez()
        Dim N As New Navegador
        ' An alias given only in the query string does not identify anyone. The resulting
        ' exception is shown on WFInfo.aspx once and is gone on the next request.
        N.Get("DefWSControl.aspx?devhtype=movil&pruebasalias=admin")
        Assert.Equal(302, N.Status)
        Assert.EndsWith("/WFVacia.aspx", N.Location)
        N.Get("WFInfo.aspx?exception=1")
        Assert.Contains("Mensaje: No se ha podido identificar al usuario entrante", N.Texto)
        N.Get("WFInfo.aspx?exception=1")
        Assert.DoesNotContain("No se ha podido identificar", N.Texto)
    End Sub

    <Fact>
    Public Sub WFInfo_MensajesCodificados()
        Dim N = Navegador.Entrar("john")
        ' Coded messages follow the session's language; an unknown code falls back to a generic
        ' error, and msj0005 is the session-ended text.
        N.Get("WFInfo.aspx?msj=msj0002")
        Assert.Contains("The search returned no results", N.Cuerpo)
        Dim Anonimo As New Navegador
        Anonimo.Get("WFInfo.aspx?msj=otra_cosa")
        Assert.Contains("Se ha producido un error no determinado", Anonimo.Texto)
        Anonimo.Get("WFInfo.aspx?msj=msj0005")
        Assert.Contains("La sesión ha finalizado", Anonimo.Texto)
    End Sub

    <Fact>
    Public Sub WFErr_SoloParaSuperadministrador_YBuscaEnElLog()
        Dim N = Navegador.Entrar("pepe")
        ' A user who is not a superadministrator is redirected away from WFErr.aspx. For the
        ' administrator, BuscarEnLog finds the lowercase log entry from an uppercase search. A
        ' start date of 2100 returns an empty Filas, and an empty hasta is accepted.
        N.Get("WFErr.aspx")
        Assert.Equal(302, N.Status)
        Assert.Contains("WFRepositorioForm.aspx", N.Location)
        Dim Admin = Navegador.Entrar("admin")
        Admin.Get("WFErr.aspx")
        Assert.Equal(200, Admin.Status)
        Assert.Contains("WFErr_txtsearch", Admin.Cuerpo)
        Admin.PostJson("WFErr.aspx/BuscarEnLog", "{""texto"":""DEFWSCONTROL.IV-USER=ADMIN"",""desde"":""01/01/2000"",""hasta"":""""}")
        Assert.Equal(200, Admin.Status)
        Assert.Contains("""mensaje"":""defwscontrol.iv-user=admin""", Admin.Cuerpo)
        Assert.Matches("""fecha"":""\d\d/\d\d/\d{4} \d\d:\d\d""", Admin.Cuerpo)
        Admin.PostJson("WFErr.aspx/BuscarEnLog", "{""texto"":""defwscontrol.iv-user=admin"",""desde"":""01/01/2100"",""hasta"":""""}")
        Assert.Contains("""Filas"":[]", Admin.Cuerpo)
    End Sub

    <Fact>
    Public Sub WFDebug_FueraDeModoDebugOSinSesion_NoSeMuestra()
        Dim N = Navegador.Entrar("admin")
        ' Even the administrator is redirected when not in debug mode; a browser with no session
        ' goes to DefaultLogic.aspx instead.
        N.Get("WFDebug.aspx")
        Assert.Equal(302, N.Status)
        Assert.Contains("WFRepositorioForm.aspx", N.Location)
        Dim Anonimo As New Navegador
        Anonimo.Get("WFDebug.aspx")
        Assert.Equal(302, Anonimo.Status)
        Assert.EndsWith("/DefaultLogic.aspx", Anonimo.Location)
    End Sub

    <Fact>
    Public Sub WFAbandon_CierraLaSesion()
        Dim N = Navegador.Entrar("admin")
        N.Get("WFAbandon.aspx")
        ' After the abandon page, WFErr.aspx treats the browser as having no session and sends it
        ' to DefaultLogic.aspx.
        Assert.Contains("window.close(); location.href=&#39;./WFInfo.aspx?msj=msj0005&#39;", N.Cuerpo)
        N.Get("WFErr.aspx")
        Assert.EndsWith("/DefaultLogic.aspx", N.Location)
    End Sub

    <Fact>
    Public Sub DefaultLogic_EnElIdiomaDelNavegador()
        Dim N As New Navegador
        ' Buttons follow the English Accept-Language, while the reconnect text added by r=1 stays
        ' in Spanish and is absent without r.
        N.Get("DefaultLogic.aspx?r=1", Ingles)
        Assert.Contains("value=""Continue""", N.Cuerpo)
        Assert.Contains("value=""Close""", N.Cuerpo)
        Assert.Contains("Volver a conectar", N.Cuerpo)
        N.Get("DefaultLogic.aspx", Ingles)
        Assert.DoesNotContain("Volver a conectar", N.Cuerpo)
    End Sub

    <Fact>
    Public Sub WFEntradaIntra_SeMuestra()
        Dim N As New Navegador
        N.Get("WFEntradaIntra.aspx")
        Assert.Equal(200, N.Status)
        Assert.Contains("id=""form1""", N.Cuerpo)
    End Sub

End Class
