' Shows the installation's current licence and its licence requests, and lets the user create,
' download and delete requests or upload a licence file. Page_Load obtains the shared cComunArea
' (cCom). When the licence page is enabled, it fills the texts, the licence table, the request
' table and the upload block in that order. Those routines rebuild every dynamic control and
' attach every Click handler on each request, because ASP.NET raises postback events after Load
' and can only route them to controls and handlers that exist again by then. The mode routines
' show or hide the three fixed buttons and attach or detach their handlers by licence type.
' Uploaded files pass through TratamientoDelFichero, which dispatches on the file's licence type
' and reloads the same URL on success.
Imports System.Web.UI

Imports _Comunes
Imports _Comunes.cUtilidadesDeCadenas

Imports _Apunte
Imports _Apunte.cNegocio
Imports _Apunte.cLicInfo

''' <summary>
''' The WithEvents fields are the page's server controls. The button handlers are wired with
''' AddHandler at run time rather than with Handles clauses, so a button only responds on a request
''' where the load code attached its handler.
''' </summary>
Public Class WFLicencia
  Inherits System.Web.UI.Page

  Protected WithEvents MiXUACOMPATIBLE As Global.System.Web.UI.HtmlControls.HtmlMeta
  Protected WithEvents MyFavicon As Global.System.Web.UI.HtmlControls.HtmlLink
  Protected WithEvents JqueryUiCSS As Global.System.Web.UI.HtmlControls.HtmlLink
  Protected WithEvents MyStylesheet As Global.System.Web.UI.HtmlControls.HtmlLink
  Protected WithEvents LogoLic As Global.System.Web.UI.HtmlControls.HtmlImage
  Protected WithEvents DivLogo As Global.System.Web.UI.HtmlControls.HtmlGenericControl
  Protected WithEvents WFLicencia_TxtLicenciaActual As Global.System.Web.UI.HtmlControls.HtmlGenericControl
  Protected WithEvents DivLicInfo As Global.System.Web.UI.HtmlControls.HtmlGenericControl
  Protected WithEvents BloqueLicenciaActual As Global.System.Web.UI.HtmlControls.HtmlGenericControl
  Protected WithEvents WFLicencia_TxtSolicitudes As Global.System.Web.UI.HtmlControls.HtmlGenericControl
  Protected WithEvents DivLicRequest As Global.System.Web.UI.HtmlControls.HtmlGenericControl
  Protected WithEvents BloqueSolicitudes As Global.System.Web.UI.HtmlControls.HtmlGenericControl
  Protected WithEvents ButtonCrearSolicitud As Global.System.Web.UI.WebControls.Button
  Protected WithEvents ButtonDescargarLicencia As Global.System.Web.UI.WebControls.Button
  Protected WithEvents ButtonEliminarLicencia As Global.System.Web.UI.WebControls.Button
  Protected WithEvents BloqueAcciones As Global.System.Web.UI.HtmlControls.HtmlGenericControl
  Protected WithEvents WFLicencia_TxtCargarLicencia As Global.System.Web.UI.HtmlControls.HtmlGenericControl
  Protected WithEvents FileUploadCargarSolicitud As Global.System.Web.UI.WebControls.FileUpload
  Protected WithEvents ButtonCargarSolicitud As Global.System.Web.UI.WebControls.Button
  Protected WithEvents DivLicApply As Global.System.Web.UI.HtmlControls.HtmlGenericControl
  Protected WithEvents BloqueCargarLicencia As Global.System.Web.UI.HtmlControls.HtmlGenericControl
  Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm
  Protected WithEvents MyBody As Global.System.Web.UI.HtmlControls.HtmlGenericControl

  ''' <summary>
  ''' Shared area for the whole request, set in Page_Load by PrepararPagina_ or CargaInicial. Every
  ''' later routine dereferences it without a Nothing check, except PresentacionPagina.
  ''' </summary>
  Protected cCom As cComunArea = Nothing
  ''' <summary>
  ''' Sanitised value of the "app" query parameter, used as the key for CargaInicial.
  ''' </summary>
  Protected RkeyApp As String = ""
  ''' <summary>
  ''' Request list read by the last CargarSolicitudes call; it stays Nothing if GetRequestList
  ''' failed or the routine exited before reading it.
  ''' </summary>
  Protected LS As Collection = Nothing

#Region "VariablesPrivadas"
  ''' <summary>
  ''' Pending request after the loop in CargarSolicitudes: the last Solicitado request that no
  ''' Licenciado request follows in list order. pTratamientoDelFichero_LicenciaXProyecto attaches an
  ''' uploaded licence to it when it is set.
  ''' </summary>
  Private SolicitudDeLicenciaPendiente As cLicRequest = Nothing
  ''' <summary>
  ''' Only true when an employee object exists and cCom reports SUPERADMINISTRADOR. When a licence
  ''' exists, it decides whether request management stays visible.
  ''' </summary>
  Private SuperAdmin As Boolean = False
#End Region

  ''' <summary>
  ''' The order of steps matters: cCom must exist before Reabrir, and SuperAdmin must be set before
  ''' CargarSolicitudes reads it. The dynamic buttons must be rebuilt here so that the postback
  ''' event raised after Load finds its control and handler.
  ''' </summary>
  Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
    ' The parameter value, or Nothing when "app" is absent, goes through SaniticeParametro before
    ' being used as a key.
    RkeyApp = cUtilMisc.SaniticeParametro(IIf(Request.QueryString("app") Is Nothing, Nothing, Request.QueryString("app")))

    MyBody.Attributes("onload") = Nothing
    cCom = cUtilMisc.PrepararPagina_(Me, Nothing)

    ' CargaInicial either assigns cCom or redirects and ends the response, so Reabrir below never
    ' runs on Nothing. A postback without an employee object keeps the area from PrepararPagina_.
    If cCom Is Nothing Then
      Call CargaInicial(RkeyApp)
    ElseIf cCom.MiEmpleadoObject Is Nothing And Not Me.IsPostBack Then
      Call CargaInicial(RkeyApp)
    End If

    cCom.Reabrir()
    ' When the page is disabled, both the licence data and the management blocks are hidden before
    ' the redirect with a message.
    If Not cCom.MostrarPaginaDeLicencia Then
      OcultarPaginadelicencias()
      Call cUtilMisc.MensajeRedirect("¬El recurso al que intenta acceder no se encuentra o está deshabilitado", Response, Session, "")
    Else
      If Not cCom.MiEmpleadoObject Is Nothing Then SuperAdmin = cCom.SUPERADMINISTRADOR
      Call PresentacionPagina()
      ' Also picks the button mode (and so the handlers of the three fixed buttons) from the
      ' current licence type.
      Call CargarLicenciaActual(cCom.Licencia, DivLicInfo)
      Call CargarSolicitudes()
      Call CargarControlesCargaSolicitudes()
    End If
  End Sub

#Region "Funciones Publicas"

