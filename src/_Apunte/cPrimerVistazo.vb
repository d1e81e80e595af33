Namespace _Apunte

    ''' <summary>Primer vistazo (WFPrimerVistazoForm.aspx) del repositorio al que pertenece un atributo.</summary>
    <Serializable>
    Public Class cPrimerVistazo
        Public ReadOnly Property IdRepositorio As String

        Public Sub New(ByVal IdRepositorio As String)
            _IdRepositorio = IdRepositorio
        End Sub
    End Class

    Partial Public Class cPrimerVistazoAtributo
        Public ReadOnly Property Id As String = String.Empty
        Public ReadOnly Property MiPrimerVistazo As cPrimerVistazo

        ''' <summary>Atributo Id del primer vistazo del repositorio IdRepositorio.</summary>
        Public Sub New(ByVal Com As cComunArea, ByVal Id As String, ByVal Nombre As String, ByVal IdRepositorio As String)
            ' Chains to the constructor that sets MiCom, which NombreTraducido needs, before the
            ' other fields are filled.
            Me.New(Com)
            _Id = Id
            Me.Nombre = Nombre
            _MiPrimerVistazo = New cPrimerVistazo(IdRepositorio)
        End Sub

        ''' <summary>
        ''' Translated through MiCom.GetWord on every access, so it follows later changes to Nombre.
        ''' </summary>
        Public ReadOnly Property NombreTraducido As String
            Get
                Return MiCom.GetWord(Nombre, Nothing)
            End Get
        End Property
    End Class

End Namespace
