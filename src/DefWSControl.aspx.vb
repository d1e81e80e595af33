Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.WebControls.WebControl
Imports System.Web.UI.HtmlControls
Imports System.Configuration
Imports _Apunte
Imports _Comunes

''' <summary>
''' Page that signs in a user named by an alias value, creates a token for that user and returns the
''' token through whichever channels the query string asks for. The three handlers share MiCom and
''' run in order: Page_Load authenticates and publishes the token, Page_LoadComplete may start the
''' application, and Page_Unload writes MiCom and its token back to session.
''' </summary>
Public Class defwscontrol
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState
    ''' <summary>
    ''' Meta element whose value attribute receives the token when the meta channel is requested.
    ''' </summary>
    Protected WithEvents _METAINFO As HtmlMeta

#Region " *** Propiedades *** "
    Public MetaInfo As String = ""
    ''' <summary>
    ''' These four fields hold query string parameter names, one for each token channel. A channel
    ''' is on only when its parameter, trimmed, equals "movil", so
    ''' "?devctype=movil&amp;devhtype=%20movil" turns on both the cookie and the header.
    ''' </summary>
    Public CookieRes As String = "devctype"
    Public HeaderRes As String = "devhtype"
    Public MetaRes As String = "devmtype"
    Public DivRes As String = "devdtype"
    ''' <summary>
    ''' Created in Page_Load and read by ErrorRedirect, Page_LoadComplete and Page_Unload. It stays
    ''' Nothing when initialisation fails, so each reader checks it or passes it on.
    ''' </summary>
    Protected MiCom As cComunArea
    ''' <summary>
    ''' Set to "ERROR" at the start of every load and changed to "OK" only after a token is
    ''' generated, so the rendered page shows the outcome.
    ''' </summary>
    Protected WithEvents MiRespuesta As HtmlGenericControl
    Protected WithEvents form1 As HtmlForm

#End Region


