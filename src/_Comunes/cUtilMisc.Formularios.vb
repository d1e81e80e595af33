Imports System.Text.RegularExpressions
Imports _Apunte

Namespace _Comunes

    Partial Public Module cUtilMisc

        ''' <summary>Cierra la ventana y, si se da, lleva a UrlDestino.</summary>
        Public Sub CerrarVentana(ByVal Pagina As Page, ByVal Mensaje As String, ByVal UrlDestino As String)
            Pagina.Controls.Add(fAux_Script("window.close();" & If(cUtilCadena.IsNull(UrlDestino), "", " location.href='" & Cadena2Alert(UrlDestino) & "';")))
        End Sub

        ''' <summary>Los errores de la página ya se avisan al producirse (LogErrorYAlert); no queda ninguno pendiente.</summary>
        Public Sub MostrarAvisoErroresPagina(ByVal Com As cComunArea, ByVal Pagina As Page)
        End Sub

        ''' <summary>El parámetro sin los caracteres con los que se podría inyectar marcado o script.</summary>
        Public Function SaniticeParametro(ByVal Valor As String) As String
            If Valor Is Nothing Then Return Nothing
            Return Regex.Replace(Valor, "[<>""'`;\\]", "")
        End Function

    End Module

    Partial Public Module cUtilCadena

        Public Function Str2StrNum(ByVal Texto As String, ByVal ValorPorDefecto As String) As String
            If IsNumeric(Texto) Then Return Texto.Trim
            Return ValorPorDefecto
        End Function

    End Module

End Namespace
