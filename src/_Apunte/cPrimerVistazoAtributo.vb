Namespace _Apunte

    ''' <summary>Lo que selecciona un listado de la agenda: su nombre y las partes de su consulta.</summary>
    <Serializable>
    Public Class cPrimerVistazoAtributo
        Inherits cClaseBaseConCCom

        Public Property Nombre As String = String.Empty
        Public Property SqL4Select As String = String.Empty
        Public Property Sql4Count As String = String.Empty
        Public Property SqlFromGroup As String = String.Empty
        Public Property SqlCond As String = String.Empty
        Public Property SqlOrden As String = String.Empty
        Public Property SqlSum As String = String.Empty
        Public Property SqlVariables As String = String.Empty
        Public Property CatalogFormularioDesigner As Object

        Public Sub New(ByVal Com As cComunArea)
            MiCom = Com
        End Sub
    End Class

End Namespace
