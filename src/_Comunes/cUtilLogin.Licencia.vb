Namespace _Comunes

    Partial Public Module cUtilLogin

        ''' <summary>Datos de la sesión y del acceso (usuario, dirección y navegador) en una línea.</summary>
        Public Function Info2Session2StringLoginGeneral(ByVal Pagina As Page) As String
            Return "Usuario=" & Pagina.User.Identity.Name & ";IP=" & Pagina.Request.UserHostAddress & ";Agente=" & Pagina.Request.UserAgent
        End Function

    End Module

End Namespace
