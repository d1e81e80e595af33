Namespace _Apunte

    ''' <summary>
    ''' Lo justo del esquema XML para WFFormulario (sin esquema); la administración (issue 9) escribe
    ''' estos miembros en su fichero del mismo nombre, que sustituye a este.
    ''' </summary>
    Partial Public Class cComunArea
        Public ReadOnly Property MiEsquemaXML As cSys_EsquemaXMLBase

        Public Sub GenerarEsquemaXMLV1(Optional ByVal NombreFormulario As String = Nothing)
        End Sub

        Public Sub GenerarEsquemaXMLV3(ByVal NombreFormulario As String)
        End Sub
    End Class

End Namespace
