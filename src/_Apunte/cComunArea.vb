Imports System.Web
Imports _Comunes

Namespace _Apunte

    ''' <summary>
    ''' Área común de la sesión (Session("VariablesGlobales")): base de datos de la aplicación,
    ''' configuración, visibilidades, opciones, idioma y datos del usuario identificado.
    ''' </summary>
    <Serializable>
    Partial Public Class cComunArea
        Public Enum eModoTrabajoUsuario
            Normal
            Desarrollo
        End Enum

        ''' <summary>
        ''' pDNI stays 0 until BuscarDatosGenerales_ConPersonalId_ loads a user, and OutFechaHora
        ''' treats 0 as "nobody identified".
        ''' </summary>
        Private pAppKey As String
        Private pBaseDatos As cbasedatos
        Private pConfiguracion As cSysConfiguracionWeb
        Private pVisibilidades As cSysVisibilidadesWeb
        Private pOpciones As cSysOpciones
        Private pIdioma As cSysIdioma
        ''' <summary>
        ''' Starts as the constructor's code. MiIdioma overwrites it with the employee's language
        ''' once an employee is loaded.
        ''' </summary>
        Private pCodigoIdioma As String
        Private pEmpleado As cEmpleado
        Private pOrganigrama As cOrganigramaAreas
        Private pDNI As Integer
        Private pNombre As String = String.Empty
        Private pSuperAdministrador As Boolean
        ''' <summary>
        ''' Kept free of duplicates by AniadirURLHabitualParaControlDeCredenciales.
        ''' </summary>
        Private pUrlsHabituales As New List(Of String)

        Public Property MiContratoId As Integer
        Public Property MiToken As String = String.Empty
        Public Property LugarAccesoVariable As Boolean
        Public Property SessionAppPath As String = String.Empty
        Public Property ModoTrabajo As eModoTrabajoUsuario = eModoTrabajoUsuario.Normal

        ''' <summary>
        ''' The constructor only stores these values. Configuration, visibilities, options and
        ''' language are built lazily on first access.
        ''' </summary>
        Public Sub New(ByVal AppKey As String, ByVal BaseDatos As cbasedatos, Optional ByVal CodigoIdioma As String = "es")
            pAppKey = AppKey
            pBaseDatos = BaseDatos
            pCodigoIdioma = CodigoIdioma
        End Sub

        Public ReadOnly Property AppKey As String
            Get
                Return pAppKey
            End Get
        End Property

        Public ReadOnly Property BaseDatos As cbasedatos
            Get
                Return pBaseDatos
            End Get
        End Property

        Public Sub Reabrir()
            pBaseDatos.ReAbrir()
        End Sub

#Region " Configuración, visibilidades y opciones "

        Public ReadOnly Property Configuracion(Optional ByVal Recargar As Boolean = False) As cSysConfiguracionWeb
            Get
                ' Loads for the current pDNI. Read before a user is identified, it loads for DNI
                ' "0". Passing Recargar as True rebuilds it on every read.
                If pConfiguracion Is Nothing OrElse Recargar Then CargarConfiguracion(True)
                Return pConfiguracion
            End Get
        End Property

        Public ReadOnly Property Visibilidades(Optional ByVal Recargar As Boolean = False) As cSysVisibilidadesWeb
            Get
                If pVisibilidades Is Nothing OrElse Recargar Then CargarVisibilidades(True)
                Return pVisibilidades
            End Get
        End Property

        Public ReadOnly Property MisOpciones As cSysOpciones
            Get
                If pOpciones Is Nothing Then pOpciones = New cSysOpciones(Me)
                Return pOpciones
            End Get
        End Property

        Public Sub CargarConfiguracion(ByVal Recargar As Boolean)
            If pConfiguracion IsNot Nothing AndAlso Not Recargar Then Exit Sub
            ' The new object is filled before it is assigned, so if LoadXDNI throws, the previous
            ' configuration stays in place.
            Dim C As New cSysConfiguracionWeb(Me)
            C.LoadXDNI(pDNI.ToString)
            pConfiguracion = C
        End Sub

        Public Sub CargarVisibilidades(ByVal Recargar As Boolean)
            If pVisibilidades IsNot Nothing AndAlso Not Recargar Then Exit Sub
            Dim V As New cSysVisibilidadesWeb(Me)
            V.LoadXDNI(pDNI.ToString)
            pVisibilidades = V
        End Sub

        Public Sub CargarConfiguracionYVisibilidades(ByVal AppSettings As System.Collections.Specialized.NameValueCollection, Optional ByVal SoloSiNoEstanCargadas As Boolean = True)
            ' With the default True, only what is still missing gets loaded; False forces both to
            ' reload.
            CargarConfiguracion(Not SoloSiNoEstanCargadas)
            CargarVisibilidades(Not SoloSiNoEstanCargadas)
            ' Options and language are always dropped so that MisOpciones and MiIdioma rebuild
            ' them on their next read.
            pOpciones = Nothing
            pIdioma = Nothing
        End Sub

        ''' <summary>
        ''' Returns Nothing for an unknown key; Habilitado and Get_ConfigValue2 both build on this.
        ''' </summary>
        Private Function ItemConfiguracion(ByVal Clave As String) As cItemConfWeb
            If Configuracion.Items.Contains(Clave) Then Return CType(Configuracion.Items(Clave), cItemConfWeb)
            Return Nothing
        End Function

        Public Function Habilitado(ByVal Clave As String) As Boolean
            Dim I = ItemConfiguracion(Clave)
            ' A key missing from the configuration counts as disabled.
            Return I IsNot Nothing AndAlso I.Value
        End Function

        ''' <summary>Valor de la clave de configuración; vacío si no está habilitada.</summary>
        Public Function Get_ConfigValue2(ByVal Clave As String) As String
            Dim I = ItemConfiguracion(Clave)
            ' Value2 is returned only when the key is enabled, so a disabled key with a Value2
            ' still yields an empty string.
            If I Is Nothing OrElse Not I.Value Then Return String.Empty
            Return I.Value2
        End Function

        Public Function Get_ConfigValue2String(ByVal Clave As String, ByVal ValorPorDefecto As String) As String
            Dim V = Get_ConfigValue2(Clave)
            ' An empty value falls back to the default as well. For example, a disabled key gives
            ' ValorPorDefecto.
            Return If(cUtilCadena.IsNull(V), ValorPorDefecto, V)
        End Function

        Public Function Get_ConfigValue2LongValue(ByVal Clave As String, ByVal ValorPorDefecto As Long) As Long
            Dim V As Long
            ' An empty or non-numeric value gives the default: "12" returns 12, while "12a"
            ' returns ValorPorDefecto.
            If Long.TryParse(Get_ConfigValue2(Clave), V) Then Return V
            Return ValorPorDefecto
        End Function

        Public Function Get_ConfigValue2BoolValue(ByVal Clave As String, ByVal ValorPorDefecto As Boolean) As Boolean
            ' The value is trimmed and lowercased first, so " Sí " matches "sí" and returns True.
            ' Anything unlisted, such as "yes", returns the default.
            Select Case Get_ConfigValue2(Clave).Trim.ToLower
                Case "1", "true", "s", "si", "sí" : Return True
                Case "0", "false", "n", "no" : Return False
            End Select
            Return ValorPorDefecto
        End Function

        ''' <summary>Una clave sin visibilidad definida es visible.</summary>
        Public Function EsVisible(ByVal Clave As String) As Boolean
            If Not Visibilidades.Visibilidades.Contains(Clave) Then Return True
            ' When the key is present, its Value decides.
            Return CType(Visibilidades.Visibilidades(Clave), cItemConfWeb).Value
        End Function

        Public Function GetOpcionValue(ByVal Clave As String) As String
            ' The search is a linear scan compared without case, and the first match wins. With no
            ' match the result is an empty string, the same as an empty value.
            For Each O As cSysOpcion In MisOpciones.GetTodasLasOpciones
                If String.Equals(O.Clave, Clave, StringComparison.OrdinalIgnoreCase) Then Return O.Valor
            Next
            Return String.Empty
        End Function

