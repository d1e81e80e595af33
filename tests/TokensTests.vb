Imports _Apunte

''' <summary>J14 deftk.aspx, J16 WFPreviewAgenda.aspx and the token rules.</summary>
Public Class TokensTests

    ''' <summary>
    ''' Sent as request headers to get messages in English.
    ''' </summary>
    Private Shared ReadOnly Ingles As New Dictionary(Of String, String) From {{"Accept-Language", "en-US"}}

    <Fact>
    Public Sub Deftk_TokenNormal_EntraYVaASuAccion_UnaSolaVez()
        Dim N = Navegador.Entrar("pepe")
        ' The first use of tk-normal redirects to its action and writes a LOGINOK log entry naming
        ' the token. A second use ends on WFInfo.aspx with "Token usado".
        N.Get("deftk.aspx?tk=tk-normal")
        Assert.Equal(302, N.Status)
        Assert.EndsWith("/WFVacia.aspx", N.Location)
        Assert.False(New _Comunes.cSelect_(NuevoComunArea().BaseDatos, "SELECT 1 FROM sys_log WHERE tipo = 'LOGINOK' AND mensaje LIKE '%|tk-normal%'").EOF)
        N.Get("deftk.aspx?tk=tk-normal")
        Assert.EndsWith("/WFInfo.aspx?exception=1", N.Location)
        N.Get("WFInfo.aspx?exception=1")
        Assert.Contains("Mensaje: TOKENCONTROL Token usado", N.Texto)
    End Sub

    <Fact>
    Public Sub Deftk_SsoBakupYOtroContrato_VanAlLogin_DesconocidoSeRechaza()
        ' The tk-sso and tk-bakup tokens, and a token for another contract, are forwarded to
        ' Default.aspx with the token kept. An unknown token is rejected, with the message in the
        ' requested English.
        Assert.EndsWith("/Default.aspx?tk=tk-sso", LocationDe("deftk.aspx?tk=tk-sso"))
        Assert.EndsWith("/Default.aspx?tk=tk-bakup", LocationDe("deftk.aspx?tk=tk-bakup"))
        Dim N = Navegador.Entrar("pepe")
        N.Get("deftk.aspx?tk=tk-otro-contrato")
        Assert.EndsWith("/Default.aspx?tk=tk-otro-contrato", N.Location)
        Dim Anonimo As New Navegador
        Anonimo.Get("deftk.aspx?tk=nada", Ingles)
        Assert.EndsWith("/WFInfo.aspx?exception=1", Anonimo.Location)
        Anonimo.Get("WFInfo.aspx?exception=1")
        Assert.Contains("The token does not exist", Anonimo.Texto)
    End Sub

    Private Shared Function LocationDe(ByVal Ruta As String) As String
        Dim N As New Navegador
        N.Get(Ruta)
        Return N.Location
    End Function

    <Fact>
    Public Sub WFPreviewAgenda_ConTokenVaADeftk_SinTokenMuestraLaAgenda()
        ' IdEnlace=1 forwards to deftk with tk-sso. 99 simply renders. 2 redirects to print
        ' process 1 with a CRED parameter, and tampering with CRED leads to msj0003.
        Assert.EndsWith("/deftk.aspx?tk=tk-sso", LocationDe("WFPreviewAgenda.aspx?IdEnlace=1"))
        Dim N As New Navegador
        N.Get("WFPreviewAgenda.aspx?IdEnlace=99")
        Assert.Equal(200, N.Status)
        N.Get("WFPreviewAgenda.aspx?IdEnlace=2")
        Assert.Contains("/WFProcesoPrint.aspx?id=1&", N.Location)
        Dim Destino = N.Location.Substring(N.Location.IndexOf("WFProcesoPrint.aspx"))
        N.Get(Destino)
        Assert.Equal(200, N.Status)
        Assert.Contains("Revisión del contrato", N.Texto)
        N.Get(Destino.Replace("CRED=", "CRED=x"))
        Assert.EndsWith("/WFInfo.aspx?msj=msj0003", N.Location)
    End Sub

    <Fact>
    Public Sub Token_DesconocidoUsadoOCaducado_NoVale()
        Dim Com = NuevoComunArea()
        Dim Mensaje = ""
        ' Load fails only for an unknown token; used and expired tokens load but fail Validar with
        ' their own messages. tk-regla validates until SetUsoToken records a use, after which a
        ' freshly loaded instance fails.
        Assert.False(New cTokenW(Com, "nada").Load(Mensaje))
        Dim Usado As New cTokenW(Com, "tk-usado")
        Assert.True(Usado.Load(Mensaje))
        Assert.False(Usado.Validar(Mensaje))
        Assert.Equal("¬TOKENCONTROL Token usado", Mensaje)
        Dim Caducado As New cTokenW(Com, "tk-caducado")
        Caducado.Load(Mensaje)
        Assert.False(Caducado.Validar(Mensaje))
        Assert.Equal("¬TOKENCONTROL Token caducado", Mensaje)
        Dim Regla As New cTokenW(Com, "tk-regla")
        Regla.Load(Mensaje)
        Assert.True(Regla.Validar(Mensaje))
        Regla.SetUsoToken()
        Regla = New cTokenW(Com, "tk-regla")
        Regla.Load(Mensaje)
        Assert.False(Regla.Validar(Mensaje))
    End Sub

End Class
