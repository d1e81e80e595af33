Imports _Apunte

''' <summary>J27, J28: WFFormulario, WFBusquedaForm and the results list; rules of the searches.</summary>
Public Class FormulariosTests

    Private Shared Function Boton(ByVal Id As String) As Dictionary(Of String, String)
        ' An image button posts its click as the coordinates Id.x and Id.y; sending both is how
        ' ASP.NET sees that button pressed.
        Return New Dictionary(Of String, String) From {{Id & ".x", "1"}, {Id & ".y", "1"}}
    End Function

    <Fact>
    Public Sub WFFormulario_MuestraGuardaYCierra()
        Dim N = Navegador.Entrar("admin")
        Dim Url = "WFFormulario.aspx?form=Actividad&id=104&cab=1"
        N.Get(Url)
        ' Texto is the entity-decoded body, so the accented value can be compared as written.
        Assert.Contains("value=""Reunión de equipo"" name=""Campo1""", N.Texto)
        Assert.Contains(">Actividad</span>", N.Cuerpo)
        ' Captures the src of the save-and-close, save and close icons; each must load and measure
        ' at least 16 px on its shorter side.
        Dim Iconos = Regex.Matches(N.Cuerpo, "id=""WFFormulario_(?:GUARDARySALIR|GUARDAR|CERRAR)""[^>]*src=""([^""]*)""")
        Assert.Equal(3, Iconos.Count)
        For Each Icono As Match In Iconos
            Assert.True(Navegador.TamanioImagen(Icono.Groups(1).Value).Min >= 16, Icono.Value)
        Next
        ' Post reuses the hidden state of the page just fetched, adds the click and replaces only
        ' Campo1.
        Dim Cambios = Boton("WFFormulario_GUARDAR")
        Cambios("Campo1") = "Reunión semanal"
        N.Post(Url, Cambios)
        Assert.Contains("alert('Se han guardado los datos')", N.Texto)
        ' The record's date is read straight from the table and must be unchanged, so saving one
        ' field leaves the others as they were.
        Assert.Equal(#2024-03-05 16:00#, Agenda(104, "fecha"))
        N.Get("WFFormulario.aspx?form=Actividad&id=104")
        Assert.Contains("value=""Reunión semanal"" name=""Campo1""", N.Texto)
        ' The form is fetched again so the close click is posted with this page's hidden state
        ' rather than the save reply's.
        N.Get(Url)
        N.Post(Url, Boton("WFFormulario_CERRAR"))
        Assert.Contains("window.close();", N.Cuerpo)
        N.Get("WFFormulario.aspx?form=NoExiste&id=1")
        ' An unknown form name still renders the page, with an empty form container.
        Assert.Contains("id=""DivFormulario"" class="" PWFondo """, N.Cuerpo)
        N.Get("WFFormulario.aspx?form=Actividad&id=abc&cab=1")
        Assert.Matches("onload=""alert\(", N.Cuerpo)
    End Sub

    Private Shared Function Agenda(ByVal Id As Integer, ByVal Columna As String) As Object
        ' The id is a query parameter, but the column name is concatenated into the SQL, so only
        ' the fixed names the tests pass belong here.
        Return New _Comunes.cSelect_(NuevoComunArea().BaseDatos, "SELECT " & Columna & " FROM agenda WHERE id = @id", "@id", Id).CampoSiExiste(0, Nothing)
    End Function

    <Fact>
    Public Sub WFFormulario_SoloLecturaNoGuarda_BotonesSinCaja_RegistroNuevoConContrato()
        Dim N = Navegador.Entrar("admin")
        Dim Url = "WFFormulario.aspx?form=Actividad&id=101&cab=1&readonly=1"
        N.Get(Url)
        N.Post(Url, Boton("WFFormulario_GUARDAR"))
        Assert.DoesNotContain("Se han guardado los datos", N.Texto)
        N.Get("WFFormulario.aspx?form=panelcontrol.lanzadores&id=1&cab=1")
        Assert.DoesNotContain("CampoB", N.Cuerpo)
        ' Id 900 does not exist yet; saving creates it, and the new row is tied to contract 1.
        Url = "WFFormulario.aspx?form=Actividad&id=900&cab=1"
        N.Get(Url)
        Dim Cambios = Boton("WFFormulario_GUARDAR")
        Cambios("Campo1") = "Actividad nueva"
        N.Post(Url, Cambios)
        Assert.Contains("alert('Se han guardado los datos')", N.Texto)
        Assert.Equal("Actividad nueva", Agenda(900, "asunto"))
        Assert.Equal(1, Agenda(900, "contrato"))
    End Sub

    <Fact>
    Public Sub EsquemaXML_DeUnFormulario_EsElDeSusTablas()
        Dim Com = NuevoComunArea()
        Dim Carpeta = IO.Path.Combine(Com.SessionAppPath, "EsquemaXML")
        ' The folder is emptied first so only files written by this generation are listed.
        If IO.Directory.Exists(Carpeta) Then IO.Directory.Delete(Carpeta, True)
        Com.GenerarEsquemaXMLV1("Actividad")
        Assert.Equal({"agenda.xml"}, IO.Directory.GetFiles(Carpeta).Select(Function(F) IO.Path.GetFileName(F)))
    End Sub

    <Fact>
    Public Sub WFBusquedaForm_BuscaListaYLimpia()
        Dim N = Navegador.Entrar("admin")
        N.Get("WFBusquedaForm.aspx")
        Assert.Contains("Por asunto y estado", N.Cuerpo)
        ' __EVENTTARGET names the link button whose click the server runs, the field the page's
        ' postback script fills in.
        N.Post("WFBusquedaForm.aspx", New Dictionary(Of String, String) From {{"__EVENTTARGET", "BusquedaLB1"}})
        Assert.Contains("<tr id=""Busqueda1"" style=""cursor:pointer;"" class="" active "">", N.Cuerpo)
        Dim Buscar As New Dictionary(Of String, String) From {{"__EVENTTARGET", "LinkButtonRefrescar"}, {"Campo5", "presupuesto"}, {"Campo6", "pendiente"}}
        N.Post("WFBusquedaForm.aspx", Buscar)
        Dim Src = Regex.Match(N.Texto, "id=""IframeResultados"" src=""([^""]*)""").Groups(1).Value
        Assert.Equal("./WFRedirect.aspx?rwait=1&url=./WFListaActividades.aspx?Identif=BusquedaPre&NodeTag=WFListaActividades_Busqueda1&IFRRedim=IframeResultados&IdRep=", Src)
        Dim Busqueda = N.Cuerpo
        ' The text after "url=" (4 characters, hence + 4) is the list page, requested directly.
        N.Get(Src.Substring(Src.IndexOf("url=") + 4))
        Dim Filas = Regex.Matches(N.Cuerpo, "<tr>\s*<td>(\d+)</td>").Cast(Of Match).Select(Function(M) M.Groups(1).Value)
        Assert.Equal({"101", "102"}, Filas)
        ' Restoring the search page makes the next Post take its hidden state from it rather than
        ' from the results list.
        N.Cuerpo = Busqueda
        Buscar("Campo5") = "nada parecido"
        N.Post("WFBusquedaForm.aspx", Buscar)
        Assert.Contains("id=""IframeResultados"" src=""./WFInfo.aspx?msj=¬MSJ0002""", N.Texto)
        N.Post("WFBusquedaForm.aspx", New Dictionary(Of String, String) From {{"__EVENTTARGET", "LinkButtonLimpiar"}, {"Campo5", "nada parecido"}, {"Campo6", "pendiente"}})
        Assert.Contains("<input type=""text"" name=""Campo5""", N.Cuerpo)
        Assert.Contains("<input type=""text"" name=""Campo6""", N.Cuerpo)
        Assert.Contains("id=""IframeResultados"" src=""./WFVacia.aspx""", N.Cuerpo)
        N.Post("WFBusquedaForm.aspx?traducir=1", New Dictionary(Of String, String) From {{"__EVENTTARGET", "LinkButtonLimpiar"}})
        Assert.Contains("id=""IframeResultados"" src=""./WFVacia.aspx?traducir=1""", N.Cuerpo)
    End Sub

    Private Shared Function Buscar(ByVal Contrato As Integer, ByVal IdBusqueda As String, ByVal ParamArray Criterios() As String) As String
        Dim B As New cBusqueda(NuevoComunArea())
        Assert.True(B.LoadXId(IdBusqueda))
        B.CargaDatosDelFormularioDeBusqueda(Contrato)
        For Each E As cCatalogFormularioElementoDiseno In B.FormularioBusqueda.ElementosDiseno
            ' Criterios alternates column name and value: for
            ' {"asunto","PRESUPUESTO","estado","pendiente"} estado is found at 2 and gets element
            ' 3. A column missing from the list gives IndexOf -1, so it takes element 0, the first
            ' name.
            E.Valor = Criterios(Array.IndexOf(Criterios, E.Columna) + 1)
        Next
        ' Values are saved for the contract first; the ids then come back comma-separated, or as
        ' an empty string when nothing matches.
        B.FormularioBusqueda.GuardarValoresDelFormulario_(Contrato.ToString, "", True, True, False, False, False, "", "", True, False, True)
        Return B.GetListaIDSResultadoBusqueda()
    End Function

    <Fact>
    Public Sub Busqueda_IdsSegunLosCriteriosGuardados()
        ' Upper-case PRESUPUESTO returns the same rows as the lower-case text used through the web
        ' form.
        Assert.Equal("101,102", Buscar(90, "1", "asunto", "PRESUPUESTO", "estado", "pendiente"))
        Assert.Equal("103", Buscar(90, "1", "asunto", "presupuesto", "estado", "hecho"))
        Assert.Equal("", Buscar(90, "1", "asunto", "presupuesto", "estado", "otro"))
        Assert.Equal("101,104", Buscar(91, "2", "desde", "2024-03-01", "hasta", "2024-03-05"))
        ' Criteria are read back from what was saved for the contract.
        Buscar(92, "1", "asunto", "", "estado", "hecho")
        Dim B As New cBusqueda(NuevoComunArea())
        ' A fresh search reads what was saved per contract: 92 was saved with estado hecho and an
        ' empty asunto, giving 103, while 90 was last saved with estado otro, which matches
        ' nothing.
        B.LoadXId("1")
        B.CargaDatosDelFormularioDeBusqueda(92)
        Assert.Equal("103", B.GetListaIDSResultadoBusqueda())
        B.CargaDatosDelFormularioDeBusqueda(90)
        Assert.Equal("", B.GetListaIDSResultadoBusqueda())
        Assert.False(B.LoadXId("999"))
    End Sub

End Class
