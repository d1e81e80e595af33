Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Web
Imports System.Web.SessionState
Imports System.Web.UI
Imports _Apunte

''' <summary>J26: WFLicencia.aspx and the licence check (cCheckLc) that the sign-in page runs.</summary>
Public Class LicenciaTests

    ''' <summary>A licence file in the product's format whose signature is not the maker's.</summary>
    Private Shared Function LicenciaFalsa(ByVal Tipo As String) As String
        Dim Detalle = "<Detalle><TipoLicenciamiento>" & Tipo & "</TipoLicenciamiento><Nombre>Total</Nombre><FechaLimite>2099-12-31</FechaLimite>" &
                      "<ProcesosAnio>-1</ProcesosAnio><Usuarios>-1</Usuarios><Fases>-1</Fases></Detalle>"
        ' Datos holds the detail as Base64 of its UTF-8 bytes; Firma holds 256 zero bytes.
        Return "<Licencia><Datos>" & Convert.ToBase64String(Encoding.UTF8.GetBytes(Detalle)) & "</Datos><Firma>" & Convert.ToBase64String(New Byte(255) {}) & "</Firma></Licencia>"
    End Function

    Private Shared Function Contar(ByVal Com As cComunArea, ByVal Tabla As String) As Integer
        ' Tabla is spliced into the SQL, so a WHERE clause may follow the table name, as the
        ' request count below does.
        Return CInt(New _Comunes.cSelect_(Com.BaseDatos, "SELECT COUNT(*) FROM " & Tabla).Campo(0))
    End Function

    Private Shared Function Campo(ByVal Cuerpo As String, ByVal Patron As String) As String
        ' Returns the first capture group, or an empty string when the pattern does not match.
        Return Regex.Match(Cuerpo, Patron).Groups(1).Value
    End Function

    <Fact>
    Public Sub WFLicencia_SinSesion_CreaDescargaYBorraSolicitudes()
        ' A fresh Navegador has no session, which this page must accept.
        Dim N As New Navegador
        N.Get("WFLicencia.aspx")
        Assert.Equal(200, N.Status)
        Assert.Contains("No hay licencia", N.Texto)
        Assert.Matches("name=""ButtonCrearSolicitud"" value=""Crear solicitud de licencia""", N.Texto)
        Assert.DoesNotContain("BtSolic", N.Cuerpo)
        Dim Estilos As New Navegador
        ' The stylesheet address taken from the page is fetched on its own to show the page's
        ' static files are served.
        Estilos.Get(Campo(N.Cuerpo, "href=""([^""]*bootstrap.min.css)"""))
        Assert.Equal(200, Estilos.Status)

        N.Post("WFLicencia.aspx", New Dictionary(Of String, String) From {{"ButtonCrearSolicitud", "Crear solicitud de licencia"}})
        ' The id is 32 lowercase hex digits, the form Guid gives with format "N", and it names
        ' both of the request's image buttons.
        Dim Id = Campo(N.Cuerpo, "name=""BtSolic([0-9a-f]{32})""")
        Assert.NotEmpty(Id)
        Assert.Contains("name=""BtDel" & Id & """", N.Cuerpo)
        For Each Boton In {"BtSolic", "BtDel"}
            Assert.True(Navegador.TamanioImagen(Campo(N.Cuerpo, "name=""" & Boton & Id & """[^>]*src=""([^""]*)""")).Min >= 16, Boton)
        Next
        Assert.Contains(Date.Now.ToString("dd/MM/yyyy"), N.Texto)
        ' Kept because the download replaces Cuerpo with the XML file, and the delete click must
        ' post this page's hidden state.
        Dim Pagina = N.Cuerpo

        N.Post("WFLicencia.aspx", New Dictionary(Of String, String) From {{"BtSolic" & Id & ".x", "1"}, {"BtSolic" & Id & ".y", "1"}})
        Assert.Equal(200, N.Status)
        ' The download is an attachment whose file name and root element both carry the request
        ' id.
        Assert.Contains("filename=""SolicitudLicencia_" & Id & ".xml""", N.Cabeceras("Content-Disposition"))
        Assert.StartsWith("<SolicitudLicencia><Id>" & Id & "</Id>", N.Cuerpo)

        N.Cuerpo = Pagina
        N.Post("WFLicencia.aspx", New Dictionary(Of String, String) From {{"BtDel" & Id & ".x", "1"}, {"BtDel" & Id & ".y", "1"}})
        Assert.DoesNotContain(Id, N.Cuerpo)
        N.Get("WFLicencia.aspx")
        ' The request is also gone on a fresh load, not just from the postback reply.
        Assert.DoesNotContain(Id, N.Cuerpo)
    End Sub

    <Fact>
    Public Sub WFLicencia_CargarLicencia_SeRechazaSinLaClaveDelFabricante()
        Dim Com = NuevoComunArea()
        For Each Tipo In {"XInstalacion", "XProyectos"}
            Dim N As New Navegador
            N.Get("WFLicencia.aspx")
            ' Navegador.Post only sends url-encoded forms, so this upload builds a multipart body
            ' by hand with a unique boundary.
            Dim Limite = "----limite" & Guid.NewGuid.ToString("N")
            Dim Cuerpo As New StringBuilder
            ' The pattern expects name, id and value in that order, as the page writes its hidden
            ' fields.
            For Each M As Match In Regex.Matches(N.Cuerpo, "<input type=""hidden"" name=""([^""]*)"" id=""[^""]*"" value=""([^""]*)""")
                Cuerpo.Append("--" & Limite & vbCrLf & "Content-Disposition: form-data; name=""" & M.Groups(1).Value & """" & vbCrLf & vbCrLf & WebUtility.HtmlDecode(M.Groups(2).Value) & vbCrLf)
            Next
            ' The button field has to be in the body for the server to run the upload's handler.
            Cuerpo.Append("--" & Limite & vbCrLf & "Content-Disposition: form-data; name=""ButtonCargarSolicitud""" & vbCrLf & vbCrLf & "x" & vbCrLf)
            Cuerpo.Append("--" & Limite & vbCrLf & "Content-Disposition: form-data; name=""FileUploadCargarSolicitud""; filename=""licencia.lic""" & vbCrLf &
                          "Content-Type: application/octet-stream" & vbCrLf & vbCrLf & LicenciaFalsa(Tipo) & vbCrLf & "--" & Limite & "--" & vbCrLf)
            Dim R = CType(WebRequest.Create(Navegador.Base & "/WFLicencia.aspx"), HttpWebRequest)
            R.Method = "POST"
            R.CookieContainer = N.Cookies
            R.ContentType = "multipart/form-data; boundary=" & Limite
            Dim Datos = Encoding.UTF8.GetBytes(Cuerpo.ToString)
            Using S = R.GetRequestStream()
                S.Write(Datos, 0, Datos.Length)
            End Using
            ' Unlike Navegador, an error status here is not caught and fails the test.
            Using Resp = CType(R.GetResponse(), HttpWebResponse), L As New StreamReader(Resp.GetResponseStream())
                N.Cuerpo = L.ReadToEnd()
            End Using
            Assert.Contains("alert('La licencia no ha podido validarse: la firma no es del fabricante');", N.Texto)
            Assert.Contains("No hay licencia", N.Texto)
        Next
        ' Nothing from either upload was stored, neither as an installed licence nor on a request
        ' row.
        Assert.Equal(0, Contar(Com, "sys_licencia"))
        Assert.Equal(0, Contar(Com, "sys_licrequest WHERE licencia <> ''"))
    End Sub

    <Fact>
    Public Sub FicheroDeLicencia_SeLeePeroNoSeValidaSinLaFirmaDelFabricante()
        Dim Mensaje As String = ""
        ' Content without the expected parts gives no object and a format message.
        Assert.Null(cLicInfo.Crear_LicInfoObject("<Licencia>sin datos</Licencia>", Mensaje))
        Assert.Equal("¬El fichero de licencia no tiene un formato válido", Mensaje)

        Dim L = cLicInfo.Crear_LicInfoObject(LicenciaFalsa("XInstalacion"), Mensaje)
        ' The type in the detail decides the subclass and TipoLicenciamiento, and the detail
        ' fields are read with no signature check.
        Assert.IsType(Of cLicInfoXInstalacion)(L)
        Assert.Equal("Total", L.LDetail.Nombre)
        Assert.Equal(New Date(2099, 12, 31), L.LDetail.FechaLimite.Fecha)
        Assert.Equal(-1, L.LDetail.Usuarios)
        Assert.Equal(cLicInfo.eTipoDeLicenciamiento.XProyectos, cLicInfo.Crear_LicInfoObject(LicenciaFalsa("XProyectos"), Mensaje).TipoLicenciamiento)

        ' The signature is checked only on validation, and it fails.
        Assert.False(L.ValidarLicencia(NuevoComunArea(), LicenciaFalsa("XInstalacion"), Mensaje))
        Assert.Equal("¬La licencia no ha podido validarse: la firma no es del fabricante", Mensaje)
    End Sub

    <Fact>
    Public Sub LicenciaEnVigor_NingunaValeAunqueEsteEnLaBaseDeDatos()
        Dim Com = NuevoComunArea()
        Dim Mensaje As String = ""
        Assert.Null(Com.Licencia)
        Assert.False(Com.ComprobarValidezDeLicencia(Mensaje))
        Assert.Equal("¬No hay licencia", Mensaje)
        Try
            ' A licence stored on a request row is loaded but still fails validation.
            Com.BaseDatos.Ejecutar("INSERT INTO sys_licrequest (id, licencia, fechacarga) VALUES ('p1', @l, @f)", "@l", LicenciaFalsa("XProyectos"), "@f", Date.Now)
            Assert.False(Com.ComprobarValidezDeLicencia(Mensaje))
            Assert.Equal("p1", Com.Licencia.Id)
            Assert.Equal("¬La licencia no ha podido validarse: la firma no es del fabricante", Mensaje)

            ' A row in sys_licencia takes precedence over the request row: the loaded licence
            ' becomes the XInstalacion one.
            Com.BaseDatos.Ejecutar("INSERT INTO sys_licencia (id, licencia, fechacarga) VALUES ('i1', @l, @f)", "@l", LicenciaFalsa("XInstalacion"), "@f", Date.Now)
            Assert.False(Com.ComprobarValidezDeLicencia(Mensaje))
            Assert.Equal(cLicInfo.eTipoDeLicenciamiento.XInstalacion, Com.Licencia.TipoLicenciamiento)
            Assert.Equal("¬La licencia no ha podido validarse: la firma no es del fabricante", Mensaje)
            Assert.True(Com.Licencia.Delete(Com))
            ' After the installed licence is deleted the check falls back to request p1; folding
            ' both outcomes into one value makes a passing check fail the assertion too.
            Assert.Equal("p1", If(Com.ComprobarValidezDeLicencia(Mensaje), "", Com.Licencia.Id))
        Finally
            ' Cleanup runs even on failure so other tests start with no stored licence.
            Com.BaseDatos.Ejecutar("DELETE FROM sys_licencia")
            Com.BaseDatos.Ejecutar("DELETE FROM sys_licrequest WHERE id = 'p1'")
        End Try
    End Sub

    ''' <summary>A sign-in page: runs the check on load, as Default.aspx does.</summary>
    Private Class PaginaDeEntrada
        Inherits Page
        Public Com As cComunArea

        ''' <summary>
        ''' Only the check runs on load; the base handler is not called.
        ''' </summary>
        Protected Overrides Sub OnLoad(ByVal e As EventArgs)
            Call New cCheckLc().Check(Com, Me)
        End Sub
    End Class

    Private Shared Function Entrar(ByVal Com As cComunArea) As HttpContext
        Dim Contexto As New HttpContext(New HttpRequest("Default.aspx", "http://127.0.0.1/Default.aspx", ""), New HttpResponse(New StringWriter))
        SessionStateUtility.AddHttpSessionStateToContext(Contexto, New HttpSessionStateContainer("s", New SessionStateItemCollection, New HttpStaticObjectsCollection, 20, True,
                                                                                                 HttpCookieMode.UseCookies, SessionStateMode.InProc, False))
        ' ProcessRequest runs the page lifecycle, so the check runs in OnLoad and any redirect it
        ' issues is left in the returned context's response.
        Call New PaginaDeEntrada With {.Com = Com}.ProcessRequest(Contexto)
        Return Contexto
    End Function

    <Fact>
    Public Sub CheckLc_SinLicenciaValida_VaAWFLicencia_OMuestraElMotivoSiEstaDeshabilitada()
        Dim C = Entrar(NuevoComunArea())
        Assert.Equal(302, C.Response.StatusCode)
        Assert.EndsWith("/WFLicencia.aspx?app=apunte", C.Response.RedirectLocation)

        Dim Com = NuevoComunArea()
        Try
            ' The change is made in the shared database and undone in Finally; the common area is
            ' built afterwards so it reads the disabled page.
            Com.BaseDatos.Ejecutar("UPDATE sys_configuracionweb SET habilitado = false WHERE clave = 'ASPX_WFLICENCIA'")
            C = Entrar(NuevoComunArea())
            Assert.EndsWith("/WFInfo.aspx", C.Response.RedirectLocation)
            Assert.Equal("¬No hay licencia", C.Session("UltimoMensaje"))
            ' The message kept in the session is a text known to the language tables.
            Assert.True(Com.MiIdioma.TieneTextoIdioma(C.Session("UltimoMensaje")))
            ' The running program reads the same database, so it also refuses WFLicencia.aspx and
            ' redirects to WFInfo.aspx.
            Dim N As New Navegador
            N.Get("WFLicencia.aspx")
            Assert.EndsWith("/WFInfo.aspx", N.Location)
            N.Get("WFInfo.aspx")
            Assert.Contains("El recurso al que intenta acceder no se encuentra o está deshabilitado", N.Texto)
        Finally
            Com.BaseDatos.Ejecutar("UPDATE sys_configuracionweb SET habilitado = true WHERE clave = 'ASPX_WFLICENCIA'")
        End Try
    End Sub

End Class
