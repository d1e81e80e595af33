Namespace _Apunte

    Partial Public Class cAppIco
        ''' <summary>El icono cuyo nombre de fichero es Id; vacío sin icono.</summary>
        Public Shared Function UrlIcoXId(ByVal Id As String, ByVal Com As cComunArea) As String
            If _Comunes.cUtilCadena.IsNull(Id) Then Return String.Empty
            Return UrlIcoXNombre(Id, Com)
        End Function
    End Class

End Namespace
