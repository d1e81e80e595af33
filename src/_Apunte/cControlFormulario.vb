Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports _Comunes

Namespace _Apunte

    ''' <summary>
    ''' Control que pinta los campos de un cCatalogFormulario (etiqueta y caja por campo), lee lo
    ''' enviado (Web2Form) y lo guarda (SaveForm_).
    ''' </summary>
    Public Class cControlFormulario
        Inherits WebControl

        ''' <summary>
        ''' Set only by GetApropiateControlFormulario. The other members read pForm, so a control
        ''' created with New() alone has no form.
        ''' </summary>
        Private pForm As cCatalogFormulario
        ''' <summary>
        ''' Optional hidden field that each box sets to '1' when the user changes it.
        ''' </summary>
        Private pInfoTocado As HiddenField
        ''' <summary>
        ''' Set by ConstruirControl; VolcarDatosYGuardar_ will not save while it is True.
        ''' </summary>
        Private pSoloLectura As Boolean

        Public Property MostrarBotonDeGrabar As Boolean = True
        Public Property IncluirControlDeCambiosPropioAlCrearElFormulario As Boolean = True
        Public Property Datos2Compare As Object
        Public Property DelegadoParaCerrarVentana As EventHandler

        Public Sub New()
            ' Renders as a div. With view state off, the boxes must be rebuilt on every request by
            ' ConstruirControl, and Web2Form reads their values straight from Request.Form.
            MyBase.New(HtmlTextWriterTag.Div)
            EnableViewState = False
        End Sub

        Public Shared Function GetApropiateControlFormulario(ByVal Pagina As Page, ByVal Formulario As cCatalogFormulario, Optional ByVal InfoTocado As HiddenField = Nothing) As cControlFormulario
            ' The caller still has to add the control to the page and call ConstruirControl before
            ' Web2Form can find any box.
            Return New cControlFormulario With {.pForm = Formulario, .pInfoTocado = InfoTocado}
        End Function

        Public ReadOnly Property pFormulario As cCatalogFormulario
            Get
                Return pForm
            End Get
        End Property

        Public ReadOnly Property ModoRenderizacion As cCatalogFormulario.eModoRenderizacion
            Get
                Return cCatalogFormulario.eModoRenderizacion.Normal
            End Get
        End Property

        Public ReadOnly Property Anchoform As Integer
            Get
                Return pForm.Ancho
            End Get
        End Property

        Public ReadOnly Property Altoform_ As Integer
            Get
                Return pForm.Alto
            End Get
        End Property

        Public Sub ConstruirControl(Optional ByVal SoloLectura As Boolean = False, Optional ByVal p2 As Integer = 0, Optional ByVal p3 As Integer = 0, Optional ByVal p4 As Boolean = False, Optional ByVal p5 As Boolean = False)
            ' Clearing first lets repeated calls rebuild the table instead of adding rows twice.
            Controls.Clear()
            pSoloLectura = SoloLectura
            Dim T As New Table With {.CssClass = " PWTablaFormulario "}
            For Each E As cCatalogFormularioElementoDiseno In pForm.ElementosDiseno
                ' Buttons get no row; every other element gets a label and a text box.
                If E.TipoElementoDiseno = cCatalogFormularioElementoDiseno.eTipoElementoDiseno.Button Then Continue For
                ' Web2Form finds the box by this "Campo" & Id ID, so the two must change together.
                Dim Caja As New TextBox With {.ID = "Campo" & E.Id, .Text = E.Valor, .ReadOnly = SoloLectura, .CssClass = " form-control "}
                Caja.Width = Unit.Pixel(E.Tamano)
                If E.TipoElementoDiseno = cCatalogFormularioElementoDiseno.eTipoElementoDiseno.Memo Then Caja.TextMode = TextBoxMode.MultiLine
                ' The change script is added only when the flag is on and a hidden field was
                ' supplied.
                If IncluirControlDeCambiosPropioAlCrearElFormulario AndAlso pInfoTocado IsNot Nothing Then
                    Caja.Attributes("onchange") = "document.getElementById('" & pInfoTocado.ClientID & "').value='1';"
                End If
                Dim Fila As New TableRow
                ' The title is translated by GetWord and then HTML-encoded, because a cell's Text
                ' is written out as raw markup.
                Fila.Cells.Add(New TableCell With {.Text = HttpUtility.HtmlEncode(pForm.MiCom.GetWord(E.Titulo)), .CssClass = " PWEtiqueta "})
                Dim Celda As New TableCell
                Celda.Controls.Add(Caja)
                Fila.Cells.Add(Celda)
                T.Rows.Add(Fila)
            Next
            Controls.Add(T)
        End Sub

        ''' <summary>Pasa a los campos del formulario los valores enviados en el formulario de la página.</summary>
        Public Sub Web2Form(ByRef MensajeError As String)
            For Each E As cCatalogFormularioElementoDiseno In pForm.ElementosDiseno
                Dim Caja = TryCast(FindControl("Campo" & E.Id), TextBox)
                ' Buttons have no box and read-only boxes are skipped, so a read-only form never
                ' overwrites its values.
                If Caja Is Nothing OrElse Caja.ReadOnly Then Continue For
                Dim V = Page.Request.Form(Caja.UniqueID)
                ' A field missing from the post keeps its current value; posted values are
                ' trimmed.
                If V IsNot Nothing Then E.Valor = V.Trim
            Next
        End Sub

        Public Function SaveForm_(ByVal ContratoId As String, ByRef MensajeError As String, Optional ByVal pEsDesdeWeb As Boolean = False, Optional ByVal pEsDesdeListadoEnMiMismaPag As Boolean = False,
                                  Optional ByVal pEsDesdeListadoEnOtraPag As Boolean = False, Optional ByVal pCreandoNuevo As Boolean = False) As Boolean
            Try
                ' Every extra argument to GuardarValoresDelFormulario_ is a fixed empty string or
                ' False.
                Return pForm.GuardarValoresDelFormulario_(ContratoId, "", pEsDesdeWeb, False, pEsDesdeListadoEnMiMismaPag, pEsDesdeListadoEnOtraPag, pCreandoNuevo, "", "", False, False, False)
            Catch ex As Exception
                ' Any exception becomes a False result, with its message placed in MensajeError.
                MensajeError = ex.Message
                Return False
            End Try
        End Function

        ''' <summary>Web2Form y SaveForm_; un error se muestra en la página. Un formulario de solo lectura no se guarda.</summary>
        Public Function VolcarDatosYGuardar_(ByVal ContratoId As String, ByRef MensajeError As String, ByVal pEsDesdeWeb As Boolean, ByVal p4 As Boolean, ByVal p5 As Boolean, ByVal p6 As Boolean) As Boolean
            ' Returns False without setting MensajeError.
            If pSoloLectura Then Return False
            Web2Form(MensajeError)
            ' Of the flags, only pEsDesdeWeb is passed on; the rest use SaveForm_'s defaults.
            If SaveForm_(ContratoId, MensajeError, pEsDesdeWeb) Then Return True
            cUtilMisc.LogErrorYAlert(Me, MensajeError, pForm.MiCom, "VolcarDatosYGuardar_", Page, "MyBody")
            Return False
        End Function

        ''' <summary>Estos formularios no tienen pestañas.</summary>
        Public Sub ActualizarEstiloDeLosTabs()
        End Sub

        ''' <summary>Un campo de formulario que quedó bajo la capa modal vuelve a ocultarse.</summary>
        Public Shared Sub CosasQueHacerSiEsUnCampoFormulario(ByVal C As Control, ByVal Pagina As Page)
            ' Controls that are not WebControls are left untouched.
            If TypeOf C Is WebControl Then DirectCast(C, WebControl).Style("display") = "none"
        End Sub
    End Class

End Namespace
