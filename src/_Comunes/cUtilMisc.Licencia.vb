Imports _Apunte

Namespace _Comunes

    Partial Public Module cUtilMisc

        ''' <summary>Carpeta TmpFiles de la aplicación, donde se dejan los ficheros que se descargan o suben.</summary>
        Public Function GetPhysycalTmpPath(ByVal Com As cComunArea, ByVal PhysicalApplicationPath As String) As String
            Return IO.Directory.CreateDirectory(IO.Path.Combine(PhysicalApplicationPath, "TmpFiles")).FullName
        End Function

        ''' <summary>El parámetro de la petición sin más caracteres que letras, cifras y _ - . , @ y espacio.</summary>
        Public Function SaniticeParametro(ByVal Valor As String) As String
            If Valor Is Nothing Then Return Nothing
            Return Text.RegularExpressions.Regex.Replace(Valor, "[^\w\-\.,@ ]", "")
        End Function

    End Module

End Namespace
