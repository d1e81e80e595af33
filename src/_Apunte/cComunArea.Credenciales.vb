Namespace _Apunte

    Partial Public Class cComunArea
        Private pCredenciales As New List(Of String)

        ''' <summary>Añade a la URL una credencial de esta sesión (parámetro CRED) y la admite como URL habitual.</summary>
        Public Sub CrearCredencial(ByRef Url As String, ByVal Clave As String)
            Dim Credencial = Guid.NewGuid.ToString("N")
            pCredenciales.Add(Credencial)
            Url &= If(Url.Contains("?"), "&", "?") & "CRED=" & Credencial
            AniadirURLHabitualParaControlDeCredenciales(Url)
        End Sub

        Public Function CredencialValida(ByVal Credencial As String) As Boolean
            Return Not cUtilCadena.IsNull(Credencial) AndAlso pCredenciales.Contains(Credencial)
        End Function
    End Class

End Namespace
