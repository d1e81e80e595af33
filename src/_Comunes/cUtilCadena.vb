Namespace _Comunes

    Public Module cUtilCadena

        Public Function IsNull(ByVal Valor As Object) As Boolean
            If Valor Is Nothing OrElse IsDBNull(Valor) Then Return True
            Return Valor.ToString.Trim = ""
        End Function

    End Module

End Namespace
