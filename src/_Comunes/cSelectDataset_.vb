Imports System.Data.SqlClient

Namespace _Comunes

    ''' <summary>
    ''' Conjunto de resultados de una consulta (una tabla por cada SELECT), dentro de una transacción
    ''' que se deshace cuando se fuerza el rollback.
    ''' </summary>
    Public Class cSelectDataset_
        Public Property ForzarRollback As Boolean
        Public ReadOnly Property Dataset As New DataSet

        Public Sub OpenDataset(ByVal BaseDatos As cbasedatos, ByVal Sql As String, ByVal TimeOut As Integer)
            Using Cmd = BaseDatos.Comando(Sql, TimeOut, Nothing), Adaptador As New SqlDataAdapter(Cmd)
                cbasedatos.EnTransaccion(Cmd, ForzarRollback, Function() Adaptador.Fill(Dataset))
            End Using
        End Sub

        Public Function ContieneAlgunResultado() As Boolean
            Return Dataset.Tables.Cast(Of DataTable).Any(Function(T) T.Rows.Count > 0)
        End Function

        Public Sub Close()
            Dataset.Clear()
        End Sub
    End Class

End Namespace
