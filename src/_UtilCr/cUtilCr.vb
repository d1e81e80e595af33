Namespace _UtilCr

    ''' <summary>Utilidades de cifrado: tamaños de clave.</summary>
    Public Class cUtilCr
        Public Enum KeysizeValue
            n2048 = 2048
        End Enum
    End Class

End Namespace
