Option Strict OFF
Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Data.OleDb
Imports System
Imports System.Web.UI

Imports System.Data.SqlClient
Imports _Apunte.BDDVariables
Imports _Apunte.BDDComun
Imports _Apunte.cCatalogFormulario
Imports System.Web.UI.HtmlControls
Imports System.Collections.Generic

Imports _Comunes.cUtilCadena
Imports _Apunte
Imports _Apunte.cApunteGen

Public Class WFFormulario
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    Protected pAux As New cWFFormularioAux_

    'en la declaración de  las variables publicas
    'comprobar que cada una ESTÁ inicializada si es llamada en JSFORMULARIO

    Protected pCFormulario As cControlFormulario
    Protected pControlesOcultosParaVisualizarCapaModal As New Collection

    Protected pCamposFormulario As New Collection

    Protected MultiViewformulario As System.Web.UI.WebControls.MultiView = Nothing

    '==================================================================================================================================================
    '========================== PROPIEDADES DE pAux ==========================
    Protected ReadOnly Property OpenformInfo() As cOpenFormInfo
        Get
            OpenformInfo = pAux.OpenformInfo
        End Get
    End Property
    '========================== PROPIEDADES DE pAux ==========================
    '==================================================================================================================================================

#Region "Control de Acceso: Recepción de Token"
    'en esta variable la inicializamos desde la funcion LeerPropiedadesDeCargaDelFormulario(la cual se llama en page_load(el primer paso de cargar la pagina)
    Protected pIdentif As String = String.Empty

    Protected pModo As String = String.Empty
    Protected pPrint As Boolean = False
    Protected pCab As Boolean = False
    Protected pRedimensionarIframe As Boolean = True
    Protected pTitulo As String = String.Empty
    Protected pApp As String = String.Empty
    'pb 6557
    Protected pConcambios As Boolean = False
    'control tocado que tengan cambiar en otra página.
    Protected pIFRRedim As String = String.Empty
    'Si un formulario esta declarado modal pero es estático tengo que mantener la lógica de las primeras versiones
    Protected pResizewindow As String = String.Empty
    '225500
    Protected pMostrarBotonDeGrabar As Boolean = True
    Protected pCerrado As Boolean = False

    'Aqui guardaremos si queremos redimensionar
    Protected pRedimensionarPagina As Boolean = False

    Protected pW As Integer = 50 'posicion izquierda
    Protected pH As Integer = 150 'posicion superior

    Protected pParamW As Integer = 0
    Protected pParamH As Integer = 0

    Protected pPantallaCompleta As Boolean = False

    'Impresion de contenido en VDA
    Protected JSPrint As String = String.Empty

    Protected PreferenciasDeUsuario As _Apunte.cPreferenciasDeUsuario = Nothing

    '========================== PROPIEDADES DE pAux ==========================

    Protected ReadOnly Property AbiertoDesdeToken() As Boolean
        Get
            ' Without a tk value, or when it differs from cCom.MiToken, the page behaves as if it
            ' were opened normally.
            If IsNull(Request.QueryString.Item("tk")) Then
                Return False
            Else
                Return Request.QueryString.Item("tk") = cCom.MiToken
            End If
        End Get
    End Property

    ''' <summary>
    ''' Genera en el servidor (para este dominio/aplicacion) un esquema XML asociado a un formulario.
    ''' La información contenida en este XML es sensible y queda protegida por el cifrado de una clave de acceso
    ''' La clave de cifrado proviene del token (tk: ver clase cToken) 
    ''' </summary>
    Protected Sub GenerarEsquemaXMLDelFormulario()
        If cCom.MiToken Is Nothing = False And AbiertoDesdeToken = True AndAlso cCom.MiEsquemaXML IsNot Nothing Then
            If cCom.MiEsquemaXML.Version = cSys_EsquemaXMLBase.eVersionEsquemaXML.Ver1 Then 'SOLO COMVERSION1
                cCom.GenerarEsquemaXMLV1(pAux.OpenformInfo.Nombre)
            ElseIf cCom.MiEsquemaXML.Version = cSys_EsquemaXMLBase.eVersionEsquemaXML.Ver3 Then
                cCom.GenerarEsquemaXMLV3(pAux.OpenformInfo.Nombre)
            End If
        End If
    End Sub

#End Region

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            LeerPropiedadesDeCargaDelFormulario()
            ' The session key depends on the "identif" query value read just above, so two windows
            ' opened with the same identif share and overwrite one session entry.
            pAux.vSesionName = "WFFormulario" & pIdentif

            'Se limpian todas las sesiones del contenido iFrame solo cuando el usuario se recarga (ctrl+F5) ó cierra la pagina ó sale del formulario
            If Not IsPostBack Then
                ' A first load with an identif that is already in use starts clean instead of
                ' picking up the previous window's state.
                Session.Item("WFFormulario" & pIdentif) = Nothing
                ViewState.Clear()
            End If


            'inicializa el body para que no coloque lo de setfocus
            Me.MyBody.Attributes.Item("onload") = String.Empty

            ' Must run before anything that reads cCom, since cCom returns pAux.pb_Com. On a
            ' postback the object built here is then replaced by the one restored from the
            ' session.
            pAux.pb_Com = cUtilMisc.PrepararPagina_(Me, PreferenciasDeUsuario, True, "./JsLibs/paginas/JSFormulario.js", False, False, True, 0, True)

            '%%%%%%%%%%%%%%%%%%% CABECERA %%%%%%%%%%%%%%%%%%%
            If pCab Then
                Me.WFFormulario_Cabecera.Style.Item("display") = "block"
                ' The header adds 50px to the base height of 150 before the form height is added.
                pH = pH + 50 'le sumamos si hay cabecera
            Else
                Me.WFFormulario_Cabecera.Style.Item("display") = "none"
            End If

            If pPrint Then
                'pb 6557
                'si pResizewindow es string vacío, el método RedimensionarPagina no entra
                pResizewindow = CStr(False)
                'pb 6557
                'si lo ponemos '' en pIFRRedim, en el método Form2Web no entra a ejecutar lo que ahí está capturado
                pIFRRedim = ""
                '==================
                JSPrint = "window.print();"
            End If
            If Not pRedimensionarIframe Then
                Me.HiddenInfo_RedimensionarIframe.Value = 0
            End If
            '%%%%%%%%%%%%%%%%%%% FIN CABECERA %%%%%%%%%%%%%%%%%%%
            If pModo = "modal" Then

            Else
                'MODAL= SI TIENE FORMA DE MODAL , SE REDIMENSIONA SEGUN EL FORMULARIO. ESTATICO= Se tiene que mostrar con el tamaño fijado del VIEW
                pModo = "page"
                ' Every modo other than "modal" is treated as "page". Only page mode reads W and H
                ' and resizes the window.
                pRedimensionarPagina = True

                'cargamos los parámetros para su posterior redimensión
                Dim RecogeW As String = CStr(IIf(Request.QueryString.Item("W") Is Nothing, "", Request.QueryString.Item("W")).Trim)
                ' "100%" is not numeric, so pParamW stays 0 and only pPantallaCompleta records the
                ' request.
                If IsNumeric(RecogeW) Then pParamW = Val(RecogeW)

                'Ajustar Pagina a 100% del Ancho - #25006
                If RecogeW = "100%" Then
                    pPantallaCompleta = True
                End If

                Dim RecogeH As String = CStr(IIf(Request.QueryString.Item("H") Is Nothing, "", Request.QueryString.Item("H")).Trim)
                If IsNumeric(RecogeH) Then pParamH = Val(RecogeH)

                'Ajustar Pagina a 100% del Alto - #25006
                If RecogeH = "100%" Then
                    pPantallaCompleta = True
                End If
            End If

            '%%%%%%%%%%%%%%%%%%% Collection OcultarControlesModal %%%%%%%%%%%%%%%%%%%
            'GESTION DE CAMPOS MODALES SE VA A REALIZAR EN EL SAVESTATECOMPLETE 

            If IsPostBack Then
                'PB 4717
                'METE LOS DATOS EN GLOBAL_APPLICATION
                'Hay que guardar la sesion de pAux cuando se recupera se cambia el pb_com 
                RecuperarDatosTrasPostback()
            Else

                ' The schema is generated on the first load only, and only when the tk query value
                ' equals cCom.MiToken.
                GenerarEsquemaXMLDelFormulario()

                pAux.Formulario = New _Apunte.cCatalogFormulario(Me.cCom)

                ' When the named form cannot be loaded, Page_Load exits here, so no title,
                ' resizing or presentation scripts are added.
                If Not pAux.Formulario.LoadXNombre(OpenformInfo.Nombre, Nothing, True, False, String.Empty, String.Empty, True) Then
                    pAux.Formulario = Nothing
                    NoHayformulario()
                    Exit Sub
                End If

                Try
                    pAux.Formulario.CargarDatosDelformularioXId(OpenformInfo.Id, False, False, False)
                    If Not IsNull(OpenformInfo.PadreId) Then
                        pAux.Formulario.IdRegistroDatosPadre = OpenformInfo.PadreId
                    End If

                Catch ex As Exception
                    cUtilMisc.LogExcepcionYAlert(Me, ex, cCom, "Page_Load", Me, MyBody.ID)

                End Try
                '%%%%%%%%%%%%%%%%%%% FIN Collection OcultarControlesModal %%%%%%%%%%%%%%%%%%%
            End If

            ' On a postback this is the only check that catches a lost session entry, because the
            ' load above runs on the first request only.
            If IsNull(OpenformInfo.Nombre) Then
                NoHayformulario()
                Exit Sub
            End If

            'Comprobamos si queremos que nos muestre el botón de grabar
            If OpenformInfo.SoloLectura = True Or pCab = False Then
                pMostrarBotonDeGrabar = False
            End If

            'Aquí es donde se crea el objeto cCatalogFormulario
            'y los controles
            Form2Web()

            'Añadimos el app al título siempre y cuando este 
            pApp = Me.cCom.Get_ConfigValue2("CONFIG_NOMBRE_DE_APLICACION")
            pApp = If(IsNull(pApp), String.Empty, Me.cCom.GetWord(pApp.Trim, Nothing))

            If pCab Then
                'Establezco el título del formulario antes de traducirlo 
                'y posteriormente sustituir la variables de sus componentes
                If pTitulo Is Nothing Then pTitulo = cUtilCaracteresEspeciales.Grupo_Icono_Idioma(cCom, pAux.Formulario.Titulo)


                WFFormulario_TituloCabecera.InnerText = pTitulo

                '#22732 Usuario Sesión visualización sesiones en elementos pantalla Formularios                
                If OpenformInfo.Id = "-1" Or IsNull(OpenformInfo.Id) = True Or pMostrarBotonDeGrabar = False Or OpenformInfo.SoloLectura = True Then
                    Me.WFFormulario_GUARDAR.Style.Item("display") = "none"
                    Me.WFFormulario_GUARDARySALIR.Style.Item("display") = "none"
                End If

            Else
                Me.WFFormulario_Cabecera.Style.Item("display") = "none"
            End If

            ' Resizing happens on the first load only, so postbacks never move or resize the
            ' browser window again.
            If pRedimensionarPagina And Not IsPostBack Then
                'Redimensionar a sus dimensiones
                RedimensionarPagina()
            End If

            If pModo = "page" AndAlso cCom.Habilitado("CONFIG_LIMPIAR_SESSION_CONTIMEOUT") = True Then
                Me.MyBody.Controls.Add(cLimpiarVariablesDeSesionEnDesuso.CreateControl("WFFormulario" & pIdentif, cCom))
            End If

            '%%%%%%%%%%%%%%%%%%% PRESENTACION DE PAGINA %%%%%%%%%%%%%%%%%%%
            PresentacioDePagina()

            'Aviso error alert
            cUtilMisc.MostrarAvisoErroresPagina(cCom, Me.Page)


        Catch ex As Exception
            cUtilMisc.LogExcepcionYAlert(Me, ex, cCom, "Page_Load", Me, MyBody.ID)
        End Try

    End Sub

    '========================================================================================================================================
    Protected Sub LeerPropiedadesDeCargaDelFormulario()

        ' identif keeps several form windows apart within one session and is part of every session
        ' key this page uses.
        pIdentif = IIf(Request.QueryString.Item("identif") Is Nothing, String.Empty, Request.QueryString.Item("identif")).ToString.Trim
        '#21060  [Pendientes UD Nª 29] - Pte - 0021060: [Pendientes UD Nª 29] Inconsistencia entre las pestañas y los botones del formulario (Administrador Aplicación)

        'PB 6577 Habrá veces que dada la forma de navegación deberíamos cerrar el formulario y no mostrarlo, porque una vez cerrado no hay más opciones
        Dim ofi As Object = Session("WFFormulario" & pIdentif)

        'PB 6830 Si es postback no necesitamos leer más datos, ya que no habrá ningún otro WFFramework con el id
        If Not IsPostBack Then
            'Recibe cuando la solicitud la hace otro control
            If TypeOf (ofi) Is cOpenFormInfo Then
                pAux.OpenformInfo = ofi
            Else
                OpenformInfo.Nombre = cUtilMisc.SaniticeParametro(IIf(Request.QueryString.Item("form") Is Nothing, String.Empty, Request.QueryString.Item("form")).ToString.Trim)

                'Esto no es mu adecuado porque el valor de identif debe de ser simbólico y no debería de reutilizarse siempre el mismo valor
                'sino que debería de ir variando SIEMPRE, pero al ser un método bastante complejo arreglar este error, y que es 
                'práticamente imposible que se de en la aplicación, 

                OpenformInfo.Id = cUtilMisc.SaniticeParametro(IIf(Request.QueryString.Item("id") Is Nothing, String.Empty, Request.QueryString.Item("id")).ToString.Trim)
                OpenformInfo.PadreId = cUtilMisc.SaniticeParametro(IIf(Request.QueryString.Item("padreid") Is Nothing, "", Request.QueryString.Item("padreid")).ToString.Trim)
                ' readonly is false only when it is absent or "0". Any other value makes the form
                ' read-only.
                OpenformInfo.SoloLectura = CType(IIf(Request.QueryString.Item("readonly") Is Nothing Or Request.QueryString.Item("readonly") = "0", False, True), Boolean)
            End If
        End If
        ' noredim only disables iframe resizing when it is exactly "1".
        pRedimensionarIframe = CType(IIf(Request.QueryString.Item("noredim") Is Nothing, True, IIf(Request.QueryString.Item("noredim") = "1", False, True)), Boolean)
        ' The header is shown only for cab=1. Without it the save buttons are also hidden further
        ' down.
        pCab = CType(IIf(Request.QueryString.Item("cab") = "1", True, False), Boolean)
        'pb 6557
        pConcambios = CType(IIf(Request.QueryString.Item("concambios") = "1", True, False), Boolean)

        pIFRRedim = cUtilMisc.SaniticeParametro(IIf(Request.QueryString.Item("IFRRedim") Is Nothing, String.Empty, Request.QueryString.Item("IFRRedim")).ToString.Trim)

        pModo = cUtilMisc.SaniticeParametro(CStr(IIf(Request.QueryString.Item("modo") Is Nothing, String.Empty, Request.QueryString.Item("modo"))))
        '225500
        pResizewindow = CStr(IIf(Request.QueryString.Item("noresize") Is Nothing, True, IIf(Request.QueryString.Item("noresize") = "1", False, True)))
        'Impresión de contenido en VDA
        pPrint = Request.QueryString.Item("print") = "1"

        'Que viene en otro idioma
        '#27300
        pTitulo = cUtilMisc.SaniticeParametro(Request.QueryString.Item("Titulo"))

        Dim pSave As String = cUtilMisc.SaniticeParametro(Request.QueryString.Item("save"))
        ' The save button is hidden only for save=0. An absent value keeps it visible.
        pMostrarBotonDeGrabar = CBool(IIf(pSave = "0", False, True))
        '%%%%%%%%%%%%%%%%%%% FIN CABECERA %%%%%%%%%%%%%%%%%%%

        Dim pToken As String = Request.QueryString.Item("tk")
        If Not IsNull(pToken) Then
            'Inicialización cuando el formulario es llamado desde el token
        End If

    End Sub

    ''' <summary>
    ''' Example: with the application name "App" and a form title of "Clientes", the page title
    ''' becomes "App/Clientes". A Titulo query value is translated and appended to the existing
    ''' title instead.
    ''' </summary>
    Protected Sub PresentacioDePagina()
        'Creamos un título genérico si no lo tiene
        If IsNull(pTitulo) Then
            If pAux.Formulario IsNot Nothing Then
                Me.Title = cUtilCaracteresEspeciales.Grupo_Icono_Idioma(cCom, pAux.Formulario.Titulo)
            Else
                Me.Title = "Formulario"
            End If
        Else
            Me.Title = Me.Title & cCom.GetWord(pTitulo, Nothing)
        End If
        Me.Title = IIf(IsNull(pApp), String.Empty, pApp & "/") & Me.Title

        ' pIFRRedim is empty when printing, so RedimensionaIframe receives an empty quoted
        ' argument.
        Dim sAux As String = "AjustarTamanoComponentesPagina(); RedimensionaIframe(" & Str2JavascriptParametro(pIFRRedim, "'") & ");"
        Me.Controls.Add(cUtilMisc.fAux_Script(sAux))

        'Script Impresion VDA
        Me.Controls.Add(cUtilMisc.fAux_Script(JSPrint))
    End Sub

    ''' <summary>
    ''' The window is resized only when pResizewindow holds "True". It holds the text of a Boolean
    ''' and is converted back at run time because Option Strict is Off. Worked example with a
    ''' header: pW = 50 + Anchoform 800 = 850 and pH = 150 + 50 + Altoform_ 400 = 600, so min-width
    ''' is 850px and min-height is 600px.
    ''' </summary>
    Protected Sub RedimensionarPagina()
        If pCFormulario Is Nothing Then Exit Sub

        'redimensionando el alto y el ancho del formulario
        pW = pW + pCFormulario.Anchoform
        pH = pH + pCFormulario.Altoform_

        'Incluimos un estilo con los px mínimos
        MyForm.Style.Item("min-width") = pW.ToString + "px"
        MyForm.Style.Item("min-height") = pH.ToString + "px"

        'Hacemos esto si nos lo han indicado
        If pResizewindow Then
            'ademas de estilos ampliaremos el tamaño de la ventana
            Dim anchoVentana As Integer = IIf(pParamW <= 0, pW, pParamW)
            ' A W or H query value of 0 or less, or one that is not numeric, falls back to the
            ' computed size. Only the window size is overridden; the min-width and min-height
            ' styles keep the computed values.
            Dim altoVentana As Integer = IIf(pParamH <= 0, pH, pParamH)
            Dim sAux As String = MyBody.Attributes.Item("onload")

            'Ejecutamos el método onload con los nuevos cambios
            Dim sVenatan As String = "window.resizeTo(" + anchoVentana.ToString + "," + altoVentana.ToString + "); "

            'Ajustar Pagina a 100% del Alto y del Ancho - #25006
            If pPantallaCompleta Then
                ' Full screen replaces the computed size completely and moves the window to the
                ' top-left corner.
                sVenatan = "window.moveTo(0,0); window.resizeTo(screen.width,screen.height);"
            End If


            If IsNull(sAux) Then
                MyBody.Attributes.Item("onload") = "javascript:" + sVenatan
            Else
                ' An existing onload handler is kept, and the resize call is appended after it
                ' with a space.
                Me.MyBody.Attributes.Item("onload") += " " + sVenatan
            End If

        End If

    End Sub

    Protected ReadOnly Property cCom() As _Apunte.cComunArea
        Get
            Return pAux.pb_Com
        End Get
    End Property

    ''' <summary>
    ''' Unload runs on every request, so the current pAux is written back under the same key that
    ''' RecuperarDatosTrasPostback reads on the next postback, unless the form was closed.
    ''' </summary>
    Protected Sub Page_Unload(sender As Object, e As EventArgs) Handles Me.Unload
        If Not pCerrado Then Session.Item("WFFormulario" & pIdentif) = pAux
        cUtilMisc.SalirDeLaPagina(pAux.pb_Com, Session)
    End Sub

    ''' <summary>
    ''' This runs after view state has been saved, so the tooltips, close-button script, icons and
    ''' modal styles set from here are never kept in view state and must be reapplied on every
    ''' request, postbacks included.
    ''' </summary>
    Protected Sub Page_SaveStateComplete(sender As Object, e As EventArgs) Handles Me.SaveStateComplete


        'EN CASO DE QUE HAYA CAMPOS OCULTOS AL ABRIR UN MODAL, SE ACTCTUALIZAN.
        Me.HiddenCurrentValueFormXPage.Value = pAux.vSesionName
        AplicarIdioma()
        cUtilModal.GestionDeCamposModales(DivCapaModal, DivCapaOpaca, Hidden_IndicativoModal, Me, pAux.pControlesOcultosParaVisualizarCapaModal, pCFormulario)

    End Sub

    Protected Sub AplicarIdioma()
        If cCom Is Nothing Then Exit Sub
        cUtilMisc.faux_set_tooltip(Me, WFFormulario_GUARDARySALIR, cCom.GetWord("¬Guardar y salir", Nothing), cUtilMisc.TooltipPosition.Bottom, "")
        cUtilMisc.faux_set_tooltip(Me, WFFormulario_GUARDAR, cCom.GetWord("¬Guardar", Nothing), cUtilMisc.TooltipPosition.Bottom, "")
        cUtilMisc.faux_set_tooltip(Me, WFFormulario_CERRAR, cCom.GetWord("¬Cerrar", Nothing), cUtilMisc.TooltipPosition.Bottom, "")

        'Si ha llegado al formulario por enlace al hacer click en el icono, lanza evento de salir de la vista externa ( Elmah No Handle )
        If AbiertoDesdeToken Then
            ' The client script finds the hidden change flag by the literal id 'INFO_Tocado'. The
            ' translated message goes inside a single-quoted script string, so it must not contain
            ' an unescaped single quote.
            WFFormulario_CERRAR.OnClientClick = "return ConfirmarCambiosAntesDeCerrar_TK('INFO_Tocado',true,'" & cCom.GetWord("¬Si cierra sin grabar los cambios se perderán", Nothing) & "','./WFAbandon.aspx');"
        Else
            WFFormulario_CERRAR.OnClientClick = "return ConfirmarCambiosAntesDeCerrar('INFO_Tocado',true,'" & cCom.GetWord("¬Si cierra sin grabar los cambios se perderán", Nothing) & "');"
        End If

        WFFormulario_GUARDARySALIR.ImageUrl = cAppIco.UrlIcoXNombre("campoform_guardarysalir_desde_form.gif", cCom)
        WFFormulario_GUARDAR.ImageUrl = cAppIco.UrlIcoXNombre("campoform_guardar_desde_form.gif", cCom)
        WFFormulario_CERRAR.ImageUrl = cAppIco.UrlIcoXNombre("campoform_cancel_desde_form.gif", cCom)

    End Sub

#Region "Seguridad: Ocultar icono ampliar opciones"

    ''' <summary>
    ''' When the session holds a saved cWFFormularioAux_, it replaces pAux entirely, including
    ''' OpenformInfo and the loaded Formulario. If the entry is missing or holds a cOpenFormInfo,
    ''' pAux stays new and empty, so OpenformInfo.Nombre is empty and Page_Load stops at the name
    ''' check.
    ''' </summary>
    Protected Sub RecuperarDatosTrasPostback()
        Dim o As Object = Session.Item("WFFormulario" & pIdentif)
        If o Is Nothing OrElse TypeOf (o) Is cOpenFormInfo Then
            'No hubo cambios en las opciones originales del usuario o no había sesion para ese WFFormulario
        Else
            'Recuperamos el objeto directamente de la sesion
            pAux = CType(o, cWFFormularioAux_)

            'y recuperamos los datos de la sesion de la BBDD
            pAux.ReabrirBD_()

            pAux.vSesionName = "WFFormulario" & pIdentif
            ' Traducir is taken from the query on every postback and is not carried over from the
            ' session copy.
            pAux.pb_Com.Traducir = Request.QueryString.Item("traducir")
        End If
    End Sub
#End Region

#Region " CREACIÓN DIRECTA DE LOS CONTROLES DEL FORMULARIO "
    Protected Sub Form2Web()
        Try
            If pAux.Formulario Is Nothing Then
                NoHayformulario()
                Exit Sub
            End If

            'ESTO ES EL FUNDAMENTAL, SE SUSTITUYE LLAMADA ANTERIOR AUTOTABLE
            pCFormulario = cControlFormulario.GetApropiateControlFormulario(Me, pAux.Formulario, Me.INFO_Tocado)


            If pConcambios = True Then
                Try
                    Dim MiAgenda As New cAgenda(cCom)
                    If MiAgenda.LoadXId(OpenformInfo.Id) = True AndAlso MiAgenda.Tipo = eCatalogAgenda.Proceso Then
                        pCFormulario.Datos2Compare = MiAgenda.Proceso.CatalogFase(False).DatosComparacion
                    End If
                Catch ex As Exception
                    pCFormulario.Datos2Compare = Nothing
                End Try


            End If
            ' A record id of "-1" also disables saving inside the form control.
            If OpenformInfo.Id = "-1" Then
                pCFormulario.MostrarBotonDeGrabar = False
            End If
            pCFormulario.ConstruirControl(OpenformInfo.SoloLectura, 0, 0, False, False)
            ' The container is cleared first so that only one form control is ever placed in it.
            DivFormulario.Controls.Clear()
            DivFormulario.Controls.Add(pCFormulario)
            pCFormulario.ID = "DIVControlFormulario"
            If pCFormulario.ModoRenderizacion = _Apunte.cCatalogFormulario.eModoRenderizacion.HeightDeScroll Then
                Me.DivFormulario.Style("height") = "100%"
                pCFormulario.Style("height") = "100%"
                pCFormulario.Style("width") = "100%"
            Else


                ' 24px is added to the form size, for example Altoform_ 400 gives a container
                ' 424px high.
                Me.DivFormulario.Style("height") = "" & pCFormulario.Altoform_ + 24 & "px"
                pCFormulario.Style("height") = "" & pCFormulario.Altoform_ + 24 & "px"
                Me.pCFormulario.Style("width") = "" & pCFormulario.Anchoform + 24 & "px"
            End If


            ' This lets the form control close the window through the same path as the close
            ' button.
            pCFormulario.DelegadoParaCerrarVentana = AddressOf WFFormulario_CERRAR_Click

        Catch ex As Exception
            cUtilMisc.LogExcepcionYAlert(Me, ex, cCom, "WFFormulario.Form2Web", Me.Page, "MyBody")
        End Try

    End Sub

    Protected Sub NoHayformulario()
        'Establecemos una clase para que nos aparezca algo
        DivFormulario.Attributes.Item("class") = " PWFondo "
    End Sub

    ''' <summary>
    ''' Moves control C into DivCapaModal. Only one modal is shown at a time, and the opaque layer
    ''' at z-index 200 sits below the modal at 300. On failure the control is put back under its
    ''' original parent and the modal is closed.
    ''' </summary>
    Protected Sub ExpandirControlModal(ByRef C As System.Web.UI.HtmlControls.HtmlControl, Pila As _Comunes.cStringStack)
        Dim d As HtmlGenericControl = DivCapaModal

        Dim P As Control = C.Parent
        Dim oCModal As System.Web.UI.Control = C

        Dim A As String
        Dim SCM As System.Web.UI.Control
        Try
            ' If the control is already in the modal container it is not moved again, but the
            ' layers are still shown.
            If C.Parent IsNot Me.DivCapaModal Then
                'PB 4717
                C.Parent.Controls.Remove(C)
                Me.DivCapaModal.Controls.Clear()
                Me.DivCapaModal.Controls.Add(C)
                C.Attributes("class") &= " PWpremodal "

                ' A size given to the control is moved to the modal container, and the control
                ' then fills it at 100%.
                If C.Style("width") <> "" Then
                    Me.DivCapaModal.Style("width") = C.Style("width")
                    C.Style("width") = "100%"
                End If
                If C.Style("height") <> "" Then
                    Me.DivCapaModal.Style("height") = C.Style("height")
                    C.Style("height") = "100%"
                End If

                'EN CASO DE QUE HAYA CAMPOS OCULTOS AL ABRIR UN MODAL, SE REINICIALIZAN A INVISIBLES


                For Each A In Pila.ArrayPila
                    ' Ids in Pila that are not found are skipped.
                    SCM = Me.FindControl(A)
                    If SCM IsNot Nothing Then cControlFormulario.CosasQueHacerSiEsUnCampoFormulario(SCM, Me)
                Next

            End If
        Catch ex As Exception

            cUtilMisc.LogExcepcionYAlert(Me, ex, cCom, "WFFormulario.ExpandirControlModal", Me.Page, "MyBody")

            Me.Hidden_IndicativoModal.Value = ""

            ' P was captured before the control was removed, so the control can be returned to its
            ' original parent.
            If P.Controls.Contains(oCModal) = False Then P.Controls.Add(oCModal)


            ContraerControlModal()
            Exit Sub
        End Try


        Me.DivCapaOpaca.Style.Item("display") = "inline"
        Me.DivCapaOpaca.Style.Item("width") = "100%"
        Me.DivCapaOpaca.Style.Item("height") = "100%"
        Me.DivCapaOpaca.Style.Item("z-index") = "200"
        d.Style.Item("display") = "inline"
        d.Style.Item("z-index") = "300"
    End Sub

    Protected Sub ContraerControlModal()
        Me.DivCapaOpaca.Style.Item("display") = "none"
        Me.DivCapaOpaca.Style.Item("width") = "0px"
        Me.DivCapaOpaca.Style.Item("height") = "0px"
        Me.DivCapaOpaca.Style.Item("z-index") = "200"
        DivCapaModal.Style.Item("display") = "none"
        DivCapaModal.Style.Item("z-index") = "0"
        ' Only the last value, 201, is rendered.
        DivCapaModal.Style.Item("z-index") = "201"

        Dim PilaOculta As System.Web.UI.Control
        ' Hidden selects and drop-down lists are shown again as inline. Ids that are not found are
        ' skipped, and the list is emptied afterwards.
        For Each PO As String In Me.pControlesOcultosParaVisualizarCapaModal
            PilaOculta = Me.Page.Form.FindControl(PO)
            If PilaOculta Is Nothing Then
                'PB 4301 PUes no funciona siempre..en el formulario no funciona así que el botón, etc no estaría 
            Else
                If TypeOf PilaOculta Is HtmlSelect Then DirectCast(PilaOculta, HtmlSelect).Style.Item("display") = "inline"
                If TypeOf PilaOculta Is DropDownList Then DirectCast(PilaOculta, DropDownList).Style.Item("display") = "inline"
            End If
        Next

        pControlesOcultosParaVisualizarCapaModal.Clear()

        'AplicamosCambioEstilos
        If pCFormulario IsNot Nothing Then pCFormulario.ActualizarEstiloDeLosTabs()
    End Sub

