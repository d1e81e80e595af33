Namespace _Comunes

    Partial Public Module cUtilMisc

        Public Function fAux_SaltoLinea() As Control
            ' Each call returns a new literal, because one control cannot be added twice.
            Return New LiteralControl("<br />")
        End Function

    End Module

End Namespace
