Imports System.IO
Imports System.Xml
Imports _Comunes

Namespace _Apunte

    ''' <summary>Esquema XML del modelo de datos de la aplicación: su versión y la carpeta donde está.</summary>
    <Serializable>
    Public Class cSys_EsquemaXMLBase
        ''' <summary>Las versiones se nombran V1/V3/V4 o Ver1/Ver3; se comparan por su número.</summary>
        Public Enum eVersionEsquemaXML
            V1 = 1
            V3 = 3
            V4 = 4
            Ver1 = V1
            Ver3 = V3
        End Enum

        Public ReadOnly Property Version As eVersionEsquemaXML
        Public ReadOnly Property Carpeta As String

        Public Sub New(ByVal Version As eVersionEsquemaXML, ByVal Carpeta As String)
            Me.Version = Version
            Me.Carpeta = Carpeta
        End Sub
    End Class

    ''' <summary>
    ''' Escribe el esquema XML de las tablas de la base de datos (INFORMATION_SCHEMA): un fichero
    ''' tabla.xml por tabla con sus campos.
    ''' </summary>
    Public Class cEsquemaXMLGenerador

        ''' <summary>Esquema completo en la versión del esquema de la aplicación; Formulario (un nombre de formulario) lo limita a sus tablas.</summary>
        Public Shared Sub GenerarEsquemaXML_Completo(ByVal Com As cComunArea, ByVal Carpeta As String, ByVal Formulario As Object)
            Dim Version = If(Com.MiEsquemaXML Is Nothing, cSys_EsquemaXMLBase.eVersionEsquemaXML.V1, Com.MiEsquemaXML.Version)
            GenerarEsquemaXML(Com, Carpeta, CStr(If(Formulario, String.Empty)), Version)
        End Sub

        Friend Shared Sub GenerarEsquemaXML(ByVal Com As cComunArea, ByVal Carpeta As String, ByVal Formulario As String, ByVal Version As cSys_EsquemaXMLBase.eVersionEsquemaXML)
            Directory.CreateDirectory(Carpeta)
            Dim S As New cSelect_(Com.BaseDatos, "SELECT CAST(TABLE_NAME AS varchar(128)), CAST(COLUMN_NAME AS varchar(128)), CAST(DATA_TYPE AS varchar(128)), CAST(IS_NULLABLE AS varchar(3)) FROM INFORMATION_SCHEMA.COLUMNS " &
                                  "WHERE TABLE_SCHEMA NOT IN ('information_schema', 'pg_catalog') AND (@formulario = '' OR TABLE_NAME IN " &
                                  "(SELECT c.tabla FROM sys_formularioscampos c JOIN sys_formularios f ON f.id = c.formulario WHERE f.nombre = @formulario)) ORDER BY 1, ORDINAL_POSITION", "@formulario", Formulario)
            Dim W As XmlWriter = Nothing
            Dim Actual As String = Nothing
            Do Until S.EOF
                If CStr(S.Campo(0)) <> Actual Then
                    If W IsNot Nothing Then W.Close()
                    Actual = CStr(S.Campo(0))
                    W = XmlWriter.Create(Path.Combine(Carpeta, Actual & ".xml"), New XmlWriterSettings With {.Indent = True})
                    W.WriteStartElement("tabla")
                    W.WriteAttributeString("nombre", Actual)
                    W.WriteAttributeString("version", CInt(Version).ToString)
                End If
                W.WriteStartElement("campo")
                W.WriteAttributeString("nombre", CStr(S.Campo(1)))
                W.WriteAttributeString("tipo", CStr(S.Campo(2)))
                W.WriteAttributeString("nulo", CStr(S.Campo(3)))
                W.WriteEndElement()
                S.Siguiente()
            Loop
            If W IsNot Nothing Then W.Close()
        End Sub

        ''' <summary>El modelo admite formularios responsive cuando sus tablas tienen la columna responsive.</summary>
        Public Shared Function ComprobarSiElModeloDeDatosEsResponsive(ByVal Com As cComunArea) As Boolean
            Return Not New cSelect_(Com.BaseDatos, "SELECT COLUMN_NAME FROM INFORMATION_SCHEMA.COLUMNS WHERE LOWER(COLUMN_NAME) = 'responsive'").EOF
        End Function

    End Class

End Namespace