#End Region

#Region " Idioma "

        Public ReadOnly Property MiIdioma As cSysIdioma
            Get
                ' Built once and kept until CargarConfiguracionYVisibilidades or
                ' BuscarDatosGenerales_ConPersonalId_ clears pIdioma.
                If pIdioma Is Nothing Then
                    Dim Idioma As New cSysIdioma(pBaseDatos, False, 1)
                    If pEmpleado IsNot Nothing Then pCodigoIdioma = pEmpleado.Idioma
                    ' Builds the table name from the code, so "en" tries "textoen". If that table
                    ' fails to load, it falls back to the Spanish table.
                    If Not Idioma.CargarIdioma("texto" & pCodigoIdioma, Nothing) Then Idioma.CargarIdioma("textoes", Nothing)
                    pIdioma = Idioma
                End If
                Return pIdioma
            End Get
        End Property

        ''' <summary>
        ''' Traduce al idioma del usuario el texto (lo que sigue a la marca ¬, si la lleva) o los
        ''' segmentos [%¬...%]; sin traducción devuelve ValorPorDefecto si se da, o el texto sin la marca.
        ''' </summary>
        Public Function GetWord(ByVal Texto As String, Optional ByVal ValorPorDefecto As String = Nothing) As String
            ' When Texto is Nothing, the result is ValorPorDefecto, or an empty string if that is
            ' also Nothing.
            If Texto Is Nothing Then Return If(ValorPorDefecto, String.Empty)
            If Texto.Contains("[%¬") Then
                ' The lazy (.*?) translates each [%¬clave%] segment on its own and leaves the text
                ' between segments as it is. ValorPorDefecto plays no part in this branch.
                Return Text.RegularExpressions.Regex.Replace(Texto, "\[%¬(.*?)%\]", Function(M) MiIdioma.GetTextoIdioma(M.Groups(1).Value, Nothing, ""))
            End If
            ' ix is the position of ¬, or 0 when there is none. In "Total: ¬Suma", ix is 7, so
            ' "Total: " is kept and "¬Suma" is looked up. Without ¬, the whole text is looked up.
            Dim ix = Math.Max(Texto.IndexOf("¬"c), 0)
            ' With a default given, a missing translation returns that default instead of keeping
            ' the prefix.
            If ValorPorDefecto IsNot Nothing AndAlso Not MiIdioma.TieneTextoIdioma(Texto.Substring(ix)) Then Return ValorPorDefecto
            Return Texto.Substring(0, ix) & MiIdioma.GetTextoIdioma(Texto.Substring(ix), Nothing, "")
        End Function

