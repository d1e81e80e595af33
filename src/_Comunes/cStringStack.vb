Namespace _Comunes

    ''' <summary>Pila de textos guardada en un campo oculto, separados por punto y coma.</summary>
    <Serializable>
    Public Class cStringStack
        Private pPila As New List(Of String)

        Public Sub New(ByVal Valor As String)
            If Not cUtilCadena.IsNull(Valor) Then pPila.AddRange(Valor.Split(";"c))
        End Sub

        Public ReadOnly Property ArrayPila As String()
            Get
                Return pPila.ToArray
            End Get
        End Property
    End Class

End Namespace
