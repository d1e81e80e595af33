' Builds and renders the application header as a user control. InicializarCabecera stores the
' shared cComunArea and, when tabs are on, InicializarTabs fills pTabs from repositories and
' configured pages. PintarTabs_ then renders that collection into bloque_menuPrincipal and calls
' the Aniadir* methods, which show, fill or remove each header element according to configuration
' keys. Page_PreRender finally removes whole bars that are not visible. Clicks on launchers,
' repository actions and tool tiles reach the server through hidden Button controls. Their
' handlers read pCCom and the form fields set during rendering, so InicializarCabecera must run
' before any other member that dereferences pCCom.
Imports System.Collections.Generic
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports _Apunte
Imports _Comunes
Imports _UtilWS
Imports SaludMadridLDAP

Partial Public Class WUCCabeceraPrincipal3
    Inherits System.Web.UI.UserControl

    ''' <summary>
    ''' Shared context for the whole control. Most methods dereference it without a check, so it
    ''' must be set through InicializarCabecera before rendering or handling events.
    ''' </summary>
    Protected pCCom As cComunArea = Nothing
    Protected pTexto As String = String.Empty
    Protected pInfoLogin As String = String.Empty
    ''' <summary>
    ''' Not read or written anywhere else in this class.
    ''' </summary>
    Protected pRepositorios As New Collection

    ''' <summary>
    ''' Keyed Collection of WUCBarraPrincipal3_Tab. It is created by InicializarTabs and stays
    ''' Nothing until then, so AddProceso_ silently does nothing before it exists. Keys are the tab
    ''' ids, for example "Inicio" or "Repositorio" plus the repository id.
    ''' </summary>
    Protected pTabs As Collection = Nothing
    Protected pTabSeleccionado As String = String.Empty
    ''' <summary>
    ''' Backing value for Desconectar. Its setter also switches the disconnect link between inline
    ''' and hidden.
    ''' </summary>
    Protected pDesconectar As Boolean = True
    Protected pAvisos As New Collection
    ''' <summary>
    ''' Public flag with no reader in this class.
    ''' </summary>
    Public MostrarAviso_NuevoSinLeer As Boolean = False

    Public pMostrarBusqueda As Boolean = True
    Public pMostrarIdioma As Boolean = True
    Public pMostrarUsuario As Boolean = True
    Public pMostrarMenu As Boolean = True
    Public pMostrarPendientes As Boolean = True
    Public pMostrarAvisos As Boolean = True
    ''' <summary>
    ''' When False, InicializarTabs builds nothing and PintarTabs_ returns at once, so the header
    ''' has no menu at all.
    ''' </summary>
    Protected pMostrarTabs As Boolean = True

    Public pTituloContenido As String = String.Empty
    ''' <summary>
    ''' List of cMemoriaNodo shown as breadcrumbs by AniadirTitulo. The last node is rendered as
    ''' plain text and the earlier ones as optional links.
    ''' </summary>
    Protected pMigasDePan As ArrayList = Nothing
    Protected pConArbol As Boolean = False

    ''' <summary>
    ''' Form loaded by AniadirLanzadores and read back by BtnLanzador_Click for buttons whose ID
    ''' starts with "BTLanzador". It holds a value only if AniadirLanzadores ran earlier in the same
    ''' request.
    ''' </summary>
    Protected pFormularioLanzadores As cCatalogFormulario = Nothing
    Protected pFormularioCabecera As cCatalogFormulario = Nothing
    ''' <summary>
    ''' When set, BtnLanzador_Click runs the result functions through a form-bound executor built on
    ''' this control form instead of the plain web executor.
    ''' </summary>
    Public CFParaElmentosModales As cControlFormulario = Nothing

    ''' <summary>
    ''' Inicializa la cabecera de la web
    ''' </summary>
    ''' <param name="aCom"></param>
    ''' <remarks></remarks>
    Public Sub InicializarCabecera(ByVal aCom As _Apunte.cComunArea, ByVal Tabsvisibles As Boolean)
        ' Reference comparison: passing the same cComunArea again is a no-op, so neither the tabs
        ' nor the visibility flag are rebuilt. A different instance replaces the context and
        ' rebuilds the tabs.
        If pCCom Is aCom Then
            Exit Sub
        End If

        ' Stored before InicializarTabs runs, because that method exits when pCCom is Nothing or
        ' pMostrarTabs is False.
        pCCom = aCom
        pMostrarTabs = Tabsvisibles

        If pMostrarTabs Then
            InicializarTabs()
        End If
    End Sub


    Public Property TituloContenido() As String
        Get
            Return pTituloContenido
        End Get
        Set(ByVal value As String)
            pTituloContenido = value
        End Set
    End Property

    Public Property MigasDePan() As ArrayList
        Get
            Return pMigasDePan
        End Get
        Set(ByVal value As ArrayList)
            pMigasDePan = value
        End Set
    End Property

    Public Property ConArbol() As Boolean
        Get
            Return pConArbol
        End Get
        Set(ByVal value As Boolean)
            pConArbol = value
        End Set
    End Property

    Public Property MostrarBusqueda() As Boolean
        Get
            Return pMostrarBusqueda
        End Get
        Set(ByVal value As Boolean)
            pMostrarBusqueda = value
            ' The setter changes the rendered style immediately. Removing "display" falls back to
            ' the stylesheet, while False forces display:none on the search cell.
            If pMostrarBusqueda Then
                CPTDbusqueda.Style.Remove("display")
            Else
                CPTDbusqueda.Style("display") = "none"
            End If
        End Set
    End Property

    Public Property MostrarAvisos() As Boolean
        Get
            Return pMostrarAvisos
        End Get
        Set(ByVal value As Boolean)
            pMostrarAvisos = value
            If pMostrarAvisos Then
                avisos.Style.Remove("display")
            Else
                avisos.Style("display") = "none"
            End If
        End Set
    End Property

    Public Property MostrarMenu() As Boolean
        Get
            Return pMostrarMenu
        End Get
        Set(ByVal value As Boolean)
            pMostrarMenu = value
            If pMostrarMenu Then
                CPTDmenufacil.Style.Remove("display")
            Else
                CPTDmenufacil.Style("display") = "none"
            End If
        End Set
    End Property

    Public Property TabSeleccionado() As String
        Get
            Return pTabSeleccionado
        End Get
        Set(ByVal value As String)
            pTabSeleccionado = value
        End Set
    End Property
    Public Property Desconectar() As Boolean
        Get
            Return pDesconectar
        End Get
        Set(ByVal value As Boolean)
            pDesconectar = value
            ' IIf evaluates both branches and returns Object, which is converted to the style
            ' string. True gives "inline" and False gives "none".
            CPdesconectar.Style("display") = IIf(pDesconectar, "inline", "none")
        End Set
    End Property

    ''' <summary>
    ''' Exposes the disconnect anchor so the hosting page can change it. AniadirBotonDesconectar can
    ''' still detach the anchor from barraCero when logout is disabled.
    ''' </summary>
    Public ReadOnly Property LinkButton_Desconectar() As HtmlControls.HtmlAnchor
        Get
            Return CPdesconectar
        End Get

    End Property

    Public ReadOnly Property LinkButton_Ayuda() As HtmlControls.HtmlAnchor
        Get
            Return CPayuda
        End Get
    End Property



    ''' <summary>
    ''' Container that PintarTabs_ clears and passes to generarHtmlMenu_. Content added here by a
    ''' caller before PintarTabs_ runs is lost.
    ''' </summary>
    Public ReadOnly Property Div_Tabs() As HtmlControls.HtmlGenericControl
        Get
            Return Me.bloque_menuPrincipal
        End Get
    End Property


    ''' <summary>
    ''' Retorna el contener controlador de la cabecera donde se pueden meter controles para ponerle normativa
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ContenedorParaBotonesAdicionales() As Control
        Get
            ' botonesMenu is returned as a plain Control so pages can append their own buttons to
            ' the header.
            Return botonesMenu
        End Get
    End Property

    Public ReadOnly Property ContenedorPrimeraBarra() As HtmlControls.HtmlGenericControl
        Get
            Return primeraBarra
        End Get
    End Property

    Public ReadOnly Property ContenedorBarraCero() As HtmlControls.HtmlGenericControl
        Get
            Return barraCero
        End Get
    End Property

    Protected Sub Page_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender
        ' Without a context there are no visibility rules to apply, so both bars stay as rendered.
        If pCCom Is Nothing Then Exit Sub

        ' The bar is hidden and also removed from the control tree, so none of its children,
        ' including launchers, login and tools, are rendered.
        If Not pCCom.EsVisible("CABECERA_BARRA0") Then
            barraCero.Style("display") = "none"
            Me.WUCBarraPrincipal2Div1.Controls.Remove(Me.barraCero)
        End If
        ' Same treatment for the main bar. These removals happen at PreRender, after all the
        ' Aniadir* methods have filled the bars.
        If Not pCCom.EsVisible("CABECERA_BARRA_PRINCIPAL") Then
            Me.primeraBarra.Style("display") = "none"
            WUCBarraPrincipal2Div1.Controls.Remove(primeraBarra)
        End If
    End Sub

    ''' <summary>
    ''' Sigue el cascararón de la cabecera Bootstrp 3.0
    ''' 
    ''' El planteamiento Anterior era enviar los botones. La barra se configuraba en _configuración.ini
    ''' 
    ''' 
    ''' 
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub InicializarTabs()
        ' Both guards make this safe to call directly. Without a context or with tabs off, pTabs
        ' keeps its previous value, which may be Nothing.
        If pCCom Is Nothing Then Exit Sub
        If Not pMostrarTabs Then Exit Sub

        ' A fresh collection on each call, so tabs added earlier through AddProceso_ are
        ' discarded.
        pTabs = New Collection

        'Control de errores de tabs. Creo una colección de errores para que no se pare al detectar el primer error y
        'se visualice el primero, el segundo, ....
        Dim ColeccionDeErrores As New System.Collections.Generic.List(Of String)

        ' Tab order follows the order of the Add calls. Development repositories come first, then
        ' Inicio, Primer vistazo and Organigrama (each only with a logged user and its visibility
        ' key), then the project repositories, and Nuevo last.
        _estructurasAMenu(pCCom.RepositoriosDeDesarrollo, Nothing, ColeccionDeErrores)
        ' Each fixed page tab also registers its URL with
        ' AniadirURLHabitualParaControlDeCredenciales, so the page URL is registered exactly when
        ' its tab is shown.
        If pCCom.EsVisible("PAGINA_INICIO") AndAlso pCCom.ConUsuario Then
            pTabs.Add(New WUCBarraPrincipal3_Tab("Inicio", pCCom.GetWord("¬Inicio", Nothing), "location.href='./WFInicioForm.aspx'", String.Empty), "Inicio")
            pCCom.AniadirURLHabitualParaControlDeCredenciales("./WFInicioForm.aspx")
        End If
        If pCCom.EsVisible("PAGINA_PRIMER_VISTAZO") AndAlso pCCom.ConUsuario Then
            pTabs.Add(New WUCBarraPrincipal3_Tab("PrimerVistazo", pCCom.GetWord("¬Primer vistazo", Nothing), "location.href='./WFPrimerVistazoForm.aspx'", String.Empty), "PrimerVistazo")
            pCCom.AniadirURLHabitualParaControlDeCredenciales("./WFPrimerVistazoForm.aspx")
        End If
        If pCCom.EsVisible("PAGINA_ORGANIGRAMA") AndAlso pCCom.ConUsuario Then
            pTabs.Add(New WUCBarraPrincipal3_Tab("Organigrama", pCCom.GetWord("¬Organigrama", Nothing), "location.href='./WFOrganigramaForm.aspx'", String.Empty), "Organigrama")
            pCCom.AniadirURLHabitualParaControlDeCredenciales("./WFOrganigramaForm.aspx")
        End If
        ' Project repositories are converted only when PAGINA_REPOSITORIO is visible. Development
        ' repositories above are converted regardless of visibility keys.
        If pCCom.EsVisible("PAGINA_REPOSITORIO") Then
            _estructurasAMenu(pCCom.RepositoriosDelProyecto, Nothing, ColeccionDeErrores) 'parametro de error
        End If

        ' The Nuevo tab also needs a non-Nothing RepositoriosDelProyecto. Within this method it is
        ' tested only here, although the call above passes it without a check.
        If pCCom.EsVisible("PRIMERVISTAZO_NEW") AndAlso pCCom.ConUsuario AndAlso pCCom.RepositoriosDelProyecto IsNot Nothing Then
            pTabs.Add(New WUCBarraPrincipal3_Tab("Nuevo", pCCom.GetWord("¬Nuevo", Nothing), "location.href='./WFNuevoSeleccion.aspx'", String.Empty), "Nuevo")
            pCCom.AniadirURLHabitualParaControlDeCredenciales("./WFNuevoSeleccion.aspx")
        End If

        'Si hay errores los muestro
        If ColeccionDeErrores.Count > 0 Then
            ' Errors from _estructurasAMenu are collected rather than thrown. One broken
            ' repository therefore drops only its own tab, and a single alert lists every failure,
            ' one line per repository.
            Dim msg As New Text.StringBuilder(pCCom.GetWord("¬Error en la carga de apartados", Nothing) & vbCrLf)
            For Each elemento As String In ColeccionDeErrores
                msg.AppendLine(elemento)
            Next
            ' The alert text is the localised heading followed by each collected
            ' "[id]name:message" line.
            cUtilMisc.LogErrorYAlert(Me, msg.ToString, pCCom, String.Empty, Page, "MyBody")
        End If

        ' The logo appears only when CONFIG_LOGO is enabled and has a non-empty value. In every
        ' other case the logo container is hidden.
        If pCCom.Habilitado("CONFIG_LOGO") Then
            Dim Urllogo As String
            Urllogo = pCCom.Get_ConfigValue2("CONFIG_LOGO")

            ' The configured value is converted by cAppIco.UrlIcoXUrlConfig into the URL used for
            ' both the img src and the collapse button background.
            If Not cUtilCadena.IsNull(Urllogo) Then
                Urllogo = cAppIco.UrlIcoXUrlConfig(Urllogo, pCCom)

                ' The nesting is LogoDvV > LogoDvH > LogoImg. The fixed IDs become part of each
                ' control's client id under this control.
                Dim imgControl As New HtmlControls.HtmlGenericControl("img")
                Dim divVControl As New HtmlControls.HtmlGenericControl("div")
                Dim divHControl As New HtmlControls.HtmlGenericControl("div")

                divVControl.ID = "LogoDvV"
                divHControl.ID = "LogoDvH"
                imgControl.ID = "LogoImg"

                divVControl.Controls.Add(divHControl)
                divHControl.Controls.Add(imgControl)


                imgControl.Attributes("src") = Urllogo
                Me.logo.Controls.Add(divVControl)
                ' The trailing semicolon is part of the stored style value. The same URL also
                ' becomes the background of the button that shows the main menu.
                Me.bloque_menuPrincipal_DspButton.Style("background-image") = "url(" & Urllogo & ");"
            Else
                Me.logo.Style("display") = "none"
            End If
        Else
            Me.logo.Style("display") = "none"
        End If

        ' Runs after the main logo block, so when both keys are enabled the mini logo overwrites
        ' the button background set above.
        If pCCom.Habilitado("CONFIG_LOGO_MINI") Then
            Dim UrllogoMini As String
            UrllogoMini = pCCom.Get_ConfigValue2("CONFIG_LOGO_MINI")
            UrllogoMini = cAppIco.UrlIcoXUrlConfig(UrllogoMini, pCCom)

            ' Unlike the main logo, the mini logo URL is not checked for emptiness before it is
            ' used.
            Me.bloque_menuPrincipal_DspButton.Style("background-image") = "url(" & UrllogoMini & ");"
        End If

    End Sub

    ''' <summary>
    ''' Añade un proceso al menú superior
    ''' </summary>
    ''' <param name="Id"></param>
    ''' <param name="Nombre"></param>
    ''' <param name="Tooltip"></param>
    ''' <param name="Onclick"></param>
    ''' <remarks></remarks>
    Public Sub AddProceso_(ByVal Id As String, ByVal Nombre As String, ByVal Tooltip As String, ByVal Onclick As String, Optional ByVal UrlIcono As String = "")
        ' Tabs can only be added after InicializarTabs has created pTabs. Before that, or without
        ' a context, the call is ignored.
        If pCCom Is Nothing Then Exit Sub

        If pTabs IsNot Nothing Then
            ' Collection.Add throws on a duplicate key, so an existing tab with the same Id is
            ' removed first. The new tab then goes to the end of the collection rather than taking
            ' the old position.
            If pTabs.Contains(Id) Then
                pTabs.Remove(Id)
            End If

            ' Tooltip and Onclick are passed in the constructor's order, which differs from this
            ' method's parameter order. UrlIcono is not used.
            pTabs.Add(New WUCBarraPrincipal3_Tab(Id, Nombre, Onclick, Tooltip), Id)
        End If

    End Sub

    Public ReadOnly Property Tabs() As Collection
        Get
            Return pTabs
        End Get
    End Property

    Protected Sub btnMenuFacil_Click(sender As Object, e As EventArgs)
        ' The CommandArgument holds the menu fácil button Id, which AniadirMenuFacil set when it
        ' created this LinkButton.
        Dim ArgumentoComando As String = DirectCast(sender, LinkButton).CommandArgument

        ' An empty argument or "-1" means there is no button to run, so the click is ignored.
        If cUtilCadena.IsNull(ArgumentoComando) OrElse ArgumentoComando = "-1" Then
            Exit Sub
        End If
        Dim pCom As cComunArea = CType(HttpContext.Current.Session("VariablesGlobales"), cComunArea)
        ' The context is read from the session key "VariablesGlobales", not from pCCom, so this
        ' handler works even when the header was not initialised in this request. CInt throws if
        ' the argument is not numeric.
        Dim ElementoMenuFacil As MenuFacilElementoBoton = pCom.MiMenuFacil.Boton(CInt(ArgumentoComando))
        ' The button's database is reopened if closed, used by EjecutarBotonDeUnFormulario_ and
        ' closed again right after, before the result functions run.
        If ElementoMenuFacil.PrimerVistazoAtributo.BaseDatos.Estado = System.Data.ConnectionState.Closed Then
            ElementoMenuFacil.PrimerVistazoAtributo.MiCom.Reabrir()
        End If
        ' Runs the plan button identified by its Id, IdFormulario and IdPadre. The returned
        ' calculation carries the result functions that are executed next.
        Dim r As cCalculo_ConFuncionesComoResultados = cCatalogFormulario.EjecutarBotonDeUnFormulario_(pCom, ElementoMenuFacil.BotonPlan.Id.ToString, ElementoMenuFacil.BotonPlan.IdFormulario, ElementoMenuFacil.BotonPlan.IdPadre.ToString, False, "", Nothing, Nothing)
        ElementoMenuFacil.PrimerVistazoAtributo.BaseDatos.Cerrar()
        ' The result functions are executed against the page. sError receives any message, but it
        ' is not shown here.
        Dim vFunc As New cEjecutorDeFuncionesResultado_Para_Usar_En_Web(pCom, Page, Nothing)
        Dim sError As String = String.Empty
        vFunc.EjecutarFuncionesResultado(r.FuncionesResultadoCalculo, sError)
    End Sub


    ''' <summary>
    ''' Returns whether the key is enabled. When it is not, the control is hidden and its children
    ''' are cleared, so callers can also detach it from its parent.
    ''' </summary>
    Protected Function pPonerVisible_(ByVal Clave_Visibilidad As String, ByRef Control As HtmlControls.HtmlControl) As Boolean
        If pCCom.Habilitado(Clave_Visibilidad) Then
            Control.Style("display") = "inline"
            Return True
        Else
            Control.Style("display") = "none"
            ' Clearing the children means a hidden element renders no nested content even if its
            ' style were changed later.
            Control.Controls.Clear()
            Return False
        End If
    End Function

    Protected ReadOnly Property MostrarMenuSiempre() As Boolean
        Get
            ' Configuration boolean, default True when the key is missing. When True, PintarTabs_
            ' renders the menu even with a single tab.
            Return pCCom.Get_ConfigValue2BoolValue("CONFIG_CABECERA_MISC", True)
        End Get
    End Property

    ''' <summary>
    ''' Pinta los tabs del menu principal
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub PintarTabs_(ByVal ProcesoEnVentanaNueva As Boolean, ByVal IdInfoTocado As String)
        ' With tabs off nothing in the header is filled. Even the user name, the title and the
        ' title area are left as they are.
        If Not pMostrarTabs Then Exit Sub

        Try
            'Creo el menu según la antigua configuración ya que existen repositorios con submenus que es imposible
            'de pasarlo al nuevo estilo de cabeceras
            bloque_menuPrincipal.Controls.Clear()
            ' The block highlight CSS is refreshed on every render. It depends only on
            ' pCCom.ResaltarBloques and the XML schema version.
            AniadirResaltarBloques()

            ' A process opened in a new window gets a reduced header: user name, application title
            ' and the single-window layout, without menu, launchers or tools.
            If Not ProcesoEnVentanaNueva Then
                Dim ContenedorMenu As HtmlControls.HtmlGenericControl = Nothing
                If pMostrarTabs Then
                    ' The menu is rendered when there is more than one tab, when
                    ' MostrarMenuSiempre is set, or when the only tab has children. For example,
                    ' one tab with three children is rendered as a menu, while one childless tab
                    ' with CONFIG_CABECERA_MISC false is not.
                    If pTabs.Count > 1 Or MostrarMenuSiempre Or (pTabs.Count = 1 AndAlso CType(pTabs(1), WUCBarraPrincipal3_Tab).HijosEnTodosLosGrupos IsNot Nothing AndAlso CType(pTabs(1), WUCBarraPrincipal3_Tab).HijosEnTodosLosGrupos.Count > 0) Then
                        ' The renderer is chosen by GetApropitate_cCabBarraRepositorio from the
                        ' context, page, touched item id and this control's ID.
                        Dim c As cCabBarraRepositorio = cCabBarraRepositorio.GetApropitate_cCabBarraRepositorio(pCCom, Page, IdInfoTocado, Me.ID)
                        Dim ListaMenu As New List(Of WUCBarraPrincipal3_Tab)
                        For Each Pestania As WUCBarraPrincipal3_Tab In pTabs
                            ListaMenu.Add(Pestania)
                        Next
                        ContenedorMenu = Me.bloque_menuPrincipal
                        ' The tabs are copied into a typed list in collection order and rendered
                        ' into bloque_menuPrincipal with the selected tab id. The last two
                        ' arguments are 0 and 10.
                        c.generarHtmlMenu_(Me.ID, Me.TabSeleccionado, ListaMenu, ContenedorMenu, 0, 10)
                    Else
                        ' The span is never attached to the page. In this branch
                        ' bloque_menuPrincipal simply stays empty after the Clear above.
                        ContenedorMenu = New HtmlControls.HtmlGenericControl("span")
                    End If
                Else
                    ContenedorMenu = New HtmlControls.HtmlGenericControl("span")
                End If

                Me.AniadirNombreUsuario()
                Me.AniadirTituloDeAplicacion()
                Me.AniadirMenuFacil()
                Me.AniadirAvisos()
                ' Avisos is hidden and removed from this control right after AniadirAvisos fills
                ' it. AniadirAvisos still configures DivKeepAlive, which is handled separately.
                Me.avisos.Style("display") = "none"
                Me.Controls.Remove(avisos)
                ' The order of these calls matters where they share barraCero. Each one may remove
                ' its own element from that bar, and the launchers for
                ' CONFIG_PANELCONTROL_CABECERA are appended to barraCero last.
                Me.AniadirBtnTools()
                Me.AniadirLoginDev()
                Me.AniadirLanzadores() 'Cambiar modo de inicialización
                Me.AniadirMenuDeAyuda()
                Me.AniadirBotonDesconectar()

                'ELIMINAR EL BUSCADOR
                Me.Controls.Remove(CPTDbusqueda)
                ' Header launchers are appended to the end of barraCero, after every fixed element
                ' prepared above.
                Me.AniadirLanzadoresCabecera() 'Cambiar modo de inicialización
            Else
                ' The single-window path calls PonerModoProcesoVentanaNueva after the name and
                ' title are filled. That method clears barraCero and re-adds only CPusuario.
                Me.AniadirNombreUsuario()
                AniadirTituloDeAplicacion()
                Me.PonerModoProcesoVentanaNueva()
            End If

            ' The content title and breadcrumbs are built on both paths.
            Me.AniadirTitulo()
        Catch ex As Exception
            ' Any exception during rendering is logged and alerted instead of failing the page.
            ' Header parts rendered before the failure stay in place.
            cUtilMisc.LogExcepcionYAlert(Me, ex, pCCom, "PintarTabs", Page, "MyBody")
        End Try

    End Sub

    ''' <summary>
    ''' Añade los elementos que almacene la variable global ¬COLECCION_DE_PROCESOS_ABIERTOS¬. esta carga las querys del acceso rápido
    ''' </summary>
    ''' <param name="Session"></param>
    ''' <remarks></remarks>
    Public Sub Aniadir_procesos_desde_Variables_De_Sesion_(ByRef Session As System.Web.SessionState.HttpSessionState) 'Como entradas al menú principal
        ' Each session entry is a "|"-separated string: id, optional description and optional
        ' onclick. A missing session key adds nothing.
        Dim ProcesosAbiertos As Collection = CType(Session("COLECCION_DE_PROCESOS_ABIERTOS"), Collection)
        If ProcesosAbiertos Is Nothing Then Exit Sub
        Dim Url, Entrada As String
        Dim SessionParts() As String
        Dim IdProceso As String = String.Empty
        Dim desc As String = String.Empty
        Dim Onclick As String = String.Empty

        For Each Entrada In ProcesosAbiertos
            If Entrada Is Nothing Then Continue For
            ' Example: "P7|Ventas[%pipe%]2" gives IdProceso "P7" and desc "Ventas|2". The [%pipe%]
            ' marker lets a description contain the separator.
            SessionParts = Entrada.Split("|".ToCharArray)
            IdProceso = ""
            desc = ""
            Onclick = ""
            ' Split always returns at least one element, so the id is the whole entry when there
            ' is no "|".
            If SessionParts.Length > 0 Then IdProceso = SessionParts(0)
            If SessionParts.Length > 1 Then
                desc = SessionParts(1)
            Else
                ' Without a description the id doubles as the label and tooltip.
                desc = IdProceso
            End If

            ' The marker is restored only in the description. An onclick from the third part is
            ' used exactly as stored.
            desc = desc.Replace("[%pipe%]", "|")



            ' For "P7" the URL is "./WFProceso.aspx?id=P7&navigate=1". A credential is created for
            ' it even when a custom onclick is used.
            Url = "./WFProceso.aspx?id=" & IdProceso & "&navigate=1"
            Me.pCCom.CrearCredencial(Url, "")

            ' A stored third part replaces the default navigation script. Otherwise the tab
            ' navigates to the WFProceso URL built above.
            If SessionParts.Length > 2 Then
                Onclick = SessionParts(2)
            Else
                Onclick = "location.href='" & Url & "';"
            End If

            ' Goes through AddProceso_, so an entry whose id matches an existing tab replaces that
            ' tab. Nothing is added before InicializarTabs has created pTabs.
            AddProceso_(IdProceso, desc, desc, Onclick, "")

        Next
    End Sub

    ''' <summary>
    ''' Añade los elementos que almacene la variable global ¬COLECCION_DE_REPOSITORIOS_ABIERTOS¬, carga directamente los repositorios.
    ''' </summary>
    ''' <param name="Session"></param>
    ''' <remarks></remarks>
    Public Sub Aniadir_repositorios_desde_Variables_De_Sesion_(ByRef Session As System.Web.SessionState.HttpSessionState)
        Aniadir_repositorios_desde_Variables_De_Sesion_(Session, Nothing)
    End Sub

    ''' <summary>
    ''' Añade los elementos que almacene la variable global ¬COLECCION_DE_REPOSITORIOS_ABIERTOS¬, carga directamente los repositorios.
    ''' </summary>
    ''' <param name="Session"></param>
    ''' <remarks></remarks>
    Public Sub Aniadir_repositorios_desde_Variables_De_Sesion_(ByRef Session As System.Web.SessionState.HttpSessionState, ByVal RepositorioActivo As String)
        ' Entries are "id|clave|nombre|url". Example: "R3|K1|Informes|./WFx.aspx" adds a tab keyed
        ' "R3|K1", labelled "Informes", that navigates to ./WFx.aspx.
        Dim RepositoriosAbiertos As Collection = CType(Session("COLECCION_DE_REPOSITORIOS_ABIERTOS"), Collection)
        If RepositoriosAbiertos Is Nothing Then Exit Sub
        Dim Entrada, Onclick, Clave, Nombre, Url As String
        Dim SessionParts() As String
        Dim IdRepositorio As String = String.Empty

        For Each Entrada In RepositoriosAbiertos
            If Entrada Is Nothing Then Continue For
            SessionParts = Entrada.Split("|".ToCharArray)
            IdRepositorio = ""
            Clave = ""
            Nombre = ""
            Url = ""
            If SessionParts.Length > 0 Then
                IdRepositorio = SessionParts(0)

            End If
            ' The repository currently open is skipped. With Nothing, as passed by the
            ' one-argument overload, an entry is skipped only when its id is also empty.
            If IdRepositorio = RepositorioActivo Then
                Continue For
            End If
            ' Missing parts fall back: the clave becomes empty, the name becomes the id, and the
            ' URL becomes empty, which yields location.href=''.
            If SessionParts.Length > 1 Then
                Clave = SessionParts(1)
            End If
            If SessionParts.Length > 2 Then
                Nombre = SessionParts(2)
            Else
                Nombre = IdRepositorio
            End If
            If SessionParts.Length > 3 Then
                Url = SessionParts(3)
            End If

            ' The name is unescaped only after it has been used as a fallback, so a fallback id
            ' keeps any [%pipe%] text unchanged.
            Nombre = Nombre.Replace("[%pipe%]", "|")
            pCCom.CrearCredencial(Url, "")

            Onclick = "location.href='" & Url & "';"


            ' The key joins id and clave with "|", so the same repository opened with two
            ' different claves gives two separate tabs.
            AddProceso_(IdRepositorio & "|" & Clave, Nombre, Nombre, Onclick, "")

        Next
    End Sub

    ''' <summary>
    ''' Añade el nombre de usuario en el menú principal
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub AniadirNombreUsuario()
        Dim NombreUsuario As String

        ' pPonerVisible_ hides and clears CPusuario when the key is disabled, but the account info
        ' below is still prepared.
        If pPonerVisible_("CONFIG_CABECERATAB_NOMBREUSUARIO", Me.CPusuario) Then
            NombreUsuario = pCCom.Get_ConfigValue2("CONFIG_CABECERATAB_NOMBREUSUARIO")
            ' An empty configured value shows the user's own name. Any other value is passed
            ' through GetWord and shown instead.
            If cUtilCadena.IsNull(NombreUsuario) Then
                NombreUsuario = pCCom.MiNombre
            Else
                NombreUsuario = pCCom.GetWord(NombreUsuario, Nothing)
            End If

            CPusuario.InnerText = NombreUsuario
        End If
        Me.AniadirInformacionDeLaCuenta()
    End Sub

    Public Sub AniadirInformacionDeLaCuenta()
        Dim MuestraInfo As Boolean = pCCom.Habilitado("CONFIG_CABECERATAB_ACCOUNTINFO")

        ' When account info is on but the name key is off, CPusuario is shown again with empty
        ' text, leaving a clickable element for the info dialog.
        If MuestraInfo Then
            If Not pCCom.Habilitado("CONFIG_CABECERATAB_NOMBREUSUARIO") Then
                Me.CPusuario.Style.Remove("display")
                Me.CPusuario.InnerText = String.Empty
            End If
            ' Only culture and time zone set this flag. The language line added in the else branch
            ' is not enough on its own to keep the dialog.
            Dim HayAlgoQueMostrar As Boolean = False
            DivUserInfo_Close.Attributes("title") = pCCom.GetWord("¬Cerrar", Nothing)
            DivUserInfo_Titulo.InnerText = pCCom.GetWord(pCCom.MiNombre, Nothing)
            DivUserInfo_body.InnerText = String.Empty
            DivUserInfo_body.Controls.Clear()


            ' Either culture or language is listed, never both: culture when CONFIG_CULTURA is
            ' enabled, the language name otherwise.
            If pCCom.Habilitado("CONFIG_CULTURA") Then
                DivUserInfo_body.Controls.Add(pAniadirNombreUsuario_AuxInfo("¬Cultura", cUtilCulture.GetCultureNameXCode(pCCom.MiEmpleadoObject.CultureInfo.Name)))
                HayAlgoQueMostrar = True
            Else
                DivUserInfo_body.Controls.Add(pAniadirNombreUsuario_AuxInfo("¬Idioma", cUtilCulture.GetLanguajeNameXCode(pCCom.MiEmpleadoObject.Idioma)))
            End If

            If pCCom.Habilitado("CONFIG_TIMEZONE") Then
                DivUserInfo_body.Controls.Add(pAniadirNombreUsuario_AuxInfo("¬Huso horario", pCCom.MiEmpleadoObject.TimeZone.Descripcion))
                HayAlgoQueMostrar = True
            End If

            ' DivUserInfo is detached from barraCero in every case. The modal attributes below
            ' target it through the client id "#BarraPrincipal_DivUserInfo".
            barraCero.Controls.Remove(Me.DivUserInfo)
            ' With something to show, clicking the user name opens the modal. Without it, the
            ' dialog is also removed from this control.
            If HayAlgoQueMostrar Then
                Me.CPusuario.Attributes("data-target") = "#BarraPrincipal_DivUserInfo"
                Me.CPusuario.Attributes("data-toggle") = "modal"
                Me.CPusuario.Style("cursor") = "pointer"
            Else
                ' Nothing beyond the language line would be shown, so the dialog is removed from
                ' this control's children.
                Controls.Remove(Me.DivUserInfo)
            End If
        Else
            Controls.Remove(Me.DivUserInfo)
        End If
    End Sub

    Private Function pAniadirNombreUsuario_AuxInfo(ByVal Titulo As String, ByVal valor As String) As HtmlControls.HtmlGenericControl
        ' Builds one info row: a PWLabel div with the title and a plain div with the value.
        Dim vD As New HtmlControls.HtmlGenericControl("div")
        vD.Attributes("class") = " info "
        ' Both strings go through GetWord and are then HTML-encoded, because they are inserted
        ' with InnerHtml rather than InnerText.
        Titulo = cUtilCadena.Str2InnerHtmlEncode(pCCom.GetWord(Titulo, Nothing))
        valor = cUtilCadena.Str2InnerHtmlEncode(pCCom.GetWord(valor, Nothing))

        vD.InnerHtml = String.Format("<div class='{0}'>{1}</div><div>{2}</div>", " PWLabel ", Titulo, valor)
        Return vD
    End Function

    Public Sub AniadirLoginDev()
        ' The developer login appears only when CONFIG_DESARROLLO is enabled and development is
        ' active. Otherwise its link, dialog and script are all removed from barraCero. Both
        ' operands of And are evaluated.
        If pCCom.Habilitado("CONFIG_DESARROLLO") And pCCom.DesarrolloActivo Then
            Me.CPLoginDev.Title = pCCom.GetWord("¬Habilitar repositorio de desarrollo", String.Empty)
            If pCCom.DesarrolloActivo Then
                DivLoginDev_titulo.InnerText = pCCom.GetWord("¬Login de usuario", Nothing)
                Me.CPLoginDev.Attributes("title") = pCCom.GetWord("¬Login de usuario", Nothing)
                Me.CPLoginDev.InnerText = pCCom.MiDesarrollador.Nombre
                Me.DivLoginDev_info.InnerText = pCCom.MiDesarrollador.Nombre
            End If
            'Formulario de desarrollador
            Dim Titulo As String = pCCom.GetWord("¬Login de desarrollador", Nothing)
            DivLoginDev_close.Attributes("title") = pCCom.GetWord("¬Cerrar", Nothing)
            DivLoginDev_usuario.Attributes("class") = " form-control PWTextBox "
            DivLoginDev_usuario.Attributes("placeholder") = pCCom.GetWord("¬Usuario", Nothing)
            ' Input lengths come from configuration, with 16 characters as the default for both
            ' user and password.
            DivLoginDev_usuario.MaxLength = pCCom.Get_ConfigValue2LongValue("LOGIN_MAXCHARLOGIN", 16)


            DivLoginDev_pass.Attributes("class") = " form-control PWTextBox "
            DivLoginDev_pass.Attributes("placeholder") = pCCom.GetWord("¬Password", Nothing)
            DivLoginDev_pass.MaxLength = pCCom.Get_ConfigValue2LongValue("LOGIN_MAXCHARPASSWORD", 16)


            ' With a user already logged in, a button to disconnect that user is added. Its label
            ' ends with the user's alias in brackets.
            If pCCom.DesarrolloActivo And pCCom.ConUsuario Then
                Me.DivLoginDev_Disconnect.Style("display") = "inline"
                Dim bt As New Button
                bt.CssClass = " btn btn-default PWButton "
                bt.Text = pCCom.GetWord("¬Desconectar usuario", Nothing) & " [" & pCCom.MiEmpleadoObject.NbAlias & "]"
                DivLoginDev_Disconnect.Controls.Add(bt)
                ' The handler is attached to a button created at render time. Its Click fires on
                ' postback only if this same path recreates the button before events are raised.
                AddHandler bt.Click, AddressOf DivLoginDev_submit_DesconectarUs
            End If
            DivLoginDev_submit.CssClass &= " btn btn-default PWButton "
            DivLoginDev_submit.Text = pCCom.GetWord("¬Aceptar", Nothing)
        Else
            Me.barraCero.Controls.Remove(Me.CPLoginDev)
            Me.barraCero.Controls.Remove(Me.DivLoginDev)
            Me.barraCero.Controls.Remove(Me.ScLoginDev)
        End If
    End Sub

    ''' <summary>
    ''' The title is filled only when CONFIG_CABECERATAB_TITULOAPLIC is enabled. Its configured
    ''' value is passed through GetWord.
    ''' </summary>
    Public Sub AniadirTituloDeAplicacion()
        Dim Titulo As String

        If Not pPonerVisible_("CONFIG_CABECERATAB_TITULOAPLIC", Me.CPTitulo) Then
            Exit Sub
        End If

        Titulo = pCCom.Get_ConfigValue2("CONFIG_CABECERATAB_TITULOAPLIC")
        Me.CPTituloApp.InnerText = pCCom.GetWord(Titulo, Nothing)
    End Sub


    ''' <summary>
    ''' Inicializa el item de menú de ayuda
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub AniadirMenuDeAyuda()
        ' When help is disabled the anchor is removed from barraCero as well as hidden, so the
        ' LinkButton_Ayuda property then returns a detached control.
        If Not pPonerVisible_("CONFIG_CABECERATAB_AYUDA", Me.CPayuda) Then
            Me.barraCero.Controls.Remove(Me.CPayuda)
            Exit Sub
        End If

        CPayuda.InnerText = pCCom.GetWord("¬cab.Ayuda", String.Empty)
        CPayuda.Attributes("title") = pCCom.GetWord("¬Ayuda", Nothing)
        CPayuda.Attributes("target") = "_blank"
        CPayuda.Attributes("href") = pCCom.Get_ConfigValue2("CONFIG_CABECERATAB_AYUDA")
    End Sub

    Public Sub AniadirBtnTools()
        ' The tools menu exists only when the database reports debug mode. Otherwise its whole
        ' container is removed from barraCero.
        If pCCom.BaseDatos.EnModoDebug Then
            Me.CPDevTools.Attributes("title") = pCCom.GetWord("¬Abrir menú de utilidades", Nothing)
            Me.CPDevTools.Attributes("href") = "#"
            Me.CPDevToolsMenu.Controls.Clear()
            Dim BTRepositorioHdis As Button
            Dim CPAux As HtmlControls.HtmlGenericControl
            Dim CPAuxDiv As HtmlControls.HtmlGenericControl
            Dim StrIconoPeq As String = String.Empty

            Dim RowGroup As New HtmlControls.HtmlGenericControl("div")
            Me.CPDevToolsMenu.Controls.Add(RowGroup)
            RowGroup.Attributes("class") = " row  PWLanzador "
            ' The row takes this control's ID as its own ID.
            RowGroup.ID = Me.ID

            'Lanzador con icono
            CPAux = New HtmlControls.HtmlGenericControl("div")
            CPAuxDiv = New HtmlControls.HtmlGenericControl("div")

            RowGroup.Controls.Add(CPAux)
            CPAux.Controls.Add(CPAuxDiv)
            CPAux.ID = "CPDebug"
            CPAux.Attributes("class") = " col-lg-4 col-md-4 col-sm-6 col-xs-12 "
            cUtilCaracteresEspeciales.Grupo_Icono_Idioma(pCCom, "¬Debug", StrIconoPeq, CPAuxDiv.InnerText)
            ' Each tool is a grid tile. Tiles that only open a page use inline window.open
            ' scripts, while tiles that need server work click a hidden button.
            CPAux.Attributes("onclick") = "var win = window.open('./WFDebug.aspx', '_blank'); win.focus();"


            ' The configuration tile is added only for a super administrator.
            If pCCom.SUPERADMINISTRADOR Then
                CPAux = New HtmlControls.HtmlGenericControl("div")
                CPAuxDiv = New HtmlControls.HtmlGenericControl("div")

                RowGroup.Controls.Add(CPAux)
                CPAux.Controls.Add(CPAuxDiv)
                CPAux.ID = "CPOpciones"
                CPAux.Attributes("class") = " col-lg-4 col-md-4 col-sm-6 col-xs-12 "
                cUtilCaracteresEspeciales.Grupo_Icono_Idioma(pCCom, "¬Configuración", StrIconoPeq, CPAuxDiv.InnerText)
                CPAux.Attributes("onclick") = "var win = window.open('./WFOpciones.aspx', '_blank'); win.focus();"
            End If

            'ActualizarEsquemaXML
            CPAux = New HtmlControls.HtmlGenericControl("div")
            CPAuxDiv = New HtmlControls.HtmlGenericControl("div")

            RowGroup.Controls.Add(CPAux)
            CPAux.Controls.Add(CPAuxDiv)
            CPAux.ID = "CPActXML"
            CPAux.Attributes("class") = " col-lg-4 col-md-4 col-sm-6 col-xs-12 "
            cUtilCaracteresEspeciales.Grupo_Icono_Idioma(pCCom, "¬Actualizar esquema XML", StrIconoPeq, CPAuxDiv.InnerText)
            BTRepositorioHdis = New Button
            CPAux.Controls.Add(BTRepositorioHdis)
            BTRepositorioHdis.ID = "CPActXMLHd"
            BTRepositorioHdis.Style("display") = "none"
            AddHandler BTRepositorioHdis.Click, AddressOf GenerarRepositorioXML
            ' The client id is built as this control's ID, "_" and the button ID. The script only
            ' finds the button while that is how ASP.NET names it inside this control.
            CPAux.Attributes("onclick") = "document.getElementById('" & Me.ID & "_" & BTRepositorioHdis.ID & "').click();"

            'ActualizarVariablesEstaticas
            CPAux = New HtmlControls.HtmlGenericControl("div")
            CPAuxDiv = New HtmlControls.HtmlGenericControl("div")

            RowGroup.Controls.Add(CPAux)
            CPAux.Controls.Add(CPAuxDiv)
            CPAux.ID = "CPVstatic"
            CPAux.Attributes("class") = " col-lg-4 col-md-4 col-sm-6 col-xs-12 "
            cUtilCaracteresEspeciales.Grupo_Icono_Idioma(pCCom, "¬Actualizar", StrIconoPeq, CPAuxDiv.InnerText)
            BTRepositorioHdis = New Button
            CPAux.Controls.Add(BTRepositorioHdis)
            BTRepositorioHdis.ID = "CPVstaticHd"
            BTRepositorioHdis.Style("display") = "none"
            AddHandler BTRepositorioHdis.Click, AddressOf BTActEstatic_Click
            CPAux.Attributes("onclick") = "document.getElementById('" & Me.ID & "_" & BTRepositorioHdis.ID & "').click();"

            ' The two design tiles need CONFIG_DESARROLLO. When ModeloDeDatosSuperado is true,
            ' both get the " err " class and show a warning alert instead of acting.
            If pCCom.Habilitado("CONFIG_DESARROLLO") Then
                Dim ModeloDeDatosSuperado As Boolean = cUtilMisc.ModeloDeDatosActualizado_ParaDiseno(pCCom)

                CPAux = New HtmlControls.HtmlGenericControl("div")
                CPAuxDiv = New HtmlControls.HtmlGenericControl("div")

                RowGroup.Controls.Add(CPAux)
                CPAux.Controls.Add(CPAuxDiv)
                CPAux.ID = "CPMthis"
                ' IIf returns Object, which the & operator turns back into text, giving either "
                ' err " or an empty suffix.
                CPAux.Attributes("class") = " col-lg-4 col-md-4 col-sm-6 col-xs-12 " & IIf(ModeloDeDatosSuperado, " err ", String.Empty)

                If pCCom.DesarrolloVisible Then
                    cUtilCaracteresEspeciales.Grupo_Icono_Idioma(pCCom, "¬Ocultar herrmientas de diseño", StrIconoPeq, CPAuxDiv.InnerText)
                Else
                    cUtilCaracteresEspeciales.Grupo_Icono_Idioma(pCCom, "¬Ver herramientas de diseño", StrIconoPeq, CPAuxDiv.InnerText)
                End If
                BTRepositorioHdis = New Button
                CPAux.Controls.Add(BTRepositorioHdis)
                BTRepositorioHdis.ID = "CPMhdisHd"
                BTRepositorioHdis.Style("display") = "none"
                AddHandler BTRepositorioHdis.Click, AddressOf BTRHdis_Click
                ' The hidden toggle button is still created and wired in the warning case. Only
                ' the tile's onclick decides whether it is clicked.
                If ModeloDeDatosSuperado Then
                    CPAux.Attributes("onclick") = "javascript:alert(" & cUtilCadena.Str2JavascriptParametro(pCCom.GetWord("¬Las herramientas de diseño requieren que se actualice el modelo de datos a la última versión", Nothing), "'") & ",'','warning');"
                Else
                    CPAux.Attributes("onclick") = "document.getElementById('" & Me.ID & "_" & BTRepositorioHdis.ID & "').click();"
                End If

                CPAux = New HtmlControls.HtmlGenericControl("div")
                CPAuxDiv = New HtmlControls.HtmlGenericControl("div")

                RowGroup.Controls.Add(CPAux)
                CPAux.Controls.Add(CPAuxDiv)
                CPAux.ID = "CPMdis"
                CPAux.Attributes("class") = " col-lg-4 col-md-4 col-sm-6 col-xs-12 " & IIf(ModeloDeDatosSuperado, " err ", String.Empty)
                cUtilCaracteresEspeciales.Grupo_Icono_Idioma(pCCom, "¬Diseñar Formularios", StrIconoPeq, CPAuxDiv.InnerText)
                If ModeloDeDatosSuperado Then
                    CPAux.Attributes("onclick") = "javascript:alert(" & cUtilCadena.Str2JavascriptParametro(pCCom.GetWord("¬Las herramientas de diseño requieren que se actualice el modelo de datos a la última versión", Nothing), "'") & ",'','warning');"
                Else
                    CPAux.Attributes("onclick") = "javascript:ShowPantallaEnEspera(); window.open('./WFdisForm.aspx','WFdisForm'); HidePantallaEnEspera();"
                End If
            End If

            ' The block highlight toggle is offered only for V3 XML schemas, matching the V3 check
            ' in AniadirResaltarBloques.
            If pCCom.MiEsquemaXML.Version = cSys_EsquemaXMLBase.eVersionEsquemaXML.V3 Then
                CPAux = New HtmlControls.HtmlGenericControl("div")
                CPAuxDiv = New HtmlControls.HtmlGenericControl("div")
                RowGroup.Controls.Add(CPAux)
                CPAux.Controls.Add(CPAuxDiv)

                CPAux.ID = "CPVRBloques"
                CPAux.Attributes("class") = " col-lg-4 col-md-4 col-sm-6 col-xs-12 "
                cUtilCaracteresEspeciales.Grupo_Icono_Idioma(pCCom, "¬Resaltar bloques", StrIconoPeq, CPAuxDiv.InnerText)
                BTRepositorioHdis = New Button
                CPAux.Controls.Add(BTRepositorioHdis)
                BTRepositorioHdis.ID = "CPVBloquesHd"
                BTRepositorioHdis.Style("display") = "none"
                AddHandler BTRepositorioHdis.Click, AddressOf BTRBloques_Click
                CPAux.Attributes("onclick") = "document.getElementById('" & Me.ID & "_" & BTRepositorioHdis.ID & "').click();"
            End If
        Else
            Me.barraCero.Controls.Remove(Me.CPDevToolsSP)
        End If
    End Sub

    Protected Sub BTActEstatic_Click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            ' Order: refresh the static variables, reset the application, clear every session
            ' variable, put the refreshed context back into the sessions, then reload the same raw
            ' URL.
            pCCom.ActualizarVariablesEstaticas()
            pCCom.ResetearAplicacion()
            cAppVSession.LimpiarTodasLasVariablesDeSesion(Page)
            cAppVSession.RefrescarTodosLosCcomEnLasVariablesDeSesion(Page, pCCom)
            cUtilMisc.sMensajeAlert(pCCom.GetWord("¬Se han actualizado Los diccionarios", Nothing), String.Empty, cApunteGen.eTiposDeAlert.Success, Page, "MyBody")
            ' Redirect ends the current response, so the page reloads with the refreshed state.
            Page.Response.Redirect(Page.Request.RawUrl)
        Catch ex As Exception
            cUtilMisc.LogExcepcionYAlert(Me, ex, pCCom, "BTActEstatic_Click", Page, "MyBody")
        End Try
    End Sub

    Protected Sub BTRBloques_Click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            ' Flips the flag on the shared context, so the next render of any page with this
            ' header emits or omits the highlight CSS.
            pCCom.ResaltarBloques = Not pCCom.ResaltarBloques
            AniadirResaltarBloques()
            Page.Response.Redirect(Page.Request.Url.ToString)
        Catch ex As Exception
            cUtilMisc.LogExcepcionYAlert(Me, ex, pCCom, "BTActEstatic_Click", Page, "MyBody")
        End Try
    End Sub

    Protected Sub BTRHdis_Click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            ' Without a developer object there is nothing to toggle and the click does nothing.
            If pCCom.MiDesarrollador Is Nothing Then Exit Sub
            pCCom.MiDesarrollador.HerramientasDeDesarrolloVisibles = Not pCCom.MiDesarrollador.HerramientasDeDesarrolloVisibles
            ' After toggling, the full refresh of BTActEstatic_Click runs, so the menu's hidden
            ' development classes are rebuilt on reload.
            BTActEstatic_Click(sender, e)
        Catch ex As Exception
            cUtilMisc.LogExcepcionYAlert(Me, ex, pCCom, "BTRHdis_Click", Page, "MyBody")
        End Try

    End Sub

    ''' <summary>
    ''' Prepara el esquema XML
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Sub GenerarRepositorioXML(ByVal sender As Object, ByVal e As EventArgs)
        Try
            ' A missing schema is reported as an error alert and nothing is generated.
            If pCCom.MiEsquemaXML Is Nothing Then
                cUtilMisc.MensajeAlert(New cCIBException(pCCom.GetWord("¬No se encuentra o no existe el esquema XML", Nothing)), pCCom, String.Empty, cApunteGen.eTiposDeAlert.Err, Page, "MyBody")
                Exit Sub
            End If

            ' V1 schemas are regenerated in place by pCCom and only confirmed with an alert. The
            ' zip download below is for all other versions.
            If pCCom.MiEsquemaXML.Version = _Apunte.cSys_EsquemaXMLBase.eVersionEsquemaXML.V1 Then
                pCCom.GenerarEsquemaXMLV1()
                cUtilMisc.sMensajeAlert(pCCom.GetWord("¬Se ha actualizado el esquema XML", Nothing) & " V1 ", String.Empty, cApunteGen.eTiposDeAlert.Success, Page, "MyBody")
                Exit Sub
            End If


            ' Work folder and archive share the same base path under TmpFiles. The archive adds
            ' ".GZ", so both paths depend on AppKey after NormalizarCadenaParaNombreDeFichero.
            Dim sCarpeta = pCCom.SessionAppPath & "\TmpFiles\SCM" & cUtilCadena.NormalizarCadenaParaNombreDeFichero(pCCom.AppKey)
            Dim sFichero = pCCom.SessionAppPath & "\TmpFiles\SCM" & cUtilCadena.NormalizarCadenaParaNombreDeFichero(pCCom.AppKey) & ".GZ"
            ' Any existing folder is deleted recursively first, so the archive holds only files
            ' from this run.
            Dim di As New IO.DirectoryInfo(sCarpeta.Replace("\\", "\"))
            If di.Exists Then
                di.Delete(True)
            End If
            di.Create()
            cEsquemaXMLGenerador.GenerarEsquemaXML_Completo(pCCom, sCarpeta, Nothing)

            ' The folder is packed with Ionic.Zip and saved to sFichero. The folder is then
            ' deleted and only the archive is kept.
            Using zip As New Ionic.Zip.ZipFile()
                zip.AddDirectory(sCarpeta)
                zip.Save(sFichero)
            End Using

            ' Reached only when generation and zipping succeeded. An exception leaves the
            ' temporary folder in place.
            di.Delete(True)

            cUtilMisc.OpenFile(Page, sFichero, "")


        Catch ex As Exception
            cUtilMisc.MensajeAlert(ex, pCCom, String.Empty, cApunteGen.eTiposDeAlert.Err, Page, "MyBody")
            Exit Sub
        End Try
        Try
            ' Runs only after a successful download and stops the response after the file has been
            ' sent. Any exception from this call is ignored.
            Me.Response.End()
        Catch ex As Exception

        End Try

    End Sub

    Public Sub AniadirLanzadoresCabecera()
        ' The configured form name defaults to "panelcontrol.cabecera". An empty name or a failed
        ' load adds no header launchers.
        If Not pCCom.Habilitado("CONFIG_PANELCONTROL_CABECERA") Then Exit Sub
        Dim NombreFormulario As String = pCCom.Get_ConfigValue2String("CONFIG_PANELCONTROL_CABECERA", "panelcontrol.cabecera")


        'Cabeceras y Lanzadores
        Dim cLanzadores As System.Collections.ArrayList = Nothing
        If cUtilCadena.IsNull(NombreFormulario) Then Exit Sub
        ' Kept in a field so BtnLanzador_Click can look up the clicked element by the id embedded
        ' in "BTLanzadorCab" + Id.
        pFormularioCabecera = New cCatalogFormulario(pCCom)

        If Not pFormularioCabecera.LoadXNombre(NombreFormulario, Nothing, True, True, pCCom.MiContratoId, String.Empty, True) Then
            Exit Sub
        End If

        cLanzadores = New System.Collections.ArrayList

        ' Every Button element is included, even without an OnClick calculation. An OnLoad
        ' calculation can set visible to False and drop it.
        For Each ElDiseño As cCatalogFormularioElementoDiseno In pFormularioCabecera.ElementosDiseno
            If ElDiseño.TipoElementoDiseno = cCatalogFormularioElementoDiseno.eTipoElementoDiseno.Button Then
                If ElDiseño.Calculo_Onload IsNot Nothing Then
                    Dim nombrebutton As String = ElDiseño.Titulo
                    Dim visible As Boolean = True
                    ' nombrebutton and visible are passed by reference. Only the visibility result
                    ' is used here, and the label still comes from Titulo.
                    ElDiseño.Ejecuta_Calculo_OnLoad_ParaEtiqueta(nombrebutton, visible)
                    If Not visible Then
                        Continue For
                    End If
                End If
                cLanzadores.Add(ElDiseño)
            End If
        Next

        ' With no button left, barraCero receives nothing.
        If cLanzadores.Count <= 0 Then Exit Sub

        Dim cElemento As cCatalogFormularioElementoDiseno
        Dim StrIconoPeq As String
        Dim StrTextoPeq As String
        ' Elements are appended in reverse. For design elements A, B and C, barraCero gets the
        ' spans in the order C, B, A, each followed by its hidden button.
        For i As Integer = cLanzadores.Count - 1 To 0 Step -1
            cElemento = cLanzadores(i)


            StrIconoPeq = String.Empty
            StrTextoPeq = String.Empty
            cUtilCaracteresEspeciales.Grupo_Icono_Idioma(pCCom, cElemento.Titulo, StrIconoPeq, StrTextoPeq)

            Dim CPAux As HtmlControls.HtmlGenericControl
            CPAux = New HtmlControls.HtmlGenericControl("span")
            barraCero.Controls.Add(CPAux)
            ' The class list holds PWLanzadorCab, the element's own class, " conIcono " when an
            ' icon was found, and " active " only when the element has an OnClick calculation.
            CPAux.Attributes("class") = " PWLanzadorCab " + IIf(cUtilCadena.IsNull(cElemento.CssClass), String.Empty, cElemento.CssClass) & " " & IIf(cUtilCadena.IsNull(StrIconoPeq), String.Empty, " conIcono ") & " " & IIf(cElemento.Calculo_OnClick Is Nothing, String.Empty, " active ")


            Dim BTRepositorioHdis As New Button
            ' The ID ends in the element Id, which BtnLanzador_Click strips off to find the
            ' element again in pFormularioCabecera.
            BTRepositorioHdis.ID = "BTLanzadorCab" & cElemento.Id
            BTRepositorioHdis.Style("display") = "none"
            barraCero.Controls.Add(BTRepositorioHdis)
            AddHandler BTRepositorioHdis.Click, AddressOf BtnLanzador_Click

            If Not cUtilCadena.IsNull(StrIconoPeq) Then
                CPAux.Style.Add("background-image", "url('" & cAppIco.UrlIcoXId(StrIconoPeq, pCCom) & "')")
            End If

            If Not cUtilCadena.IsNull(cElemento.MsjAyuda) Then
                CPAux.Attributes("title") = pCCom.GetWord(cElemento.MsjAyuda, Nothing)
            End If

            If Not cUtilCadena.IsNull(cElemento.Msjconfirm) Then
                ' A confirmation message becomes the hidden button's client click. Cancelling the
                ' confirm returns false and stops the postback.
                BTRepositorioHdis.OnClientClick = " return confirm(" & cUtilCadena.Str2JavascriptParametro(pCCom.GetWord(cElemento.Msjconfirm, Nothing), "'") & ");"
            End If
            CPAux.Attributes("onclick") = "document.getElementById('" & Me.ID & "_" & BTRepositorioHdis.ID & "').click();"
            CPAux.InnerText = StrTextoPeq

        Next

    End Sub

    ''' <summary>
    ''' Añade los botones lanzador de la página
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub AniadirLanzadores()
        ' Every exit path below calls NoMostrarLanzadores, so a missing key, an empty name, a
        ' failed load or no eligible buttons all remove the launcher panel.
        If Not pCCom.Habilitado("CONFIG_PANELCONTROL_LANZADORES") Then
            NoMostrarLanzadores()
            Exit Sub
        End If
        ' The menu is cleared first, so a second call in the same request does not duplicate
        ' tiles.
        Me.CPLanzadorMenu.Controls.Clear()
        Me.CPLanzador.Title = pCCom.GetWord("¬Aplicaciones", Nothing)
        Dim NombreFormulario As String = pCCom.Get_ConfigValue2String("CONFIG_PANELCONTROL_LANZADORES", "panelcontrol.lanzadores")

        If cUtilCadena.IsNull(NombreFormulario) Then
            NoMostrarLanzadores()
            Exit Sub
        End If

        ' Stored in a field for BtnLanzador_Click, which matches "BTLanzador" + Id back to the
        ' element.
        pFormularioLanzadores = New cCatalogFormulario(pCCom)

        If Not pFormularioLanzadores.LoadXNombre(NombreFormulario, Nothing, True, True, pCCom.MiContratoId, String.Empty, True) Then
            NoMostrarLanzadores()
            Exit Sub
        End If

        Dim cLanzadores As New ArrayList
        For Each ElDiseño As cCatalogFormularioElementoDiseno In pFormularioLanzadores.ElementosDiseno
            ' Unlike the header launchers, only buttons that have an OnClick calculation qualify
            ' here. An OnLoad calculation can still hide them.
            If ElDiseño.TipoElementoDiseno = cCatalogFormularioElementoDiseno.eTipoElementoDiseno.Button AndAlso ElDiseño.Calculo_OnClick IsNot Nothing Then
                If ElDiseño.Calculo_Onload IsNot Nothing Then
                    Dim nombrebutton As String = ElDiseño.Titulo
                    Dim visible As Boolean = True
                    ElDiseño.Ejecuta_Calculo_OnLoad_ParaEtiqueta(nombrebutton, visible)
                    If Not visible Then Continue For
                End If
                cLanzadores.Add(ElDiseño)
            End If
        Next


        If cLanzadores.Count <= 0 Then
            NoMostrarLanzadores()
            Exit Sub
        End If


        Dim NumElementosPorFilaAVisualizar As Integer = 0
        ' All four breakpoints get the same width: 12 columns for one launcher, 6 for two and 4
        ' for three or more, matching 1, 2 or 3 tiles per row.
        Dim AnchosEnColumnas As Integer = IIf(cLanzadores.Count > 2, 4, IIf(cLanzadores.Count = 2, 6, 12))
        Dim AnchosEnColumnasMd As Integer = IIf(cLanzadores.Count > 2, 4, IIf(cLanzadores.Count = 2, 6, 12))
        Dim AnchosEnColumnasSm As Integer = IIf(cLanzadores.Count > 2, 4, IIf(cLanzadores.Count = 2, 6, 12))
        Dim AnchosEnColumnasXs As Integer = IIf(cLanzadores.Count > 2, 4, IIf(cLanzadores.Count = 2, 6, 12))
        Dim NumElementosPorFila As Integer = IIf(cLanzadores.Count > 2, 3, IIf(cLanzadores.Count = 2, 2, 1))
        Dim RowGroup As New HtmlControls.HtmlGenericControl("div")

        Dim StrIconoPeq As String
        Dim StrTextoPeq As String
        For Each cElemento As cCatalogFormularioElementoDiseno In cLanzadores
            StrIconoPeq = String.Empty
            StrTextoPeq = String.Empty
            cUtilCaracteresEspeciales.Grupo_Icono_Idioma(pCCom, cElemento.Titulo, StrIconoPeq, StrTextoPeq)

            ' A new row starts whenever the running count is a multiple of the row size. With five
            ' launchers, rows start at 0 and 3, giving 3 + 2 tiles.
            If NumElementosPorFilaAVisualizar Mod NumElementosPorFila = 0 Then
                RowGroup = New HtmlControls.HtmlGenericControl("div")
                ' The row's extra class comes from the first element placed in it, or a repeated
                ' PWLanzador when that element has none.
                RowGroup.Attributes("class") = " row  PWLanzador " & IIf(cUtilCadena.IsNull(cElemento.CssClass), " PWLanzador ", cElemento.CssClass) & " "
                Me.CPLanzadorMenu.Controls.Add(RowGroup)
            End If

            Dim BTRepositorioHdis As New Button
            ' Hidden buttons are added to CPLanzadorMenu directly, not inside the rows. The client
            ' id used in onclick is built from this control's ID.
            BTRepositorioHdis.ID = "BTLanzador" & cElemento.Id
            BTRepositorioHdis.Style("display") = "none"
            Me.CPLanzadorMenu.Controls.Add(BTRepositorioHdis)
            AddHandler BTRepositorioHdis.Click, AddressOf BtnLanzador_Click


            ' comienza el panel de un elemento
            Dim CPAux As New HtmlControls.HtmlGenericControl("div")
            Dim CPAuxDiv As New HtmlControls.HtmlGenericControl("div")
            CPAux.Attributes("class") = " col-lg-" & AnchosEnColumnas & " col-md-" & AnchosEnColumnasMd & " col-sm-" & AnchosEnColumnasSm & " col-xs-" & AnchosEnColumnasXs & " "

            ' The background is set even when no icon was found. In that case UrlIcoXId receives
            ' an empty id.
            CPAux.Style.Add("background-image", "url('" & cAppIco.UrlIcoXId(StrIconoPeq, pCCom) & "')")
            If Not cUtilCadena.IsNull(cElemento.MsjAyuda) Then
                CPAux.Attributes("title") = pCCom.GetWord(cElemento.MsjAyuda, Nothing)
            End If

            If Not cUtilCadena.IsNull(cElemento.Msjconfirm) Then
                BTRepositorioHdis.OnClientClick = " return confirm(" & cUtilCadena.Str2JavascriptParametro(pCCom.GetWord(cElemento.Msjconfirm, Nothing), "'") & ");"
            End If
            ' Clicking the tile clicks its hidden button, which posts back to BtnLanzador_Click or
            ' shows the confirm message first.
            CPAux.Attributes("onclick") = "document.getElementById('" & Me.ID & "_" & BTRepositorioHdis.ID & "').click();"
            CPAuxDiv.InnerText = StrTextoPeq

            RowGroup.Controls.Add(CPAux)
            CPAux.Controls.Add(CPAuxDiv)
            ' Counts tiles placed so far, which drives the row break above.
            NumElementosPorFilaAVisualizar += 1
        Next

    End Sub

    ''' <summary>
    ''' The menu and the button are detached from their wrapper, and then the wrapper is detached
    ''' from barraCero.
    ''' </summary>
    Private Sub NoMostrarLanzadores()
        Me.CPLanzadorSP.Controls.Remove(Me.CPLanzadorMenu)
        Me.CPLanzadorSP.Controls.Remove(Me.CPLanzador)
        Me.barraCero.Controls.Remove(Me.CPLanzadorSP)
    End Sub


    ''' <summary>
    ''' Añade el botón de desconectar a la cabecera
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub AniadirBotonDesconectar()
        ' With logout disabled, the anchor is hidden, cleared and removed from barraCero, even
        ' though the Desconectar property may have set its display.
        If Not pPonerVisible_("CONFIG_CABECERATAB_LOGOUT", Me.CPdesconectar) Then
            Me.barraCero.Controls.Remove(Me.CPdesconectar)
            Exit Sub
        End If

        CPdesconectar.Attributes("title") = pCCom.GetWord("¬Desconectar", Nothing)
        CPdesconectar.Attributes("href") = "./WFAbandon.aspx"
    End Sub

    ''' <summary>
    ''' En modo ventana nueva se muestra la cabecera adecuadamente
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub PonerModoProcesoVentanaNueva()
        ' Everything in barraCero is dropped except CPusuario, and the bar itself is then hidden.
        barraCero.Controls.Clear()
        barraCero.Controls.Add(Me.CPusuario)
        barraCero.Style("display") = "none"
        Me.primeraBarra.Style("display") = "none"
        Me.primeraBarra.Controls.Clear()
        Me.segundaBarra.Style("display") = "block"
        segundaBarra.Attributes("class") = segundaBarra.Attributes("class") & " PWcabecera_ModoVentanUnica "
    End Sub

    ''' <summary>
    ''' Genera el número de avisos de la aplicación
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub AniadirAvisos()
        ' The label and tooltip are set even when notices are off. PintarTabs_ hides the notices
        ' area right after this call.
        Me.CPavisos.InnerText = pCCom.GetWord("¬cab.Avisos", String.Empty)
        Me.CPavisos.Attributes("title") = pCCom.GetWord("¬Avisos", Nothing)

        ' Turning notices off also blanks the keep-alive frame source, so no keep-alive page is
        ' loaded.
        If pMostrarAvisos Then
            AniadirAvisos_AVISOS_SIN_LEER()
        Else
            Me.DivKeepAlive.Attributes("src") = String.Empty
        End If

    End Sub

    Public Sub AniadirAvisos_AVISOS_SIN_LEER()
        ' Runs when either session keep-alive or the unread-notice option is enabled.
        ' CONFIG_AVISOS_SIN_LEER then picks the mode, compared after trimming and lowercasing.
        If pCCom.Habilitado("CONFIG_KEEPSESSIONALIVE") Or pCCom.Habilitado("PRIMERVISTAZO_AVISO_NUEVO_SINLEER") Then
            Dim milisegundosRefresco As Long
            ' Example: " Header " becomes "header". Values other than page, alert or header leave
            ' DivKeepAlive unchanged.
            Dim AvisosSinLeer As String = pCCom.Get_ConfigValue2("CONFIG_AVISOS_SIN_LEER").Trim.ToLower
            ' The page and alert modes load WFKeepThisAlive.aspx with par=0 in the frame.
            If AvisosSinLeer = "page" OrElse AvisosSinLeer = "alert" Then
                Me.DivKeepAlive.Attributes("src") = "./WFKeepThisAlive.aspx?par=0"
            ElseIf AvisosSinLeer = "header" Then
                'El valor 0 no funciona
                milisegundosRefresco = cAUxAvisos.TimeMsegAvisos(pCCom)
                ' The header mode leaves the frame source empty. The frame's onload starts client
                ' polling with the interval from cAUxAvisos.TimeMsegAvisos.
                Me.DivKeepAlive.Attributes("src") = String.Empty
                Me.DivKeepAlive.Attributes("onload") = "javascript:AvisosNuevosSinLeer(" & milisegundosRefresco.ToString & "); "
            End If
        End If
    End Sub

    ''' <summary>
    ''' Añade un link para desplegar el menú fácil
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub AniadirMenuFacil()
        ' The label and tooltip are always set. The rest depends on CONFIG_MENUFACIL and on
        ' whether the menu has been loaded.
        Me.CPmenufacil.InnerText = pCCom.GetWord("¬cab.Menú Fácil", "Menu fácil")
        Me.CPmenufacil.Attributes("title") = pCCom.GetWord("¬Menú Fácil", Nothing)

        ' When disabled, the link is hidden and emptied. ltlMenuFacil keeps whatever text it had.
        If Not pCCom.Habilitado("CONFIG_MENUFACIL") Then
            Me.CPmenufacil.Style("display") = "none"
            Me.CPmenufacil.Controls.Clear()
            Me.CPmenufacil.InnerHtml = String.Empty
            Exit Sub
        End If

        Me.CPmenufacil.Style("display") = "inline-table"
        Me.CPmenufacil.Attributes("onclick") = "javascript:menuFacil_Abrir();"

        'Generar el HTML-CSS dinámico
        Dim menu As MenuFacil = pCCom.MiMenuFacil
        ' An unloaded menu leaves the link visible with its onclick but produces no window markup.
        If Not menu.Cargado Then
            Exit Sub
        End If
        ' The window is written as raw HTML into ltlMenuFacil. Optional styles are appended only
        ' when set: a colour different from Nothing, or a curvature other than -1.
        Dim css As New System.Text.StringBuilder(4096)
        css.Append("<div id=""menuFacil_ventana"" style=""background-color:")
        css.Append(cUtilMisc.ColorACss(menu.Ventana.ColorFondo))
        ' Comparing with Nothing tests against the type's default value, so an unset colour emits
        ' no border.
        If menu.Ventana.ColorBorde <> Nothing Then
            css.Append("; border:0.2em solid ")
            css.Append(cUtilMisc.ColorACss(menu.Ventana.ColorBorde))
        End If
        ' Position and width are percentages of the page. Curvature is in pixels.
        If menu.Ventana.Curvatura <> -1 Then
            css.Append("; border-radius:")
            css.Append(menu.Ventana.Curvatura)
            css.Append("px")
        End If
        css.Append("; left:")
        css.Append(menu.Ventana.PosicionIzquierda)
        css.Append("%; top:")
        css.Append(menu.Ventana.PosicionSuperior)
        css.Append("%; width:")
        css.Append(menu.Ventana.Ancho)
        css.AppendLine("%"">")
        If menu.Titulo IsNot Nothing Then
            css.Append(vbTab)
            css.Append("<div id=""menuFacil_titulo"" style=""")
            If menu.Titulo.ColorFondo <> Nothing Then
                css.Append("background-color:")
                css.Append(cUtilMisc.ColorACss(menu.Titulo.ColorFondo))
                css.Append("; ")
            End If
            If menu.Titulo.ColorBorde <> Nothing Then
                css.Append("border-bottom:1px solid ")
                css.Append(cUtilMisc.ColorACss(menu.Titulo.ColorBorde))
                css.Append("; ")
            End If
            If menu.Titulo.Curvatura <> -1 Then
                css.Append("border-radius:")
                css.Append(menu.Titulo.Curvatura)
                css.Append("px; ")
            End If
            If menu.Titulo.ColorTexto <> Nothing Then
                css.Append("color:")
                css.Append(cUtilMisc.ColorACss(menu.Titulo.ColorTexto))
                css.Append("; ")
            End If
            css.Append("height:")
            css.Append(menu.Titulo.Alto)
            css.AppendLine("%"">")
            css.Append(vbTab)
            css.Append(vbTab)
            css.Append("<div style=""width:90%; float:left; text-align:center; margin-top:3px"">")
            css.Append(pCCom.GetWord(menu.Titulo.Texto, Nothing))
            css.AppendLine("</div>")
            css.Append(vbTab)
            css.Append(vbTab)
            css.AppendLine("<div style=""text-align:center; width:10%; float:right; margin-top:3px""><span onclick=""menuFacil_Cerrar();"" class=""PWicono PWicono_app_toolbar PWBotonCerrarMenuFacil"" title=""Cerrar"" style=""cursor:pointer""></div>")
            css.Append(vbTab)
            css.AppendLine("</div>")
        End If
        Dim r As Boolean = False
        ' Every checkbox div is written with the same id "menuFacil_check" and is positioned by
        ' its own left/top percentages.
        For Each check As MenuFacilElementoCheck In menu.ListaChecks
            css.Append(vbTab)
            css.Append("<div id=""menuFacil_check"" style=""")
            If check.ColorFondo <> Nothing Then
                css.Append("background-color:")
                css.Append(cUtilMisc.ColorACss(check.ColorFondo))
                css.Append("; ")
            End If
            If check.ColorBorde <> Nothing Then
                css.Append("border:1px solid ")
                css.Append(cUtilMisc.ColorACss(check.ColorBorde))
                css.Append("; ")
            End If
            If check.Curvatura <> -1 Then
                css.Append("border-radius:")
                css.Append(check.Curvatura)
                css.Append("px; ")
            End If
            If check.ColorTexto <> Nothing Then
                css.Append("color:")
                css.Append(cUtilMisc.ColorACss(check.ColorTexto))
                css.Append("; ")
            End If
            css.Append("left:")
            css.Append(check.PosicionIzquierda)
            css.Append("%; top:")
            css.Append(check.PosicionSuperior)
            css.AppendLine("%"">")
            css.Append(vbTab)
            css.Append(vbTab)
            css.Append("<input type=""checkbox"" ")
            ' A check without a load query is rendered disabled. With a query, "[dni]" is replaced
            ' by the user's DNI and the scalar result decides the checked state.
            If String.IsNullOrEmpty(check.SqlCarga) Then
                css.Append("disabled=""disabled"" ")
            Else
                ' r is passed by reference and receives the scalar result. A failed query disables
                ' the box. r is not reset between checks, so it is only meaningful right after a
                ' successful call.
                If pCCom.BaseDatos.EjecutarEscalar(check.SqlCarga.Replace("[dni]", pCCom.MiDNI.ToString), r, 10, False) Then
                    If r Then
                        css.Append("checked=""checked"" ")
                    End If
                Else
                    css.Append("disabled=""disabled"" ")
                End If
            End If
            ' Toggling a checkbox calls Ajax_MenuFacilCheckEjecutarCalculo with the check Id and
            ' its new state.
            css.Append("onclick=""Ajax_MenuFacilCheckEjecutarCalculo(")
            css.Append(check.Id.ToString)
            css.Append(", this.checked)"" style=""margin:0""/> ")
            css.AppendLine(pCCom.GetWord(check.Texto, Nothing))
            css.Append(vbTab)
            css.AppendLine("</div>")
        Next
        For Each boton As MenuFacilElementoBoton In menu.ListaBotones
            css.Append(vbTab)
            css.Append("<div class=""menuFacil_boton"" style=""top:")
            ' Decimal commas become dots, so a culture that formats 12.5 as "12,5" still emits
            ' valid CSS such as "top:12.5%".
            css.Append(boton.PosicionSuperior.ToString.Replace(","c, "."c))
            css.Append("%; left:")
            css.Append(boton.PosicionIzquierda.ToString.Replace(","c, "."c))
            css.Append("%; height:")
            css.Append(boton.Alto.ToString.Replace(","c, "."c))
            css.Append("%; width:")
            css.Append(boton.Ancho.ToString.Replace(","c, "."c))
            css.Append("%"c)
            If boton.ColorFondo <> Nothing Then
                css.Append("; background-color:")
                css.Append(cUtilMisc.ColorACss(boton.ColorFondo))
            End If
            If boton.ColorBorde <> Nothing Then
                css.Append("; border-color:")
                css.Append(cUtilMisc.ColorACss(boton.ColorBorde))
            End If
            If boton.Curvatura <> -1 Then
                css.Append("; border-radius:")
                css.Append(boton.Curvatura)
                css.Append("px")
            End If
            If boton.ColorTexto <> Nothing Then
                css.Append("; color:")
                css.Append(cUtilMisc.ColorACss(boton.ColorTexto))
            End If
            css.Append(";"" onclick=""")
            ' Buttons without a plan navigate to WFPrimerVistazoForm with the repository id and
            ' attribute id. Plan buttons post back through a hidden LinkButton instead.
            If boton.BotonPlan Is Nothing Then 'boton con primer vistazo
                css.Append("window.location.href='WFPrimerVistazoForm.aspx?id=")
                css.Append(boton.PrimerVistazoAtributo.MiPrimerVistazo.IdRepositorio)
                css.Append("&attribute=")
                css.Append(boton.PrimerVistazoAtributo.Id)
                css.AppendLine("'")
            Else 'Boton de plan
                ' The LinkButton carries the button Id as CommandArgument. btnMenuFacil_Click can
                ' only handle it on postback if this method recreates it in the same order.
                Dim uiBtn As New LinkButton
                uiBtn.CommandArgument = boton.Id.ToString
                AddHandler uiBtn.Click, AddressOf btnMenuFacil_Click
                pnlMenuFacilBotonesPlan.Controls.Add(uiBtn)
                css.Append("document.getElementById('")
                css.Append(uiBtn.ClientID)
                css.Append("').click()")
            End If
            css.AppendLine(""">")
            css.Append(vbTab)
            css.Append(vbTab)
            css.Append(vbTab)
            css.Append(vbTab)
            css.Append("<div class=""menuFacil_boton_texto""")
            If boton.TextoTamano <> -1 Then
                css.Append(" style=""font-size:")
                css.Append(boton.TextoTamano.ToString.Replace(","c, "."c))
                css.Append("em;""")
            End If
            css.Append("><span>")
            css.Append(boton.PrimerVistazoAtributo.NombreTraducido)
            css.AppendLine("</span></div>")
            css.Append(vbTab)
            css.Append(vbTab)
            css.Append("<div id=""menuFacil_boton")
            css.Append(boton.Id)
            css.Append("_numero"" class=""menuFacil_boton_numero""")
            If boton.ValorTamano <> -1 Then
                css.Append(" style=""font-size:")
                css.Append(boton.ValorTamano.ToString.Replace(","c, "."c))
                css.Append("em;""")
            End If
            css.AppendLine("></div>")
            css.Append(vbTab)
            css.AppendLine("</div>")
            ' asigna la ejecución inicial de cuenta de PV o Plan (con PV en PV)
            pMenuFacilJavascript &= "document.getElementById('menuFacil_boton" & boton.Id & "_numero').innerHTML = Ajax_MenuFacilBotonEjecutarCuentaPrimerVistazoAtributo(" & boton.Id & ");" & vbCrLf

        Next
        ' pMenuFacilJavascript has gathered one line per button that fills its "_numero" div
        ' through Ajax_MenuFacilBotonEjecutarCuentaPrimerVistazoAtributo, and it is emitted here
        ' as a script block.
        css.AppendLine("<script>")
        css.AppendLine(pMenuFacilJavascript)
        css.AppendLine("</script>")
        css.Append("</div>")

        ' The finished markup replaces the literal's text in one assignment.
        ltlMenuFacil.Text = css.ToString()
        ' Opens the menu once per session context: the preference must ask for it, and
        ' MostradoAlInicio is set so later pages do not open it again.
        If pCCom.MiEmpleadoObject.PreferenciasDeUsuario.MenuFacilMostrarAlInicio AndAlso Not pCCom.MiMenuFacil.MostradoAlInicio Then
            cUtilMisc.AniadirScriptEnOnload(Page, "menuFacil_Abrir()")
            pCCom.MiMenuFacil.MostradoAlInicio = True
        End If
    End Sub


    ''' <summary>
    ''' Accumulates the counter scripts built by AniadirMenuFacil. It starts empty for each new
    ''' control instance.
    ''' </summary>
    Protected pMenuFacilJavascript As String = String.Empty

    Public Sub AniadirBuscador()
        Me.CPbusqueda.Attributes("title") = pCCom.GetWord("¬Buscar", Nothing)
    End Sub

    Public Sub OcultarMenu()
        menuGral.Style("display") = "none"
        menuGral.Controls.Clear()
        menuGral.InnerHtml = String.Empty
    End Sub

    Public Sub AniadirTitulo()
        ' CPTitulo is reset, then shown again only if a tree button, a title or breadcrumbs are
        ' added.
        CPTitulo.InnerText = String.Empty
        CPTitulo.Controls.Clear()
        CPTitulo.Style("display") = "none"

        'Añade los controles de arbol.
        If pConArbol Then
            Dim ControlAMostrar As String = pCCom.Get_ConfigValue2String("CONFIG_VISTA_ARBOLES", "cabecera")
            ' The tree toggle goes in the header only when CONFIG_VISTA_ARBOLES is "cabecera",
            ' which is also the default.
            If ControlAMostrar = "cabecera" Then
                Dim span_arbol As New HtmlControls.HtmlGenericControl("span")
                span_arbol.ID = "CPArbol"
                span_arbol.Attributes("class") = " btn btn-plan navbar-btn "
                span_arbol.Attributes("onclick") = "OcultarArbol(); Ajustada=0; AjustarTamanoComponentes(false);"
                span_arbol.Attributes("title") = pCCom.GetWord("¬Mostrar/Ocultar Arbol", Nothing)
                CPTitulo.Controls.Add(span_arbol)
                CPTitulo.Style("display") = "inline"
            End If
        End If

        ' Title and breadcrumbs both depend on CONFIG_CABECERATAB_TITULOCONT. With it off,
        ' CPTitulo can show at most the tree button.
        If pCCom.Habilitado("CONFIG_CABECERATAB_TITULOCONT") Then
            'Añade el titulo
            Dim TituloContenido As String = _Apunte.cUtilCaracteresEspeciales.Grupo_Icono_Idioma(pCCom, pTituloContenido)

            Dim span_titcont As New HtmlControls.HtmlGenericControl("span")
            If Not cUtilCadena.IsNull(TituloContenido) Then
                span_titcont.InnerText = TituloContenido
                span_titcont.ID = "CPArbolFT"
                Me.CPTitulo.Controls.Add(span_titcont)
                CPTitulo.Style("display") = "inline"
                If ConArbol Then
                    span_titcont.Attributes("class") = "link"
                    span_titcont.Attributes("onclick") = "OcultarArbol(); Ajustada=0; AjustarTamanoComponentes(false);"
                    span_titcont.Attributes("title") = pCCom.GetWord("¬Mostrar/Ocultar Arbol", Nothing)
                End If
            End If

            'Añade las migas de pan.
            Dim Contador As Integer = 0
            ' A non-Nothing list shows the title area even when it is empty.
            If pMigasDePan IsNot Nothing Then
                CPTitulo.Style("display") = "inline"
                For Each oNodo As cMemoriaNodo In pMigasDePan
                    Contador += 1

                    Dim separador As New Web.UI.WebControls.Literal
                    ' The separator goes before each crumb except the first when there is no
                    ' title. Title "X" with crumbs A and B gives "X / A / B", and without a title
                    ' "A / B".
                    If Contador > 1 Or Not cUtilCadena.IsNull(TituloContenido) Then
                        separador.Text = " / "
                        CPTitulo.Controls.Add(separador)
                    End If
                    ' The last crumb is plain text with the active class. Earlier crumbs become
                    ' links only when the node is Seleccionable.
                    If Contador = pMigasDePan.Count Then
                        'Último, sin enlace
                        Dim span_miga As New HtmlControls.HtmlGenericControl("span")

                        span_miga.Attributes("class") = "active"
                        span_miga.InnerText = oNodo.Texto

                        CPTitulo.Controls.Add(span_miga)
                    Else
                        Dim span_titcont2 As New HtmlControls.HtmlGenericControl("span")
                        span_titcont2.InnerText = oNodo.Texto
                        ' The link passes the node's Clave, escaped as a JavaScript string, to
                        ' SeleccionarItemXMgP.
                        If oNodo.Seleccionable Then
                            span_titcont2.Attributes("class") = "link"
                            span_titcont2.Attributes("onclick") = "javascript:SeleccionarItemXMgP(" & cUtilCadena.Str2JavascriptParametro(oNodo.Clave, "'") & ")"
                        End If
                        CPTitulo.Controls.Add(span_titcont2)
                    End If
                Next
            End If

        End If
    End Sub

    Public Sub AniadirTituloContenido()
    End Sub

    Public Sub AniadirResaltarBloques()
        ' The highlight CSS is written only when highlighting is on and the schema is V3. Every
        ' other combination empties the style block.
        If pCCom.ResaltarBloques Then
            If pCCom.MiEsquemaXML.Version = cSys_EsquemaXMLBase.eVersionEsquemaXML.V3 Then
                Me.bloqResalt.InnerHtml = ".PWBloque {border:#DBE1E3 solid 1px; margin-top:30px} .PWBloque:hover {border:#000000 solid 1px;}"
            Else
                Me.bloqResalt.InnerHtml = String.Empty
            End If
        Else
            Me.bloqResalt.InnerHtml = String.Empty
        End If
    End Sub

    Protected Sub DivLoginDev_submit_Click(ByVal sender As Object, ByVal e As EventArgs) Handles DivLoginDev_submit.Click
        Try
            ' Everything happens only with CONFIG_DESARROLLO enabled. An empty user or password is
            ' reported and stops the login.
            If pCCom.Habilitado("CONFIG_DESARROLLO") Then

                Dim l_Usuario As String = DivLoginDev_usuario.Value.Trim
                Dim l_Pwd As String = DivLoginDev_pass.Value
                Dim Msg As String = String.Empty


                ' The user name is trimmed and the password is used as typed.
                If String.IsNullOrEmpty(l_Usuario) Then
                    cUtilMisc.sMensajeAlert(pCCom.GetWord("¬No se ha podido identificar al usuario entrante", Nothing), "DivLoginDev_submit_Click", cApunteGen.eTiposDeAlert.Err, Page, "MyBody")
                    Exit Sub
                End If

                If String.IsNullOrEmpty(l_Pwd) Then
                    cUtilMisc.sMensajeAlert(pCCom.GetWord("¬Debe de indicar una contraseña", Nothing), "DivLoginDev_submit_Click", cApunteGen.eTiposDeAlert.Err, Page, "MyBody")
                    Exit Sub
                End If

                ' With development inactive, the handler ends silently after the empty-field
                ' checks.
                If pCCom.DesarrolloActivo Then
                    Dim pUsr As New cUsuario(pCCom.BaseDatos)
                    Dim LoginDesarrollo As New cLogin(pCCom, Me.Request)
                    Dim PaginaDeInicio As String
                    ' The user is looked up by DNI. Both an unknown user and a failed validation
                    ' show the same "no access" message.
                    If pUsr.LoadXDNI(l_Usuario) Then

                        ' The login is validated with fixed application and role identifiers. Msg
                        ' receives the message, but it is not shown.
                        If LoginDesarrollo.ValidarLogin_XDNI(pUsr.DNI, l_Pwd, "PLANWEB", "", "PLANWEB.developer", False, False, Msg, "ASPX_DEFAULT") Then
                            ' The session is cleared, and then the same context object is stored
                            ' back under "VariablesGlobales", so the switch of user does not go
                            ' through the normal login page.
                            cAppVSession.LimpiarTodasLasVariablesDeSesion(Page)
                            'Caso de la el cambio de usuario que no debe entra por el proceso de login
                            Session.Add("VariablesGlobales", pCCom)
                            ' The user's general data, all organisation areas and the
                            ' configuration are reloaded for the new user before the redirect.
                            pCCom.BuscarDatosGenerales_ConPersonalId_(pUsr.DNI)
                            pCCom.OrganigramaAreas(False).CargarTodasLasAreas(True)
                            pCCom.CargarConfiguracionYVisibilidades(System.Configuration.ConfigurationManager.AppSettings, False)

                            PaginaDeInicio = pCCom.Get_ConfigValue2String("CONFIG_PAGINA_DE_INICIO", "./WFInicioform.aspx")
                            pCCom.CrearCredencial(PaginaDeInicio, "")
                            ' endResponse False lets the request finish normally instead of
                            ' stopping at this line.
                            Me.Response.Redirect(PaginaDeInicio, False)
                        Else
                            cUtilMisc.sMensajeAlert(pCCom.GetWord("¬El usuario no tiene acceso a la aplicación", Nothing), "DivLoginDev_submit_Click", cApunteGen.eTiposDeAlert.Err, Page, "MyBody")
                            Exit Sub
                        End If
                    Else
                        cUtilMisc.sMensajeAlert(pCCom.GetWord("¬El usuario no tiene acceso a la aplicación", Nothing), "DivLoginDev_submit_Click", cApunteGen.eTiposDeAlert.Err, Page, "MyBody")
                        Exit Sub
                    End If
                End If
            End If
        Catch ex As Exception
            cUtilMisc.MensajeAlert(ex, pCCom, "DivLoginDev_submit_Click", cApunteGen.eTiposDeAlert.Err, Page, "MyBody")
        End Try
    End Sub

    Protected Sub DivLoginDev_submit_DesconectarUs(ByVal sender As Object, ByVal e As EventArgs)
        Try
            If pCCom.Habilitado("CONFIG_DESARROLLO") Then
                ' Disconnecting only makes sense with development active and a user logged in.
                ' Otherwise the click is ignored.
                If Not (pCCom.DesarrolloActivo And pCCom.ConUsuario) Then Exit Sub

                ' The developer object is saved before the options are reset and then restored, so
                ' only the impersonated user is dropped.
                Dim d As cDesarrollador = pCCom.MiDesarrollador
                cAppVSession.LimpiarTodasLasVariablesDeSesion(Page)
                pCCom.ResetearOpciones()
                ' Storing the context back keeps the developer session alive after
                ' LimpiarTodasLasVariablesDeSesion.
                pCCom.MiDesarrollador = d
                Session.Add("VariablesGlobales", pCCom)
                Dim PaginaDeInicio As String = pCCom.Get_ConfigValue2String("CONFIG_PAGINA_DE_INICIO", "./WFInicioform.aspx")
                pCCom.AniadirURLHabitualParaControlDeCredenciales(PaginaDeInicio)
                ' The start page defaults to ./WFInicioform.aspx and is registered for credential
                ' control before the redirect.
                Me.Response.Redirect(PaginaDeInicio, False)
            End If
        Catch ex As Exception
            cUtilMisc.MensajeAlert(ex, pCCom, "DivLoginDev_submit_DesconectarUs", cApunteGen.eTiposDeAlert.Err, Page, "MyBody")
        End Try
    End Sub

    ''' <summary>
    ''' Inserta une registro de acceso
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Function pRegistrarAcceso(ByRef Mensaje As String, ByVal UsrAlias As String, ByVal Nombre As String) As Boolean
        Try
            ' An empty ASPX_REGISTRO_ACCESO setting, or one that yields no registrar, counts as
            ' success, so access logging is optional.
            Dim sTipo As String = Me.pCCom.Get_ConfigValue2("ASPX_REGISTRO_ACCESO")
            If cUtilCadena.IsNull(sTipo) Then
                Return True
            End If
            Dim oRA As cRegistradorDeAccesos = cRegistradorDeAccesos.GetApropiateRegistrador(sTipo, pCCom)
            ' With a registrar, its RegistrarAcceso result is returned and Mensaje carries its
            ' message.
            If oRA Is Nothing Then
                Return True
            End If
            Return oRA.RegistrarAcceso(Mensaje, Me.Page, UsrAlias, Nombre)
        Catch ex As Exception
            ' Any exception is logged as LOGINERR and reported as a failed registration.
            pCCom.Log(cUtilLogin.GeneraTrazaLogin___(Page, "RegistrarAcceso", UsrAlias, Mensaje, cUtilLogin.eFormatoTraza.Normal), "LOGINERR", "", "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Transforma los repositorios en la estructura para el menú
    ''' </summary>
    ''' <param name="repositorios"></param>
    ''' <references></references>
    ''' <remarks></remarks>
    Private Sub _estructurasAMenu(ByVal repositorios As Collection, ByVal menuPadre As WUCBarraPrincipal3_Tab, ByRef Errores As List(Of String))
        Dim EsAccion As Boolean = False
        ' Recursive: child repositories are converted into the new tab before that tab is attached
        ' to its parent or to pTabs. Invisible repositories are skipped together with all their
        ' children.
        For Each repositorio As cRepositorio In repositorios
            Try
                ' The try block is per repository, so one failure adds an error line and the loop
                ' continues with the next sibling.
                If Not repositorio.InfoAcceso.Visible Then
                    Continue For
                End If

                Dim Enlace As String = String.Empty
                Dim onclick As String = String.Empty
                EsAccion = False
                ' The repository type selects the target page, and most targets carry the id.
                ' Action repositories get a jQuery click on their hidden button instead, and
                ' unknown types get no onclick.
                Select Case repositorio.Tipo
                    Case cRepositorio.eTipo.Proceso, cRepositorio.eTipo.ProcesoEnPestaña
                        Enlace = "./WFRepositorioForm.aspx?id=" & repositorio.Id
                    Case cRepositorio.eTipo.PrimerVistazo
                        Enlace = "./WFPrimerVistazoForm.aspx?id=" & repositorio.Id
                    Case cRepositorio.eTipo.Inicio
                        Enlace = "./WFInicioForm.aspx?id=" & repositorio.Id
                    Case cRepositorio.eTipo.Calendario
                        Enlace = "./WFCalendario.aspx?id=" & repositorio.Id
                    Case cRepositorio.eTipo.Gesus
                        Enlace = "./WFgesus.aspx?id=" & repositorio.Id
                    Case cRepositorio.eTipo.InformeJR
                        Enlace = "./WFJRView.aspx"
                    Case cRepositorio.eTipo.InformeJR2
                        Enlace = "./WFJRView2.aspx?id=" & repositorio.Id
                    Case cRepositorio.eTipo.InformeJR1
                        Enlace = "./WFJRWizard.aspx?id=" & repositorio.Id
                    Case cRepositorio.eTipo.Sistema_Desarrollo
                        Enlace = "./WFDisForm.aspx"
                    Case cRepositorio.eTipo.Accion
                        Enlace = String.Empty
                        onclick = "$('#" & Me.ID & "_" & "BTRepActionCab" & repositorio.Id & "').click()"
                        EsAccion = True
                    Case Else
                        Enlace = String.Empty
                End Select

                ' Any type with a link navigates there. The link is registered for credential
                ' control only when SEGURIDAD_CREDENCIALES is enabled.
                If Not String.IsNullOrEmpty(Enlace) Then
                    onclick = "location.href='" & Enlace & "'"
                    If pCCom.Habilitado("SEGURIDAD_CREDENCIALES") Then
                        pCCom.AniadirURLHabitualParaControlDeCredenciales(Enlace)
                    End If
                End If

                Dim Tooltip As String = repositorio.Get_Tooltip
                ' The tab key is "Repositorio" + Id, which is also its key in pTabs for top-level
                ' repositories.
                Dim c As New WUCBarraPrincipal3_Tab("Repositorio" & repositorio.Id, pCCom.GetWord(repositorio.Nombre, Nothing), onclick, Tooltip)
                ' A repository counts as a development one when its Id contains "DEV", which is
                ' case-sensitive here.
                c.EsDesarrollo = repositorio.Id.Contains("DEV")

                c.Imagen = repositorio.IdImagen
                c.Descripcion = repositorio.Descripcion
                c.cssClass = repositorio.cssClass
                If c.EsDesarrollo Then
                    c.cssClass &= " PWRepositorioDesarrollo "
                    ' Development tabs are hidden with a CSS class while development is active but
                    ' the design tools are not visible, so BTRHdis_Click can show them after a
                    ' reload.
                    If pCCom.DesarrolloActivo And Not pCCom.DesarrolloVisible Then
                        c.cssClass &= " hidden "
                    End If
                End If
                c.Exposicion = repositorio.ModoPresentacionHijos

                c.Tipo = repositorio.Tipo
                c.OrdenGrupo = repositorio.Columna

                'Ejecuta la acción
                If EsAccion Then
                    c.EsAccion = True
                    ' The hidden button ID "BTRepActionCab" + Id matches both the onclick script
                    ' built above and the prefix that BtnLanzador_Click strips off.
                    Dim BTRepositorioHdis As New Button
                    BTRepositorioHdis.Style("display") = "none"
                    BTRepositorioHdis.ID = "BTRepActionCab" & repositorio.Id
                    AddHandler BTRepositorioHdis.Click, AddressOf BtnLanzador_Click

                    ' FindControl prevents adding a second control with the same ID, which would
                    ' make ASP.NET reject the page.
                    If Me.FindControl(BTRepositorioHdis.ID) Is Nothing Then 'comprueba si ya existe el control. No debería de darse
                        Me.Controls.Add(BTRepositorioHdis)
                    End If
                End If

                ' Children are converted before the parent tab is stored, so an error inside a
                ' child does not stop the parent from being added.
                If repositorio.RepositoriosHijos.Count > 0 Then
                    _estructurasAMenu(repositorio.RepositoriosHijos, c, Errores)
                End If

                ' Top-level repositories go into pTabs under their key, and nested ones go into
                ' the parent tab. A duplicate key throws and is recorded as an error.
                If menuPadre Is Nothing Then
                    pTabs.Add(c, "Repositorio" & repositorio.Id)
                Else
                    menuPadre.AddHijo(c)
                End If
            Catch ex As Exception
                ' The message is logged and also added to Errores with the id and internal name,
                ' which InicializarTabs shows in one alert.
                cUtilMisc.LogError(pCCom, ex.Message)
                Errores.Add("[" & repositorio.Id & "]" & _Apunte.cUtilCaracteresEspeciales.Grupo_Icono_Idioma(pCCom, repositorio.NombreInterno) & ":" & ex.Message)
            End Try
        Next
    End Sub


    Protected Sub BtnLanzador_Click(sender As Object, e As EventArgs)
        Dim Par As String = String.Empty
        Dim pFormuComprueba As cCatalogFormulario = Nothing
        Dim IdBoton As String = CType(sender, Button).ID
        Try

            ' "BTLanzadorCab" is tested before "BTLanzador" because it also starts with
            ' "BTLanzador". Example: "BTLanzadorCab7" selects the header form with element "7",
            ' and "BTLanzador7" selects the launcher form.
            If IdBoton.StartsWith("BTLanzadorCab") Then
                Par = CType(sender, Button).ID.Replace("BTLanzadorCab", String.Empty)
                pFormuComprueba = pFormularioCabecera
            ElseIf IdBoton.StartsWith("BTLanzador") Then
                Par = CType(sender, Button).ID.Replace("BTLanzador", String.Empty)
                pFormuComprueba = pFormularioLanzadores
            Else
                ' Any other ID is treated as a repository action, and removing "BTRepActionCab"
                ' leaves the repository id.
                Dim idReposi As String = CType(sender, Button).ID.Replace("BTRepActionCab", String.Empty)

                Dim pPlan As cRepositorio = pCCom.RepositorioXId(idReposi, Nothing)
                If pPlan Is Nothing Then
                    cUtilMisc.LogErrorYAlert(sender, "Repositorio:" & idReposi & " No existe o no es accesible ", pCCom, "BtnRepositorioAccion_Click(" & idReposi & ")", Page, "MyBody")
                    Exit Sub
                End If
                ' A missing repository and a forbidden one give the same alert. Access is audited
                ' only when allowed.
                Dim i As cRepositorioInfoEdicion = pPlan.Get_InfoEdicion
                If i.Prohibido Then
                    cUtilMisc.LogErrorYAlert(sender, "Repositorio:" & idReposi & " No existe o no es accesible ", pCCom, "BtnRepositorioAccion_Click(" & idReposi & ")", Page, "MyBody")
                    Exit Sub
                Else
                    cAuditoria.LogAudit_Repositorio_(pPlan, cAuditoria.eAuditoriaAccion.Acceso, i)
                End If
                ' The form id is loaded as the record. Par receives the button id from the
                ' repository through Get_NBFormulario_And_ButtonId.
                Dim Idform As String = pPlan.Get_IdFormulario
                pFormuComprueba = New cCatalogFormulario(pCCom)
                Dim NBFormulario As String = String.Empty
                pPlan.Get_NBFormulario_And_ButtonId(NBFormulario, Par)

                Dim esquema As cSys_EsquemaXMLBase = Nothing
                ' Development repositories load their form from the development XML schema. Others
                ' pass Nothing as the schema.
                If pPlan.Desarrollo Then esquema = pCCom.MiEsquemaXMLDev
                If Not pFormuComprueba.LoadXNombre(NBFormulario, esquema, True, False, String.Empty, String.Empty, True) Then
                    pFormuComprueba = Nothing
                    cUtilMisc.LogErrorYAlert(sender, "Repositorio:" & idReposi & " El formulario No existe : " & NBFormulario, pCCom, "BtnRepositorioAccion_Click(" & idReposi & ")", Page, "MyBody")
                    Exit Sub
                End If
                ' The data is loaded for that form id and IdRegistroDatos is set to the same id,
                ' so the click calculation sees that record.
                pFormuComprueba.CargarDatosDelformularioXId(Idform, False, False, False)
                pFormuComprueba.IdRegistroDatos = Idform
            End If

            If pFormuComprueba Is Nothing Then Exit Sub
            ' The clicked element must exist in the form and have an OnClick calculation.
            ' Otherwise the click does nothing.
            If Not pFormuComprueba.ElementosDiseno.Contains(Par) Then Exit Sub

            Dim oCatalogElementoFormulario As cCatalogFormularioElementoDiseno = CType(pFormuComprueba.ElementosDiseno(Par), cCatalogFormularioElementoDiseno)
            If oCatalogElementoFormulario.Calculo_OnClick Is Nothing Then Exit Sub
            Dim sError As String = String.Empty

            oCatalogElementoFormulario.Calculo_OnClick.ActualizarResultadoCalculo(Nothing, Nothing, pFormuComprueba, sError, CDebugItem.eTipoCodigo.OnClick, oCatalogElementoFormulario.TrazaParaDebug & "[ Click ]")
            ' The calculation is updated first. Result functions run only when it produced some.
            If Not oCatalogElementoFormulario.Calculo_OnClick.ContieneFunciones Then Exit Sub
            Dim r As Boolean = False
            Dim vFunc As cEjecutorDeFuncionesResultado_Para_Usar_En_Web = New cEjecutorDeFuncionesResultado_Para_Usar_En_Web(pCCom, Page, Nothing)

            ' The plain web executor is replaced by the form-bound one when a modal control form
            ' has been assigned.
            If CFParaElmentosModales IsNot Nothing Then
                vFunc = New cEjecutorDeFuncionesResultado_ParaUsarEnFormularios(CFParaElmentosModales, Page)
            End If


            r = vFunc.EjecutarFuncionesResultado(oCatalogElementoFormulario.Calculo_OnClick.FuncionesResultadoCalculo, sError)
            ' An error is alerted only when execution failed and left a message. A failure with an
            ' empty sError passes silently.
            If Not r And Not cUtilCadena.IsNull(sError) Then
                cUtilMisc.LogErrorYAlert(sender, sError, pCCom, "BtnLanzador_Click(" & Par & ")", Page, "MyBody")
            End If

        Catch ex As Exception
            cUtilMisc.LogExcepcionYAlert(sender, ex, pCCom, "BtnLanzador_Click(" & Par & ")", Page, "MyBody")
        End Try

    End Sub

End Class
