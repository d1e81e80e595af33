Imports System.Globalization

Namespace _Apunte

    Partial Public Class cEmpleado
        ''' <summary>La cultura del usuario (CONFIG_CULTURA).</summary>
        Public ReadOnly Property CultureInfo As CultureInfo
            Get
                ' GetCultureInfo returns a cached, read-only culture. The value comes from the
                ' same CONFIG_CULTURA key, with the same default, as cComunArea's culture.
                Return CultureInfo.GetCultureInfo(pCom.Get_ConfigValue2String("CONFIG_CULTURA", "es-ES"))
            End Get
        End Property

        ''' <summary>El huso horario del usuario (CONFIG_TIMEZONE).</summary>
        Public ReadOnly Property TimeZone As cTimeZone
            Get
                ' Without CONFIG_TIMEZONE, the id of the server's local time zone is used.
                Return New cTimeZone(pCom.Get_ConfigValue2String("CONFIG_TIMEZONE", TimeZoneInfo.Local.Id))
            End Get
        End Property
    End Class

    <Serializable>
    Public Class cTimeZone
        Public ReadOnly Property Id As String

        Public Sub New(ByVal Id As String)
            ' Set through the backing field because Id is read-only.
            _Id = Id
        End Sub

        Public ReadOnly Property Descripcion As String
            Get
                ' An unknown id, or any other failure, returns the id itself as the description.
                Try
                    Return TimeZoneInfo.FindSystemTimeZoneById(Id).DisplayName
                Catch ex As Exception
                    Return Id
                End Try
            End Get
        End Property
    End Class

End Namespace