#Region "ComportamientodePresentacion"
  ''' <summary>
  ''' True only when a licence exists and its type is XInstalacion. The download and delete handlers
  ''' and the upload dispatch rely on this guard.
  ''' </summary>
  Public ReadOnly Property LicenciaXInstalacion() As Boolean
    Get
      Return Not cCom.Licencia Is Nothing AndAlso cCom.Licencia.TipoLicenciamiento = eTipoDeLicenciamiento.XInstalacion
    End Get
  End Property
  Public ReadOnly Property LicenciaXProyecto() As Boolean
    Get
      Return Not cCom.Licencia Is Nothing AndAlso cCom.Licencia.TipoLicenciamiento = eTipoDeLicenciamiento.XProyectos
    End Get
  End Property
  Public ReadOnly Property SinLicencia() As Boolean
    Get
      Return cCom.Licencia Is Nothing
    End Get
  End Property
#End Region

#Region "Rutinas de carga"

  ''' <summary>
  ''' Appends to aDiv a table whose only row is a header row with a single "Atributo" header cell.
  ''' The licence argument is not read.
  ''' </summary>
  Sub ErrorLicenciaActual(ByVal aLinfoActual As cLicInfo, ByVal aDiv As System.Web.UI.HtmlControls.HtmlGenericControl)
    Dim lTabla As New HtmlControls.HtmlTable
    aDiv.Controls.Add(lTabla)
    Dim lfila As HtmlControls.HtmlTableRow
    Dim lCell As HtmlControls.HtmlTableCell

    lfila = New HtmlControls.HtmlTableRow
    lfila.Attributes.Add("class", " PWTableHeader ")
    lTabla.Rows.Add(lfila)
    lfila.Cells.Add(cUtilMisc.NewHtmlCell("Atributo", , " PWTableCellHeader "))

  End Sub

  ''' <summary>
  ''' Clears aDiv and then takes one of four outcomes. No licence, or a licence that is not
  ''' Licenciado, gets a message and the no-licence mode. A licence that fails the validity check
  ''' gets an error and stops, unless the check failed because limits were exceeded. Missing detail
  ''' gets the Err message. Otherwise a label/limit/current-state table is built.
  ''' </summary>
  Public Sub CargarLicenciaActual(ByVal aLinfoActual As cLicInfo, ByVal aDiv As System.Web.UI.HtmlControls.HtmlGenericControl)

    Dim lDiv As HtmlControls.HtmlGenericControl
    Dim lTabla As HtmlControls.HtmlTable
    Dim lfila As HtmlControls.HtmlTableRow
    Dim lCell As HtmlControls.HtmlTableCell

    aDiv.Controls.Clear()

    lDiv = New HtmlControls.HtmlGenericControl("span")
    lDiv.Attributes.Add("class", " PWTextError resaltado ")

    ' OrElse keeps Licenciado from being read on a Nothing licence.
    If aLinfoActual Is Nothing OrElse Not aLinfoActual.Licenciado Then
      lDiv.InnerText = cCom.GetWord("¬No hay licencia")
      aDiv.Controls.Add(lDiv)
      Call PonerEnModo_Sin_Licencia()
    Else

      ' The mode is chosen before the validity check, so the buttons follow the licence type even
      ' when the licence is invalid or over its limits.
      If aLinfoActual.TipoLicenciamiento = eTipoDeLicenciamiento.XInstalacion Then
        PonerEnModo_LicenciaXInstalacion()
      Else
        PonerEnModo_LicenciaXProyecto()
      End If
      Dim mensajeErr As String = String.Empty
      ' The check receives the physical temp path. On failure, the text shown is the licence's Err
      ' passed through GetWord.
      If Not aLinfoActual.ComprobarValidezDeLicencia(cCom, cUtilMisc.GetPhysycalTmpPath(cCom, Request.PhysicalApplicationPath)) Then
        lDiv.InnerText = cCom.GetWord(aLinfoActual.Err)
        aDiv.Controls.Add(lDiv)
        ' Only exceeded limits fall through, so the table below still appears with its "Estado
        ' actual" counts next to each limit, showing which one was passed.
        If Not aLinfoActual.LimitesDeLicenciaSobrepasados Then Exit Sub
      End If

      ' Reached with Err set when validity held but the detail block is absent; the error span is
      ' shown instead of the table.
      If aLinfoActual.LDetail Is Nothing Then
        lDiv.InnerText = cCom.GetWord(aLinfoActual.Err)
        aDiv.Controls.Add(lDiv)
      Else

        'El tipo de licenciamiento
        Dim lTxt As String
        ' The table has three columns: label, licence value and current state. Rows without a
        ' state cell give their value cell ColSpan 2, and this first row spans all 3.
        lTabla = New HtmlControls.HtmlTable
        lCell = Nothing
        lTabla.Style.Add("width", "100%")
        aDiv.Controls.Add(lTabla)
        lfila = New HtmlControls.HtmlTableRow
        lfila.Attributes.Add("class", " PWTableRow " & " simple " & " PWTableRow PWTableRow1 ")
        lTabla.Rows.Add(lfila)
        lTxt = IIf(aLinfoActual.TipoLicenciamiento = eTipoDeLicenciamiento.XInstalacion, "¬Licencia por instalación", "¬Licencia por proyecto")
        lCell = cUtilMisc.NewHtmlCell(cCom.GetWord(lTxt), , " PWTableCell " & " PWTexto resaltado ")
        lCell.ColSpan = 3
        lfila.Cells.Add(lCell)

        'El nombre de la licencia
        lfila = New HtmlControls.HtmlTableRow
        lfila.Attributes.Add("class", " PWTableRow " & " simple " & " PWTableRow PWTableRow1 ")
        lTabla.Rows.Add(lfila)
        lfila.Cells.Add(cUtilMisc.NewHtmlCell(cCom.GetWord("¬Tipo de licencia"), "200px", " PWTableCell " & " PWTexto resaltado "))
        lCell = cUtilMisc.NewHtmlCell(aLinfoActual.LDetail.Nombre, , " PWTableCell ")
        lCell.ColSpan = 2
        lfila.Cells.Add(lCell)

        If Not cUtilCadena.IsNull(aLinfoActual.LDetail.Descripcion) Then
          'La descripción
          lfila = New HtmlControls.HtmlTableRow
          lfila.Attributes.Add("class", " PWTableRow " & " simple " & " texto" & " PWTableRow PWTableRow1 ")
          lTabla.Rows.Add(lfila)
          lfila.Cells.Add(cUtilMisc.NewHtmlCell(cCom.GetWord("¬Descripción"), , " PWTableCell " & " PWTexto resaltado "))
          lCell = cUtilMisc.NewHtmlCell(String.Empty, , " PWTableCell ")
          ' The description is HTML-encoded first, and only then is each CR-LF turned into a <br/>
          ' tag, so its own characters display literally while line breaks survive. A lone LF is
          ' not converted and renders as plain whitespace.
          lCell.InnerHtml = Server.HtmlEncode(aLinfoActual.LDetail.Descripcion).Replace(vbCrLf, "<br/>")
          lCell.ColSpan = 2
          lfila.Cells.Add(lCell)
        End If

        If Not cUtilCadena.IsNull(aLinfoActual.LDetail.Licenciante) Then
          'El licenciante
          lfila = New HtmlControls.HtmlTableRow
          lfila.Attributes.Add("class", " PWTableRow " & " simple " & " texto" & " PWTableRow PWTableRow1 ")
          lTabla.Rows.Add(lfila)
          lfila.Cells.Add(cUtilMisc.NewHtmlCell(cCom.GetWord("¬Licenciante"), , " PWTableCell " & " PWTexto resaltado "))
          lCell = cUtilMisc.NewHtmlCell(String.Empty, , " PWTableCell ")
          lCell.InnerHtml = Server.HtmlEncode(aLinfoActual.LDetail.Licenciante).Replace(vbCrLf, "<br/>")
          lCell.ColSpan = 2
          lfila.Cells.Add(lCell)
        End If

        If Not cUtilCadena.IsNull(aLinfoActual.LDetail.MailLicenciante) Then
          'El Email del licenciante
          lfila = New HtmlControls.HtmlTableRow
          lfila.Attributes.Add("class", " PWTableRow " & " simple " & " texto" & " PWTableRow PWTableRow1 ")
          lTabla.Rows.Add(lfila)
          lfila.Cells.Add(cUtilMisc.NewHtmlCell(cCom.GetWord("¬eMail") & " " & cCom.GetWord("¬Licenciante"), , " PWTableCell " & " PWTexto resaltado "))
          lCell = cUtilMisc.NewHtmlCell(String.Empty, , " PWTableCell ")
          ' InnerText encodes the mail address when rendered, so no manual encoding is needed
          ' here.
          lCell.InnerText = aLinfoActual.LDetail.MailLicenciante
          lCell.ColSpan = 2
          lfila.Cells.Add(lCell)
        End If

        If Not cUtilCadena.IsNull(aLinfoActual.LDetail.UsuarioFinal) Then
          'Para quien se expide la licencia
          lfila = New HtmlControls.HtmlTableRow
          lfila.Attributes.Add("class", " PWTableRow " & " simple " & " texto" & " PWTableRow PWTableRow1 ")
          lTabla.Rows.Add(lfila)
          lfila.Cells.Add(cUtilMisc.NewHtmlCell(cCom.GetWord("¬Licencia expedida a"), , " PWTableCell " & " PWTexto resaltado "))
          lCell = cUtilMisc.NewHtmlCell(String.Empty, , " PWTableCell ")
          lCell.InnerHtml = Server.HtmlEncode(aLinfoActual.LDetail.UsuarioFinal).Replace(vbCrLf, "<br/>")
          lCell.ColSpan = 2
          lfila.Cells.Add(lCell)
        End If

        If Not cUtilCadena.IsNull(aLinfoActual.LDetail.MailUsuarioFinal) Then
          'El Email del usuario final
          lfila = New HtmlControls.HtmlTableRow
          lfila.Attributes.Add("class", " PWTableRow " & " simple " & " texto" & " PWTableRow PWTableRow1 ")
          lTabla.Rows.Add(lfila)
          lfila.Cells.Add(cUtilMisc.NewHtmlCell(cCom.GetWord("¬eMail"), , " PWTableCell " & " PWTexto resaltado "))
          lCell = cUtilMisc.NewHtmlCell(String.Empty, , " PWTableCell ")
          lCell.InnerText = aLinfoActual.LDetail.MailUsuarioFinal
          lCell.ColSpan = 2
          lfila.Cells.Add(lCell)
        End If

        If Not cUtilCadena.IsNull(aLinfoActual.LDetail.CondicionesDeUso) Then
          lfila = New HtmlControls.HtmlTableRow
          lfila.Attributes.Add("class", " PWTableRow " & " simple " & " texto" & " PWTableRow PWTableRow1 ")
          lTabla.Rows.Add(lfila)
          lfila.Cells.Add(cUtilMisc.NewHtmlCell(cCom.GetWord("¬Condiciones de uso"), , " PWTableCell " & " PWTexto resaltado "))
          lCell = cUtilMisc.NewHtmlCell(String.Empty, , " PWTableCell ")
          ' Set through InnerText, so unlike the description its line breaks are not turned into
          ' <br/>.
          lCell.InnerText = aLinfoActual.LDetail.CondicionesDeUso
          lCell.ColSpan = 2
          lfila.Cells.Add(lCell)
        End If

        If aLinfoActual.TipoLicenciamiento = eTipoDeLicenciamiento.XProyectos Then
          'La fecha de validación mediante la cual se registra el estado de validez de una licencia por proyecto
          'La fecha de veracidad comprueba que las peticiones que se han tramitado corresponden al tiempo de validez de la licencia
          'Por tanto la fecha de validación no puede ser inferior a las fases, los proyecsos las tramitaciones o las solicitudes
          'o en general los objetos chequeados por el proceso de veraciadad
          lfila = New HtmlControls.HtmlTableRow
          lfila.Attributes.Add("class", " PWTableRow " & " simple " & " texto" & " PWTableRow PWTableRow1 ")
          lTabla.Rows.Add(lfila)
          lfila.Cells.Add(cUtilMisc.NewHtmlCell(cCom.GetWord("¬Fecha carga"), , " PWTableCell " & " PWTexto resaltado "))
          ' An empty cell is used when the load date IsNothing; otherwise the date is formatted
          ' with cCom.FormatoFechaHora.
          lCell = cUtilMisc.NewHtmlCell(IIf(aLinfoActual.FechaCarga.IsNothing, String.Empty, aLinfoActual.FechaCarga.Fecha.ToString(cCom.FormatoFechaHora)), , " PWTableCell ")
          lCell.ColSpan = 2
          lfila.Cells.Add(lCell)
        End If

        'La fecha de caducidad
        'Cuando la licencia se ha generado para una instalación no contolada no se rebiso
        'el aatributo de caducidad, y por tanto no se muestra.
        lfila = New HtmlControls.HtmlTableRow
        lfila.Attributes.Add("class", " PWTableRow " & " simple " & " PWTableRow PWTableRow1 ")
        lTabla.Rows.Add(lfila)
        lfila.Cells.Add(cUtilMisc.NewHtmlCell(cCom.GetWord("¬Fecha caducidad"), , " PWTableCell " & " PWTexto resaltado "))

        ' A missing or null expiry date gives an empty cell rather than a formatted date.
        If cCIBFechaBase.IsNothingOrNull(aLinfoActual.LDetail.FechaLimite) Then
          lCell = cUtilMisc.NewHtmlCell(String.Empty, , " PWTableCell ")
        Else
          lCell = cUtilMisc.NewHtmlCell(aLinfoActual.LDetail.FechaLimite.ToString(cCom.FormatoFecha), , " PWTableCell ")
        End If
        lCell.ColSpan = 2
        lfila.Cells.Add(lCell)

        'Procesos por año
        lfila = New HtmlControls.HtmlTableRow
        lfila.Attributes.Add("class", " PWTableRow " & " simple " & " PWTableRow PWTableRow1 ")
        lTabla.Rows.Add(lfila)
        lfila.Cells.Add(cUtilMisc.NewHtmlCell(cCom.GetWord("¬Procesos por año"), , " PWTableCell " & " PWTexto resaltado "))
        ' A negative limit means no limit. For example, ProcesosAnio -1 shows "Sin límite" and 50
        ' shows 50. The third cell shows "Estado actual: n" only when the current count n from
        ' ComprobadorLimites is above zero, so a count of 0 leaves it blank.
        lfila.Cells.Add(cUtilMisc.NewHtmlCell(IIf(aLinfoActual.LDetail.ProcesosAnio < 0, cCom.GetWord("¬Sin límite"), aLinfoActual.LDetail.ProcesosAnio), "100px", " PWTableCell "))
        lfila.Cells.Add(cUtilMisc.NewHtmlCell(IIf(aLinfoActual.ComprobadorLimites(cCom).ProcesosPorAnio <= 0, String.Empty, cCom.GetWord("¬Estado actual") & ": " & aLinfoActual.ComprobadorLimites(cCom).ProcesosPorAnio), , " PWTableCell "))

        'Usuarios activos
        lfila = New HtmlControls.HtmlTableRow
        lfila.Attributes.Add("class", " PWTableRow " & " simple " & " PWTableRow PWTableRow1 ")
        lTabla.Rows.Add(lfila)
        lfila.Cells.Add(cUtilMisc.NewHtmlCell(cCom.GetWord("¬Usuarios"), , " PWTableCell " & " PWTexto resaltado "))
        ' The same rule applies to users: a negative limit shows "Sin límite", and the current
        ' active count appears only when positive.
        lfila.Cells.Add(cUtilMisc.NewHtmlCell(IIf(aLinfoActual.LDetail.Usuarios < 0, cCom.GetWord("¬Sin límite"), aLinfoActual.LDetail.Usuarios), "100px", " PWTableCell "))
        lfila.Cells.Add(cUtilMisc.NewHtmlCell(IIf(aLinfoActual.ComprobadorLimites(cCom).UsuariosActivos <= 0, String.Empty, cCom.GetWord("¬Estado actual") & ": " & aLinfoActual.ComprobadorLimites(cCom).UsuariosActivos), , " PWTableCell "))

        'Fases
        lfila = New HtmlControls.HtmlTableRow
        lfila.Attributes.Add("class", " PWTableRow " & " simple " & " PWTableRow PWTableRow1 ")
        lTabla.Rows.Add(lfila)
        lfila.Cells.Add(cUtilMisc.NewHtmlCell(cCom.GetWord("¬Fases"), , " PWTableCell " & " PWTexto resaltado "))
        ' The same rule applies to phases: a negative limit shows "Sin límite", and the current
        ' count of process phases appears only when positive.
        lfila.Cells.Add(cUtilMisc.NewHtmlCell(IIf(aLinfoActual.LDetail.Fases < 0, cCom.GetWord("¬Sin límite"), aLinfoActual.LDetail.Fases), "100px", " PWTableCell "))
        lfila.Cells.Add(cUtilMisc.NewHtmlCell(IIf(aLinfoActual.ComprobadorLimites(cCom).FasesDeProcesos <= 0, String.Empty, cCom.GetWord("¬Estado actual") & ": " & aLinfoActual.ComprobadorLimites(cCom).FasesDeProcesos), , " PWTableCell "))

        'Observaciones
        lfila = New HtmlControls.HtmlTableRow
        lfila.Attributes.Add("class", " PWTableRow " & " simple " & " PWTableRow PWTableRow1 ")
        lTabla.Rows.Add(lfila)
        lfila.Cells.Add(cUtilMisc.NewHtmlCell(cCom.GetWord("¬Observaciones"), , " PWTableCell " & " PWTexto resaltado "))
        ' Observaciones goes straight into the cell text and spans the value and state columns.
        lCell = cUtilMisc.NewHtmlCell(aLinfoActual.LDetail.Observaciones, , " PWTableCell ")
        lCell.ColSpan = 2
        lfila.Cells.Add(lCell)

      End If
    End If
  End Sub

  ''' <summary>
  ''' Runs after CargarSolicitudes on every load, so it sets the upload block to inline even after
  ''' OcultarGestiondelicencias has hidden it and cleared its children. Re-attaching the handler
  ''' each request is what lets ButtonCargarSolicitud's postback reach TratamientoDelFichero.
  ''' </summary>
  Sub CargarControlesCargaSolicitudes()
    BloqueCargarLicencia.Style("display") = "inline"
    AddHandler ButtonCargarSolicitud.Click, AddressOf ButtonCargarSolicitud_Click
  End Sub

  ''' <summary>
  ''' Called from Page_Load and again after a request is created or deleted. It clears and rebuilds
  ''' DivLicRequest each time, so a repeated call does not duplicate rows.
  ''' </summary>
  Sub CargarSolicitudes()

    If Not cCom.Licencia Is Nothing AndAlso cCom.Licencia.TipoLicenciamiento = eTipoDeLicenciamiento.XInstalacion Then
      'En el caso de tener una licencia, y de ser esta una licencia por instalación
      'No pueden gestionarse no cargarse solicitudes
      BloqueSolicitudes.Style("display") = "none"
      BloqueSolicitudes.Controls.Clear()
      ' Exits before the list is read, so for installation licences LS and
      ' SolicitudDeLicenciaPendiente stay Nothing.
      Exit Sub
    End If

    Dim mensaje As String = String.Empty
    DivLicRequest.Style("display") = "none"
    DivLicRequest.Controls.Clear()

    ' On failure GetRequestList returns Nothing and fills mensaje; the alert is shown and the
    ' table stays hidden.
    LS = cLicRequest.GetRequestList(cCom, mensaje)
    If LS Is Nothing Then cUtilMisc.LogErrorYAlert(Me, mensaje, cCom, String.Empty, Me.Page, "MyBody") : Exit Sub

    Dim lLicRequest As cLicRequest
    ' Order sensitive. For [Solicitado A, Licenciado B] the result is Nothing; for [Licenciado B,
    ' Solicitado A] it is A. A request that is neither licensed nor requested leaves the value
    ' unchanged.
    For Each lLicRequest In LS
      If lLicRequest.Licenciado Then
        SolicitudDeLicenciaPendiente = Nothing
      ElseIf lLicRequest.Solicitado Then
        SolicitudDeLicenciaPendiente = lLicRequest
      End If
    Next

    'En el caso de que dispongamos de una licencia, y no seamos superadmin, no vemos la gestión de licencias
    If Not IsNothing(cCom.Licencia) And Not SuperAdmin Then
      ' Licence holders who are not superadmins lose every management block, including the upload
      ' block's children, and the table is never built.
      OcultarGestiondelicencias()
      Exit Sub
    ElseIf IsNothing(SolicitudDeLicenciaPendiente) And IsNothing(cCom.Licencia) Then
      Exit Sub 'Si no hay licencia actual, y no hay solicitudes, no se muestra nada mas
    End If

    ' The header defines seven columns. Each data row below must add exactly seven cells in the
    ' same order, using empty cells where a value does not apply.
    DivLicRequest.Style("display") = "block"
    Dim lSolicitudes As New System.Web.UI.HtmlControls.HtmlTable
    DivLicRequest.Controls.Add(lSolicitudes)
    Dim lTr As New System.Web.UI.HtmlControls.HtmlTableRow

    lSolicitudes.Attributes.Add("class", " table table-condensed PWTable")
    lTr.Attributes.Add("class", " PWTableHeader ")
    lSolicitudes.Rows.Add(lTr)
    lTr.Cells.Add(cUtilMisc.NewHtmlCell(cCom.GetWord("¬Fecha de solicitud"), , " PWTableCellHeader "))
    lTr.Cells.Add(cUtilMisc.NewHtmlCell(cCom.GetWord("¬Solicitud"), , " PWTableCellHeader "))
    lTr.Cells.Add(cUtilMisc.NewHtmlCell(cCom.GetWord("¬Fecha carga"), , " PWTableCellHeader "))
    lTr.Cells.Add(cUtilMisc.NewHtmlCell(cCom.GetWord("¬Licencia"), , " PWTableCellHeader "))
    lTr.Cells.Add(cUtilMisc.NewHtmlCell(cCom.GetWord("¬Fecha caducidad"), , " PWTableCellHeader "))
    lTr.Cells.Add(cUtilMisc.NewHtmlCell(cCom.GetWord("¬Tipo de licencia"), , " PWTableCellHeader "))
    lTr.Cells.Add(cUtilMisc.NewHtmlCell(String.Empty, , " PWTableCellHeader "))

    Dim lTogle As Boolean = False
    For Each lLicRequest In LS

      Dim lFila As New System.Web.UI.HtmlControls.HtmlTableRow

      lSolicitudes.Rows.Add(lFila)
      ' Row, cell and button IDs are a prefix plus the request Id. The click handlers strip the
      ' prefix to recover the Id; for example, Id 17 gives "BtDel17", which becomes "17" again.
      lFila.ID = "TrL" & lLicRequest.Id
      lFila.Attributes.Add("class", IIf(lTogle, " PWTableRow PWTableRow1 ", " PWTableRow PWTableRow1 "))
      lTogle = Not lTogle

      'FechaSolicitud
      If Not DirectCast(lLicRequest.FechaSolicitud, cCIBFechaBase).IsNothing Then
        ' The request date uses a fixed dd/MM/yyyy HH:mm pattern, while the other dates in this
        ' table use cCom's formats.
        lFila.Cells.Add(cUtilMisc.NewHtmlCell(lLicRequest.FechaSolicitud.ToString("dd/MM/yyyy HH:mm"), , " PWTableCell "))
      Else
        lFila.Cells.Add(cUtilMisc.NewHtmlCell("", , " PWTableCell "))
      End If

      'ICono de descarga della solicitud
      If lLicRequest.Solicitado Then
        ' The existing class value ends in a space, so "aviso" becomes a separate class token.
        lFila.Attributes("class") &= "aviso"
        Dim lTdL As System.Web.UI.HtmlControls.HtmlTableCell
        Dim lBtL As System.Web.UI.WebControls.ImageButton

        lTdL = New HtmlControls.HtmlTableCell
        lTdL.ID = "TdSolic" & lLicRequest.Id
        lTdL.Attributes.Add("class", " PWTableCell ")
        lFila.Cells.Add(lTdL)
        lBtL = New Web.UI.WebControls.ImageButton
        lBtL.ImageUrl = cAppIco.UrlIcoXNombre("open.gif", cCom)
        cUtilMisc.faux_set_tooltip(Me, lBtL, cCom.GetWord("¬Descargar solicitud de licencia"), cUtilMisc.TooltipPosition.right)
        lBtL.ID = "BtSolic" & lLicRequest.Id
        lBtL.CssClass = " text-links " & " PWLink "
        lBtL.Style("margin") = "auto"
        lBtL.Style("display") = "block"
        ' The button ID must keep the "BtSolic" prefix, because ButtonDescargarSolicitud_Click
        ' removes exactly that text to get the Id.
        AddHandler lBtL.Click, AddressOf ButtonDescargarSolicitud_Click
        lTdL.Controls.Add(lBtL)
      Else
        lFila.Cells.Add(cUtilMisc.NewHtmlCell(String.Empty, , " PWTableCell "))
      End If

      'FechaCarga
      If lLicRequest.Licenciado Then

        ' The load date is only read for licensed requests; other rows get an empty cell.
        lFila.Cells.Add(cUtilMisc.NewHtmlCell(lLicRequest.FechaCarga.ToString(cCom.FormatoFechaHora), , " PWTableCell "))

      Else

        lFila.Cells.Add(cUtilMisc.NewHtmlCell(String.Empty, , " PWTableCell "))

      End If


      'Icono de descarga de licencia
      If lLicRequest.Licenciado Then
        Dim lTdL As System.Web.UI.HtmlControls.HtmlTableCell
        Dim lBtL As System.Web.UI.WebControls.ImageButton

        lTdL = New HtmlControls.HtmlTableCell
        lTdL.ID = "TdLic" & lLicRequest.Id
        lTdL.Attributes.Add("class", " PWTableCell ")
        lFila.Cells.Add(lTdL)
        lBtL = New Web.UI.WebControls.ImageButton
        lBtL.ImageUrl = cAppIco.UrlIcoXNombre("open.gif", cCom)
        cUtilMisc.faux_set_tooltip(Me, lBtL, cCom.GetWord("¬Descargar licencia"), cUtilMisc.TooltipPosition.right)
        lBtL.ID = "BtLic" & lLicRequest.Id
        lBtL.CssClass = " text-links " & " PWLink "
        lBtL.Style("margin") = "auto"
        lBtL.Style("display") = "block"
        AddHandler lBtL.Click, AddressOf ButtonDescargarLicencia_Click
        lTdL.Controls.Add(lBtL)
      Else
        ' Requests that failed show the literal text "Error" in the licence column.
        If lLicRequest.ConError Then
          Dim lTdL As System.Web.UI.HtmlControls.HtmlTableCell
          lTdL = New HtmlControls.HtmlTableCell
          lTdL.ID = "TdErr" & lLicRequest.Id
          lTdL.InnerText = lLicRequest.Err
          lFila.Cells.Add(cUtilMisc.NewHtmlCell("Error", , " PWTableCell "))
        Else
          lFila.Cells.Add(cUtilMisc.NewHtmlCell(String.Empty, , " PWTableCell "))
        End If
      End If

      'Si es la licencia vigente
      'Y esta por proytectos
      If Not cCom.Licencia Is Nothing AndAlso cCom.Licencia.TipoLicenciamiento = eTipoDeLicenciamiento.XProyectos AndAlso cCom.Licencia.Id = lLicRequest.Id AndAlso Not cCom.Licencia.LDetail Is Nothing Then
        ' Only the row whose Id matches the current project licence with detail shows the expiry
        ' date and the translated validation type. Every other row gets two empty cells to keep
        ' seven columns.
        Dim LTexto As String = String.Empty
        If cCom.Licencia.LDetail.FechaLimite.IsNothing Then
          lFila.Cells.Add(cUtilMisc.NewHtmlCell(String.Empty, , " PWTableCell "))
        Else
          lFila.Cells.Add(cUtilMisc.NewHtmlCell(cCom.Licencia.LDetail.FechaLimite.ToString(cCom.FormatoFecha), , " PWTableCell "))
        End If
        lFila.Cells.Add(cUtilMisc.NewHtmlCell(cCom.GetWord(cCom.Licencia.LDetail.strTipoValidacion), , " PWTableCell "))
      Else
        lFila.Cells.Add(cUtilMisc.NewHtmlCell(String.Empty, , " PWTableCell "))
        lFila.Cells.Add(cUtilMisc.NewHtmlCell(String.Empty, , " PWTableCell "))
      End If

      'Icono de borrado de la solicitud
      Dim mostrarBorrado As Boolean = Not lLicRequest.Licenciado
      ' And binds tighter than Or, and Not applies to the whole comparison. With current licence
      ' Id 5, licensed request 5 gets no delete button, licensed request 3 does, and any
      ' unlicensed request does. Without a licence, only unlicensed requests can be deleted.
      If Not cCom.Licencia Is Nothing Then mostrarBorrado = Not lLicRequest.Licenciado Or lLicRequest.Licenciado And Not cCom.Licencia.Id = lLicRequest.Id
      If mostrarBorrado Then
        Dim lTdL As System.Web.UI.HtmlControls.HtmlTableCell
        Dim lBtL As System.Web.UI.WebControls.ImageButton

        lTdL = New HtmlControls.HtmlTableCell
        lTdL.ID = "TdDel" & lLicRequest.Id
        lTdL.Attributes.Add("class", " PWTableCell ")
        lFila.Cells.Add(lTdL)
        lBtL = New Web.UI.WebControls.ImageButton
        lBtL.ImageUrl = cAppIco.UrlIcoXNombre("file_cancel.gif", cCom)
        cUtilMisc.faux_set_tooltip(Me, lBtL, cCom.GetWord("¬Borrar solicitud de licencia"), cUtilMisc.TooltipPosition.right)
        lBtL.ID = "BtDel" & lLicRequest.Id
        lBtL.CssClass = " text-links " & " PWLink "
        ' If the user declines the confirm dialog, it returns false and the postback and delete do
        ' not happen.
        lBtL.OnClientClick = "return confirm(" & cUtilCadena.Str2JavascriptParametro(cCom.GetWord("¬Se va borrar la socicitud. Esta operación no podrá deshacerse"), "'") & ");"
        AddHandler lBtL.Click, AddressOf ButtonBorrarSolicitud_Click
        lTdL.Controls.Add(lBtL)
      Else
        lFila.Cells.Add(cUtilMisc.NewHtmlCell("", , " PWTableCell "))
      End If

    Next


  End Sub

  ''' <summary>
  ''' Builds cCom from the physical application path, AppSettings and the key. On failure it
  ''' redirects with the message and calls Response.End, so callers never continue with a Nothing
  ''' cCom. Page_Load never passes OmitCryp, so it is always False here.
  ''' </summary>
  Private Sub CargaInicial(Optional ByVal aKey As String = Nothing, Optional ByVal OmitCryp As Boolean = False)
    Dim mensaje As String = String.Empty
    cCom = cUtilMisc.Inicializar_ComunAreaYBD_(Request.PhysicalApplicationPath, System.Configuration.ConfigurationManager.AppSettings, mensaje, aKey, , OmitCryp)
    If cCom Is Nothing Then cUtilMisc.MensajeRedirect("Error al inicializar los parámetros de conexión." & mensaje, Response, Session) : Response.End()
    cCom.Reabrir()
  End Sub