#End Region

    Protected Sub WFFormulario_GUARDARySALIR_Click(sender As Object, e As ImageClickEventArgs) Handles WFFormulario_GUARDARySALIR.Click
        Try
            If pCFormulario IsNot Nothing Then
                Dim MsgError As String = ""
                ' The window closes only when the save returns True. A failed save leaves the form
                ' open.
                If pCFormulario.VolcarDatosYGuardar_("", MsgError, True, False, False, True) = True Then WFFormulario_CERRAR_Click(sender, e)
            End If

        Catch ex As Exception
            cUtilMisc.LogExcepcionYAlert(Me, ex, cCom, "WFFormulario_GUARDARySALIR_Click", Me, MyBody.ID)
        End Try
    End Sub

    Protected Sub WFFormulario_GUARDAR_Click(sender As Object, e As ImageClickEventArgs) Handles WFFormulario_GUARDAR.Click
        Try
            If pCFormulario IsNot Nothing Then
                Dim MsgError As String = ""
                If pCFormulario.VolcarDatosYGuardar_("", MsgError, True, False, False, True) = True Then
                    ' The confirmation is shown only when the save reported no error text.
                    If IsNull(MsgError) Then
                        'PB 6425 Con un observer sería más elegante
                        cUtilMisc.sMensajeAlert(pAux.pb_Com.GetWord("¬Se han guardado los datos", Nothing), String.Empty, eTiposDeAlert.Informacion, Me, "MyBody")
                    Else
                        'No mostramos nada porque el pCFormulario.Grabar2BBDD lo hace auto 
                    End If

                End If
            End If

        Catch ex As Exception
            cUtilMisc.LogExcepcionYAlert(Me, ex, cCom, "WFFormulario_GUARDAR_Click", Me, MyBody.ID)
        End Try



    End Sub

    Protected Sub WFFormulario_CERRAR_Click(sender As Object, e As EventArgs)
        Try
            Session.Remove("WFFormulario" & pIdentif)
            pCerrado = True
            DivFormulario.Controls.Clear()

            ' When the page was opened from a token, closing goes on to WFAbandon.aspx instead of
            ' only closing the window.
            cUtilMisc.CerrarVentana(Me, "", IIf(AbiertoDesdeToken, "./WFAbandon.aspx", ""))
        Catch ex As Exception
            cUtilMisc.LogExcepcionYAlert(Me, ex, cCom, "WFFormulario_CERRAR_Click", Me, MyBody.ID)
        End Try
    End Sub


    ''' <summary>
    ''' Instances are stored in Session, so any state server or SQL session mode needs this type,
    ''' and everything it holds, to be serializable.
    ''' </summary>
    <Serializable()>
    Protected Class cWFFormularioAux_
        Inherits cAuxPage_
        ''' <summary>
        ''' Created eagerly because LeerPropiedadesDeCargaDelFormulario writes its fields directly
        ''' unless a cOpenFormInfo was passed in.
        ''' </summary>
        Public OpenformInfo As New cOpenFormInfo
    End Class

End Class
