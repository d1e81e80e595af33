Imports System.Web.UI.HtmlControls
Imports _Comunes

Namespace _Apunte

    ''' <summary>Menú de pestañas de la cabecera (barra de navegación de Bootstrap), con las hijas en desplegables.</summary>
    Public Class cCabBarraRepositorio
        Private pCom As cComunArea

        Public Sub New(ByVal Com As cComunArea)
            pCom = Com
        End Sub

        ''' <summary>
        ''' The page, IdInfoTocado and IdControl are not used here. A new instance is returned for
        ''' Com on every call.
        ''' </summary>
        Public Shared Function GetApropitate_cCabBarraRepositorio(ByVal Com As cComunArea, ByVal Pagina As Page, ByVal IdInfoTocado As String, ByVal IdControl As String) As cCabBarraRepositorio
            Return New cCabBarraRepositorio(Com)
        End Function

        ''' <summary>
        ''' Añade a Base la lista de las pestañas; la seleccionada lleva la clase active y las que tienen
        ''' hijas las despliegan, hasta NivelMaximo niveles.
        ''' </summary>
        Public Sub generarHtmlMenu_(ByVal IdControl As String, ByVal TabSeleccionado As String, ByVal ListaMenu As List(Of WUCBarraPrincipal3_Tab), ByVal Base As HtmlGenericControl, ByVal Nivel As Integer, ByVal NivelMaximo As Integer)
            ' Level 0 gets the navbar's top list. Deeper levels get a dropdown-menu list, which
            ' the recursive call places inside the parent's li.
            Dim Ul As New HtmlGenericControl("ul")
            Ul.Attributes("class") = If(Nivel = 0, "nav navbar-nav", "dropdown-menu")
            Base.Controls.Add(Ul)
            For Each Pestania In ListaMenu
                Dim Li As New HtmlGenericControl("li")
                Dim A As New HtmlGenericControl("a")
                Ul.Controls.Add(Li)
                Li.Controls.Add(A)
                ' A tab with cssClass "x" that is selected becomes "x active" after Trim. An
                ' unselected tab with an empty class gets "".
                Li.Attributes("class") = (Pestania.cssClass & If(Pestania.Id = TabSeleccionado, " active ", String.Empty)).Trim
                A.InnerText = Pestania.Nombre
                A.Attributes("title") = Pestania.Tooltip
                ' The onclick attribute is written only when there is handler text.
                If Not cUtilCadena.IsNull(Pestania.Onclick) Then A.Attributes("onclick") = Pestania.Onclick
                Dim Hijos = Pestania.HijosEnTodosLosGrupos
                ' Children nest only while Nivel < NivelMaximo. With NivelMaximo 1, top tabs open
                ' dropdowns, but their children render as plain items even if they have children
                ' of their own. A non-Nothing but empty child set still yields a dropdown with an
                ' empty list.
                If Hijos IsNot Nothing AndAlso Nivel < NivelMaximo Then
                    Li.Attributes("class") &= " dropdown"
                    A.Attributes("class") = "dropdown-toggle"
                    A.Attributes("data-toggle") = "dropdown"
                    ' Li becomes the Base of the next level, so the child ul sits right after the
                    ' anchor. The selected tab is checked at every depth.
                    generarHtmlMenu_(IdControl, TabSeleccionado, Hijos.Cast(Of WUCBarraPrincipal3_Tab).ToList, Li, Nivel + 1, NivelMaximo)
                End If
            Next
        End Sub
    End Class

End Namespace
