Imports _Apunte

''' <summary>J24, J25: the SQL console (WFSelectorGeneral) and the configuration page (WFConfigVisib).</summary>
Public Class AdministracionTests

    ''' <summary>The name of the submit button with that text on the last page.</summary>
    Private Shared Function Boton(ByVal N As Navegador, ByVal Texto As String) As String
        ' Returns the name of the first submit input whose value is exactly Texto, so Texto must
        ' match the button's text as written on the page. If the last page has no such button, the
        ' failed match gives an empty string.
        Return Regex.Match(N.Cuerpo, "<input type=""submit"" name=""([^""]+)"" value=""" & Texto & """").Groups(1).Value
    End Function

    ''' <summary>What a browser posts of the last page's text boxes and ticked checkboxes, with the given changes.</summary>
    Private Shared Function Campos(ByVal N As Navegador, ByVal Cambios As Dictionary(Of String, String)) As Dictionary(Of String, String)
        ' Collects only text boxes and ticked checkboxes, which is what this helper treats as a
        ' browser's post. Inputs of other types are left out unless Cambios adds them.
        Dim D As New Dictionary(Of String, String)
        For Each M As Match In Regex.Matches(N.Cuerpo, "<input [^>]*>")
            ' An input without a name attribute lands under the empty-string key.
            Dim Nombre = Regex.Match(M.Value, "name=""([^""]+)""").Groups(1).Value
            ' The value attribute is HTML-encoded in the markup, so it is decoded before it is
            ' posted back. For example, "a &amp; b" is posted as "a & b".
            If M.Value.Contains("type=""text""") Then D(Nombre) = Net.WebUtility.HtmlDecode(Regex.Match(M.Value, "value=""([^""]*)""").Groups(1).Value)
            If M.Value.Contains("type=""checkbox""") AndAlso M.Value.Contains("checked=") Then D(Nombre) = "on"
        Next
        For Each K In Cambios.Keys
            ' A Nothing value drops the field from the post, and any other value adds or
            ' overwrites it. For example, {"TxtNuevaOpcion", Nothing} later keeps the add-option
            ' box out of a save.
            If Cambios(K) Is Nothing Then D.Remove(K) Else D(K) = Cambios(K)
        Next
        Return D
    End Function

    Private Shared Function Consola(ByVal N As Navegador, ByVal Sql As String, ByVal Texto As String) As String
        ' Posts only the SQL text and one button. The button's name is read from the current page,
        ' so the console must be the last page loaded.
        Return N.Post("WFSelectorGeneral.aspx", New Dictionary(Of String, String) From {{"txtSqlTextArea", Sql}, {Boton(N, Texto), Texto}})
    End Function

    <Fact>
    Public Sub WFSelectorGeneral_TrasCuatroClicsEjecutaConsultasConfirmaCambiosYExporta()
        Dim N = Navegador.Entrar("admin")
        N.Get("WFSelectorGeneral.aspx")
        ' The text area is checked as absent before each of the five posts, so it first appears
        ' only after the fifth post.
        For i = 1 To 5
            Assert.DoesNotContain("txtSqlTextArea", N.Cuerpo)
            N.Post("WFSelectorGeneral.aspx", New Dictionary(Of String, String) From {{"ButtonRet", "Volver"}})
        Next
        Assert.Contains("txtSqlTextArea", N.Cuerpo)

        Consola(N, "SELECT alias FROM usuarios ORDER BY dni", "Ejecutar")
        ' The admin row must come before pepe's, as ORDER BY dni requires.
        Assert.Matches("<td class="" PWTableCell "">admin</td>[\s\S]*>pepe<", N.Cuerpo)

        Consola(N, "DROP TABLE sys_log", "Ejecutar")
        Assert.Contains("No está permitido ejecutar consultas con drop", N.Texto)

        ' A plain Ejecutar of an UPDATE only reports how many rows it would change. The next steps
        ' show that a change is applied only when Confimar is sent with that same SQL text.
        Consola(N, "UPDATE sys_opciones SET texto = 'CONSOLA' WHERE nombre = 'SINC_LOG_APP'", "Ejecutar")
        Assert.Contains("La consulta Modificará 1 Registros", N.Texto)
        ' Confirming with SQL that differs from the verified statement is refused with a message.
        Consola(N, "SELECT texto FROM sys_opciones WHERE nombre = 'SINC_LOG_APP'", "Confimar")
        Assert.Contains("se ha modificado la sql verificada", N.Texto)
        Consola(N, "UPDATE sys_opciones SET texto = 'CONSOLA' WHERE nombre = 'SINC_LOG_APP'", "Ejecutar")
        Consola(N, "UPDATE sys_opciones SET texto = 'CONSOLA' WHERE nombre = 'SINC_LOG_APP'", "Confimar")
        Consola(N, "SELECT texto FROM sys_opciones WHERE nombre = 'SINC_LOG_APP'", "Ejecutar")
        ' After Ejecutar and then Confimar with the same UPDATE, the new value can be read back.
        Assert.Contains(">CONSOLA</td>", N.Cuerpo)

        Consola(N, "SELECT alias, email FROM usuarios WHERE dni = 1002", "Excel")
        ' The export is delivered through an iframe whose relative src is HTML-decoded before it
        ' is fetched. The content type is compared without any "; charset" parameter.
        Dim Src = Regex.Match(N.Cuerpo, "<iframe id=""IfrDnx""[^>]*src=""\./([^""]+)""").Groups(1).Value
        N.Get(Net.WebUtility.HtmlDecode(Src))
        Assert.Equal("application/vnd.ms-excel", N.Cabeceras("Content-Type").Split(";"c)(0))
        Assert.Contains("<td>pepe</td><td>pepe@apunte.local</td>", N.Cuerpo)
    End Sub

    <Fact>
    Public Sub WFSelectorGeneral_SinSuperadministrador_NoSeDesbloquea()
        ' The same five posts do not unlock the console for a non-superadministrator user. The
        ' export page answers such a user with a redirect.
        Dim N = Navegador.Entrar("pepe")
        N.Get("WFSelectorGeneral.aspx")
        For i = 1 To 5
            N.Post("WFSelectorGeneral.aspx", New Dictionary(Of String, String) From {{"ButtonRet", "Volver"}})
        Next
        Assert.DoesNotContain("txtSqlTextArea", N.Cuerpo)
        N.Get("xls/WFSGExcel.aspx")
        Assert.Equal(302, N.Status)
    End Sub

    <Fact>
    Public Sub WFConfigVisib_GuardaElementoYOpcionAniadida()
        Dim N = Navegador.Entrar("admin")
        N.Get("WFConfigVisib.aspx")
        For Each Id In {"WFOpcionesButtonGuardarCambios2", "BTActEstatic", "BTEsquemaXMLV", "LinkVolver"}
            ' For each button, the background image is taken from the page's inline style and
            ' fetched. The Min of what TamanioImagen reports must be at least 16, and the Id
            ' serves as the failure message.
            Assert.True(Navegador.TamanioImagen(Regex.Match(N.Cuerpo, "#" & Id & " \{ background-image:url\('([^']*)'\)").Groups(1).Value).Min >= 16, Id)
        Next
        ' A new Navegador that has not logged in can still read the stylesheet.
        Assert.Contains(".PWCabButton { display: inline-block; width: 32px; height: 32px;", New Navegador().Get("CssCmn/cCSS.css"))
        ' The image button is pressed by posting its .x and .y coordinates, as a browser does for
        ' image inputs.
        N.Post("WFConfigVisib.aspx", Campos(N, New Dictionary(Of String, String) From {
               {"TXT__CONFIG_FIRMA_CORREO", "Un saludo"}, {"CHK__CONFIG_FIRMA_CORREO", "on"},
               {"WFOpcionesButtonGuardarCambios2.x", "1"}, {"WFOpcionesButtonGuardarCambios2.y", "1"}}))
        N.Post("WFConfigVisib.aspx", Campos(N, New Dictionary(Of String, String) From {{"LBOpciones", "Opciones"}}))
        ' Adding an option name that already exists fails with a message.
        N.Post("WFConfigVisib.aspx", Campos(N, New Dictionary(Of String, String) From {{"TxtNuevaOpcion", "SINC_LOG_APP"}, {"BtnAniadirOpcion", "Añadir opción"}}))
        Assert.Contains("No se pudo añadir opción", N.Texto)
        N.Post("WFConfigVisib.aspx", Campos(N, New Dictionary(Of String, String) From {{"TxtNuevaOpcion", "OPCION_NUEVA"}, {"BtnAniadirOpcion", "Añadir opción"}}))
        ' The lazy match takes the first TxtOpcion_ field after the new option's cell, which is
        ' that row's text box. Its numeric suffix is not known in advance.
        Dim Txt = Regex.Match(N.Cuerpo, "<td class="" PWTableCell "" style=""text-align:left;"">OPCION_NUEVA</td>[\s\S]*?name=""(TxtOpcion_\d+)""").Groups(1).Value
        N.Post("WFConfigVisib.aspx", Campos(N, New Dictionary(Of String, String) From {
               {Txt, "valor nuevo"}, {"TxtNuevaOpcion", Nothing}, {"WFOpcionesButtonGuardarCambios2.x", "1"}, {"WFOpcionesButtonGuardarCambios2.y", "1"}}))
        ' After the saves, the page still carries exactly one #LinkVolver style rule.
        Assert.Single(Regex.Matches(N.Cuerpo, "#LinkVolver \{"))

        ' Reloading the page confirms that the ticked checkbox and the text from the first save
        ' were stored.
        N.Get("WFConfigVisib.aspx")
        Assert.Matches("<input id=""CHK__CONFIG_FIRMA_CORREO"" type=""checkbox"" name=""CHK__CONFIG_FIRMA_CORREO"" checked=""checked"" />", N.Cuerpo)
        Assert.Contains("value=""Un saludo"" name=""TXT__CONFIG_FIRMA_CORREO""", N.Cuerpo)
        N.Post("WFConfigVisib.aspx", Campos(N, New Dictionary(Of String, String) From {{"LBOpciones", "Opciones"}}))
        Assert.Matches(">OPCION_NUEVA</td>[\s\S]*?value=""valor nuevo""", N.Cuerpo)
        ' Posting infoprevent as 0 together with LBOpciones ends in a redirect to WFInfo.aspx.
        N.Post("WFConfigVisib.aspx", Campos(N, New Dictionary(Of String, String) From {{"infoprevent", "0"}, {"LBOpciones", "Opciones"}}))
        Assert.EndsWith("/WFInfo.aspx", N.Location)
    End Sub

    <Fact>
    Public Sub WFConfigVisib_PaginaPropia_SoloLoModificable()
        Dim N = Navegador.Entrar("pepe")
        ' Without usr this user is redirected. With their own dni 1002 the page opens, while
        ' another user's dni (1001) redirects.
        N.Get("WFConfigVisib.aspx")
        Assert.Equal(302, N.Status)
        N.Get("WFConfigVisib.aspx?usr=1002")
        Assert.Equal(200, N.Status)
        Assert.Contains("TXT__CONFIG_CULTURA", N.Cuerpo)
        Assert.Contains("TXT__CONFIG_FIRMA_CORREO", N.Cuerpo)
        ' On the user's own page only the modifiable settings are shown, so the application name
        ' setting is missing.
        Assert.DoesNotContain("CONFIG_NOMBRE_DE_APLICACION", N.Cuerpo)
        N.Post("WFConfigVisib.aspx?usr=1002", Campos(N, New Dictionary(Of String, String) From {{"LBOpciones", "Opciones"}}))
        N.Post("WFConfigVisib.aspx?usr=1002", Campos(N, New Dictionary(Of String, String) From {{"TxtNuevaOpcion", "OPCION_DE_PEPE"}, {"BtnAniadirOpcion", "Añadir opción"}}))
        ' The attempt to add an option from the user's page must leave no row in sys_options.
        Assert.True(New _Comunes.cSelect_(NuevoComunArea().BaseDatos, "SELECT 1 FROM sys_opciones WHERE nombre = 'OPCION_DE_PEPE'").EOF)
        N.Get("WFConfigVisib.aspx?usr=1001")
        Assert.Equal(302, N.Status)
    End Sub

    <Fact>
    Public Sub Configuracion_GuardadaParaOtroPropietario_EsFilaNuevaYLaComunQueda()
        Dim Conf As New cSysConfiguracionWeb(NuevoComunArea())
        Conf.LoadXDNI("1002")
        Dim Item = CType(Conf.Items("CONFIG_FIRMA_CORREO"), cItemConfWeb)
        ' An empty XDNI means that the item loaded for 1002 comes from the common row.
        Assert.Equal("", Item.XDNI)
        ' Clearing Id and setting XDNI makes Save store a new row for 1002 rather than update the
        ' common one. LoadComunes later proves the common row kept its old value.
        Item.Value2 = "Saludos de Pepe" : Item.Id = "" : Item.XDNI = "1002"
        Conf.Save("1002")
        Conf.LoadXDNI("1002")
        Item = CType(Conf.Items("CONFIG_FIRMA_CORREO"), cItemConfWeb)
        Assert.Equal({"1002", "Saludos de Pepe"}, {Item.XDNI, Item.Value2})
        Conf.LoadComunes()
        Assert.NotEqual("Saludos de Pepe", CType(Conf.Items("CONFIG_FIRMA_CORREO"), cItemConfWeb).Value2)
    End Sub

End Class
