Imports _Apunte

Public Class WFDebug
    Inherits System.Web.UI.Page

    Private MiCom As cComunArea = Nothing
    ''' <summary>
    ''' Puntero a preferencias de usuario. Si se ha obviado loguearse, contendrá NULO y se picará al usuario N1 y B1. Util para que, por ejemplo, si un usuario está viendo un registro y va a Azure a verlo también, aparezca su pantalla actual y no la pantalla definida en sus preferencias de usuario <seealso cref="cPreferenciasDeUsuario"></seealso>
    ''' </summary>
    ''' <remarks>Devolverá la configuración de cPreferenciasDeUsuario. No obstante, también se puede utilizar para obtener informacion exclusiva de cComunArea.cApp por ejemlo, dado que PreferenciasDeUsuario.aPREF_APSESSION_DES_CLIENTE está disponible de manera directa</remarks>
    Protected PreferenciasDeUsuario As cPreferenciasDeUsuario = Nothing

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        MiCom = PrepararPagina_(Me, PreferenciasDeUsuario, True, Nothing, False)
        If MiCom.BaseDatos.debug Is Nothing Then
            MensajeRedirect(MiCom.GetWord("¬El recurso al que intenta acceder no se encuentra o está deshabilitado"), Response, Session, "WFRepositorioForm.aspx", True, Nothing, False)
        End If
        WFDebug_Limpiar.Attributes("title") = MiCom.GetWord("¬Limpia la pantalla de logs antiguos y reinicia el log")
        WFDebug_Reanudar.Attributes("title") = MiCom.GetWord("¬Reanuda el Log donde se dejó")
        WFDebug_Pausar.Attributes("title") = MiCom.GetWord("¬Pausa la lectura del log. El log sigue activo")
        WFDebug_Filtro.Attributes("title") = MiCom.GetWord("¬Filtrar los resultados por tipo")
        WFDebug_Limpiar.Value = MiCom.GetWord("¬Limpiar")
        WFDebug_Reanudar.Value = MiCom.GetWord("¬Reanudar")
        WFDebug_Pausar.Value = MiCom.GetWord("¬Pausar")
        WFDebug_Filtro.InnerText = MiCom.GetWord("¬Filtrar resultados")
        WFDebug_MdlActMd_title.InnerText = MiCom.GetWord("¬Filtrar resultados")
        Me.Title = CalcularTituloDePagina(MiCom, "¬Debug")
    End Sub
End Class
