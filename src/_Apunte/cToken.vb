Imports _Comunes

Namespace _Apunte

    ''' <summary>
    ''' Token de entrada (tabla tokens): el contrato al que da acceso, cómo se autentica, si ya se
    ''' usó, cuándo caduca y la página que abre (acción).
    ''' </summary>
    <Serializable>
    Public Class cToken
        Inherits cClaseBaseConCCom

        Public Enum TiposDeAutenticacion
            normal
            sso
            bakup
            TokenJusifiedBySSOinMemory
        End Enum

        Public ReadOnly Property ClaveToken As String = String.Empty
        Public ReadOnly Property Contrato As String = String.Empty
        Public ReadOnly Property Autenticar As TiposDeAutenticacion
        Public ReadOnly Property Usado As Boolean
        Public ReadOnly Property Caduca As Date?
        Public ReadOnly Property Accion As String = String.Empty

        Public Sub New(ByVal Com As cComunArea, ByVal Token As String)
            MiCom = Com
            _ClaveToken = If(Token, String.Empty)
        End Sub

        ''' <summary>Lee el token; False y el motivo en Mensaje si no existe.</summary>
        Public Function Load(ByRef Mensaje As String) As Boolean
            Dim S As New cSelect_(BaseDatos, "SELECT contrato, tipo, usado, caduca, accion FROM tokens WHERE clave = @clave", "@clave", ClaveToken)
            If S.EOF Then
                Mensaje = "¬TOKENCONTROL No Existe"
                Return False
            End If
            _Contrato = S.Campo("contrato").ToString
            [Enum].TryParse(CStr(S.Campo("tipo")), True, _Autenticar)
            _Usado = CBool(S.Campo("usado"))
            _Caduca = If(IsDBNull(S.Campo("caduca")), CType(Nothing, Date?), CDate(S.Campo("caduca")))
            _Accion = CStr(S.Campo("accion"))
            Return True
        End Function

        ''' <summary>Un token usado o caducado no vale.</summary>
        Public Function Validar(ByRef Mensaje As String) As Boolean
            If Usado Then
                Mensaje = "¬TOKENCONTROL Token usado"
                Return False
            End If
            If Caduca.HasValue AndAlso Caduca.Value < Now Then
                Mensaje = "¬TOKENCONTROL Token caducado"
                Return False
            End If
            Return True
        End Function

        Public Sub SetUsoToken()
            BaseDatos.Ejecutar("UPDATE tokens SET usado = true WHERE clave = @clave", "@clave", ClaveToken)
            _Usado = True
        End Sub

        Public Sub DeshabilitarToken()
            BaseDatos.Ejecutar("UPDATE tokens SET caduca = LOCALTIMESTAMP WHERE clave = @clave", "@clave", ClaveToken)
            _Caduca = Now
        End Sub

        ''' <summary>Abre la página del token, o la de inicio si no tiene.</summary>
        Public Function EjecutarAccionToken(ByRef Mensaje As String, ByVal Pagina As Page) As Boolean
            Dim Url = If(cUtilCadena.IsNull(Accion), MiCom.Get_ConfigValue2String("CONFIG_PAGINA_DE_INICIO", "./WFInicioForm.aspx"), Accion)
            MiCom.AniadirURLHabitualParaControlDeCredenciales(Url)
            Pagina.Response.Redirect(Url, False)
            Return True
        End Function
    End Class

    ''' <summary>Token recibido por la web (deftk.aspx, Default.aspx?tk=).</summary>
    <Serializable>
    Public Class cTokenW
        Inherits cToken

        Public Sub New(ByVal Com As cComunArea, ByVal Token As String)
            MyBase.New(Com, Token)
        End Sub

        Public ReadOnly Property UrlLogin As String
            Get
                Return "./Default.aspx?tk=" & ClaveToken
            End Get
        End Property
    End Class

End Namespace
