Imports System.Data.SqlClient

Namespace _Comunes

    ''' <summary>
    ''' Conexión a la base de datos de la aplicación (SQL Server, System.Data.SqlClient).
    ''' </summary>
    <Serializable>
    Public Class cbasedatos
        ''' <summary>
        ''' The connection string is serialized with the object, but the SqlConnection is
        ''' NonSerialized. After a round trip through session state pConexion is Nothing, Estado
        ''' reports Closed, and ReAbrir builds a new connection.
        ''' </summary>
        Private pConnectionString As String
        <NonSerialized> Private pConexion As SqlConnection
        Public Property debug As cDebugBd

        Public Sub New(ByVal ConnectionString As String)
            pConnectionString = ConnectionString
        End Sub

        Public ReadOnly Property ConnectionString As String
            Get
                Return pConnectionString
            End Get
        End Property

        ''' <summary>
        ''' This is the Initial Catalog part of the connection string, and it is empty when the
        ''' string names none.
        ''' </summary>
        Public ReadOnly Property DataBaseName As String
            Get
                Return New SqlConnectionStringBuilder(pConnectionString).InitialCatalog
            End Get
        End Property

        Public ReadOnly Property Estado As ConnectionState
            Get
                If pConexion Is Nothing Then Return ConnectionState.Closed
                Return pConexion.State
            End Get
        End Property

        Public ReadOnly Property Conectado As Boolean
            Get
                Return Estado = ConnectionState.Open
            End Get
        End Property

        Public ReadOnly Property EnModoDebug As Boolean
            Get
                Return debug IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' Nothing happens when the connection is already Open. In any other state the old
        ''' connection is disposed and a fresh one is opened, and a failure to open propagates to
        ''' the caller.
        ''' </summary>
        Public Sub ReAbrir()
            If Conectado Then Exit Sub
            If pConexion IsNot Nothing Then pConexion.Dispose()
            pConexion = New SqlConnection(pConnectionString)
            pConexion.Open()
        End Sub

        Public Sub Cerrar()
            If pConexion IsNot Nothing Then pConexion.Close()
        End Sub

        ''' <summary>Comando sobre la conexión abierta; los parámetros van por parejas nombre, valor.</summary>
        Public Function Comando(ByVal Sql As String, ByVal TimeOut As Integer, ByVal Parametros() As Object) As SqlCommand
            ' Every command opens the connection if needed, so callers never have to call ReAbrir
            ' first.
            ReAbrir()
            Dim Cmd As New SqlCommand(Sql, pConexion)
            ' A negative TimeOut keeps SqlCommand's default of 30 seconds, while 0 means no limit.
            If TimeOut >= 0 Then Cmd.CommandTimeout = TimeOut
            ' Parameters are read in name/value pairs. For example, {"@id", 5, "@n", Nothing}
            ' gives @id = 5 and @n = DBNull. A Nothing array makes the loop run zero times, and an
            ' odd last name with no value is skipped.
            For i As Integer = 0 To If(Parametros Is Nothing, -1, Parametros.Length - 2) Step 2
                Cmd.Parameters.AddWithValue(CStr(Parametros(i)), If(Parametros(i + 1), DBNull.Value))
            Next
            Return Cmd
        End Function

        ''' <summary>Ejecuta una orden con parámetros (nombre, valor, ...) y devuelve las filas afectadas.</summary>
        Public Function Ejecutar(ByVal Sql As String, ByVal ParamArray Parametros() As Object) As Integer
            Using Cmd = Comando(Sql, -1, Parametros)
                Return Cmd.ExecuteNonQuery()
            End Using
        End Function

        ''' <summary>Ejecuta la orden en una transacción; con ForzarRollback la deshace tras contar las filas.</summary>
        Public Function EjecutarComando(ByVal Sql As String, ByVal TimeOut As Integer, ByVal ForzarRollback As Boolean) As Integer
            Using Cmd = Comando(Sql, TimeOut, Nothing)
                Return EnTransaccion(Cmd, ForzarRollback, Function() Cmd.ExecuteNonQuery())
            End Using
        End Function

        ''' <summary>Ejecuta la acción en una transacción del comando, que se deshace si falla o con ForzarRollback.</summary>
        Friend Shared Function EnTransaccion(Of T)(ByVal Cmd As SqlCommand, ByVal ForzarRollback As Boolean, ByVal Accion As Func(Of T)) As T
            ' The transaction is assigned to the command because SqlClient rejects a command
            ' without it while the connection has an open local transaction.
            Cmd.Transaction = Cmd.Connection.BeginTransaction()
            Try
                ' Assigning to the function name sets the return value, so the result survives the
                ' commit or rollback that follows.
                EnTransaccion = Accion()
                ' With ForzarRollback the statement runs fully and its row count or value is
                ' obtained, but its changes are undone.
                If ForzarRollback Then Cmd.Transaction.Rollback() Else Cmd.Transaction.Commit()
            Catch
                ' Any failure rolls back, and the bare Throw rethrows the original exception with
                ' its stack.
                Cmd.Transaction.Rollback()
                Throw
            End Try
        End Function

        ''' <summary>
        ''' Any exception, including a failure to connect, returns False and leaves Resultado
        ''' unchanged. On success Resultado is what ExecuteScalar gives: Nothing when there are no
        ''' rows, DBNull when the first column is null.
        ''' </summary>
        Public Function EjecutarEscalar(ByVal Sql As String, ByRef Resultado As Object, ByVal TimeOut As Integer, ByVal ForzarRollback As Boolean) As Boolean
            Try
                Using Cmd = Comando(Sql, TimeOut, Nothing)
                    Resultado = EnTransaccion(Cmd, ForzarRollback, Function() Cmd.ExecuteScalar())
                End Using
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        Public Function EjecutarPA(ByVal NombreProcedimiento As String, ByVal Parametros As Dictionary(Of String, Object), ByVal TipoCodigo As CDebugItem.eTipoCodigo, ByVal Traza As String, ByVal TimeOut As Integer) As cSelect_
            Using Cmd = Comando(NombreProcedimiento, TimeOut, Nothing)
                Cmd.CommandType = CommandType.StoredProcedure
                If Parametros IsNot Nothing Then
                    For Each P In Parametros
                        ' A key is accepted with or without its "@", so "id" and "@id" both become
                        ' "@id". A Nothing value is sent as DBNull.
                        Cmd.Parameters.AddWithValue("@" & P.Key.TrimStart("@"c), If(P.Value, DBNull.Value))
                    Next
                End If
                Return New cSelect_(Cmd)
            End Using
        End Function
    End Class

End Namespace