#Region " *** Auto-generated *** "
    Protected Shadows ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return CType(Me.Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property
    Protected Shadows ReadOnly Property ApplicationInstance() As ASP.global_asax
        Get
            Return CType(Me.Context.ApplicationInstance, ASP.global_asax)
        End Get
    End Property


#End Region

    ''' <summary>
    ''' Steps run in a fixed order: initialise MiCom, read the channel flags, check the page is
    ''' enabled, resolve the alias, look up the user, validate the login, load user data, generate
    ''' the token and publish it. Each failure clears the session and redirects before any later
    ''' step runs.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            MiRespuesta.InnerText = "ERROR"
            Dim sError As String = String.Empty
            Dim app As String
            app = Request.QueryString("app")


            ' When this returns Nothing, sError holds the reason, and that reason is passed to
            ' ErrorRedirect.
            MiCom = cUtilMisc.Inicializar_ComunAreaYBD_(Request.PhysicalApplicationPath, ConfigurationManager.AppSettings, sError, app, Nothing, False, False)
            If MiCom Is Nothing Then
                Session.Clear()
                ErrorRedirect(sError)
                Exit Sub
            End If
            MiCom.Reabrir()
            MiCom.Log("defwscontrol.Load ", "TRAZA", "", "")

            Dim bValorEspecCookie As Boolean = False
            If Request.QueryString(CookieRes) IsNot Nothing Then
                bValorEspecCookie = (Request.QueryString(CookieRes).Trim() = "movil")
            End If

            Dim bValorEspecHeader As Boolean = False
            If Request.QueryString(HeaderRes) IsNot Nothing Then
                bValorEspecHeader = (Request.QueryString(HeaderRes).Trim() = "movil")
            End If

            Dim bValorEspecMeta As Boolean = False
            If Request.QueryString(MetaRes) IsNot Nothing Then
                bValorEspecMeta = (Request.QueryString(MetaRes).Trim() = "movil")
            End If

            Dim bValorEspecDiv As Boolean = False
            If Request.QueryString(DivRes) IsNot Nothing Then
                bValorEspecDiv = (Request.QueryString(DivRes).Trim() = "movil")
            End If



            'HABILITACIÓN

            If Not MiCom.Habilitado("ASPX_DEFWSCONTROL") Then
                sError += MiCom.GetWord("¬El recurso al que intenta acceder no se encuentra o está deshabilitado", Nothing)
                Session.Clear()
                ErrorRedirect(sError)
                Exit Sub
            End If

            ' The request field or header name that carries the user alias comes from
            ' configuration and falls back to "iv-user".
            Dim sAlias As String = MiCom.Get_ConfigValue2("ASPX_DEFALIAS")

            If cUtilCadena.IsNull(sAlias) Then
                sAlias = "iv-user"
            End If

            Dim mensaje As String = String.Empty
            Dim UserPorAlias As String = Request.Form(sAlias)
            ' A header with the alias name always wins over the form field. The form value is kept
            ' only when it is non-empty and no such header exists. For example, form iv-user=ana
            ' with no header gives ana, while adding the header gives the header's value, which
            ' may be Nothing.
            If cUtilCadena.IsNull(UserPorAlias) OrElse Request.Headers(sAlias) IsNot Nothing Then
                UserPorAlias = Request.Headers(sAlias)
                MiCom.Log("defwscontrol." & sAlias & "=" & UserPorAlias, "TRAZA", "", "")


                ' The "pruebasalias" override is used only when CONFIG_DESARROLLO is enabled, and
                ' only inside this branch.
                If Request.QueryString("pruebasalias") IsNot Nothing AndAlso MiCom.Habilitado("CONFIG_DESARROLLO") Then
                    UserPorAlias = Request.QueryString("pruebasalias")
                    MiCom.Log("defwscontrol.pruebasalias=" & UserPorAlias, "TRAZA", "", "")
                End If

            End If
            ' The alias is placed at the front of sError, so every later error message starts with
            ' it.
            sError = sError & UserPorAlias
            If cUtilCadena.IsNull(UserPorAlias) Then
                sError = sError & MiCom.GetWord("¬No se ha podido identificar al usuario entrante", Nothing) & " " & sAlias & "=" & UserPorAlias
                Session.Clear()
                ErrorRedirect(sError)
                Exit Sub
            End If

            'obtener el usuario_id del alias
            Dim objUsuario As New cUsuario(MiCom.BaseDatos)
            ' If no user matches the alias, nothing else happens here: the page renders "ERROR"
            ' without a redirect, and the later handlers still run.
            If objUsuario.LoadXAlias(UserPorAlias) Then
                Dim miLogin As New cLogin(MiCom, Request)
                miLogin.Ultimo_Login = UserPorAlias

                'Hacemos que pida la password
                If miLogin.ValidarLogin_XDNI(objUsuario.DNI, objUsuario.Password, "PLANWEB", "", "¬DefWSControl", True, False, sError, "ASPX_DEFWSCONTROL") Then
                    ' MiCom is stored in session only after the login validates. General data,
                    ' areas and configuration are then loaded for the user's DNI, before the token
                    ' is built.
                    Session.Add("VariablesGlobales", MiCom)
                    MiCom.BuscarDatosGenerales_ConPersonalId_(objUsuario.DNI)
                    MiCom.OrganigramaAreas(False).CargarTodasLasAreas(True)
                    MiCom.CargarConfiguracionYVisibilidades(ConfigurationManager.AppSettings, False)
                    Try

                        Dim mitoken As cTokenWebSeal
                        Dim ValorToken As String
                        ValorToken = String.Empty

                        ' The token is built from the request's server variables, serialised into
                        ' a string.
                        mitoken = New cTokenWebSeal(MiCom, cServerVariables.ServerVariables2String(Request, False))

                        'Generación del ticket

                        If Not mitoken.GenerarToken Then
                            sError = sError & MiCom.GetWord("¬TOKENCONTROL Error al Generar el token", Nothing) & " " & sAlias & "=" & UserPorAlias
                            Session.Clear()
                            ErrorRedirect(sError)
                            Exit Sub
                        End If
                        ' Keeping the key on MiCom lets Page_Unload copy it into session as
                        ' "tokenWebservice".
                        MiCom.MiToken = mitoken.ClaveToken
                        MiCom.Log("defwscontrol. Login OK", "TRAZA", "", "")

                        Me.MiRespuesta.InnerText = "OK"

                        If bValorEspecHeader Then
                            ' Each channel flag is independent, so the same key can go out as a
                            ' header, a cookie, a meta value and a hidden field all at once.
                            Response.AddHeader("defwscontrol_value1", mitoken.ClaveToken)
                        End If

                        If bValorEspecCookie Then
                            Dim sCookieValue1 As New System.Web.HttpCookie("defwscontrol_value1", mitoken.ClaveToken)
                            Response.Cookies.Add(sCookieValue1)
                        End If


                        If bValorEspecMeta Then
                            Me._METAINFO.Attributes("value") = mitoken.ClaveToken
                        End If

                        If bValorEspecDiv Then
                            ' The hidden input is added to form1 at run time with the fixed ID
                            ' "_DEFWSCONTROL", so client code can find the key in the posted form.
                            Dim MiNuevaCajaHidden As New HtmlControls.HtmlInputHidden
                            MiNuevaCajaHidden.ID = "_DEFWSCONTROL"
                            MiNuevaCajaHidden.Value = mitoken.ClaveToken
                            Me.form1.Controls.Add(MiNuevaCajaHidden)
                        End If

                    Catch ex As Exception
                        Session.Clear()
                        ErrorRedirect(ex.Message)

                    End Try
                Else
                    MiCom.Log("Error al Validar Login", "Error", "", "")
                    sError = sError & MiCom.GetWord("¬No se ha podido identificar al usuario entrante", Nothing) & " " & sAlias & "=" & UserPorAlias
                    Session.Clear()
                    ErrorRedirect(sError)
                    Exit Sub
                End If
            End If

        Catch ex As Exception
            cUtilMisc.LogExcepcionYRedirect(Me, ex, MiCom, "Page_Load", Me)
        End Try

    End Sub
    ''' <summary>
    ''' Session.Clear is called by the callers before this, so "UltimaExcepcion" is set afterwards
    ''' and survives into WFVacia.aspx. Logging is skipped when MiCom was never created.
    ''' </summary>
    Sub ErrorRedirect(ByVal mensaje As String)
        Dim laExc As New cCIBException(mensaje)
        Session("UltimaExcepcion") = laExc
        If MiCom IsNot Nothing Then
            MiCom.Log("defwscontrol.Exception=" & laExc.Message, "TRAZA", "", "")
            MiCom.Log(laExc)
        End If
        Response.Redirect("./WFVacia.aspx")
    End Sub


    ''' <summary>
    ''' Runs only when no redirect is pending. Without a "session" query value, the session is
    ''' cleared here, which removes the "VariablesGlobales" entry stored in Page_Load until
    ''' Page_Unload writes it again.
    ''' </summary>
    Protected Sub Page_LoadComplete(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LoadComplete
        If Response.IsRequestBeingRedirected Then
            Exit Sub
        End If
        Dim sTicket As String = Request.QueryString("session")
        Dim sError As String = ""
        Try
            If cUtilCadena.IsNull(sTicket) Then
                Session.Clear()
            Else
                If Not cUtilMisc.IniciarApliacion(Me, MiCom, sError) Then
                    cUtilMisc.LogErrorYRedirect(Me, sError, MiCom, "Page_LoadComplete", Me)
                End If
            End If
        Catch ex As Exception
            cUtilMisc.LogExcepcionYRedirect(Me, ex, MiCom, "Page_LoadComplete", Me)
        End Try

    End Sub


    ''' <summary>
    ''' Session is written only when a user was loaded into MiCom. After a failed sign-in, the
    ''' session stays as the error paths left it.
    ''' </summary>
    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Unload
        If MiCom Is Nothing Then
            Exit Sub
        End If
        If MiCom.MiEmpleadoObject Is Nothing Then
            Exit Sub
        End If
        Session.Item("tokenWebservice") = MiCom.MiToken
        Session.Item("VariablesGlobales") = MiCom

        cUtilMisc.SalirDeLaPagina(MiCom, Session)
    End Sub

End Class
