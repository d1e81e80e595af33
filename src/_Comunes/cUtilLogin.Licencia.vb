Namespace _Comunes

    Partial Public Module cUtilLogin

        ''' <summary>Datos de la sesión y del acceso (sesión, usuario, dirección, navegador) en una línea.</summary>
        Public Function Info2Session2StringLoginGeneral(ByVal Pagina As Page) As String
            Return "Sesion=" & Pagina.Session.SessionID & ";Usuario=" & Pagina.User.Identity.Name & ";IP=" & Pagina.Request.UserHostAddress & ";Agente=" & Pagina.Request.UserAgent
        End Function

    End Module

End Namespace
