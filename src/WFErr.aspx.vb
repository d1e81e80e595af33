Imports _Apunte.cAlmacen.cAlmacenDocumentos
Imports _Apunte
Imports _Comunes

Partial Public Class WFErr
    Inherits System.Web.UI.Page
    Dim MiCom As _Apunte.cComunArea = Nothing
    Protected PreferenciasDeUsuario As cPreferenciasDeUsuario = Nothing
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Must come before Permitido, which reads its flags from the area built here.
        MiCom = PrepararPagina_(Me, PreferenciasDeUsuario, True, Nothing, False, False, False, 0, True)
        ' A refused user is sent to WFRepositorioForm.aspx with a translated message instead of
        ' seeing the page.
        If Not Permitido() Then
            MensajeRedirect(MiCom.GetWord("¬El recurso al que intenta acceder no se encuentra o está deshabilitado", Nothing), Response, Session, "WFRepositorioForm.aspx", True, 0, False)
        End If
        Title = CalcularTituloDePagina(MiCom, "¬Log")
    End Sub


    ''' <summary>
    ''' Grants access when any one of three conditions holds: the database has a debug object set,
    ''' LugarAccesoVariable is true, or the user is SUPERADMINISTRADOR; they are tested in that
    ''' order and the first true one wins.
    ''' </summary>
    Function Permitido() As Boolean
        If Not MiCom.BaseDatos.debug Is Nothing Then
            Return True
        ElseIf MiCom.LugarAccesoVariable Then
            Return True
        ElseIf MiCom.SUPERADMINISTRADOR Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Called from client script and answered as JSON; being Shared, it cannot use the page's MiCom
    ''' and reads the area stored in session under "VariablesGlobales".
    ''' </summary>
    <System.Web.Services.WebMethod(EnableSession:=True)> _
    <System.Web.Script.Services.ScriptMethod(ResponseFormat:=System.Web.Script.Services.ResponseFormat.Json)> _
    Public Shared Function BuscarEnLog(ByVal texto As String, ByVal desde As String, hasta As String) As System.Data.DataTable
        Dim MiCom = CType(HttpContext.Current.Session("VariablesGlobales"), _Apunte.cComunArea)
        Try
            ' Both bounds must be day-first "dd/MM/yyyy" strings.
            Dim Res = cLoggerBD.BuscarLogs(MiCom, texto, New cCIBFecha(desde, "dd/MM/yyyy", Nothing), New cCIBFecha(hasta, "dd/MM/yyyy", Nothing))
            Return Res.DataTable
        Catch ex As Exception
            ' The error goes to the common handler, and Nothing is returned so the caller gets no
            ' table.
            cClaseBase.TrataErrorSTATIC(ex, MiCom, "BuscarEnLog", False)
            Return Nothing
        End Try
    End Function

End Class
