Imports System.Data.SqlClient

Namespace _Comunes

    ''' <summary>
    ''' Resultado de una consulta, leído entero en memoria y recorrido fila a fila.
    ''' </summary>
    Public Class cSelect_
        Private pTabla As New DataTable
        Private pFila As Integer

        ''' <summary>Parámetros por parejas nombre, valor.</summary>
        Public Sub New(ByVal BaseDatos As cbasedatos, ByVal Sql As String, ByVal ParamArray Parametros() As Object)
            ' Builds the command from the name/value pairs. All rows are loaded into memory at
            ' once.
            Me.New(BaseDatos.Comando(Sql, -1, Parametros))
        End Sub

        Friend Sub New(ByVal Cmd As SqlCommand)
            ' Fill reads every row into pTabla before the adapter is disposed, so the connection
            ' is not needed while the rows are walked.
            Using Adaptador As New SqlDataAdapter(Cmd)
                Adaptador.Fill(pTabla)
            End Using
        End Sub

        ''' <summary>
        ''' pFila starts at 0, so an empty result is EOF straight away. Once Siguiente passes the
        ''' last row, EOF stays True.
        ''' </summary>
        Public ReadOnly Property EOF As Boolean
            Get
                Return pFila >= pTabla.Rows.Count
            End Get
        End Property

        Public ReadOnly Property Tabla As DataTable
            Get
                Return pTabla
            End Get
        End Property

        Public Sub Siguiente()
            pFila += 1
        End Sub

        Public Function Campo(ByVal Indice As Object) As Object
            ' A string selects the column by name; any other value is converted to a column
            ' position. EOF is not checked here.
            If TypeOf Indice Is String Then Return pTabla.Rows(pFila)(CStr(Indice))
            Return pTabla.Rows(pFila)(CInt(Indice))
        End Function

        Public Function CampoSiExiste(ByVal Indice As Object, ByVal ValorPorDefecto As Object) As Object
            ' Checks run in order: past the end, unknown column, then DBNull. Each one returns the
            ' default instead of throwing.
            If EOF Then Return ValorPorDefecto
            If TypeOf Indice Is String Then
                If Not pTabla.Columns.Contains(CStr(Indice)) Then Return ValorPorDefecto
            ElseIf CInt(Indice) >= pTabla.Columns.Count Then
                Return ValorPorDefecto
            End If
            Dim V = Campo(Indice)
            If IsDBNull(V) Then Return ValorPorDefecto
            Return V
        End Function

        Public Function CampoBoolSiExiste(ByVal Indice As Object, ByVal ValorPorDefecto As Boolean) As Boolean
            ' CBool converts the stored value. For example, 1 gives True, and a missing or null
            ' field gives ValorPorDefecto.
            Return CBool(CampoSiExiste(Indice, ValorPorDefecto))
        End Function
    End Class

End Namespace
