Imports System.Drawing
Imports _Comunes

Namespace _Apunte

    ''' <summary>
    ''' Menú fácil de la cabecera (tabla menufacil): su ventana, su título, las casillas que ejecutan un
    ''' cálculo y los botones que abren un primer vistazo o ejecutan el botón de un formulario (plan).
    ''' </summary>
    <Serializable>
    Public Class MenuFacil
        Public ReadOnly Property Cargado As Boolean
        Public ReadOnly Property Ventana As MenuFacilElementoVentana
        Public ReadOnly Property Titulo As MenuFacilElementoTitulo
        Public ReadOnly Property ListaChecks As New List(Of MenuFacilElementoCheck)
        Public ReadOnly Property ListaBotones As New List(Of MenuFacilElementoBoton)
        Public Property MostradoAlInicio As Boolean

        Public Sub New(ByVal Com As cComunArea)
            Dim S As New cSelect_(Com.BaseDatos, "SELECT * FROM menufacil ORDER BY id")
            For Each F As DataRow In S.Tabla.Rows
                Select Case CStr(F("tipo"))
                    Case "ventana" : _Ventana = New MenuFacilElementoVentana(F)
                    Case "titulo" : _Titulo = New MenuFacilElementoTitulo(F)
                    Case "check" : ListaChecks.Add(New MenuFacilElementoCheck(F))
                    Case "boton" : ListaBotones.Add(New MenuFacilElementoBoton(Com, F))
                End Select
            Next
            _Cargado = Ventana IsNot Nothing
        End Sub

        Public Function Boton(ByVal Id As Integer) As MenuFacilElementoBoton
            Return ListaBotones.Find(Function(B) B.Id = Id)
        End Function
    End Class

    ''' <summary>Colores, curvatura y texto que comparten los elementos del menú fácil.</summary>
    <Serializable>
    Public MustInherit Class MenuFacilElemento
        Public ReadOnly Property Id As Integer
        Public ReadOnly Property Texto As String
        Public ReadOnly Property ColorFondo As Color
        Public ReadOnly Property ColorBorde As Color
        Public ReadOnly Property ColorTexto As Color
        ''' <summary>Radio del borde en px; -1 sin curvatura.</summary>
        Public ReadOnly Property Curvatura As Integer

        Protected Sub New(ByVal F As DataRow)
            _Id = CInt(F("id"))
            _Texto = CStr(F("texto"))
            _ColorFondo = LeerColor(F("colorfondo"))
            _ColorBorde = LeerColor(F("colorborde"))
            _ColorTexto = LeerColor(F("colortexto"))
            _Curvatura = CInt(F("curvatura"))
        End Sub

        Private Shared Function LeerColor(ByVal V As Object) As Color
            If cUtilCadena.IsNull(V) Then Return Nothing
            Return ColorTranslator.FromHtml(CStr(V))
        End Function
    End Class

    <Serializable>
    Public Class MenuFacilElementoVentana
        Inherits MenuFacilElemento
        Public ReadOnly Property PosicionIzquierda As Integer
        Public ReadOnly Property PosicionSuperior As Integer
        Public ReadOnly Property Ancho As Integer

        Friend Sub New(ByVal F As DataRow)
            MyBase.New(F)
            _PosicionIzquierda = CInt(F("izquierda"))
            _PosicionSuperior = CInt(F("superior"))
            _Ancho = CInt(F("ancho"))
        End Sub
    End Class

    <Serializable>
    Public Class MenuFacilElementoTitulo
        Inherits MenuFacilElemento
        Public ReadOnly Property Alto As Integer

        Friend Sub New(ByVal F As DataRow)
            MyBase.New(F)
            _Alto = CInt(F("alto"))
        End Sub
    End Class

    ''' <summary>Casilla del menú fácil; SqlCarga dice si está marcada ([dni] es el usuario).</summary>
    <Serializable>
    Public Class MenuFacilElementoCheck
        Inherits MenuFacilElemento
        Public ReadOnly Property PosicionIzquierda As Integer
        Public ReadOnly Property PosicionSuperior As Integer
        Public ReadOnly Property SqlCarga As String

        Friend Sub New(ByVal F As DataRow)
            MyBase.New(F)
            _PosicionIzquierda = CInt(F("izquierda"))
            _PosicionSuperior = CInt(F("superior"))
            _SqlCarga = CStr(F("sqlcarga"))
        End Sub
    End Class

    ''' <summary>Botón del menú fácil: abre el primer vistazo de su atributo o, con BotonPlan, ejecuta ese botón.</summary>
    <Serializable>
    Public Class MenuFacilElementoBoton
        Inherits MenuFacilElemento
        Public ReadOnly Property PosicionIzquierda As Double
        Public ReadOnly Property PosicionSuperior As Double
        Public ReadOnly Property Ancho As Double
        Public ReadOnly Property Alto As Double
        ''' <summary>Tamaño en em del texto y del número; -1 el de la hoja de estilos.</summary>
        Public ReadOnly Property TextoTamano As Double
        Public ReadOnly Property ValorTamano As Double
        Public ReadOnly Property PrimerVistazoAtributo As cPrimerVistazoAtributo
        Public ReadOnly Property BotonPlan As cBotonPlan

        Friend Sub New(ByVal Com As cComunArea, ByVal F As DataRow)
            MyBase.New(F)
            _PosicionIzquierda = CDbl(F("izquierda"))
            _PosicionSuperior = CDbl(F("superior"))
            _Ancho = CDbl(F("ancho"))
            _Alto = CDbl(F("alto"))
            _TextoTamano = CDbl(F("textotamano"))
            _ValorTamano = CDbl(F("valortamano"))
            _PrimerVistazoAtributo = New cPrimerVistazoAtributo(Com, CStr(F("atributo")), Texto, CStr(F("repositorio")))
            If Not IsDBNull(F("formulario")) Then _BotonPlan = New cBotonPlan(CInt(F("boton")), CStr(F("formulario")), CInt(F("padre")))
        End Sub
    End Class

    ''' <summary>Botón (Id) del formulario IdFormulario que un botón del menú fácil ejecuta sobre el registro IdPadre.</summary>
    <Serializable>
    Public Class cBotonPlan
        Public ReadOnly Property Id As Integer
        Public ReadOnly Property IdFormulario As String
        Public ReadOnly Property IdPadre As Integer

        Public Sub New(ByVal Id As Integer, ByVal IdFormulario As String, ByVal IdPadre As Integer)
            _Id = Id
            _IdFormulario = IdFormulario
            _IdPadre = IdPadre
        End Sub
    End Class

End Namespace
