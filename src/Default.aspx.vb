Imports _Comunes
Imports _Apunte
Imports System.Configuration
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls
Imports System.Web.HttpRequest
Imports ASP

Partial Public Class _Default
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Carries the per-visitor login state between requests: the common area (pb_Com), the cLogin
    ''' helper (Log), an optional token (pToken) and the chosen database key (App). Page_Load swaps
    ''' this fresh instance for the copy kept in Session("Default_Login"), and Page_Unload writes it
    ''' back, so a postback resumes from whatever the previous request left there.
    ''' </summary>
    Dim PAux As New cDefaultAux_

    Protected Overloads ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return CType(Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property

    Protected Overloads ReadOnly Property ApplicationInstance() As global_asax
        Get
            Return CType(Context.ApplicationInstance, ASP.global_asax)
        End Get
    End Property

    ''' <summary>
    ''' Returns Nothing instead of throwing while no common area has been loaded; every cUsuario
    ''' built by the validators takes its database from here.
    ''' </summary>
    Protected Overloads ReadOnly Property BD() As _Comunes.cbasedatos
        Get
            Return If(PAux.pb_Com Is Nothing, Nothing, PAux.pb_Com.BaseDatos)
        End Get
    End Property

    ''' <summary>
    ''' Shortcut used by almost every method. It is Nothing until CargaInicial or the session copy
    ''' of PAux supplies a common area, so code that runs before that point must not dereference it.
    ''' </summary>
    Protected Overloads ReadOnly Property CCom() As _Apunte.cComunArea
        Get
            Return PAux.pb_Com
        End Get
    End Property

    'Fin variables que funcionan siempre
    'Inicio variables que no funcionan siempre

    Protected Overloads ReadOnly Property ConToken() As Boolean
        Get
            ' True only when Page_Load, on a first request carrying a "tk" query parameter, copied
            ' a token from Session("Default_TokenInfo"); IniciarAplicacion then takes the token
            ' branch instead of redirecting to a start page.
            Return (Not PAux.pToken Is Nothing)
        End Get
    End Property

    Protected Overloads ReadOnly Property RedireccionarInicio() As Boolean
        Get
            ' True when the cLogin helper holds a non-empty RedirectTo, which Page_Load fills from
            ' the one-shot Session("ParametroDeUnUso"); IniciarAplicacion then sends the user
            ' there instead of to the configured start page.
            Return If(PAux.Log Is Nothing, False, cUtilCadena.IsNotNull(PAux.Log.RedirectTo))
        End Get
    End Property
    'Fin variables que no funcionan siempre

    Dim LugarAccesoVariable As Boolean = False
    ''' <summary>
    ''' Set from the mere presence of the "desarrollo" query parameter; ValidarUsuarioPassword only
    ''' honours it when CONFIG_DESARROLLO is also enabled.
    ''' </summary>
    Dim Desarrollador As Boolean = False
    ''' <summary>
    ''' Value of the "app" query parameter. It is passed to CargaInicial as the configuration key
    ''' and appended to the password links so the same application is kept on those pages.
    ''' </summary>
    Dim RkeyApp As String = String.Empty
    Dim pValidarXLDAP As Boolean = False
    ''' <summary>
    ''' Starts True; only the configured mode (CCom.MostarPantallaDeLogin) turns it off, in which
    ''' case the form is hidden and several failure paths redirect to the error page instead of
    ''' showing an inline alert.
    ''' </summary>
    Dim MostarPantallaDeLogin As Boolean = True
    Dim MensajeExcepcion As String = String.Empty




    ''' <summary>
    ''' Validation mode that drives both the Select Case in Page_Load (automatic modes on a first
    ''' request) and the one in ValidarUsuarioPassword (credential modes on submit). It comes from
    ''' the app setting config_tipo_acceso, from CCom.EstablecerTipoVal, or from
    ''' Session("Modo_contingencia").
    ''' </summary>
    Dim TipoVal As String = "ASPX_DEFAULT"
    ''' <summary>
    ''' Set when the "info" query parameter is present; many failure paths then append the raw
    ''' identity, alias or external error to the message the user sees.
    ''' </summary>
    Dim Info As Boolean = False
    ''' <summary>
    ''' Page-wide message buffer. Methods without a parameter of the same name (ValidacionXLDAP__,
    ''' ValidacionXLDAPMultiple__, the pCompletarValidacion helpers) append to this field, and
    ''' ValidarUsuarioPassword passes it ByRef to other validators before copying it into
    ''' PWDefault_DivMensajeError.
    ''' </summary>
    Dim Mensaje As String = String.Empty

    Dim MiURLBase As String = String.Empty

    ''' <summary>
    ''' Created by HabilitarCaptcha during Page_Load only when ASPX_CAPTCHA is enabled and the
    ''' database selector is off; the button handler skips the captcha check while it is Nothing.
    ''' </summary>
    Private oCaptcha As ASP8.cCaptcha = Nothing
    ''' <summary>
    ''' Dynamic input built together with oCaptcha; its ID also names the posted hash field read in
    ''' the button handler.
    ''' </summary>
    Private txtCaptcha As HtmlInputText = Nothing


    ''' <summary>
    ''' None of these texts reach the user or the log directly: each is passed through CCom.GetWord
    ''' first.
    ''' </summary>
    Const NOACCESOPLAN As String = "¬El usuario no tiene acceso a la aplicación"
    Const NOUSUARIO As String = "¬No se ha podido identificar al usuario entrante"
    Const ERRORSOLONUMERO As String = "¬El usuario debe ser un dato numérico"
    Const NOUSERORPASSWORD As String = "¬Indique usuario y contraseña"
    Const LOGINOK As String = "¬Login Ok"
    Const PROHIBIDO As String = "¬El recurso al que intenta acceder no se encuentra o está deshabilitado"
    Const PLANWEB As String = "¬Plan Web"


    ''' <summary>
    ''' Public text blocks filled from the LOGIN_TXT settings in PresentacionPagina; they stay empty
    ''' when the matching setting is off, except title and subtitle, which fall back to "&amp;nbsp".
    ''' </summary>
    Public PieDePaginaLogin As String = String.Empty
    Public MensajeLogin As String = String.Empty
    Public SubTituloLogin As String = String.Empty
    Public TituloLogin As String = String.Empty
    Public LeyendaLogin As String = String.Empty

    ''' <summary>
    ''' Keyed by each radio button's ID and rebuilt on every call to CargarSelectorDeBaseDeDatos;
    ''' the Get and Set helpers scan it to read or force the checked database.
    ''' </summary>
    Dim Radiobuttons_BDSeleccion As New Collection

    ''' <summary>
    ''' Set by CargaInicial when an existing logged-in session can be reused; Page_Load then skips
    ''' Session.Clear so that reused state is not wiped.
    ''' </summary>
    Private ReciclarSesionAbierta As Boolean = False


    ''' <summary>
    ''' Decoded password and user from the submit handler; ValidacionXUFLDAP2 reads TextBoxPass from
    ''' here rather than from its arguments, so it only sees a password after
    ''' ButtonAceptarLogin_Click has run.
    ''' </summary>
    Dim TextBoxPass As String = String.Empty
    Dim TextBoxUser As String = String.Empty

    ''' <summary>
    ''' Runs on every request: restores or rebuilds the login state, reads the query flags, fixes
    ''' the validation mode, on a first GET runs the automatic validation for that mode (or the
    ''' remember-me cookie), and finally prepares the visible form. Typed credentials are handled
    ''' later in ButtonAceptarLogin_Click, which depends on the fields set here.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Dim qs As String
        Dim OK As Boolean
        Dim MensajeUser1 As String

        If Not IsPostBack Then
            qs = Request.QueryString("sessionid")
            If cUtilCadena.IsNotNull(qs) Then

            End If
        End If
        'ponemos jquery
        Call cUtilMisc.CargarJquery(PAux.pb_Com, Me.Page) 'ponemos el jquery


        ' Nothing when the query parameter is absent; CargaInicial then loads the default
        ' configuration.
        RkeyApp = CType(IIf(Request.QueryString("app") Is Nothing, Nothing, Request.QueryString("app")), String)


        ' Gives the current PAux an area taken from the session before PAux itself is replaced by
        ' its session copy further down.
        PAux.pb_Com = CType(Session("VariablesGlobales"), _Apunte.cComunArea)

        MiURLBase = cUtilLogin.UrlBase(Me.Request, "Default.aspx")
        Dim UltimoMensaje As String
        UltimoMensaje = CType(Me.Session("UltimoMensaje"), String)
        ' A message left in Session("UltimoMensaje") by an earlier request is shown once, both as
        ' a browser alert on load and in the error div, then removed so it does not repeat; with
        ' none the onload handler is reset.
        If Not _Comunes.cUtilCadena.IsNull(UltimoMensaje) Then
            Me.MyBody.Attributes("onload") = " alert('" + cUtilMisc.Cadena2Alert(UltimoMensaje) + "');"

            PWDefault_DivMensajeError.InnerText = UltimoMensaje
            Me.Session.Remove("UltimoMensaje")
        Else
            Me.MyBody.Attributes("onload") = String.Empty
        End If

        MensajeUser1 = String.Empty

        ' Any value of the query parameter turns Info on; only its absence leaves it False.
        Info = CBool(IIf(Request.QueryString("info") Is Nothing, False, True))


        RkeyApp = CType(IIf(Request.QueryString("app") Is Nothing, Nothing, Request.QueryString("app")), String)
        ' On postback this restores the state saved by Page_Unload; on a first request it is
        ' discarded and rebuilt by CargaInicial.
        PAux = CType(Session("Default_Login"), cDefaultAux_)
        ' The first request always reloads configuration, even if a session copy exists, so a
        ' changed "app" key or configuration takes effect.
        If PAux Is Nothing Or (Not IsPostBack) Then
            CargaInicial(RkeyApp)

            If Not IsPostBack Then
                ' A token request takes the token prepared in the session; otherwise a one-shot
                ' redirect target is moved into the cLogin helper and deleted so a later visit
                ' does not reuse it.
                If Request.QueryString("tk") IsNot Nothing Then
                    PAux.pToken = CType(Session("Default_TokenInfo"), _Apunte.cTokenW)
                Else
                    PAux.Log.RedirectTo = CType(Session("ParametroDeUnUso"), String)
                    Session.Remove("ParametroDeUnUso")
                End If

                ' Wipes any previous login in the session on a first request. PAux and CCom live
                ' in page fields, so they survive and Page_Unload writes them back; a recycled
                ' session is kept intact instead.
                If Not ReciclarSesionAbierta Then
                    Session.Clear()
                End If

            End If
        Else
            ' Postback: the stored area's connection is reopened before anything queries it.
            CCom.BaseDatos.ReAbrir()
        End If

        'Inicio: chequeo que LC sea correcto
        Dim ck As New _Apunte.cCheckLc
        ck.Check(CCom, Me)

        'Fin: chequeo que LC sea correcto


        LugarAccesoVariable = CBool(IIf(Request.QueryString("lugaraccesovariable") Is Nothing, False, True))
        ' Selector mode needs both the query parameter and the ASPX_LUGARACCESOVARIABLE flag;
        ' "?lugaraccesovariable=1" with the flag off still gives False.
        LugarAccesoVariable = LugarAccesoVariable And CCom.Habilitado("ASPX_LUGARACCESOVARIABLE")

        Dim LaPlataformaEstaDeshabilitada As Boolean = CCom.Habilitado("ASPX_DISABLED")


        ' As with Info, any value of "desarrollo" sets the flag.
        Desarrollador = CBool(IIf(Request.QueryString("desarrollo") Is Nothing, False, True))

        ' Must run after LugarAccesoVariable is known, since it decides pnlRecordar's visibility,
        ' which the cookie branch of the Select below checks.
        PresentacionPagina()

        Dim TipoValConfig As String
        TipoValConfig = ConfigurationManager.AppSettings.Item("config_tipo_acceso")

        ' With no config_tipo_acceso app setting, the mode and the form's visibility come from the
        ' loaded configuration; with the setting, its value is taken verbatim and the form stays
        ' visible.
        If TipoValConfig Is Nothing Then
            TipoVal = CCom.EstablecerTipoVal()
            MostarPantallaDeLogin = CCom.MostarPantallaDeLogin(LugarAccesoVariable)

        Else
            TipoVal = TipoValConfig
        End If

        ' Selector mode replaces automatic validation. On a first request the PWL3 cookie, stored
        ' as "user&key", prefills the user box and preselects the database; on postback the key
        ' saved in PAux.App by Page_Unload is used. TipoVal is then forced to ASPX_DEFAULT.
        If LugarAccesoVariable Then
            Dim BDSesion As String = String.Empty

            If Not IsPostBack Then
                Dim txtAux As String = cUtilCookies.Leer("PWL3")
                If Not String.IsNullOrEmpty(txtAux) Then
                    txtAux = cUtilCrypto.Decrypt(txtAux, "CHANGE_ME_APP_PASSPHRASE", "CHANGE_ME_APP_SALT", 2, "CHANGE_ME_APPIV1", _UtilCr.cUtilCr.KeysizeValue.n2048, "")
                    ' Split at the first "&": "1234&SRV.DB" gives user "1234" and key "SRV.DB". A
                    ' value without "&" leaves the box empty and no database preselected.
                    Dim separador As Integer = txtAux.IndexOf("&"c)
                    If separador >= 0 Then
                        VTextBoxUser.Text = Left(txtAux, separador)
                        BDSesion = txtAux.Substring(separador + 1)
                    End If
                End If
            Else
                BDSesion = PAux.App
            End If

            CargarSelectorDeBaseDeDatos(BDSesion)
            TipoVal = "ASPX_DEFAULT"

        Else
            ' Automatic validation only happens on the first GET; a postback goes to the Else
            ' branch and waits for the button handler.
            If Not IsPostBack Then
                Select Case TipoVal
                    Case "ASPX_DISABLED"

                        ' Disabled platform: MensajeRedirect leaves with the translated "resource
                        ' not available" text.
                        MensajeRedirect(CCom.GetWord(PROHIBIDO, Nothing), Response, Session, "", True, 0, False)

                    Case "ASPX_DEFPLANTOKEN"
                        'tratamos el origen

                        Dim URL_ As String
                        ' This mode never shows a login: the visitor is sent to the URL configured
                        ' for it, or rejected when that value is empty, and the attempt is logged
                        ' either way. Response.Redirect with True ends the response.
                        URL_ = CCom.Get_ConfigValue2("ASPX_DEFPLANTOKEN")

                        If cUtilCadena.IsNull(URL_) Then
                            CCom.Log("ASPX_DEFPLANTOKEN: Intento de Acceso", "LOGIN", "", "")
                            MensajeRedirect(CCom.GetWord(PROHIBIDO, Nothing), Response, Session, "", True, 0, False)
                        Else
                            CCom.Log("ASPX_DEFPLANTOKEN: Intento de Acceso. Redirección a " + URL_, "LOGIN", "", "")
                            Response.Redirect(URL_, True)
                        End If

                    Case "ASPX_DEFMEDIATALDAP"

                        MensajeRedirect(CCom.GetWord(PROHIBIDO, Nothing), Response, Session, "", True, 0, False)

                    Case "ASPX_DEFUFLDAP"
                        ' Ticket posted as the form fields "user" and "ticket". A failure only
                        ' shows its message when Info is on, leaving the form available for a
                        ' manual attempt.
                        OK = ValidacionXUFLDAP(MensajeUser1)

                        If Not OK Then
                            MensajeUser1 = "ValidacionXUFLDAP:" + MensajeUser1
                            If Info Then PWDefault_DivMensajeError.InnerText = MensajeUser1

                        End If
                    Case "ASPX_DEFWINDOWS"
                        ' The Windows name is written in the error div before validation; any
                        ' failure goes to the error page through LogonFailed.
                        PWDefault_DivMensajeError.InnerText = User.Identity.Name
                        OK = ValidacionXWindows("ASPX_DEFWINDOWS")

                        If Not OK Then
                            MensajeUser1 = "ValidacionXWindows:" + MensajeUser1

                            LogonFailed(MensajeUser1, True)

                        End If
                    Case "ASPX_DEFCERT"

                        ' Client certificate modes: each authenticator yields a DNI that is then
                        ' checked in the plan; failures redirect.
                        OK = ValidacionXCert()

                        If Not OK Then
                            MensajeUser1 = "ValidacionXCer:" + MensajeUser1

                            LogonFailed(MensajeUser1, True)

                        End If

                    Case "ASPX_DEFCERTSENAIN"

                        OK = ValidacionXCertValroria()

                        If Not OK Then
                            MensajeUser1 = "ValidacionXCer:" + MensajeUser1

                            LogonFailed(MensajeUser1, True)

                        End If
                    Case "ASPX_DEFALIAS"

                        'En el tipo ASPX_DEFALIAS nunca se pasa por el login original

                        OK = ValidacionXAliasDORNETEC(MensajeUser1, True)
                        ' With the form visible the failure is alerted inline (NewPag False) so
                        ' the user can still log in by hand; with the form hidden the visitor is
                        ' redirected.
                        If Not OK Then
                            LogonFailed(MensajeUser1, Not MostarPantallaDeLogin)
                        End If
                    Case "ASPX_DEFALIASNVMODE"
                        ' Header alias first without redirecting on error, then the fixed default
                        ' user from ASPX_DEFNVMODE; only if both fail is the failure reported
                        ' inline.
                        OK = ValidacionXAliasDORNETEC(MensajeUser1, False)
                        If Not OK Then
                            OK = ValidarUsuarioPorDefecto(MensajeUser1)
                        End If
                        If Not OK Then
                            LogonFailed(MensajeUser1, False)
                        End If
                    Case "ASPX_DEFNVMODE"
                        OK = ValidarUsuarioPorDefecto(MensajeUser1)
                        If Not OK Then
                            LogonFailed(MensajeUser1, False)
                        End If

                    Case "ASPX_DEFANAVWIN"
                        ' Windows identity checked by an external authenticator, with optional
                        ' user creation or update in pValidarASPX_DEFANAVWIN_CompletarLogin.
                        OK = ValidarASPX_DEFANAVWIN_(MensajeUser1)
                        If Not OK Then
                            LogonFailed(MensajeUser1, True)
                        End If

                    Case "ASPX_DEFISBAN_GARNOVO"
                        ' Same inline-or-redirect choice as the header alias mode, depending on
                        ' whether the form is shown.
                        OK = ValidarASPX_DEFISBAN_GARNOVO(MensajeUser1)
                        If Not OK Then
                            LogonFailed(MensajeUser1, Not MostarPantallaDeLogin)
                        End If
                    Case "ASPX_DEFBC"
                        OK = ValidarASPX_DEFBC(MensajeUser1)
                        If Not OK Then
                            LogonFailed(MensajeUser1, Not MostarPantallaDeLogin)
                        End If
                    Case Else
                        ' Any other mode (the credential modes) waits for the form, except that,
                        ' with the remember-me panel visible, a stored PWL cookie logs in straight
                        ' away.
                        If Me.pnlRecordar.Visible Then

                            Dim PClave As String = String.Empty
                            Try
                                Dim Datos As String = String.Empty
                                Dim auxposicion As Integer
                                Dim PUser As String

                                ' The PWL cookie holds "user&password" encrypted by
                                ' _escribirCookieLogin. Everything after the first "&" is the
                                ' password, so "1234&a&b" gives user "1234" and password "a&b". A
                                ' value without "&" makes Left throw, and the empty Catch simply
                                ' leaves the form shown.
                                Datos = cUtilCookies.Leer("PWL")

                                If Not String.IsNullOrEmpty(Datos) Then
                                    Datos = cUtilCrypto.Decrypt(Datos, "CHANGE_ME_LOGIN_PASSPHRASE", "CHANGE_ME_LOGIN_SALT", 2, "CHANGE_ME_LOGIV1", _UtilCr.cUtilCr.KeysizeValue.n2048, "")
                                    auxposicion = Datos.IndexOf("&"c)
                                    PUser = Microsoft.VisualBasic.Left(Datos, auxposicion)
                                    PClave = Datos.Substring(auxposicion + 1)
                                    CCom.Log(cUtilLogin.GeneraTrazaLogin___(Me, "RecordarCredenciales", PUser, "El usuario ha elegido recordar contraseñas", cUtilLogin.eFormatoTraza.Ninguno), "TRAZA", "", "")
                                    ' desdeCookie True keeps errors off the screen and lets
                                    ' ValidarUsuarioPassword expire a rejected cookie.
                                    ValidarUsuarioPassword(PUser, PClave, True)

                                End If
                            Catch ex As Exception

                            End Try
                        End If

                End Select
            Else
                ' Postback: restores PAux, re-runs CargaInicial if the session lost the state, and
                ' reopens the connection before the event handler uses it.
                PAux = CType(Session("Default_Login"), cDefaultAux_)
                If PAux Is Nothing OrElse PAux.Log Is Nothing Then CargaInicial(RkeyApp)
                BD.ReAbrir()
            End If
        End If


        Dim i As Integer
        i = Response.Cookies.Count
        For i = 0 To Response.Cookies.Count - 1
            Dim thiscookie = Response.Cookies(i)
        Next


        ' Modes without a login screen hide the form; its controls are also dropped unless the
        ' database selector inside it is still needed.
        If Not MostarPantallaDeLogin Then
            form1.Style("display") = "none"
            If Not LugarAccesoVariable Then
                form1.Controls.Clear()
            End If
        Else
            AdicionalLogins() ' le ponemos los links ANTES que el capthca
            HabilitarCaptcha()
        End If

        ' Installs the client scripts that keep the base64 copies in HTextBoxPass and HTextBoxUser
        ' which ButtonAceptarLogin_Click decodes.
        OfuscarPasswordPassword()

    End Sub


    Private Sub _Default_PreRender(sender As Object, e As System.EventArgs) Handles Me.PreRender
        'Acuerdate que una excepcion en el prerender no es capada por los catch

    End Sub

    Private Sub _Default_PreRenderComplete(sender As Object, e As System.EventArgs) Handles Me.PreRenderComplete
        'Acuerdate que una excepcion en el prerender no es capada por los catch

    End Sub

    Private Sub _Default_InitComplete(sender As Object, e As System.EventArgs) Handles Me.InitComplete

    End Sub

    ''' <summary>
    ''' Runs after all events: re-applying the checked database also sets its group div to
    ''' display:block, so the selected entry is expanded in the rendered page.
    ''' </summary>
    Protected Sub Page_SaveStateComplete(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SaveStateComplete
        Try

            Dim value As String = Aux_Radiobuttons_BDSeleccion_Get_SelectedValue()
            If value IsNot Nothing Then
                Aux_Radiobuttons_BDSeleccion_Set_SelectedValue(value)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Persists state for the next postback: the selected database key goes into PAux.App (read
    ''' back by Page_Load), PAux and the common area go to the session, together with the employee's
    ''' preferences when one is loaded. The form is hidden again for modes without a login screen
    ''' before SalirDeLaPagina receives the area.
    ''' </summary>
    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Unload
        Try
            'Esto es para poder mantener valores entre postbacks
            PAux.App = Aux_Radiobuttons_BDSeleccion_Get_SelectedValue()

            Me.Session.Add("Default_Login", PAux)
            If PAux IsNot Nothing AndAlso Not CCom Is Nothing Then
                Me.Session.Add("VariablesGlobales", CCom)

                If Not CCom.MiEmpleadoObject Is Nothing Then
                    Me.Session.Add("PreferenciasDeUsuario", CCom.MiEmpleadoObject.PreferenciasDeUsuario)
                End If
            End If

            If Not MostarPantallaDeLogin Then
                form1.Style("display") = "none"
                If Not LugarAccesoVariable Then
                    form1.Controls.Clear()
                End If
            End If

            SalirDeLaPagina(PAux.pb_Com, Session)

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Evento que salta al validar el Captcha en el servidor
    ''' </summary>
    Protected Sub ButtonAceptarLogin_Click(sender As Object, e As System.EventArgs) Handles ButtonAceptarLogin.Click
        ' Runs after Page_Load, so oCaptcha, LugarAccesoVariable and TipoVal already hold this
        ' request's values; IsValid reflects CustomValidatorU and the form's other validators.
        Dim Valido As Boolean
        Dim Mensaje As String

        If Not IsValid Then
            Exit Sub
        End If

        TextBoxPass = VTextBoxPass.Text

        TextBoxUser = VTextBoxUser.Text

        If CCom.Habilitado("LOGIN_ENCRIPTARPASSWORD") = True Then
            ' With LOGIN_ENCRIPTARPASSWORD the client script swaps the typed password for
            ' asterisks and keeps btoa(password) in HTextBoxPass. A visible value made only of
            ' asterisks with an empty hidden field means the browser filled the box without firing
            ' the change event, so the attempt is refused and every copy cleared.
            If TextBoxPass.Length > 0 AndAlso TextBoxPass = "".PadLeft(TextBoxPass.Length, "*"c) AndAlso HTextBoxPass.Value = String.Empty Then
                PWDefault_DivMensajeError.InnerText = CCom.GetWord("[%¬El auto-completado de contraseñas no esta permitido%]. [%¬Escriba manualmente su contraseña e inténtelo de nuevo%]", Nothing)
                TextBoxPass = String.Empty

                HTextBoxPass.Value = String.Empty
                VTextBoxPass.Text = String.Empty
                Exit Sub
            Else
                ' The hidden field is base64 of the Latin-1 string btoa encodes, so ISO-8859-1
                ' restores it exactly: "YWJj" decodes to "abc". An empty hidden value decodes to
                ' an empty password.
                Dim base64DecodedBytes As Byte() = System.Convert.FromBase64String(HTextBoxPass.Value)
                TextBoxPass = System.Text.Encoding.GetEncoding("iso-8859-1").GetString(base64DecodedBytes)
                HTextBoxPass.Value = String.Empty

                ' The user comes from HTextBoxUser unless the visible box has text and the hidden
                ' copy is empty, in which case the visible text is used as typed.
                If Not (TextBoxUser.Length > 0 And HTextBoxUser.Value = String.Empty) Then
                    Dim base64DecodedUserBytes As Byte() = System.Convert.FromBase64String(HTextBoxUser.Value)
                    TextBoxUser = System.Text.Encoding.GetEncoding("iso-8859-1").GetString(base64DecodedUserBytes)
                End If
            End If
        End If

        ' Selector mode: a database must be chosen, and CargaInicial reloads configuration for
        ' that key. With the checkbox unchecked the mode and form visibility come from that
        ' database's configuration; otherwise TipoVal stays ASPX_DEFAULT from Page_Load. The pair
        ' "user&key" is remembered in PWL3.
        If LugarAccesoVariable Then
            Dim pBd As String = Aux_Radiobuttons_BDSeleccion_Get_SelectedValue()
            If String.IsNullOrEmpty(pBd) Then
                PWDefault_DivMensajeError.InnerText = CCom.GetWord("¬Indique la instancia de base de datos con la que conectarse", Nothing)
                TextBoxPass = String.Empty

                HTextBoxPass.Value = String.Empty
                VTextBoxPass.Text = String.Empty
                Exit Sub
            Else
                CargaInicial(pBd)
                If CheckBoxSelectorDeBaseDeDatos.Checked = False Then
                    TipoVal = CCom.EstablecerTipoVal()
                    MostarPantallaDeLogin = CCom.MostarPantallaDeLogin(LugarAccesoVariable)
                End If
                _escribirCookieAplicacion(TextBoxUser, pBd)
            End If

        End If

        Valido = False
        Mensaje = String.Empty

        ' The captcha script posts the entered text under the input's ID and a hash under that ID
        ' plus "Cap" ("txtCapture" and "txtCaptureCap"); the hash must be set on oCaptcha before
        ' ValidarCaptcha compares. A failure is logged and stops before any credential check.
        If Not oCaptcha Is Nothing AndAlso CCom.Habilitado("ASPX_CAPTCHA") Then
            Dim CapVal As String
            oCaptcha.HashValue = Request.Form(txtCaptcha.ID + "Cap")
            CapVal = Request.Form(txtCaptcha.ID)

            If Not oCaptcha.ValidarCaptcha(CapVal) Then
                CCom.Log(_Comunes.cUtilLogin.GeneraTrazaLogin___(Me, "CAPTCHALOGIN", TextBoxUser, "CAPTCHA NO VALIDO", cUtilLogin.eFormatoTraza.Ninguno), "CAPTCHA", "", "")
                PWDefault_DivMensajeError.InnerText = CCom.GetWord("CAPTCHA no válido", Nothing)
                txtCaptcha.Value = String.Empty
                Exit Sub
            End If

        End If
        ' Form credentials always enter with desdeCookie False, so errors are shown on the page.
        ValidarUsuarioPassword(TextBoxUser, TextBoxPass, False)
    End Sub

    ''' <summary>
    ''' Builds a fresh common area and cLogin helper from the application path, app settings and an
    ''' optional key (the "app" query value or the selected database); OmitCryp and Verbose go
    ''' straight to cUtilMisc.Inicializar_ComunAreaYBD_. If the session already holds a reusable
    ''' logged-in area, that area is used instead and the request ends after forwarding the user.
    ''' </summary>
    Private Sub CargaInicial(Optional ByVal aKey As String = Nothing, Optional ByVal OmitCryp As Boolean = False, Optional ByVal Verbose As Boolean = False)
        Dim MensajeError As String

        Dim NuevoCom As _Apunte.cComunArea = Nothing
        Dim MiSesion As _Apunte.cComunArea

        MensajeError = String.Empty

        If PAux Is Nothing Then PAux = New cDefaultAux_


        ' The new area is built even when a recycled one replaces it below; MensajeError collects
        ' the reason when the result is Nothing.
        NuevoCom = cUtilMisc.Inicializar_ComunAreaYBD_(Request.PhysicalApplicationPath,
                                                     ConfigurationManager.AppSettings, MensajeError, aKey, Nothing, OmitCryp, Verbose)


        MiSesion = CType(Session("VariablesGlobales"), _Apunte.cComunArea)

        ' Reading this property also recomputes the page's LugarAccesoVariable from the query and
        ' the session's area.
        If EsPosibleUsarUnaSesionReciclada(MiSesion) Then
            ReciclarSesionAbierta = True
            NuevoCom = MiSesion
        End If

        ' Without an area nothing else can work, so the error page is shown and Response.End stops
        ' the request by ThreadAbortException.
        If NuevoCom Is Nothing Then
            MensajeRedirect("Error al inicializar los parámetros de conexión." & MensajeError, Response, Session, "", True, 0, False)
            Response.End()
        End If

        PAux.pb_Com = NuevoCom
        ' cLogin is bound to the area passed here, so it is recreated whenever PAux.pb_Com
        ' changes.
        PAux.Log = New _Apunte.cLogin(CCom, Request)

        ' Forwards the already-logged user to the start page; Response.End then keeps the normal
        ' page flow from running for this request.
        If ReciclarSesionAbierta Then
            ReciclarUnaSesionAbierta_SinValidacion()
            Response.End()
        End If

    End Sub

    ''' <summary>
    ''' Carga los logins adicionales: En Capa: Login con google, etc...
    ''' </summary>
    Public Sub AdicionalLogins()
        ' Adds a Google sign-in button when ASPX_DEFLINKGOOGLE is enabled with a non-empty value
        ' and the selector is off; its onclick navigates to the configured URL, quoted for
        ' JavaScript by Str2JavascriptParametro. Without a link the container is hidden and
        ' removed from the page's controls.
        Try

            Dim HayAdicionalLinks_ As Boolean = False

            Dim MiValMetodoGoogle As String

            If CCom.Habilitado("ASPX_DEFLINKGOOGLE") = True And LugarAccesoVariable = False Then
                MiValMetodoGoogle = CCom.Get_ConfigValue2("ASPX_DEFLINKGOOGLE")
                'vamos a comprobar que hay un login asignado al link
                If cUtilCadena.IsNotNull(MiValMetodoGoogle) Then
                    HayAdicionalLinks_ = True

                    Dim spanout As New HtmlGenericControl("span")

                    Dim iconodiv As New HtmlGenericControl("span")

                    Dim SoloTexto As New HtmlGenericControl("span")


                    iconodiv.Attributes("class") = " PWiconoCss PWiconoCss24  btn btn-default PWButton  white google "
                    iconodiv.Style("display") = "inline-block"
                    iconodiv.Style("background-image") = _Apunte.cAppIco.CSSUrlIcoXNombre("google.gif", CCom)


                    SoloTexto.InnerText = CCom.GetWord("¬Iniciar sesión con Google", Nothing)
                    SoloTexto.Style("display") = "inline-block"
                    SoloTexto.Style("margin") = "5px"

                    spanout.Attributes("class") = " btn btn-default PWButton  blue google "

                    PWDefault_AdicionalLogin.Attributes("class") = " center "

                    spanout.Controls.Add(iconodiv)
                    spanout.Controls.Add(SoloTexto)


                    PWDefault_AdicionalLogin.Controls.Add(spanout)

                    spanout.Attributes("onclick") = "location.href=" + cUtilCadena.Str2JavascriptParametro(MiValMetodoGoogle, "'")
                End If
            End If
            If HayAdicionalLinks_ Then
                PWDefault_AdicionalLogin.Style("display") = "block"
            Else
                PWDefault_AdicionalLogin.Style("display") = "none"
                Me.Page.Controls.Remove(PWDefault_AdicionalLogin)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub


    ''' <summary>
    ''' Comprueba si ASPX_CAPTCHA esta habilitado, para establecer el oCaptcha
    ''' </summary>
    Public Sub HabilitarCaptcha()
        ' Parses ASPX_CAPTCHA as "|"-separated parts and picks the cCaptcha constructor by their
        ' count: the default "123456|5|alphabetic" has three parts and gives ("123456", 5,
        ' "alphabetic"), while a fourth part adds only its first character. With three or more
        ' parts the second must be numeric, otherwise CInt throws and the exception propagates.
        Dim ConfigCaptcha As String
        Dim Valores() As String
        Try
            If CCom.Habilitado("ASPX_CAPTCHA") = True And LugarAccesoVariable = False Then

                ConfigCaptcha = CCom.Get_ConfigValue2String("ASPX_CAPTCHA", "123456|5|alphabetic").Trim()

                Valores = ConfigCaptcha.Split("|"c)

                Select Case Valores.Length
                    Case 0
                        oCaptcha = New ASP8.cCaptcha()
                    Case 1
                        oCaptcha = New ASP8.cCaptcha(Valores(0))
                    Case 2
                        oCaptcha = New ASP8.cCaptcha(Valores(0), Valores(1))
                    Case 3
                        oCaptcha = New ASP8.cCaptcha(Valores(0), CInt(Valores(1)), Valores(2))
                    Case Else
                        oCaptcha = New ASP8.cCaptcha(Valores(0), CInt(Valores(1)), Valores(2), CChar(Left(Valores(3), 1)))
                End Select

                ' Publishes the captcha salt as $.salt for the client plugin before its scripts
                ' are added.
                Me.Page.Header.Controls.Add(_Comunes.cUtilMisc.fAux_Script("$.salt= '" & oCaptcha.pSalt & "';"))

                Me.Page.Header.Controls.Add(_Comunes.cUtilMisc.fAux_HeaderLink("JsLibs/realPerson/jquery.realperson.css", "20181128", "realpersoncss"))
                Me.Page.Header.Controls.Add(_Comunes.cUtilMisc.fAux_HeaderScript("JsLibs/realPerson/jquery.plugin.js", "20181128", "realpersonjs"))
                Me.Page.Header.Controls.Add(_Comunes.cUtilMisc.fAux_HeaderScript("JsLibs/realPerson/jquery.realperson.js", "20181128", "realpersonjs"))

                ' The input is rebuilt on every Load, so on postback the button handler finds it
                ' under the same ID; the plugin script is attached with the translated "get
                ' another code" label.
                txtCaptcha = New HtmlInputText()
                txtCaptcha.ID = "txtCapture"
                txtCaptcha.Attributes("class") = " form-control PWTextBox "
                txtCaptcha.Style("width") = "30%"

                PWDefault_Captcha.Style("display") = "block"
                PWDefault_Captcha.Attributes("class") = " center PWLoginCaptcha "
                PWDefault_Captcha.Controls.Add(txtCaptcha)


                Me.Page.Controls.Add(_Comunes.cUtilMisc.fAux_Script(oCaptcha.GetScript(CCom.GetWord("Obtener otro código", Nothing), txtCaptcha.ID)))
            Else

                ' Captcha off: the placeholder is removed so nothing renders.
                Me.Page.Controls.Remove(PWDefault_Captcha)

            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub


    ''' <summary>
    ''' Renders the grouped database connections as collapsible divs, one radio per connection, all
    ''' sharing the name "SeletorDeBaseDeDatos" so the browser allows one choice. Seleccionada is
    ''' compared trimmed and upper-cased; a match is checked, its group expanded and a scrollInTo
    ''' call emitted. A generated JavaScript function, DesplegarServer, hides every other group and
    ''' toggles the clicked one. Any failure turns selector mode off.
    ''' </summary>
    Public Sub CargarSelectorDeBaseDeDatos(ByVal Seleccionada As String)
        Try
            If Seleccionada Is Nothing Then Seleccionada = String.Empty

            Seleccionada = Seleccionada.ToUpper.Trim

            Dim SAux As New Text.StringBuilder("function DesplegarServer(UnElem) { var OUnElem = document.getElementById(UnElem);")

            Dim ConexionesAgrupadasALaBaseDeDatos As SortedList
            ConexionesAgrupadasALaBaseDeDatos = cUtilMisc.ConexionesAgrupadasALaBaseDeDatos()

            Dim MiSpan As HtmlGenericControl

            DivSeletorDeBaseDeDatosLista.Controls.Clear()

            'Inicio: Iteramos las Bases de datos
            Me.Radiobuttons_BDSeleccion.Clear()

            ' No connections means no selector: the flag is cleared so later code behaves as a
            ' normal login.
            If ConexionesAgrupadasALaBaseDeDatos.Count <= 0 Then
                LugarAccesoVariable = False
                DivSeletorDeBaseDeDatos.Style("display") = "none"
                Exit Sub
            Else
                DivSeletorDeBaseDeDatos.Style("display") = "block"
            End If

            Dim DictAux As DictionaryEntry
            Dim DictAux2 As DictionaryEntry

            Dim BaseDatos As String
            Dim OpcionesDeBD As HtmlGenericControl
            Dim OuterBD As HtmlGenericControl
            For Each DictAux In ConexionesAgrupadasALaBaseDeDatos

                BaseDatos = CStr(DictAux.Key)

                OuterBD = New HtmlGenericControl("div")
                DivSeletorDeBaseDeDatosLista.Controls.Add(OuterBD)

                MiSpan = New HtmlGenericControl("span")
                OuterBD.Controls.Add(MiSpan)

                ' The group key "ZZZ" is displayed as "Resto"; every other key is shown as it is.
                MiSpan.InnerText = CStr(IIf(BaseDatos = "ZZZ", "Resto", BaseDatos))

                OpcionesDeBD = New HtmlGenericControl("div")
                OuterBD.Controls.Add(OpcionesDeBD)
                OpcionesDeBD.Style("display") = "none"
                ' Group div ID is the lowercased key with "." replaced by ":", so "SRV.A" becomes
                ' "srv:a".
                OpcionesDeBD.ID = (DictAux.Key.ToString.ToLower.Replace(".", ":"))

                MiSpan.Attributes("onclick") = "javascript:DesplegarServer('" + (OpcionesDeBD.ID) + "');"
                ' Each group adds one line to DesplegarServer that hides it unless it is the group
                ' clicked.
                SAux.AppendLine(" if(UnElem != '" + OpcionesDeBD.ID + "') document.getElementById('" + OpcionesDeBD.ID + "').style.display='none';")

                Dim Contador As Integer = 0

                Dim MiRadioButton As HtmlInputRadioButton
                Dim Etiqueta As WebControls.Literal
                Dim ElementosContenedor As HtmlGenericControl

                For Each DictAux2 In CType(DictAux.Value, SortedList)
                    Contador += 1
                    ElementosContenedor = New HtmlGenericControl("div")
                    ' Rows are numbered within their group, e.g. "srv:a_1" and "srv:a_2", for
                    ' scrollInTo and the row click handler.
                    ElementosContenedor.ID = OpcionesDeBD.ID + "_" + Contador.ToString

                    OpcionesDeBD.Controls.Add(ElementosContenedor)
                    MiRadioButton = New HtmlInputRadioButton
                    Etiqueta = New WebControls.Literal()
                    ElementosContenedor.Controls.Add(MiRadioButton)
                    ElementosContenedor.Controls.Add(Etiqueta)


                    MiRadioButton.Name = "SeletorDeBaseDeDatos"
                    MiRadioButton.Value = CStr(DictAux2.Key)
                    If MiRadioButton.Value.ToUpper.Trim = Seleccionada Then
                        MiRadioButton.Checked = True
                        OpcionesDeBD.Style("display") = "block"


                        Dim scroll As String = "scrollInTo('" + OpcionesDeBD.ID + "','" + ElementosContenedor.ID + "');"
                        Me.Controls.Add(_Comunes.cUtilMisc.fAux_Script(scroll))

                    Else
                        MiRadioButton.Checked = False
                    End If


                    ' Radio IDs replace "." with "___" and "-" with "__", so "SRV.DB-1" becomes
                    ' "SRV___DB__1"; two keys mapping to the same ID make Collection.Add throw,
                    ' and the Catch then hides the selector.
                    MiRadioButton.ID = DictAux2.Key.ToString.Replace(".", "___").Replace("-", "__")

                    Etiqueta.Text = CStr(" " & DictAux2.Value)


                    ' Clicking anywhere on the row checks its radio.
                    ElementosContenedor.Attributes("onclick") = "document.getElementById('" + MiRadioButton.ID + "').checked = true;"




                    ElementosContenedor.Style("cursor") = "default"

                    Me.Radiobuttons_BDSeleccion.Add(MiRadioButton, MiRadioButton.ID)
                Next

            Next

            'End: Iteramos las Bases de datos

            SAux.AppendLine("  if(OUnElem) if(OUnElem.style.display=='none') {OUnElem.style.display='block';} else {OUnElem.style.display='none'} ; }")
            DivSeletorDeBaseDeDatosLista.Controls.Add(_Comunes.cUtilMisc.fAux_Script(SAux.ToString))
        Catch ex As Exception
            LugarAccesoVariable = False
            DivSeletorDeBaseDeDatos.Style("display") = "none"
        End Try
    End Sub



    ''' <summary>
    ''' Devuelve la BD seleccionada en la lista de Radiobuttons Radiobuttons_BDSeleccion
    ''' </summary>
    Private Function Aux_Radiobuttons_BDSeleccion_Get_SelectedValue() As String
        ' Returns the value of the first checked radio, or an empty string when none is checked or
        ' the selector was never built; Page_Unload stores the result in PAux.App.
        For Each MiRadiobutton As HtmlInputRadioButton In Radiobuttons_BDSeleccion
            If MiRadiobutton.Checked Then
                Return MiRadiobutton.Value
            End If
        Next
        Return String.Empty
    End Function

    ''' <summary>
    ''' Establece la BD seleccionada en la lista de Radiobuttons Radiobuttons_BDSeleccion
    ''' </summary>
    Private Sub Aux_Radiobuttons_BDSeleccion_Set_SelectedValue(ByVal value As String)
        ' Callers pass the Get result, which is never Nothing. Parent.Parent is the group div
        ' (radio, row div, group div), so the matching entry's group is expanded as well.
        value = value.ToUpper.Trim
        Dim MiRadioButton As HtmlInputRadioButton
        For Each MiRadioButton In Radiobuttons_BDSeleccion
            If MiRadioButton.Value.ToUpper.Trim = value Then
                MiRadioButton.Checked = True
                CType(MiRadioButton.Parent.Parent, HtmlControl).Style("display") = "block"
            Else
                MiRadioButton.Checked = False

            End If
        Next
    End Sub

    ''' <summary>
    ''' Clears the decoded field, the hidden base64 copy and the visible box, so a failed attempt
    ''' leaves no password in the page.
    ''' </summary>
    Public Sub LimpiarPassword()
        TextBoxPass = String.Empty

        HTextBoxPass.Value = String.Empty
        VTextBoxPass.Text = String.Empty
    End Sub

    ''' <summary>
    ''' Routes a user/password pair, from the form or from the remember-me cookie, to the validator
    ''' for TipoVal. On failure each branch shows the message only for form input and clears the
    ''' password; several also clear the user fields, and two expire the PWL cookie when the
    ''' rejected pair came from it. A successful validator has already started the application.
    ''' </summary>
    Public Sub ValidarUsuarioPassword(ByVal usuario As String, ByVal password As String, ByVal desdeCookie As Boolean)

        Dim OK As Boolean = True

        ' Developer login needs both the "desarrollo" query flag and CONFIG_DESARROLLO.
        If Desarrollador And CCom.Habilitado("CONFIG_DESARROLLO") Then
            ValidarUsuarioPasswordDesarrollador(usuario, password)
            Exit Sub

        End If

        ' The header alias and ASPX_DEFISBAN_GARNOVO modes have no password check of their own, so
        ' typed credentials fall back to ASPX_DEFAULT when enabled, else ASPX_DEFAULT_PLAN_ALIAS;
        ' with neither enabled the mode reaches Case Else.
        If TipoVal = "ASPX_DEFALIAS" Or TipoVal = "ASPX_DEFISBAN_GARNOVO" Then
            If CCom.Habilitado("ASPX_DEFAULT") Then
                TipoVal = "ASPX_DEFAULT"
            ElseIf CCom.Habilitado("ASPX_DEFAULT_PLAN_ALIAS") Then
                TipoVal = "ASPX_DEFAULT_PLAN_ALIAS"
            End If
        End If

        ' A contingency mode left in the session overrides everything above; an empty value is
        ' ignored.
        If cUtilCadena.IsNotNull(CType(Session("Modo_contingencia"), String)) Then
            TipoVal = CType(Session("Modo_contingencia"), String)
        End If

        Select Case TipoVal
            Case "ASPX_DEFLDAP"

                ' The LDAP variants differ only in the cUtilLoginLDAP subclass chosen inside
                ' ValidacionXLDAP__ and the config key read; the message shown comes from the
                ' Mensaje field filled there.
                OK = ValidacionXLDAP__(usuario, password, TipoVal, cUtilLogin.eFormatoTraza.Ninguno, "ValidacionXLDAP. Modo:ASPX_DEFLDAP", "ASPX_DEFLDAP", "", True)
                If Not OK Then
                    If Not desdeCookie Then PWDefault_DivMensajeError.InnerText = Me.Mensaje

                    LimpiarPassword()

                End If

            Case "ASPX_DEFLDAP2"
                OK = ValidacionXLDAP__(usuario, password, TipoVal, cUtilLogin.eFormatoTraza.Ninguno, "ValidacionXLDAP. Modo:ASPX_DEFLDAP2", "ASPX_DEFLDAP2", "", True)
                If Not OK Then
                    If Not desdeCookie Then PWDefault_DivMensajeError.InnerText = Me.Mensaje

                    LimpiarPassword()
                End If

            Case "ASPX_DEFLDAP3"
                OK = ValidacionXLDAP__(usuario, password, TipoVal, cUtilLogin.eFormatoTraza.Ninguno, "ValidacionXLDAP. Modo:ASPX_DEFLDAP3", "ASPX_DEFLDAP3", "", True)
                If Not OK Then
                    If Not desdeCookie Then PWDefault_DivMensajeError.InnerText = Me.Mensaje

                    LimpiarPassword()
                End If

            Case "ASPX_DEFLDAP4IRIS"


                OK = ValidacionXLDAP__(usuario, password, TipoVal, cUtilLogin.eFormatoTraza.Ninguno, "ValidacionXLDAP. Modo:ASPX_DEFLDAP4IRIS", "ASPX_DEFLDAP4IRIS", "", True)
                If Not OK Then
                    If Not desdeCookie Then PWDefault_DivMensajeError.InnerText = Me.Mensaje
                    LimpiarPassword()
                End If

            Case "ASPX_DEFLDAP_MULTIPLE"
                OK = ValidacionXLDAPMultiple__(usuario, password, cUtilLogin.eFormatoTraza.Ninguno)
                If Not OK Then
                    If Not desdeCookie Then PWDefault_DivMensajeError.InnerText = Me.Mensaje

                    LimpiarPassword()
                End If

            Case "ASPX_DEFSYSPROCESSREE"
                ' Mensaje here is the page field passed ByRef, so whatever the validator writes is
                ' what gets displayed.
                OK = ValidacionXSYSPROCESSREE(Mensaje, usuario, password)
                If Not OK Then
                    If Not desdeCookie Then PWDefault_DivMensajeError.InnerText = Me.Mensaje
                    LimpiarPassword()
                End If
            Case "ASPX_DEFUFLDAP"

                ' This validator reads VTextBoxUser and TextBoxPass itself rather than usuario and
                ' password; on failure the user box is emptied as well.
                OK = ValidacionXUFLDAP2(Mensaje)
                If Not OK Then
                    If Not desdeCookie Then PWDefault_DivMensajeError.InnerText = Me.Mensaje
                    VTextBoxUser.Text = String.Empty

                    LimpiarPassword()

                End If

            Case "ASPX_DEFSALUDMADRIDLDAP"
                OK = ValidacionXLDAPSaludMadrid(Mensaje, usuario, password)
                If Not OK Then
                    If Not desdeCookie Then PWDefault_DivMensajeError.InnerText = Me.Mensaje
                    VTextBoxUser.Text = String.Empty

                    HTextBoxUser.Value = String.Empty

                    LimpiarPassword()
                End If

            Case "ASPX_DEFANAVWIN_S"
                OK = ValidarASPX_DEFANAVWIN_SIMUL(Mensaje, usuario, password)
                If Not OK Then
                    If Not desdeCookie Then PWDefault_DivMensajeError.InnerText = Me.Mensaje
                    VTextBoxUser.Text = String.Empty
                    HTextBoxUser.Value = String.Empty

                    LimpiarPassword()
                End If


            Case "ASPX_DEFLCALRETIA"
                OK = ValidarASPX_DEFCALRETIA(Mensaje, usuario, password)
                If Not OK Then
                    If Not desdeCookie Then PWDefault_DivMensajeError.InnerText = Me.Mensaje

                    LimpiarPassword()
                End If
            Case "ASPX_DEFCUSTOM"
                OK = ValidarASPX_DEFCUSTOM(Mensaje, usuario, password)
                If Not OK Then
                    If Not desdeCookie Then PWDefault_DivMensajeError.InnerText = Me.Mensaje
                    VTextBoxUser.Text = String.Empty
                    HTextBoxUser.Value = String.Empty

                    LimpiarPassword()
                End If
            Case "ASPX_DEFAULT_PLAN_ALIAS"
                OK = ValidarPlanXalias(Mensaje, usuario, password)
                If Not OK Then
                    ' A rejected cookie is expired so it is not replayed on the next visit.
                    If desdeCookie Then
                        cUtilCookies.Expirar("PWL", False)
                    Else
                        PWDefault_DivMensajeError.InnerText = Me.Mensaje
                    End If
                    VTextBoxUser.Text = String.Empty
                    HTextBoxUser.Value = String.Empty

                    LimpiarPassword()
                End If

            Case Else


                ' Plan-id login expects a numeric user: "12345" goes on to ValidarXIdPlan, while
                ' "abc" typed in the form only shows ERRORSOLONUMERO. Cookie values skip this
                ' check and go straight to validation.
                If Not IsNumeric(usuario) AndAlso Not desdeCookie Then
                    PWDefault_DivMensajeError.InnerText = CCom.GetWord(ERRORSOLONUMERO, Nothing)

                ElseIf Not ValidarXIdPlan(Mensaje, usuario, password) Then
                    If desdeCookie Then
                        cUtilCookies.Expirar("PWL", False)
                    Else
                        PWDefault_DivMensajeError.InnerText = Mensaje
                    End If

                    VTextBoxUser.Text = String.Empty
                    HTextBoxUser.Value = String.Empty

                    LimpiarPassword()

                End If

        End Select
    End Sub

    ''' <summary>
    ''' Signs in a developer account instead of an employee. In selector mode the chosen database is
    ''' loaded first with OmitCryp True, and a missing choice is alerted inline. A successful load
    ''' is stored on CCom and in the session and the browser goes to WFInicioForm.aspx?id=DEV
    ''' without ending the response; exceptions are logged and passed to LogonFailed.
    ''' </summary>
    Public Sub ValidarUsuarioPasswordDesarrollador(ByVal usuario As String, ByVal password As String)

        Dim MensajeUser1 As String = String.Empty

        Dim MiDesarrollador As _Apunte.cDesarrollador

        Try
            If LugarAccesoVariable Then
                Dim pBd As String = Aux_Radiobuttons_BDSeleccion_Get_SelectedValue()
                If String.IsNullOrEmpty(pBd) Then
                    LogErrorYAlert(Me, CCom.GetWord("¬Indique la instancia de base de datos con la que conectarse", Nothing), CCom, String.Empty, Me.Page, "MyBody")

                    Exit Sub
                Else
                    CargaInicial(pBd, True)
                End If

            End If

            MiDesarrollador = New _Apunte.cDesarrollador(CCom)

            If Not MiDesarrollador.LoadXUsuarioPassword(usuario, password) Then
                MensajeUser1 = "El Usuario no Existe (" + usuario + ")"

                CCom.Log(cUtilLogin.GeneraTrazaLogin___(Me, "ValidacionXDesarrollo", usuario, MensajeUser1, cUtilLogin.eFormatoTraza.Ninguno), "LOGINERR", "", "")

                PWDefault_DivMensajeError.InnerText = MensajeUser1

                VTextBoxUser.Text = String.Empty
                HTextBoxUser.Value = String.Empty

                LimpiarPassword()

            Else
                CCom.MiDesarrollador = MiDesarrollador
                Session("VariablesGlobales") = CCom

                Response.Redirect("./WFInicioForm.aspx?id=DEV", False)
            End If


        Catch ex As Exception
            MensajeUser1 += "ValidacionXDesarrollo:Excepcion:" + ex.Message
            CCom.Log(cUtilLogin.GeneraTrazaLogin___(Me, "ValidacionXDesarrollo", usuario, MensajeUser1, cUtilLogin.eFormatoTraza.Ninguno), "LOGINERR", "", "")

            LogonFailed(MensajeUser1)
        End Try

    End Sub

    ''' <summary>
    ''' Checks the credentials with an external LDAP helper configured by one "|"-separated value
    ''' and, on success, finishes the login by alias in the plan and starts the application. Mensaje
    ''' is the caller's ByRef variable; MENSAJE_X_TRAZA only feeds the log. A ThreadAbortException
    ''' from a redirect inside is neither logged nor reported.
    ''' </summary>
    Public Function ValidacionXLDAPSaludMadrid(ByRef Mensaje As String, ByVal AuxUsername As String, ByVal AuxPassword As String) As Boolean
        Mensaje = String.Empty

        Dim MENSAJE_X_TRAZA As String = String.Empty
        CCom.Log(cUtilLogin.GeneraTrazaLogin___(Me, "ASPX_DEFSALUDMADRIDLDAP", AuxUsername, "login", cUtilLogin.eFormatoTraza.Ninguno), "TRAZA", "", "")

        Try

            Dim CONFIGVALUE_ As String
            Dim SaludMadridLDAP_ As New SaludMadridLDAP.SaludMadridLDAP()


            'LDAP_LDAPSRV | LDAP_DOMAIN | LDAP_SECUREPROT | LDAP_PORT
            CONFIGVALUE_ = CCom.Get_ConfigValue2("ASPX_DEFSALUDMADRIDLDAP")

            ' The instance call only validates the configuration; the actual check is a shared
            ' method taking the same configuration string.
            If SaludMadridLDAP_.InicializarParametros(CONFIGVALUE_, Mensaje) Then


                If SaludMadridLDAP.SaludMadridLDAP.stValidarUsuario(CONFIGVALUE_, AuxUsername, AuxPassword, Mensaje, MENSAJE_X_TRAZA) Then

                    CCom.Log(cUtilLogin.GeneraTrazaLogin___(Me, "ASPX_DEFSALUDMADRIDLDAP", AuxUsername, "Err.Valid.SaludMadrid" + MENSAJE_X_TRAZA, cUtilLogin.eFormatoTraza.Ninguno), "TRAZA", "", "")

                    ' Completion starts the application and passes False for the flag that would
                    ' skip the database password check.
                    If Not pCompletarValidacionEnPlanXAlias_(AuxUsername, "ASPX_DEFSALUDMADRIDLDAP", cUtilLogin.eFormatoTraza.Ninguno, True, False) Then
                        CCom.Log(cUtilLogin.GeneraTrazaLogin___(Me, "ASPX_DEFSALUDMADRIDLDAP", AuxUsername, "Err.Valid.Plan:" + Mensaje, cUtilLogin.eFormatoTraza.Ninguno), "LOGINERR", "", "")
                        Return False
                    End If
                    Return True

                Else
                    CCom.Log(cUtilLogin.GeneraTrazaLogin___(Me, "ASPX_DEFSALUDMADRIDLDAP", AuxUsername, "Err:" + MENSAJE_X_TRAZA, cUtilLogin.eFormatoTraza.Ninguno), "LOGINERR", "", "")
                    CCom.Log(cUtilLogin.GeneraTrazaLogin___(Me, "ASPX_DEFSALUDMADRIDLDAP", AuxUsername, "Error al validar:" + Mensaje, cUtilLogin.eFormatoTraza.Ninguno), "LOGINERR", "", "")
                End If
            Else
                CCom.Log(cUtilLogin.GeneraTrazaLogin___(Me, "ASPX_DEFSALUDMADRIDLDAP", AuxUsername, CStr("Error al inicializar Parametros:" & IIf(CONFIGVALUE_ Is Nothing, "null", CONFIGVALUE_)), cUtilLogin.eFormatoTraza.Ninguno), "LOGINERR", "", "")
            End If

            ' Reached when the parameters or the credentials are rejected; both cases only log and
            ' leave the reporting to the caller.
            Return False

        Catch ex As Exception
            If Not TypeOf ex Is Threading.ThreadAbortException Then

                Mensaje = Mensaje + "ValidacionXLDAPSaludMadrid:Excepcion:" + ex.Message
                CCom.Log(cUtilLogin.GeneraTrazaLogin___(Me, "ASPX_DEFSALUDMADRIDLDAP", AuxUsername, Mensaje, cUtilLogin.eFormatoTraza.Ninguno), "LOGINERR", "", "")

                LogonFailed(Mensaje)
            End If
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Tries one LDAP mode against a series of option keys until one accepts. ASPX_DEFLDAP_MULTIPLE
    ''' must hold exactly three "|" parts: mode, extra attempts, base option key.
    ''' "ASPX_DEFLDAP2|2|LDAPOPC" tries LDAPOPC, LDAPOPC_1 and LDAPOPC_2 in that order, that is
    ''' count plus one attempts. Errors go into the page field Mensaje.
    ''' </summary>
    Public Function ValidacionXLDAPMultiple__(ByVal AuxUsername As String, ByVal AuxPassword As String, ByVal TipoTraza As cUtilLogin.eFormatoTraza) As Boolean
        Dim MensajeUser1 As String = String.Empty

        CCom.Log(cUtilLogin.GeneraTrazaLogin___(Me, "ASPX_DEFLDAP_MULTIPLE", AuxUsername, "Intento de Login:" + AuxUsername, TipoTraza), "TRAZA", "", "")

        Dim UsarSegundoLDAPAutoAlta As Boolean = CCom.Habilitado("ASPX_DEFAUTOALTA")

        Try
            Dim CONFIGVALUE_ As String

            'LDAP_LDAPSRV | LDAP_DOMAIN | LDAP_SECUREPROT | LDAP_PORT
            CONFIGVALUE_ = CCom.Get_ConfigValue2("ASPX_DEFLDAP_MULTIPLE")

            ' If Get_ConfigValue2 returns Nothing, Split throws and the outer Catch reports it
            ' through LogonFailed.
            Dim Valores() As String = CONFIGVALUE_.Split("|"c)


            If Valores.Length <> 3 Then
                Mensaje += "Error al inicilizar parametros"

                CCom.Log(cUtilLogin.GeneraTrazaLogin___(Me, "ASPX_DEFLDAP_MULTIPLE", AuxUsername, "Error al inicilizar parametros" + MensajeUser1, TipoTraza), "LOGINERROR", "", "")
                Return False
            End If

            Dim AppTipoVal As String = Valores(0).ToUpper.Trim
            Dim AppTipoValNumIntentos As String = Valores(1)
            Dim AppTipoValClave As String = Valores(2)

            If Not IsNumeric(AppTipoValNumIntentos) Then
                Mensaje += "Error al inicilizar parametros"

                CCom.Log(cUtilLogin.GeneraTrazaLogin___(Me, "ASPX_DEFLDAP_MULTIPLE", AuxUsername, "Error al inicilizar parametros" + MensajeUser1, TipoTraza), "LOGINERROR", "", "")
                Return False

            End If

            ' IsNumeric above ensures Val reads the whole number; "2" means two attempts beyond
            ' the base key.
            Dim AppTipoValNumIntentos_Num As Integer = CInt(Val(AppTipoValNumIntentos))

            ' Only the three base LDAP modes are accepted as the mode to repeat.
            If AppTipoVal <> "ASPX_DEFLDAP" And AppTipoVal <> "ASPX_DEFLDAP2" And AppTipoVal <> "ASPX_DEFLDAP3" Then
                Mensaje += "Error al inicilizar parametros"

                CCom.Log(cUtilLogin.GeneraTrazaLogin___(Me, "ASPX_DEFLDAP_MULTIPLE", AuxUsername, "Error.Tipo de validación no reconocida para validación con LDAP:" + AppTipoVal, TipoTraza), "LOGINERROR", "", "")
                Return False


            End If

            Dim DtoClave As String


            For i As Integer = 0 To AppTipoValNumIntentos_Num

                DtoClave = CStr(AppTipoValClave & IIf(i = 0, String.Empty, "_" + i.ToString))

                Try
                    ' Each attempt uses its own option key instead of the mode's config key and
                    ' skips plan completion (last argument False); completion is done here once,
                    ' for the first attempt that accepts.
                    If ValidacionXLDAP__(AuxUsername, AuxPassword, AppTipoVal, TipoTraza, "ASPX_DEFLDAP_MULTIPLE", AppTipoVal, DtoClave, False) Then


                        If Not pCompletarValidacionEnPlanXAlias_(AuxUsername, "ASPX_DEFLDAP_MULTIPLE", TipoTraza, True, True) Then
                            Return False

                        Else
                            Return True
                        End If


                    End If
                Catch ex As Exception
                    ' A ThreadAbortException means a redirect already ended the request, so it
                    ' counts as success; any other exception is logged and the next key is tried.
                    If TypeOf ex Is Threading.ThreadAbortException Then
                        Return True
                    Else
                        CCom.Log(cUtilLogin.GeneraTrazaLogin___(Me, "ValidacionXLDAPMultiple__", AuxUsername, DtoClave + ".Exception:" + ex.Message, TipoTraza), "LOGINERROR", "", "")
                    End If

                End Try

            Next

            ' After every attempt has failed, a non-empty accumulated message is replaced by the
            ' generic "could not authenticate" text.
            If Not cUtilCadena.IsNull(Mensaje) Then Mensaje = CCom.GetWord("¬No se ha podido autenticar al usuario", Nothing)

            Return False


        Catch ex As Exception
            If Not TypeOf ex Is Threading.ThreadAbortException Then

                Mensaje = Mensaje + "ValidacionXLDAP:Excepcion:" + ex.Message
                LogonFailed(Mensaje)
            End If
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Core LDAP check shared by several modes. Tipo picks the cUtilLoginLDAP subclass; the
    ''' configuration string comes from the config key ClaveQueContieneLaRutaDelLDAP, or from the
    ''' option ClaveDeOpcionesAlternativa when that is given. On acceptance it optionally finishes
    ''' the login in the plan; on rejection it may switch the session to a contingency mode.
    ''' Messages go into the page field Mensaje.
    ''' </summary>
    Public Function ValidacionXLDAP__(ByVal AuxUsername As String, ByVal AuxPassword As String, ByVal Tipo As String, ByVal TipoTraza As cUtilLogin.eFormatoTraza,
                                      Optional ByVal DondeSeGeneraLaTraza As String = "ValidacionXLDAP",
                                      Optional ByVal ClaveQueContieneLaRutaDelLDAP As String = "ASPX_DEFLDAP",
                                      Optional ByVal ClaveDeOpcionesAlternativa As String = "",
                                      Optional CompletarValidacionEnPlanXAlias As Boolean = True) As Boolean
        Dim MensajeUser1 As String = String.Empty

        CCom.Log(cUtilLogin.GeneraTrazaLogin___(Me, DondeSeGeneraLaTraza, AuxUsername, "Intento de Login:" + AuxUsername, TipoTraza), "TRAZA", "", "")

        Try
            Dim CONFIGVALUE_ As String

            ' An empty user or password is rejected before the directory is contacted.
            If cUtilCadena.IsNull(AuxUsername) Or cUtilCadena.IsNull(AuxPassword) Then
                Mensaje = "Error: El usuario y la password son obligatorios"
                CCom.Log(cUtilLogin.GeneraTrazaLogin___(Me, DondeSeGeneraLaTraza, AuxUsername, "Intento de Login:" + AuxUsername, TipoTraza), "LOGINERROR", "", "")

                Return False
            End If

            'LDAP_LDAPSRV | LDAP_DOMAIN | LDAP_SECUREPROT | LDAP_PORT

            CONFIGVALUE_ = String.Empty
            If cUtilCadena.IsNull(ClaveDeOpcionesAlternativa) Then
                CONFIGVALUE_ = CCom.Get_ConfigValue2(ClaveQueContieneLaRutaDelLDAP)
            Else
                CONFIGVALUE_ = CCom.GetOpcionValue(ClaveDeOpcionesAlternativa)
            End If

            Dim ELDAP As cUtilLoginLDAP = Nothing

            CCom.Log(cUtilLogin.GeneraTrazaLogin___(Me, DondeSeGeneraLaTraza, AuxUsername, "Tipo de validacion:" + Tipo, TipoTraza), "TRAZA", "", "")


            Select Case Tipo
                Case "ASPX_DEFLDAP"
                    ELDAP = New cUtilLoginLDAP0
                Case "ASPX_DEFLDAP2"
                    ELDAP = New cUtilLoginLDAP2
                Case "ASPX_DEFLDAP3"
                    ELDAP = New cUtilLoginLDAP3
                Case "ASPX_DEFLDAP4IRIS"
                    ELDAP = New cUtilLoginLDAPIris
                Case Else
                    CCom.Log(cUtilLogin.GeneraTrazaLogin___(Me, DondeSeGeneraLaTraza, AuxUsername, "Error.Tipo de validación no reconocida para validación con LDAP:" + Tipo, TipoTraza), "LOGINERROR", "", "")

                    Return False
            End Select

            Dim MensajeTrazaAux As String = String.Empty

            ' InicializarParametros and ValidarUsuario both write Mensaje; ValidarUsuario also
            ' returns a user-facing text (MensajeUser1) and a trace text for the log.
            If ELDAP.InicializarParametros(CONFIGVALUE_, Mensaje) Then

                If ELDAP.ValidarUsuario(AuxUsername, AuxPassword, Mensaje, MensajeUser1, MensajeTrazaAux) Then
                    If CompletarValidacionEnPlanXAlias AndAlso Not pCompletarValidacionEnPlanXAlias_(AuxUsername, DondeSeGeneraLaTraza, TipoTraza, True, True) Then
                        Return False
                    End If
                    Return True
                Else
                    Dim ContingenciaHabilitada As Boolean = CCom.Habilitado("ASPX_CONTINGENCIA")

                    ' With ASPX_CONTINGENCIA enabled, that exact text from the LDAP class stores
                    ' the configured contingency mode in the session, which later
                    ' ValidarUsuarioPassword calls use, and the text is translated for display. An
                    ' empty setting, or contingency disabled, shows the user-facing text instead;
                    ' with contingency enabled and any other text, Mensaje keeps what
                    ' ValidarUsuario wrote.
                    If ContingenciaHabilitada And Mensaje = "¬Introduzca las credenciales para el modo contigencia." Then
                        Dim ContigenciaValue As String = CCom.Get_ConfigValue2("ASPX_CONTINGENCIA")

                        If cUtilCadena.IsNotNull(ContigenciaValue) Then
                            Session.Add("Modo_contingencia", ContigenciaValue)
                            Mensaje = CCom.GetWord(Mensaje, Nothing)
                        Else
                            Mensaje = MensajeUser1
                        End If
                    ElseIf Not ContingenciaHabilitada Then
                        Mensaje = MensajeUser1
                    End If

                    CCom.Log(cUtilLogin.GeneraTrazaLogin___(Me, DondeSeGeneraLaTraza, AuxUsername, MensajeTrazaAux, TipoTraza), "TRAZA", "", "")
                    CCom.Log(cUtilLogin.GeneraTrazaLogin___(Me, DondeSeGeneraLaTraza, AuxUsername, MensajeUser1, TipoTraza), "LOGINERROR", "", "")
                End If
            Else
                Mensaje += "Error al inicilizar parametros"
                CCom.Log(cUtilLogin.GeneraTrazaLogin___(Me, DondeSeGeneraLaTraza, AuxUsername, "Error al inicilizar parametros" + MensajeUser1, TipoTraza), "LOGINERROR", "", "")
            End If

            Return False


        Catch ex As Exception
            ' A ThreadAbortException comes from a redirect during plan completion, so True is
            ' returned; other exceptions redirect through LogonFailed.
            If Not TypeOf ex Is Threading.ThreadAbortException Then

                Mensaje = Mensaje + "ValidacionXLDAP:Excepcion:" + ex.Message
                LogonFailed(Mensaje)
                Return False
            End If
            Return True
        End Try

    End Function


    ''' <summary>
    ''' Chequea el registro de acceso
    ''' </summary>
    Public Function ValidacionXSYSPROCESSREE(ByRef MensajeUser As String, ByVal AuxUsername As String, ByVal AuxPassword As String) As Boolean
        ' Splits users by contract: externals go to ValidacionXSYSPROCESSREE_EXTERNOS without
        ' starting the application, internals to ValidacionXLDAP__ in mode ASPX_DEFLDAP2 without
        ' plan completion. Either success is followed by the access registration and then by the
        ' plan completion, which starts the application.
        MensajeUser = String.Empty

        Dim MENSAJE_X_TRAZA As String = String.Empty

        Try
            CCom.Log(cUtilLogin.GeneraTrazaLogin___(Me, "ASPX_DEFSYSPROCESSREE", AuxUsername, "Intento de Login:" + AuxUsername, cUtilLogin.eFormatoTraza.Ninguno), "TRAZA", "", "")
            Dim Contrato_EsExterno As Boolean = True
            Dim Contrato_EsExternoCont As Integer = 0


            ' The alias is embedded as a quoted literal with single quotes doubled, so "a'b"
            ' becomes 'a''b'. ISNULL(...,1) makes an unknown contract count as external, and with
            ' no row returned Contrato_EsExterno keeps its default True.
            Dim SQLX As String = "DECLARE @CONTRATO AS INT; SET @CONTRATO=(SELECT TOP 1 CONTRATO FROM VIEW_MASTER WHERE ALIAS ='" + AuxUsername.Replace("'", "''").Trim + "'); SELECT ISNULL(dbo.PRER_ESEXTERNO(@CONTRATO),1);"
            Dim MiSelect As New _Comunes.cSelect_(CCom.BaseDatos, SQLX)
            If Not MiSelect.EOF Then
                Contrato_EsExterno = MiSelect.CampoBoolSiExiste(0, True)
            End If


            Dim ValidacionXSYSPROCESSREE_EXTERNOS_OK As Boolean = False

            If Contrato_EsExterno Then
                CCom.Log(cUtilLogin.GeneraTrazaLogin___(Me, "ASPX_DEFSYSPROCESSREE", AuxUsername, "Externo valida contra PLAN:" + AuxUsername, cUtilLogin.eFormatoTraza.Ninguno), "TRAZA", "", "")
                ValidacionXSYSPROCESSREE_EXTERNOS_OK = ValidacionXSYSPROCESSREE_EXTERNOS(MensajeUser, AuxUsername, AuxPassword, False)
            Else
                CCom.Log(cUtilLogin.GeneraTrazaLogin___(Me, "ASPX_DEFSYSPROCESSREE", AuxUsername, "Interno valida contra LDAP:" + AuxUsername, cUtilLogin.eFormatoTraza.Ninguno), "TRAZA", "", "")
                ValidacionXSYSPROCESSREE_EXTERNOS_OK = ValidacionXLDAP__(AuxUsername, AuxPassword, "ASPX_DEFLDAP2", cUtilLogin.eFormatoTraza.Ninguno, "ASPX_DEFSYSPROCESSREE", "ASPX_DEFLDAP2", "", False)
            End If


            If ValidacionXSYSPROCESSREE_EXTERNOS_OK Then
                If ValidacionXSYSPROCESSREE_RegistroDeAcceso(MensajeUser, AuxUsername) Then
                    If Not pCompletarValidacionEnPlanXAlias_(AuxUsername, "ASPX_DEFSYSPROCESSREE", cUtilLogin.eFormatoTraza.Ninguno, True, True) Then
                        ' On completion failure the page field Mensaje, filled by the completion
                        ' helper, becomes the caller's message.
                        MensajeUser = Mensaje
                        Return False
                    End If
                Else
                    Return False
                End If
            End If

            Return ValidacionXSYSPROCESSREE_EXTERNOS_OK

        Catch ex As Exception
            If Not TypeOf ex Is Threading.ThreadAbortException Then

                Mensaje = Mensaje + "ValidacionXSYSPROCESSREE:Excepcion:" + ex.Message
                LogonFailed(Mensaje)
            End If
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Without the REE_URL_ISUSERGROUP_EX option, external users are checked by alias and password
    ''' in the plan through ValidarPlanXalias, which starts the application itself on success. With
    ''' the option, cREELoginExt checks them, and iniciaraplicacion_ decides whether plan completion
    ''' and application start happen here or are left to the caller.
    ''' </summary>
    Public Function ValidacionXSYSPROCESSREE_EXTERNOS(ByRef MensajeUser As String, ByVal AuxUsername As String, ByVal AuxPassword As String, Optional ByVal iniciaraplicacion_ As Boolean = True) As Boolean
        MensajeUser = String.Empty

        Dim MENSAJE_X_TRAZA As String = String.Empty

        Try

            If cUtilCadena.IsNull(CCom.GetOpcionValue("REE_URL_ISUSERGROUP_EX")) Then
                Return ValidarPlanXalias(MensajeUser, AuxUsername, AuxPassword)
            Else
                Dim REL As cREELoginExt
                REL = New cREELoginExt(CCom)

                If (REL.Validar(AuxUsername, AuxPassword, MensajeUser)) Then

                    If iniciaraplicacion_ Then
                        If Not pCompletarValidacionEnPlanXAlias_(AuxUsername, "ASPX_DEFSYSPROCESSREE_EXTERNOS", cUtilLogin.eFormatoTraza.Ninguno, True, True) Then
                            MensajeUser = "UsuariosExternos. " + MensajeUser
                            Return False
                        Else
                            Return True
                        End If

                    Else
                        Return True
                    End If

                End If

                ' Every rejection from the external check returns its message prefixed with
                ' "UsuariosExternos. ".
                MensajeUser = "UsuariosExternos. " + MensajeUser
                Return False

            End If


        Catch ex As Exception
            If Not TypeOf ex Is Threading.ThreadAbortException Then
                Mensaje = Mensaje + "ValidacionXSYSPROCESSREE_EXTERNOS:Excepcion:" + ex.Message
                LogonFailed(Mensaje)
            End If
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Records the login with the registration web service before the application is started. Both
    ''' the service URL and the application code options must be set; only a missing URL also goes
    ''' through LogonFailed.
    ''' </summary>
    Public Function ValidacionXSYSPROCESSREE_RegistroDeAcceso(ByRef MensajeUser As String, ByVal AuxUsername As String) As Boolean
        MensajeUser = String.Empty

        Dim MsgErr As String = "Error. No se pudo registrar el acceso"


        Dim MENSAJE_X_TRAZA As String = String.Empty

        Try
            Dim REEURLWS_IREGISTROSERVICE As String = CCom.GetOpcionValue("REE_URLWS_IREGISTROSERVICE")
            Dim REEAPPCODE_IREGISTROSERVICE As String = CCom.GetOpcionValue("REE_APPCODE_IREGISTROSERVICE")

            Dim SINC_LOG_APP As String = CCom.GetOpcionValue("SINC_LOG_APP")
            SINC_LOG_APP = SINC_LOG_APP.ToLower.Trim

            ' The account named in SINC_LOG_APP is exempt, compared trimmed and
            ' case-insensitively: an option " Sync " matches the user "sync".
            If AuxUsername.ToLower.Trim = SINC_LOG_APP.ToLower.Trim Then
                Return True
            End If

            CCom.Log(cUtilLogin.GeneraTrazaLogin___(Me, "ValidacionXSYSPROCESSREE_RegistroDeAcceso", AuxUsername, "Registro de Acceso:" + AuxUsername + " APP=" + REEAPPCODE_IREGISTROSERVICE + " URLWS:" + REEURLWS_IREGISTROSERVICE, cUtilLogin.eFormatoTraza.Ninguno), "TRAZA", "", "")


            If cUtilCadena.IsNull(REEURLWS_IREGISTROSERVICE) Then
                Mensaje = Mensaje + MsgErr + vbCrLf + "Error de parametrización: Falta la URL del servicio de registro de acceso"
                MensajeUser = Mensaje
                LogonFailed(Mensaje)
                Return False
            End If
            If cUtilCadena.IsNull(REEAPPCODE_IREGISTROSERVICE) Then
                Mensaje = Mensaje + MsgErr + vbCrLf + "Error de parametrización: Falta el nombre de la aplicación"
                MensajeUser = Mensaje
                Return False
            End If


            Dim EF As New __ExWs.ExWs

            Dim ErrMsg As String = String.Empty

            ' The shared call returns False with ErrMsg filled; only the generic MsgErr reaches
            ' the user, while ErrMsg goes to the log.
            If Not __ExWs.ExWs.REE_RegistroUsuario(REEURLWS_IREGISTROSERVICE, AuxUsername, REEAPPCODE_IREGISTROSERVICE, ErrMsg) Then
                CCom.Log(cUtilLogin.GeneraTrazaLogin___(Me, "ValidacionXSYSPROCESSREE_RegistroDeAcceso", AuxUsername, MsgErr + ": " + ErrMsg, cUtilLogin.eFormatoTraza.Ninguno), "ERROR", "", "")
                Mensaje = MsgErr
                MensajeUser = Mensaje
                Return False
            End If

            Return True

        Catch ex As Exception
            If Not TypeOf ex Is Threading.ThreadAbortException Then
                Mensaje = Mensaje + "ValidacionXSYSPROCESSREE_EXTERNOS:Excepcion:" + ex.Message
                LogonFailed(Mensaje)
            End If
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Loads the plan user by DNI and defers to pCompletarValidacionEnPlanXUsuario_; an unknown DNI
    ''' appends NOACCESOPLAN to the page field Mensaje, with the mode and DNI when Info is on, and
    ''' logs it.
    ''' </summary>
    Protected Function pCompletarValidacionEnPlanXDNI_(ByVal DNI As Integer, ByVal TipoAutenticacion_Original As String, ByVal FormatoDeTraza As cUtilLogin.eFormatoTraza, ByVal IniciarAplicacionSiOk As Boolean, ByVal EsteTipoDeValidacionNoChequeaPasswordEnBaseDeDatos As Boolean) As Boolean
        Dim Us As New cUsuario(BD)

        If cUtilCadena.IsNull(TipoAutenticacion_Original) Then
            TipoAutenticacion_Original = "ASPX_DEFAULT"
        End If

        If Us.LoadXDNI(CStr(DNI)) Then
            Return pCompletarValidacionEnPlanXUsuario_(Us, TipoAutenticacion_Original, FormatoDeTraza, IniciarAplicacionSiOk, EsteTipoDeValidacionNoChequeaPasswordEnBaseDeDatos)
        Else
            Mensaje += CCom.GetWord(NOACCESOPLAN, Nothing)
            CCom.Log(cUtilLogin.GeneraTrazaLogin___(Me, TipoAutenticacion_Original, CStr(DNI), Mensaje + " " + TipoVal + ":" + CStr(DNI), FormatoDeTraza), "LOGINERR", "", "")
            If Info Then Mensaje = Mensaje + " " + TipoVal + ":" + CStr(DNI)
            Return False
        End If
    End Function

    ''' <summary>
    ''' Same as the DNI variant but looks the user up by alias; it is the common finishing step once
    ''' an external check has named the user.
    ''' </summary>
    Protected Function pCompletarValidacionEnPlanXAlias_(ByVal AliasValidado As String, ByVal TipoAutenticacion_Original As String, ByVal FormatoDeTraza As cUtilLogin.eFormatoTraza, ByVal IniciarAplicacionSiOk As Boolean, ByVal EsteTipoDeValidacionNoChequeaPasswordEnBaseDeDatos As Boolean) As Boolean
        Dim Us As New cUsuario(BD)
        If Us.LoadXAlias(AliasValidado) Then
            Return pCompletarValidacionEnPlanXUsuario_(Us, TipoAutenticacion_Original, FormatoDeTraza, IniciarAplicacionSiOk, EsteTipoDeValidacionNoChequeaPasswordEnBaseDeDatos)
        Else
            Mensaje += CCom.GetWord(NOACCESOPLAN, Nothing)
            CCom.Log(cUtilLogin.GeneraTrazaLogin___(Me, TipoAutenticacion_Original, AliasValidado, Mensaje + " " + TipoVal + ":" + AliasValidado, FormatoDeTraza), "LOGINERR", "", "")
            If Info Then Mensaje = Mensaje + " " + TipoVal + ":" + AliasValidado
            Return False
        End If
    End Function

    ''' <summary>
    ''' Final plan-side login for a user already identified elsewhere: the stored DNI and password
    ''' go to ValidarLogin_XDNI along with the caller's flag for skipping the database password
    ''' check. On success the area goes to the session, employee data and configuration are loaded,
    ''' the login is logged with the employee's name, and the application starts if asked.
    ''' </summary>
    Protected Function pCompletarValidacionEnPlanXUsuario_(ByVal Us As cUsuario, ByVal TipoAutenticacion_Original As String, ByVal FormatoDeTraza As cUtilLogin.eFormatoTraza, ByVal IniciarAplicacionSiOk As Boolean, ByVal EsteTipoDeValidacionNoChequeaPasswordEnBaseDeDatos As Boolean) As Boolean


        If cUtilCadena.IsNull(TipoAutenticacion_Original) Then
            TipoAutenticacion_Original = "ASPX_DEFAULT"
        End If


        If PAux.Log.ValidarLogin_XDNI(Us.DNI, Us.Password, "PLANWEB", String.Empty, "PLANWEB.login", False, EsteTipoDeValidacionNoChequeaPasswordEnBaseDeDatos, Mensaje, TipoAutenticacion_Original) Then
            Me.Session.Add("VariablesGlobales", CCom)

            Dim Login As New _Apunte.cLogin(CCom, Request)
            ' These must run before IniciarAplicacion and pGetNameInLoginOK, which read the
            ' employee object and configuration they load.
            CCom.BuscarDatosGenerales_ConPersonalId_(Us.DNI)
            CCom.CargarConfiguracionYVisibilidades(System.Configuration.ConfigurationManager.AppSettings, False)
            CCom.Log(cUtilLogin.GeneraTrazaLogin___(Me, TipoAutenticacion_Original, Us.UserAlias, pGetNameInLoginOK(CCom), FormatoDeTraza), "LOGIN", "", "")


            If IniciarAplicacionSiOk Then IniciarAplicacion()

            Return True
        Else
            Mensaje += CCom.GetWord(NOACCESOPLAN, Nothing)
            CCom.Log(cUtilLogin.GeneraTrazaLogin___(Me, TipoAutenticacion_Original, Us.UserAlias, Mensaje + " " + TipoVal + ":" + Us.UserAlias, FormatoDeTraza), "LOGINERR", "", "")
            If Info Then Mensaje = Mensaje + " " + TipoVal + ":" + Us.UserAlias
            Return False
        End If
    End Function

    ''' <summary>
    ''' Classic login with a numeric plan id and password checked by ValidarLogin_XDNI. Success
    ''' loads data, writes the remember-me cookie when ticked outside selector mode, logs and starts
    ''' the application. A user without password goes to DefaultNew.aspx when ASPX_DEFAULTNEW is
    ''' enabled; any other failure builds a message naming the selected database, e.g. "... En el
    ''' Enlace a Base de datos SRV.DB".
    ''' </summary>
    Public Function ValidarXIdPlan(ByRef Mensaje As String, ByVal AuxUsername As String, ByVal AuxPassword As String) As Boolean
        Mensaje = String.Empty
        Try


            If PAux.Log.ValidarLogin_XDNI(AuxUsername, AuxPassword, "PLANWEB", String.Empty, "PLANWEB.login", True, False, Mensaje, "ASPX_DEFAULT") Then

                CCom.BuscarDatosGenerales_ConPersonalId_(AuxUsername)
                CCom.CargarConfiguracionYVisibilidades(System.Configuration.ConfigurationManager.AppSettings, False)

                If chkRecordar.Checked AndAlso Not LugarAccesoVariable Then

                    _escribirCookieLogin(AuxUsername, AuxPassword)
                End If

                If Not LugarAccesoVariable Then
                    CCom.Log(cUtilLogin.GeneraTrazaLogin___(Me, "ValidarXIdPlan", AuxUsername, pGetNameInLoginOK(CCom), cUtilLogin.eFormatoTraza.Ninguno), "LOGINOK", "", "")

                End If

                IniciarAplicacion()
                Return True
            Else
                If PAux.Log.SinPassWord And CCom.Habilitado("ASPX_DEFAULTNEW") Then
                    'Vamos a cambiar la Password.
                    If Not LugarAccesoVariable Then
                        CCom.Log(cUtilLogin.GeneraTrazaLogin___(Me, "ValidarXIdPlan", AuxUsername, "Redireccion para activar Password", cUtilLogin.eFormatoTraza.Ninguno), "LOGIN", "", "")
                    End If
                    ' State is put in the session so it is available after the redirect;
                    ' Response.Redirect(url) ends the response by ThreadAbortException, which the
                    ' Catch below recognises and does not log.
                    Session("VariablesGlobales") = CCom
                    Session("Default_Login") = PAux
                    Response.Redirect("~/DefaultNew.aspx")
                Else
                    Dim NombreDeBD As String = Aux_Radiobuttons_BDSeleccion_Get_SelectedValue()
                    Mensaje = CStr(CCom.GetWord(NOACCESOPLAN, Nothing) + ". " + CCom.GetWord(Mensaje, Nothing) + " " & IIf(String.IsNullOrEmpty(NombreDeBD), String.Empty, " En el Enlace a Base de datos " + NombreDeBD))
                    CCom.Log(cUtilLogin.GeneraTrazaLogin___(Me, "ValidarXIdPlan", AuxUsername, Mensaje, cUtilLogin.eFormatoTraza.Ninguno), "LOGINERR", "", "")
                End If
            End If
            Return False
        Catch ex As Exception
            If Not TypeOf ex Is Threading.ThreadAbortException Then
                Mensaje = Mensaje + "Excepcion:" + ex.Message
                If Not LugarAccesoVariable Then
                    CCom.Log(cUtilLogin.GeneraTrazaLogin___(Me, "ValidarXIdPlan", AuxUsername, Mensaje, cUtilLogin.eFormatoTraza.Ninguno), "LOGINERR", "", "")

                End If
            End If
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Login by alias and password: the alias is looked up in the plan, the access is registered
    ''' (its result does not stop the login), then ValidarLogin_XDNI checks the password for that
    ''' user's DNI. After success a forced password change may divert to DefaultNew.aspx; otherwise
    ''' data are loaded, the cookie written if ticked, the login logged and the application started.
    ''' </summary>
    Public Function ValidarPlanXalias(ByRef Mensaje As String, ByVal UsrAlias As String, ByVal AuxPassword As String) As Boolean
        Mensaje = String.Empty
        Dim AuxUsername As String = String.Empty
        Try
            If UsrAlias Is Nothing Or UsrAlias = String.Empty Then
                Mensaje += CCom.GetWord(NOUSUARIO, Nothing)
                ' With Info on, the same text is appended a second time.
                If Info Then Mensaje += CCom.GetWord(NOUSUARIO, Nothing)
                If Not LugarAccesoVariable Then
                    CCom.Log(cUtilLogin.GeneraTrazaLogin___(Me, "ValidarPlanXalias", UsrAlias, Mensaje, cUtilLogin.eFormatoTraza.Ninguno), "LOGINERR", "", "")

                End If
                Return False
            Else
                Dim us As New cUsuario(BD)

                If us.LoadXAlias(UsrAlias) Then
                    RegistrarAcceso(Mensaje, UsrAlias, String.Empty)

                    If PAux.Log.ValidarLogin_XDNI(us.DNI, AuxPassword, "PLANWEB", String.Empty, "PLANWEB.login", False, False, Mensaje, "ASPX_DEFAULT_PLAN_ALIAS") Then

                        ' Comprobar si hay que forzar cambio de password
                        If ComprobarSiForzarCambioDePassword(us) Then
                            RedireccionarHaciaLaPaginaDeCambioDePassword(UsrAlias, CCom.GetWord("¬El usuario debe de cambiar la password", Nothing))
                            Return True
                        End If

                        Me.Session.Add("VariablesGlobales", CCom)

                        Dim Login As New _Apunte.cLogin(CCom, Request)
                        CCom.BuscarDatosGenerales_ConPersonalId_(us.DNI)
                        CCom.CargarConfiguracionYVisibilidades(System.Configuration.ConfigurationManager.AppSettings, False)

                        If chkRecordar.Checked AndAlso Not LugarAccesoVariable Then
                            _escribirCookieLogin(us.UserAlias, AuxPassword)
                        End If

                        If Not LugarAccesoVariable Then
                            CCom.Log(cUtilLogin.GeneraTrazaLogin___(Me, "ValidarPlanXalias", UsrAlias, pGetNameInLoginOK(CCom), cUtilLogin.eFormatoTraza.Ninguno), "LOGINOK", "", "")

                        End If

                        IniciarAplicacion()
                        Return True
                    Else
                        ' A user without password goes to the change page when ASPX_DEFAULTNEW is
                        ' enabled; otherwise NOACCESOPLAN is shown, followed on a new line by the
                        ' translated reason when there is one.
                        If PAux.Log.SinPassWord And CCom.Habilitado("ASPX_DEFAULTNEW") Then
                            'Vamos a cambiar la Password.
                            RedireccionarHaciaLaPaginaDeCambioDePassword(UsrAlias, CCom.GetWord("¬El usuario debe de cambiar la password", Nothing))
                        Else
                            If Not LugarAccesoVariable Then
                                CCom.Log(cUtilLogin.GeneraTrazaLogin___(Me, "ValidarPlanXalias", UsrAlias, "Error:Usuario sin Password", cUtilLogin.eFormatoTraza.Ninguno), "LOGINERR", "", "")

                            End If

                            Mensaje = CStr(CCom.GetWord(NOACCESOPLAN, Nothing) & IIf(cUtilCadena.IsNotNull(Mensaje), ". " + vbCrLf + CCom.GetWord(Mensaje, Nothing), String.Empty))
                            Return False
                        End If
                    End If

                Else
                    Mensaje += CCom.GetWord(NOACCESOPLAN, Nothing)
                    If Not LugarAccesoVariable Then
                        CCom.Log(cUtilLogin.GeneraTrazaLogin___(Me, "ValidarPlanXalias", UsrAlias, Mensaje, cUtilLogin.eFormatoTraza.Ninguno), "LOGINERR", "", "")

                    End If

                    Return False
                End If

                Return False
            End If
        Catch ex As Exception
            If Not TypeOf ex Is Threading.ThreadAbortException Then
                Mensaje = Mensaje + "Excepcion:" + ex.Message
                If Not LugarAccesoVariable Then
                    CCom.Log(cUtilLogin.GeneraTrazaLogin___(Me, "ValidarPlanXalias", UsrAlias, Mensaje, cUtilLogin.eFormatoTraza.Ninguno), "LOGINERR", "", "")
                End If
            End If
            Return False
        End Try
    End Function

    ''' <summary>
    ''' True only when ASPX_FORZARCAMBIOPASSWORD is enabled and a user object with CambiarPassword
    ''' set is given.
    ''' </summary>
    Public Function ComprobarSiForzarCambioDePassword(ByVal Us As cUsuario) As Boolean
        If CCom.Habilitado("ASPX_FORZARCAMBIOPASSWORD") = False Then
            Return False
        ElseIf Us Is Nothing Then
            Return False
        Else
            Return Us.CambiarPassword
        End If
    End Function


    ''' <summary>
    ''' Saves the area and PAux in the session, marks the cLogin helper with the alias and the
    ''' forced-change flag, and redirects to DefaultNew.aspx; Response.Redirect(url) ends the
    ''' request by ThreadAbortException.
    ''' </summary>
    Public Sub RedireccionarHaciaLaPaginaDeCambioDePassword(ByVal UsrAlias As String, ByVal MensajeAlUsuario As String)
        Session("VariablesGlobales") = CCom
        Session("Default_Login") = PAux

        If Not LugarAccesoVariable Then
            CCom.Log(cUtilLogin.GeneraTrazaLogin___(Me, "ValidarPlanXalias", UsrAlias, "Redireccion para activar Password", cUtilLogin.eFormatoTraza.Ninguno), "LOGIN", "", "")

        End If

        PAux.Log.Ultimo_Login = UsrAlias
        PAux.Log.ForzarCambioPassword = True
        Response.Redirect("~/DefaultNew.aspx")

    End Sub

    ''' <summary>
    ''' Logs in the user named by a form field or HTTP header whose name comes from ASPX_DEFALIAS,
    ''' "iv-user" by default. The user's own stored password is passed to ValidarLogin_XDNI, so no
    ''' credential is asked. With RedirectToErrPage some failures redirect to the error page;
    ''' otherwise they only return False with Mensaje set.
    ''' </summary>
    Public Function ValidacionXAliasDORNETEC(ByRef Mensaje As String, ByVal RedirectToErrPage As Boolean) As Boolean
        Mensaje = String.Empty

        Dim ValorDelAliasRecibido As String = String.Empty
        Dim AuxUsername As String = String.Empty
        Try
            Dim RecibirPor_ As String

            RecibirPor_ = CCom.Get_ConfigValue2("ASPX_DEFALIAS")

            If cUtilCadena.IsNull(RecibirPor_) Then RecibirPor_ = "iv-user"

            Dim RecibirDato As String = String.Empty

            ' Mensaje starts as a "name=value" diagnostic, e.g. "iv-user=user1", reused in the
            ' error texts below.
            Mensaje = Mensaje + RecibirPor_ + "="

            ValorDelAliasRecibido = Request.Form(RecibirPor_)
            ' The header wins whenever it is present or the form value is missing: form "a" with
            ' header "b" gives "b", form "a" with no header gives "a".
            If ValorDelAliasRecibido Is Nothing Or ValorDelAliasRecibido = String.Empty Or Request.Headers(RecibirPor_) IsNot Nothing Then ValorDelAliasRecibido = Request.Headers(RecibirPor_)

            Mensaje = Mensaje + ValorDelAliasRecibido

            If cUtilCadena.IsNull(ValorDelAliasRecibido) Then
                Mensaje = CCom.GetWord(NOUSUARIO, Nothing) + " " + Mensaje
                If Info Then Mensaje += " Default.aspx.ValidacionXAliasDORNETEC: " + RecibirPor_ + "=" + ValorDelAliasRecibido
                CCom.Log(cUtilLogin.GeneraTrazaLogin___(Me, "iv-user", ValorDelAliasRecibido, Mensaje, cUtilLogin.eFormatoTraza.Ninguno), "LOGINERR", "", "")
                ' The error page is used only when the ordinary form (ASPX_DEFAULT) is not
                ' available as a fallback.
                If Not CCom.Habilitado("ASPX_DEFAULT") And RedirectToErrPage Then
                    Me.Session.Clear()
                    MensajeRedirect(CCom.GetWord(Mensaje, Nothing), Response, Session, "", True, 0, False)
                End If
                Return False
            Else
                Dim us As New cUsuario(BD)

                If us.LoadXAlias(ValorDelAliasRecibido) Then


                    ' The registration result and the message it writes are not checked here.
                    RegistrarAcceso(Mensaje, us.UserAlias, "NO SE USA")

                    If PAux.Log.ValidarLogin_XDNI(us.DNI, us.Password, "PLANWEB", String.Empty, "PLANWEB.login,XAlias:" + us.UserAlias, True, False, Mensaje, "iv-user") Then
                        Me.Session.Add("VariablesGlobales", CCom)

                        CCom.BuscarDatosGenerales_ConPersonalId_(us.DNI)
                        CCom.CargarConfiguracionYVisibilidades(System.Configuration.ConfigurationManager.AppSettings, False)
                        CCom.Log(cUtilLogin.GeneraTrazaLogin___(Me, "iv-user", ValorDelAliasRecibido, pGetNameInLoginOK(CCom), cUtilLogin.eFormatoTraza.Ninguno), "LOGIN", "", "")


                        IniciarAplicacion()
                        Return True
                    Else
                        Mensaje += CCom.GetWord(NOACCESOPLAN, Nothing) + " " + RecibirPor_ + "=" + ValorDelAliasRecibido

                        CCom.Log(cUtilLogin.GeneraTrazaLogin___(Me, "iv-user", ValorDelAliasRecibido, "Error:" + Mensaje, cUtilLogin.eFormatoTraza.Ninguno), "LOGINERR", "", "")


                        ' A rejected known alias always clears the session, even when no redirect
                        ' follows.
                        Me.Session.Clear()
                        If RedirectToErrPage Then MensajeRedirect(CCom.GetWord(Mensaje, Nothing), Response, Session, "", True, 0, False)
                        Return False
                    End If
                Else
                    Mensaje += CCom.GetWord(NOACCESOPLAN, Nothing) + " " + RecibirPor_ + "=" + ValorDelAliasRecibido
                    If Info Then Mensaje += " [" + RecibirPor_ + "=" + ValorDelAliasRecibido + "]"
                    CCom.Log(cUtilLogin.GeneraTrazaLogin___(Me, "iv-user", ValorDelAliasRecibido, "Error:" + Mensaje, cUtilLogin.eFormatoTraza.Ninguno), "LOGINERR", "", "")

                    If Not CCom.Habilitado("ASPX_DEFAULT") And RedirectToErrPage Then
                        Me.Session.Clear()
                        MensajeRedirect(CCom.GetWord(Mensaje, Nothing), Response, Session, "", True, 0, False)
                    End If
                    Return False
                End If

            End If
            Return True
        Catch ex As Exception
            If Not TypeOf ex Is Threading.ThreadAbortException Then
                Mensaje += " Excepcion:" + ex.Message + " " + Mensaje
                CCom.Log(cUtilLogin.GeneraTrazaLogin___(Me, "iv-user", ValorDelAliasRecibido, Mensaje, cUtilLogin.eFormatoTraza.Ninguno), "LOGINERR", "", "")
            End If
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Optional access registrar chosen from ASPX_REGISTRO_ACCESO: no setting, or no registrar
    ''' returned for it, counts as success; otherwise the registrar's result is returned. Exceptions
    ''' are logged and give False.
    ''' </summary>
    Public Function RegistrarAcceso(ByRef Mensaje As String, ByVal UsrAlias As String, ByVal Nombre As String) As Boolean
        Try

            Dim RegistroAccesoConf As String = CCom.Get_ConfigValue2("ASPX_REGISTRO_ACCESO")
            If cUtilCadena.IsNull(RegistroAccesoConf) Then Return True
            Dim RegAcceso As cRegistradorDeAccesos

            RegAcceso = cRegistradorDeAccesos.GetApropiateRegistrador(RegistroAccesoConf, CCom)
            If RegAcceso Is Nothing Then Return True

            Return RegAcceso.RegistrarAcceso(Mensaje, Me, UsrAlias, Nombre)
        Catch ex As Exception
            CCom.Log(cUtilLogin.GeneraTrazaLogin___(Me, "RegistrarAcceso", UsrAlias, Mensaje, cUtilLogin.eFormatoTraza.Ninguno), "LOGINERR", "", "")
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Decides whether a session that already holds a logged-in employee can be reused without
    ''' validating again. Reuse is refused in selector mode, with no database or one in debug mode,
    ''' when ASPX_KEEPCURRENTSESSION is off, and for every listed header, Windows and external mode.
    ''' Reading the property overwrites the page's LugarAccesoVariable.
    ''' </summary>
    Public ReadOnly Property EsPosibleUsarUnaSesionReciclada(ByVal aComSesionParaReciclar As _Apunte.cComunArea) As Boolean
        Get
            If aComSesionParaReciclar Is Nothing Then Return False
            If aComSesionParaReciclar.MiEmpleadoObject Is Nothing Then Return False

            ' The double negation equals: query parameter present AndAlso the session's area has
            ' ASPX_LUGARACCESOVARIABLE enabled.
            LugarAccesoVariable = Not (Not CBool(IIf(Request.QueryString("lugaraccesovariable") Is Nothing, False, True)) OrElse aComSesionParaReciclar.Habilitado("ASPX_LUGARACCESOVARIABLE") = False)

            If LugarAccesoVariable = True Then Return False
            If aComSesionParaReciclar.BaseDatos Is Nothing Then Return False
            If aComSesionParaReciclar.BaseDatos.EnModoDebug Then Return False

            If aComSesionParaReciclar.LugarAccesoVariable Then Return False

            If aComSesionParaReciclar.Habilitado("ASPX_KEEPCURRENTSESSION") = False Then Return False

            If aComSesionParaReciclar.Habilitado("ASPX_DEFALIASNVMODE") Then Return False

            If aComSesionParaReciclar.Habilitado("ASPX_DEFALIAS") Then Return False

            If aComSesionParaReciclar.Habilitado("ASPX_DEFANAVWIN") Then Return False 'Por la ThreadAbortException
            If aComSesionParaReciclar.Habilitado("ASPX_DEFANAVWIN_S") Then Return False 'Por la ThreadAbortException

            If aComSesionParaReciclar.Habilitado("ASPX_DEFMEDIATALDAP") Then Return False  'Por la ThreadAbortException

            If aComSesionParaReciclar.Habilitado("ASPX_DEFSALUDMADRIDLDAP") Then Return False 'Por la ThreadAbortException
            If aComSesionParaReciclar.Habilitado("ASPX_DEFLCALRETIA") Then Return False 'Por la ThreadAbortException
            If aComSesionParaReciclar.Habilitado("ASPX_DEFCUSTOM") Then Return False 'Por la ThreadAbortException
            If aComSesionParaReciclar.Habilitado("ASPX_DEFISBAN_GARNOVO") Then Return False 'Por la ThreadAbortException
            If aComSesionParaReciclar.Habilitado("ASPX_DEFSYSPROCESSREE") Then Return False

            Return True
        End Get
    End Property

    ''' <summary>
    ''' Forwards an already authenticated session straight to CONFIG_PAGINA_DE_INICIO, either in a
    ''' new window with a confirmation text in place of the form, or by a redirect that completes
    ''' the request without aborting the thread; CargaInicial then ends the response. Always returns
    ''' True.
    ''' </summary>
    Public Function ReciclarUnaSesionAbierta_SinValidacion() As Boolean

        CCom.Log(cUtilLogin.GeneraTrazaLogin___(Me, "ReciclarUnaSesionAbierta", CCom.MiEmpleadoObject.NbAlias, pGetNameInLoginOK(CCom), cUtilLogin.eFormatoTraza.Ninguno), "LOGINOK", "", "")


        Dim ps_CadenaHabitualParaControlDeCredenciales As String = CCom.Get_ConfigValue2("CONFIG_PAGINA_DE_INICIO")
        CCom.AniadirURLHabitualParaControlDeCredenciales(ps_CadenaHabitualParaControlDeCredenciales)
        Dim MiAplicacion As String = CCom.Get_ConfigValue2("CONFIG_NOMBRE_DE_APLICACION")


        If CCom.Habilitado("CONFIG_ABRIR_APLICACION_EN_NUEVA_VENTANA") Then
            _Comunes.cUtilMisc.AbrirVentanaCapada2_Concredencial(CCom, Me, ps_CadenaHabitualParaControlDeCredenciales, CStr(IIf(MiAplicacion = "", "Plan", MiAplicacion)), "status=0,width=1000,height=800 ")
            form1.Style("display") = "none"
            DivLogueado.Style("display") = "block"
            DivLogueado.InnerHtml = _Comunes.cUtilCadena.Str2InnerHtmlEncode(CCom.GetWord("¬Se ha identificado correctamente en la aplicación", Nothing))
        Else
            Try
                Response.Redirect(ps_CadenaHabitualParaControlDeCredenciales, False)
                Context.ApplicationInstance.CompleteRequest()
            Catch ex As Exception

            End Try

        End If


        Return True

    End Function


    ''' <summary>
    ''' Maps the Windows identity "DOMAIN\name" to a plan alias. ClaveConfig names an optional "|"
    ''' list of accepted domains: without it the domain is always stripped; with it only names from
    ''' a listed domain are stripped and others are looked up whole. The user's stored password is
    ''' used with the password check skipped, then data are loaded and the application starts.
    ''' </summary>
    Public Function ValidacionXWindows(ByVal ClaveConfig As String) As Boolean


        Dim AuxUsername As String = String.Empty
        Mensaje = String.Empty


        Try


            AuxUsername = Me.User.Identity.Name

            If cUtilCadena.IsNull(AuxUsername) Then
                Mensaje += CCom.GetWord(NOACCESOPLAN, Nothing) + " [" + AuxUsername + "] " + Mensaje
                If Info Then
                    Mensaje += " Default.asp.ValidacionXWindows:" + Me.User.Identity.Name
                End If
                CCom.Log(cUtilLogin.GeneraTrazaLogin___(Me, "ASPX_DEFWINDOWS", AuxUsername, Mensaje, cUtilLogin.eFormatoTraza.Ninguno), "LOGINERR", "", "")


                LogonFailed(Mensaje)
                Return False
            End If

            'si no ponemos nada el el key de settings, democheck solo user
            'si ponemos un valor mostramos solo dan o democheck
            Dim ConfigDeLosDominiosValidos As String
            ConfigDeLosDominiosValidos = CCom.Get_ConfigValue2(ClaveConfig).Trim


            ' Collection keys must be unique, so the Contains check keeps repeated entries from
            ' failing: "CORP| corp |Lab" yields "corp" and "lab".
            Dim DominiosValidos As New Collection

            If Not cUtilCadena.IsNull(ConfigDeLosDominiosValidos) Then
                Dim DominiosValidosAux() As String = ConfigDeLosDominiosValidos.Split("|"c)
                Dim DAux As String

                For Contador As Integer = 0 To DominiosValidosAux.Length - 1
                    DAux = DominiosValidosAux(Contador).ToLower.Trim
                    If Not DominiosValidos.Contains(DAux) Then
                        DominiosValidos.Add(DAux, DAux)
                    End If
                Next

            End If

            If cUtilCadena.IsNull(ConfigDeLosDominiosValidos) Or DominiosValidos.Count = 0 Then
                Dim UsernameAux() As String = AuxUsername.Split("\\".ToCharArray)

                AuxUsername = UsernameAux(UsernameAux.Length - 1)
            Else
                'inicio:cogemos AuxUsername
                Dim UsernameAux() As String = AuxUsername.Split("\\".ToCharArray)
                If UsernameAux.Length > 1 Then
                    Dim DominioDeEntradaAux As String = UsernameAux(0)


                    For Each DominioValido As String In DominiosValidos
                        If DominioDeEntradaAux.ToLower.Trim = DominioValido.ToLower.Trim Then
                            AuxUsername = UsernameAux(UsernameAux.Length - 1)
                            Exit For
                        End If
                    Next

                End If

                'fin:cogemos AuxUsername      
            End If

            Dim LoginObj As New _Apunte.cUsuario(BD)

            If LoginObj.LoadXAlias(AuxUsername) Then
                If PAux.Log.ValidarLogin_XDNI(LoginObj.DNI, LoginObj.Password, "PLANWEB", String.Empty, "PLANWEB.login.XWindows:" + LoginObj.UserAlias, False, True, Mensaje, "ASPX_DEFWINDOWS") Then
                    Me.Session.Add("VariablesGlobales", CCom)

                    Dim Login As New _Apunte.cLogin(CCom, Request)
                    CCom.BuscarDatosGenerales_ConPersonalId_(LoginObj.DNI)
                    CCom.CargarConfiguracionYVisibilidades(System.Configuration.ConfigurationManager.AppSettings, False)
                    CCom.Log(cUtilLogin.GeneraTrazaLogin___(Me, "ASPX_DEFWINDOWS", AuxUsername, pGetNameInLoginOK(CCom), cUtilLogin.eFormatoTraza.Ninguno), "LOGINOK", "", "")
                    IniciarAplicacion()

                    Return True
                End If
            End If

            Mensaje = CCom.GetWord(NOACCESOPLAN, Nothing) + " [" + AuxUsername + "] " + Mensaje
            If Info Then
                Mensaje += " Default.asp.ValidacionXWindows: " + Me.User.Identity.Name
            End If

            CCom.Log(cUtilLogin.GeneraTrazaLogin___(Me, "ASPX_DEFWINDOWS", AuxUsername, Mensaje, cUtilLogin.eFormatoTraza.Ninguno), "LOGINERR", "", "")
            LogonFailed(Mensaje)

            Return False
        Catch ex As Exception
            If Not TypeOf ex Is Threading.ThreadAbortException Then
                Mensaje += "ValidacionXWindows:Excepcion:" + ex.Message
                CCom.Log(cUtilLogin.GeneraTrazaLogin___(Me, "ASPX_DEFWINDOWS", AuxUsername, Mensaje, cUtilLogin.eFormatoTraza.Ninguno), "LOGINERR", "", "")
                LogonFailed(Mensaje)
            End If
            Return False
        End Try

    End Function
    ''' <summary>
    ''' The certificate authenticator returns the user's DNI in ValidUser; CInt turns it into a
    ''' number, so a non-numeric value throws and the Catch reports it. Completion skips the
    ''' database password check and starts the application.
    ''' </summary>
    Public Function ValidacionXCert() As Boolean
        Dim AuxUsername As String = String.Empty
        Mensaje = String.Empty

        Try


            Dim AC As New cAutenticadorCert(CCom, Me)
            If Not AC.Autenticar(Mensaje) Then
                CCom.Log(cUtilLogin.GeneraTrazaLogin___(Me, "ValidacionXCert", String.Empty, Mensaje, cUtilLogin.eFormatoTraza.Ninguno), "LOGINERR", "", "")
                LogonFailed(Mensaje)
                Return False
            End If

            Return pCompletarValidacionEnPlanXDNI_(CInt(AC.ValidUser), "ASPX_DEFCERT", cUtilLogin.eFormatoTraza.Ninguno, True, True)

        Catch ex As Exception
            If Not TypeOf ex Is Threading.ThreadAbortException Then
                Mensaje += "ValidacionXCert:Excepcion:" + ex.Message
                CCom.Log(cUtilLogin.GeneraTrazaLogin___(Me, "ValidacionXCert", AuxUsername, Mensaje, cUtilLogin.eFormatoTraza.Ninguno), "LOGINERR", "", "")
                LogonFailed(Mensaje)
            End If
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Same flow as ValidacionXCert with another certificate authenticator, logged under
    ''' ASPX_DEFCERTSENAIN.
    ''' </summary>
    Public Function ValidacionXCertValroria() As Boolean
        Dim AuxUsername As String = String.Empty
        Mensaje = String.Empty


        Try


            Dim AC As New cAutenticadorCertValroria(CCom, Me)
            If Not AC.Autenticar(Mensaje) Then
                CCom.Log(cUtilLogin.GeneraTrazaLogin___(Me, "ValidacionXCertValroria", String.Empty, Mensaje, cUtilLogin.eFormatoTraza.Ninguno), "LOGINERR", "", "")
                LogonFailed(Mensaje)
                Return False
            End If

            Return pCompletarValidacionEnPlanXDNI_(CInt(AC.ValidUser), "ASPX_DEFCERTSENAIN", cUtilLogin.eFormatoTraza.Ninguno, True, True)

        Catch ex As Exception
            If Not TypeOf ex Is Threading.ThreadAbortException Then
                Mensaje += "ValidacionXCertValroria:Excepcion:" + ex.Message
                CCom.Log(cUtilLogin.GeneraTrazaLogin___(Me, "ValidacionXCertValroria", AuxUsername, Mensaje, cUtilLogin.eFormatoTraza.Ninguno), "LOGINERR", "", "")
                LogonFailed(Mensaje)
            End If
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Ticket login: the caller posts "user" and "ticket"; MiUFLogin.Logon checks the ticket with
    ''' the configured acronym and client IP, then the posted user must exist as an alias and pass
    ''' ValidarLogin_XDNI without password check. Success starts the application and returns True.
    ''' Ok False reports the external result; a Logon failure shows ErrMsg only when Info is on,
    ''' otherwise ExcepcionTxt.
    ''' </summary>
    Public Function ValidacionXUFLDAP(ByRef Mensaje As String) As Boolean
        Mensaje = String.Empty
        Try
            Dim ConfigUFLDAP As String
            ConfigUFLDAP = CCom.Get_ConfigValue2("ASPX_DEFUFLDAP")
            Dim IpCliente As String
            Dim ef As Boolean = False
            Dim MiUFLogin As New cUFLogin

            MiUFLogin.InicializaParametros(Me, ConfigUFLDAP)

            Dim User As String
            User = Request.Form("user")
            Dim Ticket As String
            Ticket = Request.Form("ticket")
            IpCliente = Request.UserHostAddress


            If User = "" Or User Is Nothing Then
                Mensaje = CCom.GetWord(NOUSUARIO, Nothing)
                If Info Then Mensaje = Mensaje + " Usuario/ticket: User=" + User + "  ticket:" + Ticket
                CCom.Log(cUtilLogin.GeneraTrazaLogin___(Me, "ASPX_DEFUFLDAP", User, Mensaje + " Usuario/ticket: User=" + User, cUtilLogin.eFormatoTraza.Ninguno), "LOGINERR", "", "")
                Return False
            Else


                If MiUFLogin.Logon(Me, Ticket, Nothing, MiUFLogin.Acronimo, IpCliente) Then
                    If MiUFLogin.Ok Then
                        'Este es el usuario que me envían.
                        Dim Us As New cUsuario(BD)

                        If Us.LoadXAlias(User) Then

                            If PAux.Log.ValidarLogin_XDNI(Us.DNI, Us.Password, "PLANWEB", String.Empty, "PLANWEB.login.XUFLDAP:" + MiUFLogin.ResultadoLogon, False, True, Mensaje, "ASPX_DEFUFLDAP") Then
                                Me.Session.Add("VariablesGlobales", CCom)

                                Dim Login As New _Apunte.cLogin(CCom, Request)
                                CCom.BuscarDatosGenerales_ConPersonalId_(Us.DNI)
                                CCom.CargarConfiguracionYVisibilidades(System.Configuration.ConfigurationManager.AppSettings, False)
                            Else
                                Return False
                            End If
                            CCom.Log(cUtilLogin.GeneraTrazaLogin___(Me, "ASPX_DEFUFLDAP", User, pGetNameInLoginOK(CCom), cUtilLogin.eFormatoTraza.Ninguno), "LOGINOK", "", "")

                            IniciarAplicacion()
                        Else
                            Mensaje = Mensaje + CCom.GetWord(NOACCESOPLAN, Nothing)
                            If Info Then
                                Mensaje = Mensaje + "ASPX_DEFUFLDAP Alias:" + User
                            End If
                            CCom.Log(cUtilLogin.GeneraTrazaLogin___(Me, "ASPX_DEFUFLDAP", User, Mensaje + "ASPX_DEFUFLDAP User=" + User, cUtilLogin.eFormatoTraza.Ninguno), "LOGINERR", "", "")

                            Return False
                        End If
                    Else
                        Mensaje &= CCom.GetWord("¬Error de validación por LDAP. El usuario no existe", Nothing) + " " + MiUFLogin.ResultadoLogon + ". " & IIf(Info, MiUFLogin.ErrMsg, "")
                        CCom.Log(cUtilLogin.GeneraTrazaLogin___(Me, "ASPX_DEFUFLDAP:", User, Mensaje + "(" + MiUFLogin.ErrMsg + ") ASPX_DEFUFLDAP User=" + User, cUtilLogin.eFormatoTraza.Ninguno), "LOGINERR", "", "")

                        Return False
                    End If
                Else
                    Mensaje &= IIf(Info, CCom.GetWord("¬Error de validación por LDAP. El usuario no existe", Nothing) + " " + MiUFLogin.ErrMsg, MiUFLogin.ExcepcionTxt)
                    CCom.Log(cUtilLogin.GeneraTrazaLogin___(Me, "ASPX_DEFUFLDAP", User, Mensaje + "(" + MiUFLogin.ErrMsg + ") ASPX_DEFUFLDAP User=" + User, cUtilLogin.eFormatoTraza.Ninguno), "LOGINERR", "", "")

                    Return False
                End If
            End If

            Return True
        Catch ex As Exception
            If Not TypeOf ex Is Threading.ThreadAbortException Then
                Mensaje += "ASPX_DEFUFLDAP:Excepcion:" + ex.Message
                CCom.Log(cUtilLogin.GeneraTrazaLogin___(Me, "ASPX_DEFUFLDAP", Request.Form("user"), Mensaje, cUtilLogin.eFormatoTraza.Ninguno), "LOGINERR", "", "")
            End If
            Return False
        End Try


    End Function

    ''' <summary>
    ''' Form variant of the ticket login: the visible user box and the decoded TextBoxPass field go
    ''' to Logon2 with the configured server and the client IP, and both must be non-blank after
    ''' trimming. Acceptance then requires the alias in the plan and ValidarLogin_XDNI; every
    ''' failure appends its text to Mensaje and returns False.
    ''' </summary>
    Public Function ValidacionXUFLDAP2(ByRef Mensaje As String) As Boolean
        Mensaje = String.Empty
        Try
            Dim ConfigUFLDAP As String
            ConfigUFLDAP = CCom.Get_ConfigValue2("ASPX_DEFUFLDAP")
            Dim IpCliente As String
            Dim ef As Boolean = False
            Dim MiUFLogin As New cUFLogin

            MiUFLogin.InicializaParametros(Me, ConfigUFLDAP)

            IpCliente = Request.UserHostAddress
            Dim Usertext As String = Me.VTextBoxUser.Text.Trim()

            CCom.Log(cUtilLogin.GeneraTrazaLogin___(Me, "ValidacionXUFLDAP2", Usertext, "ValidacionXUFLDAP2", cUtilLogin.eFormatoTraza.Ninguno), "LOGIN", "", "")

            If Usertext.Trim() = "" Or Me.TextBoxPass.Trim = "" Then
                Mensaje += CCom.GetWord(NOUSERORPASSWORD, Nothing)
                CCom.Log(cUtilLogin.GeneraTrazaLogin___(Me, "ValidacionXUFLDAP2", Usertext, Mensaje, cUtilLogin.eFormatoTraza.Ninguno), "LOGINERR", "", "")
                Return False
            Else


                If MiUFLogin.Logon2(Me, Usertext, Me.TextBoxPass, MiUFLogin.Servidor, IpCliente) Then
                    If MiUFLogin.Ok Then
                        'Este es el usuario que me envían.
                        Dim Us As New cUsuario(BD)

                        If Us.LoadXAlias(Usertext) Then

                            If PAux.Log.ValidarLogin_XDNI(Us.DNI, Us.Password, "PLANWEB", String.Empty, "XUFLDAP2:" + MiUFLogin.ResultadoLogon, False, True, Mensaje, "ASPX_DEFUFLDAP") Then
                                Me.Session.Add("VariablesGlobales", CCom)

                                Dim Login As New _Apunte.cLogin(CCom, Request)
                                CCom.BuscarDatosGenerales_ConPersonalId_(Us.DNI)
                                CCom.CargarConfiguracionYVisibilidades(System.Configuration.ConfigurationManager.AppSettings, False)
                                CCom.Log(cUtilLogin.GeneraTrazaLogin___(Me, "ValidacionXUFLDAP2", Usertext, pGetNameInLoginOK(CCom), cUtilLogin.eFormatoTraza.Ninguno), "LOGINOK", "", "")
                                IniciarAplicacion()
                                Return True
                            Else

                                Mensaje += CCom.GetWord(NOACCESOPLAN, Nothing)
                                CCom.Log(cUtilLogin.GeneraTrazaLogin___(Me, "ValidacionXUFLDAP2", Usertext, Mensaje + " ValidacionXUFLDAP2 Alias:" + Usertext, cUtilLogin.eFormatoTraza.Ninguno), "LOGINERR", "", "")

                                If Info Then
                                    Mensaje += " ValidacionXUFLDAP2 Alias:" + Usertext
                                End If
                                Return False
                            End If
                        Else
                            Mensaje += CCom.GetWord(NOACCESOPLAN, Nothing)
                            CCom.Log(cUtilLogin.GeneraTrazaLogin___(Me, "ValidacionXUFLDAP2", Usertext, Mensaje + " ValidacionXUFLDAP2 Alias:" + Usertext, cUtilLogin.eFormatoTraza.Ninguno), "LOGINERR", "", "")

                            If Info Then
                                Mensaje += " ValidacionXUFLDAP2 Alias:" + Usertext
                            End If
                            Return False
                        End If
                    Else
                        Mensaje &= CCom.GetWord("¬Error de validación por LDAP. El usuario no existe", Nothing) + " " + MiUFLogin.ResultadoLogon + ". " & IIf(Info, MiUFLogin.ErrMsg, "")
                        CCom.Log(cUtilLogin.GeneraTrazaLogin___(Me, "ValidacionXUFLDAP2:", Usertext, Mensaje + "(" + MiUFLogin.ErrMsg + ") ValidacionXUFLDAP2 Alias:" + Usertext, cUtilLogin.eFormatoTraza.Ninguno), "LOGINERR", "", "")


                        Return False
                    End If
                Else
                    Mensaje &= IIf(Info, CCom.GetWord("¬Validación por LDAP. El usuario no tiene acceso a la aplicación", Nothing) + " " + MiUFLogin.ErrMsg, MiUFLogin.ExcepcionTxt)
                    CCom.Log(cUtilLogin.GeneraTrazaLogin___(Me, "ValidacionXUFLDAP2", Usertext, Mensaje + "(" + MiUFLogin.ErrMsg + ") ValidacionXUFLDAP2 Alias:" + Usertext, cUtilLogin.eFormatoTraza.Ninguno), "LOGINERR", "", "")

                    Return False
                End If
            End If

        Catch ex As Exception
            If Not TypeOf ex Is Threading.ThreadAbortException Then
                Mensaje += "ValidacionXUFLDAP:Excepcion:" + ex.Message
                CCom.Log(cUtilLogin.GeneraTrazaLogin___(Me, "ValidacionXUFLDAP2", Me.VTextBoxUser.Text.Trim(), Mensaje, cUtilLogin.eFormatoTraza.Ninguno), "LOGINERR", "", "")

            End If
            Return False
        End Try


    End Function


    ''' <summary>
    ''' Returns False for any user and leaves Mensaje untouched.
    ''' </summary>
    Public Function ValidarSiPasswordProvisionalCaducada(ByRef Mensaje As String, ByVal Us As _Apunte.cUsuario) As Boolean

        Return False

    End Function
    ''' <summary>
    ''' Logs in a fixed plan user whose DNI is the value of ASPX_DEFNVMODE, using that user's stored
    ''' password; the mode flag must be enabled or False is returned at once. Any other failure
    ''' builds NOACCESOPLAN plus the reason and goes through LogonFailed, which redirects.
    ''' </summary>
    Public Function ValidarUsuarioPorDefecto(ByRef Mensaje As String) As Boolean
        Mensaje = String.Empty
        'Recuperar Usuario/password Por defeto  config_NV_DNI

        Dim valor As String = String.Empty
        Try


            If Not CCom.Habilitado("ASPX_DEFNVMODE") Then
                Return False
            End If

            Dim UsuarioPorDefecto As New cUsuario(CCom.BaseDatos)
            valor = CCom.Get_ConfigValue2("ASPX_DEFNVMODE")
            If UsuarioPorDefecto.LoadXDNI(valor) Then

                If PAux.Log.ValidarLogin_XDNI(UsuarioPorDefecto.DNI, UsuarioPorDefecto.Password, "PLANWEB", String.Empty, "PLANWEB.login.XDefecto:" + UsuarioPorDefecto.DNI, False, False, Mensaje, "ASPX_DEFNVMODE") Then
                    CCom.Log(cUtilLogin.GeneraTrazaLogin___(Me, "ASPX_DEFNVMODE", valor, pGetNameInLoginOK(CCom), cUtilLogin.eFormatoTraza.Ninguno), "LOGINOK", "", "")
                    Me.Session.Add("VariablesGlobales", CCom)

                    CCom.BuscarDatosGenerales_ConPersonalId_(UsuarioPorDefecto.DNI)
                    CCom.CargarConfiguracionYVisibilidades(System.Configuration.ConfigurationManager.AppSettings, False)
                    IniciarAplicacion()

                    Return True
                End If
            End If

            Mensaje = CCom.GetWord(NOACCESOPLAN, Nothing) + " " + Mensaje
            If Info Then Mensaje += "Default.asp.ValidacionUsuarioPorDefecto:" + valor
            CCom.Log(cUtilLogin.GeneraTrazaLogin___(Me, "ASPX_DEFNVMODE", valor, Mensaje, cUtilLogin.eFormatoTraza.Ninguno), "LOGINERR", "", "")
            LogonFailed(Mensaje)
            Return False

        Catch ex As Exception
            If Not TypeOf ex Is Threading.ThreadAbortException Then
                Mensaje += "ValidacionXUFLDAP:Excepcion:" + ex.Message
                CCom.Log(cUtilLogin.GeneraTrazaLogin___(Me, "ASPX_DEFNVMODE", valor, Mensaje, cUtilLogin.eFormatoTraza.Ninguno), "LOGINERR", "", "")

            End If
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The external authenticator reads the request through Pag; on success its ValidUser is
    ''' completed as an alias, skipping the database password check, and the application starts.
    ''' </summary>
    Public Function ValidarASPX_DEFISBAN_GARNOVO(ByRef Mensaje As String) As Boolean

        Dim DALRETRA_GARNOVO_AUTH As New cAutenticador_DALRETRA_BANKSHERE
        DALRETRA_GARNOVO_AUTH.Pag = Me
        DALRETRA_GARNOVO_AUTH.MiCom = CCom

        If Not DALRETRA_GARNOVO_AUTH.Autenticar(Mensaje) Then
            ' On failure the contingency key gets "ASPX_DEFLDAP2" when that flag is enabled,
            ' otherwise an empty string, which ValidarUsuarioPassword ignores.
            Session("Modo_contingencia") = IIf(CCom.Habilitado("ASPX_DEFLDAP2"), "ASPX_DEFLDAP2", String.Empty)
            Return False
        Else
            Return pCompletarValidacionEnPlanXAlias_(DALRETRA_GARNOVO_AUTH.ValidUser, "ASPX_DEFANAVWIN", cUtilLogin.eFormatoTraza.Ninguno, True, True)
        End If

    End Function


    ''' <summary>
    ''' The authenticator reads the request's server variables; its user-facing error becomes
    ''' Mensaje, and on success its ValidUser is completed as an alias and the application starts.
    ''' </summary>
    Public Function ValidarASPX_DEFBC(ByRef Mensaje As String) As Boolean
        Dim OCAutenticadorVelnoLia As New CAutenticadorVelnoLia(Me.Request)

        OCAutenticadorVelnoLia.MiCom = CCom

        If Not OCAutenticadorVelnoLia.AutenticarVelnoLia(CCom, Me.Request.ServerVariables, "PLANWEB", String.Empty, "PLANWEB.login") Then

            Mensaje = OCAutenticadorVelnoLia.ErrorParaMostrarAlUsuario
            Return False
        End If

        Return pCompletarValidacionEnPlanXAlias_(OCAutenticadorVelnoLia.ValidUser, "ASPX_DEFBC", cUtilLogin.eFormatoTraza.Ninguno, True, True)
    End Function

    ''' <summary>
    ''' Builds the same authenticator as ValidarASPX_DEFANAVWIN_ but sets ValidUser to the typed
    ''' user and does not call Autenticar; the password argument is not used. The result rests on
    ''' the plan completion and optional user creation in pValidarASPX_DEFANAVWIN_CompletarLogin.
    ''' </summary>
    Public Function ValidarASPX_DEFANAVWIN_SIMUL(ByRef Mensaje As String, ByVal Usuario As String, ByVal Password As String) As Boolean

        Dim TALNEREXAuth As New cAutenticador_TALNEREX

        TALNEREXAuth.MiUser = Me.User.Identity.Name
        TALNEREXAuth.ValidUser = Usuario

        TALNEREXAuth.Pag = Me
        TALNEREXAuth.MiCom = CCom

        Return pValidarASPX_DEFANAVWIN_CompletarLogin(TALNEREXAuth, Mensaje)

    End Function


    ''' <summary>
    ''' Passes the Windows identity to the external authenticator, whose Autenticar fills ValidUser;
    ''' a rejection goes to the error page through LogonFailed before any plan lookup.
    ''' </summary>
    Public Function ValidarASPX_DEFANAVWIN_(ByRef Mensaje As String) As Boolean
        Dim AuxUsername As String = String.Empty
        Mensaje = String.Empty

        Try

            Dim TALNEREXAuth As New cAutenticador_TALNEREX

            TALNEREXAuth.MiUser = Me.User.Identity.Name


            AuxUsername = Me.User.Identity.Name

            TALNEREXAuth.Pag = Me
            TALNEREXAuth.MiCom = CCom

            If Not TALNEREXAuth.Autenticar(Mensaje) Then
                LogonFailed(Mensaje)
                Return False
            End If

            Return pValidarASPX_DEFANAVWIN_CompletarLogin(TALNEREXAuth, Mensaje)

        Catch ex As Exception
            If Not TypeOf ex Is Threading.ThreadAbortException Then
                Mensaje += "ValidacionXWindows:Excepcion:" + ex.Message
                CCom.Log(cUtilLogin.GeneraTrazaLogin___(Me, "ValidacionXWindows", AuxUsername, Mensaje, cUtilLogin.eFormatoTraza.Ninguno), "LOGINERR", "", "")

                LogonFailed(Mensaje)
            End If
            Return False
        End Try

    End Function

    ''' <summary>
    ''' The first completion does not start the application, so the optional user update
    ''' (ASPX_DEFAUTOACT) runs before IniciarAplicacion. If the user is unknown and ASPX_DEFAUTOALTA
    ''' is enabled, the authenticator creates them and completion is tried again. Otherwise the
    ''' failure is logged and LogonFailed redirects.
    ''' </summary>
    Protected Function pValidarASPX_DEFANAVWIN_CompletarLogin(ByVal AutenticadorTALNEREX As cAutenticador_TALNEREX, ByRef Mensaje As String) As Boolean

        Dim Validado As Boolean
        Validado = pCompletarValidacionEnPlanXAlias_(AutenticadorTALNEREX.ValidUser, "ASPX_DEFANAVWIN", cUtilLogin.eFormatoTraza.Ninguno, False, True)

        Dim UsarSegundoLDAPAutoAlta As Boolean = CCom.Habilitado("ASPX_DEFAUTOALTA")
        Dim UsarSegundoLDAPAutoAct As Boolean = CCom.Habilitado("ASPX_DEFAUTOACT")


        If Validado Then
            If UsarSegundoLDAPAutoAct Then
                AutenticadorTALNEREX.ActualizarUsuario(Mensaje)
            End If
            IniciarAplicacion()
            Return True
        End If

        If UsarSegundoLDAPAutoAlta Then
            If AutenticadorTALNEREX.CrearUsuario(Mensaje) Then
                Validado = pCompletarValidacionEnPlanXAlias_(AutenticadorTALNEREX.ValidUser, "ASPX_DEFANAVWIN", cUtilLogin.eFormatoTraza.Ninguno, True, True)
                If Validado Then
                    IniciarAplicacion()
                    Return True
                End If
            End If
        End If

        Mensaje = Mensaje + CCom.GetWord(NOACCESOPLAN, Nothing) + " [" + AutenticadorTALNEREX.ValidUser + "] " + Mensaje
        If Info Then
            Mensaje += " Default.asp.ValidacionXWindows: " + Me.User.Identity.Name
        End If

        CCom.Log(cUtilLogin.GeneraTrazaLogin___(Me, "ValidacionXWindows", AutenticadorTALNEREX.ValidUser, Mensaje, cUtilLogin.eFormatoTraza.Ninguno), "LOGINERR", "", "")

        LogonFailed(Mensaje)
        Return False

    End Function

    ''' <summary>
    ''' The external authenticator checks user and password; its user-facing and trace errors are
    ''' logged separately and only the translated user-facing one is returned. On success the typed
    ''' user is completed as an alias, skipping the database password check.
    ''' </summary>
    Public Function ValidarASPX_DEFCALRETIA(ByRef Mensaje As String, ByVal Usuario As String, ByVal Password As String) As Boolean

        CCom.Log(cUtilLogin.GeneraTrazaLogin___(Me, "ASPX_DEFLCALRETIA", Usuario, "login", cUtilLogin.eFormatoTraza.Ninguno), "TRAZA", "", "")

        Dim Calretia_Auth As New cAutenticador_Calretia


        Calretia_Auth.MiCom = CCom

        If Not Calretia_Auth.Autenticar_(Usuario, Password, CCom, Request.ServerVariables, "PLANWEB", String.Empty, "PLANWEB.login") Then
            CCom.Log(cUtilLogin.GeneraTrazaLogin___(Me, "ASPX_DEFLCALRETIA", Usuario, Calretia_Auth.ErrorParaMostrarAlUsuario, cUtilLogin.eFormatoTraza.Ninguno), "LOGINERROR", "", "")
            CCom.Log(cUtilLogin.GeneraTrazaLogin___(Me, "ASPX_DEFLCALRETIA", Usuario, Calretia_Auth.ErrorParaTraza, cUtilLogin.eFormatoTraza.Ninguno), "LOGINERROR", "", "")

            Mensaje = CCom.GetWord(Calretia_Auth.ErrorParaMostrarAlUsuario, Nothing)
            Return False

        End If

        CCom.Log(cUtilLogin.GeneraTrazaLogin___(Me, "ASPX_DEFLCALRETIA", Usuario, "ok", cUtilLogin.eFormatoTraza.Ninguno), "LOGINOK", "", "")

        Return pCompletarValidacionEnPlanXAlias_(Usuario, "ASPX_DEFLCALRETIA", cUtilLogin.eFormatoTraza.Ninguno, True, True)

    End Function

    ''' <summary>
    ''' cAutenticadorReflection checks the pair; on failure its code and trace are logged and
    ''' Mensaje is not changed. Success completes the typed alias with the database password check
    ''' kept (last argument False), logged under ASPX_DEFLCALRETIA.
    ''' </summary>
    Public Function ValidarASPX_DEFCUSTOM(ByRef Mensaje As String, ByVal Usuario As String, ByVal Password As String) As Boolean

        CCom.Log(cUtilLogin.GeneraTrazaLogin___(Me, "ASPX_DEFCUSTOM", Usuario, "login", cUtilLogin.eFormatoTraza.Ninguno), "TRAZA", "", "")
        Dim Reflection_AuthWS As New cAutenticadorReflection(Request)

        Reflection_AuthWS.MiCom = CCom

        If Not Reflection_AuthWS.Autenticar_(Usuario, Password, CCom, Request.ServerVariables, "PLANWEB", String.Empty, "PLANWEB.login") Then
            CCom.Log(cUtilLogin.GeneraTrazaLogin___(Me, "ASPX_DEFCUSTOM", Usuario, Reflection_AuthWS.CodigoError, cUtilLogin.eFormatoTraza.Ninguno), "LOGINERROR", "", "")


            CCom.Log(cUtilLogin.GeneraTrazaLogin___(Me, "ASPX_DEFCUSTOM", Usuario, Reflection_AuthWS.Traza, cUtilLogin.eFormatoTraza.Ninguno), "LOGINERROR", "", "")

            Return False
        End If

        CCom.Log(cUtilLogin.GeneraTrazaLogin___(Me, "ASPX_DEFCUSTOM", Usuario, "ok", cUtilLogin.eFormatoTraza.Ninguno), "LOGINOK", "", "")

        Return pCompletarValidacionEnPlanXAlias_(Usuario, "ASPX_DEFLCALRETIA", cUtilLogin.eFormatoTraza.Ninguno, True, False)

    End Function

    ''' <summary>
    ''' Common failure exit: the session is emptied first, then the translated message either goes
    ''' to the error page through MensajeRedirect (the default) or, with NewPag False, is alerted
    ''' within this page when not empty. Exceptions are swallowed; a ThreadAbortException from the
    ''' redirect is raised again by the runtime at the end of the Catch, so the request still ends.
    ''' </summary>
    Public Sub LogonFailed(ByVal Mensaje As String, Optional ByVal NewPag As Boolean = True)

        If Not Session Is Nothing Then
            Session.Clear()
        End If

        Try
            If NewPag Then
                MensajeRedirect(CCom.GetWord(Mensaje, Nothing), Response, Session, "", True, 0, False)

            Else
                If cUtilCadena.IsNotNull(Mensaje) Then LogErrorYAlert(Me, CCom.GetWord(Mensaje, Nothing), CCom, String.Empty, Me.Page, "MyBody")

            End If


        Catch ex As Exception
            Dim auxcont As Integer

            auxcont = 1

        End Try


    End Sub
    ''' <summary>
    ''' Manipula la configuración que se ofrece al usuario (archivo Default.aspx)
    ''' </summary>
    Public Sub PresentacionPagina()

        ' Applies configuration to the form; without an area nothing can be configured, so the
        ' page keeps its markup defaults.
        If CCom Is Nothing Then
            Exit Sub
        End If


        CargaHojaDeEstilos(Me, CCom)

        txtTitulo.InnerText = CCom.GetWord("¬Iniciar sesión", Nothing)
        ButtonAceptarLogin.Text = CCom.GetWord("¬Aceptar", Nothing)
        txtUsuario.InnerText = CCom.GetWord("¬Usuario", Nothing)
        txtPassword.InnerText = CCom.GetWord("¬Password", Nothing)
        lblRecordar.InnerText = CCom.GetWord("¬Recordar", Nothing)

        VTextBoxUser.CssClass = " form-control PWTextBox "
        VTextBoxPass.CssClass = " form-control PWTextBox "
        ButtonAceptarLogin.CssClass = " btn btn-default PWButton "

        ' Adds a waiting class on the client as soon as the button is pressed.
        ButtonAceptarLogin.OnClientClick = "document.body.classList.add('LoginWait');"

        VTextBoxUser.Attributes("autocomplete") = "off"
        ' "new-password" asks browsers not to fill the stored password, which the all-asterisk
        ' check in the button handler would refuse anyway.
        VTextBoxPass.Attributes("autocomplete") = "new-password"

        ' Remember-me is offered only outside selector mode, when LOGIN_RECORDARPASSWORD_MOSTRAR
        ' is on and one of the two form-login modes is enabled; Page_Load reads this visibility to
        ' decide whether to try the PWL cookie.
        pnlRecordar.Visible = Not LugarAccesoVariable AndAlso CCom.Habilitado("LOGIN_RECORDARPASSWORD_MOSTRAR") AndAlso (CCom.Habilitado("ASPX_DEFAULT_PLAN_ALIAS") OrElse CCom.Habilitado("ASPX_DEFAULT"))

        ' Lengths come from the cLogin helper; CustomValidatorU enforces the same user limit on
        ' the server.
        VTextBoxPass.MaxLength = PAux.Log.MaxCharPassWord
        VTextBoxUser.MaxLength = PAux.Log.MaxCharLogin

        If CCom.Habilitado("ASPX_DEFAULTNEW") Then

            Dim AuxAdLinkLiOut As HtmlGenericControl

            AuxAdLinkLiOut = New HtmlGenericControl("li")

            Dim Link_ As New LinkButton
            Link_.Text = CCom.GetWord("¬Modificar Password", Nothing)
            Link_.CssClass = " text-links PWLink "
            ' The handler is attached on every request because this method runs in each Page_Load,
            ' which lets the postback event reach ModificarPassword_Click.
            AddHandler Link_.Click, AddressOf Me.ModificarPassword_Click
            AuxAdLinkLiOut.Controls.Add(Link_)
            Aditional_Links.Controls.Add(AuxAdLinkLiOut)

        End If
        If CCom.Habilitado("ASPX_RESTABLECERPASSWORD") Then
            Dim AuxAdLink As HtmlGenericControl
            Dim AuxAdLinkLiOut As HtmlGenericControl
            AuxAdLinkLiOut = New HtmlGenericControl("li")
            AuxAdLink = New HtmlGenericControl("a")
            AuxAdLink.InnerText = CCom.GetWord("¬¿Olvidó su contraseña?", Nothing)
            AuxAdLink.Attributes("class") = " text-links PWLink "
            ' With app "X" the link becomes "./defforgot.aspx?app=X"; without it, plain
            ' "./defforgot.aspx".
            AuxAdLink.Attributes("href") = CStr("./defforgot.aspx" & IIf(cUtilCadena.IsNull(RkeyApp), String.Empty, "?app=" + RkeyApp))
            AuxAdLinkLiOut.Controls.Add(AuxAdLink)
            Aditional_Links.Controls.Add(AuxAdLinkLiOut)
        End If

        cUtilMisc.Habilitar_HTTPHEADERS_ViewPort(Me, CCom)

        If CCom.Habilitado("LOGIN_TXTTITULO") Then TituloLogin = CCom.GetWord(CCom.Get_ConfigValue2("LOGIN_TXTTITULO"), Nothing)
        If CCom.Habilitado("LOGIN_TXTSUBTITULO") Then SubTituloLogin = CCom.GetWord(CCom.Get_ConfigValue2("LOGIN_TXTSUBTITULO"), Nothing)
        If CCom.Habilitado("LOGIN_TXTTEXTOBIENVENIDA") Then MensajeLogin = CCom.GetWord(CCom.Get_ConfigValue2("LOGIN_TXTTEXTOBIENVENIDA"), Nothing)
        If CCom.Habilitado("LOGIN_TXTPIEDEPAGINA") Then PieDePaginaLogin = CCom.GetWord(CCom.Get_ConfigValue2("LOGIN_TXTPIEDEPAGINA"), Nothing)
        If CCom.Habilitado("LOGIN_TXTINFO") Then LeyendaLogin = CCom.GetWord(CCom.Get_ConfigValue2("LOGIN_TXTINFO"), Nothing)


        ' "&nbsp" keeps the title blocks from collapsing when no text is configured.
        TituloLogin = CStr(IIf(cUtilCadena.IsNull(TituloLogin), "&nbsp", TituloLogin))
        SubTituloLogin = CStr(IIf(cUtilCadena.IsNull(SubTituloLogin), "&nbsp", SubTituloLogin))

        'Objeto:de la aplicacion
        If CCom.Habilitado("CONFIG_LOGO_PAGLOGIN") Then
            Dim Logobase As String = CCom.Get_ConfigValue2("CONFIG_LOGO_PAGLOGIN")
            ' The configured value is resolved to a URL; an empty result hides the logo while
            ' keeping its space.
            Logobase = _Apunte.cAppIco.UrlIcoXUrlConfig(Logobase, CCom)


            If cUtilCadena.IsNull(Logobase) Then
                PWDefault_Logo.Style("visibility") = "hidden"

            Else
                PWDefault_Logo.Src = Logobase
                PWDefault_Logo.Attributes.Remove("class")
            End If
        End If


        cUtilMisc.Comprobar_NOIFRAME(CCom, Me)

        Me.Header.Title = cUtilMisc.CalcularTituloDePagina(CCom, "¬Iniciar sesión")
    End Sub


