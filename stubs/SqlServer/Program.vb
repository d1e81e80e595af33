' SqlServer: a stand-in for SQL Server, for this project's tests and runs only.
' It listens on 127.0.0.1, speaks the part of TDS 7.4 (MS-TDS) that Mono's System.Data.SqlClient
' uses (PRELOGIN without encryption, LOGIN7, SQL batch, RPC sp_executesql and RPC by procedure name,
' transaction manager requests) and hands every statement to PostgreSQL through Npgsql, rewriting
' the T-SQL the project sends (brackets, TOP, @variables, ISNULL, GETDATE, LIKE, dbo., N'..', DECLARE/SET/
' EXEC ... OUTPUT batches). A stored procedure is a PostgreSQL function of the same lower-case name
' whose INOUT parameters are the procedure's OUTPUT parameters, in the same positions.
' Settings (App.config appSettings, or command line): Port (default 1433, or first argument),
' Postgres (Npgsql connection string; its Database is replaced by the login's Initial Catalog).
Imports System.Configuration
Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Numerics
Imports System.Text
Imports System.Threading
Imports Npgsql
Imports NpgsqlTypes

Module Program
    Public PgConexion As String

    Sub Main(args As String())
        Dim port As Integer = 1433
        Dim s = ConfigurationManager.AppSettings("Port")
        If Not String.IsNullOrEmpty(s) Then port = Integer.Parse(s)
        PgConexion = If(ConfigurationManager.AppSettings("Postgres"), "Host=127.0.0.1;Port=5432;Username=apunte;Password=apunte")
        For Each a In args
            If a.Contains("=") Then PgConexion = a Else port = Integer.Parse(a)
        Next
        Dim l As New TcpListener(IPAddress.Loopback, port)
        l.Start()
        Console.WriteLine("SqlServer stand-in listening on 127.0.0.1:" & port)
        Do
            Dim c = l.AcceptTcpClient()
            Dim t As New Thread(Sub() Call New Sesion(c).Run())
            t.IsBackground = True
            t.Start()
        Loop
    End Sub
End Module

' ---------------------------------------------------------------- values and their TDS form
Public Enum Kind
    Int4
    Int8
    Bit
    Flt
    Dec
    Dt2
    Str
    Bin
End Enum

Public Class Var
    Public Value As Object = DBNull.Value
    Public Tipo As NpgsqlDbType = NpgsqlDbType.Unknown
    Public Sub New(v As Object, t As NpgsqlDbType)
        Value = If(v, DBNull.Value) : Tipo = t
    End Sub
End Class

Public Class PgResult
    Public Names As New List(Of String), Kinds As New List(Of Kind), Scales As New List(Of Byte)
    Public Rows As New List(Of Object())
    Public HasFields As Boolean, IsVoid As Boolean, Affected As Integer = -1
End Class

