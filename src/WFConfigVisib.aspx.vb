' Builds an ASP.NET page for editing configuration items, visibility flags and application options
' in one of three modes, chosen from the "usr" query value by TengoAccesoAEstaPagina. On every
' request Page_Load checks access, which sets pModo, then rebuilds the configuration, visibility
' and option tables. Each editable item is wrapped in a cpAuxControl and registered by key in
' pControlesConfig; option inputs are registered in pControlesXIdOpcion.
' ButtonGuardarCambios_Click copies the posted control values back into those items, stamps them
' with the owner DNI for the mode, saves both sets and any changed options, then reloads the
' common area and rebuilds the tables. The postback handlers first call preventNewSession, which
' compares a hidden field written on the first GET with the current connection-string hash; the
' page also offers an XML schema export as a zip, a refresh of static values and, for
' superadministrators, a data-model update check.
Imports _Apunte
Imports _Comunes
Imports _UtilCr
Imports Ionic.Zip
Imports System.IO
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls


Partial Public Class WFConfigVisib
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Common area returned by PrepararPagina_; almost every member reads it, and a Nothing result
    ''' makes Page_Load redirect and stop before anything else is built.
    ''' </summary>
    Protected cCom As cComunArea
    ''' <summary>
    ''' Visibility set for the current mode, assigned by CargarVisibilidades and saved by
    ''' ButtonGuardarCambios_Click with the owner DNI of that mode.
    ''' </summary>
    Protected pVis As cSysVisibilidadesWeb
    ''' <summary>
    ''' Configuration set for the current mode, assigned by CargarValoresdeConfiguracion and saved
    ''' together with pVis.
    ''' </summary>
    Protected pConf As cSysConfiguracionWeb
    ''' <summary>
    ''' Holds one cpAuxControl per item key for both configuration and visibility items, in one
    ''' shared collection. A key already present is not added again, so the first table built wins:
    ''' configuration is loaded before visibilities in Page_Load.
    ''' </summary>
    Protected pControlesConfig As New Collection
    ''' <summary>
    ''' Reassigned to a new Collection each time CargarOpciones runs, so it only holds the inputs of
    ''' the latest options table.
    ''' </summary>
    Protected pControlesXIdOpcion As New Collection 'controles añadido en opciones en un collection, su clave será el id de la opción y su valor el control

    ''' <summary>
    ''' Set only by TengoAccesoAEstaPagina; while it is SinDefinir every loader falls into its Case
    ''' Else and exits without building a table.
    ''' </summary>
    Protected pModo As eModoFuncionamiento = eModoFuncionamiento.SinDefinir
    ''' <summary>
    ''' Raw "usr" query value; Nothing or empty selects application-wide mode, and for another user
    ''' it must be numeric before it is passed to LoadXDNI.
    ''' </summary>
    Protected PUsr As String = String.Empty

    ''' <summary>
    ''' Handed to PrepararPagina_; nothing else in this page reads it.
    ''' </summary>
    Protected PreferenciasDeUsuario As cPreferenciasDeUsuario = Nothing


    ''' <summary>
    ''' Runs on every request, postbacks included, and rebuilds the tables with the same control IDs
    ''' during Load, so ASP.NET can fill the dynamic controls with the posted values before click
    ''' events such as the save handler read them.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try

            MyBody.Attributes.Remove("onload") 'este Page es un reload de sí mismo y no un hijo (ya no tengo iframe)


            ' A Nothing result means access was refused, so the page redirects and leaves
            ' Page_Load at once.
            cCom = PrepararPagina_(Me, PreferenciasDeUsuario, False, Nothing, True, False, False, 0, True)
            If cCom Is Nothing Then
                MensajeRedirect("Acceso No Permitido", Response, Session, "", True, 0, False)
                Exit Sub
            End If


            'prevenir nueva sesión
            If Not (Page.IsPostBack) Then
                'Guardando StatePreventNewsession
                infoprevent.Value = cCom.BaseDatos.ConnectionString.GetHashCode.ToString
            End If


            ' Also decides the mode: a value equal to the user's own DNI is treated as personal
            ' configuration, not as another person's.
            PUsr = Request.QueryString("usr") 'si es <> de nothing-> está configurando las preferencias de otra persona
            ' Besides checking access, this call sets pModo, which all four loaders below depend
            ' on, so it must run first.
            If Me.TengoAccesoAEstaPagina(PUsr) Then

                'Load Values
                CargarValoresdeConfiguracion()
                ' Each loader writes its own word into TXTElmentovisible, so after this sequence
                ' the label shows the options word set by CargarOpciones.
                CargarVisibilidades()
                CargarOpciones()
                CargarJmail()

            Else
                MensajeRedirect("Acceso No Permitido", Response, Session, "", True, 0, False)
            End If

            ' Runs whether or not access was granted, after the access check.
            PresentacionPagina()

            ' With PostBackUrl set, this button posts its form to WFSelectorGeneral.aspx instead
            ' of back to this page.
            Me.LBSelector.PostBackUrl = "./WFSelectorGeneral.aspx"


            'boton actualizacion de modelo de datos
            If cCom.SUPERADMINISTRADOR Then
                ' Only superadministrators get the data-model update button; it is a plain
                ' client-side button, so it causes no postback.
                Dim btn As New HtmlControls.HtmlGenericControl("button")
                btn.ID = "CPActMd2"
                btn.Attributes("type") = "button"
                btn.Attributes("class") = " btn btn-default PWButton "
                btn.InnerText = cCom.GetWord("¬Actualizar modelo de datos", Nothing)
                Me.secciones.Controls.Add(btn)

                ' The AJAX call is synchronous (async:false), so ok is already set when the if
                ' test runs; the modal is shown only when CheckPlanBDUpdates succeeded within the
                ' 10-second timeout and its result, passed through Resd, was placed in
                ' MdlActMdContent, and any error only raises an alert.
                Dim script2 As String = "var ok=false; $.ajax({type:'POST',url:cUtilUrlPathName+'/ws/ajxtool.asmx/CheckPlanBDUpdates',contentType:'application/json; charset=utf-8',dataType:'json', success: function(r) { r=Resd(r); document.getElementById('MdlActMdContent').innerHTML=r; ok=true} ,  error:function(r,s,m){alert('onError.CheckPlanBDUpdates'+s+'\n'+m)}, timeout:10000,async:false}); if (ok) {$('#MdlActMd').modal('show');}; "
                btn.Attributes("onclick") = script2

                'el modal
                Dim BtnActMD_Div2 As New HtmlControls.HtmlGenericControl("div")
                ' Supplies the MdlActMdContent element that the click script fills; it is added to
                ' the page's own Controls, not to secciones.
                BtnActMD_Div2.InnerHtml = "<div id='MdlActMdContent'></div>"
                Me.Controls.Add(BtnActMD_Div2)
            End If

        Catch ex As Exception
            ' Any failure while building the page is logged and shown as an alert in MyBody
            ' instead of propagating.
            LogExcepcionYAlert(Me, ex, cCom, "Page_Load", Me, MyBody.ID)
        End Try
    End Sub

    ''' <summary>
    ''' On a postback, the hidden field must still equal the hash of the current connection string
    ''' that was written on the first GET; any difference, including an empty field, redirects with
    ''' the session-expired message. On a first GET nothing is checked.
    ''' </summary>
    Private Sub preventNewSession()
        If IsPostBack Then
            If infoprevent.Value <> cCom.BaseDatos.ConnectionString.GetHashCode.ToString Then
                MensajeRedirect(cCom.GetWord("¬Debido a un tiempo de inactividad la sesión ha caducado. Si quiere continuar deberá identificarse de nuevo", Nothing), Response, Session, "", True, 0, False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sets the tooltips and header icons. Each image button shows Vacio.gif while its real picture
    ''' comes from CSS background rules, one normal and one for :hover, appended to DynamicStyles
    ''' under the control's ID.
    ''' </summary>
    Sub PresentacionPagina()


        faux_set_tooltip(Me, WFOpcionesButtonGuardarCambios2, cCom.GetWord("¬Guardar", Nothing), TooltipPosition.BottomCenter, "")
        WFOpcionesButtonGuardarCambios2.ImageUrl = cAppIco.UrlIcoXNombre("Vacio.gif", cCom)

        DynamicStyles.InnerHtml += "#" & WFOpcionesButtonGuardarCambios2.ID & " { background-image:url('" & cAppIco.UrlIcoXNombre("cabecera_boton_guardar.png", cCom) & "'); } "
        DynamicStyles.InnerHtml += "#" & WFOpcionesButtonGuardarCambios2.ID & ":hover { background-image:url('" & cAppIco.UrlIcoXNombre("cabecera_boton_guardar_hover.png", cCom) & "'); } "


        LinkVolver.Attributes("alt") = cCom.GetWord("¬Ir al inicio", Nothing)
        faux_set_tooltip(Me, LinkVolver, cCom.GetWord("¬Ir al inicio", Nothing), TooltipPosition.BottomCenter, "")
        LinkVolver.Attributes("src") = cAppIco.UrlIcoXNombre("Vacio.gif", cCom)
        LinkVolver.Attributes("class") = "PWCabButton"
        DynamicStyles.InnerHtml += "#" & LinkVolver.ID & " { background-image:url('" & cAppIco.UrlIcoXNombre("cabecera_boton_salir.png", cCom) & "'); } "
        DynamicStyles.InnerHtml += "#" & LinkVolver.ID & ":hover { background-image:url('" & cAppIco.UrlIcoXNombre("cabecera_boton_salir_hover.png", cCom) & "'); } "

        faux_set_tooltip(Me, BTEsquemaXMLV, "Actualizar esquema XML (V1)", TooltipPosition.BottomCenter, "")
        DynamicStyles.InnerHtml += "#" & BTEsquemaXMLV.ID & " { background-image:url('" & cAppIco.UrlIcoXNombre("actualizar_esquemaXML.gif", cCom) & "'); } "
        DynamicStyles.InnerHtml += "#" & BTEsquemaXMLV.ID & ":hover { background-image:url('" & cAppIco.UrlIcoXNombre("actualizar_esquemaXML_hover.gif", cCom) & "'); } "
        ' Dynamically attached handlers are not kept between requests, so this runs on every
        ' request before postback events fire; otherwise a click on BTEsquemaXMLHD would do
        ' nothing.
        AddHandler Me.BTEsquemaXMLHD.Click, AddressOf Me.GenerarExquemaXML
        ' The visible button only relays the click to the hidden server button through jQuery.
        BTEsquemaXMLV.Attributes("onclick") = " $('#" & BTEsquemaXMLHD.ID & "').click();"
        ' The tooltip starts as V1; only V3, or V4 and higher, change it, so any other version
        ' keeps the V1 text.
        If (cCom.MiEsquemaXML IsNot Nothing) Then
            If (cCom.MiEsquemaXML.Version = cSys_EsquemaXMLBase.eVersionEsquemaXML.V3) Then
                faux_set_tooltip(Me, BTEsquemaXMLV, "Actualizar esquema XML (V3)", TooltipPosition.BottomCenter, "")

            ElseIf (cCom.MiEsquemaXML.Version >= cSys_EsquemaXMLBase.eVersionEsquemaXML.V4) Then
                faux_set_tooltip(Me, BTEsquemaXMLV, "Actualizar esquema XML (V4)", TooltipPosition.BottomCenter, "")
                If Not cEsquemaXMLGenerador.ComprobarSiElModeloDeDatosEsResponsive(cCom) Then
                    ' Replacing onclick drops the relay to the hidden button, so on a
                    ' non-responsive model the export never posts back and only the alert appears.
                    BTEsquemaXMLV.Attributes("onclick") = "alert('El modelo de datos actual no soporta formularios responsive.\n Actualice el proyecto o use una versión del esquema XML compatible')"
                End If
            End If
        End If


        faux_set_tooltip(Me, BTActEstatic, "Actualizar valores estáticos", TooltipPosition.BottomCenter, "")
        BTActEstatic.ImageUrl = cAppIco.UrlIcoXNombre("Vacio.gif", cCom)
        DynamicStyles.InnerHtml += "#" & BTActEstatic.ID & " { background-image:url('" & cAppIco.UrlIcoXNombre("actualizar_valores_estaticos.gif", cCom) & "'); } "
        DynamicStyles.InnerHtml += "#" & BTActEstatic.ID & ":hover { background-image:url('" & cAppIco.UrlIcoXNombre("actualizar_valores_estaticos_hover.gif", cCom) & "'); } "

        ' When CONFIG_PAGINA_DE_INICIO has a value, LinkVolver navigates there by script;
        ' otherwise it keeps its own behaviour.
        Dim vpagina As String = cCom.Get_ConfigValue2("CONFIG_PAGINA_DE_INICIO")
        If Not cUtilCadena.IsNull(vpagina) Then
            LinkVolver.Attributes("onclick") = "location.href='" & vpagina & "'"
        End If

    End Sub


    ''' <summary>
    ''' Decides both the answer and pModo. An empty user selects application-wide mode and needs
    ''' superadministrator or active development; a user equal to the own DNI (for example usr=123
    ''' with MiDNI 123) is personal mode and always allowed; any other user needs
    ''' superadministrator. If the page is disabled, or an exception occurs, it returns False; in
    ''' the disabled case pModo is left as it was.
    ''' </summary>
    Function TengoAccesoAEstaPagina(ByVal aUsr As String) As Boolean
        Try

            If Not cCom.Habilitado("CONFIG_UTIL_PAGINA_CONFIGURACION") Then
                Return False
            End If

            pModo = eModoFuncionamiento.SinDefinir
            If cUtilCadena.IsNull(aUsr) Then
                pModo = eModoFuncionamiento.ConfiguracionGenericaDeLaAplicacion
                Return (cCom.SUPERADMINISTRADOR Or cCom.DesarrolloActivo)
            Else
                If aUsr = cCom.MiDNI.ToString Then
                    pModo = eModoFuncionamiento.ConfiguracionPersonal
                    Return True
                Else
                    pModo = eModoFuncionamiento.ConfiguracionDeOtroUsuario
                    Return (cCom.SUPERADMINISTRADOR)
                End If
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Chooses the configuration source for the mode: personal mode reuses
    ''' cCom.Configuracion(False), the other modes load a new object. A failed load or a non-numeric
    ''' PUsr exits before DivConfiguracion is cleared, so no table is rebuilt.
    ''' </summary>
    Sub CargarValoresdeConfiguracion()
        TXTElmentovisible.InnerText = cCom.GetWord("¬Configuración", Nothing)

        If pControlesConfig Is Nothing Then pControlesConfig = New Collection

        If cCom Is Nothing Then Exit Sub


        'Cargando Configuración
        '-----------------------------------------
        Select Case pModo
            Case eModoFuncionamiento.ConfiguracionPersonal
                pConf = cCom.Configuracion(False)
            Case eModoFuncionamiento.ConfiguracionGenericaDeLaAplicacion
                pConf = New cSysConfiguracionWeb(cCom)
                If Not pConf.LoadComunes() Then Exit Sub 'mostrar mensaje error
            Case eModoFuncionamiento.ConfiguracionDeOtroUsuario
                pConf = New cSysConfiguracionWeb(cCom)
                If Not IsNumeric(PUsr) Then Exit Sub 'mostrar mensaje error
                If Not pConf.LoadXDNI(PUsr) Then Exit Sub 'mostrar mensaje error
            Case Else
                Exit Sub
        End Select

        DivConfiguracion.Controls.Clear()

        Dim Tbl As New Table
        Tbl.Style("width") = "100%"
        Tbl.CssClass = " table table-condensed PWTable"

        Dim vSwitch As Boolean = False
        Dim TR As TableRow
        Dim td As TableCell


        TR = New TableRow
        TR.CssClass = " PWTableHeader "
        td = cUtilMisc.NewCell("Chk", "", " PWTableCellHeader ") : TR.Cells.Add(td)
        td = cUtilMisc.NewCell("Clave", "", " PWTableCellHeader ") : TR.Cells.Add(td)
        td = cUtilMisc.NewCell("Descripción", "", " PWTableCellHeader ") : TR.Cells.Add(td)
        Tbl.Rows.Add(TR)

        ' Outside application-wide mode only items marked ModificableXDni are listed; generic mode
        ' lists every item.
        For Each Item As cItemConfWeb In pConf.Items


            If pModo <> eModoFuncionamiento.ConfiguracionGenericaDeLaAplicacion And Not Item.ModificableXDni Then
                Continue For
            End If

            Dim AuxControl As New cpAuxControl
            AuxControl.Item = Item

            TR = New TableRow
            ' Rows alternate classes starting with PWTableRow2 for the first data row.
            TR.CssClass = IIf(vSwitch, " PWTableRow PWTableRow1 ", " PWTableRow PWTableRow2 ") : vSwitch = Not vSwitch

            td = New TableCell
            td.Style("width") = "30px"
            td.Style("max-width") = "60px"
            td.Style("text-align") = "center"
            td.CssClass = " PWTableCell "

            ' Only these two types get a checkbox; for the others Chk stays disabled from the
            ' cpAuxControl constructor, so the save leaves Value untouched.
            If Item.Tipo = cItemConfWeb.eTipo.Texto_but_Chk Or Item.Tipo = cItemConfWeb.eTipo.Simple_Texto_but_checkbox Then
                ' The ID is built from the item key so the control keeps the same ID on every
                ' rebuild and the posted state maps back to it.
                AuxControl.Chk.ID = "CHK__" & Item.Clave
                AuxControl.Chk.Checked = Item.Value
                AuxControl.Chk.Enabled = True
                td.Controls.Add(AuxControl.Chk)
            End If
            TR.Cells.Add(td)

            td = New TableCell
            td.Text = Item.Clave
            td.Style("text-align") = "left"
            td.CssClass = " PWTableCell "
            TR.Cells.Add(td)

            td = New TableCell
            Dim Div2 As New HtmlControls.HtmlGenericControl("div")
            Dim div As New HtmlControls.HtmlGenericControl("div")
            div.Style("width") = "100%"
            Div2.Style("width") = "100%"
            td.Controls.Add(div)
            div.InnerText = cCom.GetWord(Item.Descripcion, Nothing)
            div.Style("text-align") = "left"

            ' Texto_but_Chk gets both a checkbox and a textbox; SoloTextBox and ControlVacio get
            ' only the textbox, so only Value2 is written back for them.
            If Item.Tipo = cItemConfWeb.eTipo.Texto_but_Chk Or Item.Tipo = cItemConfWeb.eTipo.SoloTextBox Or _
               Item.Tipo = cItemConfWeb.eTipo.ControlVacio Then
                AuxControl.Txt.ID = "TXT__" & Item.Clave
                AuxControl.Txt.CssClass = " form-control PWTextBox "
                AuxControl.Txt.Text = Item.Value2
                AuxControl.Txt.Style("width") = "99%"
                AuxControl.Txt.Enabled = True
                Div2.Controls.Add(AuxControl.Txt)
                td.Controls.Add(Div2)
            End If
            td.Style("min-width") = "300px"

            TR.Cells.Add(td)
            Tbl.Rows.Add(TR)

            ' A repeated key still adds a visible row, but its controls are not registered, so
            ' edits to that duplicate row are never copied back on save.
            If Not pControlesConfig.Contains(AuxControl.Item.Clave) Then pControlesConfig.Add(AuxControl, AuxControl.Item.Clave)


        Next


        DivConfiguracion.Controls.Add(Tbl)

    End Sub

    Sub CargarDataGridOpciones()
    End Sub

    ''' <summary>
    ''' Outside application-wide mode it empties DivOpciones; in that mode it leaves the table built
    ''' by CargarOpciones in place.
    ''' </summary>
    Sub CargarJmail()

        If pModo <> eModoFuncionamiento.ConfiguracionGenericaDeLaAplicacion Then
            DivOpciones.Controls.Clear()
        End If

    End Sub

    ''' <summary>
    ''' Builds an editable input per option, only in application-wide mode; in any other mode the
    ''' options area is just emptied.
    ''' </summary>
    Sub CargarOpciones()

        TXTElmentovisible.InnerText = cCom.GetWord("¬Opciones", Nothing)


        If pModo <> eModoFuncionamiento.ConfiguracionGenericaDeLaAplicacion Then
            DivOpciones.Controls.Clear()
            Exit Sub
        End If

        'Cargando opciones
        '-----------------------------------------

        DivOpciones.Controls.Clear()

        pControlesXIdOpcion = New Collection 'aqui se irán los txt correspondientes al valor de las opciones de esta aplicación por si gusrda cambios

        Dim Tbl As Table = New Table
        Tbl.Style("width") = "100%"
        Tbl.CssClass = " table table-condensed PWTable" 'Bootstrap 

        Dim vSwitch As Boolean = False
        Dim TRH As TableHeaderRow
        Dim TR As TableRow
        Dim Td As TableCell

        TRH = New TableHeaderRow
        TRH.CssClass = " PWTableHeader "
        TRH.Cells.Add(cUtilMisc.NewHCell("Clave", "", " PWTableCellHeader "))
        TRH.Cells.Add(cUtilMisc.NewHCell("Texto", "", " PWTableCellHeader "))
        TRH.Cells.Add(cUtilMisc.NewHCell("Valor", "", " PWTableCellHeader "))
        Tbl.Rows.Add(TRH)

        Dim i As Integer = 0
        ' Input IDs follow the position in GetTodasLasOpciones (TxtOpcion_1, TxtOpcion_2, ...), so
        ' that list must come back in the same order on the postback for posted values to land in
        ' the right inputs.
        For Each Opc As cSysOpcion In cCom.MisOpciones.GetTodasLasOpciones
            i += 1

            TR = New TableRow
            TR.CssClass = IIf(vSwitch, " PWTableRow PWTableRow1 ", " PWTableRow PWTableRow2 ") : vSwitch = Not vSwitch

            Td = New TableCell
            Td.Text = Opc.Clave
            Td.Style("text-align") = "left"
            Td.CssClass = " PWTableCell "
            TR.Cells.Add(Td)

            Td = New TableCell
            Td.Text = Opc.Texto
            Td.Style("text-align") = "left"
            Td.CssClass = " PWTableCell "
            TR.Cells.Add(Td)

            Td = New TableCell
            Td.Style("min-width") = "400px"
            Td.CssClass = " PWTableCell "
            Dim Txt As New HtmlControls.HtmlInputText
            Txt.Style("width") = "99%"
            Txt.ID = "TxtOpcion_" & i
            ' The browser limits each option value to 255 characters.
            Txt.MaxLength = 255
            Txt.Value = Opc.Valor
            ' A repeated key skips the whole row, yet i has already advanced: for keys A, B, A, C
            ' the inputs are TxtOpcion_1, TxtOpcion_2 and TxtOpcion_4.
            If Not pControlesXIdOpcion.Contains(Opc.Clave) Then
                pControlesXIdOpcion.Add(Txt, Opc.Clave)        'añado a la lista
                Td.Controls.Add(Txt)        'meto el control en la tabla para mostrarlo
                TR.Cells.Add(Td)
                Tbl.Rows.Add(TR)
            End If
        Next

        DivOpciones.Controls.Add(Tbl)

    End Sub

    ''' <summary>
    ''' Same source selection as CargarValoresdeConfiguracion, but for visibilities; failed loads
    ''' exit before anything is cleared.
    ''' </summary>
    Sub CargarVisibilidades()
        TXTElmentovisible.InnerText = cCom.GetWord("¬Visibilidades", Nothing)
        If pControlesConfig Is Nothing Then pControlesConfig = New Collection
        If cCom Is Nothing Then Exit Sub

        'Cargando visibilidades
        '-----------------------------------------
        Select Case pModo
            Case eModoFuncionamiento.ConfiguracionPersonal
                pVis = cCom.Visibilidades(False)
            Case eModoFuncionamiento.ConfiguracionGenericaDeLaAplicacion
                pVis = New cSysVisibilidadesWeb(cCom)
                If Not pVis.LoadComunes() Then Exit Sub
            Case eModoFuncionamiento.ConfiguracionDeOtroUsuario
                pVis = New cSysVisibilidadesWeb(cCom)
                If Not IsNumeric(PUsr) Then Exit Sub 'mostrar mensaje error
                If Not pVis.LoadXDNI(PUsr) Then Exit Sub 'mostrar mensaje error
            Case Else
                Exit Sub
        End Select


        ' Outside application-wide mode the table is still built and registered, only hidden with
        ' CSS, so its checkboxes are still posted and pass through the save.
        If pModo <> eModoFuncionamiento.ConfiguracionGenericaDeLaAplicacion Then
            DivVisibilidades.Style("display") = "none"
        Else
            DivVisibilidades.Style.Remove("display")
        End If

        DivVisibilidades.Controls.Clear()

        Dim Tbl As Table = New Table
        Tbl.Style("width") = "100%"
        Tbl.Attributes("class") = " table table-condensed PWTable" 'Bootstrap 

        Dim vSwitch As Boolean = False
        Dim TR As TableRow

        Dim TRH As TableHeaderRow

        TRH = New TableHeaderRow
        TRH.CssClass = " PWTableHeader "
        TRH.Cells.Add(cUtilMisc.NewHCell("Visible", "", " PWTableCellHeader "))
        TRH.Cells.Add(cUtilMisc.NewHCell("Clave", "", " PWTableCellHeader "))
        TRH.Cells.Add(cUtilMisc.NewHCell("Descripción", "", " PWTableCellHeader "))
        Tbl.Rows.Add(TRH)

        For Each Item As cItemConfWeb In pVis.Visibilidades

            If pModo <> eModoFuncionamiento.ConfiguracionGenericaDeLaAplicacion And Not Item.ModificableXDni Then
                Continue For
            End If

            Dim AuxControl As New cpAuxControl
            AuxControl.Item = Item

            TR = New TableRow
            TR.CssClass = IIf(vSwitch, " PWTableRow PWTableRow1 ", " PWTableRow PWTableRow2 ") : vSwitch = Not vSwitch

            Dim Td As TableCell

            Td = New TableCell
            Td.Style("width") = "30px"
            Td.Style("max-width") = "60px"
            Td.Style("text-align") = "center"
            Td.CssClass = " PWTableCell "
            ' Every visibility gets a checkbox and never a textbox, so only Value can change for
            ' these items.
            AuxControl.Chk.ID = "CHK__" & Item.Clave
            AuxControl.Chk.Enabled = True
            AuxControl.Chk.Checked = Item.Value
            Td.Controls.Add(AuxControl.Chk)
            TR.Cells.Add(Td)

            Td = New TableCell
            Td.Text = Item.Clave
            Td.Style("text-align") = "left"
            Td.CssClass = " PWTableCell "
            TR.Cells.Add(Td)

            Td = New TableCell
            Td.Text = cCom.GetWord(Item.Descripcion, Nothing)
            Td.Style("text-align") = "left"
            Td.CssClass = " PWTableCell "
            TR.Cells.Add(Td)
            Tbl.Rows.Add(TR)

            ' Shares the collection with the configuration items, so a visibility whose key is
            ' already registered as a configuration item is not registered here.
            If Not pControlesConfig.Contains(AuxControl.Item.Clave) Then pControlesConfig.Add(AuxControl, AuxControl.Item.Clave)

        Next

        DivVisibilidades.Controls.Add(Tbl)

    End Sub


    ''' <summary>
    ''' Depends on Page_Load having rebuilt pControlesConfig with the posted values on this same
    ''' request. The owner string chosen here goes into every item and both Save calls: empty for
    ''' application-wide mode, the own DNI for personal mode, PUsr for another user.
    ''' </summary>
    Protected Sub ButtonGuardarCambios_Click(ByVal sender As Object, ByVal e As ImageClickEventArgs) Handles WFOpcionesButtonGuardarCambios2.Click
        preventNewSession()
        Try

            Dim strwhere As String = String.Empty
            Select Case pModo
                Case eModoFuncionamiento.ConfiguracionGenericaDeLaAplicacion
                    strwhere = String.Empty
                Case eModoFuncionamiento.ConfiguracionPersonal
                    strwhere = cCom.MiDNI.ToString
                Case eModoFuncionamiento.ConfiguracionDeOtroUsuario
                    strwhere = PUsr
            End Select

            'Actualizar los item que han sido cambiados
            Dim AuxControl As cpAuxControl
            For Each AuxControl In pControlesConfig
                ' The Enabled flags mark which controls the loaders actually placed on the page,
                ' so only those fields overwrite the item.
                If AuxControl.Chk.Enabled Then AuxControl.Item.Value = AuxControl.Chk.Checked
                If AuxControl.Txt.Enabled Then AuxControl.Item.Value2 = AuxControl.Txt.Text


                ' When an item is saved under a different owner, for example a generic item with
                ' XDNI "" saved in personal mode for DNI 123, its Id is cleared so it is stored as
                ' a new record for "123" instead of replacing the generic one.
                If AuxControl.Item.XDNI <> strwhere Then AuxControl.Item.Id = "" 'si cambia el XDNI, el Id tiene que ser nuevo
                AuxControl.Item.XDNI = strwhere
            Next

            ' Both sets are saved with the same owner string, configuration first.
            pConf.Save(strwhere)
            pVis.Save(strwhere)


            pConf.ActualizarDescripciones()
            pVis.ActualizarDescripciones()

            'guardando opciones
            If pModo = eModoFuncionamiento.ConfiguracionGenericaDeLaAplicacion Then
                ' Only options whose value differs from their input are written, one UpdateXClave
                ' per changed key.
                Dim ACOpciones As cSysOpciones = cCom.MisOpciones
                For Each Opc As cSysOpcion In ACOpciones.GetTodasLasOpciones
                    If pControlesXIdOpcion.Contains(Opc.Clave) Then
                        Dim control As HtmlControls.HtmlInputText = CType(pControlesXIdOpcion(Opc.Clave), HtmlControls.HtmlInputText)
                        If Opc.Valor <> control.Value Then
                            Opc.Valor = control.Value
                            cSysOpcion.UpdateXClave(cCom.BaseDatos, Opc.Clave, Opc.Valor)
                        End If
                    End If
                Next
            End If

            'actualizando variables de la comun area
            cCom.CargarConfiguracion(True)
            ' Reloads the common area's settings so the saved values take effect at once, then
            ' reloads the style sheet.
            cCom.CargarVisibilidades(True)
            cUtilMisc.CargaHojaDeEstilos(Me)

            cCom.MisOpciones.GetTodasLasOpciones() 'reset


            ' Rebuilds the three tables from the reloaded data so the page shows what was stored.
            CargarValoresdeConfiguracion()
            CargarVisibilidades()
            CargarOpciones()

        Catch ex As Exception
            LogExcepcionYAlert(Me, ex, cCom, "ButtonGuardarCambios_Click", Me, MyBody.ID)
        End Try


    End Sub
    ''' <summary>
    ''' Rebuilds the configuration and visibility tables from their sources, replacing the controls
    ''' built in Page_Load; options are not reloaded.
    ''' </summary>
    Protected Sub ButtonRestaurar_Click(ByVal sender As Object, ByVal e As EventArgs)
        preventNewSession()
        Try
            CargarValoresdeConfiguracion()
            CargarVisibilidades()
        Catch ex As Exception
            LogExcepcionYAlert(Me, ex, cCom, "ButtonRestaurar_Click", Me, MyBody.ID)
        End Try
    End Sub
    ''' <summary>
    ''' The MultiView indexes used here are 0 visibilities, 1 configuration, 2 options and 3
    ''' selector.
    ''' </summary>
    Protected Sub LBVisibilidaes_Click(ByVal sender As Object, ByVal e As EventArgs) Handles LBVisibilidaes.Click
        preventNewSession()
        MultiView.ActiveViewIndex = 0
    End Sub
    Protected Sub LBConfiguracion_Click(ByVal sender As Object, ByVal e As EventArgs) Handles LBConfiguracion.Click
        preventNewSession()
        MultiView.ActiveViewIndex = 1
    End Sub
    Protected Sub LBSelector_Click(ByVal sender As Object, ByVal e As EventArgs) Handles LBSelector.Click
        preventNewSession()
        MultiView.ActiveViewIndex = 3
    End Sub
    Protected Sub LBOpciones_Click(ByVal sender As Object, ByVal e As EventArgs) Handles LBOpciones.Click
        preventNewSession()
        CargarDataGridOpciones()
        MultiView.ActiveViewIndex = 2
    End Sub
    ''' <summary>
    ''' Switches the common area's working mode between development and normal according to the
    ''' checkbox.
    ''' </summary>
    Protected Sub CheckBoxDesarrollo_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonCheckBoxDesarrollo.Click
        preventNewSession()
        If CheckBoxDesarrollo.Checked Then
            cCom.ModoTrabajo = cComunArea.eModoTrabajoUsuario.Desarrollo
        Else
            cCom.ModoTrabajo = cComunArea.eModoTrabajoUsuario.Normal
        End If
    End Sub

    ''' <summary>
    ''' Attached at run time in PresentacionPagina to the hidden BTEsquemaXMLHD button.
    ''' </summary>
    Protected Sub GenerarExquemaXML(ByVal sender As Object, ByVal e As EventArgs)
        preventNewSession()
        GenerarRepositorioXML(sender)
    End Sub


    ''' <summary>
    ''' Runs at the end of every request, after rendering, to hand the common area back through
    ''' SalirDeLaPagina.
    ''' </summary>
    Protected Sub Page_Unload(sender As Object, e As EventArgs) Handles Me.Unload
        SalirDeLaPagina(cCom, Session)
    End Sub

    ''' <summary>
    ''' V1 schemas are regenerated in place and only confirmed with an alert; V4 and higher first
    ''' require a responsive data model. Every other path writes the full schema into a temporary
    ''' folder, zips it, removes the folder and sends the zip to the browser.
    ''' </summary>
    Protected Sub GenerarRepositorioXML(ByVal sender As Object)
        'guarda en la carpeta tmpFiles el esquema XML comprimido
        Try


            If cCom.MiEsquemaXML Is Nothing Then
                LogErrorYAlert(Me, cCom.GetWord("¬No se encuentra o no existe el esquema XML", Nothing), cCom, String.Empty, Page, "MyBody")
                Exit Sub
            End If

            ' The V1 branch returns before any folder or zip is created.
            If (cCom.MiEsquemaXML.Version = cSys_EsquemaXMLBase.eVersionEsquemaXML.V1) Then
                cCom.GenerarEsquemaXMLV1()

                sMensajeAlert(cCom.GetWord("¬Se ha actualizado el esquema XML", Nothing) & " V1 ", String.Empty, cApunteGen.eTiposDeAlert.TipoInformacion, Page, "MyBody")
                Exit Sub
            ElseIf (cCom.MiEsquemaXML.Version >= cSys_EsquemaXMLBase.eVersionEsquemaXML.V4) Then
                If Not cEsquemaXMLGenerador.ComprobarSiElModeloDeDatosEsResponsive(cCom) Then
                    LogErrorYAlert(Me, cCom.GetWord("¬La base de datos no está actualizada para usar el modelo responsive", Nothing), cCom, String.Empty, Page, "MyBody")
                    Exit Sub
                End If
            End If


            ' The folder name is the session app path plus TmpFiles and "SCM" followed by the
            ' normalized application key; the zip uses the same name with a ".GZ" extension,
            ' although its content is a zip archive.
            Dim NombreCarpeta As String = cCom.SessionAppPath & "\TmpFiles\" & "SCM" & cUtilCadena.NormalizarCadenaParaNombreDeFichero(cCom.AppKey)
            Dim NombreZip As String = cCom.SessionAppPath & "\TmpFiles\" & "SCM" & cUtilCadena.NormalizarCadenaParaNombreDeFichero(cCom.AppKey) & ".GZ"
            ' Collapses doubled separators, for example "C:\app\" & "\TmpFiles\" becoming
            ' "C:\app\TmpFiles\"; only this DirectoryInfo uses the cleaned path, while the
            ' generator and AddDirectory receive NombreCarpeta as built.
            Dim MyDi As New DirectoryInfo(NombreCarpeta.Replace("\\", "\"))
            If MyDi.Exists Then
                ' Recursive delete, so files left by an earlier export are not included in the new
                ' zip.
                MyDi.Delete(True)
            End If
            MyDi.Create()

            cEsquemaXMLGenerador.GenerarEsquemaXML_Completo(cCom, NombreCarpeta, Nothing)

            Using oZip As ZipFile = New Ionic.Zip.ZipFile
                ' AddDirectory adds the folder's files and subfolders to the archive.
                oZip.AddDirectory(NombreCarpeta)
                oZip.Save(NombreZip)
            End Using
            ' The temporary folder is removed once the zip is saved; the zip itself stays in
            ' TmpFiles.
            MyDi.Delete(True)
            cUtilMisc.OpenFile(Page, NombreZip, "")

        Catch ex As Exception
            ' On failure the method returns here, so Response.End is reached only after a
            ' successful export.
            LogExcepcionYAlert(Me, ex, cCom, "GenerarRepositorioXML", Me, "MyBody")
            Exit Sub
        End Try

        Try
            ' Response.End stops the rest of the page so only the file is sent; it signals this
            ' with a thread-abort exception, which is why it is wrapped and the exception ignored.
            Response.End()
        Catch ex As Exception
        End Try

    End Sub


    ''' <summary>
    ''' Refreshes the common area's static values and confirms with an information alert.
    ''' </summary>
    Protected Sub BTActEstatic_Click(ByVal sender As Object, ByVal e As ImageClickEventArgs) Handles BTActEstatic.Click
        preventNewSession()
        Try
            cCom.ActualizarVariablesEstaticas()
            sMensajeAlert(cCom.GetWord("¬Se han actualizado Los diccionarios", Nothing), String.Empty, cApunteGen.eTiposDeAlert.TipoInformacion, Me, "MyBody")
        Catch ex As Exception
            LogExcepcionYAlert(Me, ex, cCom, "BTActEstatic_Click", Me, MyBody.ID)
        End Try

    End Sub

    Protected Sub BtnAniadirOpcion_click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnAniadirOpcion.Click
        preventNewSession()
        Try
            ' Options are added only in application-wide mode with its access. A False result also
            ' covers invalid or repeated names. On success the options table is rebuilt so the new
            ' option gets an input.
            If TengoAccesoAEstaPagina(PUsr) AndAlso pModo = eModoFuncionamiento.ConfiguracionGenericaDeLaAplicacion AndAlso cCom.MisOpciones.Aniadir_Opcion(TxtNuevaOpcion.Text) Then
                TxtNuevaOpcion.Text = String.Empty
                Me.CargarOpciones()
            Else
                LogErrorYAlert(Me, cCom.GetWord("¬No se pudo añadir opción. Compruebe si el nombre es válido o si está repetido", Nothing), cCom, String.Empty, Page, "MyBody")
            End If
        Catch ex As Exception
            LogExcepcionYAlert(Me, ex, cCom, "BtnAniadirOpcion_click", Me, MyBody.ID)
        End Try
    End Sub

    ''' <summary>
    ''' Pairs an item with its checkbox and textbox. Both start disabled; each loader enables only
    ''' the controls it puts on the page, and the save handler uses those Enabled flags to decide
    ''' which fields to copy back into the item.
    ''' </summary>
    Protected Class cpAuxControl
        Public Item As cItemConfWeb
        Public Chk As New CheckBox
        Public Txt As New TextBox
        Public Sub New()
            Me.Chk.Enabled = False
            Me.Txt.Enabled = False
        End Sub
    End Class

    ''' <summary>
    ''' SinDefinir is the starting value until TengoAccesoAEstaPagina chooses a mode, and every
    ''' loader exits when it finds it.
    ''' </summary>
    Enum eModoFuncionamiento
        SinDefinir = 0
        ConfiguracionGenericaDeLaAplicacion = 1
        ConfiguracionPersonal = 2
        ConfiguracionDeOtroUsuario = 3
    End Enum
End Class
