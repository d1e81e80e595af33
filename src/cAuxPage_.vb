''' <summary>Estado de una página que se guarda en la sesión entre peticiones: su área común y el nombre de la variable de sesión.</summary>
<Serializable()>
Public Class cAuxPage_
    Public pb_Com As _Apunte.cComunArea
    Public vSesionName As String = String.Empty

    ''' <summary>Vuelve a abrir la conexión del área común recuperada de la sesión.</summary>
    Public Sub ReabrirBD_()
        If pb_Com IsNot Nothing Then pb_Com.Reabrir()
    End Sub
End Class
