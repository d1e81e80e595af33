Imports _Comunes

''' <summary>J32-J34: the signature and reply dialogs on the example page, and the modal stack they share.</summary>
Public Class ControlesTests

    Private Shared Function Abrir() As Navegador
        Dim N = Navegador.Entrar("pepe")
        N.Get("WFEjemploControles.aspx")
        Assert.Equal(200, N.Status)
        Return N
    End Function

    Private Shared Function Modal(ByVal N As Navegador) As String
        ' Reads the hidden field that holds the modal stack. It is empty when no dialog is open.
        Return Regex.Match(N.Cuerpo, "id=""Hidden_IndicativoModal""[^>]*value=""([^""]*)""").Groups(1).Value
    End Function

    <Fact>
    Public Sub ControlesDeSoloMarcado_SeMuestran()
        Dim N = Abrir()
        Assert.Contains("id=""WUCNuevaActividad1_NuevaActividadTitulo""", N.Cuerpo)
        Assert.Contains("id=""WUCNuevaActividad1_SelectTipoActividad""", N.Cuerpo)
        Assert.Contains("class=""arbol""", N.Cuerpo)
    End Sub

    <Fact>
    Public Sub PilaModal_ApilaDesapilaYSeGuardaComoTexto()
        ' An empty stack gives an item with an empty value from Peek and Pop instead of throwing.
        Dim P As New cStringStack("")
        Assert.Equal("", P.Peek.Value)
        Assert.Equal("", P.Pop.Value)
        P.Push(New cStringStackItem("A"))
        P.Push(New cStringStackItem("B"))
        ' ToString joins the values with "|" from bottom to top. Rebuilding from that text and
        ' popping returns the last pushed value, "B".
        Assert.Equal("A|B", P.ToString)
        P = New cStringStack(P.ToString)
        Assert.Equal("B", P.Pop.Value)
        Assert.Equal({"A"}, P.ArrayPila)
    End Sub

    <Fact>
    Public Sub Firma_SeAbreEnSuMarcoYCancelarLlamaAlDelegado()
        Dim N = Abrir()
        ' Opening the signature dialog pushes PanelFirma, shows the panel and loads a blank page
        ' into its frame.
        N.Post("WFEjemploControles.aspx", New Dictionary(Of String, String) From {{"ButtonAbrirFirma", "Firmar"}})
        Assert.Equal("PanelFirma", Modal(N))
        Assert.Matches("id=""PanelFirma""[^>]*display:block", N.Cuerpo)
        Assert.Contains("src=""./HTMLVacia.htm""", N.Cuerpo)
        Assert.Matches("id=""WUCFirma1_ButtonResponderCancelar"" title=""Cancelar"" src=""""", N.Cuerpo)
        ' The image cancel button is posted by its coordinates. Cancelling clears the modal stack
        ' and hides the panel.
        N.Post("WFEjemploControles.aspx", New Dictionary(Of String, String) From {{"WUCFirma1$ButtonResponderCancelar.x", "1"}, {"WUCFirma1$ButtonResponderCancelar.y", "1"}})
        Assert.Equal("", Modal(N))
        Assert.Contains(">Firma cerrada<", N.Cuerpo)
        Assert.Contains("id=""PanelFirma"" style=""display:none""", N.Cuerpo)
    End Sub

    <Fact>
    Public Sub Responder_CortaLaRespuestaYRechazaCaracteresProhibidos()
        Dim N = Abrir()
        N.Post("WFEjemploControles.aspx", New Dictionary(Of String, String) From {{"ButtonAbrirRespuesta", "Responder"}})
        Assert.Equal("PanelResponder", Modal(N))
        ' Text containing "<" is rejected with an alert, and the dialog stays open.
        N.Post("WFEjemploControles.aspx", New Dictionary(Of String, String) From {{"WUCResponder1$TextBoxRespuesta", "a<b"}, {"WUCResponder1$ButtonResponderAceptar", "Aceptar"}})
        Assert.Contains("alert(", N.Cuerpo)
        Assert.Equal("PanelResponder", Modal(N))
        N.Post("WFEjemploControles.aspx", New Dictionary(Of String, String) From {{"WUCResponder1$TextBoxRespuesta", "una respuesta larga"}, {"WUCResponder1$ButtonResponderAceptar", "Aceptar"}})
        ' An accepted answer is cut to its first ten characters, "una respue", and the dialog
        ' closes.
        Assert.Contains(">Respuesta: una respue<", N.Cuerpo)
        Assert.DoesNotContain("alert(", N.Cuerpo)
        Assert.Equal("", Modal(N))
        N.Post("WFEjemploControles.aspx", New Dictionary(Of String, String) From {{"ButtonAbrirRespuesta", "Responder"}})
        ' Cancelling leaves the earlier answer shown unchanged.
        N.Post("WFEjemploControles.aspx", New Dictionary(Of String, String) From {{"WUCResponder1$TextBoxRespuesta", "otra"}, {"WUCResponder1$ButtonResponderCancelar", "Cancelar"}})
        Assert.Contains(">Respuesta: una respue<", N.Cuerpo)
    End Sub

End Class
