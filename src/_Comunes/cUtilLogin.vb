Imports System.Web

Namespace _Comunes

    Public Module cUtilLogin
        Public Enum eFormatoTraza
            POR_DEFECTO
            Normal
            Ninguno
            ADINF
        End Enum

        ''' <summary>Línea de traza de una entrada: dónde, usuario, mensaje y, según el formato, datos de la petición.</summary>
        Public Function GeneraTrazaLogin___(ByVal Pagina As Page, ByVal Donde As String, ByVal Usuario As String, ByVal Mensaje As String, Optional ByVal Formato As eFormatoTraza = eFormatoTraza.POR_DEFECTO) As String
            Dim Traza = Donde & " [" & Usuario & "] " & Mensaje
            If Formato = eFormatoTraza.Ninguno OrElse Pagina Is Nothing Then Return Traza
            Traza &= " IP:" & Pagina.Request.UserHostAddress
            If Formato = eFormatoTraza.ADINF Then Traza &= " Agente:" & Pagina.Request.UserAgent
            Return Traza
        End Function

        ''' <summary>La dirección de la página sin su nombre (la carpeta de la aplicación, acabada en /).</summary>
        Public Function UrlBase(ByVal Request As HttpRequest, ByVal NombrePagina As String) As String
            Dim Url = Request.Url.GetLeftPart(UriPartial.Path)
            Return Url.Substring(0, Url.LastIndexOf("/"c) + 1)
        End Function
    End Module

End Namespace