#Region "Paginas accesorias"


    ''' <summary>
    ''' Sends the user to DefaultNew.aspx keeping the "app" query value, e.g.
    ''' "./DefaultNew.aspx?app=X".
    ''' </summary>
    Protected Sub ModificarPassword_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim AliasAux As String = String.Empty
        Dim AuxUsername As String = String.Empty
        Try
            If CCom.Habilitado("ASPX_DEFAULTNEW") Then
                Response.Redirect(CStr("./DefaultNew.aspx" & IIf(cUtilCadena.IsNull(RkeyApp), String.Empty, "?app=" + RkeyApp)), True)
            End If

        Catch ex As Exception

            CCom.Log(cUtilLogin.GeneraTrazaLogin___(Me, "ModificarPassword", AuxUsername, ex.Message + " ¬Usuario ha sido bloqueado", cUtilLogin.eFormatoTraza.ADINF), "LOGINERR", "", "")
            Mensaje = Mensaje + CCom.GetWord("¬Error de autenticación. El usuario no tiene acceso a la aplicación", Nothing)
            PWDefault_DivMensajeError.InnerText = Mensaje
        End Try
    End Sub

    ''' <summary>
    ''' Last step of every successful login. It copies the selector flag onto the area and runs
    ''' cUtilMisc.IniciarApliacion, whose failure redirects back to Default.aspx. Then come optional
    ''' debug and developer helpers, then either the token's action or the target URL: RedirectTo if
    ''' set, else CONFIG_PAGINA_DE_INICIO with "./WFInicioform.aspx" as default. The target is
    ''' registered for credential control and opened in a new window or reached by redirect.
    ''' </summary>
    Public Sub IniciarAplicacion()
        Dim MensajeUser1 As String = String.Empty


        CCom.LugarAccesoVariable = LugarAccesoVariable

        If Not cUtilMisc.IniciarApliacion(Me, CCom, MensajeUser1) Then

            MensajeRedirect(MensajeUser1, Response, Session, "Default.aspx", True, 0, False)

        End If

        Dim ps_DBD As String
        ps_DBD = Request.QueryString("DBD")
        ' DBD=1 in the query, or selector mode, enables the extras below.
        If ps_DBD = "1" Or LugarAccesoVariable Then
            Dim SeHaAdmitido As Boolean = False


            ' Database timing debug needs CONFIG_DEBUG plus either a super-administrator or
            ' selector mode; the threshold is CONFIG_DEBUG's numeric value, 500 by default.
            If CCom.Habilitado("CONFIG_DEBUG") Then
                If CCom.SUPERADMINISTRADOR Then
                    SeHaAdmitido = True
                ElseIf LugarAccesoVariable Then
                    SeHaAdmitido = True
                End If


                If SeHaAdmitido Then
                    Dim Timer As Integer
                    Timer = CInt(CCom.Get_ConfigValue2LongValue("CONFIG_DEBUG", 500))

                    Dim AuxDEBUG As New cDebugBd(Timer)
                    CCom.BaseDatos.debug = AuxDEBUG

                End If

            End If

            If CCom.Habilitado("CONFIG_DESARROLLO") And LugarAccesoVariable Then
                CCom.MiDesarrollador = New _Apunte.cDesarrolladorXDefecto(CCom)
            End If

        End If

        Dim Urlaacceder As String
        Urlaacceder = String.Empty


        If ConToken Then

            ' A token bound to a contract may only be used by that contract's employee; a mismatch
            ' goes to the error page.
            If Not cUtilCadena.IsNull(PAux.pToken.Contrato) Then
                If PAux.pToken.Contrato <> CCom.MiContratoId.ToString Then
                    MensajeRedirect("¬TOKENCONTROL Acceso no permitido", Response, Session, "Default.aspx", True, 0, True)
                End If
            End If
            CCom.MiToken = PAux.pToken.ClaveToken
            PAux.pToken.MiCom = CCom
            ' The token's own connection is reopened if it is not open before its use is recorded.
            If PAux.pToken.BaseDatos.Estado <> ConnectionState.Open Then PAux.pToken.BaseDatos.ReAbrir()
            PAux.pToken.SetUsoToken()


            CCom.Log(cUtilLogin.GeneraTrazaLogin___(Me, "ValidacionXToken:" + PAux.pToken.ClaveToken, CCom.MiEmpleadoObject.NbAlias, MensajeUser1, cUtilLogin.eFormatoTraza.Ninguno), "LOGINOK", "", "")

            ' A successful token action has already produced the response, so nothing else runs.
            If PAux.pToken.EjecutarAccionToken(MensajeUser1, Me) Then
                Exit Sub
            Else
                MensajeRedirect(MensajeUser1, Response, Session, "Default.aspx", True, 0, False)
            End If

        Else 'If ConToken Then


            If RedireccionarInicio Then
                Urlaacceder = PAux.Log.RedirectTo
            Else
                Urlaacceder = CCom.Get_ConfigValue2String("CONFIG_PAGINA_DE_INICIO", "./WFInicioform.aspx")
            End If

        End If


        CCom.AniadirURLHabitualParaControlDeCredenciales(Urlaacceder)

        Dim MiAplicacion As String = CCom.Get_ConfigValue2("CONFIG_NOMBRE_DE_APLICACION")
        If CCom.Habilitado("CONFIG_ABRIR_APLICACION_EN_NUEVA_VENTANA") Then


            Call _Comunes.cUtilMisc.AbrirVentanaCapada2_Concredencial(CCom, Me, Urlaacceder, CStr(IIf(MiAplicacion = "", "Plan", MiAplicacion)), "status=0,width=1000,height=800 ")

            form1.Style("display") = "none"
            DivLogueado.Style("display") = "block"
            DivLogueado.InnerHtml = cUtilCadena.Str2InnerHtmlEncode(CCom.GetWord("¬Se ha identificado correctamente en la aplicación", Nothing))

        Else
            Try
                ' Redirecting without ending the response, then calling CompleteRequest, avoids a
                ' ThreadAbortException, so the validators that called this still reach their
                ' Return True.
                Response.Redirect(Urlaacceder, False)
                Context.ApplicationInstance.CompleteRequest()
            Catch ex As Exception

            End Try
        End If


    End Sub

    ''' <summary>
    ''' Stores "user&amp;password" encrypted in the PWL cookie that Page_Load reads back.
    ''' LOGIN_RECORDARPASSWORD_MINUTOS must parse as a Double, which goes straight into
    ''' cUtilCookies.MinutosDeVida; otherwise an exception naming the option and its value is
    ''' thrown, and the calling validator's Catch turns it into a failed login.
    ''' </summary>
    Private Sub _escribirCookieLogin(ByVal usuario As String, ByVal clave As String)
        Dim valor As String = CCom.Get_ConfigValue2("LOGIN_RECORDARPASSWORD_MINUTOS")
        If Double.TryParse(valor, cUtilCookies.MinutosDeVida) Then
            cUtilCookies.Escribir("PWL", cUtilCrypto.Encrypt(usuario & "&" & clave, "CHANGE_ME_LOGIN_PASSPHRASE", "CHANGE_ME_LOGIN_SALT", 2, "CHANGE_ME_LOGIV1", _UtilCr.cUtilCr.KeysizeValue.n2048, ""))
        Else
            Throw New Exception("Se estableció un valor incorrecto en una opción de configuración (se esperaba un tipo Double). Nombre de la opción: """ + "LOGIN_RECORDARPASSWORD_MINUTOS" + """. Valor configurado: """ + valor + """.")
        End If

    End Sub

    ''' <summary>
    ''' Same scheme for "user&amp;key" in the PWL3 cookie; it is called from the button handler
    ''' outside any Try, so a bad minutes value propagates from the click.
    ''' </summary>
    Private Sub _escribirCookieAplicacion(ByVal usuario As String, ByVal valorApp As String)
        Dim valor As String = CCom.Get_ConfigValue2("LOGIN_RECORDARPASSWORD_MINUTOS")
        If Double.TryParse(valor, cUtilCookies.MinutosDeVida) Then
            cUtilCookies.Escribir("PWL3", cUtilCrypto.Encrypt(usuario & "&" & valorApp, "CHANGE_ME_APP_PASSPHRASE", "CHANGE_ME_APP_SALT", 2, "CHANGE_ME_APPIV1", _UtilCr.cUtilCr.KeysizeValue.n2048, ""))
        Else
            Throw New Exception("Se estableció un valor incorrecto en una opción de configuración (se esperaba un tipo Double). Nombre de la opción: """ + "LOGIN_RECORDARPASSWORD_MINUTOS" + """. Valor configurado: """ + valor + """.")
        End If

    End Sub


    ''' <summary>
    ''' Name used in login traces: "OK" with no area, the DNI when no employee is loaded, otherwise
    ''' the full name, falling back to "OK" when that is empty or reading it throws.
    ''' </summary>
    Protected Function pGetNameInLoginOK(ByVal aCom As _Apunte.cComunArea) As String
        If aCom Is Nothing Then
            Return "OK"
        ElseIf aCom.MiEmpleadoObject Is Nothing Then
            Return CStr(aCom.MiDNI)
        End If


        Try
            Dim NombreCompleto As String
            NombreCompleto = aCom.MiEmpleadoObject.NombreCompleto


            Return CStr(IIf(cUtilCadena.IsNull(NombreCompleto), "OK", NombreCompleto))

        Catch ex As Exception
            Return "OK"
        End Try

    End Function

    ''' <summary>
    ''' Server check of the user box: text longer than MaxCharLogin fails with "Error de formato".
    ''' With LOGIN_CARACTERESVALIDOS each character of the trimmed, lowercased value must be in the
    ''' configured set (by default letters, digits and ".-_@#"), so "User.1" passes and "user 1"
    ''' fails on the space.
    ''' </summary>
    Protected Sub CustomValidatorU_ServerValidate(ByVal source As Object, ByVal args As System.Web.UI.WebControls.ServerValidateEventArgs) Handles CustomValidatorU.ServerValidate
        Dim mxlen As Integer = PAux.Log.MaxCharLogin
        Dim AuxValue As String
        AuxValue = args.Value

        If cUtilCadena.IsNull(AuxValue) Then AuxValue = String.Empty

        If AuxValue.Length > PAux.Log.MaxCharLogin Then
            CustomValidatorU_ServerNoTValid("¬Error de formato", args)
        Else

            If CCom.Habilitado("LOGIN_CARACTERESVALIDOS") Then
                Dim CaracteresValidos As String
                CaracteresValidos = CCom.Get_ConfigValue2String("LOGIN_CARACTERESVALIDOS", "1234567890abcçdefghijklmnñopqrstuvwxyz.-_@#")
                ' An empty configured set becomes the text "16", which allows only the characters
                ' "1" and "6".
                If cUtilCadena.IsNull(CaracteresValidos) Then CaracteresValidos = CStr(16)


                Dim AuxValueL As String
                AuxValueL = AuxValue.ToLower.Trim

                For Caracter As Integer = 0 To AuxValueL.Length - 1
                    If CaracteresValidos.IndexOf(AuxValueL(Caracter)) < 0 Then
                        CustomValidatorU_ServerNoTValid("¬Caracteres no válidos", args)
                        Exit Sub
                    End If
                Next
            End If


            ' Hides a message left visible by an earlier failure.
            CustomValidatorU.Style("display") = "none"
            args.IsValid = True
        End If
    End Sub

    ''' <summary>
    ''' Marks the value invalid and shows the translated message centred under the box.
    ''' </summary>
    Private Sub CustomValidatorU_ServerNoTValid(ByVal ErrMsj As String, ByRef args As System.Web.UI.WebControls.ServerValidateEventArgs)
        args.IsValid = False
        CustomValidatorU.ErrorMessage = CCom.GetWord(ErrMsj, Nothing)
        CustomValidatorU.Style("display") = "block"
        CustomValidatorU.Style("margin") = "auto"
        CustomValidatorU.Style("text-align") = "center"
        CustomValidatorU.Style("width") = "100%"
    End Sub

    ''' <summary>
    ''' With LOGIN_ENCRIPTARPASSWORD, adds two scripts once each (FindControl on their IDs prevents
    ''' duplicates). On change the password is base64-encoded with btoa into HTextBoxPass and
    ''' replaced by as many asterisks (new Array(n+1).join('*') yields n); the user's value is
    ''' copied encoded into HTextBoxUser on load and on change. btoa only accepts characters up to
    ''' U+00FF, matching the ISO-8859-1 decoding on the server.
    ''' </summary>
    Protected Sub OfuscarPasswordPassword()

        If Not CCom.Habilitado("LOGIN_ENCRIPTARPASSWORD") Then
            Exit Sub
        End If

        Dim OFJS As String

        If Me.Page.FindControl("DefaultTextBoxPass") Is Nothing Then
            OFJS = "$('#VTextBoxPass').change(function(){var auxL=$('#VTextBoxPass').val().length; $('#HTextBoxPass').val(btoa($('#VTextBoxPass').val()));this.value=new Array(auxL+1).join('*');});"
            Me.Page.Controls.Add(_Comunes.cUtilMisc.fAux_Script(OFJS, "DefaultTextBoxPass"))
        End If

        If Me.Page.FindControl("EnctTxtUser") Is Nothing Then
            OFJS = "$(document).ready(function(){$('#HTextBoxUser').val(btoa($('#VTextBoxUser').val()));});$('#VTextBoxUser').change(function(){$('#HTextBoxUser').val(btoa($('#VTextBoxUser').val()));});"
            Me.Page.Controls.Add(_Comunes.cUtilMisc.fAux_Script(OFJS, "EnctTxtUser"))
        End If


    End Sub

    Private Sub ButtonAceptarLogin_Load(sender As Object, e As EventArgs) Handles ButtonAceptarLogin.Load



    End Sub


#End Region
End Class
