Namespace ASP8

    ''' <summary>
    ''' Captcha de la página de entrada: el navegador (JsLibs/realPerson) muestra un reto de Longitud
    ''' caracteres y envía el hash del reto con la sal; aquí se comprueba que la respuesta da ese hash.
    ''' </summary>
    Public Class cCaptcha
        Private pLongitud As Integer = 5
        Private pTipo As String = "alphabetic"
        Private pCaracter As Char = "*"c

        Public ReadOnly Property pSalt As String = "123456"
        Public Property HashValue As String

        Public Sub New()
        End Sub

        Public Sub New(ByVal Salt As String)
            _pSalt = Salt
        End Sub

        Public Sub New(ByVal Salt As String, ByVal Longitud As String)
            Me.New(Salt, CInt(Longitud), "alphabetic")
        End Sub

        Public Sub New(ByVal Salt As String, ByVal Longitud As Integer, ByVal Tipo As String)
            Me.New(Salt)
            pLongitud = Longitud
            pTipo = Tipo.Trim.ToLower
        End Sub

        Public Sub New(ByVal Salt As String, ByVal Longitud As Integer, ByVal Tipo As String, ByVal Caracter As Char)
            Me.New(Salt, Longitud, Tipo)
            pCaracter = Caracter
        End Sub

        ''' <summary>Caracteres del reto según el tipo: alphabetic, numeric o alphanumeric.</summary>
        Public ReadOnly Property Caracteres As String
            Get
                Select Case pTipo
                    Case "numeric" : Return "0123456789"
                    Case "alphanumeric" : Return "ABCDEFGHIJKLMNOPQRSTUVWXYZ0123456789"
                End Select
                Return "ABCDEFGHIJKLMNOPQRSTUVWXYZ"
            End Get
        End Property

        ''' <summary>Script que pone el reto junto a la caja IdTextBox; el hash va en el campo IdTextBox & "Cap".</summary>
        Public Function GetScript(ByVal TextoOtroCodigo As String, ByVal IdTextBox As String) As String
            Return "$(function(){$('#" & IdTextBox & "').realperson({length:" & pLongitud & ",chars:'" & Caracteres & "',dot:" &
                _Comunes.cUtilCadena.Str2JavascriptParametro(pCaracter, "'") & ",regenerate:" & _Comunes.cUtilCadena.Str2JavascriptParametro(TextoOtroCodigo, "'") &
                ",hashName:'" & IdTextBox & "Cap'});});"
        End Function

        Public Function ValidarCaptcha(ByVal Valor As String) As Boolean
            If _Comunes.cUtilCadena.IsNull(Valor) OrElse _Comunes.cUtilCadena.IsNull(HashValue) Then Return False
            Return Hash(Valor.Trim.ToUpper & pSalt).ToString = HashValue.Trim
        End Function

        ''' <summary>El mismo hash que calcula el navegador: h = h * 33 + carácter, en 32 bits con signo.</summary>
        Private Shared Function Hash(ByVal Texto As String) As Integer
            Dim H As Long = 5381
            For Each C In Texto
                H = (H * 33 + AscW(C)) And &HFFFFFFFFL
                If H > Integer.MaxValue Then H -= &H100000000L
            Next
            Return CInt(H)
        End Function
    End Class

End Namespace
