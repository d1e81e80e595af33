Namespace _Comunes

    Partial Public Module cUtilCadena

        ''' <summary>El texto con _ en lugar de los caracteres que no valen en un nombre de fichero.</summary>
        Public Function NormalizarCadenaParaNombreDeFichero(ByVal Texto As String) As String
            Dim Invalidos = IO.Path.GetInvalidFileNameChars()
            Return New String(If(Texto, "").Select(Function(C) If(Invalidos.Contains(C) OrElse C = "\"c, "_"c, C)).ToArray())
        End Function

    End Module

End Namespace
