Namespace _Apunte

    ''' <summary>Qué formulario abrir en WFFormulario: nombre, registro, registro padre y si es de solo lectura.</summary>
    <Serializable>
    Public Class cOpenFormInfo
        Public Property Nombre As String = String.Empty
        Public Property Id As String = String.Empty
        Public Property PadreId As String = String.Empty
        Public Property SoloLectura As Boolean
    End Class

End Namespace
