Imports _Comunes

Namespace _Apunte

    ''' <summary>Empleado (tabla empleados): el contrato de un usuario, su nombre e idioma.</summary>
    <Serializable>
    Public Class cEmpleado
        ''' <summary>
        ''' Used only to reach the database in Cargar.
        ''' </summary>
        Private pCom As cComunArea
        Public ReadOnly Property Contrato As Integer
        Public ReadOnly Property DNI As Integer
        Public ReadOnly Property NbAlias As String = String.Empty
        Public ReadOnly Property NombreCompleto As String = String.Empty
        Public ReadOnly Property Idioma As String = "es"
        ''' <summary>
        ''' A fresh instance per employee; Cargar never fills it.
        ''' </summary>
        Public ReadOnly Property PreferenciasDeUsuario As New cPreferenciasDeUsuario

        Public Sub New(ByVal Com As cComunArea)
            pCom = Com
        End Sub

        Private Function Cargar(ByVal Condicion As String, ByVal Valor As Integer) As Boolean
            ' The value always travels as the @valor parameter. When a DNI has several contracts,
            ' ORDER BY makes the lowest contract number the one loaded.
            Dim S As New cSelect_(pCom.BaseDatos, "SELECT e.contrato, e.dni, u.alias, e.nombre, e.apellidos, e.idioma FROM empleados e JOIN usuarios u ON u.dni = e.dni WHERE " & Condicion & " ORDER BY e.contrato", "@valor", Valor)
            If S.EOF Then Return False
            _Contrato = CInt(S.Campo("contrato"))
            _DNI = CInt(S.Campo("dni"))
            _NbAlias = CStr(S.Campo("alias"))
            ' Trim drops the joining space when either part is empty.
            _NombreCompleto = (CStr(S.Campo("nombre")) & " " & CStr(S.Campo("apellidos"))).Trim
            _Idioma = CStr(S.Campo("idioma"))
            Return True
        End Function

        Public Function LoadXContrato(ByVal Contrato As String) As Boolean
            Dim N As Integer
            ' A non-numeric contract returns False without querying; LoadXDNI below does the same.
            Return Integer.TryParse(Contrato, N) AndAlso Cargar("e.contrato = @valor", N)
        End Function

        Public Function LoadXDNI(ByVal DNI As String) As Boolean
            Dim N As Integer
            Return Integer.TryParse(DNI, N) AndAlso Cargar("e.dni = @valor", N)
        End Function
    End Class

End Namespace
