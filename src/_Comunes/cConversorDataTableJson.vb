Imports System.Web.Script.Serialization

Namespace _Comunes

    ''' <summary>
    ''' Convierte un DataTable devuelto por un método web en JSON: { Filas: [ { columna: valor } ] },
    ''' las fechas como dd/MM/yyyy HH:mm (registrado en web.config; el serializador no sabe recorrer un DataTable).
    ''' </summary>
    Public Class cConversorDataTableJson
        Inherits JavaScriptConverter

        Public Overrides ReadOnly Property SupportedTypes As IEnumerable(Of Type)
            Get
                Return {GetType(DataTable)}
            End Get
        End Property

        Public Overrides Function Serialize(ByVal obj As Object, ByVal serializer As JavaScriptSerializer) As IDictionary(Of String, Object)
            Dim Tabla = CType(obj, DataTable)
            Dim Filas = Tabla.Rows.Cast(Of DataRow).Select(Function(F) Tabla.Columns.Cast(Of DataColumn).ToDictionary(Function(C) C.ColumnName, Function(C) If(IsDBNull(F(C)), Nothing, If(TypeOf F(C) Is Date, CDate(F(C)).ToString("dd/MM/yyyy HH:mm"), F(C))))).ToList
            Return New Dictionary(Of String, Object) From {{"Filas", Filas}}
        End Function

        Public Overrides Function Deserialize(ByVal dictionary As IDictionary(Of String, Object), ByVal type As Type, ByVal serializer As JavaScriptSerializer) As Object
            Throw New NotSupportedException
        End Function
    End Class

End Namespace