' Writer of a TDS token stream; the whole reply is buffered and then cut into packets.
Public Class Tds
    Public ms As New MemoryStream, w As BinaryWriter
    Private lastDone As Long = -1
    Public Shared ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}
    Public Sub New()
        w = New BinaryWriter(ms, Encoding.Unicode)
    End Sub
    Public Sub B(x As Integer)
        w.Write(CByte(x And &HFF))
    End Sub
    Public Sub U16(x As Integer)
        w.Write(CUShort(x And &HFFFF))
    End Sub
    Public Sub BVar(s As String)
        B(s.Length) : w.Write(Encoding.Unicode.GetBytes(s))
    End Sub
    Public Sub Done(token As Integer, status As Integer, cmd As Integer, count As Long)
        B(token) : lastDone = ms.Position : U16(status Or 1) : U16(cmd) : w.Write(count)
    End Sub
    ' Ends the reply: the last DONE loses its MORE bit, or a final DONE is added.
    Public Function Finish(token As Integer) As Byte()
        If lastDone >= 0 AndAlso lastDone = ms.Length - 12 Then
            Dim a = ms.ToArray() : a(lastDone) = CByte(a(lastDone) And &HFE) : Return a
        End If
        Done(token, 0, 0, 0) : Return Finish(token)
    End Function
    Public Sub EnvChange(tipo As Integer, nuevo As String, viejo As String)
        B(&HE3) : U16(3 + 2 * (nuevo.Length + viejo.Length)) : B(tipo) : BVar(nuevo) : BVar(viejo)
    End Sub
    Public Sub EnvBytes(tipo As Integer, nuevo As Byte(), viejo As Byte())
        B(&HE3) : U16(3 + nuevo.Length + viejo.Length) : B(tipo)
        B(nuevo.Length) : w.Write(nuevo) : B(viejo.Length) : w.Write(viejo)
    End Sub
    Public Sub [Error](msg As String)
        If msg.Length > 4000 Then msg = msg.Substring(0, 4000)
        B(&HAA) : U16(4 + 1 + 1 + 2 + 2 * msg.Length + 1 + 1 + 4)
        w.Write(50000) : B(1) : B(16) : U16(msg.Length) : w.Write(Encoding.Unicode.GetBytes(msg))
        BVar("") : BVar("") : w.Write(1)
    End Sub

    Public Shared Function KindOf(t As Type) As Kind
        If t Is GetType(Integer) OrElse t Is GetType(Short) OrElse t Is GetType(Byte) OrElse t Is GetType(SByte) Then Return Kind.Int4
        If t Is GetType(Long) Then Return Kind.Int8
        If t Is GetType(Boolean) Then Return Kind.Bit
        If t Is GetType(Double) OrElse t Is GetType(Single) Then Return Kind.Flt
        If t Is GetType(Decimal) Then Return Kind.Dec
        If t Is GetType(DateTime) Then Return Kind.Dt2
        If t Is GetType(Byte()) Then Return Kind.Bin
        Return Kind.Str
    End Function

    Public Sub TypeInfo(k As Kind, scale As Byte)
        Select Case k
            Case Kind.Int4 : B(&H26) : B(4)
            Case Kind.Int8 : B(&H26) : B(8)
            Case Kind.Bit : B(&H68) : B(1)
            Case Kind.Flt : B(&H6D) : B(8)
            ' Decimal columns are always declared with precision 38 whatever the column's real
            ' precision, whereas SQL Server sends the declared precision.
            Case Kind.Dec : B(&H6A) : B(17) : B(38) : B(scale)
            Case Kind.Dt2 : B(&H2A) : B(7)
            ' Every string column is described as nvarchar(max), whereas SQL Server describes the
            ' column's declared type and length.
            Case Kind.Str : B(&HE7) : U16(&HFFFF) : w.Write(Collation)
            Case Kind.Bin : B(&HA5) : U16(&HFFFF)
        End Select
    End Sub

    Public Sub Value(k As Kind, scale As Byte, v As Object)
        Dim nulo = v Is Nothing OrElse TypeOf v Is DBNull
        If nulo Then
            If k = Kind.Str OrElse k = Kind.Bin Then w.Write(&HFFFFFFFFFFFFFFFFUL) Else B(0)
            Return
        End If
        Select Case k
            Case Kind.Int4 : B(4) : w.Write(Convert.ToInt32(v))
            Case Kind.Int8 : B(8) : w.Write(Convert.ToInt64(v))
            Case Kind.Bit : B(1) : B(If(Convert.ToBoolean(v), 1, 0))
            Case Kind.Flt : B(8) : w.Write(Convert.ToDouble(v))
            Case Kind.Dec
                Dim bits = Decimal.GetBits(CDec(v))
                Dim own = (bits(3) >> 16) And &HFF
                Dim raw(12) As Byte
                For i = 0 To 2 : BitConverter.GetBytes(bits(i)).CopyTo(raw, i * 4) : Next
                Dim mag As New BigInteger(raw)
                If own < scale Then mag *= BigInteger.Pow(10, scale - own) Else If own > scale Then mag /= BigInteger.Pow(10, own - scale)
                Dim mb = mag.ToByteArray()
                Dim o(15) As Byte
                Array.Copy(mb, o, Math.Min(16, mb.Length))
                B(17) : B(If(bits(3) < 0, 0, 1)) : w.Write(o)
            Case Kind.Dt2
                Dim t = CDate(v).Ticks
                Dim dias = t \ TimeSpan.TicksPerDay, hora = t Mod TimeSpan.TicksPerDay
                B(8) : w.Write(BitConverter.GetBytes(hora), 0, 5) : w.Write(BitConverter.GetBytes(CInt(dias)), 0, 3)
            Case Kind.Str, Kind.Bin
                Dim data As Byte() = If(k = Kind.Bin, CType(v, Byte()), Encoding.Unicode.GetBytes(Texto(v)))
                w.Write(CLng(data.Length))
                If data.Length > 0 Then w.Write(data.Length) : w.Write(data)
                w.Write(0)
        End Select
    End Sub

    Public Shared Function Texto(v As Object) As String
        If TypeOf v Is IFormattable Then Return CType(v, IFormattable).ToString(Nothing, CultureInfo.InvariantCulture)
        Return v.ToString()
    End Function

    Public Sub ResultSet(r As PgResult)
        B(&H81) : U16(r.Names.Count)
        For i = 0 To r.Names.Count - 1
            w.Write(0) : U16(1) : TypeInfo(r.Kinds(i), r.Scales(i))
            BVar(If(r.Names(i).Length > 128, r.Names(i).Substring(0, 128), r.Names(i)))
        Next
        For Each row In r.Rows
            B(&HD1)
            For i = 0 To row.Length - 1 : Value(r.Kinds(i), r.Scales(i), row(i)) : Next
        Next
    End Sub

    Public Sub ReturnValue(ordinal As Integer, name As String, v As Var)
        Dim k = If(TypeOf v.Value Is DBNull, KindOfPg(v.Tipo), KindOf(v.Value.GetType()))
        Dim scale As Byte = 0
        If k = Kind.Dec AndAlso Not TypeOf v.Value Is DBNull Then scale = CByte((Decimal.GetBits(CDec(v.Value))(3) >> 16) And &HFF)
        B(&HAC) : U16(ordinal) : BVar(name) : B(1) : w.Write(0) : U16(1) : TypeInfo(k, scale) : Value(k, scale, v.Value)
    End Sub

    Public Shared Function KindOfPg(t As NpgsqlDbType) As Kind
        Select Case t
            Case NpgsqlDbType.Integer, NpgsqlDbType.Smallint : Return Kind.Int4
            Case NpgsqlDbType.Bigint : Return Kind.Int8
            Case NpgsqlDbType.Boolean : Return Kind.Bit
            Case NpgsqlDbType.Double, NpgsqlDbType.Real : Return Kind.Flt
            Case NpgsqlDbType.Numeric : Return Kind.Dec
            Case NpgsqlDbType.Timestamp, NpgsqlDbType.Date : Return Kind.Dt2
            Case NpgsqlDbType.Bytea : Return Kind.Bin
        End Select
        Return Kind.Str
    End Function
