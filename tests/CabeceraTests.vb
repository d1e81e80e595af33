Imports System.IO
Imports System.Reflection
Imports System.Web
Imports System.Web.SessionState
Imports _Apunte

''' <summary>J31: the header (WUCCabeceraPrincipal3) on the example page, and the rules that build its tabs.</summary>
Public Class CabeceraTests

    <Fact>
    Public Sub Cabecera_PestaniasUsuarioDesconectarYLanzadores()
        Dim N = Navegador.Entrar("pepe")
        N.Get("WFEjemploControles.aspx")
        Assert.Equal(200, N.Status)
        ' Singleline lets the lazy group span line breaks, and it stops at the first closing div.
        Dim Menu = Regex.Match(N.Texto, "id=""BarraPrincipal_bloque_menuPrincipal"">(.*?)</div>", RegexOptions.Singleline).Groups(1).Value
        Assert.Contains(">Agenda</a>", Menu)
        Assert.Contains(">Recalcular</a>", Menu)
        Assert.DoesNotContain("Procesos", Menu)
        Assert.DoesNotContain("Archivo", Menu)
        Assert.Matches("id=""BarraPrincipal_CPusuario""[^>]*>José Pérez</a>", N.Texto)
        Assert.Matches("id=""BarraPrincipal_CPdesconectar""[^>]*href=""./WFAbandon.aspx""", N.Cuerpo)
        Assert.Contains(">Avisar</div>", N.Cuerpo)
        Assert.DoesNotContain(">Oculto<", N.Cuerpo)

        ' B1 emits the launcher's alert.
        N.Post("WFEjemploControles.aspx", New Dictionary(Of String, String) From {{"BarraPrincipal$BTLanzadorB1", ""}})
        Assert.Contains("alert('Lanzador ejecutado')", N.Texto)
        ' The alert must appear exactly once in the response to this post.
        N.Post("WFEjemploControles.aspx", New Dictionary(Of String, String) From {{"BarraPrincipal$BTRepActionCab3", ""}})
        Assert.Single(Regex.Matches(N.Texto, "alert\('Lanzador ejecutado'\)"))
        ' The B3 launcher answers with a redirect to WFVacia.aspx.
        N.Post("WFEjemploControles.aspx", New Dictionary(Of String, String) From {{"BarraPrincipal$BTLanzadorCabB3", ""}})
        Assert.Equal(302, N.Status)
        Assert.EndsWith("/WFVacia.aspx", N.Location)
    End Sub

    <Fact>
    Public Sub Cabecera_CargaScriptsYEstilosConElMenuFacilCerrado()
        Dim N = Navegador.Entrar("pepe")
        Dim Pagina = N.Get("WFEjemploControles.aspx")
        ' The closing quote checks that the path ends exactly there inside an attribute of the
        ' page. Each file must also be served with status 200.
        For Each Ruta In {"Js/jquery/jquery-1.12.3.min.js", "Js/twbs/bootstrap-3.3.5/dist/js/bootstrap.min.js", "Js/twbs/bootstrap-3.3.5/dist/css/bootstrap.min.css", "CssCmn/cCSS.css", "JsLibs/paginas/JSFormulario.js"}
            Assert.Contains(Ruta & """", Pagina)
            N.Get(Ruta)
            Assert.Equal(200, N.Status)
        Next
        ' The easy menu opens and closes by switching its window's display between block and none.
        ' The stylesheet starts it hidden.
        Assert.Matches("function menuFacil_Abrir\(\) \{\s*document.getElementById\('menuFacil_ventana'\).style.display = 'block';", N.Cuerpo)
        Assert.Matches("function menuFacil_Cerrar\(\) \{\s*document.getElementById\('menuFacil_ventana'\).style.display = 'none';", N.Cuerpo)
        Dim Estilos = N.Get("CssCmn/cCSS.css")
        Assert.Contains("#menuFacil_ventana { display: none; }", Estilos)
        Assert.Contains(".PWBarraCero a:empty { padding: 0 8px;", Estilos)
    End Sub

    Private Shared Function Cabecera(ByVal DNI As String) As WUCCabeceraPrincipal3
        Dim Com = NuevoComunArea()
        Com.BuscarDatosGenerales_ConPersonalId_(DNI)
        Dim C As New WUCCabeceraPrincipal3
        ' No page markup creates the private logo control here, so it is set through reflection
        ' before InicializarCabecera uses the header.
        GetType(WUCCabeceraPrincipal3).GetProperty("logo", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(C, New System.Web.UI.HtmlControls.HtmlGenericControl("div"))
        C.InicializarCabecera(Com, True)
        Return C
    End Function

    Private Shared Function Ids(ByVal Tabs As Collection) As String()
        ' Gives the tab Ids in the collection's order.
        Return Tabs.Cast(Of WUCBarraPrincipal3_Tab).Select(Function(T) T.Id).ToArray
    End Function

    <Fact>
    Public Sub Pestanias_EnSuOrdenConSusHijasYSoloLasQueElUsuarioVe()
        Dim C = Cabecera("1003")
        ' User 1003 sees seven top-level tabs in this order. Repositorio2 holds two children
        ' across its groups.
        Assert.Equal({"Inicio", "PrimerVistazo", "Organigrama", "Repositorio1", "Repositorio2", "Repositorio3", "Nuevo"}, Ids(C.Tabs))
        Assert.Equal({"Repositorio21", "Repositorio22"}, Ids(CType(C.Tabs("Repositorio2"), WUCBarraPrincipal3_Tab).HijosEnTodosLosGrupos))
        Assert.True(CType(C.Tabs("Repositorio3"), WUCBarraPrincipal3_Tab).EsAccion)
        ' After a process is added under the existing key Inicio, the tab order ends with Inicio.
        C.AddProceso_("Inicio", "Otra", "", "")
        Assert.Equal("Inicio", Ids(C.Tabs).Last)

        ' User 1002 does not see Repositorio2.
        Assert.DoesNotContain("Repositorio2", Ids(Cabecera("1002").Tabs))
        Dim Com = NuevoComunArea()
        ' Repository 4 yields Nothing. Repository 3 resolves to a form name and a button id.
        Assert.Null(Com.RepositorioXId("4", Nothing))
        Dim NB As String = "", Boton As String = ""
        Com.RepositorioXId("3", Nothing).Get_NBFormulario_And_ButtonId(NB, Boton)
        Assert.Equal({"panelcontrol.lanzadores", "B1"}, {NB, Boton})
    End Sub

    <Fact>
    Public Sub Pestanias_DeLasColeccionesDeLaSesion()
        ' Builds a bare HttpContext with an in-process session, so that the session collections
        ' can be read without a running server.
        Dim Contexto As New HttpContext(New HttpRequest("", "http://127.0.0.1/", ""), New HttpResponse(New StringWriter))
        SessionStateUtility.AddHttpSessionStateToContext(Contexto, New HttpSessionStateContainer("s", New SessionStateItemCollection, New HttpStaticObjectsCollection,
                                                                                               20, True, HttpCookieMode.UseCookies, SessionStateMode.InProc, False))
        Dim Sesion = Contexto.Session
        ' A process entry is "id|name", and "[%pipe%]" inside the name is turned into a literal
        ' pipe.
        Sesion("COLECCION_DE_PROCESOS_ABIERTOS") = New Collection From {"42|Altas[%pipe%]Bajas"}
        ' A repository entry has four pipe-separated parts, and its tab key joins the first two,
        ' as in "7|A".
        Sesion("COLECCION_DE_REPOSITORIOS_ABIERTOS") = New Collection From {"7|A|Compras|./WFRepositorioForm.aspx?id=7", "8|B|Ventas|./WFRepositorioForm.aspx?id=8"}
        Dim C = Cabecera("1003")
        C.Aniadir_procesos_desde_Variables_De_Sesion_(Sesion)
        ' With "8" passed, only entry 7 gets a tab.
        C.Aniadir_repositorios_desde_Variables_De_Sesion_(Sesion, "8")
        Dim Proceso = CType(C.Tabs("42"), WUCBarraPrincipal3_Tab)
        Assert.Equal("Altas|Bajas", Proceso.Nombre)
        Assert.Matches("^location.href='./WFProceso.aspx\?id=42&navigate=1&CRED=\w+';$", Proceso.Onclick)
        ' Skip(7) passes over the seven fixed tabs checked earlier, leaving the process tab and
        ' then the repository tab.
        Assert.Equal({"42", "7|A"}, Ids(C.Tabs).Skip(7).ToArray)
        Assert.Equal("Compras", CType(C.Tabs("7|A"), WUCBarraPrincipal3_Tab).Nombre)
    End Sub

    <Fact>
    Public Sub Calculo_DaSusFuncionesYElEjecutorRechazaLasDesconocidas()
        ' Each line of the calculation text is parsed as NAME(argument). The two valid lines
        ' become functions, and the third line is reported in MensajeError.
        Dim C As New cCalculo_ConFuncionesComoResultados("MENSAJE(Hola)" & vbLf & "IRA(./WFVacia.aspx)" & vbLf & "no es una función")
        Dim MensajeError As String = ""
        C.ActualizarResultadoCalculo(Nothing, Nothing, Nothing, MensajeError, _Comunes.CDebugItem.eTipoCodigo.OnClick, "[B1]")
        Assert.Equal({"MENSAJE(Hola)", "IRA(./WFVacia.aspx)"}, C.FuncionesResultadoCalculo.Cast(Of cFuncionResultado).Select(Function(F) F.Nombre & "(" & F.Argumento & ")").ToArray)
        Assert.Contains("no es una función", MensajeError)

        Dim Otro As New cCalculo_ConFuncionesComoResultados("BORRAR(todo)")
        Otro.ActualizarResultadoCalculo(Nothing, Nothing, Nothing, MensajeError, _Comunes.CDebugItem.eTipoCodigo.OnClick, "[B2]")
        MensajeError = ""
        ' The executor refuses the unknown BORRAR function by returning False and naming it in the
        ' message.
        Assert.False(New cEjecutorDeFuncionesResultado_Para_Usar_En_Web(NuevoComunArea(), Nothing, Nothing).EjecutarFuncionesResultado(Otro.FuncionesResultadoCalculo, MensajeError))
        Assert.Contains("BORRAR", MensajeError)
    End Sub

End Class
