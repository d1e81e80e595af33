Imports _Comunes

Namespace _Apunte

    Public Enum eCatalogAgenda
        Actividad
        Proceso
    End Enum

    ''' <summary>Una fila de la agenda. Aquí no hay procesos: toda fila es una actividad.</summary>
    Public Class cAgenda
        Inherits cClaseBaseConCCom

        ''' <summary>
        ''' Always Actividad; Proceso is never assigned here, so it stays Nothing.
        ''' </summary>
        Public ReadOnly Property Tipo As eCatalogAgenda = eCatalogAgenda.Actividad
        Public ReadOnly Property Proceso As cProceso

        Public Sub New(ByVal Com As cComunArea)
            MiCom = Com
        End Sub

        Public Function LoadXId(ByVal Id As String) As Boolean
            Dim N As Integer
            ' True only when Id parses as an integer and a row with that id exists. A non-numeric
            ' id returns False without querying, and nothing from the row is kept.
            Return Integer.TryParse(Id, N) AndAlso Not New cSelect_(BaseDatos, "SELECT id FROM agenda WHERE id = @id", "@id", N).EOF
        End Function
    End Class

    Public Class cProceso
        ''' <summary>
        ''' Returns Nothing whatever Recargar is.
        ''' </summary>
        Public Function CatalogFase(ByVal Recargar As Boolean) As cCatalogFase
            Return Nothing
        End Function
    End Class

    Public Class cCatalogFase
        Public ReadOnly Property DatosComparacion As Object
    End Class

End Namespace
