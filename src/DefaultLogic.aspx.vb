' Builds the page shown when a session has ended, and decides whether to end that session or carry
' a one-use link into a fresh one. Page_Load takes the shared cComunArea from session, or builds a
' new one from configuration, and reopens it. It then reads the info query value as an absolute
' URL and sets esToken when that URL carries ntk=1. It also translates the button texts and points
' the continue button at the configured end page. Page_LoadComplete and Page_Unload both rely on
' esToken, which Page_Load sets before them. For a token, the rewritten link is stored in session
' and the browser goes to default.aspx, and the session is kept. Otherwise the session is
' abandoned.
Imports System.Web.UI
Imports _Apunte
Imports _Comunes

Public Class WEndSession
    Inherits System.Web.UI.Page
#Region " EVENTOS  "
    Protected WithEvents MiXUACOMPATIBLE As System.Web.UI.HtmlControls.HtmlMeta
    Protected WithEvents MyStylesheet As System.Web.UI.HtmlControls.HtmlLink
    Protected WithEvents MyFavicon As System.Web.UI.HtmlControls.HtmlLink
    Protected WithEvents Msj1 As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents Msj2 As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents continuar As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents cerrar As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents Reconectar As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents MyDiv As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents form1 As System.Web.UI.HtmlControls.HtmlForm


    Private Sub Page_LoadComplete(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LoadComplete
        ' The False passed to Redirect lets the page lifecycle finish, so Page_Unload still runs,
        ' sees esToken and keeps the session that now holds ParametroDeUnUso.
        If esToken Then
            Session("ParametroDeUnUso") = info
            Response.Redirect("default.aspx" & IIf(cUtilCadena.IsNull(app), String.Empty, "?app=" & app), False)
        End If
    End Sub

    Protected WithEvents MyBody As System.Web.UI.HtmlControls.HtmlGenericControl
#End Region

    ''' <summary>
    ''' Fields written in Page_Load and read by the later lifecycle handlers.
    ''' </summary>
    Protected MiCom As cComunArea = Nothing
    Protected SesionAbierta As Boolean = False
    Protected ConectadoABD As Boolean = False
    ''' <summary>
    ''' Only an info URL whose query has ntk=1 sets this to true. It then selects the redirect and
    ''' stops the session from being abandoned.
    ''' </summary>
    Protected esToken As Boolean = False
    Protected info As String = String.Empty
    Protected app As String = String.Empty

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        MiCom = Session("VariablesGlobales")
        Dim msjError As String = String.Empty

        If MiCom Is Nothing Then
            Dim nombreAppConfiguracion As String = Request.QueryString("app")
            SesionAbierta = False
            ' With no shared object in session, the app query value chooses which configuration is
            ' used to build one.
            MiCom = cUtilMisc.Inicializar_ComunAreaYBD_(Request.PhysicalApplicationPath, System.Configuration.ConfigurationManager.AppSettings, msjError, nombreAppConfiguracion, Nothing, False, False)
        End If

        If MiCom IsNot Nothing Then MiCom.Reabrir()

        ' With r=1 the reconnect block is shown. Otherwise its children are removed, so it renders
        ' empty.
        If Request.QueryString("r") = "1" Then
            Reconectar.Style("display") = "block"
        Else
            Reconectar.Controls.Clear()
        End If

        esToken = False
        info = Request.QueryString("info")
        If cUtilCadena.IsNotNull(info) Then
            Try
                Dim uri As Uri = Nothing
                ' Only an absolute URL is processed. A relative or malformed value leaves info raw
                ' and esToken false, and any exception below is swallowed, keeping whatever was
                ' already set.
                If Uri.TryCreate(info, UriKind.Absolute, uri) Then
                    Dim queryParams As System.Collections.Specialized.NameValueCollection = System.Web.HttpUtility.ParseQueryString(uri.Query)
                    esToken = (queryParams("ntk") = "1")
                    If cUtilCadena.IsNotNull(queryParams("app")) Then
                        app = queryParams("app")
                    End If
                    info = uri.PathAndQuery.Replace("?ntk=", "?nntk=").Replace("&ntk=", "&nntk=")
                    If uri.PathAndQuery.ToLower().Contains("wfproceso.aspx") AndAlso Not uri.PathAndQuery.ToLower().Contains("navigate=1") Then
                        info += "&navigate=1"
                    End If
                End If
            Catch ex As Exception

            End Try
        End If

        'Begin Idioma de la página
        If (MiCom IsNot Nothing) AndAlso (MiCom.BaseDatos.Conectado) AndAlso Request.UserLanguages IsNot Nothing Then
            ' The first browser language decides the texts. For example, es-ES gives the tag es,
            ' so the language loaded is textoes.
            Dim objCultura As System.Globalization.CultureInfo = System.Globalization.CultureInfo.CreateSpecificCulture(System.Web.HttpContext.Current.Request.UserLanguages(0))
            If objCultura IsNot Nothing Then
                Dim idioma As String = objCultura.IetfLanguageTag.Split("-")(0).ToLower.Trim
                Dim objIdioma As New cSysIdioma(MiCom.BaseDatos, False, 1)
                Dim region As String = String.Empty
                ' The texts are replaced only when that language loads. Otherwise the markup texts
                ' stay.
                If objIdioma.CargarIdioma("texto" & idioma, Nothing) Then
                    Msj2.InnerText = objIdioma.GetTextoIdioma("¬Debido a un tiempo de inactividad la sesión ha caducado. Si quiere continuar deberá identificarse de nuevo", Nothing, "")
                    continuar.Value = objIdioma.GetTextoIdioma("¬Continuar", Nothing, "")
                    cerrar.Value = objIdioma.GetTextoIdioma("¬Cerrar", Nothing, "")
                End If
            End If
        End If
        'End Idioma de la página
        If (MiCom IsNot Nothing) AndAlso (Not esToken) AndAlso (MiCom.Habilitado("CONFIG_PAGINA_DE_FIN")) Then
            Dim appConfigValue As String = MiCom.Get_ConfigValue2("CONFIG_PAGINA_DE_FIN")
            If Not (cUtilCadena.IsNull(appConfigValue)) Then
                ' The configured address is escaped as a single-quoted JavaScript string, so the
                ' button navigates there on click.
                continuar.Attributes("onclick") = "location.href=" & cUtilCadena.Str2JavascriptParametro(appConfigValue, "'") & ";"
            End If
        End If
        ' These run in every case, after any translation: Msj1 is shown and Msj2 is hidden.
        Msj1.Style("display") = "block"
        Msj2.Style("display") = "none"
    End Sub

    Protected Sub Page_Unload(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Unload
        ' Token requests keep their session, so default.aspx can read ParametroDeUnUso.
        If Not (Session Is Nothing) And Not esToken Then           'Cerramos la sesión por medio de la propiedad Abandon
            Session.Abandon()
        End If
    End Sub

End Class
