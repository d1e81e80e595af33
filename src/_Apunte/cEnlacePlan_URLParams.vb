Imports _Comunes

Namespace _Apunte

    ''' <summary>Enlace enviado fuera de la aplicación (tabla enlaces): lleva un token o los parámetros de la URL.</summary>
    Public Class cEnlacePlan_URLParams
        Inherits cClaseBaseConBd

        ''' <summary>
        ''' Empty until LoadXId succeeds, so Querystring returns Nothing before then.
        ''' </summary>
        Private pParametros As New Specialized.NameValueCollection
        Public ReadOnly Property Tk As String = String.Empty

        Public Sub New(ByVal BaseDatos As cbasedatos)
            pBaseDatos = BaseDatos
        End Sub

        Public Function LoadXId(ByVal Id As String) As Boolean
            Dim N As Integer
            ' A non-numeric id returns False without querying.
            If Not Integer.TryParse(Id, N) Then Return False
            Dim S As New cSelect_(BaseDatos, "SELECT tk, querystring FROM enlaces WHERE id = @id", "@id", N)
            If S.EOF Then Return False
            ' A database null tk becomes an empty string.
            _Tk = If(IsDBNull(S.Campo("tk")), String.Empty, CStr(S.Campo("tk")))
            ' The stored query string is parsed and URL-decoded, so "a=1&b=2" gives
            ' Querystring("a") = "1".
            pParametros = HttpUtility.ParseQueryString(CStr(S.Campo("querystring")))
            Return True
        End Function

        Public ReadOnly Property Querystring(ByVal Nombre As String) As String
            Get
                ' An absent name gives Nothing; a name that appears twice gives both values joined
                ' by a comma.
                Return pParametros(Nombre)
            End Get
        End Property
    End Class

End Namespace
