' Drives a search page: it picks a stored search, renders its form, runs it, and points an inner
' results iframe at a listing of the matching records. Page_Load decides the mode from the query
' string, restores the previous request's state from Session, rebuilds the list of searches and
' the form, and then renders. The button handlers act on that rebuilt state. Page_Unload writes
' the state object back to Session under the same key, so the next postback can pick it up. The
' request order (load, events, prerender, unload) is what keeps the shared state consistent.
Imports _Apunte
Imports System.Web.UI.WebControls
Imports _Comunes.cUtilCadena
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web


Partial Class WFBusquedaForm
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Per-request state. On a postback it is replaced wholesale by the object saved in Session on
    ''' the previous Unload.
    ''' </summary>
    Protected pAux As New cWFBusquedaFormAux_

    'Auxiliar Iframe de Resultados
    Protected IFRRedim As String = ""
    ''' <summary>
    ''' Set only when CargarFormulario builds a form. The refresh and clear handlers depend on it
    ''' having been built during Load.
    ''' </summary>
    Protected pControlFormulario As cControlFormulario = Nothing

    ''' <summary>
    ''' Chosen by EstablecerModoFuncionamiento from the Id and IDB query parameters.
    ''' </summary>
    Protected Enum eModoFuncionamiento
        ConArbolDeBusquedas = 0
        IFrameParametrizado = 1
        ModoMixto = 3
    End Enum
    Protected pModoFuncionamiento As eModoFuncionamiento = eModoFuncionamiento.ConArbolDeBusquedas


    Protected ParamIdArbol As String = ""
    Protected ParamIdRep As String = ""

    ''' <summary>
    ''' Serializable because it is stored in Session between requests.
    ''' </summary>
    <Serializable>
    Protected Class cWFBusquedaFormAux_
        Inherits cAuxPage_

        ''' <summary>
        ''' Searches listed in tree mode. The click handler looks them up by key, and the first one
        ''' is reached by the 1-based index of a VB Collection.
        ''' </summary>
        Public pBusquedas As Collection = Nothing
        ''' <summary>
        ''' Iframe address restored by the clear button. It defaults to the empty page; in mixed
        ''' mode it is the activities list.
        ''' </summary>
        Public URLPrimervistazoDefault As String = ""
        Public IframeResultadosSRC As String = ""
        Public Busqueda As cBusqueda = Nothing

        ''' <summary>
        ''' The setter discards its value. The getter reads through Busqueda, so Busqueda must be
        ''' set before it is read.
        ''' </summary>
        Public Overrides Property Formulario As cCatalogFormulario
            Get
                Return Busqueda.FormularioBusqueda
            End Get
            Set(value As cCatalogFormulario)
            End Set
        End Property

    End Class

    Protected ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return CType(Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property
    Protected ReadOnly Property ApplicationInstance() As ASP.global_asax
        Get
            Return CType(Context.ApplicationInstance, ASP.global_asax)
        End Get
    End Property
    ''' <summary>
    ''' Returns the group part that Grupo_Icono_Idioma extracts from the search text, or an empty
    ''' string when no search is selected.
    ''' </summary>
    Protected ReadOnly Property NombreBusqueda() As String
        Get

            If pAux.Busqueda Is Nothing Then Return ""

            Dim lIcono As String = "" : Dim lGrupo As String = ""
            cUtilCaracteresEspeciales.Grupo_Icono_Idioma(cCom, pAux.Busqueda.Texto, lIcono, lGrupo)
            Return lGrupo
        End Get
    End Property

    Protected ReadOnly Property cCom() As _Apunte.cComunArea
        Get
            ' Because it reads from pAux, after a postback restore it returns the restored
            ' object's value, not the one created at the start of Load.
            Return pAux.pb_Com
        End Get
    End Property

    Protected PreferenciasDeUsuario As cPreferenciasDeUsuario = Nothing

    Protected Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try

            ' The attribute is removed and then rebuilt below, so the resize call is either the
            ' whole onload handler or is appended to whatever PrepararPagina_ put there.
            Me.MyBody.Attributes.Remove("onload")

            pAux.pb_Com = PrepararPagina_(OO:=Me, PreferenciasDeUsuario:=PreferenciasDeUsuario,
                                          pTraducirJS_:=True,
                                          pScrJavascript:="./JsLibs/paginas/JSBusquedaForm.js")

            pAux.vSesionName = "WFBusquedaForm"

            ' IdRep is later appended to every results URL.
            ParamIdRep = Str2StrNum(IIf(Request.QueryString("IdRep") Is Nothing, "", Request.QueryString("IdRep")), "")

            If Me.MyBody.Attributes("onload") Is Nothing Or Me.MyBody.Attributes("onload") = "" Then
                Me.MyBody.Attributes("onload") = "javascript:RedimensionaPaginaPadre();"
            Else
                Me.MyBody.Attributes("onload") += " RedimensionaPaginaPadre();"
            End If

            ' This must run before the postback restore. On a postback, the search it loads from
            ' IDB is replaced by the restored pAux.
            EstablecerModoFuncionamiento()

            ' On postbacks this default is overwritten by the value carried in the restored state.
            pAux.URLPrimervistazoDefault = "./WFVacia.aspx"

            If IsPostBack Then
                RecuperarDatosTrasPostback()
            Else
                ' In mixed mode the results iframe opens on the activities list for the tree Id.
                ' For example, Id=5 with IdRep=2 gives
                ' ./WFListaActividades.aspx?Id=5&IFRRedim=<iframe id>&IdRep=2&BF=1.
                If pModoFuncionamiento = eModoFuncionamiento.ModoMixto Then
                    pAux.URLPrimervistazoDefault = "./WFListaActividades.aspx?Id=" & ParamIdArbol &
                                                    "&IFRRedim=" & IframeResultados.ID &
                                                    "&IdRep=" & ParamIdRep & "&BF=1"
                    IframeResultados.Attributes("src") = pAux.URLPrimervistazoDefault


                End If
            End If

            ' Runs on every request, because the dynamically created link buttons must exist again
            ' before postback click events are raised. The list is only reloaded from the database
            ' on the first request.
            CargarBusquedas(Not IsPostBack)

            If Not pAux.Busqueda Is Nothing Then
                ' Stored form data is loaded only on the first request; on postbacks the form is
                ' rebuilt without reloading.
                CargarFormulario(pAux.Busqueda, Not IsPostBack)
            End If

            visualizar()

        Catch ex As Exception
            LogExcepcionYAlert(Me, ex, cCom, "Load", Me, "MyBody")
        End Try
    End Sub

    Protected Sub visualizar()

        LinkButtonRefrescar.Text = " " & cCom.GetWord("¬Buscar") & " "
        LinkButtonLimpiar.Text = " " & cCom.GetWord("¬Limpiar") & " "

        LinkButtonRefrescar.CssClass = " btn btn-default PWButton "
        LinkButtonLimpiar.CssClass = " btn btn-default PWButton "


        ImgSimboloExpand.Src = cAppIco.UrlIcoXNombre("mini_up.gif", cCom)
        Dim lScriptUp, lScriptDown As String
        ' Emits two client functions that return the expand and collapse icon URLs for the page
        ' script.
        lScriptUp = "function f_busquedaform_get_icono_up() { return '" & cAppIco.UrlIcoXNombre("mini_up.gif", cCom) & "';} "
        lScriptDown = "function f_busquedaform_get_icono_down() { return '" & cAppIco.UrlIcoXNombre("mini_Down.gif", cCom) & "';} "
        Me.MyBody.Controls.Add(fAux_Script(lScriptUp))
        Me.MyBody.Controls.Add(fAux_Script(lScriptDown))

        ' Receives the name of the iframe hosting this page. It is empty unless IDB was supplied.
        Me.HiddenNombreIFRameContenedorDeEstaPagina.Value = IFRRedim


    End Sub

    Protected Sub RecuperarDatosTrasPostback()
        ' Key shared with Page_Unload. It is removed after reading, so a missing entry leaves the
        ' freshly built pAux in place.
        Dim lAux As cWFBusquedaFormAux_ = Session("WFBusquedaForm")
        If lAux Is Nothing Then
        Else
            pAux = lAux
            pAux.ReabrirBD_()
            ' Translation flag taken from the current query string instead of the stored object.
            pAux.pb_Com.Traducir = Request.QueryString("traducir")
            IframeResultados.Attributes("src") = lAux.IframeResultadosSRC

            Session.Remove("WFBusquedaForm")
        End If
    End Sub
    ''' <summary>
    ''' Returns the live pAux itself, not a copy, after recording the iframe address as the events
    ''' of this request left it.
    ''' </summary>
    Protected Function GuardarDatosParaPostback() As cWFBusquedaFormAux_
        Dim lRet As cWFBusquedaFormAux_ = pAux
        lRet.pb_Com = cCom
        lRet.IframeResultadosSRC = IframeResultados.Attributes("src")
        Return lRet
    End Function

    Protected Sub EstablecerModoFuncionamiento()
        ' Without IDB the page lists all searches. With IDB it shows only that search, in mixed
        ' mode when Id is also non-empty, and it hides the list, header and toolbar.
        ParamIdArbol = IIf(Request.QueryString("Id") Is Nothing, "", Request.QueryString("Id"))
        If (Request.QueryString("IDB") Is Nothing) Then
            pModoFuncionamiento = eModoFuncionamiento.ConArbolDeBusquedas
        Else
            pModoFuncionamiento = eModoFuncionamiento.IFrameParametrizado
            If ParamIdArbol <> "" Then
                pModoFuncionamiento = eModoFuncionamiento.ModoMixto
            End If
            pAux.Busqueda = New cBusqueda(cCom)

            ' If the id does not load, Busqueda stays Nothing, and CargarBusquedas then shows the
            ' empty message.
            If Not pAux.Busqueda.LoadXId(Request.QueryString("IDB")) Then
                pAux.Busqueda = Nothing
            End If
            Me.DivBusquedas.Style("display") = "none"
            Me.DivCabecera.Style("display") = "none"
            Me.DivBarra.Style("display") = "none"
            IFRRedim = Request.QueryString("IFRRedim")
        End If
    End Sub

    Protected Sub Page_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender
        ' Appends the translation flag once, choosing the separator from the existing address.
        ' With Traducir "es", ./WFVacia.aspx becomes ./WFVacia.aspx?traducir=es, and
        ' ./WFInfo.aspx?msj=X becomes ./WFInfo.aspx?msj=X&traducir=es.
        If Not String.IsNullOrEmpty(pAux.pb_Com.Traducir) AndAlso Not Me.IframeResultados.Attributes("src").Contains("traducir=") Then
            Me.IframeResultados.Attributes("src") &= If(Me.IframeResultados.Attributes("src").Contains("?"), "&", "?") & "traducir=" & pAux.pb_Com.Traducir
        End If
    End Sub

    Protected Sub Page_SaveStateComplete(sender As Object, e As System.EventArgs) Handles Me.SaveStateComplete
        Try
            ' Exceptions in this step are ignored, so the response is still sent.
            cUtilModal.GestionDeCamposModales(Me.DivCapaModal, Me.DivCapaOpaca, Me.Hidden_IndicativoModal, Me,
                                              pAux.pControlesOcultosParaVisualizarCapaModal, pControlFormulario)
            Me.HiddenCurrentValueFormXPage.Value = pAux.vSesionName

        Catch ex As Exception

        End Try
    End Sub

    Protected Sub Page_Unload(sender As Object, e As EventArgs) Handles Me.Unload
        ' Saving must happen here, after all event handlers, so that the stored iframe address
        ' reflects the last search or clear.
        Session("WFBusquedaForm") = GuardarDatosParaPostback()
        SalirDeLaPagina(pAux.pb_Com, Session)
    End Sub

    Public Sub CargarBusquedas(Refresco As Boolean)
        Try
            ' In the IDB-driven modes no list is shown. An empty collection is kept so the click
            ' lookup finds nothing.
            If pModoFuncionamiento = eModoFuncionamiento.IFrameParametrizado Or
                pModoFuncionamiento = eModoFuncionamiento.ModoMixto Then
                pAux.pBusquedas = New Collection
                If pAux.Busqueda Is Nothing Then
                    SinBusquedas()
                End If
                Exit Sub
            End If

            ' Reloads the searches defined for the Agenda table on the first request, or whenever
            ' nothing is cached.
            If (pAux.pBusquedas Is Nothing) Or Refresco Then
                pAux.pBusquedas = cBusqueda.BusquedasXTabla(OO:=cCom, pNombreDeLaTabla:="Agenda")
            End If

            If pAux.pBusquedas Is Nothing Then
                SinBusquedas()
                Exit Sub
            End If

            If pAux.pBusquedas.Count = 0 Then
                SinBusquedas()
                Exit Sub
            End If
            ' A single search is selected automatically, so its form is loaded without a click.
            If pAux.pBusquedas.Count = 1 Then
                pAux.Busqueda = pAux.pBusquedas(1)
            End If
            Dim H_Tabla As New HtmlControls.HtmlTable
            H_Tabla.Style("width") = "100%"
            For Each oBusqueda As cBusqueda In pAux.pBusquedas
                Dim row As New HtmlControls.HtmlTableRow
                ' The row and button ids embed the search id. The click handler recovers the id by
                ' stripping the BusquedaLB prefix.
                row.ID = "Busqueda" & oBusqueda.Id
                row.Style("cursor") = "pointer"
                row.Attributes("class") = " PWTableRow PWTableRow2 "

                ' Marks the row of the selected search as active instead of using the default row
                ' classes.
                If Not pAux.Busqueda Is Nothing AndAlso oBusqueda.Id = pAux.Busqueda.Id Then

                    row.Attributes("class") = " active "
                End If

                Dim Imagen As New HtmlImage
                Imagen.Attributes("class") = " PWicono "
                Imagen.Src = cAppIco.UrlIcoXNombre("cabecera_boton_refrescar.gif", cCom)
                Imagen.Style("text-decoration") = "none"
                Imagen.Style("border") = "0px"
                Imagen.Alt = oBusqueda.Texto

                Dim Label As New Label
                Label.Text = oBusqueda.Texto
                Label.CssClass = " PWTexto "

                Dim H_Link As New WebControls.LinkButton
                H_Link.ID = "BusquedaLB" & oBusqueda.Id
                H_Link.Style("text-decoration") = "none"
                H_Link.Style("border") = "0px"
                H_Link.Controls.Add(Imagen)
                H_Link.Controls.Add(Label)

                ' The handler is re-attached on every rebuild, because the control is new on each
                ' request.
                AddHandler H_Link.Click, AddressOf SeleccionDeFormularioDeBusqueda_Click

                Dim H_Cel As New HtmlControls.HtmlTableCell
                H_Cel.Controls.Add(H_Link)

                row.Cells.Add(H_Cel)
                H_Tabla.Rows.Add(row)

            Next oBusqueda

            ' Clearing first keeps a re-render, such as after a click, from adding a second table.
            Me.DivBusquedas.Controls.Clear()
            Me.DivBusquedas.Controls.Add(H_Tabla)

        Catch ex As Exception
            LogExcepcionYAlert(Me, ex, cCom, "CargarBusquedas", Me.Page, "MyBody")
        End Try
    End Sub

    Public Sub SinBusquedas()
        Me.DivBusquedas.Controls.Clear()
        Me.DivBusquedas.InnerText = " No hay Busquedas Definidas"
        Me.DivBusquedas.Attributes("class") = " PWFondo "
        Me.DivBusquedas.Style("text-align") = "center"
        ' Also empties the form panels, so no stale form remains beside the message.
        Me.DivPaneles.Controls.Clear()
        Me.DivPaneles.Attributes("class") = " PWFondo "
    End Sub

    Public Sub CargarFormulario(aBusqueda As cBusqueda, Optional CargarDatos As Boolean = True)
        Try
            ' The previous form is removed even when the new search is Nothing or has no form. In
            ' that case the form area stays empty.
            Me.DivForm.Controls.Clear()
            pAux.Busqueda = aBusqueda
            If pAux.Busqueda Is Nothing Then Exit Sub
            If pAux.Busqueda.FormularioBusqueda Is Nothing Then Exit Sub

            If CargarDatos Then
                ' Fills the search form with stored values for the current contract.
                pAux.Busqueda.CargaDatosDelFormularioDeBusqueda(cCom.MiContratoId)
            End If

            pControlFormulario = cControlFormulario.GetApropiateControlFormulario(Me, pAux.Busqueda.FormularioBusqueda)
            ' The form is embedded without its own save button or change tracking, because the
            ' refresh button saves it instead.
            pControlFormulario.MostrarBotonDeGrabar = False
            pControlFormulario.IncluirControlDeCambiosPropioAlCrearElFormulario = False
            pControlFormulario.ConstruirControl()
            pControlFormulario.Style("width") = "100%"
            pControlFormulario.Style("height") = "100%"

            Me.DivForm.Controls.Add(pControlFormulario)
            ' The container is sized in pixels to the dimensions reported by the built form.
            Me.DivForm.Style("height") = "" & pControlFormulario.Altoform_ & "px"
            Me.DivForm.Style("width") = "" & pControlFormulario.Anchoform & "px"

        Catch ex As Exception
            LogExcepcionYAlert(Me, ex, cCom, "CargarBusquedas", Me.Page, "MyBody")
        End Try
    End Sub

    Protected Sub SeleccionDeFormularioDeBusqueda_Click(sender As Object, e As EventArgs)
        ' For example, a sender id of BusquedaLB12 yields key 12. Nothing happens if the
        ' collection has no entry with that key.
        Dim lIDBusquedas As String = DirectCast(sender, WebControls.LinkButton).ID.Replace("BusquedaLB", "")
        If Not pAux.pBusquedas Is Nothing Then
            If pAux.pBusquedas.Contains(lIDBusquedas) Then
                CargarFormulario(pAux.pBusquedas(lIDBusquedas))
                ' Re-renders the list so the active row follows the new selection.
                CargarBusquedas(False)
            End If
        End If

    End Sub

    Protected Sub ButtonRefescar_Click(sender As Object, e As EventArgs) Handles LinkButtonRefrescar.Click
        Try

            If pControlFormulario Is Nothing Then Exit Sub
            Dim lStrError As String
            lStrError = ""
            ' Posted values are copied into the form and saved before searching, so
            ' GetListaIDSResultadoBusqueda sees the current criteria. A failed save shows its
            ' error and runs no search.
            pControlFormulario.Web2Form(lStrError)
            If Not pControlFormulario.SaveForm_(cCom.MiContratoId.ToString, lStrError,
                       pEsDesdeWeb:=True, pEsDesdeListadoEnMiMismaPag:=False, pEsDesdeListadoEnOtraPag:=False,
                       pCreandoNuevo:=False) Then
                LogErrorYAlert(Me, lStrError, cCom, String.Empty, Me.Page, "MyBody")
                Exit Sub
            End If

            Dim lListadoDeIDses As String
            lListadoDeIDses = pAux.Busqueda.GetListaIDSResultadoBusqueda()

            ' No matches loads an info page with a message key instead of the list.
            If lListadoDeIDses = "" Then
                IframeResultados.Attributes("src") = "./WFInfo.aspx?msj=¬MSJ0002"
            Else
                ' The NodeTag carries the search id. For id 7 it is WFListaActividades_Busqueda7,
                ' which is the same string as the Session key written below.
                Me.IframeResultados.Attributes("src") = "./WFRedirect.aspx?rwait=1&url=" &
                            "./WFListaActividades.aspx?Identif=BusquedaPre&NodeTag=WFListaActividades_Busqueda" & pAux.Busqueda.Id &
                            "&IFRRedim=" & IframeResultados.ID &
                            "&IdRep=" & ParamIdRep

                Dim lPrimervistazoAtributo As New cPrimerVistazoAtributo(cCom)
                lPrimervistazoAtributo.Nombre = "Busqueda:" & pAux.Busqueda.Texto

                ' The id list is inserted as it stands. For example, "3,8" gives WHERE ID in (
                ' Select id From Agenda where id in (3,8)).
                Dim lSQLwhere As String =
                        " WHERE ID in ( Select id From Agenda where id in (" & lListadoDeIDses & "))"

                lPrimervistazoAtributo.SqlCond = lSQLwhere

                ' When the search defines its own listing settings, its select, count, grouping,
                ' order, sum, variables and designer are carried over, and only the condition is
                ' replaced.
                If Not (pAux.Busqueda.PrimerVistazoAtributo Is Nothing) Then
                    lPrimervistazoAtributo.SqL4Select = pAux.Busqueda.PrimerVistazoAtributo.SqL4Select
                    lPrimervistazoAtributo.Sql4Count = pAux.Busqueda.PrimerVistazoAtributo.Sql4Count
                    lPrimervistazoAtributo.SqlFromGroup = pAux.Busqueda.PrimerVistazoAtributo.SqlFromGroup
                    lPrimervistazoAtributo.SqlOrden = pAux.Busqueda.PrimerVistazoAtributo.SqlOrden
                    lPrimervistazoAtributo.SqlSum = pAux.Busqueda.PrimerVistazoAtributo.SqlSum
                    lPrimervistazoAtributo.SqlVariables = pAux.Busqueda.PrimerVistazoAtributo.SqlVariables
                    lPrimervistazoAtributo.CatalogFormularioDesigner = pAux.Busqueda.PrimerVistazoAtributo.CatalogFormularioDesigner
                End If


                Me.Session("WFListaActividades_Busqueda" & pAux.Busqueda.Id) = lPrimervistazoAtributo
            End If

        Catch ex As Exception
            LogExcepcionYAlert(Me, ex, cCom, "ButtonRefescar_Click", Me.Page, "MyBody")
        End Try
    End Sub

    Protected Sub ButtonLimpiar_Click(sender As Object, e As EventArgs) Handles LinkButtonLimpiar.Click

        If pAux.Busqueda Is Nothing OrElse pAux.Busqueda.FormularioBusqueda Is Nothing Then
            Exit Sub
        End If
        ' Clears the form data and then saves the cleared values, so the empty criteria persist.
        pAux.Busqueda.FormularioBusqueda.LimpiarDatosDelFormulario(True)
        pControlFormulario.pFormulario.GuardarValoresDelFormulario_(cCom.MiContratoId.ToString, "",
                            True, True,
                            False, False, False,
                            "", "",
                            True, False, True)

        ' Rebuilds the form without reloading data, so the cleared values are shown. The results
        ' iframe then returns to its default address.
        Me.CargarFormulario(Me.pAux.Busqueda, False)

        Me.IframeResultados.Attributes("src") = pAux.URLPrimervistazoDefault

        Exit Sub

    End Sub


End Class
