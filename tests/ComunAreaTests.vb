Imports _Apunte

''' <summary>Rules of the common area that every page rests on: translation and configuration.</summary>
Public Class ComunAreaTests

    <Fact>
    Public Sub GetWord_TraduceAlIdiomaDelUsuario_OSinTraduccionDaElValorPorDefecto()
        Dim Com = NuevoComunArea("en")
        ' Text after ¬ is translated, even inside a longer line. Each [%…%] piece is translated on
        ' its own.
        Assert.Equal("The session has ended", Com.GetWord("¬La sesión ha finalizado"))
        Assert.Equal("Error: The session has ended", Com.GetWord("Error: ¬La sesión ha finalizado"))
        Assert.Equal("a Continue b Close", Com.GetWord("a [%¬Continuar%] b [%¬Cerrar%]"))
        ' A line without ¬ is still translated as a whole.
        Assert.Equal("You have unread activities", Com.GetWord("Tiene actividades sin leer"))
        ' With no translation and no default, the text is returned without its ¬.
        Assert.Equal("Texto sin traducción", Com.GetWord("¬Texto sin traducción"))
        ' When a default is given and no translation exists, the default is returned, even an
        ' empty one. A Nothing key also yields the default.
        Assert.Equal("Menu fácil", Com.GetWord("¬cab.Menú Fácil", "Menu fácil"))
        Assert.Equal("", Com.GetWord("¬cab.Ayuda", String.Empty))
        Assert.Equal("def", Com.GetWord(Nothing, "def"))
    End Sub

    <Fact>
    Public Sub GetWord_IdiomaSinColumna_UsaElCastellano()
        ' A language without a translation column falls back to the Spanish text.
        Dim Com = NuevoComunArea("xx")
        Assert.Equal("La sesión ha finalizado", Com.GetWord("¬La sesión ha finalizado"))
    End Sub

    <Fact>
    Public Sub Habilitado_YValores_SegunLaConfiguracion()
        Dim Com = NuevoComunArea()
        Assert.True(Com.Habilitado("ASPX_DEFWSCONTROL"))
        ' A missing key counts as not enabled.
        Assert.False(Com.Habilitado("CONFIG_PAGINA_DE_FIN"))
        Assert.False(Com.Habilitado("CLAVE_QUE_NO_EXISTE"))
        Assert.Equal(500, Com.Get_ConfigValue2LongValue("CONFIG_DEBUG", 1))
        ' CONFIG_NOMBRE_DE_APLICACION yields the given default 7.
        Assert.Equal(7, Com.Get_ConfigValue2LongValue("CONFIG_NOMBRE_DE_APLICACION", 7))
        Assert.Equal("x", Com.Get_ConfigValue2String("CONFIG_PAGINA_DE_FIN", "x"))
        ' EsVisible is true for a missing key, unlike Habilitado.
        Assert.True(Com.EsVisible("CLAVE_QUE_NO_EXISTE"))
    End Sub

    <Fact>
    Public Sub Configuracion_DelUsuarioPrevaleceSobreLaComun()
        Dim Com = NuevoComunArea()
        Assert.Equal("es-ES", Com.Get_ConfigValue2("CONFIG_CULTURA"))
        ' Once user 1003 is loaded, that user's own culture en-GB takes precedence over the common
        ' es-ES, and GetWord follows it.
        Com.BuscarDatosGenerales_ConPersonalId_("1003")
        Assert.Equal("en-GB", Com.Get_ConfigValue2("CONFIG_CULTURA"))
        Assert.Equal("John Smith", Com.MiNombre)
        Assert.Equal(3, Com.MiContratoId)
        Assert.Equal("The session has ended", Com.GetWord("¬La sesión ha finalizado"))
    End Sub

End Class
