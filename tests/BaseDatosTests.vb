Imports _Comunes

''' <summary>The data layer on the SQL Server stand-in: reads, rolled-back and committed updates, T-SQL batches.</summary>
Public Class BaseDatosTests

    <Fact>
    Public Sub LeeFilasYDeshaceLaActualizacionCuandoSeFuerza()
        Dim Bd = NuevoComunArea().BaseDatos
        ' Parameters follow the SQL as alternating name and value arguments.
        Dim S As New cSelect_(Bd, "SELECT alias, superadministrador FROM usuarios WHERE dni = @dni", "@dni", 1002)
        Assert.False(S.EOF)
        Assert.Equal("pepe", S.Campo("alias"))
        ' Column 1 is superadministrador, which is false for pepe. Column 5 does not exist in a
        ' two-column result, so CampoSiExiste returns the given default "x".
        Assert.False(S.CampoBoolSiExiste(1, True))
        Assert.Equal("x", S.CampoSiExiste(5, "x"))
        ' The call reports one changed row, yet the next read still sees the old email, because
        ' the final True argument forces a rollback.
        Assert.Equal(1, Bd.EjecutarComando("UPDATE usuarios SET email = 'otro@x' WHERE dni = 1002", 30, True))
        Assert.Equal("pepe@apunte.local", New cSelect_(Bd, "SELECT email FROM usuarios WHERE dni = 1002").Campo(0))
        Assert.Equal(1, Bd.Ejecutar("UPDATE usuarios SET email = @email WHERE dni = @dni", "@email", "nuevo@x", "@dni", 1002))
        Assert.Equal("nuevo@x", New cSelect_(Bd, "SELECT email FROM usuarios WHERE dni = 1002").Campo(0))
        ' Restores the seed email so that other tests find the original value.
        Bd.Ejecutar("UPDATE usuarios SET email = 'pepe@apunte.local' WHERE dni = 1002")
        Assert.True(New cSelect_(Bd, "SELECT email FROM usuarios WHERE dni = -1").EOF)
    End Sub

    <Fact>
    Public Sub LoteTSqlConSalida_DevuelveSuValor()
        Dim Bd = NuevoComunArea().BaseDatos
        ' The batch has no semicolons, so it relies on Split starting a new statement at DECLARE,
        ' EXEC and SELECT.
        Dim S As New cSelect_(Bd, "DECLARE @U AS VARCHAR(MAX) EXEC dbo.PC_QUERYSTRING2URL 2,'inicio=1', @U OUTPUT SELECT @U ")
        Assert.Equal("WFVacia.aspx", S.Campo(0))
        ' TOP 1 inside the subquery becomes a LIMIT placed before its closing parenthesis, and
        ' ISNULL becomes COALESCE.
        S = New cSelect_(Bd, "DECLARE @CONTRATO AS INT; SET @CONTRATO=(SELECT TOP 1 CONTRATO FROM VIEW_MASTER WHERE ALIAS ='pepe'); SELECT ISNULL(dbo.PRER_ESEXTERNO(@CONTRATO),1);")
        Assert.Equal(1, CInt(S.Campo(0)))
        Dim Escalar As Object = Nothing
        Assert.True(Bd.EjecutarEscalar("SELECT COUNT(*) FROM usuarios WHERE dni <= 1003", Escalar, 10, False))
        Assert.Equal(3, CInt(Escalar))
        ' A failing query makes EjecutarEscalar return False instead of throwing.
        Assert.False(Bd.EjecutarEscalar("SELECT * FROM tabla_que_no_existe", Escalar, 10, False))
    End Sub

    <Fact>
    Public Sub DatasetConVariosResultados_YRollbackForzado()
        Dim Bd = NuevoComunArea().BaseDatos
        Dim D As New cSelectDataset_
        D.ForzarRollback = True
        ' Three statements give two tables, because the UPDATE returns no rows. Because of the
        ' forced rollback, area 1 keeps its name afterwards.
        D.OpenDataset(Bd, "UPDATE areas SET nombre = 'X' WHERE id = 1; SELECT id, nombre FROM areas ORDER BY id; SELECT COUNT(*) FROM usuarios", 30)
        Assert.Equal(2, D.Dataset.Tables.Count)
        Assert.Equal("X", D.Dataset.Tables(0).Rows(0)("nombre"))
        Assert.True(D.ContieneAlgunResultado())
        Assert.Equal("Dirección", New cSelect_(Bd, "SELECT nombre FROM areas WHERE id = 1").Campo(0))
    End Sub

End Class