#End Region

#Region " Log "

        Public Sub Log(ByVal Mensaje As String, ByVal Tipo As String, Optional ByVal Donde As String = "", Optional ByVal Usuario As String = "")
            Try
                ' With no user given, the entry is logged under the employee's alias, or an empty
                ' user when no employee is loaded.
                If cUtilCadena.IsNull(Usuario) Then Usuario = If(pEmpleado IsNot Nothing, pEmpleado.NbAlias, String.Empty)
                ' Values are passed as parameters, and any Nothing becomes an empty string. Any
                ' failure is swallowed so that logging never breaks the caller.
                pBaseDatos.Ejecutar("INSERT INTO sys_log (tipo, mensaje, usuario, donde) VALUES (@tipo, @mensaje, @usuario, @donde)",
                                    "@tipo", If(Tipo, ""), "@mensaje", If(Mensaje, ""), "@usuario", Usuario, "@donde", If(Donde, ""))
            Catch ex As Exception
            End Try
        End Sub

        Public Sub Log(ByVal ex As Exception)
            ' A Nothing ex.Source becomes an empty Donde, and the user is resolved by the overload
            ' above.
            Log(ex.Message, "ERROR", ex.Source, "")
        End Sub

#End Region

#Region " Usuario "

        ''' <summary>Carga el usuario y el empleado del DNI dado como usuario de la sesión.</summary>
        Public Sub BuscarDatosGenerales_ConPersonalId_(ByVal DNI As String)
            Dim Us As New cUsuario(pBaseDatos)
            ' An unknown DNI leaves the whole session as it was.
            If Not Us.LoadXDNI(DNI) Then Exit Sub
            pDNI = CInt(Us.DNI)
            pSuperAdministrador = Us.SuperAdministrador
            Dim Em As New cEmpleado(Me)
            If Em.LoadXDNI(DNI) Then
                pEmpleado = Em
                MiContratoId = Em.Contrato
                pNombre = Em.NombreCompleto
            Else
                ' With no employee record, the user's alias serves as the display name.
                pNombre = Us.UserAlias
            End If
            ' Clearing these caches makes Configuracion, Visibilidades and MiIdioma reload for the
            ' new DNI and the employee's language on their next read.
            pConfiguracion = Nothing
            pVisibilidades = Nothing
            pIdioma = Nothing
            pBaseDatos.Ejecutar("UPDATE usuarios SET ultimoacceso = LOCALTIMESTAMP WHERE dni = @dni", "@dni", pDNI)
        End Sub

        Public ReadOnly Property MiDNI As Integer
            Get
                Return pDNI
            End Get
        End Property

        Public ReadOnly Property MiNombre As String
            Get
                Return pNombre
            End Get
        End Property

        Public ReadOnly Property MiEmpleadoObject As cEmpleado
            Get
                Return pEmpleado
            End Get
        End Property

        Public ReadOnly Property SUPERADMINISTRADOR As Boolean
            Get
                Return pSuperAdministrador
            End Get
        End Property

        Public ReadOnly Property OrganigramaAreas(Optional ByVal Recargar As Boolean = False) As cOrganigramaAreas
            Get
                ' Built lazily; passing Recargar as True rebuilds it on every read.
                If pOrganigrama Is Nothing OrElse Recargar Then pOrganigrama = New cOrganigramaAreas(Me)
                Return pOrganigrama
            End Get
        End Property

        ''' <summary>Direcciones que el usuario abre desde la aplicación y que se admiten con su credencial.</summary>
        Public Sub AniadirURLHabitualParaControlDeCredenciales(ByVal Url As String)
            ' CrearCredencial registers its URLs, with the CRED parameter already attached,
            ' through this method.
            If Not pUrlsHabituales.Contains(Url) Then pUrlsHabituales.Add(Url)
        End Sub

        ''' <summary>Registra la salida del usuario.</summary>
        Public Sub OutFechaHora()
            ' Nothing is recorded until a user has been loaded.
            If pDNI = 0 Then Exit Sub
            pBaseDatos.Ejecutar("UPDATE usuarios SET ultimasalida = LOCALTIMESTAMP WHERE dni = @dni", "@dni", pDNI)
        End Sub

#End Region

    End Class

End Namespace
