Imports System.Collections.Specialized
Imports System.Web
Imports System.Web.SessionState
Imports _Apunte

Namespace _Comunes

    Partial Public Module cUtilMisc

        ''' <summary>
        ''' Crea el área común de la aplicación App (o la de AppPorDefecto) con la conexión
        ''' Conexion_App de la configuración; Nothing y el motivo en Mensaje si no se puede.
        ''' </summary>
        Public Function Inicializar_ComunAreaYBD_(ByVal PhysicalApplicationPath As String, ByVal AppSettings As NameValueCollection, ByRef Mensaje As String, ByVal App As String,
                                                  Optional ByVal Opciones As Object = Nothing, Optional ByVal OmitCryp As Boolean = False, Optional ByVal Verbose As Boolean = False) As cComunArea
            ' An empty App, as judged by cUtilCadena.IsNull, falls back to the AppPorDefecto
            ' setting. The connection string is read from the key "Conexion_" followed by that
            ' name, so App "X" reads the setting Conexion_X.
            If cUtilCadena.IsNull(App) Then App = AppSettings("AppPorDefecto")
            Dim Conexion = AppSettings("Conexion_" & App)
            ' A missing connection setting adds its text to Mensaje and returns Nothing without
            ' touching the database. The text is appended rather than assigned, so a caller can
            ' gather several messages.
            If cUtilCadena.IsNull(Conexion) Then
                Mensaje &= "¬No existe la aplicación " & App
                Return Nothing
            End If
            ' The language stays "es" outside a web request, or when the browser sends no
            ' Accept-Language list.
            Dim Idioma = "es"
            If HttpContext.Current IsNot Nothing AndAlso HttpContext.Current.Request.UserLanguages IsNot Nothing AndAlso HttpContext.Current.Request.UserLanguages.Length > 0 Then
                ' Only the first preferred language is used. It is cut at the first hyphen or
                ' semicolon and lower-cased, so "es-ES" gives "es" and "EN;q=0.9" gives "en".
                Idioma = HttpContext.Current.Request.UserLanguages(0).Split("-"c, ";"c)(0).Trim.ToLower
            End If
            ' Building the area or reopening it can throw, for example when the server cannot be
            ' reached. The exception text is appended to Mensaje and Nothing is returned, so
            ' callers check for Nothing instead of catching.
            Try
                Dim Com As New cComunArea(App, New cbasedatos(Conexion), Idioma)
                Com.SessionAppPath = PhysicalApplicationPath
                Com.Reabrir()
                Return Com
            Catch ex As Exception
                Mensaje &= ex.Message
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Toma el área común de la sesión para la página. Sin sesión devuelve Nothing, o lleva a la
        ''' página de sesión caducada si la página no admite entrar sin ella.
        ''' </summary>
        Public Function PrepararPagina_(ByVal OO As Page, ByRef PreferenciasDeUsuario As cPreferenciasDeUsuario, Optional ByVal pTraducirJS_ As Boolean = False,
                                        Optional ByVal pScrJavascript As Object = Nothing, Optional ByVal PermitirSinSesion As Boolean = True, Optional ByVal EsModal As Boolean = False,
                                        Optional ByVal ConCabecera As Boolean = False, Optional ByVal Ancho As Integer = 0, Optional ByVal CargarEstilos As Boolean = False) As cComunArea
            ' The area is the one IniciarApliacion stored under "VariablesGlobales". TryCast gives
            ' Nothing both when the key is absent and when it holds some other type.
            Dim Com = TryCast(OO.Session("VariablesGlobales"), cComunArea)
            If Com Is Nothing Then
                ' Response.Redirect with one argument ends the response by throwing
                ' ThreadAbortException. So the Return below only runs when PermitirSinSesion is
                ' True.
                If Not PermitirSinSesion Then OO.Response.Redirect("./DefaultLogic.aspx")
                Return Nothing
            End If
            ' The area lives in the session between requests and is reopened on every request
            ' here. SalirDeLaPagina closes its database at page unload, as WFSGExcel does.
            Com.Reabrir()
            ' When there is no session area, the method returns early and this ByRef argument
            ' keeps the caller's value. Otherwise it is overwritten, and it is Nothing if no
            ' preferences were stored.
            PreferenciasDeUsuario = TryCast(OO.Session("PreferenciasDeUsuario"), cPreferenciasDeUsuario)
            If CargarEstilos Then CargaHojaDeEstilos(OO, Com)
            ' Only a non-empty String adds a script tag, without a version or an ID. Any other
            ' object type is ignored.
            If TypeOf pScrJavascript Is String AndAlso Not cUtilCadena.IsNull(pScrJavascript) AndAlso OO.Header IsNot Nothing Then
                OO.Header.Controls.Add(fAux_HeaderScript(CStr(pScrJavascript), String.Empty, String.Empty))
            End If
            Return Com
        End Function

        Public Sub SalirDeLaPagina(ByVal Com As cComunArea, ByVal Session As HttpSessionState)
            If Com IsNot Nothing Then Com.BaseDatos.Cerrar()
        End Sub

        ''' <summary>Deja la sesión lista para usar la aplicación con el usuario identificado en Com.</summary>
        Public Function IniciarApliacion(ByVal Pagina As Page, ByVal Com As cComunArea, ByRef Mensaje As String) As Boolean
            ' A MiDNI of 0 is taken to mean that no user was identified. In that case nothing is
            ' written to the session.
            If Com Is Nothing OrElse Com.MiDNI = 0 Then
                Mensaje &= "¬No se ha podido identificar al usuario entrante"
                Return False
            End If
            ' Storing the area here is what lets PrepararPagina_ find it on later requests.
            ' Preferences that already exist are kept and are only created when absent.
            Pagina.Session("VariablesGlobales") = Com
            If Pagina.Session("PreferenciasDeUsuario") Is Nothing Then Pagina.Session("PreferenciasDeUsuario") = New cPreferenciasDeUsuario
            Com.Log(cUtilLogin.GeneraTrazaLogin___(Pagina, "IniciarApliacion", Com.MiEmpleadoObject?.NbAlias, "", cUtilLogin.eFormatoTraza.Ninguno), "TRAZA")
            Return True
        End Function

        ''' <summary>Guarda el mensaje en Session("UltimoMensaje") y va a UrlRetorno, o a WFInfo.aspx que lo muestra.</summary>
        Public Sub MensajeRedirect(ByVal Mensaje As String, ByVal Response As HttpResponse, ByVal Session As HttpSessionState, Optional ByVal UrlRetorno As String = "",
                                   Optional ByVal TerminarRespuesta As Boolean = True, Optional ByVal Codigo As Integer = 0, Optional ByVal Abandonar As Boolean = False)
            Session("UltimoMensaje") = Mensaje
            If Abandonar Then Session.Abandon()
            ' An empty UrlRetorno goes to "./WFInfo.aspx", which is relative to the current page's
            ' folder. That is why WFSGExcel, which sits under xls, passes "../WFInfo.aspx". With
            ' TerminarRespuesta True the redirect ends the response with ThreadAbortException.
            Response.Redirect(If(cUtilCadena.IsNull(UrlRetorno), "./WFInfo.aspx", UrlRetorno), TerminarRespuesta)
        End Sub

        Public Sub MensajeRedirect(ByVal ex As Exception, ByVal Response As HttpResponse, ByVal Session As HttpSessionState)
            MensajeRedirect(ex.Message, Response, Session)
        End Sub

        Public Sub LogErrorYRedirect(ByVal Sender As Object, ByVal Mensaje As String, ByVal Com As cComunArea, ByVal Donde As String, ByVal Pagina As Page)
            ' The error is logged with category "ERROR" and the location written as the sender's
            ' class name, a dot, then Donde. Without an area it only redirects.
            If Com IsNot Nothing Then Com.Log(Mensaje, "ERROR", Sender.GetType.Name & "." & Donde)
            MensajeRedirect(Mensaje, Pagina.Response, Pagina.Session)
        End Sub

        Public Sub LogExcepcionYRedirect(ByVal Sender As Object, ByVal ex As Exception, ByVal Com As cComunArea, ByVal Donde As String, ByVal Pagina As Page)
            ' ThreadAbortException comes from a Response.Redirect or Response.End that is already
            ' ending the request. Logging it and redirecting again would replace that redirect, so
            ' it is ignored.
            If TypeOf ex Is Threading.ThreadAbortException Then Exit Sub
            LogErrorYRedirect(Sender, ex.Message, Com, Donde, Pagina)
        End Sub

        Public Function CalcularTituloDePagina(ByVal Com As cComunArea, ByVal Titulo As String) As String
            ' Without an area the title is not translated, but its "¬" marks are removed, so
            ' "¬Inicio" becomes "Inicio".
            If Com Is Nothing Then Return Titulo.Replace("¬", "")
            Dim Aplicacion = Com.Get_ConfigValue2("CONFIG_NOMBRE_DE_APLICACION")
            ' The application name is appended only when CONFIG_NOMBRE_DE_APLICACION has a value.
            ' For example, the translated title "Inicio" with the name "X" gives "Inicio - X".
            Return Com.GetWord(Titulo) & If(cUtilCadena.IsNull(Aplicacion), "", " - " & Aplicacion)
        End Function

        Public Function fAux_HeaderScript(ByVal Src As String, ByVal Version As String, ByVal Id As String) As Control
            Dim S As New HtmlControls.HtmlGenericControl("script")
            S.Attributes("type") = "text/javascript"
            ' A version is added as a query string, so Src "a.js" with Version "3" gives
            ' "a.js?v=3". An empty version leaves the address unchanged.
            S.Attributes("src") = Src & If(cUtilCadena.IsNull(Version), "", "?v=" & Version)
            ' The ID is set only when one is given. CargarJquery and CargaHojaDeEstilos look for
            ' these IDs in the header to avoid adding a tag twice.
            If Not cUtilCadena.IsNull(Id) Then S.ID = Id
            Return S
        End Function

        Public Function fAux_HeaderLink(ByVal Href As String, ByVal Version As String, ByVal Id As String) As Control
            Dim L As New HtmlControls.HtmlLink
            L.Href = Href & If(cUtilCadena.IsNull(Version), "", "?v=" & Version)
            L.Attributes("rel") = "stylesheet"
            L.Attributes("type") = "text/css"
            If Not cUtilCadena.IsNull(Id) Then L.ID = Id
            Return L
        End Function

        ''' <summary>Añade la hoja de estilos común a la cabecera si la página no la tiene ya.</summary>
        Public Sub CargaHojaDeEstilos(ByVal Pagina As Page, Optional ByVal Com As cComunArea = Nothing)
            ' Nothing is added when the page has no server-side head. It is also skipped when the
            ' head already has the page's own "MyStylesheet" or the "MyStylesheetCmn" link added
            ' here, so repeated calls don't duplicate it.
            If Pagina.Header Is Nothing OrElse Pagina.Header.FindControl("MyStylesheet") IsNot Nothing OrElse Pagina.Header.FindControl("MyStylesheetCmn") IsNot Nothing Then Exit Sub
            ' ResolveUrl maps "~" to the application root, so the path works from pages in
            ' subfolders.
            Pagina.Header.Controls.Add(fAux_HeaderLink(Pagina.ResolveUrl("~/CssCmn/cCSS.css"), String.Empty, "MyStylesheetCmn"))
        End Sub

        Public Sub CargarJquery(ByVal Com As cComunArea, ByVal Pagina As Page)
            If Pagina.Header Is Nothing OrElse Pagina.Header.FindControl("MyJquery") IsNot Nothing Then Exit Sub
            Pagina.Header.Controls.Add(fAux_HeaderScript(Pagina.ResolveUrl("~/Js/jquery/jquery-1.12.3.min.js"), String.Empty, "MyJquery"))
        End Sub

    End Module

End Namespace
