Namespace _Comunes

    Public Class cClaseBase
        ''' <summary>Registra el error en el log de la aplicación; con Relanzar lo vuelve a lanzar.</summary>
        Public Shared Sub TrataErrorSTATIC(ByVal ex As Exception, ByVal Com As _Apunte.cComunArea, ByVal Donde As String, ByVal Relanzar As Boolean)
            If Com IsNot Nothing Then Com.Log(ex.Message, "ERROR", Donde, "")
            If Relanzar Then Throw ex
        End Sub
    End Class

End Namespace
