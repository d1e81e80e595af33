' T-SQL to PostgreSQL: tokens, statement splitting and the rewriting of each statement.
Imports System.Text
Imports NpgsqlTypes

Public Enum TK
    Ws
    Str
    NStr
    Ident
    QIdent
    Var
    Num
    Sym
End Enum

Public Class Tok
    Public K As TK, T As String, V As String ' kind, text, value (name without brackets or @)
    Public ReadOnly Property Up As String
        Get
            Return If(K = TK.Ident, T.ToUpperInvariant(), "")
        End Get
    End Property
End Class

Public Module TSql
    Private Function NameChar(c As Char) As Boolean
        Return Char.IsLetterOrDigit(c) OrElse c = "_"c OrElse c = "#"c OrElse c = "$"c OrElse c = "@"c
    End Function

    Public Function Tokenize(s As String) As List(Of Tok)
        Dim r As New List(Of Tok), i = 0
        While i < s.Length
            Dim c = s(i), j = i + 1, k As TK = TK.Sym
            If Char.IsWhiteSpace(c) Then
                While j < s.Length AndAlso Char.IsWhiteSpace(s(j)) : j += 1 : End While
                k = TK.Ws
            ElseIf c = "-"c AndAlso j < s.Length AndAlso s(j) = "-"c Then
                j = s.IndexOf(ControlChars.Lf, i) : If j < 0 Then j = s.Length
                k = TK.Ws
            ElseIf c = "/"c AndAlso j < s.Length AndAlso s(j) = "*"c Then
                j = s.IndexOf("*/", i + 2) : j = If(j < 0, s.Length, j + 2)
                k = TK.Ws
            ElseIf c = "'"c OrElse ((c = "N"c OrElse c = "n"c) AndAlso j < s.Length AndAlso s(j) = "'"c) Then
                k = If(c = "'"c, TK.Str, TK.NStr)
                If k = TK.NStr Then j += 1
                Do
                    While j < s.Length AndAlso s(j) <> "'"c : j += 1 : End While
                    j += 1
                    If j < s.Length AndAlso s(j) = "'"c Then j += 1 Else Exit Do
                Loop
            ElseIf c = "["c Then
                Do
                    While j < s.Length AndAlso s(j) <> "]"c : j += 1 : End While
                    j += 1
                    If j < s.Length AndAlso s(j) = "]"c Then j += 1 Else Exit Do
                Loop
                k = TK.QIdent
            ElseIf c = """"c Then
                j = s.IndexOf(""""c, j) + 1 : If j = 0 Then j = s.Length
                k = TK.QIdent
            ElseIf c = "$"c AndAlso System.Text.RegularExpressions.Regex.IsMatch(s.Substring(i), "^\$\w*\$") Then
                Dim tag = System.Text.RegularExpressions.Regex.Match(s.Substring(i), "^\$\w*\$").Value
                j = s.IndexOf(tag, i + tag.Length) : j = If(j < 0, s.Length, j + tag.Length)
                k = TK.Str
            ElseIf c = "@"c AndAlso j < s.Length AndAlso NameChar(s(j)) Then
                While j < s.Length AndAlso NameChar(s(j)) : j += 1 : End While
                k = TK.Var
            ElseIf Char.IsDigit(c) Then
                While j < s.Length AndAlso (Char.IsLetterOrDigit(s(j)) OrElse s(j) = "."c) : j += 1 : End While
                k = TK.Num
            ElseIf Char.IsLetter(c) OrElse c = "_"c OrElse c = "#"c Then
                While j < s.Length AndAlso NameChar(s(j)) AndAlso s(j) <> "@"c : j += 1 : End While
                k = TK.Ident
            End If
            Dim t As New Tok With {.K = k, .T = s.Substring(i, j - i)}
            Select Case k
                Case TK.QIdent : t.V = t.T.Substring(1, t.T.Length - 2).Replace("]]", "]").Replace("""""", """")
                Case TK.Var : t.V = t.T.Substring(1)
                Case Else : t.V = t.T
            End Select
            r.Add(t)
            i = j
        End While
        Return r
    End Function

    ' Splits a batch into statements: at ';' or where a new statement's keyword starts one.
    Public Function Split(toks As List(Of Tok)) As List(Of List(Of Tok))
        Dim res As New List(Of List(Of Tok)), cur As New List(Of Tok)
        Dim depth = 0, first = "", prev = "", values = False
        Dim starts = {"SELECT", "INSERT", "UPDATE", "DELETE", "DECLARE", "SET", "EXEC", "EXECUTE"}
        For Each t In toks
            Dim nuevo = False
            If t.T = "(" Then depth += 1
            If t.T = ")" Then depth -= 1
            If depth = 0 AndAlso t.T = ";" Then
                If cur.Count > 0 Then res.Add(cur)
                cur = New List(Of Tok) : first = "" : prev = "" : values = False
                Continue For
            End If
            If t.K = TK.Ws Then
                If cur.Count > 0 Then cur.Add(t)
                Continue For
            End If
            Dim up = t.Up
            If depth = 0 AndAlso first <> "" AndAlso starts.Contains(first) Then
                Select Case up
                    Case "DECLARE", "EXEC", "EXECUTE" : nuevo = True
                    Case "SET" : nuevo = first <> "UPDATE"
                    Case "SELECT" : nuevo = (first <> "INSERT" OrElse values) AndAlso Not {"UNION", "ALL", "EXCEPT", "INTERSECT"}.Contains(prev)
                    Case "INSERT", "UPDATE", "DELETE" : nuevo = Not {"FOR", "ON"}.Contains(prev)
                End Select
            End If
            If nuevo Then
                res.Add(cur) : cur = New List(Of Tok) : first = "" : values = False
            End If
            If first = "" Then first = If(up = "", "?", up)
            If depth = 0 AndAlso up = "VALUES" Then values = True
            cur.Add(t)
            prev = up
        Next
        If cur.Count > 0 Then res.Add(cur)
        Return res
    End Function

    Public Function Sig(toks As List(Of Tok)) As List(Of Tok)
        Return toks.Where(Function(t) t.K <> TK.Ws).ToList()
    End Function

    ' Splits a token list at commas outside parentheses.
    Public Function SplitCommas(toks As List(Of Tok)) As List(Of List(Of Tok))
        Dim res As New List(Of List(Of Tok)), cur As New List(Of Tok), depth = 0
        For Each t In toks
            If t.T = "(" Then depth += 1
            If t.T = ")" Then depth -= 1
            If depth = 0 AndAlso t.T = "," Then
                res.Add(cur) : cur = New List(Of Tok)
            Else
                cur.Add(t)
            End If
        Next
        If Sig(cur).Count > 0 Then res.Add(cur)
        Return res
    End Function

    Public Function PgType(t As String) As NpgsqlDbType
        Select Case t
            Case "INT", "INTEGER" : Return NpgsqlDbType.Integer
            Case "BIGINT" : Return NpgsqlDbType.Bigint
            Case "SMALLINT", "TINYINT" : Return NpgsqlDbType.Smallint
            Case "BIT" : Return NpgsqlDbType.Boolean
            Case "FLOAT", "REAL" : Return NpgsqlDbType.Double
            Case "DECIMAL", "NUMERIC", "MONEY", "SMALLMONEY" : Return NpgsqlDbType.Numeric
            ' DATE maps to a timestamp here, although SQL Server's DATE type holds no time of day.
            Case "DATETIME", "DATETIME2", "SMALLDATETIME", "DATE" : Return NpgsqlDbType.Timestamp
            Case "VARBINARY", "BINARY", "IMAGE" : Return NpgsqlDbType.Bytea
            Case "UNIQUEIDENTIFIER" : Return NpgsqlDbType.Uuid
        End Select
        Return NpgsqlDbType.Unknown
    End Function

    Private Function NextSig(toks As List(Of Tok), i As Integer) As Integer
        i += 1
        While i < toks.Count AndAlso toks(i).K = TK.Ws : i += 1 : End While
        Return i
    End Function

    ' Rewrites one statement into PostgreSQL; adds the variables it uses to 'used'.
    Public Function Rewrite(toks As List(Of Tok), vars As Dictionary(Of String, Var), used As HashSet(Of String)) As String
        Dim sb As New StringBuilder, depth = 0, prev = ""
        Dim limits As New Stack(Of KeyValuePair(Of Integer, String))
        Dim i = 0
        While i < toks.Count
            Dim t = toks(i), n = NextSig(toks, i)
            Dim nt = If(n < toks.Count, toks(n), Nothing)
            Select Case t.K
                Case TK.Ws : sb.Append(" ")
                Case TK.NStr : sb.Append(t.T.Substring(1))
                Case TK.QIdent, TK.Ident
                    Dim up = t.V.ToUpperInvariant()
                    If up = "DBO" AndAlso nt IsNot Nothing AndAlso nt.T = "." Then
                        i = n + 1 : Continue While
                    ElseIf t.K = TK.QIdent Then
                        sb.Append("""").Append(t.V.ToLowerInvariant().Replace("""", """""")).Append("""")
                    ElseIf up = "TOP" AndAlso (prev = "SELECT" OrElse prev = "DISTINCT") AndAlso nt IsNot Nothing Then
                        Dim e = n
                        If nt.T = "(" Then
                            Dim d = 0
                            Do
                                If toks(e).T = "(" Then d += 1
                                If toks(e).T = ")" Then d -= 1
                                e += 1
                            Loop While d > 0 AndAlso e < toks.Count
                        Else
                            e = n + 1
                        End If
                        limits.Push(New KeyValuePair(Of Integer, String)(depth, " LIMIT " & Rewrite(toks.GetRange(n, e - n), vars, used)))
                        i = e
                        Dim pn = NextSig(toks, i - 1)
                        ' PERCENT is skipped and the number is kept as a plain row count, so TOP
                        ' 10 PERCENT becomes LIMIT 10 here. SQL Server instead returns that
                        ' percentage of the rows.
                        If pn < toks.Count AndAlso toks(pn).Up = "PERCENT" Then i = pn + 1
                        Continue While
                    ElseIf up = "ISNULL" AndAlso nt IsNot Nothing AndAlso nt.T = "(" Then
                        sb.Append("COALESCE")
                    ElseIf up = "LIKE" Then
                        sb.Append("ILIKE")
                    ElseIf up = "GETDATE" AndAlso nt IsNot Nothing AndAlso nt.T = "(" Then
                        sb.Append("LOCALTIMESTAMP")
                        i = NextSig(toks, n) + 1 : prev = "" : Continue While
                    Else
                        sb.Append(t.T)
                    End If
                Case TK.Var
                    If vars.ContainsKey(t.V) Then
                        used.Add(t.V) : sb.Append("@").Append(t.V.ToLowerInvariant())
                    Else
                        sb.Append(t.T)
                    End If
                Case Else
                    If t.T = "(" Then depth += 1
                    If t.T = ")" Then
                        If limits.Count > 0 AndAlso limits.Peek().Key = depth Then sb.Append(limits.Pop().Value).Append(" ")
                        depth -= 1
                    End If
                    sb.Append(t.T)
            End Select
            If t.K <> TK.Ws Then prev = t.Up
            i += 1
        End While
        While limits.Count > 0 : sb.Append(limits.Pop().Value) : End While
        Return sb.ToString()
    End Function
End Module
