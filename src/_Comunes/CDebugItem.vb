Namespace _Comunes

    ''' <summary>Elemento de la traza de depuración: el tipo del código que se ejecuta.</summary>
    Public Class CDebugItem
        Public Enum eTipoCodigo
            Sql
            ProcedimientoAlmacenado
            OnLoad
            OnClick
        End Enum
    End Class

    ''' <summary>Modo depuración de la base de datos; Timer es el intervalo de refresco de la página de debug.</summary>
    <Serializable>
    Public Class cDebugBd
        Public ReadOnly Timer As Integer

        Public Sub New(ByVal Timer As Integer)
            Me.Timer = Timer
        End Sub
    End Class

End Namespace
