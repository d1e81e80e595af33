Imports _Comunes

Namespace _Apunte

    ''' <summary>
    ''' Repositorio de la aplicación (tabla repositorios): un apartado que la cabecera muestra como
    ''' pestaña, con sus repositorios hijos y lo que el usuario puede hacer en él (repositorios_acceso).
    ''' </summary>
    <Serializable>
    Public Class cRepositorio
        Inherits cClaseBaseConCCom

        ''' <summary>
        ''' Values are read from the tipo column by name, with case ignored. Each name here must
        ''' therefore match the text stored in repositorios, and renaming a member stops rows with
        ''' the old text from loading.
        ''' </summary>
        Public Enum eTipo
            Proceso
            ProcesoEnPestaña
            PrimerVistazo
            Inicio
            Calendario
            Gesus
            InformeJR
            InformeJR1
            InformeJR2
            Sistema_Desarrollo
            Accion
        End Enum

        Friend Const SqlRepositorios As String = "SELECT r.id, r.padre, r.nombre, r.nombreinterno, r.descripcion, r.tipo, r.desarrollo, r.idimagen, r.cssclass, r.columna, " &
            "r.modopresentacionhijos, r.formulario, r.boton, r.idregistro, COALESCE(a.visible, r.visible) AS visible, COALESCE(a.prohibido, r.prohibido) AS prohibido " &
            "FROM repositorios r LEFT JOIN repositorios_acceso a ON a.repositorio = r.id AND a.dni = @dni"

        Public ReadOnly Property Id As String
        Public ReadOnly Property Padre As String
        Public ReadOnly Property Nombre As String
        Public ReadOnly Property NombreInterno As String
        Public ReadOnly Property Descripcion As String
        Public ReadOnly Property Tipo As eTipo
        Public ReadOnly Property Desarrollo As Boolean
        Public ReadOnly Property IdImagen As String
        Public ReadOnly Property cssClass As String
        Public ReadOnly Property Columna As Integer
        Public ReadOnly Property ModoPresentacionHijos As String
        Public ReadOnly Property InfoAcceso As cRepositorioInfoAcceso
        ''' <summary>
        ''' Only CargarArbol fills this, keyed by the child's Id.
        ''' </summary>
        Public ReadOnly Property RepositoriosHijos As New Collection
        Private pFormulario As String
        Private pBoton As String
        Private pIdRegistro As String
        Private pProhibido As Boolean

        ''' <summary>
        ''' Builds the node from one row of SqlRepositorios. Only padre may be NULL, and it becomes
        ''' empty; the other columns are converted directly, so a NULL in any of them ends in a cast
        ''' error.
        ''' </summary>
        Friend Sub New(ByVal Com As cComunArea, ByVal Fila As DataRow)
            MiCom = Com
            _Id = CStr(Fila("id"))
            _Padre = If(IsDBNull(Fila("padre")), String.Empty, CStr(Fila("padre")))
            _Nombre = CStr(Fila("nombre"))
            _NombreInterno = CStr(Fila("nombreinterno"))
            _Descripcion = CStr(Fila("descripcion"))
            ' An unknown tipo text makes Enum.Parse throw, which also stops CargarArbol, since
            ' nothing there catches it.
            _Tipo = CType([Enum].Parse(GetType(eTipo), CStr(Fila("tipo")), True), eTipo)
            _Desarrollo = CBool(Fila("desarrollo"))
            _IdImagen = CStr(Fila("idimagen"))
            _cssClass = CStr(Fila("cssclass"))
            _Columna = CInt(Fila("columna"))
            _ModoPresentacionHijos = CStr(Fila("modopresentacionhijos"))
            pFormulario = CStr(Fila("formulario"))
            pBoton = CStr(Fila("boton"))
            pIdRegistro = CStr(Fila("idregistro"))
            ' Visibility is public through InfoAcceso, while prohibido stays private and is handed
            ' out only by Get_InfoEdicion.
            _InfoAcceso = New cRepositorioInfoAcceso(CBool(Fila("visible")))
            pProhibido = CBool(Fila("prohibido"))
        End Sub

        ''' <summary>Los repositorios de primer nivel (Desarrollo dado) con sus hijos, en su orden.</summary>
        Friend Shared Function CargarArbol(ByVal Com As cComunArea, ByVal Desarrollo As Boolean) As Collection
            ' Binds the current user's DNI for the access join and keeps only repositories of the
            ' requested Desarrollo, ordered by orden and then id.
            Dim S As New cSelect_(Com.BaseDatos, SqlRepositorios & " WHERE r.desarrollo = @desarrollo ORDER BY r.orden, r.id", "@dni", Com.MiDNI, "@desarrollo", Desarrollo)
            ' Every node is indexed before any linking, so a child finds its parent whatever their
            ' row order. A repeated id makes Add throw.
            Dim Todos As New Dictionary(Of String, cRepositorio)
            For Each Fila As DataRow In S.Tabla.Rows
                Dim R As New cRepositorio(Com, Fila)
                Todos.Add(R.Id, R)
            Next
            Dim Raiz As New Collection
            For Each R In Todos.Values
                ' A node whose padre is empty or not among the loaded ids becomes a root. For
                ' example, A (padre empty), B (padre A) and C (padre Z, not loaded) give roots A
                ' and C, with B in A's RepositoriosHijos.
                If Todos.ContainsKey(R.Padre) Then
                    Todos(R.Padre).RepositoriosHijos.Add(R, R.Id)
                Else
                    Raiz.Add(R, R.Id)
                End If
            Next
            Return Raiz
        End Function

        Public ReadOnly Property Get_Tooltip As String
            Get
                ' Uses Descripcion when it has text and Nombre otherwise, and passes the result
                ' through MiCom.GetWord.
                Return MiCom.GetWord(If(cUtilCadena.IsNull(Descripcion), Nombre, Descripcion), Nothing)
            End Get
        End Property

        ''' <summary>
        ''' Returns a new object on every call, carrying the prohibido value loaded with the row.
        ''' </summary>
        Public Function Get_InfoEdicion() As cRepositorioInfoEdicion
            Return New cRepositorioInfoEdicion(pProhibido)
        End Function

        ''' <summary>Registro con el que se abre el formulario de un repositorio de acción.</summary>
        Public ReadOnly Property Get_IdFormulario As String
            Get
                Return pIdRegistro
            End Get
        End Property

        ''' <summary>Formulario de un repositorio de acción y el botón de ese formulario que ejecuta.</summary>
        Public Sub Get_NBFormulario_And_ButtonId(ByRef NombreFormulario As String, ByRef IdBoton As String)
            NombreFormulario = pFormulario
            IdBoton = pBoton
        End Sub
    End Class

    ''' <summary>Lo que el usuario ve de un repositorio.</summary>
    <Serializable>
    Public Class cRepositorioInfoAcceso
        Public ReadOnly Property Visible As Boolean

        Public Sub New(ByVal Visible As Boolean)
            _Visible = Visible
        End Sub
    End Class

    ''' <summary>Lo que el usuario puede hacer en un repositorio.</summary>
    <Serializable>
    Public Class cRepositorioInfoEdicion
        Public ReadOnly Property Prohibido As Boolean

        Public Sub New(ByVal Prohibido As Boolean)
            _Prohibido = Prohibido
        End Sub
    End Class

End Namespace
