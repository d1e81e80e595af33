''' <summary>J20 and J21: the small pages and the pages that only render their markup.</summary>
Public Class PaginasSimplesTests

    <Fact>
    Public Sub WFRedirect_VaALaUrlYMuestraLaCapaDeRecarga()
        Dim N As New Navegador
        ' With rwait=1 and a relative url, the body's onload sends the browser to that url (quotes
        ' HTML-encoded) and the reload layer is shown. An absolute external url gets no onload at
        ' all (173).
        Dim Html = N.Get("WFRedirect.aspx?rwait=1&url=./WFVacia.aspx")
        Assert.Equal(200, N.Status)
        Assert.Contains("onload=""location.href=&#39;./WFVacia.aspx&#39;;""", Html)
        Assert.Matches("id=""DivCapaRecarga""[^>]*display:block", Html)
        Assert.DoesNotContain("onload", N.Get("WFRedirect.aspx?url=http://example.com/"))
    End Sub

    <Fact>
    Public Sub WFRedirect_SinEsperaNiUrl_NoRedirige()
        Dim N As New Navegador
        Dim Html = N.Get("WFRedirect.aspx")
        Assert.Equal(200, N.Status)
        Assert.DoesNotContain("onload", Html)
        ' With no parameters, the reload layer is rendered with display set to none.
        Assert.Matches("id=""DivCapaRecarga""[^>]*display:\s*none", Html)
    End Sub

    <Fact>
    Public Sub PaginasDeSoloMarcado_SeMuestran()
        Dim N As New Navegador
        For Each P In {"WFVacia.aspx|form1", "WFClientesForm.aspx|MyBody", "Clientes.aspx|MyForm", "SelectorProcesos.aspx|DivSelectorProcesosTabla",
                       "WFEscogerContacto.aspx|MyForm", "WFSelectorObjetivos.Master|DivBuscadorClientes", "ASP/DefaultAux.aspx|form1"}
            ' Each entry is "page|id". The page must answer 200 and contain an element with that
            ' id, and the failure message carries the page and its status.
            Dim Partes = P.Split("|"c)
            Dim Html = N.Get(Partes(0))
            Assert.True(N.Status = 200, Partes(0) & " " & N.Status)
            Assert.Contains("id=""" & Partes(1) & """", Html)
        Next
    End Sub

End Class
