Imports _Apunte

Namespace _Comunes

    Partial Public Module cUtilMisc

        ''' <summary>Carpeta TmpFiles de la aplicación, donde se dejan los ficheros que se descargan o suben.</summary>
        Public Function GetPhysycalTmpPath(ByVal Com As cComunArea, ByVal PhysicalApplicationPath As String) As String
            Return IO.Directory.CreateDirectory(IO.Path.Combine(PhysicalApplicationPath, "TmpFiles")).FullName
        End Function

    End Module

End Namespace
