Namespace _Apunte

    ''' <summary>Reglas de una contraseña nueva: longitud mínima y nivel de complejidad.</summary>
    <Serializable>
    Public Class cNewPassConfigInfo
        Public ReadOnly Property NewPassword_LongitudMinima As Integer
        Public ReadOnly Property NewPassword_NivelDeComplejidad As cLogin.eComplejidadPassword

        Public Sub New(ByVal Com As cComunArea)
            ' The default 0 means there is no minimum length.
            _NewPassword_LongitudMinima = CInt(Com.Get_ConfigValue2LongValue("LOGIN_NEWPASSWORD_LONGITUDMINIMA", 0))
            ' The number is cast to the enum without a range check, so values outside 0 to 4 are
            ' kept as they are. The default 0 is Ninguna.
            _NewPassword_NivelDeComplejidad = CType(Com.Get_ConfigValue2LongValue("LOGIN_NEWPASSWORD_NIVELDECOMPLEJIDAD", 0), cLogin.eComplejidadPassword)
        End Sub
    End Class

End Namespace
