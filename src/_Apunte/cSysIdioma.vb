Imports _Comunes

Namespace _Apunte

    ''' <summary>
    ''' Textos de la aplicación en un idioma: la tabla sys_idioma tiene el texto original en
    ''' castellano (textoes) y una columna por idioma (texto + código).
    ''' </summary>
    <Serializable>
    Public Class cSysIdioma
        <NonSerialized> Private pBaseDatos As cbasedatos
        Private pTextos As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

        Public Sub New(ByVal BaseDatos As cbasedatos, ByVal CargarAlCrear As Boolean, ByVal Version As Integer)
            pBaseDatos = BaseDatos
            If CargarAlCrear Then CargarIdioma("textoes", Nothing)
        End Sub

        ''' <summary>Carga la columna del idioma; False si no existe.</summary>
        Public Function CargarIdioma(ByVal Columna As String, ByVal Filtro As Object) As Boolean
            If Not Text.RegularExpressions.Regex.IsMatch(If(Columna, ""), "^texto[a-zA-Z]{2}$") Then Return False
            Try
                Dim S As New cSelect_(pBaseDatos, "SELECT textoes, " & Columna.ToLower & " FROM sys_idioma")
                pTextos.Clear()
                Do Until S.EOF
                    If Not IsDBNull(S.Campo(1)) Then pTextos(CStr(S.Campo(0))) = CStr(S.Campo(1))
                    S.Siguiente()
                Loop
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        Private Shared Function SinMarca(ByVal Texto As String) As String
            Return If(Texto, String.Empty).Replace("¬", String.Empty)
        End Function

        Public Function TieneTextoIdioma(ByVal Texto As String) As Boolean
            Return pTextos.ContainsKey(SinMarca(Texto))
        End Function

        ''' <summary>El texto traducido; sin traducción, el texto sin la marca ¬ (o ValorPorDefecto si se da).</summary>
        Public Function GetTextoIdioma(ByVal Texto As String, ByVal Filtro As Object, ByVal ValorPorDefecto As String) As String
            Dim T As String = Nothing
            If pTextos.TryGetValue(SinMarca(Texto), T) Then Return T
            If Not cUtilCadena.IsNull(ValorPorDefecto) Then Return ValorPorDefecto
            Return SinMarca(Texto)
        End Function
    End Class

End Namespace
