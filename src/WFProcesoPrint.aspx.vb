Imports _Apunte

''' <summary>Ficha de la agenda ?id= del contrato de la sesión, para imprimir.</summary>
Partial Public Class WFProcesoPrint
    Inherits System.Web.UI.Page

    Private MiCom As cComunArea
    Private PreferenciasDeUsuario As cPreferenciasDeUsuario

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        MiCom = cUtilMisc.PrepararPagina_(Me, PreferenciasDeUsuario, PermitirSinSesion:=False)

        Dim Id As Integer
        ' Both a valid CRED credential and a numeric id are required; if either fails, the page
        ' redirects to the msj0003 info page.
        If Not MiCom.CredencialValida(Request.QueryString("CRED")) OrElse Not Integer.TryParse(Request.QueryString("id"), Id) Then Response.Redirect("./WFInfo.aspx?msj=msj0003") : Exit Sub

        ' Filtering by contrato limits the card to the session's contract, so an id from another
        ' contract is treated like a missing one.
        Dim S As New cSelect_(MiCom.BaseDatos, "SELECT asunto, descripcion, fecha, estado FROM agenda WHERE id = @id AND contrato = @contrato", "@id", Id, "@contrato", MiCom.MiContratoId)
        If S.EOF Then Response.Redirect("./WFInfo.aspx?msj=msj0003") : Exit Sub

        Header.Title = cUtilMisc.CalcularTituloDePagina(MiCom, CStr(S.Campo("asunto")))
        Asunto.InnerText = CStr(S.Campo("asunto"))
        ' A null fecha shows as empty; otherwise the date is day/month/year with a 24-hour time.
        Fecha.InnerText = If(IsDBNull(S.Campo("fecha")), "", CDate(S.Campo("fecha")).ToString("dd/MM/yyyy HH:mm"))
        Estado.InnerText = S.CampoSiExiste("estado", "").ToString
        Descripcion.InnerText = S.CampoSiExiste("descripcion", "").ToString
    End Sub

    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Unload
        ' Paired with PrepararPagina_ in Page_Load, so the common area is released on every
        ' request.
        cUtilMisc.SalirDeLaPagina(MiCom, Session)
    End Sub
End Class
