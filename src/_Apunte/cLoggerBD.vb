Imports _Comunes

Namespace _Apunte

    ''' <summary>Búsqueda en el log de la aplicación (sys_log).</summary>
    Public Class cLoggerBD
        Public Shared Function BuscarLogs(ByVal Com As cComunArea, ByVal Texto As String, ByVal Desde As cCIBFecha, ByVal Hasta As cCIBFecha) As cLoggerBDResultado
            Dim Sql = "SELECT fecha, tipo, mensaje, usuario, donde FROM sys_log WHERE mensaje LIKE @texto"
            ' Parameters are kept as alternating names and values. A null Texto becomes '%%',
            ' which matches every non-null mensaje.
            Dim Parametros As New List(Of Object) From {"@texto", "%" & If(Texto, "") & "%"}
            If Not Desde.IsNothing Then
                Sql &= " AND fecha >= @desde"
                Parametros.AddRange({"@desde", Desde.Fecha})
            End If
            If Not Hasta.IsNothing Then
                Sql &= " AND fecha < @hasta"
                ' Adding one day and comparing with < makes the Hasta day itself part of the
                ' range.
                Parametros.AddRange({"@hasta", Hasta.Fecha.AddDays(1)})
            End If
            ' Newest entries come first, by id.
            Dim S As New cSelect_(Com.BaseDatos, Sql & " ORDER BY id DESC", Parametros.ToArray)
            S.Tabla.TableName = "Log"
            Return New cLoggerBDResultado(S.Tabla)
        End Function
    End Class

    Public Class cLoggerBDResultado
        Public ReadOnly Property DataTable As DataTable

        Public Sub New(ByVal Tabla As DataTable)
            DataTable = Tabla
        End Sub
    End Class

End Namespace
