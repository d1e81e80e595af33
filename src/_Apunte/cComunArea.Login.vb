Namespace _Apunte

    Partial Public Class cComunArea

        Public Property MiDesarrollador As cDesarrollador

        ''' <summary>Formas de entrar que no piden usuario y contraseña, en el orden en que se eligen.</summary>
        Private Shared ReadOnly TiposValSinFormulario As String() = {"ASPX_DISABLED", "ASPX_DEFPLANTOKEN", "ASPX_DEFMEDIATALDAP", "ASPX_DEFUFLDAP",
            "ASPX_DEFWINDOWS", "ASPX_DEFCERT", "ASPX_DEFCERTSENAIN", "ASPX_DEFALIAS", "ASPX_DEFALIASNVMODE", "ASPX_DEFNVMODE", "ASPX_DEFANAVWIN",
            "ASPX_DEFISBAN_GARNOVO", "ASPX_DEFBC"}

        ''' <summary>Formas de entrar con el formulario de usuario y contraseña.</summary>
        Private Shared ReadOnly TiposValConFormulario As String() = {"ASPX_DEFSYSPROCESSREE", "ASPX_DEFLDAP", "ASPX_DEFLDAP2", "ASPX_DEFLDAP3", "ASPX_DEFLDAP4IRIS",
            "ASPX_DEFLDAP_MULTIPLE", "ASPX_DEFSALUDMADRIDLDAP", "ASPX_DEFANAVWIN_S", "ASPX_DEFLCALRETIA", "ASPX_DEFCUSTOM",
            "ASPX_DEFAULT_PLAN_ALIAS", "ASPX_DEFAULT"}

        ''' <summary>La forma de entrar de la aplicación: la primera habilitada; ASPX_DEFAULT si no hay ninguna.</summary>
        Public Function EstablecerTipoVal() As String
            For Each Tipo In TiposValSinFormulario.Concat(TiposValConFormulario)
                If Habilitado(Tipo) Then Return Tipo
            Next
            Return "ASPX_DEFAULT"
        End Function

        ''' <summary>El formulario de entrada se muestra con el selector de base de datos o si alguna forma de entrar lo usa.</summary>
        Public Function MostarPantallaDeLogin(ByVal LugarAccesoVariable As Boolean) As Boolean
            Return LugarAccesoVariable OrElse TiposValConFormulario.Any(Function(Tipo) Habilitado(Tipo))
        End Function

    End Class

End Namespace
