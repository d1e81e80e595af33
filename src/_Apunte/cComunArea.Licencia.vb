Imports _Comunes

Namespace _Apunte

    Partial Public Class cComunArea
        Private pLicencia As cLicInfo
        ''' <summary>
        ''' Kept apart from pLicencia so that a Nothing result (no licence in force) is cached too,
        ''' and is not fetched again on every access to Licencia.
        ''' </summary>
        Private pLicenciaLeida As Boolean

        ''' <summary>La licencia en vigor (Nothing si no hay), leída una vez por sesión y de nuevo al comprobarla.</summary>
        Public ReadOnly Property Licencia As cLicInfo
            Get
                If Not pLicenciaLeida Then
                    pLicencia = cLicInfo.LicenciaEnVigor(Me)
                    pLicenciaLeida = True
                End If
                Return pLicencia
            End Get
        End Property

        ''' <summary>Vuelve a leer la licencia en vigor y la comprueba; si no vale, el motivo en Mensaje.</summary>
        Public Function ComprobarValidezDeLicencia(ByRef Mensaje As String) As Boolean
            ' Clearing the flag makes the next read of Licencia call cLicInfo.LicenciaEnVigor
            ' again, so the check below uses the licence in force now and not the one cached
            ' earlier in the session.
            pLicenciaLeida = False
            If Licencia Is Nothing Then
                ' The ¬ mark lets GetWord translate the message later.
                Mensaje = "¬No hay licencia"
                Return False
            End If
            ' The temporary path is derived from SessionAppPath, so that property should be set
            ' before this check runs.
            If Licencia.ComprobarValidezDeLicencia(Me, cUtilMisc.GetPhysycalTmpPath(Me, SessionAppPath)) Then Return True
            Mensaje = Licencia.Err
            Return False
        End Function

        Public ReadOnly Property MostrarPaginaDeLicencia As Boolean
            Get
                Return Habilitado("ASPX_WFLICENCIA")
            End Get
        End Property

        Private ReadOnly Property Cultura As Globalization.CultureInfo
            Get
                ' A new CultureInfo is built on every read. CONFIG_CULTURA falls back to es-ES
                ' when the key is missing, disabled or empty, and an unknown culture name makes
                ' the constructor throw.
                Return New Globalization.CultureInfo(Get_ConfigValue2String("CONFIG_CULTURA", "es-ES"))
            End Get
        End Property

        Public ReadOnly Property FormatoFecha As String
            Get
                Return Cultura.DateTimeFormat.ShortDatePattern
            End Get
        End Property

        Public ReadOnly Property FormatoFechaHora As String
            Get
                ' Both patterns come from the same configured culture and are joined by a single
                ' space.
                Return Cultura.DateTimeFormat.ShortDatePattern & " " & Cultura.DateTimeFormat.ShortTimePattern
            End Get
        End Property

    End Class

End Namespace
