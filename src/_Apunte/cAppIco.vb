Namespace _Apunte

    ''' <summary>Direcciones de los iconos de la aplicación (carpeta Images).</summary>
    Public Class cAppIco
        Public Const CarpetaIconos As String = "./Images/"

        Public Shared Function UrlIcoXNombre(ByVal Nombre As String, ByVal Com As cComunArea) As String
            Return CarpetaIconos & Nombre
        End Function

        Public Shared Function CSSUrlIcoXNombre(ByVal Nombre As String, ByVal Com As cComunArea) As String
            Return "url('" & UrlIcoXNombre(Nombre, Com) & "')"
        End Function

        ''' <summary>Un valor de configuración que ya es una dirección se deja; un nombre se busca en la carpeta de iconos.</summary>
        Public Shared Function UrlIcoXUrlConfig(ByVal UrlConfig As String, ByVal Com As cComunArea) As String
            If _Comunes.cUtilCadena.IsNull(UrlConfig) OrElse UrlConfig.Contains("/") Then Return UrlConfig
            Return UrlIcoXNombre(UrlConfig, Com)
        End Function
    End Class

End Namespace
