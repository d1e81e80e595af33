Imports System.IO

Namespace _Apunte

    Partial Public Class cComunArea

        ''' <summary>Modo de desarrollo puesto por un desarrollador identificado, con CONFIG_DESARROLLO.</summary>
        Public ReadOnly Property DesarrolloActivo As Boolean
            Get
                Return MiDesarrollador IsNot Nothing AndAlso ModoTrabajo = eModoTrabajoUsuario.Desarrollo AndAlso Habilitado("CONFIG_DESARROLLO")
            End Get
        End Property

        ''' <summary>Esquema XML de la aplicación, en la versión de CONFIG_ESQUEMAXML_VERSION; Nothing sin esa clave.</summary>
        Public ReadOnly Property MiEsquemaXML As cSys_EsquemaXMLBase
            Get
                Dim V = Get_ConfigValue2LongValue("CONFIG_ESQUEMAXML_VERSION", 0)
                If V <= 0 Then Return Nothing
                Return New cSys_EsquemaXMLBase(CType(V, cSys_EsquemaXMLBase.eVersionEsquemaXML), CarpetaEsquemaXML)
            End Get
        End Property

        Private ReadOnly Property CarpetaEsquemaXML As String
            Get
                Return Path.Combine(SessionAppPath, "EsquemaXML")
            End Get
        End Property

        ''' <summary>Rehace en su carpeta el esquema XML V1 (de las tablas del formulario NombreFormulario, o entero).</summary>
        Public Sub GenerarEsquemaXMLV1(Optional ByVal NombreFormulario As String = Nothing)
            cEsquemaXMLGenerador.GenerarEsquemaXML(Me, CarpetaEsquemaXML, If(NombreFormulario, String.Empty), cSys_EsquemaXMLBase.eVersionEsquemaXML.V1)
        End Sub

        Public Sub GenerarEsquemaXMLV3(ByVal NombreFormulario As String)
            cEsquemaXMLGenerador.GenerarEsquemaXML(Me, CarpetaEsquemaXML, If(NombreFormulario, String.Empty), cSys_EsquemaXMLBase.eVersionEsquemaXML.V3)
        End Sub

        ''' <summary>Vuelve a leer los textos, la configuración, las visibilidades y las opciones.</summary>
        Public Sub ActualizarVariablesEstaticas()
            pIdioma = Nothing
            pOpciones = Nothing
            CargarConfiguracion(True)
            CargarVisibilidades(True)
        End Sub

    End Class

End Namespace
