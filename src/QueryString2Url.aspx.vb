Option Explicit On

Imports _Apunte
Imports _Comunes

Partial Public Class QueryString2Url
    Inherits System.Web.UI.Page
    Dim MiCom As _Apunte.cComunArea
    Protected PreferenciasDeUsuario As cPreferenciasDeUsuario = Nothing
    
    Protected Sub Page_LoadComplete(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LoadComplete
        ' Must run first: it builds the shared area that supplies the contract id and database
        ' connection used below.
        MiCom = PrepararPagina_(Me, PreferenciasDeUsuario, False, False, True, False, False, 0, True)
        Dim Url As String = ""
        Dim rawUrl As String = Request.RawUrl
        Dim qs As String = Request.ServerVariables("QUERY_STRING")
        ' Each single quote in the query string is doubled so it stays inside the T-SQL string
        ' literal; the procedure writes the target into @U, and the final SELECT returns it as a
        ' one-row result.
        Dim SQL As String = "DECLARE @U AS VARCHAR(MAX) EXEC dbo.PC_QUERYSTRING2URL " & MiCom.MiContratoId.ToString & ",'" & qs.Replace("'", "''") & "', @U OUTPUT SELECT @U "
        Dim MiS As New cSelect_(MiCom.BaseDatos, SQL)
        ' With no row back, Url stays an empty string.
        If Not MiS.EOF Then Url = MiS.Campo(0).ToString
        If Not IsNull(Url) Then
            ' The returned value is treated as a path relative to this page's folder.
            Response.Redirect("./" & Url)
        End If
    End Sub
    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Unload
        ' Hands the same shared area to the exit routine when the page unloads.
        SalirDeLaPagina(MiCom, Session)
    End Sub

End Class
