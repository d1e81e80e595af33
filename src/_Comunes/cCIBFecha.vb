Imports System.Globalization

Namespace _Comunes

    ''' <summary>Fecha que puede no tener valor.</summary>
    <Serializable>
    Public Class cCIBFechaBase
        ''' <summary>
        ''' When there is no value, this holds Date.MinValue, either the default or the value left
        ''' by a failed TryParseExact.
        ''' </summary>
        Protected pFecha As Date
        Protected pTieneValor As Boolean

        ''' <summary>
        ''' Returns pFecha without checking pTieneValor, so callers should check IsNothing first.
        ''' </summary>
        Public ReadOnly Property Fecha As Date
            Get
                Return pFecha
            End Get
        End Property

        Public ReadOnly Property IsNothing As Boolean
            Get
                Return Not pTieneValor
            End Get
        End Property

        ''' <summary>
        ''' Covers both a missing object and an object with no date, so callers need only one test.
        ''' </summary>
        Public Shared Function IsNothingOrNull(ByVal F As cCIBFechaBase) As Boolean
            Return F Is Nothing OrElse F.IsNothing
        End Function

        Public Overloads Function ToString(ByVal Formato As String) As String
            If IsNothing Then Return String.Empty
            Return pFecha.ToString(Formato)
        End Function
    End Class

    ''' <summary>
    ''' The date is fixed when the object is built; nothing after that changes it.
    ''' </summary>
    <Serializable>
    Public Class cCIBFecha
        Inherits cCIBFechaBase

        ''' <summary>Lee el texto con el formato dado; un texto vacío o inválido deja la fecha sin valor.</summary>
        Public Sub New(ByVal Texto As String, ByVal Formato As String, ByVal Cultura As IFormatProvider)
            ' Nothing is treated as "" and the text is trimmed. A missing culture falls back to
            ' invariant. The match is exact, so with "dd/MM/yyyy" a one-digit day fails and leaves
            ' the date with no value.
            pTieneValor = Date.TryParseExact(If(Texto, "").Trim, Formato, If(Cultura, CultureInfo.InvariantCulture), DateTimeStyles.None, pFecha)
        End Sub

        Public Sub New(ByVal Fecha As Date)
            pFecha = Fecha
            pTieneValor = True
        End Sub
    End Class

End Namespace
