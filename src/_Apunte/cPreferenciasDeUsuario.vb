Namespace _Apunte

    ''' <summary>Preferencias del usuario que las páginas guardan en la sesión.</summary>
    <Serializable>
    Public Class cPreferenciasDeUsuario
        Public ReadOnly Property MenuFacilMostrarAlInicio As Boolean
    End Class

End Namespace
