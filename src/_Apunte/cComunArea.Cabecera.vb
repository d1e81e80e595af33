Imports System.IO

Namespace _Apunte

    Partial Public Class cComunArea
        Private pMenuFacil As MenuFacil

        ''' <summary>Resalta en las páginas los bloques del esquema V3 (herramientas de la cabecera).</summary>
        Public Property ResaltarBloques As Boolean

        Public ReadOnly Property ConUsuario As Boolean
            Get
                Return pDNI <> 0
            End Get
        End Property

        Public ReadOnly Property DesarrolloVisible As Boolean
            Get
                Return MiDesarrollador IsNot Nothing AndAlso MiDesarrollador.HerramientasDeDesarrolloVisibles
            End Get
        End Property

        ''' <summary>Los repositorios de desarrollo, solo en modo de desarrollo.</summary>
        Public ReadOnly Property RepositoriosDeDesarrollo As Collection
            Get
                If Not DesarrolloActivo Then Return New Collection
                Return cRepositorio.CargarArbol(Me, True)
            End Get
        End Property

        Public ReadOnly Property RepositoriosDelProyecto As Collection
            Get
                Return cRepositorio.CargarArbol(Me, False)
            End Get
        End Property

        ''' <summary>El repositorio que el usuario puede ver; Nothing si no existe o no es visible.</summary>
        Public Function RepositorioXId(ByVal Id As String, ByVal p2 As Object) As cRepositorio
            Dim S As New _Comunes.cSelect_(BaseDatos, cRepositorio.SqlRepositorios & " WHERE r.id = @id", "@dni", pDNI, "@id", If(Id, ""))
            If S.EOF Then Return Nothing
            Dim R As New cRepositorio(Me, S.Tabla.Rows(0))
            If Not R.InfoAcceso.Visible Then Return Nothing
            Return R
        End Function

        Public ReadOnly Property MiMenuFacil As MenuFacil
            Get
                If pMenuFacil Is Nothing Then pMenuFacil = New MenuFacil(Me)
                Return pMenuFacil
            End Get
        End Property

        ''' <summary>El esquema XML del repositorio de desarrollo (carpeta EsquemaXMLDev).</summary>
        Public ReadOnly Property MiEsquemaXMLDev As cSys_EsquemaXMLBase
            Get
                If MiEsquemaXML Is Nothing Then Return Nothing
                Return New cSys_EsquemaXMLBase(MiEsquemaXML.Version, Path.Combine(SessionAppPath, "EsquemaXMLDev"))
            End Get
        End Property

        ''' <summary>Olvida lo que la sesión guarda de la aplicación (menú fácil) para leerlo de nuevo.</summary>
        Public Sub ResetearAplicacion()
            pMenuFacil = Nothing
        End Sub

        ''' <summary>Deja la sesión sin usuario, con la configuración común.</summary>
        Public Sub ResetearOpciones()
            pDNI = 0
            pNombre = String.Empty
            pSuperAdministrador = False
            pEmpleado = Nothing
            MiContratoId = 0
            MiDesarrollador = Nothing
            pConfiguracion = Nothing
            pVisibilidades = Nothing
            pOpciones = Nothing
            pIdioma = Nothing
            pMenuFacil = Nothing
        End Sub
    End Class

End Namespace
