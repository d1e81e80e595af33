Imports System.Security.Cryptography
Imports System.Xml
Imports _Comunes

Namespace _Apunte

    ''' <summary>
    ''' Licencia de la aplicación. El fichero de licencia es un XML &lt;Licencia&gt; con los datos
    ''' (&lt;Datos&gt;, el XML &lt;Detalle&gt; en base64) y su firma RSA SHA-256 (&lt;Firma&gt;, base64)
    ''' hecha por el fabricante; solo vale si la firma se comprueba con su clave pública.
    ''' Las licencias por proyectos se guardan en su solicitud (sys_licrequest); las de instalación
    ''' en sys_licencia.
    ''' </summary>
    <Serializable>
    Public Class cLicInfo
        Public Enum eTipoDeLicenciamiento
            XInstalacion
            XProyectos
        End Enum

        ''' <summary>Clave pública del fabricante (RSA, XML) con la que se comprueban las licencias; esta instalación no la tiene.</summary>
        Private Const ClavePublicaDelFabricante As String = ""

        ''' <summary>
        ''' Raw license file text: Licenciado tests it, ValidarLicencia parses and verifies it again
        ''' on each check, and GetResponse writes it out. LDetail is only a parsed copy of it.
        ''' </summary>
        Private pLicStr As String
        ''' <summary>
        ''' Cached usage counts. The field is NonSerialized, so after the object is deserialized it
        ''' is Nothing and ComprobadorLimites builds it again on next use.
        ''' </summary>
        <NonSerialized> Private pComprobador As cLicComprobadorLimites

        Public ReadOnly Property Id As String
        Public ReadOnly Property TipoLicenciamiento As eTipoDeLicenciamiento
        Public ReadOnly Property LDetail As cLicDetail
        Public ReadOnly Property Err As String = String.Empty
        ''' <summary>
        ''' Starts as an empty date. Only Cargar replaces it, from the fechacarga column, when that
        ''' column is not DBNull.
        ''' </summary>
        Public ReadOnly Property FechaCarga As cCIBFecha = New cCIBFecha("", "", Nothing)
        ''' <summary>
        ''' Set by ComprobarValidezDeLicencia. It also stays False after a failed format, signature
        ''' or expiry check, because that path returns before any usage is counted.
        ''' </summary>
        Public ReadOnly Property LimitesDeLicenciaSobrepasados As Boolean

        Public ReadOnly Property Licenciado As Boolean
            Get
                Return Not cUtilCadena.IsNull(pLicStr)
            End Get
        End Property

        ''' <summary>
        ''' The name is built from Id, so two licenses with the same Id are written to the same file
        ''' by GetResponse.
        ''' </summary>
        Public ReadOnly Property GetLicName As String
            Get
                Return "Licencia_" & Id & ".lic"
            End Get
        End Property

        ''' <summary>Lee el fichero de licencia sin comprobarlo; Nothing y el motivo en Mensaje si no tiene el formato.</summary>
        Public Shared Function Crear_LicInfoObject(ByVal LicStr As String, ByRef Mensaje As String) As cLicInfo
            Dim Detalle As XmlElement = Nothing
            ' Only the format is checked here, not the signature, so a tampered file still
            ' produces an object. ComprobarValidezDeLicencia must run before its data decide
            ' anything.
            If Not LeerLicencia(LicStr, Detalle, Nothing, Nothing) Then
                Mensaje = "¬El fichero de licencia no tiene un formato válido"
                Return Nothing
            End If
            Dim L As cLicInfo
            Dim Tipo As eTipoDeLicenciamiento = eTipoDeLicenciamiento.XProyectos
            ' Any TipoLicenciamiento text other than XInstalacion's name gives XProyectos and a
            ' plain cLicInfo. A missing element also counts as other text, since LeerTexto returns
            ' empty for it.
            If LeerTexto(Detalle, "TipoLicenciamiento") = eTipoDeLicenciamiento.XInstalacion.ToString Then
                L = New cLicInfoXInstalacion
                Tipo = eTipoDeLicenciamiento.XInstalacion
            Else
                L = New cLicInfo
            End If
            L._TipoLicenciamiento = Tipo
            L._LDetail = New cLicDetail(Detalle)
            L.pLicStr = LicStr
            Return L
        End Function

        ''' <summary>
        ''' Every failure gives False instead of an exception: malformed XML, a missing Datos or
        ''' Firma node (InnerText on Nothing), bad base64, or decoded bytes that do not form XML.
        ''' </summary>
        Private Shared Function LeerLicencia(ByVal LicStr As String, ByRef Detalle As XmlElement, ByRef Datos As Byte(), ByRef Firma As Byte()) As Boolean
            Try
                Dim Doc As New XmlDocument
                Doc.LoadXml(LicStr)
                ' Datos keeps the exact decoded bytes. The signature is checked over these bytes,
                ' not over XML re-serialized from Detalle, so every byte of the payload is
                ' covered.
                Datos = Convert.FromBase64String(Doc.SelectSingleNode("/Licencia/Datos").InnerText)
                Firma = Convert.FromBase64String(Doc.SelectSingleNode("/Licencia/Firma").InnerText)
                Dim DocDetalle As New XmlDocument
                DocDetalle.LoadXml(Text.Encoding.UTF8.GetString(Datos))
                Detalle = DocDetalle.DocumentElement
                ' A well-formed payload whose root element is not Detalle still counts as an
                ' invalid format.
                Return Detalle.Name = "Detalle"
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Also used by cLicDetail. A missing child element gives an empty string, and the text is
        ''' trimmed, so " 10 " later parses as 10.
        ''' </summary>
        Friend Shared Function LeerTexto(ByVal Nodo As XmlElement, ByVal Nombre As String) As String
            Dim N = Nodo.SelectSingleNode(Nombre)
            Return If(N Is Nothing, String.Empty, N.InnerText.Trim)
        End Function

        ''' <summary>Comprueba la firma del fabricante y la caducidad de la licencia.</summary>
        Public Function ValidarLicencia(ByVal Com As cComunArea, ByVal LicStr As String, ByRef Mensaje As String) As Boolean
            Dim Detalle As XmlElement = Nothing, Datos As Byte() = Nothing, Firma As Byte() = Nothing
            If Not LeerLicencia(LicStr, Detalle, Datos, Firma) Then
                Mensaje = "¬El fichero de licencia no tiene un formato válido"
                Return False
            End If
            ' The format is checked first, so a malformed file gets the format message rather than
            ' the signature one.
            If Not FirmaDelFabricante(Datos, Firma) Then
                Mensaje = "¬La licencia no ha podido validarse: la firma no es del fabricante"
                Return False
            End If
            ' The detail is rebuilt from the payload whose signature was just verified, not taken
            ' from LDetail. The expiry date used is therefore the signed one.
            Dim Limite = New cLicDetail(Detalle).FechaLimite
            ' For a date-only FechaLimite, a license that ends today still passes and fails from
            ' the next day. When the date reports IsNothing, no expiry applies.
            If Not Limite.IsNothing AndAlso Limite.Fecha < Date.Today Then
                Mensaje = "¬La licencia ha caducado"
                Return False
            End If
            Return True
        End Function

        ''' <summary>
        ''' Verifies the RSA SHA-256 signature over Datos, using the public key in XML form. A key
        ''' that cUtilCadena.IsNull rejects counts as a failed check, and no RSA object is created.
        ''' </summary>
        Private Shared Function FirmaDelFabricante(ByVal Datos As Byte(), ByVal Firma As Byte()) As Boolean
            If cUtilCadena.IsNull(ClavePublicaDelFabricante) Then Return False
            Try
                Using Rsa As New RSACryptoServiceProvider
                    Rsa.FromXmlString(ClavePublicaDelFabricante)
                    Return Rsa.VerifyData(Datos, "SHA256", Firma)
                End Using
            Catch ex As CryptographicException
                Return False
            End Try
        End Function

        ''' <summary>La licencia vale: firma, caducidad y límites de uso. Si no, el motivo en Err.</summary>
        Public Overridable Function ComprobarValidezDeLicencia(ByVal Com As cComunArea, ByVal PhysicalTmpPath As String) As Boolean
            ' State is reset first, so Err, the limits flag and cached counts from an earlier call
            ' never leak into this result. Clearing pComprobador forces fresh counts.
            _Err = String.Empty
            _LimitesDeLicenciaSobrepasados = False
            pComprobador = Nothing
            ' Err is passed ByRef, so the failure message from ValidarLicencia lands in Err
            ' directly.
            If Not ValidarLicencia(Com, pLicStr, _Err) Then Return False
            Dim C = ComprobadorLimites(Com)
            ' OrElse stops at the first exceeded limit. The pairs compared are processes this year
            ' against ProcesosAnio, users against Usuarios, and phases against Fases.
            _LimitesDeLicenciaSobrepasados = Sobrepasa(C.ProcesosPorAnio, LDetail.ProcesosAnio) OrElse Sobrepasa(C.UsuariosActivos, LDetail.Usuarios) OrElse Sobrepasa(C.FasesDeProcesos, LDetail.Fases)
            If LimitesDeLicenciaSobrepasados Then _Err = "¬Se han sobrepasado los límites de la licencia"
            Return Not LimitesDeLicenciaSobrepasados
        End Function

        ''' <summary>Un límite negativo es sin límite.</summary>
        Private Shared Function Sobrepasa(ByVal Uso As Integer, ByVal Limite As Integer) As Boolean
            ' Example: Limite 10 with Uso 10 is within the limit and Uso 11 exceeds it. Limite -1
            ' never exceeds. Limite 0, which cLicDetail also gives for a missing or non-numeric
            ' value, exceeds as soon as Uso is 1.
            Return Limite >= 0 AndAlso Uso > Limite
        End Function

        Public Function ComprobadorLimites(ByVal Com As cComunArea) As cLicComprobadorLimites
            ' Built on first use and kept. Later calls reuse it and ignore the Com they pass,
            ' until ComprobarValidezDeLicencia clears it.
            If pComprobador Is Nothing Then pComprobador = New cLicComprobadorLimites(Com)
            Return pComprobador
        End Function

        ''' <summary>La licencia en vigor: la de instalación o, si no hay, la última cargada en una solicitud.</summary>
        Friend Shared Function LicenciaEnVigor(ByVal Com As cComunArea) As cLicInfo
            ' There is no ORDER BY, so if sys_licencia held several rows, whichever comes first
            ' wins. CargarFicheroDeLicencia deletes all rows before inserting, to keep only one.
            Dim S As New cSelect_(Com.BaseDatos, "SELECT id, licencia, fechacarga FROM sys_licencia")
            ' Used only when there is no installation license: among requests that hold license
            ' text, the one with the latest fechacarga is taken.
            If S.EOF Then S = New cSelect_(Com.BaseDatos, "SELECT TOP 1 id, licencia, fechacarga FROM sys_licrequest WHERE licencia <> '' ORDER BY fechacarga DESC")
            If S.EOF Then Return Nothing
            ' Cargar can still return Nothing when the stored text does not parse. No signature or
            ' expiry check is done here.
            Return Cargar(S)
        End Function

        Private Shared Function Cargar(ByVal S As cSelect_) As cLicInfo
            ' Reads the current row. The Mensaje argument is discarded, so a format failure shows
            ' only as a Nothing result.
            Dim L = Crear_LicInfoObject(CStr(S.Campo("licencia")), Nothing)
            If L Is Nothing Then Return Nothing
            L._Id = CStr(S.Campo("id"))
            If Not IsDBNull(S.Campo("fechacarga")) Then L._FechaCarga = New cCIBFecha(CDate(S.Campo("fechacarga")))
            Return L
        End Function

        ''' <summary>Carga la licencia guardada en la solicitud Id.</summary>
        Public Function LoadXId(ByVal Com As cComunArea, ByVal Id As String) As Boolean
            ' Requests with an empty licencia are skipped, so an Id with no license loaded yet
            ' gives False.
            Dim S As New cSelect_(Com.BaseDatos, "SELECT id, licencia, fechacarga FROM sys_licrequest WHERE id = @id AND licencia <> ''", "@id", Id)
            If S.EOF Then Return False
            ' Cargar builds a separate object, which may be a cLicInfoXInstalacion, and its values
            ' are copied into Me. Me keeps its own class, so ComprobarValidezDeLicencia runs the
            ' base version even for an installation license.
            Dim L = Cargar(S)
            If L Is Nothing Then Return False
            _Id = L.Id
            _TipoLicenciamiento = L.TipoLicenciamiento
            _LDetail = L.LDetail
            _FechaCarga = L.FechaCarga
            pLicStr = L.pLicStr
            Return True
        End Function

        ''' <summary>Escribe el fichero de licencia en la carpeta temporal y devuelve su ruta.</summary>
        Public Function GetResponse(ByVal Com As cComunArea, ByVal PhysicalTmpPath As String) As String
            ' The raw text is written as is, replacing any existing file with that name.
            Dim Ruta = IO.Path.Combine(PhysicalTmpPath, GetLicName)
            IO.File.WriteAllText(Ruta, pLicStr)
            Return Ruta
        End Function

        ''' <summary>Crea una solicitud sin contenido donde cargar una licencia por proyectos que no se pidió desde aquí.</summary>
        Public Function GenerarSolicitudVacia(ByVal Com As cComunArea, ByRef Mensaje As String) As Boolean
            Try
                ' Id is assigned before the INSERT, so it keeps the new value even if the INSERT
                ' throws.
                _Id = Guid.NewGuid.ToString("N")
                ' Only id and usuario are written. CargarFicheroDeLicencia later fills the license
                ' into this row, matching it by Id.
                Com.BaseDatos.Ejecutar("INSERT INTO sys_licrequest (id, usuario) VALUES (@id, @usuario)", "@id", Id, "@usuario", Com.MiNombre)
                Return True
            Catch ex As Exception
                Mensaje = ex.Message
                Return False
            End Try
        End Function

        ''' <summary>Guarda la licencia: la de instalación sustituye a la anterior; la de proyectos va a su solicitud.</summary>
        Public Function CargarFicheroDeLicencia(ByVal Com As cComunArea, ByVal RutaFichero As String, ByRef Mensaje As String) As Boolean
            Try
                ' The file is stored as read, with no format or signature check; those happen
                ' later in ComprobarValidezDeLicencia.
                Dim LicStr = IO.File.ReadAllText(RutaFichero)
                ' The destination follows this object's TipoLicenciamiento, not the file just
                ' read. The object must therefore already come from Crear_LicInfoObject or LoadXId
                ' with the right type.
                If TipoLicenciamiento = eTipoDeLicenciamiento.XInstalacion Then
                    If cUtilCadena.IsNull(Id) Then _Id = Guid.NewGuid.ToString("N")
                    ' Every installation license is deleted before the insert, so sys_licencia
                    ' keeps at most one row, which LicenciaEnVigor relies on.
                    Com.BaseDatos.Ejecutar("DELETE FROM sys_licencia")
                    Com.BaseDatos.Ejecutar("INSERT INTO sys_licencia (id, licencia, fechacarga) VALUES (@id, @licencia, @fecha)", "@id", Id, "@licencia", LicStr, "@fecha", Now)
                Else
                    ' The request row must already exist, created by GenerarSolicitudVacia or a
                    ' stored request. Clearing err marks it as no longer failed.
                    Com.BaseDatos.Ejecutar("UPDATE sys_licrequest SET licencia = @licencia, fechacarga = @fecha, err = '' WHERE id = @id", "@licencia", LicStr, "@fecha", Now, "@id", Id)
                End If
                ' Set only after the database writes succeed, so an exception leaves the previous
                ' text in memory.
                pLicStr = LicStr
                Return True
            Catch ex As Exception
                Mensaje = ex.Message
                Return False
            End Try
        End Function

        Public Function Delete(ByVal Com As cComunArea) As Boolean
            If TipoLicenciamiento = eTipoDeLicenciamiento.XInstalacion Then
                ' Returns True only when Ejecutar reports at least one affected row.
                Return Com.BaseDatos.Ejecutar("DELETE FROM sys_licencia WHERE id = @id", "@id", Id) > 0
            End If
            ' The request row is kept with its license cleared. It then drops out of
            ' LicenciaEnVigor and LoadXId, which both require licencia <> ''.
            Return Com.BaseDatos.Ejecutar("UPDATE sys_licrequest SET licencia = '', fechacarga = NULL WHERE id = @id", "@id", Id) > 0
        End Function
    End Class

    ''' <summary>Licencia por instalación; al comprobarla se deja su fichero en la carpeta temporal para descargarlo.</summary>
    <Serializable>
    Public Class cLicInfoXInstalacion
        Inherits cLicInfo

        ''' <summary>
        ''' Path of the file written by the last check. It is set even when that check then fails.
        ''' </summary>
        Public ReadOnly Property RutaFicheroLicencia As String

        Public Overrides Function ComprobarValidezDeLicencia(ByVal Com As cComunArea, ByVal PhysicalTmpPath As String) As Boolean
            ' The file is written before validation, so it exists even for an invalid license or
            ' one over its limits.
            _RutaFicheroLicencia = GetResponse(Com, PhysicalTmpPath)
            Return MyBase.ComprobarValidezDeLicencia(Com, PhysicalTmpPath)
        End Function
    End Class

    ''' <summary>Datos de la licencia (el XML &lt;Detalle&gt;); un límite negativo es sin límite.</summary>
    <Serializable>
    Public Class cLicDetail
        Public ReadOnly Property Nombre As String
        Public ReadOnly Property Descripcion As String
        Public ReadOnly Property Licenciante As String
        Public ReadOnly Property MailLicenciante As String
        Public ReadOnly Property UsuarioFinal As String
        Public ReadOnly Property MailUsuarioFinal As String
        Public ReadOnly Property CondicionesDeUso As String
        Public ReadOnly Property Observaciones As String
        Public ReadOnly Property strTipoValidacion As String
        Public ReadOnly Property FechaLimite As cCIBFecha
        Public ReadOnly Property ProcesosAnio As Integer
        Public ReadOnly Property Usuarios As Integer
        Public ReadOnly Property Fases As Integer

        Friend Sub New(ByVal Detalle As XmlElement)
            _Nombre = cLicInfo.LeerTexto(Detalle, "Nombre")
            _Descripcion = cLicInfo.LeerTexto(Detalle, "Descripcion")
            _Licenciante = cLicInfo.LeerTexto(Detalle, "Licenciante")
            _MailLicenciante = cLicInfo.LeerTexto(Detalle, "MailLicenciante")
            _UsuarioFinal = cLicInfo.LeerTexto(Detalle, "UsuarioFinal")
            _MailUsuarioFinal = cLicInfo.LeerTexto(Detalle, "MailUsuarioFinal")
            _CondicionesDeUso = cLicInfo.LeerTexto(Detalle, "CondicionesDeUso")
            _Observaciones = cLicInfo.LeerTexto(Detalle, "Observaciones")
            _strTipoValidacion = cLicInfo.LeerTexto(Detalle, "TipoValidacion")
            ' The text is passed with the fixed format yyyy-MM-dd. A missing element arrives here
            ' as empty text.
            _FechaLimite = New cCIBFecha(cLicInfo.LeerTexto(Detalle, "FechaLimite"), "yyyy-MM-dd", Nothing)
            _ProcesosAnio = Limite(cLicInfo.LeerTexto(Detalle, "ProcesosAnio"))
            _Usuarios = Limite(cLicInfo.LeerTexto(Detalle, "Usuarios"))
            _Fases = Limite(cLicInfo.LeerTexto(Detalle, "Fases"))
        End Sub

        ''' <summary>
        ''' Only text that Integer.TryParse accepts keeps its value. Empty or non-numeric text gives
        ''' 0, which Sobrepasa reads as a limit of zero, so "no limit" has to be written as a
        ''' negative number such as -1.
        ''' </summary>
        Private Shared Function Limite(ByVal Texto As String) As Integer
            Dim V As Integer
            If Integer.TryParse(Texto, V) Then Return V
            Return 0
        End Function
    End Class

    ''' <summary>Uso actual frente a los límites de la licencia: procesos del año, usuarios activos y fases.</summary>
    Public Class cLicComprobadorLimites
        Public ReadOnly Property ProcesosPorAnio As Integer
        Public ReadOnly Property UsuariosActivos As Integer
        Public ReadOnly Property FasesDeProcesos As Integer

        Public Sub New(ByVal Com As cComunArea)
            ' Counts processes whose fechaalta is on or after 1 January of the current year, so
            ' the count restarts each year.
            _ProcesosPorAnio = Contar(Com, "SELECT COUNT(*) FROM procesos WHERE fechaalta >= @desde", "@desde", New Date(Date.Today.Year, 1, 1))
            ' Every row of usuarios is counted, with no filter on its state.
            _UsuariosActivos = Contar(Com, "SELECT COUNT(*) FROM usuarios")
            _FasesDeProcesos = Contar(Com, "SELECT COUNT(*) FROM procesos_fases")
        End Sub

        Private Shared Function Contar(ByVal Com As cComunArea, ByVal Sql As String, ByVal ParamArray Parametros() As Object) As Integer
            ' Takes the first column of the first result row and converts it with CInt.
            Return CInt(New cSelect_(Com.BaseDatos, Sql, Parametros).Campo(0))
        End Function
    End Class

End Namespace
