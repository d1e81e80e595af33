' Shows one message page, whose text comes from a stored exception, the "msj" query value or the
' session's last message, in that order. Page_Load loads the shared state (Com, Us,
' SoloMensajesCodificados) and picks the text. ShowMsj then translates and logs it and writes it
' into MyDiv. Page_LoadComplete clears the session when Abandon is set, and Page_Unload hands Com
' and the session to cUtilMisc.SalirDeLaPagina. ShowMsj depends on Page_Load having set Com first,
' except on the exception path.
Option Strict Off
Imports System.Web
Imports System.Web.UI
Imports _Comunes.Fechas
Imports _Comunes
Imports _Apunte
Imports _UtilCr
Imports ASP

Public Class WFInfo
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    Protected WithEvents MiXUACOMPATIBLE As Global.System.Web.UI.HtmlControls.HtmlMeta
    Protected WithEvents MyFavicon As Global.System.Web.UI.HtmlControls.HtmlLink
    Protected WithEvents MyStylesheet As Global.System.Web.UI.HtmlControls.HtmlLink
    Protected WithEvents MyDiv As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents WFInfo_PieMsj As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents MyBody As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    Protected Com As cComunArea = Nothing
    ''' <summary>
    ''' Starts True and is replaced by the SEGURIDAD_SOLO_MENSAJES_CODIFICADOS flag when Com exists.
    ''' When True, free text is shown only if the language object has text for it.
    ''' </summary>
    Protected SoloMensajesCodificados As Boolean = True
    Protected MensajeRecibido As String = String.Empty
    Protected MensajeMostrado As String = String.Empty
    ''' <summary>
    ''' Set from the query string or by the msj0005 branch, and acted on later in Page_LoadComplete.
    ''' </summary>
    Protected Abandon As Boolean = False
    Protected Us As String = String.Empty
    Protected PreferenciasDeUsuario As cPreferenciasDeUsuario = Nothing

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
    ''' Each branch that shows a message jumps to fin, so only one message is written per request.
    ''' Only the final session-message path reaches the database close.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        If (Request.QueryString("exception") = "1") Then

            ' This runs before Com is read from the session, so ShowMsj sees Com as Nothing and
            ' strips "¬" instead of translating or logging.
            Dim UltimaExcepcion As Exception = CType(Session("UltimaExcepcion"), Exception)
            Session.Remove("UltimaExcepcion")

            If Not UltimaExcepcion Is Nothing Then
                MensajeRecibido = UltimaExcepcion.Message
                MensajeMostrado = "Se ha producido una excepción:" & System.Environment.NewLine & " Mensaje: " & UltimaExcepcion.Message
                Me.ShowMsj(MensajeRecibido, MensajeMostrado)
                GoTo fin
            End If

        End If

        ' True whenever an "abandon" parameter is present and not null according to
        ' cUtilCadena.IsNull, whatever its value.
        Abandon = Not cUtilCadena.IsNull(Request.QueryString("abandon"))
        Com = CType(Session("VariablesGlobales"), cComunArea)
        PreferenciasDeUsuario = CType(Session("PreferenciasDeUsuario"), cPreferenciasDeUsuario)

        If Com IsNot Nothing Then
            cUtilMisc.CargaHojaDeEstilos(Me)
            cUtilMisc.CargarJquery(Com, Me.Page)
            Com.Reabrir()
            SoloMensajesCodificados = Com.Habilitado("SEGURIDAD_SOLO_MENSAJES_CODIFICADOS")

            ' Us identifies the user in ShowMsj's log trace: the employee alias when there is one,
            ' otherwise the contract id.
            If (Com.MiEmpleadoObject IsNot Nothing) Then Us = Com.MiEmpleadoObject.NbAlias Else Us = Com.MiContratoId
            Header.Title = cUtilMisc.CalcularTituloDePagina(Com, "¬Mensaje de error")
        End If

        MensajeRecibido = Request.QueryString("msj")

        If cUtilCadena.IsNull(MensajeRecibido) Then MensajeRecibido = ""
        ' Underscores in the query value become spaces, so "La_sesión" is matched and shown as "La
        ' sesión".
        MensajeRecibido = MensajeRecibido.Replace("_", " ")

        If Not cUtilCadena.IsNull(MensajeRecibido) Then

            If Not Com Is Nothing AndAlso Com.MiIdioma.TieneTextoIdioma(MensajeRecibido) Then
                Me.ShowMsj(MensajeRecibido, MensajeRecibido)
                GoTo fin
            Else
                ' Normalizes the value for code matching, so " ¬MSJ0002 " becomes "msj0002" and
                ' selects the no-results text.
                Dim msjRec As String = MensajeRecibido.ToLower.Trim.Replace("¬", "").Replace("�", "")
                If msjRec = "msj0001" Then
                    Me.ShowMsj(MensajeRecibido, "¬Crossframe deshabilitado")
                    GoTo fin
                ElseIf msjRec = "msj0002" Then
                    Me.ShowMsj(MensajeRecibido, "¬La búsqueda no ha producido ningún resultado")
                    GoTo fin
                ElseIf msjRec = "msj0003" Then
                    Me.ShowMsj(MensajeRecibido, "¬El recurso al que intenta acceder no se encuentra o está deshabilitado")
                    GoTo fin
                ElseIf msjRec = "msj0004" Then
                    Me.ShowMsj(MensajeRecibido, "¬Tiene actividades sin leer")
                    GoTo fin
                ElseIf msjRec = "msj0005" Then
                    Me.ShowMsj(MensajeRecibido, "¬La sesión ha finalizado")
                    Abandon = True
                    GoTo fin
                ElseIf MensajeRecibido.ToLower.Contains("msj0004") Then
                    Me.ShowMsj(MensajeRecibido, "¬Tiene actividades sin leer")
                    GoTo fin
                ElseIf Com Is Nothing Then
                    Me.ShowMsj(MensajeRecibido, "¬Se ha producido un error no determinado")
                    GoTo fin
                ElseIf SoloMensajesCodificados = False Then
                    Me.ShowMsj(MensajeRecibido, MensajeRecibido)
                    GoTo fin
                End If
            End If
        End If

        ' The session message is removed after it is read, so it is shown only once.
        MensajeRecibido = Session("UltimoMensaje")
        Session.Remove("UltimoMensaje")

        MensajeMostrado = "¬Se ha producido un error no determinado"

        ' With no Com, the session text is shown as is. With Com and coded-only mode, it replaces
        ' the default only if it has language text.
        If Not MensajeRecibido Is Nothing Then

            If Com Is Nothing Then
                MensajeMostrado = MensajeRecibido
            Else
                If SoloMensajesCodificados = True Then
                    If Com.MiIdioma.TieneTextoIdioma(MensajeRecibido) Then MensajeMostrado = MensajeRecibido
                Else
                    MensajeMostrado = MensajeRecibido
                End If
            End If

        End If

        Me.ShowMsj(MensajeRecibido, MensajeMostrado)

        If Not Com Is Nothing Then Com.BaseDatos.Cerrar()

fin:

    End Sub
    ''' <summary>
    ''' With Com, the shown text goes through Com.GetWord and the received text is logged as an
    ''' ERROR trace with the page name and Us. Without Com, only the "¬" marks are removed.
    ''' </summary>
    Private Sub ShowMsj(ByVal MsjReciv As String, ByVal MsjShow As String)

        If cUtilCadena.IsNull(MsjShow) Then MsjShow = String.Empty
        If cUtilCadena.IsNull(MsjReciv) Then MsjReciv = String.Empty

        If Not Com Is Nothing Then
            MsjShow = Com.GetWord(MsjShow, Nothing)
            Com.Log(cUtilLogin.GeneraTrazaLogin___(Me, "WFInfo", Us, Com.GetWord(MsjReciv, Nothing), cUtilLogin.eFormatoTraza.Normal), "ERROR", "", "")
        Else
            MsjShow = MsjShow.Replace("¬", String.Empty)
        End If

        ' InnerText encodes the message as plain text, and line breaks become <br/> afterwards, so
        ' "a<b" + CrLf + "c" renders as "a&lt;b<br/>c".
        MyDiv.InnerText = MsjShow
        MyDiv.InnerHtml = MyDiv.InnerHtml.Replace(vbCrLf, "<br/>")
        MyDiv.InnerHtml += "<br/><br/>"

    End Sub
    Protected Sub Page_LoadComplete(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LoadComplete
        ' Clearing here runs after Page_Load has read every session value it needs, including the
        ' msj0005 case.
        If Me.Abandon Then Session.Clear()
    End Sub
    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Unload
        ' Called even when Com is Nothing, for example on the exception path or when the session
        ' had no VariablesGlobales.
        cUtilMisc.SalirDeLaPagina(Com, Session)
    End Sub

End Class
