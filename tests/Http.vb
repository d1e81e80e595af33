Imports System.IO
Imports System.Net
Imports System.Text

''' <summary>
''' Requests pages from the program started as the README starts it (APUNTE_URL, default
''' http://127.0.0.1:8080), keeping the session cookie between calls; redirects are not followed.
''' </summary>
Public Class Navegador
    ''' <summary>
    ''' Every path is appended to this base after trimming its leading slash.
    ''' </summary>
    Public Shared ReadOnly Base As String = If(Environment.GetEnvironmentVariable("APUNTE_URL"), "http://127.0.0.1:8080")
    ''' <summary>
    ''' Shared by every request of the instance, so the session cookie set at sign-in goes with
    ''' later calls.
    ''' </summary>
    Public Cookies As New CookieContainer
    ''' <summary>
    ''' Status, Cuerpo and Cabeceras always describe the last response, error responses included.
    ''' </summary>
    Public Status As Integer
    Public Cuerpo As String
    Public Cabeceras As WebHeaderCollection

    ''' <summary>The body with its HTML entities decoded.</summary>
    Public ReadOnly Property Texto As String
        Get
            Return WebUtility.HtmlDecode(Cuerpo)
        End Get
    End Property

    Public ReadOnly Property Location As String
        Get
            ' Readable only after a request; the redirect target is visible because redirects are
            ' not followed.
            Return Cabeceras("Location")
        End Get
    End Property

    ''' <summary>A new browser signed in as the user with this alias through DefWSControl.aspx.</summary>
    Public Shared Function Entrar(ByVal UserAlias As String) As Navegador
        Dim N As New Navegador
        ' The iv-user header carries the alias on the first request, and the session cookie the
        ' reply sets stays in Cookies.
        N.Get("DefWSControl.aspx?devhtype=movil", New Dictionary(Of String, String) From {{"iv-user", UserAlias}})
        Return N
    End Function

    ''' <summary>Width and height of the GIF or PNG image at this address of a page.</summary>
    Public Shared Function TamanioImagen(ByVal Ruta As String) As Integer()
        Dim B = New WebClient().DownloadData(Base & "/" & Ruta.TrimStart("."c, "/"c))
        ' A first byte of &H89 marks a PNG, whose big-endian width and height end at bytes 19 and
        ' 23; anything else is read as GIF, little-endian width at 6-7 and height at 8-9. Only the
        ' low two PNG bytes are used: a 32 px wide PNG gives 0 * 256 + 32 = 32.
        If B(0) = &H89 Then Return {B(18) * 256 + B(19), B(22) * 256 + B(23)}
        Return {B(7) * 256 + B(6), B(9) * 256 + B(8)}
    End Function

    Public Function [Get](ByVal Ruta As String, Optional ByVal Extra As Dictionary(Of String, String) = Nothing) As String
        Return Pedir("GET", Ruta, Nothing, Extra)
    End Function

    ''' <summary>Posts the form fields of the last page (hidden state included) with the given changes.</summary>
    Public Function Post(ByVal Ruta As String, ByVal Campos As Dictionary(Of String, String), Optional ByVal Extra As Dictionary(Of String, String) = Nothing) As String
        Dim Todos As New Dictionary(Of String, String)
        ' Hidden inputs of the last body are matched case-insensitively; ones with no name are
        ' skipped and values are HTML-decoded before being sent again.
        For Each M As Match In Regex.Matches(If(Cuerpo, ""), "<input[^>]*type=""hidden""[^>]*>", RegexOptions.IgnoreCase)
            Dim N = Regex.Match(M.Value, "name=""([^""]*)""").Groups(1).Value
            Dim V = Regex.Match(M.Value, "value=""([^""]*)""").Groups(1).Value
            If N <> "" Then Todos(N) = WebUtility.HtmlDecode(V)
        Next
        ' Given fields overwrite hidden ones with the same name, so a test can change posted state
        ' such as __EVENTTARGET.
        For Each K In Campos.Keys
            Todos(K) = Campos(K)
        Next
        Dim Datos = String.Join("&", Todos.Select(Function(P) Uri.EscapeDataString(P.Key) & "=" & Uri.EscapeDataString(P.Value)))
        Return Pedir("POST", Ruta, Encoding.UTF8.GetBytes(Datos), Extra)
    End Function

    Public Function PostJson(ByVal Ruta As String, ByVal Json As String) As String
        Return Pedir("POST", Ruta, Encoding.UTF8.GetBytes(Json), Nothing, "application/json; charset=utf-8")
    End Function

    Private Function Pedir(ByVal Metodo As String, ByVal Ruta As String, ByVal Datos As Byte(), ByVal Extra As Dictionary(Of String, String), Optional ByVal Tipo As String = "application/x-www-form-urlencoded") As String
        Dim R = CType(WebRequest.Create(Base & "/" & Ruta.TrimStart("/"c)), HttpWebRequest)
        R.Method = Metodo
        R.AllowAutoRedirect = False
        R.CookieContainer = Cookies
        ' Two minutes, in milliseconds.
        R.Timeout = 120000
        If Extra IsNot Nothing Then
            For Each K In Extra.Keys
                R.Headers(K) = Extra(K)
            Next
        End If
        If Datos IsNot Nothing Then
            R.ContentType = Tipo
            Using S = R.GetRequestStream()
                S.Write(Datos, 0, Datos.Length)
            End Using
        End If
        Dim Resp As HttpWebResponse
        Try
            Resp = CType(R.GetResponse(), HttpWebResponse)
        Catch ex As WebException When ex.Response IsNot Nothing
            Resp = CType(ex.Response, HttpWebResponse)
        End Try
        Using Resp
            Status = CInt(Resp.StatusCode)
            Cabeceras = Resp.Headers
            Using L As New StreamReader(Resp.GetResponseStream(), Encoding.UTF8)
                Cuerpo = L.ReadToEnd()
            End Using
        End Using
        Return Cuerpo
    End Function
End Class
