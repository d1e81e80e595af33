Imports System.Xml
Imports _Comunes

Namespace _Apunte

    ''' <summary>
    ''' Solicitud de licencia (tabla sys_licrequest): el XML &lt;SolicitudLicencia&gt; que se envía al
    ''' fabricante y, cuando llega, la licencia por proyectos que la atiende.
    ''' </summary>
    Public Class cLicRequest
        ''' <summary>
        ''' Both start empty, so Solicitado and Licenciado are False until Cargar or
        ''' GenerarSolicitud fills them.
        ''' </summary>
        Private pSolicitud As String = String.Empty
        Private pLicencia As String = String.Empty

        Public ReadOnly Property Id As String
        Public ReadOnly Property FechaSolicitud As cCIBFecha = New cCIBFecha("", "", Nothing)
        Public ReadOnly Property FechaCarga As cCIBFecha = New cCIBFecha("", "", Nothing)
        Public ReadOnly Property Err As String = String.Empty

        Public ReadOnly Property Solicitado As Boolean
            Get
                Return Not cUtilCadena.IsNull(pSolicitud)
            End Get
        End Property

        Public ReadOnly Property Licenciado As Boolean
            Get
                Return Not cUtilCadena.IsNull(pLicencia)
            End Get
        End Property

        ''' <summary>
        ''' Err comes from the err column, which CargarFicheroDeLicencia fills on failure and clears
        ''' on success.
        ''' </summary>
        Public ReadOnly Property ConError As Boolean
            Get
                Return Not cUtilCadena.IsNull(Err)
            End Get
        End Property

        Public ReadOnly Property GetReqName As String
            Get
                Return "SolicitudLicencia_" & Id & ".xml"
            End Get
        End Property

        ''' <summary>
        ''' Column list shared by GetRequestList and LoadXId, so Cargar can read the same fields by
        ''' name.
        ''' </summary>
        Private Const Campos As String = "SELECT id, fechasolicitud, solicitud, licencia, fechacarga, err FROM sys_licrequest"

        ''' <summary>
        ''' Reads the current row. The dates are replaced only when their columns are not DBNull;
        ''' otherwise they keep their empty defaults.
        ''' </summary>
        Private Sub Cargar(ByVal S As cSelect_)
            _Id = CStr(S.Campo("id"))
            If Not IsDBNull(S.Campo("fechasolicitud")) Then _FechaSolicitud = New cCIBFecha(CDate(S.Campo("fechasolicitud")))
            If Not IsDBNull(S.Campo("fechacarga")) Then _FechaCarga = New cCIBFecha(CDate(S.Campo("fechacarga")))
            pSolicitud = CStr(S.Campo("solicitud"))
            pLicencia = CStr(S.Campo("licencia"))
            _Err = CStr(S.Campo("err"))
        End Sub

        ''' <summary>Las solicitudes por orden de creación; Nothing y el motivo en Mensaje si no se pueden leer.</summary>
        Public Shared Function GetRequestList(ByVal Com As cComunArea, ByRef Mensaje As String) As Collection
            Try
                Dim Lista As New Collection
                Dim S As New cSelect_(Com.BaseDatos, Campos & " ORDER BY creada")
                ' An exception on any row discards the rows already read, and the method returns
                ' Nothing.
                Do Until S.EOF
                    Dim R As New cLicRequest
                    R.Cargar(S)
                    Lista.Add(R)
                    S.Siguiente()
                Loop
                Return Lista
            Catch ex As Exception
                Mensaje = ex.Message
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' When no row matches, it returns False and leaves the fields untouched.
        ''' </summary>
        Public Function LoadXId(ByVal Com As cComunArea, ByVal Id As String) As Boolean
            Dim S As New cSelect_(Com.BaseDatos, Campos & " WHERE id = @id", "@id", Id)
            If S.EOF Then Return False
            Cargar(S)
            Return True
        End Function

        ''' <summary>
        ''' Deletes the whole row, including any project license stored in it, which then no longer
        ''' reaches cLicInfo.LicenciaEnVigor.
        ''' </summary>
        Public Shared Sub BorrarSolicitud(ByVal Com As cComunArea, ByVal Id As String)
            Com.BaseDatos.Ejecutar("DELETE FROM sys_licrequest WHERE id = @id", "@id", Id)
        End Sub

        ''' <summary>Datos de la instalación que el fabricante necesita para expedir la licencia.</summary>
        Private Function GenerarSolicitud(ByVal Com As cComunArea, ByVal InfoSesion As String, ByVal Usuario As String) As String
            ' Each call gets a new Id and date, so generating twice yields two different requests.
            _Id = Guid.NewGuid.ToString("N")
            _FechaSolicitud = New cCIBFecha(Now)
            Dim Doc As New XmlDocument
            Dim Raiz = Doc.AppendChild(Doc.CreateElement("SolicitudLicencia"))
            ' A Usuario that cUtilCadena.IsNull rejects falls back to Com.MiNombre. The date is
            ' written as yyyy-MM-ddTHH:mm:ss.
            Dim Datos As New Dictionary(Of String, String) From {{"Id", Id}, {"Fecha", FechaSolicitud.ToString("yyyy-MM-ddTHH:mm:ss")}, {"Aplicacion", Com.AppKey},
                {"BaseDatos", Com.BaseDatos.DataBaseName}, {"Usuario", If(cUtilCadena.IsNull(Usuario), Com.MiNombre, Usuario)}, {"Sesion", InfoSesion}}
            For Each D In Datos
                ' Null values become empty elements, and InnerText escapes markup characters in
                ' the values.
                Raiz.AppendChild(Doc.CreateElement(D.Key)).InnerText = If(D.Value, String.Empty)
            Next
            pSolicitud = Doc.OuterXml
            Return pSolicitud
        End Function

        ''' <summary>Genera la solicitud en un fichero de la carpeta temporal y devuelve su ruta.</summary>
        Public Function GenerarSolicitudYGuardarEnArchivo(ByVal Com As cComunArea, ByVal InfoSesion As String, ByVal Usuario As String, ByVal PhysicalTmpPath As String, ByRef Mensaje As String) As String
            ' Nothing is written to sys_licrequest here, so there is no request row for this Id
            ' into which a license could later be loaded.
            GenerarSolicitud(Com, InfoSesion, Usuario)
            Return GetRequest(Com, PhysicalTmpPath)
        End Function

        ''' <summary>Genera la solicitud, la guarda en la base de datos y devuelve la ruta de su fichero; vacío si falla.</summary>
        Public Function GenerarSolicitudYGuardarEnBaseDeDatos(ByVal Com As cComunArea, ByVal InfoSesion As String, ByVal Usuario As String, ByVal PhysicalTmpPath As String, ByRef Mensaje As String) As String
            Try
                GenerarSolicitud(Com, InfoSesion, Usuario)
                ' The usuario column stores Usuario itself (empty when null), while the XML falls
                ' back to Com.MiNombre, so the two can differ.
                Com.BaseDatos.Ejecutar("INSERT INTO sys_licrequest (id, fechasolicitud, solicitud, usuario) VALUES (@id, @fecha, @solicitud, @usuario)",
                                       "@id", Id, "@fecha", FechaSolicitud.Fecha, "@solicitud", pSolicitud, "@usuario", If(Usuario, String.Empty))
                ' If the INSERT throws, Id has already been regenerated and no file is written.
                Return GetRequest(Com, PhysicalTmpPath)
            Catch ex As Exception
                Mensaje = ex.Message
                Return String.Empty
            End Try
        End Function

        ''' <summary>Escribe la solicitud en la carpeta temporal y devuelve la ruta del fichero.</summary>
        Public Function GetRequest(ByVal Com As cComunArea, ByVal PhysicalTmpPath As String) As String
            Dim Ruta = IO.Path.Combine(PhysicalTmpPath, GetReqName)
            ' Replaces any file with the same name in PhysicalTmpPath.
            IO.File.WriteAllText(Ruta, pSolicitud)
            Return Ruta
        End Function

        ''' <summary>Guarda en esta solicitud la licencia por proyectos que la atiende.</summary>
        Public Function CargarFicheroDeLicencia(ByVal Com As cComunArea, ByVal RutaFichero As String, ByRef Mensaje As String) As Boolean
            Try
                ' The file is stored as read; neither its format nor its signature is checked
                ' here.
                pLicencia = IO.File.ReadAllText(RutaFichero)
                Com.BaseDatos.Ejecutar("UPDATE sys_licrequest SET licencia = @licencia, fechacarga = @fecha, err = '' WHERE id = @id", "@licencia", pLicencia, "@fecha", Now, "@id", Id)
                Return True
            Catch ex As Exception
                Mensaje = ex.Message
                ' The failure message is stored in the request's err column, so ConError reports
                ' it when the request is loaded again.
                Com.BaseDatos.Ejecutar("UPDATE sys_licrequest SET err = @err WHERE id = @id", "@err", Mensaje, "@id", Id)
                Return False
            End Try
        End Function
    End Class

End Namespace
