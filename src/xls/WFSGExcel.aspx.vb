Imports System.Text
Imports _Apunte

''' <summary>
''' Descarga como hoja de cálculo las filas de la consulta que WFSelectorGeneral deja cifrada en
''' Session("TmpVSession"), ejecutada sin cambios (rollback); la dirección lleva la credencial de la sesión.
''' </summary>
Public Class WFSGExcel
    Inherits System.Web.UI.Page

    Protected cCom As cComunArea
    Protected PreferenciasDeUsuario As cPreferenciasDeUsuario = Nothing

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        cCom = cUtilMisc.PrepararPagina_(Me, PreferenciasDeUsuario)
        ' Three cases send the user to the info page: no session area, no stored query, or a CRED
        ' value that CredencialValida does not accept. The "../" prefix is needed because this
        ' page lives in the xls folder.
        If cCom Is Nothing OrElse Session("TmpVSession") Is Nothing OrElse Not cCom.CredencialValida(Request.QueryString("CRED")) Then
            cUtilMisc.MensajeRedirect("¬El recurso al que intenta acceder no se encuentra o está deshabilitado", Response, Session, "../WFInfo.aspx")
            Exit Sub
        End If

        Dim Sel As New cSelectDataset_
        ' The stored statement runs inside a transaction that is always rolled back, so the export
        ' cannot change data.
        Sel.ForzarRollback = True
        Sel.OpenDataset(cCom.BaseDatos, cUtilCrypto.FastDecrypt(CStr(Session("TmpVSession")), "WFSGExcel.aspx", ""), -1)

        ' Each DataTable becomes an HTML table with a header row of column names. Every name and
        ' value is HtmlEncoded, so a "<" in the data doesn't break the markup.
        Dim Hoja As New StringBuilder("<html><head><meta charset=""utf-8""></head><body>")
        For Each T As DataTable In Sel.Dataset.Tables
            Hoja.Append("<table><tr>")
            For Each C As DataColumn In T.Columns
                Hoja.Append("<th>").Append(HttpUtility.HtmlEncode(C.ColumnName)).Append("</th>")
            Next
            Hoja.Append("</tr>")
            For Each R As DataRow In T.Rows
                Hoja.Append("<tr>")
                For Each C As DataColumn In T.Columns
                    Hoja.Append("<td>").Append(HttpUtility.HtmlEncode(R(C).ToString)).Append("</td>")
                Next
                Hoja.Append("</tr>")
            Next
            Hoja.Append("</table>")
        Next
        Hoja.Append("</body></html>")

        ' Clear drops any page output so far. Response.End stops the page so no form markup
        ' follows the sheet, and it throws ThreadAbortException.
        Response.Clear()
        Response.ContentType = "application/vnd.ms-excel"
        Response.ContentEncoding = Encoding.UTF8
        Response.AddHeader("Content-Disposition", "attachment; filename=""WFSGExcel.xls""")
        Response.Write(Hoja.ToString)
        Response.End()
    End Sub

    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Unload
        ' Unload still runs after Response.End, so the connection reopened by PrepararPagina_ is
        ' closed here.
        cUtilMisc.SalirDeLaPagina(cCom, Session)
    End Sub

End Class
