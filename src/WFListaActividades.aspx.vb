Imports System.Web.UI.HtmlControls
Imports _Apunte

''' <summary>
''' Actividades de la agenda, una fila cada una: las que selecciona el cPrimerVistazoAtributo guardado
''' en la sesión con la clave NodeTag o, con Id, las de esa búsqueda con los criterios guardados.
''' </summary>
Public Class WFListaActividades
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Passed to PrepararPagina_ and not read anywhere else in this page.
    ''' </summary>
    Protected PreferenciasDeUsuario As cPreferenciasDeUsuario = Nothing

    Protected Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Com is prepared outside the Try, so if PrepararPagina_ throws, neither the Catch nor the
        ' Finally runs.
        Dim Com As cComunArea = cUtilMisc.PrepararPagina_(Me, PreferenciasDeUsuario, False, Nothing, False)
        Try
            Dim Condicion As String = ""
            Dim NodeTag As String = Request.QueryString("NodeTag")
            ' The session entry is used only when it holds a cPrimerVistazoAtributo. A missing
            ' NodeTag or any other value falls through to the search branch. SqlCond is appended
            ' straight after "FROM agenda", so it must begin with a space and its own WHERE, or be
            ' empty, which lists every row.
            If Not cUtilCadena.IsNull(NodeTag) AndAlso TypeOf Session(NodeTag) Is cPrimerVistazoAtributo Then
                Condicion = CType(Session(NodeTag), cPrimerVistazoAtributo).SqlCond
            Else
                Dim B As New cBusqueda(Com)
                ' An unknown Id or an empty result leaves the table empty; the Finally still runs.
                If Not B.LoadXId(Request.QueryString("Id")) Then Exit Sub
                B.CargaDatosDelFormularioDeBusqueda(Com.MiContratoId)
                Dim Ids = B.GetListaIDSResultadoBusqueda()
                If Ids = "" Then Exit Sub
                ' Ids is placed as-is inside IN, e.g. "3,7" gives " WHERE id IN (3,7)".
                Condicion = " WHERE id IN (" & Ids & ")"
            End If
            Dim S As New cSelect_(Com.BaseDatos, "SELECT id, asunto, fecha, estado FROM agenda" & Condicion & " ORDER BY id")
            Do Until S.EOF
                Dim Fila As New HtmlTableRow
                Fila.Cells.Add(cUtilMisc.NewHtmlCell(S.Campo("id").ToString))
                Fila.Cells.Add(cUtilMisc.NewHtmlCell(HttpUtility.HtmlEncode(S.CampoSiExiste("asunto", ""))))
                ' A null fecha gives an empty cell; the text columns are HTML-encoded before going
                ' into their cells.
                Fila.Cells.Add(cUtilMisc.NewHtmlCell(If(IsDBNull(S.Campo("fecha")), "", CDate(S.Campo("fecha")).ToString("yyyy-MM-dd HH:mm"))))
                Fila.Cells.Add(cUtilMisc.NewHtmlCell(HttpUtility.HtmlEncode(S.CampoSiExiste("estado", ""))))
                TablaActividades.Rows.Add(Fila)
                S.Siguiente()
            Loop
        Catch ex As Exception
            cUtilMisc.LogExcepcionYAlert(Me, ex, Com, "Page_Load", Me, MyBody.ID)
        Finally
            cUtilMisc.SalirDeLaPagina(Com, Session)
        End Try
    End Sub

End Class
