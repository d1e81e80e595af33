Namespace _Comunes

    Partial Public Module cUtilCadena

        ''' <summary>
        ''' Nothing, DBNull and text that is blank after Trim all count as null. For example, "  "
        ''' gives True, but 0 gives False because its text is "0".
        ''' </summary>
        Public Function IsNull(ByVal Valor As Object) As Boolean
            If Valor Is Nothing OrElse IsDBNull(Valor) Then Return True
            Return Valor.ToString.Trim = ""
        End Function

        Public Function IsNotNull(ByVal Valor As Object) As Boolean
            Return Not IsNull(Valor)
        End Function

        ''' <summary>El texto como literal de JavaScript entre la comilla dada.</summary>
        Public Function Str2JavascriptParametro(ByVal Texto As String, ByVal Comilla As String) As String
            ' The encoder escapes quotes, backslashes and line breaks, so the result can sit
            ' between the given quote marks.
            Return Comilla & Web.HttpUtility.JavaScriptStringEncode(If(Texto, "")) & Comilla
        End Function

    End Module

End Namespace