#End Region

#Region "Presentación"
  ''' <summary>
  ''' Loads the stylesheet and sets the headings and button captions through GetWord. It does
  ''' nothing when cCom is Nothing.
  ''' </summary>
  Public Sub PresentacionPagina()
    If cCom Is Nothing Then Exit Sub

    'La hoja de estilos
    Call cUtilMisc.CargaHojaDeEstilos(Me, cCom)

    'Texto de la página
    WFLicencia_TxtLicenciaActual.InnerText = cCom.GetWord("¬Licencia en vigor")
    WFLicencia_TxtSolicitudes.InnerText = cCom.GetWord("¬Listado de solicitudes")
    WFLicencia_TxtCargarLicencia.InnerText = cCom.GetWord("¬Cargar Licencia")

    'Botones
    ButtonCargarSolicitud.Text = cCom.GetWord("¬Cargar fichero de licencia")
    ButtonCrearSolicitud.Text = cCom.GetWord("¬Crear solicitud de licencia")
    ButtonEliminarLicencia.Text = cCom.GetWord("¬Borrar licencia")
    ButtonDescargarLicencia.Text = cCom.GetWord("¬Descargar licencia")

  End Sub
  ''' <summary>
  ''' Hides the three fixed buttons and detaches their handlers. It then hides and empties the
  ''' requests, actions and upload blocks. A hidden button whose handler is removed cannot trigger
  ''' its action on this request's postback.
  ''' </summary>
  Public Sub OcultarGestiondelicencias()

    ButtonCrearSolicitud.Style("display") = "none"
    RemoveHandler ButtonCrearSolicitud.Click, AddressOf ButtonCrearSolicitud_Click

    ButtonDescargarLicencia.Style("display") = "none"
    RemoveHandler ButtonDescargarLicencia.Click, AddressOf ButtonDescargarLicenciaXProyecto_Click

    ButtonEliminarLicencia.Style("display") = "none"
    RemoveHandler ButtonEliminarLicencia.Click, AddressOf ButtonEliminarLicenciaXProyecto_Click

    BloqueSolicitudes.Style("display") = "none"
    BloqueSolicitudes.Controls.Clear()

    BloqueAcciones.Style("display") = "none"
    BloqueAcciones.Controls.Clear()


    'En el caso de que lleguemos aquí, tenga o no licencia , no tendremos permitido cargar licencia
    BloqueCargarLicencia.Style("display") = "none"
    BloqueCargarLicencia.Controls.Clear()

  End Sub
  Public Sub OcultarDatosDeLicencia()
    BloqueLicenciaActual.Style("display") = "none"
    BloqueLicenciaActual.Controls.Clear()
  End Sub
  ''' <summary>
  ''' Used when the licence page is disabled: it hides the licence data and all management controls.
  ''' </summary>
  Public Sub OcultarPaginadelicencias()
    OcultarDatosDeLicencia()
    OcultarGestiondelicencias()
  End Sub

  ''' <summary>
  ''' Only request creation is offered; download and delete are hidden and unwired. The
  ''' project-licence mode below sets the same state.
  ''' </summary>
  Public Sub PonerEnModo_Sin_Licencia()
    ButtonCrearSolicitud.Style.Remove("display")
    AddHandler ButtonCrearSolicitud.Click, AddressOf ButtonCrearSolicitud_Click

    ButtonDescargarLicencia.Style("display") = "none"
    RemoveHandler ButtonDescargarLicencia.Click, AddressOf ButtonDescargarLicenciaXProyecto_Click

    ButtonEliminarLicencia.Style("display") = "none"
    RemoveHandler ButtonEliminarLicencia.Click, AddressOf ButtonEliminarLicenciaXProyecto_Click
  End Sub
  Public Sub PonerEnModo_LicenciaXProyecto()
    ButtonCrearSolicitud.Style.Remove("display")
    AddHandler ButtonCrearSolicitud.Click, AddressOf ButtonCrearSolicitud_Click

    ButtonDescargarLicencia.Style("display") = "none"
    RemoveHandler ButtonDescargarLicencia.Click, AddressOf ButtonDescargarLicenciaXProyecto_Click

    ButtonEliminarLicencia.Style("display") = "none"
    RemoveHandler ButtonEliminarLicencia.Click, AddressOf ButtonEliminarLicenciaXProyecto_Click
  End Sub
  ''' <summary>
  ''' All three buttons are shown and wired. Delete first asks for confirmation with two translated
  ''' sentences joined by CR-LF, passed through Str2JavascriptParametro before being placed in
  ''' confirm(...).
  ''' </summary>
  Public Sub PonerEnModo_LicenciaXInstalacion()
    ButtonCrearSolicitud.Style.Remove("display")
    AddHandler ButtonCrearSolicitud.Click, AddressOf ButtonCrearSolicitud_Click

    ButtonDescargarLicencia.Style.Remove("display")
    AddHandler ButtonDescargarLicencia.Click, AddressOf ButtonDescargarLicenciaXProyecto_Click

    ButtonEliminarLicencia.Style.Remove("display")
    AddHandler ButtonEliminarLicencia.Click, AddressOf ButtonEliminarLicenciaXProyecto_Click
    Dim mensaje As String = cCom.GetWord("¬Se va borrar la licencia de esta instalación. Esta operación no podrá deshacerse") & vbCrLf & cCom.GetWord("¬Asegurese de tener una copia de la licencia actual antes de borrar la licencia actual")
    ButtonEliminarLicencia.OnClientClick = "javascript:return confirm(" & cUtilCadena.Str2JavascriptParametro(mensaje, "'") & ");"


  End Sub

#End Region

#End Region

#Region "Comportamiento"

  ''' <summary>
  ''' With an installation licence, the request is written to a file under the temp path and sent
  ''' with OpenFile. In every other case, including no licence, it is stored in the database and the
  ''' request table is rebuilt so the new row appears.
  ''' </summary>
  Protected Sub ButtonCrearSolicitud_Click(ByVal sender As Object, ByVal e As System.EventArgs)
    Dim LLrequest As New cLicRequest
    Dim mensaje As String = String.Empty
    Dim physicalTempPath As String = cUtilMisc.GetPhysycalTmpPath(cCom, Me.Request.PhysicalApplicationPath)

    If LicenciaXInstalacion Then
      Dim fichero As String = LLrequest.GenerarSolicitudYGuardarEnArchivo(cCom, cUtilLogin.Info2Session2StringLoginGeneral(Me), User.Identity.Name, physicalTempPath, mensaje)
      Dim lFI As New System.IO.FileInfo(fichero)
      cUtilMisc.OpenFile(Me, fichero, lFI.Name)
    Else
      Dim fichero As String = LLrequest.GenerarSolicitudYGuardarEnBaseDeDatos(cCom, cUtilLogin.Info2Session2StringLoginGeneral(Me), User.Identity.Name, physicalTempPath, mensaje)
      Call CargarSolicitudes()
    End If


  End Sub

  ''' <summary>
  ''' The Id comes from the clicked button's ID. If LoadXId fails, the click does nothing. mensaje
  ''' first holds the temp directory and then the file path returned by GetRequest, which OpenFile
  ''' sends under GetReqName.
  ''' </summary>
  Protected Sub ButtonDescargarSolicitud_Click(ByVal sender As Object, ByVal e As ImageClickEventArgs)
    Dim lid As String = DirectCast(sender, WebControls.ImageButton).ID.Replace("BtSolic", "")
    Dim mensaje As String

    Dim lLicInfo As New cLicRequest
    If Not lLicInfo.LoadXId(cCom, lid) Then Exit Sub
    mensaje = cUtilMisc.GetPhysycalTmpPath(cCom, Request.PhysicalApplicationPath)
    mensaje = lLicInfo.GetRequest(cCom, mensaje)
    cUtilMisc.OpenFile(Me, mensaje, lLicInfo.GetReqName)
  End Sub

  ''' <summary>
  ''' Same flow as the request download, using cLicInfo, GetResponse and GetLicName with the "BtLic"
  ''' prefix.
  ''' </summary>
  Protected Sub ButtonDescargarLicencia_Click(ByVal sender As Object, ByVal e As ImageClickEventArgs)
    Dim lid As String = DirectCast(sender, WebControls.ImageButton).ID.Replace("BtLic", "")
    Dim mensaje As String

    Dim lLicInfo As New cLicInfo
    If Not lLicInfo.LoadXId(cCom, lid) Then Exit Sub
    mensaje = cUtilMisc.GetPhysycalTmpPath(cCom, Request.PhysicalApplicationPath)
    mensaje = lLicInfo.GetResponse(cCom, mensaje)
    cUtilMisc.OpenFile(Me, mensaje, lLicInfo.GetLicName)
  End Sub

  ''' <summary>
  ''' Deletes by the Id taken from "BtDel" plus Id, then rebuilds the table so the row disappears on
  ''' this response.
  ''' </summary>
  Protected Sub ButtonBorrarSolicitud_Click(ByVal sender As Object, ByVal e As ImageClickEventArgs)
    Dim lid As String = DirectCast(sender, WebControls.ImageButton).ID.Replace("BtDel", "")
    Call cLicRequest.BorrarSolicitud(cCom, lid)
    CargarSolicitudes()
  End Sub

#Region "Carga Fichero de licencia"

  ''' <summary>
  ''' Copies the upload to tmplic.txt in the temp path, reads it back as text and parses it into a
  ''' cLicInfo. It then dispatches on the parsed type, so any type other than XInstalacion takes the
  ''' project branch. Each failure shows a translated alert and returns False. A successful branch
  ''' redirects and does not return normally.
  ''' </summary>
  Protected Function TratamientoDelFichero() As Boolean
    ' An empty file name means nothing was uploaded.
    If cUtilCadena.IsNull(FileUploadCargarSolicitud.FileName) Then
      cUtilMisc.LogErrorYAlert(Me, cCom.GetWord("¬Error al cargar el fichero de licencia"), cCom, "TratamientoDelFichero", Me.Page, "MyBody") : Return False

    End If

    Dim lenLic As Integer = FileUploadCargarSolicitud.PostedFile.ContentLength
    Dim temp(lenLic) As Byte

    Dim lficheroDeLicencia As String = String.Concat(cUtilMisc.GetPhysycalTmpPath(cCom, Request.PhysicalApplicationPath), "/", "tmplic.txt")
    Dim RutaDelFichero As New IO.FileInfo(lficheroDeLicencia)
    ' An existing tmplic.txt is deleted first because FileMode.CreateNew throws IOException if the
    ' file exists.
    If RutaDelFichero.Exists Then RutaDelFichero.Delete()
    Dim lfilestream As New System.IO.FileStream(lficheroDeLicencia, IO.FileMode.CreateNew, IO.FileAccess.Write)
    lfilestream.Write(FileUploadCargarSolicitud.FileBytes, 0, FileUploadCargarSolicitud.FileBytes.Length)
    lfilestream.Close()

    ' File.OpenText reads the file as UTF-8 text, so the licence must be text in that encoding.
    Dim reader As System.IO.StreamReader = IO.File.OpenText(RutaDelFichero.FullName)
    Dim licStr As String = reader.ReadToEnd
    reader.Close()

    Dim mensaje As String = String.Empty

    Dim lLinfo As cLicInfo = cLicInfo.Crear_LicInfoObject(licStr, mensaje)

    ' A file that does not parse is removed before the alert.
    If lLinfo Is Nothing Then RutaDelFichero.Delete() : cUtilMisc.LogErrorYAlert(Me, cCom.GetWord(mensaje), cCom, "TratamientoDelFichero", Me.Page, "MyBody") : Return False

    Dim lOk As Boolean = False


    Select Case lLinfo.TipoLicenciamiento

      Case eTipoDeLicenciamiento.XInstalacion
        lOk = pTratamientoDelFichero_LicenciaXInstalacion(lLinfo, licStr, RutaDelFichero, mensaje)
      Case Else
        lOk = pTratamientoDelFichero_LicenciaXProyecto(lLinfo, licStr, RutaDelFichero, mensaje)
    End Select

    If Not lOk Then cUtilMisc.LogErrorYAlert(Me, cCom.GetWord(mensaje), cCom, "TratamientoDelFichero", Me.Page, "MyBody") : Return False

    'Salimos de la página
    Return True


  End Function

  ''' <summary>
  ''' Rejects a project licence while an installation licence is active, then validates the text. If
  ''' a pending request exists, the licence is loaded into it. Otherwise an empty request is created
  ''' on Det and the file is loaded into Det. The temp file is deleted on every exit path.
  ''' </summary>
  Protected Function pTratamientoDelFichero_LicenciaXProyecto(ByVal Det As cLicInfo, ByVal LicStr As String, ByVal Fi As System.IO.FileInfo, ByRef Mensaje As String) As Boolean

    'El ficehro de la licencia cargado es el de una licencia por proyectos y el vigente en la MVC
    'es uno de licenciamiento por instalación
    If LicenciaXInstalacion Then
      Mensaje = String.Concat(cCom.GetWord("¬Tipo de licenciamiento erróneo"), ":", cCom.GetWord("¬Licencia por proyecto"))
      Return False
    End If

    If Not Det.ValidarLicencia(cCom, LicStr, Mensaje) Then Fi.Delete() : Return False

    ' The pending request was computed by CargarSolicitudes during this postback's Page_Load.
    If Not SolicitudDeLicenciaPendiente Is Nothing Then
      If Not SolicitudDeLicenciaPendiente.CargarFicheroDeLicencia(cCom, Fi.FullName, Mensaje) Then
        Fi.Delete()
        Return False
      End If
    Else
      If Not Det.GenerarSolicitudVacia(cCom, Mensaje) Then
        Fi.Delete()
        Return False
      End If
      If Not Det.CargarFicheroDeLicencia(cCom, Fi.FullName, Mensaje) Then
        Fi.Delete()
        Return False
      End If
    End If

    Fi.Delete()
    ' Re-runs cCom's validity check with the newly stored licence before the page is reloaded.
    cCom.ComprobarValidezDeLicencia(Mensaje)


    ' Response.Redirect with only a URL ends the response, so the next GET rebuilds the page from
    ' stored data and the Return below is not reached.
    Response.Redirect(Request.Url.ToString)
    Return True


  End Function

  ''' <summary>
  ''' Accepts an installation licence whatever the current licence type is, with no pending-request
  ''' handling. It validates, stores the file, deletes the temp copy, re-checks validity and
  ''' reloads.
  ''' </summary>
  Protected Function pTratamientoDelFichero_LicenciaXInstalacion(ByVal Det As cLicInfo, ByVal LicStr As String, ByVal Fi As System.IO.FileInfo, ByRef Mensaje As String) As Boolean
    If Not Det.ValidarLicencia(cCom, LicStr, Mensaje) Then Fi.Delete() : Return False
    If Not Det.CargarFicheroDeLicencia(cCom, Fi.FullName, Mensaje) Then Fi.Delete() : Return False
    Fi.Delete()
    cCom.ComprobarValidezDeLicencia(Mensaje)
    Response.Redirect(Request.Url.ToString)
    Return True
  End Function

  Protected Sub ButtonCargarSolicitudDeLicencia_Click(ByVal sender As Object, ByVal e As System.EventArgs)
    TratamientoDelFichero()
  End Sub
  ''' <summary>
  ''' This is the handler CargarControlesCargaSolicitudes attaches. The Boolean result is ignored
  ''' because TratamientoDelFichero reports its own errors.
  ''' </summary>
  Protected Sub ButtonCargarSolicitud_Click(ByVal sender As Object, ByVal e As System.EventArgs)
    TratamientoDelFichero()
  End Sub

#End Region


  ''' <summary>
  ''' Runs at the end of every request and hands cCom and the session to SalirDeLaPagina.
  ''' </summary>
  Protected Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Unload
    Call cUtilMisc.SalirDeLaPagina(cCom, Session)
  End Sub

  ''' <summary>
  ''' Acts only when the current licence is of installation type. After a successful Delete it
  ''' re-checks validity and reloads; a failed Delete changes nothing on screen.
  ''' </summary>
  Protected Sub ButtonEliminarLicenciaXProyecto_Click(ByVal sender As Object, ByVal e As System.EventArgs)
    If Not LicenciaXInstalacion Then Exit Sub
    If cCom.Licencia.Delete(cCom) Then
      Dim mensaje As String = String.Empty
      cCom.ComprobarValidezDeLicencia(mensaje)
      Response.Redirect(Request.Url.ToString)
    End If
  End Sub

  ''' <summary>
  ''' The guard checks only the type enumeration. DirectCast still requires cCom.Licencia to be a
  ''' cLicInfoXInstalacion and throws InvalidCastException otherwise. The stored licence file is
  ''' sent under its own file name.
  ''' </summary>
  Protected Sub ButtonDescargarLicenciaXProyecto_Click(ByVal sender As Object, ByVal e As System.EventArgs)
    If Not LicenciaXInstalacion Then Exit Sub
    Dim lLinfoXinstalacion As cLicInfoXInstalacion = DirectCast(cCom.Licencia, cLicInfoXInstalacion)
    Dim fileInfo As New System.IO.FileInfo(lLinfoXinstalacion.RutaFicheroLicencia)
    cUtilMisc.OpenFile(Me, fileInfo.FullName, fileInfo.Name)
    fileInfo = Nothing
  End Sub

#End Region

End Class
