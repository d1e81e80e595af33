Imports _Apunte

''' <summary>J1, J12, J13: the licence check in front of Default.aspx, the password pages and the password rules.</summary>
Public Class PasswordTests

    ''' <summary>A session that has been through Default.aspx, which stops at the licence check.</summary>
    Private Shared Function PasarPorLaEntrada() As Navegador
        ' The caller gets a Navegador whose session has already visited Default.aspx. Without that
        ' visit, the password pages send the browser to WFInfo.aspx (see
        ' PaginasDePassword_SinEstadoDeEntrada_VanAWFInfo).
        Dim N As New Navegador
        N.Get("Default.aspx")
        Return N
    End Function

    <Fact>
    Public Sub Default_SinLicencia_HaceLoQueDiceElChequeo()
        Dim N = PasarPorLaEntrada()
        ' With no licence, Default.aspx answers with a redirect to WFLicencia.aspx for app=apunte.
        Assert.Equal(302, N.Status)
        Assert.EndsWith("/WFLicencia.aspx?app=apunte", N.Location)
    End Sub

    <Fact>
    Public Sub DefaultNew_CambiaLaPassword_YLaNuevaValida()
        Dim Com = NuevoComunArea()
        ' Sets user 1106's password directly in the database, so the test starts from a known old
        ' password whatever earlier tests changed.
        Com.BaseDatos.Ejecutar("UPDATE usuarios SET password = 'maria123' WHERE dni = 1106")
        Dim N = PasarPorLaEntrada()
        N.Get("DefaultNew.aspx")
        Assert.Contains("La contraseña nueva debe tener al menos 8 caracteres", N.Texto)
        ' Cambiar posts the page's fields for user 1106. The cases trace the page's checks in
        ' turn: "Ab1" is shorter than the minimum of 8; "abcdefgh" has the length but not the
        ' required complexity; the confirmation differs; the old password is wrong; and finally
        ' the new password is empty.
        Dim Cambiar = Function(Vieja As String, Nueva As String, Confirmada As String) N.Post("DefaultNew.aspx", New Dictionary(Of String, String) From {
            {"TextBoxUser", "1106"}, {"VTextBoxOldPass", Vieja}, {"VTextBoxPass", Nueva}, {"VTextBoxPassConfirm", Confirmada}, {"ButtonAceptarLogin", "Aceptar"}})
        Cambiar("maria123", "Ab1", "Ab1")
        Assert.Contains("La nueva contraseña es demasiado corta", N.Texto)
        Cambiar("maria123", "abcdefgh", "abcdefgh")
        Assert.Contains("no cumple con los requisitos de complejidad", N.Texto)
        Cambiar("maria123", "Maria2024", "Maria2025")
        Assert.Contains("La confirmación de la password no coincide", N.Texto)
        Cambiar("mala", "Maria2024", "Maria2024")
        Assert.Contains("Usuario o contraseña incorrectos", N.Texto)
        Cambiar("maria123", "", "")
        Assert.Contains("Debe de indicar la nueva contraseña", N.Texto)
        N.Post("DefaultNew.aspx", New Dictionary(Of String, String) From {{"TextBoxUser", New String("1"c, 51)}, {"ButtonAceptarLogin", "Aceptar"}})
        Assert.Contains("Error de formato", N.Texto)
        Assert.DoesNotContain("Debe de indicar la nueva contraseña", N.Texto)
        ' Only after every rule passes does the page redirect to WFVacia.aspx; the new password
        ' then validates.
        Cambiar("maria123", "Maria2024", "Maria2024")
        Assert.Equal(302, N.Status)
        Assert.EndsWith("/WFVacia.aspx", N.Location)
        Dim Mensaje = ""
        Assert.True(New cLogin(Com, Nothing).ValidarLogin_XDNI("1106", "Maria2024", "PLANWEB", "", "", True, False, Mensaje, "ASPX_DEFAULT"))
    End Sub

    <Fact>
    Public Sub DefaultNew_PasswordOfuscada_SeLeeComoLaCodificaBtoa()
        Dim Com = NuevoComunArea()
        Com.BaseDatos.Ejecutar("UPDATE usuarios SET password = 'maria123' WHERE dni = 1106")
        ' With LOGIN_ENCRIPTARPASSWORD on, the visible V fields carry asterisks and the real
        ' passwords travel Base64-encoded in the hidden H fields. The Finally block switches the
        ' setting off again for other tests.
        Com.BaseDatos.Ejecutar("UPDATE sys_configuracionweb SET habilitado = true WHERE clave = 'LOGIN_ENCRIPTARPASSWORD'")
        Try
            Dim N = PasarPorLaEntrada()
            N.Get("DefaultNew.aspx")
            ' The browser's btoa: one byte a character.
            Dim Btoa = Function(T As String) Convert.ToBase64String(Text.Encoding.GetEncoding("iso-8859-1").GetBytes(T))
            ' "Año2024!" holds a non-ASCII letter, so success shows that the server decodes the
            ' hidden fields byte for byte, as btoa encoded them.
            N.Post("DefaultNew.aspx", New Dictionary(Of String, String) From {{"TextBoxUser", "1106"}, {"VTextBoxOldPass", "********"}, {"HTextBoxOldPass", Btoa("maria123")},
                {"VTextBoxPass", "********"}, {"HTextBoxPass", Btoa("Año2024!")}, {"VTextBoxPassConfirm", "********"}, {"HTextBoxPassConfirm", Btoa("Año2024!")}, {"ButtonAceptarLogin", "Aceptar"}})
            Assert.Equal(302, N.Status)
            Dim Mensaje = ""
            Assert.True(New cLogin(Com, Nothing).ValidarLogin_XDNI("1106", "Año2024!", "PLANWEB", "", "", True, False, Mensaje, "ASPX_DEFAULT"))
        Finally
            Com.BaseDatos.Ejecutar("UPDATE sys_configuracionweb SET habilitado = false WHERE clave = 'LOGIN_ENCRIPTARPASSWORD'")
        End Try
    End Sub

    <Fact>
    Public Sub Defforgot_MandaUnaPasswordTemporal_PorMailAliasODni_QueHayQueCambiar()
        Dim Com = NuevoComunArea(), Bd = Com.BaseDatos, Mensaje = ""
        ' Otros joins dni, password and cambiarpassword of every other user, ordered by dni, into
        ' one string. Equal strings before and after a reset show that no other user changed.
        Dim Otros = Function(Dni As Integer) New _Comunes.cSelect_(Bd, "SELECT string_agg(dni || password || cambiarpassword, ',' ORDER BY dni) FROM usuarios WHERE dni <> @dni", "@dni", Dni).Campo(0)
        Dim Pedir = Function(N As Navegador, Dato As String) N.Post("defforgot.aspx", New Dictionary(Of String, String) From {{"TextBoxEmail", Dato}, {"ButtonAceptarLogin", "Aceptar"}})
        ' Olvidar sets the reset mode after the "|" (mail or user) and empties the outbox. It
        ' checks that an unknown address is refused, and that a known value redirects to
        ' default.aspx with no other user changed and exactly one mail to Para. It also checks
        ' that the temporary password from that mail signs in with a forced change, and returns
        ' that password.
        Dim Olvidar = Function(Dato As String, Modo As String, Dni As Integer, Para As String) As String
                          Bd.Ejecutar("UPDATE sys_configuracionweb SET valor = @valor WHERE clave = 'ASPX_RESTABLECERPASSWORD'", "@valor", "PLAN_PC_REESTABLECERPASSWORD|" & Modo)
                          Bd.Ejecutar("DELETE FROM correo_saliente")
                          Dim Antes = Otros(Dni), N = PasarPorLaEntrada()
                          N.Get("defforgot.aspx")
                          Pedir(N, "nadie@apunte.local")
                          Assert.Contains("No hay ningún usuario con ese eMail", N.Texto)
                          Pedir(N, Dato)
                          Assert.EndsWith("/default.aspx", N.Location)
                          Assert.Equal(Antes, Otros(Dni))
                          Dim Correo As New _Comunes.cSelect_(Bd, "SELECT para, texto, count(*) OVER () FROM correo_saliente")
                          Assert.Equal(Para & "|1", Correo.Campo(0) & "|" & Correo.Campo(2))
                          ' The temporary password is the word that follows "temporal es" in the
                          ' mail body.
                          Dim Temporal = Regex.Match(CStr(Correo.Campo(1)), "temporal es (\w+)").Groups(1).Value
                          Dim Log As New cLogin(Com, Nothing)
                          Assert.True(Log.ValidarLogin_XDNI(Dni, Temporal, "PLANWEB", "", "", True, False, Mensaje, "ASPX_DEFAULT") AndAlso Log.ForzarCambioPassword)
                          N.Get("WFInfo.aspx")
                          Assert.Contains("Se le ha enviado un correo con las instrucciones", N.Texto)
                          Return Temporal
                      End Function
        Dim M = PasarPorLaEntrada()
        M.Get("defforgot.aspx")
        Assert.Contains("Introduzca su email", M.Texto)
        ' A value without an @ gets the format message.
        Pedir(M, "maria.apunte.local")
        Assert.Contains("El eMail no tiene un formato válido", M.Texto)
        Dim Vieja = Olvidar("maria@apunte.local", "mail", 1106, "maria@apunte.local")
        Dim N2 = PasarPorLaEntrada()
        N2.Get("DefaultNew.aspx")
        N2.Post("DefaultNew.aspx", New Dictionary(Of String, String) From {
            {"TextBoxUser", "1106"}, {"VTextBoxOldPass", Vieja}, {"VTextBoxPass", "Maria2024"}, {"VTextBoxPassConfirm", "Maria2024"}, {"ButtonAceptarLogin", "Aceptar"}})
        ' The temporary password works as the old password on DefaultNew.aspx, and once replaced
        ' it no longer validates (302).
        Assert.EndsWith("/WFVacia.aspx", N2.Location)
        Assert.False(New cLogin(Com, Nothing).ValidarLogin_XDNI("1106", Vieja, "PLANWEB", "", "", True, False, Mensaje, "ASPX_DEFAULT"))
        ' In user mode, both an alias and a DNI are accepted, and the mail goes to that user's
        ' stored address.
        Olvidar("maria", "user", 1106, "maria@apunte.local")
        Olvidar("1105", "user", 1105, "caducado@apunte.local")
        ' Restores the mail mode, both users' passwords (alias followed by 123) and the
        ' forced-change flag for 1105 only, so later tests find the seeded data.
        Bd.Ejecutar("UPDATE sys_configuracionweb SET valor = 'PLAN_PC_REESTABLECERPASSWORD|mail' WHERE clave = 'ASPX_RESTABLECERPASSWORD'")
        Bd.Ejecutar("UPDATE usuarios SET password = alias || '123', cambiarpassword = (dni = 1105) WHERE dni IN (1105, 1106)")
    End Sub

    <Fact>
    Public Sub PaginasDePassword_SinEstadoDeEntrada_VanAWFInfo()
        For Each Pagina In {"DefaultNew.aspx", "defforgot.aspx"}
            Dim Con = PasarPorLaEntrada()
            Con.Get(Pagina)
            ' The same page posted back after the session is gone.
            Dim Sin As New Navegador With {.Cuerpo = Con.Cuerpo}
            Sin.Post(Pagina, New Dictionary(Of String, String) From {{"ButtonAceptarLogin", "Aceptar"}})
            Assert.EndsWith("/WFInfo.aspx", Sin.Location)
            Sin.Get(Pagina)
            Assert.EndsWith("/WFInfo.aspx", Sin.Location)
        Next
    End Sub

    <Fact>
    Public Sub Complejidad_YReglasDeLaPasswordNueva()
        ' Ninguna for an empty password, Baja for lowercase letters only, Media with digits added,
        ' Alta with an uppercase letter as well, MuyAlta with a symbol on top.
        Assert.Equal(cLogin.eComplejidadPassword.Ninguna, cLogin.NivelComplejidadPassword(""))
        Assert.Equal(cLogin.eComplejidadPassword.Baja, cLogin.NivelComplejidadPassword("abcdefgh"))
        Assert.Equal(cLogin.eComplejidadPassword.Media, cLogin.NivelComplejidadPassword("abcd1234"))
        Assert.Equal(cLogin.eComplejidadPassword.Alta, cLogin.NivelComplejidadPassword("Abcd1234"))
        Assert.Equal(cLogin.eComplejidadPassword.MuyAlta, cLogin.NivelComplejidadPassword("Abcd-1234"))
        Dim Com = NuevoComunArea()
        Dim Log As New cLogin(Com, Nothing)
        ' Defaults from a fresh configuration are a minimum length of 8, a required level of Alta
        ' and a login of at most 50 characters. After the complexity setting is switched off, the
        ' same cLogin reports Ninguna, so NewPassConfigInfo reflects the configuration when it is
        ' read.
        Assert.Equal(8, Log.NewPassConfigInfo.NewPassword_LongitudMinima)
        Assert.Equal(cLogin.eComplejidadPassword.Alta, Log.NewPassConfigInfo.NewPassword_NivelDeComplejidad)
        Assert.Equal(50, Log.MaxCharLogin)
        LoginTests.Fijar(Com, "LOGIN_NEWPASSWORD_NIVELDECOMPLEJIDAD", False)
        Assert.Equal(cLogin.eComplejidadPassword.Ninguna, Log.NewPassConfigInfo.NewPassword_NivelDeComplejidad)
    End Sub

    <Fact>
    Public Sub ValidarLoginNewPass_SinPasswordLaEstrena_ConPasswordPideLaActual()
        Dim Com = NuevoComunArea()
        Com.BaseDatos.Ejecutar("UPDATE usuarios SET password = '', cambiarpassword = true WHERE dni = 1104")
        Dim Log As New cLogin(Com, Nothing) With {.ForzarCambioPassword = True}, Mensaje = ""
        ' With no stored password, an empty old password is accepted and the new one becomes the
        ' password. ForzarCambioPassword is cleared and MiDNI becomes 1104. A second call with an
        ' empty old password now fails, because a password exists.
        Assert.True(Log.ValidarLoginNewPass("1104", "", "Nuevo2024", "PLANWEB", "", "", "ASPX_DEFAULT", Mensaje))
        Assert.False(Log.ForzarCambioPassword)
        Assert.Equal(1104, Com.MiDNI)
        Assert.False(Log.ValidarLoginNewPass("1104", "", "Otra2024", "PLANWEB", "", "", "ASPX_DEFAULT", Mensaje))
        Assert.True(Log.ValidarLogin_XDNI("1104", "Nuevo2024", "PLANWEB", "", "", True, False, Mensaje, "ASPX_DEFAULT"))
        Dim Us As New cUsuario(Com.BaseDatos)
        Assert.True(Us.LoadXDNI("1104") AndAlso Not Us.CambiarPassword)
        Com.BaseDatos.Ejecutar("UPDATE usuarios SET password = '', cambiarpassword = false WHERE dni = 1104")
    End Sub

End Class
