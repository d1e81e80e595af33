Imports System.Web

Namespace _Comunes

    ''' <summary>Cookies de la petición en curso; las que se escriben duran MinutosDeVida.</summary>
    Public Class cUtilCookies
        Public Shared MinutosDeVida As Double = 60

        Public Shared Function Leer(ByVal Nombre As String) As String
            Dim C = HttpContext.Current.Request.Cookies(Nombre)
            Return If(C Is Nothing, String.Empty, C.Value)
        End Function

        Public Shared Sub Escribir(ByVal Nombre As String, ByVal Valor As String)
            Dim C As New HttpCookie(Nombre, Valor)
            C.HttpOnly = True
            C.Expires = Now.AddMinutes(MinutosDeVida)
            HttpContext.Current.Response.Cookies.Set(C)
        End Sub

        ''' <summary>Caduca la cookie en el navegador; con QuitarDeLaPeticion tampoco se lee ya en esta petición.</summary>
        Public Shared Sub Expirar(ByVal Nombre As String, ByVal QuitarDeLaPeticion As Boolean)
            Dim C As New HttpCookie(Nombre, String.Empty)
            C.Expires = Now.AddDays(-1)
            HttpContext.Current.Response.Cookies.Set(C)
            If QuitarDeLaPeticion Then HttpContext.Current.Request.Cookies.Remove(Nombre)
        End Sub
    End Class

End Namespace
