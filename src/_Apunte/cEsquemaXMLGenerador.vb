Namespace _Apunte

    ''' <summary>
    ''' Lo justo de cSys_EsquemaXMLBase para WFFormulario; el esquema XML lo escribe la administración
    ''' (issue 9), cuyo fichero del mismo nombre sustituye a este.
    ''' </summary>
    Public Class cSys_EsquemaXMLBase
        Public Enum eVersionEsquemaXML
            Ver1 = 1
            Ver3 = 3
        End Enum

        Public ReadOnly Property Version As eVersionEsquemaXML
    End Class

End Namespace
