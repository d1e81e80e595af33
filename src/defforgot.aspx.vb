' Runs a forgotten-password page that reuses the login state kept in session under
' "Default_Login". Page_Load restores that state, shows any message left by a redirect, and lays
' out the page only when the required configuration keys are enabled. Otherwise Page_LoadComplete
' redirects away with a message. On submit, the typed value goes to a configurable stored
' procedure, and success returns to default.aspx carrying the procedure's message in session.
' Page_Unload writes the state back.
Imports System.Web.UI
Imports _Comunes
Imports _Comunes.cUtilCadena
Imports Apunte = _Apunte

Partial Class defforgot
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Page_Load replaces this with the session copy, which may be Nothing; pCom, BD and pLog all
    ''' read through it.
    ''' </summary>
    Dim PAux As New cDefaultAux_
    Dim MiURLBase As String = String.Empty
    ''' <summary>
    ''' Set to False when the session state or the access check fails; LoadComplete then redirects
    ''' and the click handler does nothing.
    ''' </summary>
    Private pEsVisible As Boolean = True
    Public PieDePaginaLogin As String = String.Empty
    Public MensajeLogin As String = String.Empty
    Public SubTituloLogin As String = String.Empty
    Public TituloLogin As String = String.Empty
    Private RkeyApp As String = String.Empty
    Private ProcedimientoParaCrearCorreo As String = "PLAN_PC_REESTABLECERPASSWORD"
    ''' <summary>
    ''' "mail" means the input is validated as an email; any other configured value asks for a user
    ''' identifier instead.
    ''' </summary>
    Private format As String = "mail"

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        MiURLBase = cUtilLogin.UrlBase(Request, "defforgot.aspx")

        ' A message left by a previous page is shown once, as an alert and in the error div, then
        ' removed from session so it is not repeated.
        Dim mensajeerror As String = Session("UltimoMensaje")
        RkeyApp = IIf(Request.QueryString("app") Is Nothing, Nothing, Request.QueryString("app"))
        If Not IsNull(mensajeerror) Then
            MyBody.Attributes("onload") = " alert('" & cUtilMisc.Cadena2Alert(mensajeerror) & "');"
            PWDefault_DivMensajeError.InnerText = mensajeerror
            Session.Remove("UltimoMensaje")
            mensajeerror = String.Empty
        Else
            MyBody.Attributes.Remove("onload")
        End If

        PAux = Session("Default_Login")
        If PAux Is Nothing Then
            pEsVisible = False
        ElseIf PAux.pb_Com Is Nothing Then
            pEsVisible = False
        Else
            ' The login object is created on first use, then pointed at the current shared area
            ' before that area is reopened.
            If PAux.Log Is Nothing Then PAux.Log = New Apunte.cLogin(pCom, Request)
            pLog.cCom = pCom
            pCom.Reabrir()
            cUtilMisc.CargarJquery(pCom, Me.Page)
            If Not ComprobarPermisoDeAcceso() Then
                pEsVisible = False
            Else
                PresentacionPagina()
            End If
        End If
    End Sub
    Protected Sub Page_LoadComplete(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LoadComplete
        If pEsVisible = False Then
            Try
                ' If PAux or its pb_Com is Nothing, pCom throws here, so the catch sends a fixed
                ' text that needs no lookup.
                Dim Mensaje As String = pCom.GetWord("¬El recurso al que intenta acceder no se encuentra o está deshabilitado", Nothing)
                cUtilMisc.MensajeRedirect(Mensaje, Response, Session, "", True, 0, False)
            Catch ex As Exception
                Dim Mensaje As String = "Error:Acceso no permitido"
                cUtilMisc.MensajeRedirect(Mensaje, Response, Session, "", True, 0, False)
            End Try
        End If

    End Sub

    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Unload
        ' Saved even when Nothing, so the next page sees the same state; the ?. avoids a null
        ' reference when PAux is Nothing.
        Session.Add("Default_Login", PAux)
        cUtilMisc.SalirDeLaPagina(PAux?.pb_Com, Session)
    End Sub
    Public Sub Setconfiguracion()
        Dim config() As String
        Dim configvalor As String

        ' The value has the form "procedure|format", so "PROC_X| User " gives procedure PROC_X and
        ' format "user"; with no "|" the format stays "mail", and an empty first part falls back
        ' to the default procedure.
        configvalor = pCom.Get_ConfigValue2("ASPX_RESTABLECERPASSWORD")

        config = configvalor.Split("|")

        ProcedimientoParaCrearCorreo = config(0)
        format = "mail"
        If IsNull(ProcedimientoParaCrearCorreo) Then ProcedimientoParaCrearCorreo = "PLAN_PC_REESTABLECERPASSWORD"
        If config.Length > 1 Then
            format = config(1).ToLower.Trim
        End If


    End Sub

    Protected Sub ButtonAceptarLogin_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonAceptarLogin.Click
        ' On postback Page_Load runs before this handler, so format and the procedure name are
        ' already read from configuration.
        If Not pEsVisible Then Exit Sub

        If IsNull(TextBoxEmail.Text) Then
            MensajeError("¬Falta el dato solicitado ")
        ElseIf (format = "mail" Or IsNull(format)) AndAlso Not StrIsMail(TextBoxEmail.Text) Then
            MensajeError("¬El eMail no tiene un formato válido")
        Else
            Dim DParms As New Generic.Dictionary(Of String, Object)
            DParms.Add("EMAIL", TextBoxEmail.Text)

            Try
                Dim DS As cSelect_
                DS = BD.EjecutarPA(ProcedimientoParaCrearCorreo, DParms, CDebugItem.eTipoCodigo.ProcedimientoAlmacenado, String.Empty, -1)

                Dim resultado As Boolean = True
                Dim Mensaje As String = String.Empty
                ' The first column is True for failure; with no rows, resultado stays True and
                ' Mensaje empty, so the generic error below is shown.
                If Not DS.EOF Then
                    resultado = DS.CampoBoolSiExiste(0, False)
                    Mensaje = DS.CampoSiExiste(1, String.Empty)
                End If
                If resultado Then
                    MensajeError(IIf(IsNull(Mensaje), "¬Se ha producido un error al reestablecer la password", Mensaje))
                Else

                    VolverConMensaje(Mensaje)
                End If
            Catch ex As Exception
                MensajeError(ex.Message)
            End Try


        End If

    End Sub
    Protected Sub VolverConMensaje(ByVal Mensaje As String)
        Session("UltimoMensaje") = pCom.GetWord(Mensaje, Nothing)
        ' Passing False does not end the response, so the rest of the page lifecycle, including
        ' Page_Unload saving the session state, still runs.
        Response.Redirect("./default.aspx" & IIf(IsNull(RkeyApp), String.Empty, "?app=" & RkeyApp), False)
    End Sub

    Protected Sub MensajeError(ByVal Mensaje As String)
        If IsNull(Mensaje) Then
            ' An empty message hides the box but the text is still assigned, which clears any
            ' earlier error.
            PWDefault_system_message.Style("display") = "none"
        Else
            PWDefault_system_message.Style("display") = "block"
        End If
        PWDefault_DivMensajeError.InnerText = pCom.GetWord(Mensaje, Nothing)
    End Sub


    Sub PresentacionPagina()
        If pCom Is Nothing Then Return

        Setconfiguracion()
        cUtilMisc.CargaHojaDeEstilos(Me, pCom)

        Dim logoRuta As String
        txtTitulo.InnerText = pCom.GetWord("¬¿Olvidó su contraseña?", Nothing)
        ButtonAceptarLogin.Text = pCom.GetWord("¬Aceptar", Nothing)

        TextBoxEmail.MaxLength = 500

        If format = "mail" Or IsNull(format) Then
            legReestablecerpassword.InnerText = pCom.GetWord("¬Introduzca su email y pulse el botón " & Chr(34) & "Aceptar" & Chr(34), Nothing)
        Else
            legReestablecerpassword.InnerText = pCom.GetWord("¬Introduzca su identificador de usuario y pulse el botón " & Chr(34) & "Aceptar" & Chr(34), Nothing)
        End If

        cUtilMisc.Habilitar_HTTPHEADERS_ViewPort(Me, pCom)

        If pCom.Habilitado("LOGIN_TXTTITULO") Then TituloLogin = pCom.GetWord(pCom.Get_ConfigValue2("LOGIN_TXTTITULO"), Nothing)
        If pCom.Habilitado("LOGIN_TXTSUBTITULO") Then SubTituloLogin = pCom.GetWord(pCom.Get_ConfigValue2("LOGIN_TXTSUBTITULO"), Nothing)
        If pCom.Habilitado("LOGIN_TXTTEXTOBIENVENIDA") Then MensajeLogin = pCom.GetWord(pCom.Get_ConfigValue2("LOGIN_TXTTEXTOBIENVENIDA"), Nothing)
        If pCom.Habilitado("LOGIN_TXTPIEDEPAGINA") Then PieDePaginaLogin = pCom.GetWord(pCom.Get_ConfigValue2("LOGIN_TXTPIEDEPAGINA"), Nothing)


        ' Empty header texts become "&nbsp" so their elements still render with content.
        TituloLogin = IIf(IsNull(TituloLogin), "&nbsp", TituloLogin)
        SubTituloLogin = IIf(IsNull(SubTituloLogin), "&nbsp", SubTituloLogin)
        PieDePaginaLogin = IIf(IsNull(PieDePaginaLogin), "&nbsp", PieDePaginaLogin)

        If pCom.Habilitado("CONFIG_LOGO_PAGLOGIN") Then
            logoRuta = pCom.Get_ConfigValue2("CONFIG_LOGO_PAGLOGIN")
            ' The configured value is turned into a URL; if that yields nothing, the logo is
            ' hidden but keeps its space in the layout.
            logoRuta = Apunte.cAppIco.UrlIcoXUrlConfig(logoRuta, pCom)

            If IsNull(logoRuta) Then
                PWDefault_Logo.Style("visibility") = "hidden"
            Else
                PWDefault_Logo.Src = logoRuta
                PWDefault_Logo.Attributes.Remove("class")
            End If
        End If

        Header.Title = cUtilMisc.CalcularTituloDePagina(pCom, "¬Contraseña olvidada")

        cUtilMisc.Comprobar_NOIFRAME(pCom, Me)

    End Sub

    Public ReadOnly Property pCom() As Apunte.cComunArea
        Get
            Return PAux.pb_Com
        End Get
    End Property

    Public ReadOnly Property BD() As cbasedatos
        Get
            If PAux.pb_Com IsNot Nothing Then
                Return PAux.pb_Com.BaseDatos
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public ReadOnly Property pLog() As Apunte.cLogin
        Get
            Return PAux.Log
        End Get
    End Property


    Private Function ComprobarPermisoDeAcceso() As Boolean
        ' Requires ASPX_RESTABLECERPASSWORD plus at least one of the two default-page keys; And
        ' and Or evaluate every Habilitado call.
        Return pCom.Habilitado("ASPX_RESTABLECERPASSWORD") And (pCom.Habilitado("ASPX_DEFAULT") Or pCom.Habilitado("ASPX_DEFAULT_PLAN_ALIAS"))
    End Function

End Class
