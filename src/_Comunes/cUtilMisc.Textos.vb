Imports _Apunte

Namespace _Comunes

    Partial Public Module cUtilMisc
        Public Const CaracteresProhibidos As String = "<>"

        ''' <summary>False y el mensaje si el texto lleva alguno de los caracteres prohibidos.</summary>
        Public Function ValidarCaracteresProhibidos(ByVal Com As cComunArea, ByVal Texto As String, ByRef MensajeError As String) As Boolean
            If If(Texto, String.Empty).IndexOfAny(CaracteresProhibidos.ToCharArray) < 0 Then Return True
            MensajeError = Com.GetWord("¬El texto contiene caracteres no permitidos") & ": " & CaracteresProhibidos
            Return False
        End Function
    End Module

End Namespace
