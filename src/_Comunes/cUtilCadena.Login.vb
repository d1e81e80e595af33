Namespace _Comunes

    Partial Public Module cUtilCadena

        ''' <summary>El texto codificado para InnerHtml, con los saltos de línea como &lt;br/&gt;.</summary>
        Public Function Str2InnerHtmlEncode(ByVal Texto As String) As String
            Return Web.HttpUtility.HtmlEncode(If(Texto, "")).Replace(vbCrLf, "<br/>").Replace(vbLf, "<br/>")
        End Function

        Public Function StrIsMail(ByVal Texto As String) As Boolean
            Return Text.RegularExpressions.Regex.IsMatch(If(Texto, "").Trim, "^[^@\s]+@[^@\s]+\.[^@\s]+$")
        End Function

    End Module

End Namespace
