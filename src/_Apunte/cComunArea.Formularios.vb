Namespace _Apunte

    Partial Public Class cComunArea
        ''' <summary>Valor de ?traducir= con el que se abrió la página.</summary>
        Public Property Traducir As String
    End Class

End Namespace
