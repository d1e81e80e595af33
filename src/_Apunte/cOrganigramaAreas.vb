Imports _Comunes

Namespace _Apunte

    ''' <summary>Áreas de la organización (tabla areas), por id.</summary>
    <Serializable>
    Public Class cOrganigramaAreas
        Private pCom As cComunArea
        Public ReadOnly Property Areas As New Dictionary(Of Integer, String)

        Public Sub New(ByVal Com As cComunArea)
            pCom = Com
        End Sub

        Public Sub CargarTodasLasAreas(Optional ByVal Recargar As Boolean = False)
            ' Loads once per object unless Recargar is set. An empty areas table leaves Count at
            ' 0, so each call queries again.
            If Areas.Count > 0 AndAlso Not Recargar Then Exit Sub
            Areas.Clear()
            Dim S As New cSelect_(pCom.BaseDatos, "SELECT id, nombre FROM areas ORDER BY id")
            Do Until S.EOF
                ' The indexer overwrites a repeated id instead of throwing as Add would.
                Areas(CInt(S.Campo(0))) = CStr(S.Campo(1))
                S.Siguiente()
            Loop
        End Sub
    End Class

End Namespace
