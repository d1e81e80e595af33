' Serves a password-change form for a login state that an earlier page left in session under
' "Default_Login"; without that state the page marks itself hidden and redirects with a message.
' Page_Load restores the state, picks the access mode through ComprobarPermisoDeAcceso and fills
' texts and limits, while Page_Unload writes the state back to session on every request. On submit
' the server validator checks the user name, DarDeAltaPassword_pre checks the fields,
' ModificarPassword routes by mode to AuxModificarPasswordPlan, and on success IniciarAplicacion
' opens or redirects to the configured start page. With LOGIN_ENCRIPTARPASSWORD enabled, injected
' script copies each typed password into a hidden field as base64 and leaves asterisks in the
' visible box.
Imports System
Imports System.Data
Imports System.Configuration
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Web.HttpContext

Imports _Comunes
Imports _Apunte
Imports _UtilWS

Partial Public Class DefaultNew
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Replaced in Page_Load by the object stored in session; its pb_Com, Log and pToken back pCom,
    ''' BD and pLog and the token handling below.
    ''' </summary>
    Private PAux As New cDefaultAux_
    ''' <summary>
    ''' Access mode: ComprobarPermisoDeAcceso overwrites it, ModificarPassword dispatches on it, and
    ''' Page_Load uses it to decide first-time mode.
    ''' </summary>
    Private TipoVal As String = "ASPX_DEFAULT"
    Private MiURLBase As String = String.Empty

    ''' <summary>
    ''' When False, Page_LoadComplete redirects with a message and the validator and click handlers
    ''' do nothing.
    ''' </summary>
    Private pEsVisible As Boolean = True
    Private pMensaje As String = String.Empty
    ''' <summary>
    ''' True when the login has no password yet; the old-password row is then hidden and not
    ''' required by DarDeAltaPassword_pre.
    ''' </summary>
    Private pPorPrimeraVez As Boolean = False
#Region "Propiedades_Apunte"
    ''' <summary>
    ''' Filled by PresentacionPagina only when the matching LOGIN_TXT* key is enabled; empty title,
    ''' subtitle and footer end up as "&amp;nbsp".
    ''' </summary>
    Public PieDePaginaLogin As String = String.Empty
    Public InstruccionesDeCambioPassword As String = String.Empty
    Public MensajeLogin As String = String.Empty
    Public SubTituloLogin As String = String.Empty
    Public TituloLogin As String = String.Empty
    '..B20170927 
    Public FormatoDeTraza As cUtilLogin.eFormatoTraza
    '..F20170927 
