''' <summary>
''' Estado de una página que se guarda en la sesión entre peticiones: su área común, el nombre de la
''' variable de sesión, el formulario que muestra y los controles ocultos bajo la capa modal.
''' </summary>
<Serializable()>
Public Class cAuxPage_
    Public pb_Com As _Apunte.cComunArea
    Public vSesionName As String = String.Empty
    Public pControlesOcultosParaVisualizarCapaModal As New Collection

    Public Overridable Property Formulario As _Apunte.cCatalogFormulario

    ''' <summary>Vuelve a abrir la conexión del área común recuperada de la sesión.</summary>
    Public Sub ReabrirBD_()
        If pb_Com IsNot Nothing Then pb_Com.Reabrir()
    End Sub
End Class
