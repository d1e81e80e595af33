' Handles a request that carries a token in the "tk" query parameter. It reuses or rebuilds the
' session's cComunArea, then loads and validates a cTokenW. It then either hands off to the
' token's login URL or logs the user in directly and runs the token's action. SesionAbierta is
' shared state: it starts True and inicilizarNuevaSesion clears it whenever a fresh cComunArea has
' to be built, which later decides between reusing the current employee and loading a user by
' contract. Failures go through ErrorRedirect.
Imports _Apunte
Imports _UtilLogin
Imports _Comunes.cUtilCadena

Imports _Comunes.Fechas.cFecha
Imports _Comunes.cInt


Partial Public Class deftk
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState


    Protected MiCom As cComunArea = Nothing
    ''' <summary>
    ''' True while the session's existing cComunArea is in use; inicilizarNuevaSesion sets it False.
    ''' </summary>
    Dim SesionAbierta As Boolean = True

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load


        Dim Mensaje As String = String.Empty

        MiCom = Session("VariablesGlobales")
        ' A session is reused only if its cComunArea already has an employee loaded; otherwise a
        ' new one is built and SesionAbierta becomes False.
        If MiCom Is Nothing OrElse (MiCom.MiEmpleadoObject Is Nothing) Then
            If Not inicilizarNuevaSesion(Mensaje) Then ErrorRedirect(Mensaje) : Exit Sub
        End If

        MiCom.BaseDatos.ReAbrir()

        Dim Token As String = Request.QueryString("tk")
        MiCom.Log("deftk=" & Token, "TRAZA")

        If IsNull(Token) Then ErrorRedirect(MiCom.GetWord("¬TOKENCONTROL No Existe")) : Exit Sub

        Dim MiToken = New cTokenW(MiCom, Token)
        If Not MiToken.Load(Mensaje) Then ErrorRedirect(MiCom.GetWord(Mensaje)) : Exit Sub

        ' A token contract that differs from the open session's contract causes the session to be
        ' rebuilt and the token to be rebound to the new MiCom. For example, token contract "123"
        ' against session contract 456 rebuilds MiCom and leaves SesionAbierta False. A token with
        ' no contract keeps the current MiCom.
        If SesionAbierta Then
            If Not IsNull(MiToken.Contrato) Then
                If MiToken.Contrato <> MiCom.MiContratoId.ToString Then
                    If Not inicilizarNuevaSesion(Mensaje) Then ErrorRedirect(Mensaje) : Exit Sub
                    MiToken.MiCom = MiCom
                End If
            Else
                MiToken.MiCom = MiCom
            End If
        End If

        If Not MiToken.Validar(Mensaje) Then ErrorRedirect(MiCom.GetWord(Mensaje)) : Exit Sub
        MiCom.MiToken = Token

        ' sso and bakup tokens always go to the token's login URL. Normal tokens go there only
        ' when the session was rebuilt, so a normal token on an open session with a matching
        ' contract logs in directly below.
        If MiToken.Autenticar = cToken.TiposDeAutenticacion.sso OrElse
           MiToken.Autenticar = cToken.TiposDeAutenticacion.bakup OrElse
           (MiToken.Autenticar = cToken.TiposDeAutenticacion.normal AndAlso Not SesionAbierta) Then

            Session("Default_TokenInfo") = MiToken
            Dim MyUrl As String = MiToken.UrlLogin
            If Request.QueryString("app") IsNot Nothing Then MyUrl &= "&app=" + Request.QueryString("app")

            ' For bakup tokens, the login page receives through Session("Default_Login") a cLogin
            ' that forces a password change, preset with the alias of the employee found by the
            ' token's contract.
            If MiToken.Autenticar = cToken.TiposDeAutenticacion.bakup Then

                Dim Login As New cLogin(MiCom, Request)
                Login.ForzarCambioPassword = True
                Dim MiEmpleado = New cEmpleado(MiCom)
                If Not MiEmpleado.LoadXContrato(MiToken.Contrato) Then ErrorRedirect(MiCom.GetWord(MiCom.GetWord("¬TOKENCONTROL Acceso no permitido"))) : Exit Sub
                Login.Ultimo_Login = MiEmpleado.NbAlias

                Dim auxLogin As New cDefaultAux_
                auxLogin.Log = Login
                auxLogin.pToken = MiToken
                auxLogin.pb_Com = MiCom
                If Request.QueryString("app") IsNot Nothing Then auxLogin.App = Request.QueryString("app")
                Session("Default_Login") = auxLogin
            End If

            Response.Redirect(MyUrl)
            Exit Sub
        End If

        Dim Donde As String = String.Empty
        Dim AliasUsuario As String = String.Empty

        ' With an open session, the current employee's alias is used. Otherwise the user is loaded
        ' by contract, and the general data, areas and configuration are loaded from that user
        ' before the application starts.
        If SesionAbierta Then
            Donde = "ValidacionXToken(s):"
            AliasUsuario = MiCom.MiEmpleadoObject.NbAlias
        Else
            Dim MiUsuario = New cUsuario(MiCom.BaseDatos)
            If Not MiUsuario.LoadXContrato(MiToken.Contrato) Then Mensaje = MiCom.GetWord("¬TOKENCONTROL Acceso no permitido") : ErrorRedirect(Mensaje) : Exit Sub

            Donde = "ValidacionXToken"
            AliasUsuario = MiUsuario.UserAlias

            MiCom.BuscarDatosGenerales_ConPersonalId_(MiUsuario.DNI)
            MiCom.OrganigramaAreas.CargarTodasLasAreas()
            MiCom.CargarConfiguracionYVisibilidades(System.Configuration.ConfigurationManager.AppSettings)
            MiCom.OutFechaHora()
        End If


        If Not IniciarApliacion(Me, MiCom, Mensaje) Then ErrorRedirect(MiCom.GetWord(Mensaje)) : Exit Sub

        ' SetUsoToken runs only after IniciarApliacion succeeds, and the token action runs only
        ' after the LOGINOK trace is written.
        MiToken.SetUsoToken()
        MiCom.Log(GeneraTrazaLogin___(Me, Donde + "|" + MiToken.ClaveToken, AliasUsuario, Mensaje), "LOGINOK")

        If Not MiToken.EjecutarAccionToken(Mensaje, Me) Then ErrorRedirect(MiCom.GetWord(Mensaje)) : Exit Sub

    End Sub

    ''' <summary>
    ''' Builds a cComunArea from the physical path, app settings and "app" parameter. An exception's
    ''' message becomes Mensaje, and a Nothing result triggers ErrorRedirect.
    ''' </summary>
    Public Function NewcCom(ByRef Mensaje As String) As cComunArea

        Dim AppPhysicalPath As String = Request.PhysicalApplicationPath
        Dim App = Request.QueryString("app")


        Try
            NewcCom = Inicializar_ComunAreaYBD_(AppPhysicalPath, System.Configuration.ConfigurationManager.AppSettings, Mensaje, App)
        Catch ex As Exception
            Mensaje = ex.Message
        End Try

        If NewcCom Is Nothing Then ErrorRedirect(Mensaje) : NewcCom = Nothing

    End Function

    ''' <summary>
    ''' The exception object reaches WFInfo.aspx through Session("UltimaExcepcion"); the query
    ''' string carries only a flag.
    ''' </summary>
    Public Sub ErrorRedirect(ByVal mensaje As String)
        Dim ex = New cCIBException(mensaje)
        Session("UltimaExcepcion") = ex
        Response.Redirect("./WFInfo.aspx?exception=1")
    End Sub

    ''' <summary>
    ''' SesionAbierta is cleared before building, so even on failure the page treats the session as
    ''' new. The function returns False, with Mensaje as filled by the builder, when no cComunArea
    ''' results.
    ''' </summary>
    Public Function inicilizarNuevaSesion(ByRef Mensaje As String) As Boolean
        Dim App = Request.QueryString("app")

        SesionAbierta = False
        MiCom = Inicializar_ComunAreaYBD_(Request.PhysicalApplicationPath, System.Configuration.ConfigurationManager.AppSettings, Mensaje, App)
        If MiCom Is Nothing Then Return False
        MiCom.SessionAppPath = Request.PhysicalApplicationPath
        Return True

    End Function

    Public Sub BorrarTodasLasVariablesDeSesion()

    End Sub

    ''' <summary>
    ''' MiCom may still be Nothing here if building a new cComunArea failed.
    ''' </summary>
    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Unload
        cUtilMisc.SalirDeLaPagina(MiCom, Session)
    End Sub
End Class