#End Region
    Public ReadOnly Property pCom() As _Apunte.cComunArea
        Get
            Return PAux.pb_Com
        End Get
    End Property
    Protected ReadOnly Property CCom() As _Apunte.cComunArea
        Get
            Return pCom
        End Get
    End Property
    Public ReadOnly Property BD() As _Comunes.cbasedatos
        Get
            ' Gives Nothing instead of failing when there is no common area, so the check in
            ' Page_Load can test it.
            If Not PAux.pb_Com Is Nothing Then
                Return PAux.pb_Com.BaseDatos
            Else
                Return Nothing
            End If
        End Get
    End Property
    Public ReadOnly Property pLog() As _Apunte.cLogin
        Get
            Return PAux.Log
        End Get
    End Property
    Private RkeyApp As String = String.Empty
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            ' RkeyApp keeps the "app" query value so IniciarAplicacion can send a failure back to
            ' Default.aspx with the same parameter.
            MiURLBase = cUtilLogin.UrlBase(Request, "DefaultNew.aspx")
            RkeyApp = IIf(Request.QueryString("app") Is Nothing, Nothing, Request.QueryString("app"))
            ' A message left in session by an earlier redirect is shown once, as an alert and in
            ' the error div, then removed so a reload does not repeat it.
            Dim strUltimoMensaje As String = Session("UltimoMensaje")
            If Not cUtilCadena.IsNull(strUltimoMensaje) Then
                MyBody.Attributes("onload") = " alert('" & cUtilMisc.Cadena2Alert(strUltimoMensaje) & "');"
                PWDefault_DivMensajeError.InnerText = strUltimoMensaje
                Session.Remove("UltimoMensaje")
                strUltimoMensaje = String.Empty
            Else
                MyBody.Attributes.Remove("onload")
            End If
            ' A missing or expired session entry casts to Nothing, which hides the page below.
            PAux = CType(Session("Default_Login"), cDefaultAux_)

            If PAux Is Nothing Then
                pEsVisible = False
                Exit Sub
            End If
            If PAux.pb_Com Is Nothing Then
                pEsVisible = False
                Exit Sub
            End If
            If PAux.Log Is Nothing Then
                ' The login object is created on first use and then survives in session through
                ' Page_Unload.
                PAux.Log = New cLogin(pCom, Request)
            End If
            ' Ties the stored login object to the common area of the current request before it is
            ' used.
            pLog.cCom = pCom
            ' Runs before ComprobarPermisoDeAcceso and PresentacionPagina, which both query pCom.
            BD.ReAbrir()
            cUtilMisc.CargarJquery(pCom, Page)
            ' Besides granting access, this call sets TipoVal, which later decides how the
            ' password is changed.
            If Not ComprobarPermisoDeAcceso() Then
                pEsVisible = False
                pMensaje = pCom.GetWord("¬El recurso al que intenta acceder no se encuentra o está deshabilitado")
                PWDefault_DivMensajeError.InnerText = pMensaje
                Exit Sub
            End If
            If pLog Is Nothing Or BD Is Nothing Then
                PAux.Log = New cLogin(pCom, Request)
            End If
            ' On a forced change the user name is the last login, locked in the box;
            ' DarDeAltaPassword_pre also takes Ultimo_Login and ignores the box then.
            If PAux.Log.ForzarCambioPassword Then
                TextBoxUser.ReadOnly = True
                TextBoxUser.Text = pLog.Ultimo_Login
                TextBoxUser.CssClass = " form-control PWTextBox  PWTextBoxDisabled "
            Else
                TextBoxUser.ReadOnly = False
                TextBoxUser.CssClass = " form-control PWTextBox "
            End If
            PresentacionPagina()
            ' VB gives And priority over Or, so this reads as "no password yet" under either of
            ' the two modes.
            If pLog.SinPassWord And TipoVal = "ASPX_DEFAULT" Or
                pLog.SinPassWord And TipoVal = "ASPX_DEFAULT_PLAN_ALIAS" Then
                pPorPrimeraVez = True
                form_login_password.Style("display") = "none"
            End If
            '.B20170927 
            OfuscarPasswordPassword()
            '..F20170927 
        Catch ex As Exception
            ' Any failure while loading sends the user away with the exception message.
            cUtilMisc.MensajeRedirect(ex, Response, Session)
        End Try
    End Sub

    Protected Sub Page_LoadComplete(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LoadComplete
        ' If pCom itself is Nothing, GetWord throws and the catch falls back to a fixed text.
        If pEsVisible = False Then
            Try
                Dim MensajeNoEncontrado As String = pCom.GetWord("¬El recurso al que intenta acceder no se encuentra o está deshabilitado")
                cUtilMisc.MensajeRedirect(MensajeNoEncontrado, Response, Session)
            Catch
                Dim MensajeNoPermitido As String = "Error:Acceso no permitido"
                cUtilMisc.MensajeRedirect(MensajeNoPermitido, Response, Session)
            End Try
        End If
    End Sub

    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Unload
        ' Saves the context each request, including a Log created above; after an early exit with
        ' no session state it stores Nothing.
        Session.Add("Default_Login", PAux)
        cUtilMisc.SalirDeLaPagina(PAux?.pb_Com, Session)
    End Sub

    ''' <summary>
    ''' Sets labels, field limits and configurable texts; does nothing without a common area.
    ''' </summary>
    Public Sub PresentacionPagina()
        If pCom Is Nothing Then Exit Sub
        ' B2146
        '.B20220124 
        cUtilMisc.CargaHojaDeEstilos(Me, pCom)
        '..F20220124
        txtTitulo.InnerText = pCom.GetWord("¬Cambiar Password")
        ButtonAceptarLogin.Text = pCom.GetWord("¬Aceptar")
        txtUsuario.InnerText = pCom.GetWord("¬Usuario")
        txtPassword.InnerText = pCom.GetWord("¬Password")
        txtNewPassword.InnerText = pCom.GetWord("¬Nueva Password")
        txtConfirmNewPassword.InnerText = pCom.GetWord("¬Confirmar password")

        ' Box lengths come from the login configuration, so over-long input is cut by the browser
        ' before server checks.
        VTextBoxPass.MaxLength = PAux.Log.MaxCharPassWord
        VTextBoxOldPass.MaxLength = PAux.Log.MaxCharPassWord
        VTextBoxPassConfirm.MaxLength = PAux.Log.MaxCharPassWord
        TextBoxUser.MaxLength = PAux.Log.MaxCharLogin

        '.B20170927 
        VTextBoxPass.Attributes("autocomplete") = "new-password"
        VTextBoxOldPass.Attributes("autocomplete") = "new-password"
        VTextBoxPassConfirm.Attributes("autocomplete") = "new-password"
        '..F20170927 
        cUtilMisc.Habilitar_HTTPHEADERS_ViewPort(Me, pCom)

        '...B20150219
        If pCom.Habilitado("LOGIN_TXTTITULO") Then
            ' The config value is itself a text key that GetWord translates.
            TituloLogin = pCom.GetWord(pCom.Get_ConfigValue2("LOGIN_TXTTITULO"))
        End If
        If pCom.Habilitado("LOGIN_TXTSUBTITULO") Then
            SubTituloLogin = pCom.GetWord(pCom.Get_ConfigValue2("LOGIN_TXTSUBTITULO"))
        End If
        If pCom.Habilitado("LOGIN_TXTTEXTOBIENVENIDA") Then
            MensajeLogin = pCom.GetWord(pCom.Get_ConfigValue2("LOGIN_TXTTEXTOBIENVENIDA"))
        End If
        If pCom.Habilitado("LOGIN_TXTPIEDEPAGINA") Then
            PieDePaginaLogin = pCom.GetWord(pCom.Get_ConfigValue2("LOGIN_TXTPIEDEPAGINA"))
        End If
        If pCom.Habilitado("LOGIN_TXTCAMBIOPASSWORD") Then
            InstruccionesDeCambioPassword = pCom.GetWord(pCom.Get_ConfigValue2("LOGIN_TXTCAMBIOPASSWORD"))
        Else
            ' Without configured instructions the password-reset container is hidden.
            contlegReestablecerpassword.Style("display") = "none"
        End If
        ' An empty text is replaced by the "&nbsp" entity text so the element is not rendered
        ' empty.
        TituloLogin = IIf(cUtilCadena.IsNull(TituloLogin), "&nbsp", TituloLogin)
        SubTituloLogin = IIf(cUtilCadena.IsNull(SubTituloLogin), "&nbsp", SubTituloLogin)
        PieDePaginaLogin = IIf(cUtilCadena.IsNull(PieDePaginaLogin), "&nbsp", PieDePaginaLogin)
        Dim IcoLogoPagLogin As String
        ' When enabled but resolving to an empty URL the logo is hidden while keeping its space;
        ' when not enabled the markup logo stays.
        If pCom.Habilitado("CONFIG_LOGO_PAGLOGIN") Then
            IcoLogoPagLogin = pCom.Get_ConfigValue2("CONFIG_LOGO_PAGLOGIN")
            IcoLogoPagLogin = cAppIco.UrlIcoXUrlConfig(IcoLogoPagLogin, pCom)
            If cUtilCadena.IsNull(IcoLogoPagLogin) Then
                PWDefault_Logo.Style("visibility") = "hidden"
            Else
                PWDefault_Logo.Src = IcoLogoPagLogin
                PWDefault_Logo.Attributes.Remove("class")
            End If
        End If

        cUtilMisc.Comprobar_NOIFRAME(pCom, Me)
        Header.Title = cUtilMisc.CalcularTituloDePagina(CCom, "¬Cambiar Password")
        '...F20150219
    End Sub

    ''' <summary>
    ''' Chooses the access mode only when the "config_tipo_acceso" app setting is empty; otherwise
    ''' access is refused. Rules run in order and the first match wins: SSO-in-memory token, forced
    ''' change, or ASPX_DEFAULTNEW, each with ASPX_DEFAULT_PLAN_ALIAS enabled, give the alias mode.
    ''' For example ASPX_DEFAULTNEW and ASPX_DEFAULT on, the alias key off and none of the three
    ''' LDAP/NV keys on gives "ASPX_DEFAULT". Any exception also refuses access.
    ''' </summary>
    Private Function ComprobarPermisoDeAcceso() As Boolean
        Try
            ComprobarPermisoDeAcceso = False
            TipoVal = System.Configuration.ConfigurationManager.AppSettings("config_tipo_acceso")
            If cUtilCadena.IsNull(TipoVal) Then
                If Not PAux.pToken Is Nothing Then
                    If (PAux.pToken.Autenticar = cToken.TiposDeAutenticacion.TokenJusifiedBySSOinMemory) AndAlso pCom.Habilitado("ASPX_DEFAULT_PLAN_ALIAS") Then
                        TipoVal = "ASPX_DEFAULT_PLAN_ALIAS"
                        ComprobarPermisoDeAcceso = True
                        Exit Function
                    End If
                End If
                ' VB And does not short-circuit, so both conditions are evaluated here.
                If PAux.Log.ForzarCambioPassword And pCom.Habilitado("ASPX_DEFAULT_PLAN_ALIAS") Then
                    TipoVal = "ASPX_DEFAULT_PLAN_ALIAS"
                    ComprobarPermisoDeAcceso = True
                    Exit Function
                End If
                If pCom.Habilitado("ASPX_DEFAULTNEW") And pCom.Habilitado("ASPX_DEFAULT_PLAN_ALIAS") Then
                    TipoVal = "ASPX_DEFAULT_PLAN_ALIAS"
                    ComprobarPermisoDeAcceso = True
                    Exit Function
                End If
                If (pCom.Habilitado("ASPX_DEFAULTNEW") And pCom.Habilitado("ASPX_DEFAULT")) And ((Not pCom.Habilitado("ASPX_DEFMEDIATALDAP")) And (Not pCom.Habilitado("ASPX_DEFNVMODE")) And (Not pCom.Habilitado("ASPX_DEFUFLDAP"))) Then
                    TipoVal = "ASPX_DEFAULT"
                    ComprobarPermisoDeAcceso = True
                    Exit Function
                End If
            End If
            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function

    Protected Sub ButtonAceptarLogin_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonAceptarLogin.Click
        ' A page that is not shown, e.g. with no login state, or a failure in CustomValidatorU
        ' (length or characters) stops the change here.
        If Not pEsVisible OrElse Page.IsValid = False Then Exit Sub
        DarDeAltaPassword_pre()

    End Sub

    Public Function DarDeAltaPassword_pre() As Boolean
        ' Runs the checks in order: user, old password unless first time, new password,
        ' confirmation, minimum length, complexity; each failure writes the error div and returns
        ' False, most also logging a NEWPASSERR trace.
        Dim user As String = IIf(pLog.ForzarCambioPassword, pLog.Ultimo_Login, TextBoxUser.Text.Trim)
        Dim oldpass As String = VTextBoxOldPass.Text.Trim
        Dim newpass As String = VTextBoxPass.Text.Trim
        Dim confirmpassword As String = VTextBoxPassConfirm.Text.Trim
        '.B20170927 
        If CCom.Habilitado("LOGIN_ENCRIPTARPASSWORD") Then
            ' Asterisks with no hidden value mean the browser filled the box without the change
            ' script running.
            If pDetectarAutocomplete() Then
                PWDefault_DivMensajeError.InnerText = CCom.GetWord("[%¬El auto-completado de contraseñas no esta permitido%]. [%¬Escriba manualmente su contraseña e inténtelo de nuevo%]")
                Return False
            End If
            'leer las variables Hidden
            Dim ByteDesencriptado() As Byte
            ByteDesencriptado = Convert.FromBase64String(HTextBoxOldPass.Value)
            oldpass = System.Text.Encoding.GetEncoding("iso-8859-1").GetString(ByteDesencriptado)
            ' Each hidden field is emptied once read so the rendered page does not send the value
            ' back.
            HTextBoxOldPass.Value = String.Empty

            ByteDesencriptado = Convert.FromBase64String(HTextBoxPass.Value)
            newpass = System.Text.Encoding.GetEncoding("iso-8859-1").GetString(ByteDesencriptado)
            HTextBoxPass.Value = String.Empty

            ByteDesencriptado = Convert.FromBase64String(HTextBoxPassConfirm.Value)
            confirmpassword = System.Text.Encoding.GetEncoding("iso-8859-1").GetString(ByteDesencriptado)
            HTextBoxPassConfirm.Value = String.Empty
        End If
        '..F20170927 
        If user = String.Empty Then
            pCom.Log(cUtilLogin.GeneraTrazaLogin___(Me, "DefaultNew.VerificarPassword", user, "¬Indique usuario y contraseña", FormatoDeTraza), "NEWPASSERR", "", "")
            PWDefault_DivMensajeError.InnerText = pCom.GetWord("¬No se ha podido identificar al usuario entrante")
            Return False
        End If

        ' A user without a password yet has no old one to give.
        If pPorPrimeraVez = False Then
            If oldpass = String.Empty Then
                PWDefault_DivMensajeError.InnerText = pCom.GetWord("¬Debe de indicar una contraseña")
                Return False
            End If
        End If

        If newpass = String.Empty Then
            pCom.Log(cUtilLogin.GeneraTrazaLogin___(Me, "DefaultNew.VerificarPassword", user, "¬Indique usuario y contraseña", FormatoDeTraza), "NEWPASSERR", "", "")
            PWDefault_DivMensajeError.InnerText = pCom.GetWord("¬Debe de indicar la nueva contraseña")
            Return False
        End If
        If newpass <> confirmpassword Then
            pCom.Log(cUtilLogin.GeneraTrazaLogin___(Me, "DefaultNew.VerificarPassword", user, "¬La confirmación de la password no coincide", FormatoDeTraza), "NEWPASSERR", "", "")
            PWDefault_DivMensajeError.InnerText = pCom.GetWord("¬La confirmación de la password no coincide")
            Return False
        End If

        ' With a minimum of 8, "abc12" (5 characters) fails and the message reads "... Mínimo 8
        ' Caracteres".
        If newpass.Length < PAux.Log.NewPassConfigInfo.NewPassword_LongitudMinima Then
            pCom.Log(cUtilLogin.GeneraTrazaLogin___(Me, "DefaultNew.VerificarPassword", user, "¬Indique usuario y contraseña", FormatoDeTraza), "NEWPASSERR", "", "")
            PWDefault_DivMensajeError.InnerText = pCom.GetWord("¬La nueva contraseña es demasiado corta ") & vbNewLine &
                pCom.GetWord("¬Mínimo") & " " & PAux.Log.NewPassConfigInfo.NewPassword_LongitudMinima &
                " " & pCom.GetWord("¬Caracteres")
            Return False
        End If

        ' A level of 0 turns the complexity rule off; otherwise the computed enum level is
        ' compared numerically with the configured one.
        If PAux.Log.NewPassConfigInfo.NewPassword_NivelDeComplejidad > 0 Then
            Dim nivelpass As _Apunte.cLogin.eComplejidadPassword
            nivelpass = cLogin.NivelComplejidadPassword(newpass)
            If nivelpass < PAux.Log.NewPassConfigInfo.NewPassword_NivelDeComplejidad Then
                pCom.Log(cUtilLogin.GeneraTrazaLogin___(Me, "DefaultNew.VerificarPassword", user, "¬Indique usuario y contraseña", FormatoDeTraza), "NEWPASSERR", "", "")
                PWDefault_DivMensajeError.InnerText = pCom.GetWord("¬La nueva contraseña no es válida ") & vbNewLine &
                pCom.GetWord("¬La nueva contraseña no cumple con los requisitos de complejidad. Incluya Mayusculas, minúsculas, números o simbolos de puntuación ")
                Return False
            End If
        End If
        If ModificarPassword(user, oldpass, newpass) = False Then
            Return False
        Else
            Return True
        End If

    End Function

    '.B20170927 
    Private Function pDetectarAutocomplete() As Boolean
        ' OrElse stops at the first field that looks autofilled.
        Return pDetectarAutocomplete_Gen(HTextBoxPass, VTextBoxPass) _
                  OrElse pDetectarAutocomplete_Gen(HTextBoxOldPass, VTextBoxOldPass) _
                  OrElse pDetectarAutocomplete_Gen(HTextBoxPassConfirm, VTextBoxPassConfirm)
    End Function

    Private Function pDetectarAutocomplete_Gen(Hiddenfield As HiddenField, VisibleTextBox As TextBox) As Boolean
        ' "****" with an empty hidden field gives True; "****" with hidden "YWJj" or an empty box
        ' gives False.
        If VisibleTextBox.Text.Length > 0 AndAlso VisibleTextBox.Text = "".PadLeft(VisibleTextBox.Text.Length, "*"c) _
                AndAlso Hiddenfield.Value = String.Empty Then
            Return True
        Else
            Return False
        End If
    End Function
    '..F20170927 

    Public Function ModificarPassword(ByVal us As String, ByVal oldpass As String, ByVal newpass As String) As Boolean
        ' For any other TipoVal neither branch runs and the result keeps its default False.
        If TipoVal = "ASPX_DEFAULT" Then
            ModificarPassword = AuxModificarPasswordPlan(us, oldpass, newpass, "ASPX_DEFAULT")
        ElseIf TipoVal = "ASPX_DEFAULT_PLAN_ALIAS" Then
            ModificarPassword = AuxModificarPasswordPlanXalias(us, oldpass, newpass)
        End If
        Return ModificarPassword
    End Function

    Public Function AuxModificarPasswordPlanXalias(ByVal us As String, ByVal pass As String, ByVal newpass As String) As Boolean
        Dim UsuarioXalias As New _Apunte.cUsuario(pCom.BaseDatos)
        ' The typed name is treated as an alias and resolved to the user's DNI, which the plain
        ' mode uses directly.
        If UsuarioXalias.LoadXAlias(us) = True Then
            Dim strUserAlias As String = UsuarioXalias.UserAlias
            Return AuxModificarPasswordPlan(UsuarioXalias.DNI, pass, newpass, "ASPX_DEFAULT_PLAN_ALIAS")
        Else
            PWDefault_DivMensajeError.InnerText = pCom.GetWord("¬El usuario no tiene acceso a la aplicación")
            Return False
        End If

    End Function

    Public Function AuxModificarPasswordPlan(ByVal DNIus As String, ByVal pass As String, ByVal newpass As String, ByVal TipoAutenticacionParaLog As String) As Boolean
        Dim Login As cLogin = PAux.Log
        Dim strMsj As String = String.Empty

        ' The attempt is traced before validation, so both success and failure follow a LOGIN
        ' entry.
        pCom.Log(cUtilLogin.GeneraTrazaLogin___(Me, "AuxModificarPasswordPlan", DNIus, "ModificarPassword", cUtilLogin.eFormatoTraza.POR_DEFECTO), "LOGIN", DNIus, "")

        ' ValidarLoginNewPass both checks the old password and stores the new one; when it fails
        ' without a reason in strMsj a generic message is shown.
        If Login.ValidarLoginNewPass(DNIus, pass, newpass, "PLANWEB", String.Empty, "PLANWEB.changepassword", TipoAutenticacionParaLog, strMsj) Then
            'validación de password OK
            'en este punto se ha cambiado el password
            If Not PAux.pToken Is Nothing Then
                ' Only SSO-in-memory tokens are disabled after the change.
                If PAux.pToken.Autenticar = cToken.TiposDeAutenticacion.TokenJusifiedBySSOinMemory Then
                    PAux.pToken.DeshabilitarToken()
                End If
            End If
            pCom.Log(cUtilLogin.GeneraTrazaLogin___(Me, "AuxModificarPasswordPlan", DNIus, "ModificarPassword=OK", cUtilLogin.eFormatoTraza.POR_DEFECTO), "LOGINOK", DNIus, "")
            IniciarAplicacion()
            Return True
        Else
            If cUtilCadena.IsNull(strMsj) Then strMsj = "¬El usuario no tiene acceso a la aplicación"

            PWDefault_DivMensajeError.InnerText = pCom.GetWord(strMsj)
            pCom.Log(cUtilLogin.GeneraTrazaLogin___(Me, "AuxModificarPasswordPlan", DNIus, strMsj, cUtilLogin.eFormatoTraza.POR_DEFECTO), "NEWPASSERR", DNIus, "")

            Return False
        End If
    End Function

    Public Sub IniciarAplicacion()
        Dim Msg As String = String.Empty
        ' When the start fails the user is redirected to Default.aspx with the message, keeping
        ' the "app" parameter.
        If Not cUtilMisc.IniciarApliacion(Me, pCom, Msg) Then
            cUtilMisc.MensajeRedirect(Msg, Response, Session, "Default.aspx" & IIf(cUtilCadena.IsNull(RkeyApp), String.Empty, "?app=" & RkeyApp))
        End If

        Dim PaginaDeInicio As String = pCom.Get_ConfigValue2("CONFIG_PAGINA_DE_INICIO")
        pCom.AniadirURLHabitualParaControlDeCredenciales(PaginaDeInicio)
        Dim NombreApp As String = pCom.Get_ConfigValue2("CONFIG_NOMBRE_DE_APLICACION")

        ' In new-window mode the form is hidden and a success text shown in its place.
        If pCom.Habilitado("CONFIG_ABRIR_APLICACION_EN_NUEVA_VENTANA") = True Then
            cUtilMisc.AbrirVentanaCapada2_Concredencial(pCom, Me, PaginaDeInicio, IIf(NombreApp = "", "Plan", NombreApp), "status=0,width=1000,height=800 ")

            form1.Style("display") = "none"
            DivLogueado.Style("display") = "block"
            DivLogueado.InnerHtml = cUtilCadena.Str2InnerHtmlEncode(pCom.GetWord("¬Se ha identificado correctamente en la aplicación"))
            Return
        Else
            '...B20160608
            Try
                ' Passing False and calling CompleteRequest ends the request without the
                ' ThreadAbortException that Response.End raises.
                Response.Redirect(PaginaDeInicio, False)

                Context.ApplicationInstance.CompleteRequest()
            Catch ex As Exception
            End Try
            '...F20160608
        End If


    End Sub


    Protected Sub CustomValidatorU_ServerValidate(source As Object, args As ServerValidateEventArgs) Handles CustomValidatorU.ServerValidate
        ' Checks the user name field: length up to MaxCharLogin, then, if LOGIN_CARACTERESVALIDOS
        ' is enabled, each lowercased character against the allowed list. For example "Ana.Pérez"
        ' becomes "ana.pérez" and "é" is not in the default list, so it fails with "Caracteres no
        ' válidos".
        If Not pEsVisible Then Exit Sub

        Dim MaxLoginLen As Integer = PAux.Log.MaxCharLogin
        Dim strLogin As String = args.Value
        If cUtilCadena.IsNull(strLogin) Then
            strLogin = String.Empty
        End If
        If strLogin.Length > PAux.Log.MaxCharLogin Then
            CustomValidatorU_ServerNoTValid("¬Error de formato", args)
            Exit Sub
        End If
        If pCom.Habilitado("LOGIN_CARACTERESVALIDOS") Then
            Dim CaracteresValidos As String = CCom.Get_ConfigValue2String("LOGIN_CARACTERESVALIDOS", "1234567890abcçdefghijklmnñopqrstuvwxyz.-_@#")
            If cUtilCadena.IsNull(CaracteresValidos) Then CaracteresValidos = 16
            Dim strLoginMinusculas As String = strLogin.ToLower.Trim
            For i As Integer = 0 To strLoginMinusculas.Length - 1
                If CaracteresValidos.IndexOf(strLoginMinusculas(i)) < 0 Then
                    CustomValidatorU_ServerNoTValid("¬Caracteres no válidos", args)
                    Exit Sub
                End If
            Next
        End If
        CustomValidatorU.Style("display") = "none"
        args.IsValid = True
    End Sub


    ''' <summary>
    ''' Marks the field invalid and makes the translated message visible as a centred full-width
    ''' block.
    ''' </summary>
    Private Sub CustomValidatorU_ServerNoTValid(ErrMsj As String, ByRef args As ServerValidateEventArgs)
        args.IsValid = False
        CustomValidatorU.ErrorMessage = CCom.GetWord(ErrMsj)
        CustomValidatorU.Style("display") = "block"
        CustomValidatorU.Style("margin") = "auto"
        CustomValidatorU.Style("text-align") = "center"
        CustomValidatorU.Style("width") = "100%"
    End Sub

    Protected Sub OfuscarPasswordPassword()
        ' Adds the masking script once, using the control id "DefaultTextBoxPass" to detect an
        ' earlier addition. On change, each box's value goes base64-encoded into its hidden field
        ' and the box shows as many asterisks: "abc" becomes "YWJj" and "***". Browser btoa throws
        ' for characters outside Latin-1, leaving the hidden field unchanged.
        If Not CCom.Habilitado("LOGIN_ENCRIPTARPASSWORD") Then Exit Sub
        If Page.FindControl("DefaultTextBoxPass") Is Nothing = True Then
            Dim script As String
            script = "$('#VTextBoxOldPass').change(function(){var auxL=$('#VTextBoxOldPass').val().length; $('#HTextBoxOldPass').val(btoa($('#VTextBoxOldPass').val()));this.value=new Array(auxL+1).join('*');});" &
                    "$('#VTextBoxPass').change(function(){var auxL=$('#VTextBoxPass').val().length; $('#HTextBoxPass').val(btoa($('#VTextBoxPass').val()));this.value=new Array(auxL+1).join('*');});" &
                    "$('#VTextBoxPassConfirm').change(function(){var auxL=$('#VTextBoxPassConfirm').val().length; $('#HTextBoxPassConfirm').val(btoa($('#VTextBoxPassConfirm').val()));this.value=new Array(auxL+1).join('*');});"
            Page.Controls.Add(cUtilMisc.fAux_Script(script, "DefaultTextBoxPass"))
        End If
    End Sub
End Class