End Class

' ---------------------------------------------------------------- request payload reader
Public Class Lector
    Public d As Byte(), p As Integer
    Public Shared ReadOnly Ansi As Encoding = AnsiEncoding()
    Public Sub New(data As Byte())
        d = data
    End Sub
    Private Shared Function AnsiEncoding() As Encoding
        Try
            Return Encoding.GetEncoding(1252)
        Catch
            Return Encoding.GetEncoding(28591)
        End Try
    End Function
    Public Function U8() As Integer
        p += 1 : Return d(p - 1)
    End Function
    Public Function U16() As Integer
        p += 2 : Return BitConverter.ToUInt16(d, p - 2)
    End Function
    Public Function I32() As Integer
        p += 4 : Return BitConverter.ToInt32(d, p - 4)
    End Function
    Public Function Bytes(n As Integer) As Byte()
        Dim r(n - 1) As Byte
        Array.Copy(d, p, r, 0, n) : p += n : Return r
    End Function
    Public Function Uni(chars As Integer) As String
        p += chars * 2 : Return Encoding.Unicode.GetString(d, p - chars * 2, chars * 2)
    End Function
    Public Function LeN(n As Integer) As Long
        Dim r As Long = 0
        For i = n - 1 To 0 Step -1 : r = (r << 8) Or d(p + i) : Next
        p += n : Return r
    End Function
    Public Sub SkipAllHeaders()
        p = BitConverter.ToInt32(d, p) + p
    End Sub

    ' One RPC parameter value: TYPE_INFO then the value. Returns the value and its PostgreSQL type.
    Public Function Valor(ByRef tipo As NpgsqlDbType) As Object
        Dim t = U8()
        Select Case t
            Case &H26 ' INTN
                Dim max = U8(), n = U8()
                tipo = If(max = 8, NpgsqlDbType.Bigint, If(max = 4, NpgsqlDbType.Integer, NpgsqlDbType.Smallint))
                If n = 0 Then Return DBNull.Value
                Dim v = LeN(n)
                Select Case n
                    Case 1 : Return CShort(v)
                    Case 2 : Return CShort(If(v > 32767, v - 65536, v))
                    Case 4 : Return CInt(If(v > Integer.MaxValue, v - 4294967296L, v))
                    Case Else : Return v
                End Select
            Case &H68 ' BITN
                U8() : tipo = NpgsqlDbType.Boolean
                If U8() = 0 Then Return DBNull.Value
                Return U8() <> 0
            Case &H6D ' FLTN
                U8() : Dim n = U8() : tipo = NpgsqlDbType.Double
                If n = 0 Then Return DBNull.Value
                If n = 4 Then Return CDbl(BitConverter.ToSingle(Bytes(4), 0))
                Return BitConverter.ToDouble(Bytes(8), 0)
            Case &H6E ' MONEYN
                U8() : Dim n = U8() : tipo = NpgsqlDbType.Numeric
                If n = 0 Then Return DBNull.Value
                If n = 4 Then Return CDec(I32()) / 10000D
                Dim hi As Long = I32(), lo As Long = CUInt(I32() And &HFFFFFFFFL)
                Return CDec((hi << 32) Or lo) / 10000D
            Case &H6A, &H6C ' DECIMALN / NUMERICN
                U8() : U8() : Dim scale = U8() : Dim n = U8() : tipo = NpgsqlDbType.Numeric
                If n = 0 Then Return DBNull.Value
                Dim sign = U8()
                Dim m(15) As Byte
                Array.Copy(Bytes(n - 1), m, n - 1)
                Return New Decimal(BitConverter.ToInt32(m, 0), BitConverter.ToInt32(m, 4), BitConverter.ToInt32(m, 8), sign = 0, CByte(scale))
            Case &H6F ' DATETIMN
                U8() : Dim n = U8() : tipo = NpgsqlDbType.Timestamp
                If n = 0 Then Return DBNull.Value
                If n = 4 Then
                    Dim dd = U16(), mm = U16()
                    Return New DateTime(1900, 1, 1).AddDays(dd).AddMinutes(mm)
                End If
                Dim dias = I32(), t300 = CLng(CUInt(I32() And &HFFFFFFFFL))
                Return New DateTime(1900, 1, 1).AddDays(dias).AddTicks(t300 * 100000L \ 3)
            Case &H28 ' DATEN
                tipo = NpgsqlDbType.Timestamp
                If U8() = 0 Then Return DBNull.Value
                Return New DateTime(LeN(3) * TimeSpan.TicksPerDay)
            Case &H29, &H2A, &H2B ' TIMEN, DATETIME2N, DATETIMEOFFSETN
                Dim scale = U8(), n = U8()
                tipo = If(t = &H29, NpgsqlDbType.Time, NpgsqlDbType.Timestamp)
                If n = 0 Then Return DBNull.Value
                Dim tl = If(t = &H29, n, If(t = &H2A, n - 3, n - 5))
                Dim ticks = LeN(tl) * CLng(Math.Pow(10, 7 - scale))
                If t = &H29 Then Return New TimeSpan(ticks)
                Dim dt = New DateTime(LeN(3) * TimeSpan.TicksPerDay + ticks)
                If t = &H2B Then U16() : Return DateTime.SpecifyKind(dt, DateTimeKind.Utc).ToLocalTime()
                Return dt
            Case &H24 ' GUID
                U8() : Dim n = U8() : tipo = NpgsqlDbType.Uuid
                If n = 0 Then Return DBNull.Value
                Return New Guid(Bytes(16))
            Case &HE7, &HEF, &HA7, &HAF, &HA5, &HAD ' (N)(VAR)CHAR, (VAR)BINARY
                Dim max = U16()
                Dim bin = (t = &HA5 OrElse t = &HAD)
                If Not bin Then p += 5
                Dim data As Byte()
                If max = &HFFFF Then
                    data = Plp()
                Else
                    Dim n = U16()
                    data = If(n = &HFFFF, Nothing, Bytes(n))
                End If
                Return Decode(t, data, tipo)
            Case &H22, &H23, &H63 ' IMAGE, TEXT, NTEXT
                I32()
                If t <> &H22 Then p += 5
                Dim n = I32()
                Return Decode(t, If(n = -1, Nothing, Bytes(n)), tipo)
        End Select
        Throw New NotSupportedException("TDS type 0x" & t.ToString("X2") & " not supported by the stand-in")
    End Function

    Private Function Plp() As Byte()
        Dim total = BitConverter.ToUInt64(d, p) : p += 8
        If total = &HFFFFFFFFFFFFFFFFUL Then Return Nothing
        Dim ms As New MemoryStream
        Do
            Dim n = I32()
            If n = 0 Then Exit Do
            ms.Write(d, p, n) : p += n
        Loop
        Return ms.ToArray()
    End Function

    Private Function Decode(t As Integer, data As Byte(), ByRef tipo As NpgsqlDbType) As Object
        If t = &HA5 OrElse t = &HAD OrElse t = &H22 Then
            tipo = NpgsqlDbType.Bytea
            Return If(data, DBNull.Value)
        End If
        tipo = NpgsqlDbType.Unknown ' strings: PostgreSQL infers the type from the context, as SQL Server converts
        If data Is Nothing Then Return DBNull.Value
        If t = &HE7 OrElse t = &HEF OrElse t = &H63 Then Return Encoding.Unicode.GetString(data)
        Return Ansi.GetString(data)
    End Function
