Imports System.Web
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls
Imports _Apunte

Namespace _Comunes

    Partial Public Module cUtilMisc
        ''' <summary>
        ''' The lowercase name is written as data-placement by faux_set_tooltip.
        ''' </summary>
        Public Enum TooltipPosition
            Bottom
            BottomCenter
            Right
        End Enum

        ''' <summary>El texto como contenido de una cadena de JavaScript entre comillas simples.</summary>
        Public Function Cadena2Alert(ByVal Texto As String) As String
            ' Quote marks are not added; callers wrap the result in single quotes, as in
            ' sMensajeAlert and CerrarVentana.
            Return HttpUtility.JavaScriptStringEncode(If(Texto, String.Empty))
        End Function

        ''' <summary>
        ''' Builds a script element for Controls.Add. InnerHtml is not encoded, so Script must
        ''' already be escaped JavaScript.
        ''' </summary>
        Public Function fAux_Script(ByVal Script As String, Optional ByVal Id As String = Nothing) As Control
            Dim S As New HtmlGenericControl("script")
            S.Attributes("type") = "text/javascript"
            S.InnerHtml = Script
            ' A blank Id leaves the ID unset, and ASP.NET assigns its own.
            If Not cUtilCadena.IsNull(Id) Then S.ID = Id
            Return S
        End Function

        ''' <summary>Muestra el mensaje al cargar la página (en el onload del elemento IdBody, o como script de inicio).</summary>
        Public Sub sMensajeAlert(ByVal Mensaje As String, ByVal Donde As String, ByVal Tipo As cApunteGen.eTiposDeAlert, ByVal Pagina As Page, ByVal IdBody As String)
            Dim Script = "alert('" & Cadena2Alert(Mensaje) & "');"
            ' A missing IdBody searches for an empty id. Only an HtmlControl is used for the
            ' onload attribute.
            Dim Body = TryCast(Pagina.FindControl(If(IdBody, String.Empty)), HtmlControl)
            If Body IsNot Nothing Then
                ' Appending keeps any earlier onload code, so several alerts on the same body run
                ' in the order they were added.
                Body.Attributes("onload") &= Script
            Else
                ' The key includes the message hash, so the same message registered twice in one
                ' request is shown only once.
                Pagina.ClientScript.RegisterStartupScript(GetType(cUtilMisc), "alert" & Mensaje.GetHashCode, Script, True)
            End If
        End Sub

        Public Sub MensajeAlert(ByVal ex As Exception, ByVal Com As cComunArea, ByVal Donde As String, ByVal Tipo As cApunteGen.eTiposDeAlert, ByVal Pagina As Page, ByVal IdBody As String)
            ' Only ex.Message is logged and shown; the stack trace is not.
            If Com IsNot Nothing Then Com.Log(ex.Message, "ERROR", Donde)
            sMensajeAlert(ex.Message, Donde, Tipo, Pagina, IdBody)
        End Sub

        Public Sub LogErrorYAlert(ByVal Sender As Object, ByVal Mensaje As String, ByVal Com As cComunArea, ByVal Donde As String, ByVal Pagina As Page, ByVal IdBody As String)
            ' The log location is the sender's type name joined to Donde; for example, a page
            ' class Ficha and Donde "Guardar" give "Ficha.Guardar".
            If Com IsNot Nothing Then Com.Log(Mensaje, "ERROR", Sender.GetType.Name & "." & Donde)
            sMensajeAlert(Mensaje, Donde, cApunteGen.eTiposDeAlert.Err, Pagina, IdBody)
        End Sub

        Public Sub LogExcepcionYAlert(ByVal Sender As Object, ByVal ex As Exception, ByVal Com As cComunArea, ByVal Donde As String, ByVal Pagina As Page, ByVal IdBody As String)
            ' Response.End and Redirect throw ThreadAbortException, so ending a response normally,
            ' as OpenFile does, is neither logged nor shown.
            If TypeOf ex Is Threading.ThreadAbortException Then Exit Sub
            LogErrorYAlert(Sender, ex.Message, Com, Donde, Pagina, IdBody)
        End Sub

        Public Sub faux_set_tooltip(ByVal Pagina As Page, ByVal Control As Control, ByVal Texto As String, ByVal Posicion As TooltipPosition, Optional ByVal Clase As String = "")
            ' The cast throws if the control does not expose attributes. Posicion BottomCenter is
            ' written as "bottomcenter".
            Dim A = CType(Control, IAttributeAccessor)
            A.SetAttribute("title", Texto)
            A.SetAttribute("data-placement", Posicion.ToString.ToLower)
        End Sub

        ''' <summary>
        ''' Tag chooses td or th. Texto goes in as raw HTML, and Ancho is copied to the width
        ''' attribute as it is written.
        ''' </summary>
        Public Function NewHtmlCell(ByVal Texto As String, Optional ByVal Ancho As String = "", Optional ByVal CssClass As String = "", Optional ByVal Tag As String = "td") As HtmlTableCell
            Dim C As New HtmlTableCell(Tag)
            C.InnerHtml = Texto
            If Not cUtilCadena.IsNull(Ancho) Then C.Width = Ancho
            If Not cUtilCadena.IsNull(CssClass) Then C.Attributes("class") = CssClass
            Return C
        End Function

        Public Function NewCell(ByVal Texto As String, ByVal Ancho As String, ByVal CssClass As String) As TableCell
            ' Both helpers share CeldaWeb. NewHCell casts back safely because it passes in a
            ' TableHeaderCell.
            Return CeldaWeb(New TableCell, Texto, Ancho, CssClass)
        End Function

        Public Function NewHCell(ByVal Texto As String, ByVal Ancho As String, ByVal CssClass As String) As TableHeaderCell
            Return CType(CeldaWeb(New TableHeaderCell, Texto, Ancho, CssClass), TableHeaderCell)
        End Function

        Private Function CeldaWeb(ByVal C As TableCell, ByVal Texto As String, ByVal Ancho As String, ByVal CssClass As String) As TableCell
            C.Text = Texto
            ' Unit.Parse accepts values such as "120px" or "50%"; other text throws
            ' FormatException.
            If Not cUtilCadena.IsNull(Ancho) Then C.Width = Unit.Parse(Ancho)
            If Not cUtilCadena.IsNull(CssClass) Then C.CssClass = CssClass
            Return C
        End Function

        ''' <summary>Envía el fichero como descarga con el nombre dado (o el suyo) y termina la respuesta.</summary>
        Public Sub OpenFile(ByVal Pagina As Page, ByVal RutaFichero As String, ByVal NombreFichero As String)
            ' A blank name takes the file's own name from the path; for example, a path ending in
            ' informe.pdf downloads as informe.pdf.
            If cUtilCadena.IsNull(NombreFichero) Then NombreFichero = IO.Path.GetFileName(RutaFichero)
            With Pagina.Response
                ' Clearing first drops any page output already buffered, so the response holds
                ' only the file.
                .Clear()
                .ContentType = "application/octet-stream"
                .AddHeader("Content-Disposition", "attachment; filename=""" & NombreFichero & """")
                .WriteFile(RutaFichero)
                .Flush()
                ' End stops the request after the flush, so no page markup follows the file.
                .End()
            End With
        End Sub

    End Module

End Namespace
