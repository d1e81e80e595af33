Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports _Comunes

Namespace _Apunte

    Public Class cUtilCaracteresEspeciales
        ''' <summary>El texto traducido, que es también su grupo; estos textos no llevan icono.</summary>
        Public Shared Function Grupo_Icono_Idioma(ByVal Com As cComunArea, ByVal Texto As String, Optional ByRef Icono As String = "", Optional ByRef Grupo As String = "") As String
            Icono = String.Empty
            Grupo = Com.GetWord(Texto)
            Return Grupo
        End Function
    End Class

    Public Class cUtilModal
        ''' <summary>Sin modal abierto (Hidden_IndicativoModal vacío) las capas modal y opaca quedan ocultas.</summary>
        Public Shared Sub GestionDeCamposModales(ByVal DivCapaModal As HtmlGenericControl, ByVal DivCapaOpaca As HtmlGenericControl, ByVal Hidden_IndicativoModal As HtmlInputHidden,
                                                 ByVal Pagina As Page, ByVal ControlesOcultos As Collection, ByVal ControlFormulario As cControlFormulario)
            If Not cUtilCadena.IsNull(Hidden_IndicativoModal.Value) Then Exit Sub
            DivCapaModal.Style("display") = "none"
            DivCapaOpaca.Style("display") = "none"
        End Sub
    End Class

    Public Class cLimpiarVariablesDeSesionEnDesuso
        ''' <summary>Deja en la página el nombre de la variable de sesión que se puede limpiar al caducar.</summary>
        Public Shared Function CreateControl(ByVal NombreVariableSesion As String, ByVal Com As cComunArea) As Control
            Return New HtmlInputHidden With {.ID = "HiddenVariableDeSesion", .Value = NombreVariableSesion}
        End Function
    End Class

End Namespace