End Class

' ---------------------------------------------------------------- one client connection
Public Class Sesion
    Private cli As TcpClient, s As NetworkStream
    Private pg As NpgsqlConnection
    Private packetSize As Integer = 4096, packetId As Integer
    Private inTx As Boolean, txId As Long, saves As New List(Of String)
    Private Shared txCounter As Long

    Public Sub New(c As TcpClient)
        cli = c : s = c.GetStream()
    End Sub

    Public Sub Run()
        Try
            Do
                Dim tipo As Integer, status As Integer
                Dim msg = ReadMessage(tipo, status)
                If msg Is Nothing Then Exit Do
                Select Case tipo
                    Case &H12 : PreLogin()
                    Case &H10 : Login(msg)
                    ' An attention packet is only answered with a DONE carrying the attention
                    ' flag. Since each request is handled to the end before the next packet is
                    ' read, nothing is ever cancelled, unlike SQL Server, which stops the running
                    ' request.
                    Case &H6 : Dim w As New Tds : w.Done(&HFD, &H20, 0, 0) : Send(w.Finish(&HFD))
                    Case Else
                        Dim w As New Tds
                        ' A connection reset here only rolls back an open transaction. SQL Server
                        ' also resets session state such as SET options and temporary tables.
                        If (status And &H18) <> 0 Then ' RESETCONNECTION: roll back what the previous user left
                            If inTx Then Pg1("ROLLBACK") : inTx = False : saves.Clear()
                            w.EnvBytes(18, {}, {})
                        End If
                        Dim final = &HFD
                        Select Case tipo
                            Case &H1 : Batch(New Lector(msg), w)
                            Case &H3 : final = Rpc(New Lector(msg), w)
                            Case &HE : Tm(New Lector(msg), w)
                        End Select
                        Send(w.Finish(final))
                End Select
            Loop
        Catch ex As IOException
        Catch ex As Exception
            Console.Error.WriteLine("session: " & ex.ToString())
        Finally
            Try
                If pg IsNot Nothing Then pg.Dispose()
            Catch
            End Try
            cli.Close()
        End Try
    End Sub

    Private Function ReadFull(n As Integer) As Byte()
        Dim b(n - 1) As Byte, got = 0
        While got < n
            Dim r = s.Read(b, got, n - got)
            If r <= 0 Then Return Nothing
            got += r
        End While
        Return b
    End Function

    Private Function ReadMessage(ByRef tipo As Integer, ByRef status As Integer) As Byte()
        Dim ms As New MemoryStream, first = True
        Do
            Dim h = ReadFull(8)
            If h Is Nothing Then Return Nothing
            Dim len = (CInt(h(2)) << 8) Or h(3)
            Dim body = ReadFull(len - 8)
            If body Is Nothing Then Return Nothing
            If first Then tipo = h(0) : status = h(1) : first = False
            ms.Write(body, 0, body.Length)
            If (h(1) And 1) <> 0 Then Return ms.ToArray()
        Loop
    End Function

    Private Sub Send(data As Byte(), Optional tipo As Byte = 4)
        Dim max = packetSize - 8, off = 0
        Do
            Dim n = Math.Min(max, data.Length - off)
            Dim h As Byte() = {tipo, CByte(If(off + n >= data.Length, 1, 0)), CByte((n + 8) >> 8), CByte((n + 8) And &HFF), 0, 51, CByte(packetId And &HFF), 0}
            packetId += 1
            s.Write(h, 0, 8) : s.Write(data, off, n)
            off += n
        Loop While off < data.Length
        s.Flush()
    End Sub

    ''' <summary>
    ''' Encryption is always answered as not supported and the client's PRELOGIN options are not
    ''' read, whereas SQL Server can negotiate TLS.
    ''' </summary>
    Private Sub PreLogin()
        ' VERSION, ENCRYPTION (2 = not supported), INSTOPT, THREADID, MARS, terminator
        Dim opts As Byte()() = {New Byte() {15, 0, 7, &HD0, 0, 0}, New Byte() {2}, New Byte() {0}, New Byte() {}, New Byte() {0}}
        Dim ms As New MemoryStream, off = opts.Length * 5 + 1
        For i = 0 To opts.Length - 1
            ms.Write({CByte(i), CByte(off >> 8), CByte(off And &HFF), 0, CByte(opts(i).Length)}, 0, 5)
            off += opts(i).Length
        Next
        ms.WriteByte(&HFF)
        For Each o In opts : ms.Write(o, 0, o.Length) : Next
        Send(ms.ToArray())
    End Sub

    ''' <summary>
    ''' Only the database name is taken from LOGIN7. The user name and password are never read or
    ''' checked, and every login reaches PostgreSQL with the configured credentials, whereas SQL
    ''' Server authenticates each login.
    ''' </summary>
    Private Sub Login(msg As Byte())
        Dim r As New Lector(msg)
        Dim size = BitConverter.ToInt32(msg, 8)
        r.p = BitConverter.ToUInt16(msg, 68)
        Dim db = r.Uni(BitConverter.ToUInt16(msg, 70))
        Dim w As New Tds
        Try
            Dim csb As New NpgsqlConnectionStringBuilder(PgConexion)
            If db <> "" Then csb.Database = db.ToLowerInvariant()
            pg = New NpgsqlConnection(csb.ConnectionString)
            pg.Open()
        Catch ex As Exception
            w.Error("Login failed: " & ex.Message) : w.Done(&HFD, 2, 0, 0) : Send(w.Finish(&HFD))
            Return
        End Try
        If size >= 512 AndAlso size <= 32767 Then packetSize = size
        w.EnvChange(1, If(db = "", pg.Database, db), "master")
        w.EnvBytes(7, Tds.Collation, {})
        Dim prog = "Microsoft SQL Server"
        w.B(&HAD) : w.U16(1 + 4 + 1 + 2 * prog.Length + 4) : w.B(1)
        w.w.Write(New Byte() {&H74, 0, 0, 4}) : w.BVar(prog) : w.w.Write(New Byte() {15, 0, 7, &HD0})
        w.EnvChange(4, packetSize.ToString(), "4096")
        w.Done(&HFD, 0, 0, 0)
        Send(w.Finish(&HFD))
    End Sub

    ' ------------------------------------------------------------ transactions
    Private Sub Tm(r As Lector, w As Tds)
        r.SkipAllHeaders()
        Dim req = r.U16()
        Dim name = ""
        Try
            Select Case req
                Case 5 ' begin
                    r.U8() : If r.p < r.d.Length Then name = r.Uni(r.U8())
                    Pg1("BEGIN") : inTx = True : saves.Clear()
                    txId = Interlocked.Increment(txCounter)
                    w.EnvBytes(8, BitConverter.GetBytes(txId), {})
                Case 7, 8 ' commit, rollback
                    name = r.Uni(r.U8())
                    If req = 8 AndAlso name <> "" AndAlso saves.Contains(name) Then
                        Pg1("ROLLBACK TO SAVEPOINT " & Ident(name))
                    ElseIf inTx Then
                        Pg1(If(req = 7, "COMMIT", "ROLLBACK")) : inTx = False : saves.Clear()
                        w.EnvBytes(If(req = 7, 9, 10), {}, BitConverter.GetBytes(txId))
                    End If
                Case 9 ' save
                    name = r.Uni(r.U8())
                    Pg1("SAVEPOINT " & Ident(name)) : saves.Add(name)
            End Select
            w.Done(&HFD, 0, 0, 0)
        Catch ex As Exception
            w.Error(ex.Message) : w.Done(&HFD, 2, 0, 0)
        End Try
    End Sub

    Private Shared Function Ident(n As String) As String
        Return """" & n.ToLowerInvariant().Replace("""", """""") & """"
    End Function

    Private Sub Pg1(sql As String)
        Using c As New NpgsqlCommand(sql, pg) : c.ExecuteNonQuery() : End Using
    End Sub

    ' ------------------------------------------------------------ requests
    Private Sub Batch(r As Lector, w As Tds)
        r.SkipAllHeaders()
        Dim sql = r.Uni((r.d.Length - r.p) \ 2)
        Try
            Exec(sql, New Dictionary(Of String, Var)(StringComparer.OrdinalIgnoreCase), w, &HFD)
        Catch ex As Exception
            Fail(ex, sql, w, &HFD)
        End Try
    End Sub

    Private Sub Fail(ex As Exception, sql As String, w As Tds, token As Integer)
        Dim m = If(TypeOf ex Is PostgresException, CType(ex, PostgresException).MessageText, ex.Message)
        Console.Error.WriteLine("error: " & m & " | " & sql)
        w.Error(m) : w.Done(token, 2, 0, 0)
    End Sub

    Private Function Rpc(r As Lector, w As Tds) As Integer
        r.SkipAllHeaders()
        Dim n = r.U16(), proc As String
        If n = &HFFFF Then
            Dim id = r.U16() : proc = If(id = 10, "sp_executesql", "sp_" & id)
        Else
            proc = r.Uni(n)
        End If
        r.U16()
        Dim names As New List(Of String), outs As New List(Of Boolean), vals As New List(Of Var)
        Dim sql = proc
        Try
            While r.p < r.d.Length
                Dim nm = r.Uni(r.U8()), st = r.U8(), tipo As NpgsqlDbType
                Dim v = r.Valor(tipo)
                If (st And 2) <> 0 Then Continue While ' default value: left out
                If nm = "" Then nm = "@p" & names.Count
                If Not nm.StartsWith("@") Then nm = "@" & nm
                names.Add(nm) : outs.Add((st And 1) <> 0) : vals.Add(New Var(v, tipo))
            End While
            Dim vars As New Dictionary(Of String, Var)(StringComparer.OrdinalIgnoreCase)
            Dim first = 0
            If proc.ToLowerInvariant() = "sp_executesql" Then
                sql = CStr(vals(0).Value) : first = If(vals.Count > 1, 2, 1)
            End If
            For i = first To vals.Count - 1 : vars(names(i).Substring(1).ToLowerInvariant()) = vals(i) : Next
            If first > 0 Then
                Exec(sql, vars, w, &HFF)
            Else
                Dim args As New List(Of String), outVars As New List(Of String)
                For i = 0 To names.Count - 1
                    args.Add("@" & names(i).Substring(1).ToLowerInvariant())
                    If outs(i) Then outVars.Add(names(i).Substring(1))
                Next
                CallProc(ProcName(proc), args, outVars, vars, New HashSet(Of String)(vars.Keys, StringComparer.OrdinalIgnoreCase), w, &HFF)
                ' The return status is always 0, whereas SQL Server sends the value of the
                ' procedure's RETURN.
                w.B(&H79) : w.w.Write(0) ' RETURNSTATUS 0
            End If
            For i = first To names.Count - 1
                If outs(i) Then w.ReturnValue(i, names(i), vars(names(i).Substring(1)))
            Next
            w.Done(&HFE, 0, 0, 0)
        Catch ex As Exception
            Fail(ex, sql, w, &HFE)
        End Try
        Return &HFE
    End Function

    Private Shared Function ProcName(n As String) As String
        Dim parts = n.Split("."c).Select(Function(x) x.Trim("["c, "]"c, """"c)).Where(Function(x) x.ToLowerInvariant() <> "dbo" AndAlso x <> "").ToList()
        Return String.Join(".", parts.Select(Function(x) Ident(x)))
    End Function

    ' Calls a procedure: SELECT * FROM f(args). Output variables take the row's columns, in order;
    ' without outputs the rows are a result set.
    Private Sub CallProc(name As String, args As List(Of String), outVars As List(Of String), vars As Dictionary(Of String, Var), used As HashSet(Of String), w As Tds, doneTok As Integer)
        Dim res = RunPg("SELECT * FROM " & name & "(" & String.Join(", ", args) & ")", used, vars)
        If outVars.Count > 0 Then
            For k = 0 To outVars.Count - 1
                Dim v = vars(outVars(k))
                v.Value = Coerce(If(res.Rows.Count > 0 AndAlso k < res.Names.Count, res.Rows(0)(k), DBNull.Value), v.Tipo)
            Next
        ElseIf Not res.IsVoid Then
            w.ResultSet(res) : w.Done(doneTok, &H10, &HC1, res.Rows.Count)
        End If
    End Sub

    ' Runs one rewritten statement on PostgreSQL; inside a transaction a savepoint keeps a failed
    ' statement from spoiling the transaction.
    Private Function RunPg(sql As String, used As HashSet(Of String), vars As Dictionary(Of String, Var)) As PgResult
        Dim res As New PgResult
        If inTx Then Pg1("SAVEPOINT tds_stmt")
        Try
            Using c As New NpgsqlCommand(sql, pg)
                For Each u In used
                    Dim v = vars(u)
                    c.Parameters.Add(New NpgsqlParameter(u.ToLowerInvariant(), v.Tipo) With {.Value = v.Value})
                Next
                Using rd = c.ExecuteReader()
                    res.HasFields = rd.FieldCount > 0
                    If res.HasFields Then
                        res.IsVoid = rd.FieldCount = 1 AndAlso rd.GetDataTypeName(0) = "void"
                        While rd.Read()
                            Dim row(rd.FieldCount - 1) As Object
                            rd.GetValues(row)
                            res.Rows.Add(row)
                        End While
                        For i = 0 To rd.FieldCount - 1
                            res.Names.Add(rd.GetName(i))
                            Dim k = Tds.KindOf(rd.GetFieldType(i)), sc As Integer = 0
                            If k = Kind.Dec Then
                                Dim tn = rd.GetDataTypeName(i), comma = tn.IndexOf(","c)
                                If comma > 0 Then
                                    sc = Integer.Parse(tn.Substring(comma + 1).Trim(" "c, ")"c))
                                Else
                                    For Each row In res.Rows
                                        If TypeOf row(i) Is Decimal Then sc = Math.Max(sc, (Decimal.GetBits(CDec(row(i)))(3) >> 16) And &HFF)
                                    Next
                                End If
                            End If
                            res.Kinds.Add(k) : res.Scales.Add(CByte(Math.Min(sc, 28)))
                        Next
                    End If
                    rd.Close()
                    res.Affected = rd.RecordsAffected
                End Using
            End Using
            If inTx Then Pg1("RELEASE SAVEPOINT tds_stmt")
        Catch
            If inTx Then Pg1("ROLLBACK TO SAVEPOINT tds_stmt")
            Throw
        End Try
        Return res
    End Function

    Private Function Scalar(sql As String, used As HashSet(Of String), vars As Dictionary(Of String, Var)) As Object
        Dim r = RunPg(sql, used, vars)
        Return If(r.Rows.Count > 0, r.Rows(0)(0), DBNull.Value)
    End Function

    ' ------------------------------------------------------------ T-SQL batches
    Private Sub Exec(sql As String, vars As Dictionary(Of String, Var), w As Tds, doneTok As Integer)
        For Each st In TSql.Split(TSql.Tokenize(sql))
            Dim sig = st.Where(Function(t) t.K <> TK.Ws).ToList()
            If sig.Count = 0 Then Continue For
            Dim verb = sig(0).Up
            Dim used As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            Select Case verb
                Case "DECLARE"
                    For Each part In TSql.SplitCommas(st.Skip(st.IndexOf(sig(0)) + 1).ToList())
                        Dim ps = TSql.Sig(part), i = 1
                        If i < ps.Count AndAlso ps(i).Up = "AS" Then i += 1
                        Dim tipo = TSql.PgType(ps(i).Up)
                        Dim v As New Var(DBNull.Value, tipo)
                        vars(ps(0).V) = v
                        Dim eq = part.FindIndex(Function(t) t.T = "=")
                        If eq > 0 Then
                            v.Value = Coerce(Scalar("SELECT " & TSql.Rewrite(part.Skip(eq + 1).ToList(), vars, used), used, vars), tipo)
                        End If
                    Next
                ' Because SET NOCOUNT ON is ignored, DONE tokens still carry row counts, which SQL
                ' Server leaves out under NOCOUNT ON.
                Case "SET"
                    If sig.Count > 2 AndAlso sig(1).K = TK.Var AndAlso sig(2).T = "=" Then
                        Dim v As Var = Nothing
                        If Not vars.TryGetValue(sig(1).V, v) Then Throw New Exception("Must declare the scalar variable ""@" & sig(1).V & """.")
                        v.Value = Coerce(Scalar("SELECT " & TSql.Rewrite(st.Skip(st.IndexOf(sig(2)) + 1).ToList(), vars, used), used, vars), v.Tipo)
                    End If ' other SET options (NOCOUNT, ...) are ignored
                Case "EXEC", "EXECUTE"
                    Dim i = 1
                    If sig.Count > 2 AndAlso sig(1).K = TK.Var AndAlso sig(2).T = "=" Then i = 3 ' EXEC @ret = proc
                    Dim name = ""
                    While i < sig.Count AndAlso (sig(i).K = TK.Ident OrElse sig(i).K = TK.QIdent OrElse sig(i).T = ".")
                        name &= If(sig(i).K = TK.QIdent, "[" & sig(i).V & "]", sig(i).T) : i += 1
                    End While
                    Dim args As New List(Of String), outVars As New List(Of String)
                    Dim rest = If(i < sig.Count, st.Skip(st.IndexOf(sig(i))).ToList(), New List(Of Tok))
                    For Each a In TSql.SplitCommas(rest)
                        Dim s = TSql.Sig(a)
                        If s.Count > 2 AndAlso s(0).K = TK.Var AndAlso s(1).T = "=" Then a = a.Skip(a.IndexOf(s(1)) + 1).ToList() ' @param = value
                        If s.Count > 1 AndAlso (s.Last().Up = "OUTPUT" OrElse s.Last().Up = "OUT") Then
                            a.Remove(s.Last())
                            outVars.Add(TSql.Sig(a)(0).V)
                        End If
                        args.Add(TSql.Rewrite(a, vars, used))
                    Next
                    CallProc(ProcName(name), args, outVars, vars, used, w, doneTok)
                    ' The variable in EXEC @ret = proc always receives 0, whereas in SQL Server it
                    ' receives the procedure's return value.
                    If i > 2 AndAlso sig(2).T = "=" AndAlso vars.ContainsKey(sig(1).V) Then vars(sig(1).V).Value = Coerce(0, vars(sig(1).V).Tipo)
                Case Else
                    Dim res = RunPg(TSql.Rewrite(st, vars, used), used, vars)
                    If res.HasFields Then
                        w.ResultSet(res) : w.Done(doneTok, &H10, &HC1, res.Rows.Count)
                    ElseIf res.Affected >= 0 Then
                        w.Done(doneTok, &H10, If(verb = "INSERT", &HC3, If(verb = "DELETE", &HC4, If(verb = "UPDATE", &HC5, &HC1))), res.Affected)
                    Else
                        w.Done(doneTok, 0, 0, 0)
                    End If
            End Select
        Next
    End Sub

    ' A value assigned to a variable takes the variable's declared type.
    Private Shared Function Coerce(v As Object, t As NpgsqlDbType) As Object
        If v Is Nothing OrElse TypeOf v Is DBNull Then Return DBNull.Value
        Select Case t
            Case NpgsqlDbType.Integer : Return Convert.ToInt32(v)
            Case NpgsqlDbType.Bigint : Return Convert.ToInt64(v)
            Case NpgsqlDbType.Smallint : Return Convert.ToInt16(v)
            Case NpgsqlDbType.Boolean : Return Convert.ToBoolean(v)
            Case NpgsqlDbType.Double : Return Convert.ToDouble(v)
            Case NpgsqlDbType.Numeric : Return Convert.ToDecimal(v)
            Case NpgsqlDbType.Timestamp : Return Convert.ToDateTime(v)
            Case NpgsqlDbType.Unknown : If TypeOf v Is Byte() Then Return v Else Return Tds.Texto(v)
        End Select
        Return v
    End Function
End Class
