Imports _Comunes

Namespace _Apunte

    Partial Public Class cCatalogFormulario

        ''' <summary>Añade a los elementos los botones del formulario (sys_formulariosbotones), con clave B y su id.</summary>
        Private Sub CargarBotones(ByVal IdFormulario As Object)
            ' Buttons are read in orden, then id, order and are appended after the fields already
            ' in pElementos.
            Dim S As New cSelect_(BaseDatos, "SELECT * FROM sys_formulariosbotones WHERE formulario = @formulario ORDER BY orden, id", "@formulario", IdFormulario)
            For Each F As DataRow In S.Tabla.Rows
                Dim E As New cCatalogFormularioElementoDiseno(MiCom, F)
                ' The "B" prefix in the key keeps button keys apart from field keys, which are
                ' plain ids, in the shared collection. CamposXTabla later filters buttons out by
                ' type.
                pElementos.Add(E, E.Id)
            Next
        End Sub

        ''' <summary>Ejecuta el cálculo OnClick del botón IdBoton del formulario IdFormulario sobre el registro padre IdPadre.</summary>
        Public Shared Function EjecutarBotonDeUnFormulario_(ByVal Com As cComunArea, ByVal IdBoton As String, ByVal IdFormulario As String, ByVal IdPadre As String, ByVal p5 As Boolean,
                                                             ByVal p6 As String, ByVal p7 As Object, ByVal p8 As Object) As cCalculo_ConFuncionesComoResultados
            ' CInt throws on a non-numeric IdFormulario, before any lookup happens.
            Dim S As New cSelect_(Com.BaseDatos, "SELECT nombre FROM sys_formularios WHERE id = @id", "@id", CInt(IdFormulario))
            Dim F As New cCatalogFormulario(Com)
            ' A missing form, or one that fails to load, returns an empty calculation with no
            ' functions rather than Nothing.
            If S.EOF OrElse Not F.LoadXNombre(CStr(S.Campo("nombre")), Nothing, True, False, String.Empty, String.Empty, True) Then Return New cCalculo_ConFuncionesComoResultados(String.Empty)
            ' The parent record is set before the calculation runs so that the form handed to it
            ' already carries IdPadre.
            F.IdRegistroDatosPadre = IdPadre
            ' The key must match CargarBotones' "B" & id. A key that is not present makes the
            ' Collection indexer throw.
            Dim E = CType(F.ElementosDiseno("B" & IdBoton), cCatalogFormularioElementoDiseno)
            Dim MensajeError As String = String.Empty
            ' Reparses the OnClick text into functions. The same object is returned, so the caller
            ' reads FuncionesResultadoCalculo and can pass it to an executor.
            E.Calculo_OnClick.ActualizarResultadoCalculo(Nothing, Nothing, F, MensajeError, CDebugItem.eTipoCodigo.OnClick, E.TrazaParaDebug)
            Return E.Calculo_OnClick
        End Function
    End Class

    Partial Public Class cCatalogFormularioElementoDiseno
        Private pCom As cComunArea
        Public ReadOnly Property CssClass As String = String.Empty
        Public ReadOnly Property MsjAyuda As String = String.Empty
        Public ReadOnly Property Msjconfirm As String = String.Empty
        Public ReadOnly Property Calculo_OnClick As cCalculo_ConFuncionesComoResultados
        Public ReadOnly Property Calculo_Onload As cCalculo_ConFuncionesComoResultados

        ''' <summary>Botón de un formulario; sin cálculo su Calculo_ es Nothing.</summary>
        Friend Sub New(ByVal Com As cComunArea, ByVal F As DataRow)
            ' Same "B" prefix as the collection key in CargarBotones, so Id can be used directly
            ' to look the button up.
            pCom = Com
            _Id = "B" & F("id").ToString
            _Titulo = CStr(F("titulo"))
            _TipoElementoDiseno = eTipoElementoDiseno.Button
            _CssClass = CStr(F("cssclass"))
            _MsjAyuda = CStr(F("msjayuda"))
            _Msjconfirm = CStr(F("msjconfirm"))
            ' An empty calculo_onclick or calculo_onload column leaves the matching calculation as
            ' Nothing.
            If Not cUtilCadena.IsNull(F("calculo_onclick")) Then _Calculo_OnClick = New cCalculo_ConFuncionesComoResultados(CStr(F("calculo_onclick")))
            If Not cUtilCadena.IsNull(F("calculo_onload")) Then _Calculo_Onload = New cCalculo_ConFuncionesComoResultados(CStr(F("calculo_onload")))
        End Sub

        Public ReadOnly Property TrazaParaDebug As String
            Get
                ' Button id 7 titled "Guardar" gives "[B7] Guardar", which is used as the trace in
                ' error lines.
                Return "[" & Id & "] " & Titulo
            End Get
        End Property

        ''' <summary>El cálculo OnLoad del botón da su etiqueta (ETIQUETA(texto)) o lo oculta (OCULTAR()).</summary>
        Public Sub Ejecuta_Calculo_OnLoad_ParaEtiqueta(ByRef Etiqueta As String, ByRef Visible As Boolean)
            Dim MensajeError As String = String.Empty
            ' Requires Calculo_Onload to be set. No form is passed, so the text is parsed on its
            ' own.
            Calculo_Onload.ActualizarResultadoCalculo(Nothing, Nothing, Nothing, MensajeError, CDebugItem.eTipoCodigo.OnLoad, TrazaParaDebug)
            ' Only ETIQUETA and OCULTAR act, and other names are ignored. With several ETIQUETA
            ' lines, the last one wins. Visible is only ever set to False here, never back to
            ' True.
            For Each F As cFuncionResultado In Calculo_Onload.FuncionesResultadoCalculo
                Select Case F.Nombre
                    Case "ETIQUETA" : Etiqueta = pCom.GetWord(F.Argumento, Nothing)
                    Case "OCULTAR" : Visible = False
                End Select
            Next
        End Sub
    End Class

End Namespace
