Namespace _Comunes

    ''' <summary>Excepción propia de la aplicación.</summary>
    <Serializable>
    Public Class cCIBException
        Inherits Exception

        ''' <summary>
        ''' Only the message is passed on; no inner exception is kept.
        ''' </summary>
        Public Sub New(ByVal Mensaje As String)
            MyBase.New(Mensaje)
        End Sub

        ''' <summary>
        ''' The serialization constructor lets the [Serializable] exception be rebuilt when it is
        ''' deserialized.
        ''' </summary>
        Protected Sub New(ByVal Info As Runtime.Serialization.SerializationInfo, ByVal Contexto As Runtime.Serialization.StreamingContext)
            MyBase.New(Info, Contexto)
        End Sub
    End Class

End Namespace
