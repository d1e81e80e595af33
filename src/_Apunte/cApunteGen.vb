Namespace _Apunte

    Public Class cApunteGen
        ''' <summary>Tipos de aviso; la información se nombra de tres formas.</summary>
        Public Enum eTiposDeAlert
            Err
            Info
            Success
            Informacion = Info
            TipoInformacion = Info
        End Enum
    End Class

End Namespace
