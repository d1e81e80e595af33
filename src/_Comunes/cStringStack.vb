Namespace _Comunes

    ''' <summary>Elemento de la pila de ventanas modales: el id del panel.</summary>
    <Serializable>
    Public Class cStringStackItem
        Public ReadOnly Property Value As String

        Public Sub New(ByVal Valor As String)
            Value = If(Valor, String.Empty)
        End Sub
    End Class

    ''' <summary>
    ''' Pila de ids guardada como texto en un campo oculto (Hidden_IndicativoModal): los ids separados
    ''' por "|", el de arriba al final. Peek de la pila vacía da un elemento vacío.
    ''' </summary>
    <Serializable>
    Public Class cStringStack
        Public Const Separador As Char = "|"c
        Private pPila As New List(Of String)

        Public Sub New(ByVal Valor As String)
            If Not cUtilCadena.IsNull(Valor) Then pPila.AddRange(Valor.Split({Separador}, StringSplitOptions.RemoveEmptyEntries))
        End Sub

        Public ReadOnly Property ArrayPila As String()
            Get
                Return pPila.ToArray
            End Get
        End Property

        Public Function Peek() As cStringStackItem
            Return New cStringStackItem(If(pPila.Count = 0, String.Empty, pPila(pPila.Count - 1)))
        End Function

        Public Function Pop() As cStringStackItem
            Dim Arriba = Peek()
            If pPila.Count > 0 Then pPila.RemoveAt(pPila.Count - 1)
            Return Arriba
        End Function

        Public Sub Push(ByVal Item As cStringStackItem)
            pPila.Add(Item.Value)
        End Sub

        Public Overrides Function ToString() As String
            Return String.Join(Separador, pPila)
        End Function
    End Class

End Namespace
