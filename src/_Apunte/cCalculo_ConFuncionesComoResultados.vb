Imports _Comunes

Namespace _Apunte

    ''' <summary>
    ''' Cálculo de un elemento de formulario cuyo resultado son funciones: una por línea, con la forma
    ''' FUNCION(argumento), que un ejecutor lleva a cabo.
    ''' </summary>
    <Serializable>
    Public Class cCalculo_ConFuncionesComoResultados
        Private pTexto As String
        Private pFunciones As New Collection

        Public Sub New(ByVal Texto As String)
            pTexto = Texto
        End Sub

        Public ReadOnly Property FuncionesResultadoCalculo As Collection
            Get
                Return pFunciones
            End Get
        End Property

        Public ReadOnly Property ContieneFunciones As Boolean
            Get
                Return pFunciones.Count > 0
            End Get
        End Property

        ''' <summary>Calcula las funciones del resultado; una línea que no es una función va al mensaje de error.</summary>
        Public Sub ActualizarResultadoCalculo(ByVal p1 As Object, ByVal p2 As Object, ByVal Formulario As cCatalogFormulario, ByRef MensajeError As String, ByVal TipoCodigo As CDebugItem.eTipoCodigo, ByVal Traza As String)
            pFunciones = New Collection
            For Each Linea In If(pTexto, "").Split({vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries)
                Dim M = Text.RegularExpressions.Regex.Match(Linea.Trim, "^(\w+)\((.*)\)$")
                If M.Success Then
                    pFunciones.Add(New cFuncionResultado(M.Groups(1).Value.ToUpper, M.Groups(2).Value))
                ElseIf Linea.Trim <> "" Then
                    MensajeError &= Traza & ": " & Linea.Trim & vbCrLf
                End If
            Next
        End Sub
    End Class

    ''' <summary>Función del resultado de un cálculo: su nombre y su argumento.</summary>
    <Serializable>
    Public Class cFuncionResultado
        Public ReadOnly Property Nombre As String
        Public ReadOnly Property Argumento As String

        Public Sub New(ByVal Nombre As String, ByVal Argumento As String)
            _Nombre = Nombre
            _Argumento = Argumento
        End Sub
    End Class

    ''' <summary>
    ''' Lleva a cabo en la página las funciones del resultado de un cálculo: MENSAJE(texto) lo muestra
    ''' e IRA(url) lleva a esa dirección.
    ''' </summary>
    Public Class cEjecutorDeFuncionesResultado_Para_Usar_En_Web
        Protected pCom As cComunArea
        Protected pPagina As Page

        Public Sub New(ByVal Com As cComunArea, ByVal Pagina As Page, ByVal p3 As Object)
            pCom = Com
            pPagina = Pagina
        End Sub

        Public Function EjecutarFuncionesResultado(ByVal Funciones As Collection, ByRef MensajeError As String) As Boolean
            For Each F As cFuncionResultado In Funciones
                Select Case F.Nombre
                    Case "MENSAJE"
                        cUtilMisc.sMensajeAlert(pCom.GetWord(F.Argumento, Nothing), "EjecutarFuncionesResultado", cApunteGen.eTiposDeAlert.Info, pPagina, "MyBody")
                    Case "IRA"
                        pPagina.Response.Redirect(F.Argumento, False)
                    Case Else
                        MensajeError &= pCom.GetWord("¬Función de resultado desconocida", Nothing) & ": " & F.Nombre
                        Return False
                End Select
            Next
            Return True
        End Function
    End Class

    ''' <summary>Ejecutor de las funciones del resultado en la página de un formulario (su control).</summary>
    Public Class cEjecutorDeFuncionesResultado_ParaUsarEnFormularios
        Inherits cEjecutorDeFuncionesResultado_Para_Usar_En_Web

        Public Sub New(ByVal ControlFormulario As cControlFormulario, ByVal Pagina As Page)
            MyBase.New(ControlFormulario.pFormulario.MiCom, Pagina, Nothing)
        End Sub
    End Class

End Namespace
