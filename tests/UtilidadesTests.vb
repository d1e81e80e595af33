Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports _Comunes

''' <summary>J29, J30: QueryString2Url.aspx and SubirficheroaBBDD.aspx.</summary>
Public Class UtilidadesTests

    <Fact>
    Public Sub QueryString2Url_RedirigeALaUrlDeLaCadena()
        ' Three query strings are tried in turn: inicio and mensaje=busqueda each answer with a
        ' 302 whose Location ends in a fixed page, while an unrecognised key gets a plain 200.
        Dim N = Navegador.Entrar("pepe")
        N.Get("QueryString2Url.aspx?inicio=1")
        Assert.Equal(302, N.Status)
        Assert.EndsWith("/WFVacia.aspx", N.Location)
        N.Get("QueryString2Url.aspx?mensaje=busqueda")
        Assert.EndsWith("/WFInfo.aspx?msj=msj0002", N.Location)
        N.Get("QueryString2Url.aspx?otra=1")
        Assert.Equal(200, N.Status)
    End Sub

    <Fact>
    Public Sub SubirficheroaBBDD_GuardaLosBytesServidosUnaYOtraVez_YSinUrlSoloEscribeElLog()
        ' The page downloads from this local HttpListener, so the test picks a free loopback port
        ' before starting it.
        Dim Puerto = PuertoLibre()
        Dim Bd = NuevoComunArea().BaseDatos
        Using Servidor As New HttpListener
            Servidor.Prefixes.Add("http://127.0.0.1:" & Puerto & "/")
            Servidor.Start()
            For i = 1 To 5
                ' Dim Datos(i * 999) sets the upper bound, so the length is i*999+1, giving 1000
                ' bytes on pass 1 and 4996 on pass 5; random content makes each pass's data
                ' distinct.
                Dim Datos(i * 999) As Byte
                Call New Random().NextBytes(Datos)
                ' The handler is attached before the page request so the listener answers exactly
                ' one request per pass, declaring the length before writing the bytes.
                Dim Sirve = Servidor.GetContextAsync().ContinueWith(Sub(T)
                                                                         T.Result.Response.ContentLength64 = Datos.Length
                                                                         T.Result.Response.OutputStream.Write(Datos, 0, Datos.Length)
                                                                         T.Result.Response.Close()
                                                                     End Sub)
                Dim N As New Navegador
                ' The url value is escaped because it carries its own ':' and '/'; every pass
                ' targets the row with id 1.
                N.Get("SubirficheroaBBDD.aspx?url=" & Uri.EscapeDataString("http://127.0.0.1:" & Puerto & "/f.bin") & "&tabla=documentos&colF=fichero&colN=nombre&fich=f" & i & ".bin&condCol=id&condVal=1")
                Assert.Equal(200, N.Status)
                ' A False result here means the page never fetched the url within 10 seconds.
                Assert.True(Sirve.Wait(10000))
                Dim S As New cSelect_(Bd, "SELECT fichero, nombre FROM documentos WHERE id = @id", "@id", 1)
                Assert.Equal(Datos, CType(S.Campo(0), Byte()))
                Assert.Equal("f" & i & ".bin", S.Campo(1))
            Next
        End Using

        ' A file URL to a local temp file comes next; the name staying f5.bin shows the row was
        ' left unchanged.
        Dim Fichero = Path.GetTempFileName()
        File.WriteAllText(Fichero, "local")
        Call New Navegador().Get("SubirficheroaBBDD.aspx?url=" & Uri.EscapeDataString(New Uri(Fichero).AbsoluteUri) & "&tabla=documentos&colF=fichero&colN=nombre&fich=local.txt&condCol=id&condVal=1")
        Assert.Equal("f5.bin", New cSelect_(Bd, "SELECT nombre FROM documentos WHERE id = @id", "@id", 1).Campo(0))
        File.Delete(Fichero)

        Dim Nombre = Guid.NewGuid.ToString("N")
        Dim Sin As New Navegador
        ' With no url parameter, the page still returns 200 but logs the parameters with an empty
        ' url plus an error line, and stores no row under the random name.
        Sin.Get("SubirficheroaBBDD.aspx?tabla=documentos&colF=fichero&colN=nombre&fich=" & Nombre & "&condCol=id&condVal=1")
        Assert.Equal(200, Sin.Status)
        Dim Log = File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "src", "TmpFiles", "SubirficheroaBBDD_Log.txt"))
        ' \r?\n lets the pattern match either line ending.
        Assert.Matches("url= tabla=documentos colF=fichero colN=nombre fich=" & Nombre & " condCol=id condVal=1\r?\nNo se han especificado todos los parametros necesarios", Log)
        Assert.True(New cSelect_(Bd, "SELECT fichero FROM documentos WHERE nombre = @n", "@n", Nombre).EOF)
    End Sub

    Private Shared Function PuertoLibre() As Integer
        ' Binding to port 0 makes the system assign a free port, which is read and released for
        ' the HttpListener.
        Dim L As New TcpListener(IPAddress.Loopback, 0)
        L.Start()
        Dim Puerto = CType(L.LocalEndpoint, IPEndPoint).Port
        L.Stop()
        Return Puerto
    End Function

End Class
