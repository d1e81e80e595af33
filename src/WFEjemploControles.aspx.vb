Imports _Apunte

''' <summary>
''' Página de ejemplo que aloja los controles de usuario como lo haría una página de la aplicación:
''' la cabecera con el área común de la sesión y sus pestañas, y los diálogos de firma y de respuesta
''' con los delegados de la página y la pila modal.
''' </summary>
Partial Public Class WFEjemploControles
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Controls from the markup; WithEvents is what lets the Handles clauses below bind the two
    ''' button clicks.
    ''' </summary>
    Protected WithEvents Mybody As HtmlControls.HtmlGenericControl
    Protected WithEvents form1 As HtmlControls.HtmlForm
    Protected WithEvents BarraPrincipal As WUCCabeceraPrincipal3
    ''' <summary>
    ''' Page_PreRender reads its value as a cStringStack to decide which dialog panel is displayed.
    ''' </summary>
    Protected WithEvents Hidden_IndicativoModal As HtmlControls.HtmlInputHidden
    Protected WithEvents ButtonAbrirFirma As WebControls.Button
    Protected WithEvents ButtonAbrirRespuesta As WebControls.Button
    Protected WithEvents Resultado As HtmlControls.HtmlGenericControl
    Protected WithEvents PanelFirma As HtmlControls.HtmlGenericControl
    Protected WithEvents PanelResponder As HtmlControls.HtmlGenericControl
    Protected WithEvents WUCFirma1 As WUCFirma
    Protected WithEvents WUCResponder1 As WUCResponder

    ''' <summary>
    ''' Set in Page_Load and handed to SalirDeLaPagina on unload.
    ''' </summary>
    Protected cCom As cComunArea
    Protected PreferenciasDeUsuario As cPreferenciasDeUsuario = Nothing

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Mybody.Attributes.Remove("onload")
        cCom = PrepararPagina_(Me, PreferenciasDeUsuario, False, "./JsLibs/paginas/JSFormulario.js", False, False, True, 0, True)
        ' The header gets the common area first; the session's processes and repositories are then
        ' added, and the tabs are painted only after both.
        BarraPrincipal.InicializarCabecera(cCom, True)
        BarraPrincipal.Aniadir_procesos_desde_Variables_De_Sesion_(Session)
        BarraPrincipal.Aniadir_repositorios_desde_Variables_De_Sesion_(Session)
        BarraPrincipal.PintarTabs_(False, String.Empty)
        ' The dialogs are wired on every load, postbacks included, because their own events fire
        ' after Page_Load and need the page and delegates already set.
        WUCFirma1.Pag = Me
        WUCFirma1.TxtCabecera = cCom.GetWord("¬Firma")
        WUCFirma1.TxtCancelar = cCom.GetWord("¬Cancelar")
        WUCFirma1.URLImagenCancelar = String.Empty
        ' The signature (sender, ImageClickEventArgs) must match the delegate type of
        ' Metodo_Guardar.
        WUCFirma1.Metodo_Guardar = AddressOf FirmaCerrada
        WUCResponder1.Pag_ = Me
        WUCResponder1.CCom = cCom
        WUCResponder1.TxtCabecera = cCom.GetWord("¬Respuesta")
        ' When the dialog calls back, RespuestaActualizada reads WUCResponder1.Respuesta.
        WUCResponder1.Metodo_ActualizarRespuestas = AddressOf RespuestaActualizada
    End Sub

    ''' <summary>
    ''' Only asks the dialog to expand; whether its panel is shown is settled later, in
    ''' Page_PreRender.
    ''' </summary>
    Protected Sub ButtonAbrirFirma_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonAbrirFirma.Click
        WUCFirma1.ExpandirVistaModal()
    End Sub

    Protected Sub ButtonAbrirRespuesta_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonAbrirRespuesta.Click
        WUCResponder1.ExpandirVistaModal()
    End Sub

    Protected Sub FirmaCerrada(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs)
        Resultado.InnerText = "Firma cerrada"
    End Sub

    Protected Sub RespuestaActualizada(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs)
        Resultado.InnerText = "Respuesta: " & WUCResponder1.Respuesta
    End Sub

    ''' <summary>Se muestran los paneles que están en la pila modal.</summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        ' PreRender runs after the click handlers and dialog callbacks, so any change they made to
        ' the hidden field during the postback is already in it. A panel is shown only if its ID
        ' is in the stack: with PanelFirma alone, PanelFirma gets display:block and PanelResponder
        ' gets display:none.
        Dim Pila = New _Comunes.cStringStack(Hidden_IndicativoModal.Value).ArrayPila
        PanelFirma.Attributes("style") = "display:" & If(Pila.Contains(PanelFirma.ID), "block", "none")
        PanelResponder.Attributes("style") = "display:" & If(Pila.Contains(PanelResponder.ID), "block", "none")
    End Sub

    ''' <summary>
    ''' cCom is still Nothing here if Page_Load threw before assigning it.
    ''' </summary>
    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Unload
        SalirDeLaPagina(cCom, Session)
    End Sub
End Class
