Imports _Comunes

Namespace _Apunte

    ''' <summary>Campo de un formulario: etiqueta, tipo, tamaño (px) y la tabla y columna que lee y escribe.</summary>
    <Serializable>
    Public Class cCatalogFormularioElementoDiseno
        Public Enum eTipoElementoDiseno
            Texto
            Memo
            Fecha
            Button
        End Enum

        Public ReadOnly Property Id As String
        Public ReadOnly Property Titulo As String
        Public ReadOnly Property TipoElementoDiseno As eTipoElementoDiseno
        Public ReadOnly Property Tamano As Integer
        Public ReadOnly Property Tabla As String
        Public ReadOnly Property Columna As String
        Public Property Valor As String = String.Empty

        Friend Sub New(ByVal S As cSelect_)
            _Id = S.Campo("id").ToString
            _Titulo = CStr(S.CampoSiExiste("etiqueta", ""))
            ' The tipo text is parsed case-insensitively, so "fecha" gives Fecha. A missing tipo
            ' defaults to Texto, and an unknown name makes Enum.Parse throw.
            _TipoElementoDiseno = CType([Enum].Parse(GetType(eTipoElementoDiseno), CStr(S.CampoSiExiste("tipo", "Texto")), True), eTipoElementoDiseno)
            _Tamano = CInt(S.CampoSiExiste("tamano", 0))
            _Tabla = CStr(S.Campo("tabla"))
            _Columna = CStr(S.Campo("columna"))
        End Sub

        ''' <summary>
        ''' Normalises a database value to text. Nothing or DBNull becomes "". A Date becomes
        ''' "yyyy-MM-dd HH:mm:ss", which CDate in ValorParaBD reads back.
        ''' </summary>
        Friend Sub PonerValor(ByVal V As Object)
            If V Is Nothing OrElse IsDBNull(V) Then
                Valor = String.Empty
            ElseIf TypeOf V Is Date Then
                Valor = CDate(V).ToString("yyyy-MM-dd HH:mm:ss")
            Else
                Valor = V.ToString
            End If
        End Sub

        ''' <summary>El valor como parámetro: una fecha va como fecha, o NULL si está vacía.</summary>
        Friend ReadOnly Property ValorParaBD As Object
            Get
                ' Non-date fields pass their text unchanged, including "". For date fields, empty
                ' text gives DBNull and any other text is converted with CDate, which throws on
                ' text that is not a date.
                If TipoElementoDiseno <> eTipoElementoDiseno.Fecha Then Return Valor
                If cUtilCadena.IsNull(Valor) Then Return DBNull.Value
                Return CDate(Valor)
            End Get
        End Property
    End Class

End Namespace
