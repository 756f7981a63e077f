' Stands in for SQL Server: the T-SQL dialect pass. It turns the SQL this repository sends into
' PostgreSQL text (functions and operators it relies on are created by Setup.sql).

Public Enum TK
    Word
    Quoted
    Str
    Num
    Var
    Temp
    Sym
End Enum

Public Class Tok
    Public Kind As TK
    Public Text As String   ' Word/Num/Var/Temp/Sym as written; Quoted: the name; Str: the inner text, '' kept
    Public Pos As Integer   ' offset in the source text
    Public Sub New(k As TK, s As String, p As Integer)
        Kind = k : Text = s : Pos = p
    End Sub
    Public ReadOnly Property Up As String
        Get
            Return If(Kind = TK.Word, Text.ToUpperInvariant(), "")
        End Get
    End Property
    Public Function Sym(s As String) As Boolean
        Return Kind = TK.Sym AndAlso Text = s
    End Function
End Class

Public Module Dialect
    Public ReadOnly StartWords As New HashSet(Of String)({"SELECT", "INSERT", "UPDATE", "DELETE", "IF", "SET", "DECLARE", "EXEC", "EXECUTE",
        "CREATE", "ALTER", "DROP", "TRUNCATE", "BEGIN", "COMMIT", "ROLLBACK", "PRINT", "RETURN", "USE", "WITH", "RAISERROR", "WHILE"})
    ' words PostgreSQL reserves that a T-SQL schema may use bare as names
    Private ReadOnly PgReserved As New HashSet(Of String)({"ANALYSE", "ANALYZE", "ARRAY", "ASYMMETRIC", "BOTH", "DO", "LIMIT", "OFFSET", "PLACING",
        "RETURNING", "SYMMETRIC", "VARIADIC", "WINDOW", "LATERAL", "ILIKE", "SIMILAR", "VERBOSE", "FREEZE", "NOTNULL", "ISNULL"})
    Private ReadOnly DateParts As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {
        {"yy", "year"}, {"yyyy", "year"}, {"year", "year"}, {"qq", "quarter"}, {"q", "quarter"}, {"quarter", "quarter"},
        {"mm", "month"}, {"m", "month"}, {"month", "month"}, {"dy", "dayofyear"}, {"y", "dayofyear"}, {"dayofyear", "dayofyear"},
        {"dd", "day"}, {"d", "day"}, {"day", "day"}, {"wk", "week"}, {"ww", "week"}, {"week", "week"}, {"dw", "weekday"},
        {"w", "weekday"}, {"weekday", "weekday"}, {"hh", "hour"}, {"hour", "hour"}, {"mi", "minute"}, {"n", "minute"},
        {"minute", "minute"}, {"ss", "second"}, {"s", "second"}, {"second", "second"}, {"ms", "millisecond"}, {"millisecond", "millisecond"}}

    Public Function Tokenize(s As String) As List(Of Tok)
        Dim r As New List(Of Tok), i = 0, n = s.Length
        While i < n
            Dim c = s(i), st = i
            If Char.IsWhiteSpace(c) Then
                i += 1
            ElseIf c = "-"c AndAlso i + 1 < n AndAlso s(i + 1) = "-"c Then
                While i < n AndAlso s(i) <> vbLf : i += 1 : End While
            ElseIf c = "/"c AndAlso i + 1 < n AndAlso s(i + 1) = "*"c Then
                Dim e = s.IndexOf("*/", i + 2) : i = If(e < 0, n, e + 2)
            ElseIf c = "'"c OrElse ((c = "N"c OrElse c = "n"c) AndAlso i + 1 < n AndAlso s(i + 1) = "'"c) Then
                If c <> "'"c Then i += 1
                Dim j = i + 1
                Do
                    Dim e = s.IndexOf("'"c, j)
                    If e < 0 Then Throw New Exception("Unclosed quotation mark after the character string '" & s.Substring(i) & "'.")
                    If e + 1 < n AndAlso s(e + 1) = "'"c Then j = e + 2 Else r.Add(New Tok(TK.Str, s.Substring(i + 1, e - i - 1), st)) : i = e + 1 : Exit Do
                Loop
            ElseIf c = "["c OrElse c = """"c Then
                Dim close = If(c = "["c, "]"c, """"c), j = i + 1, sb As New StringBuilder
                While j < n
                    If s(j) = close Then
                        If j + 1 < n AndAlso s(j + 1) = close Then sb.Append(close) : j += 2 : Continue While
                        Exit While
                    End If
                    sb.Append(s(j)) : j += 1
                End While
                ' An unclosed "[" or double quote yields a name running to the end of the text,
                ' with no error. SQL Server rejects an unclosed quoted identifier.
                r.Add(New Tok(TK.Quoted, sb.ToString(), st)) : i = j + 1
            ElseIf (c = "@"c OrElse c = "#"c) AndAlso i + 1 < n AndAlso (IsWordChar(s(i + 1)) OrElse s(i + 1) = c) Then
                Dim j = i + 1
                While j < n AndAlso (IsWordChar(s(j)) OrElse s(j) = c) : j += 1 : End While
                r.Add(New Tok(If(c = "@"c, TK.Var, TK.Temp), s.Substring(i, j - i), st)) : i = j
            ElseIf Char.IsDigit(c) OrElse (c = "."c AndAlso i + 1 < n AndAlso Char.IsDigit(s(i + 1))) Then
                Dim j = i + 1
                If c = "0"c AndAlso j < n AndAlso (s(j) = "x"c OrElse s(j) = "X"c) Then
                    j += 1
                    While j < n AndAlso Uri.IsHexDigit(s(j)) : j += 1 : End While
                Else
                    While j < n AndAlso (Char.IsDigit(s(j)) OrElse s(j) = "."c) : j += 1 : End While
                    If j < n AndAlso (s(j) = "e"c OrElse s(j) = "E"c) AndAlso j + 1 < n AndAlso (Char.IsDigit(s(j + 1)) OrElse "+-".Contains(s(j + 1))) Then
                        j += 2
                        While j < n AndAlso Char.IsDigit(s(j)) : j += 1 : End While
                    End If
                End If
                r.Add(New Tok(TK.Num, s.Substring(i, j - i), st)) : i = j
            ElseIf IsWordChar(c) Then
                Dim j = i + 1
                While j < n AndAlso (IsWordChar(s(j)) OrElse s(j) = "$"c OrElse s(j) = "#"c OrElse s(j) = "@"c) : j += 1 : End While
                r.Add(New Tok(TK.Word, s.Substring(i, j - i), st)) : i = j
            Else
                Dim two = If(i + 1 < n, s.Substring(i, 2), "")
                If two = "<>" OrElse two = "!=" OrElse two = ">=" OrElse two = "<=" OrElse two = "::" OrElse two = "||" Then
                    r.Add(New Tok(TK.Sym, two, st)) : i += 2
                Else
                    r.Add(New Tok(TK.Sym, c.ToString(), st)) : i += 1
                End If
            End If
        End While
        Return r
    End Function

    Private Function IsWordChar(c As Char) As Boolean
        Return Char.IsLetterOrDigit(c) OrElse c = "_"c
    End Function

    ''' <summary>Token i, or an empty one past the end.</summary>
    Public Function At(t As List(Of Tok), i As Integer) As Tok
        Return If(i < t.Count, t(i), New Tok(TK.Sym, "", 0))
    End Function

    ''' <summary>Index of the ")" matching the "(" at i.</summary>
    Public Function Close(t As List(Of Tok), i As Integer) As Integer
        Dim d = 0
        For j = i To t.Count - 1
            If t(j).Sym("(") Then d += 1
            If t(j).Sym(")") Then d -= 1 : If d = 0 Then Return j
        Next
        Throw New Exception("Incorrect syntax: missing ')'.")
    End Function

    ''' <summary>Splits the range a..b at top-level commas.</summary>
    Public Function Args(t As List(Of Tok), a As Integer, b As Integer) As List(Of Integer())
        Dim r As New List(Of Integer()), st = a, d = 0
        For j = a To b - 1
            If t(j).Sym("(") Then d += 1
            If t(j).Sym(")") Then d -= 1
            If d = 0 AndAlso t(j).Sym(",") Then r.Add({st, j}) : st = j + 1
        Next
        If b > a Then r.Add({st, b})
        Return r
    End Function

    ''' <summary>End (exclusive) of the statement starting at i; b bounds the search.</summary>
    Public Function StmtEnd(t As List(Of Tok), i As Integer, b As Integer) As Integer
        If i >= b Then Return i
        Dim w = t(i).Up, nx = If(i + 1 < b, t(i + 1).Up, "")
        If w = "IF" OrElse w = "WHILE" Then
            Dim c = CondEnd(t, i + 1, b), e = StmtEnd(t, c, b)
            If w = "IF" AndAlso e < b AndAlso t(e).Up = "ELSE" Then e = StmtEnd(t, e + 1, b)
            Return e
        End If
        If w = "BEGIN" AndAlso nx <> "TRAN" AndAlso nx <> "TRANSACTION" Then
            Dim j = i + 1
            While j < b AndAlso t(j).Up <> "END"
                j = If(t(j).Sym(";"), j + 1, StmtEnd(t, j, b))
            End While
            j += 1
            If j < b AndAlso t(j).Sym(";") Then j += 1
            Return j
        End If
        If (w = "CREATE" OrElse w = "ALTER") AndAlso ProcAt(t, i + 1) >= 0 Then Return b
        Dim kind = If(nx = "VIEW", "VIEW", w), depth = 0, caseDepth = 0, seenMain = False, seenSet = False
        For j = i + 1 To b - 1
            Dim k = t(j)
            If k.Sym("(") Then
                depth += 1
            ElseIf k.Sym(")") Then
                depth -= 1
            ElseIf depth = 0 AndAlso k.Sym(";") Then
                Return j + 1
            ElseIf depth = 0 AndAlso k.Kind = TK.Word Then
                Dim u = k.Up, p = t(j - 1)
                If u = "CASE" Then
                    caseDepth += 1
                ElseIf u = "END" Then
                    If caseDepth = 0 Then Return j
                    caseDepth -= 1
                ElseIf u = "ELSE" AndAlso caseDepth = 0 Then
                    Return j
                ElseIf u = "VALUES" Then
                    seenMain = True
                ElseIf StartWords.Contains(u) Then
                    Dim split = True
                    If u = "SELECT" Then
                        If p.Sym("(") OrElse {"UNION", "ALL", "EXCEPT", "INTERSECT"}.Contains(p.Up) Then
                            split = False
                        ElseIf (kind = "INSERT" OrElse kind = "WITH" OrElse kind = "VIEW") AndAlso Not seenMain Then
                            split = False : seenMain = True
                        End If
                    ElseIf u = "SET" Then
                        If (kind = "UPDATE" AndAlso Not seenSet) OrElse p.Up = "DELETE" OrElse p.Up = "UPDATE" Then split = False : seenSet = True
                    ElseIf u = "WITH" Then
                        split = j + 2 < b AndAlso t(j + 1).Kind = TK.Word AndAlso (t(j + 2).Up = "AS" OrElse t(j + 2).Sym("("))
                    ElseIf u = "DELETE" OrElse u = "UPDATE" Then
                        split = p.Up <> "ON"
                    ElseIf kind = "ALTER" AndAlso (u = "DROP" OrElse u = "SET" OrElse u = "ALTER") Then
                        split = False
                    End If
                    If split Then Return j
                End If
            End If
        Next
        Return b
    End Function

    ''' <summary>End of an IF/WHILE condition: the first statement word at depth 0.</summary>
    Public Function CondEnd(t As List(Of Tok), i As Integer, b As Integer) As Integer
        Dim d = 0
        For j = i To b - 1
            If t(j).Sym("(") Then d += 1
            If t(j).Sym(")") Then d -= 1
            If d = 0 AndAlso t(j).Kind = TK.Word AndAlso StartWords.Contains(t(j).Up) Then Return j
        Next
        Return b
    End Function

    ''' <summary>If t(i) is PROC/PROCEDURE (after CREATE [OR ALTER]), the index of the name; else -1.</summary>
    Public Function ProcAt(t As List(Of Tok), i As Integer) As Integer
        If i + 1 < t.Count AndAlso t(i).Up = "OR" Then i += 2
        If i + 1 < t.Count AndAlso (t(i).Up = "PROC" OrElse t(i).Up = "PROCEDURE") Then Return i + 1
        Return -1
    End Function

    ''' <summary>Name at i with any db/schema prefix dropped; i is moved past it.</summary>
    Public Function ObjName(t As List(Of Tok), ByRef i As Integer) As String
        Dim s = t(i).Text
        While i + 2 < t.Count AndAlso t(i + 1).Sym(".")
            If t(i + 2).Sym(".") Then i += 1
            i += 2 : s = t(i).Text
        End While
        i += 1
        Return s
    End Function

    ''' <summary>Every name spelling in the batch, lower-cased name to spelling; aliases win.</summary>
    Public Sub Spellings(t As List(Of Tok), map As Dictionary(Of String, String), Optional calls As Boolean = False)
        For j = 0 To t.Count - 1
            Dim k = t(j)
            If k.Kind = TK.Quoted OrElse k.Kind = TK.Temp OrElse (k.Kind = TK.Word AndAlso (calls OrElse Not At(t, j + 1).Sym("("))) Then
                Dim key = k.Text.ToLowerInvariant()
                If j > 0 AndAlso t(j - 1).Up = "AS" Then map(key) = k.Text Else If Not map.ContainsKey(key) Then map(key) = k.Text
            ElseIf k.Kind = TK.Str AndAlso j > 0 AndAlso t(j - 1).Up = "AS" Then
                map(k.Text.Replace("''", "'").ToLowerInvariant()) = k.Text.Replace("''", "'")
            End If
        Next
    End Sub

    ' ---------------------------------------------------------------- translation

    Public Class Translator
        Public Describe As Func(Of String, List(Of String))   ' column names of a PostgreSQL query
        Private t As List(Of Tok)

        Public Function Run(toks As List(Of Tok)) As String
            t = New List(Of Tok)
            ' db..name, dbo.name, sys.objects; table hints WITH (NOLOCK)
            For j = 0 To toks.Count - 1
                Dim k = toks(j)
                ' The database part of db..name is dropped, so the name resolves in the connected
                ' database rather than in the one SQL Server would use.
                If (k.Kind = TK.Word OrElse k.Kind = TK.Quoted) AndAlso j + 2 < toks.Count AndAlso toks(j + 1).Sym(".") AndAlso toks(j + 2).Sym(".") Then
                    j += 2 : Continue For
                End If
                If (k.Kind = TK.Word OrElse k.Kind = TK.Quoted) AndAlso j + 1 < toks.Count AndAlso toks(j + 1).Sym(".") AndAlso
                    (k.Text.Equals("dbo", StringComparison.OrdinalIgnoreCase) OrElse k.Text.Equals("sys", StringComparison.OrdinalIgnoreCase)) Then
                    If k.Text.Equals("sys", StringComparison.OrdinalIgnoreCase) Then toks(j + 2) = New Tok(TK.Word, "sys" & toks(j + 2).Text, toks(j + 2).Pos)
                    j += 1 : Continue For
                End If
                ' Table hints such as NOLOCK are dropped, so reads run at PostgreSQL's isolation
                ' level. PostgreSQL has no dirty reads, so they never see uncommitted rows as SQL
                ' Server's NOLOCK can.
                If k.Up = "WITH" AndAlso j + 1 < toks.Count AndAlso toks(j + 1).Sym("(") Then j = Close(toks, j + 1) : Continue For
                If k.Sym("(") AndAlso j + 2 < toks.Count AndAlso toks(j + 1).Up = "NOLOCK" AndAlso toks(j + 2).Sym(")") Then j += 2 : Continue For
                t.Add(k)
            Next
            Pivots()
            If t.Count > 1 AndAlso t(0).Up = "CREATE" AndAlso t(1).Up = "TABLE" Then Return CreateTable()
            Return Emit(0, t.Count)
        End Function

        ' X PIVOT (AGG(col) FOR pcol IN ([a], [b])) AS P  ->  (SELECT others, AGG(CASE WHEN pcol = 'a' THEN col END) AS [a], ... FROM X GROUP BY others) AS P
        Private Sub Pivots()
            Dim p = t.FindIndex(Function(k) k.Up = "PIVOT")
            While p > 0
                Dim a = If(t(p - 2).Up = "AS", p - 3, p - 2)
                If t(a).Sym(")") Then
                    Dim d = 0
                    For a = a To 0 Step -1
                        If t(a).Sym(")") Then d += 1
                        If t(a).Sym("(") Then d -= 1 : If d = 0 Then Exit For
                    Next
                End If
                Dim g = p + 1, ge = Close(t, g), agg = t(g + 1).Text, ae = Close(t, g + 2)
                Dim colToks = t.GetRange(g + 3, ae - g - 3), forAt = ae + 1, pcol = t(forAt + 1).Text
                Dim inAt = forAt + 3, items = Args(t, inAt + 1, Close(t, inAt)), e = ge + 1
                If e < t.Count AndAlso t(e).Up = "AS" Then e += 1
                Dim alias2 = t(e)
                Dim src = t.GetRange(a, p - a), cols = Describe("SELECT * FROM " & New Translator With {.Describe = Describe}.RunRaw(src) & " LIMIT 0")
                Dim colName = colToks.Last().Text.ToLowerInvariant()
                Dim others = cols.Where(Function(c) c <> colName AndAlso c <> pcol.ToLowerInvariant()).ToList()
                Dim n As New List(Of Tok) From {New Tok(TK.Sym, "(", 0), New Tok(TK.Word, "SELECT", 0)}
                For Each c In others
                    n.Add(New Tok(TK.Quoted, c, 0)) : n.Add(New Tok(TK.Sym, ",", 0))
                Next
                For Each it In items
                    Dim v = t(it(0)).Text
                    n.AddRange(Tokenize(agg & "(CASE WHEN " & pcol & " = '" & v.Replace("'", "''") & "' THEN "))
                    n.AddRange(colToks)
                    n.AddRange(Tokenize(" END) AS "))
                    n.Add(New Tok(TK.Quoted, v, 0)) : n.Add(New Tok(TK.Sym, ",", 0))
                Next
                n.RemoveAt(n.Count - 1)
                n.Add(New Tok(TK.Word, "FROM", 0)) : n.AddRange(src)
                If others.Count > 0 Then
                    n.AddRange(Tokenize("GROUP BY "))
                    For Each c In others
                        n.Add(New Tok(TK.Quoted, c, 0)) : n.Add(New Tok(TK.Sym, ",", 0))
                    Next
                    n.RemoveAt(n.Count - 1)
                End If
                n.Add(New Tok(TK.Sym, ")", 0)) : n.Add(New Tok(TK.Word, "AS", 0)) : n.Add(alias2)
                t.RemoveRange(a, e + 1 - a) : t.InsertRange(a, n)
                p = t.FindIndex(Function(k) k.Up = "PIVOT")
            End While
        End Sub

        Friend Function RunRaw(toks As List(Of Tok)) As String
            t = toks
            Return Emit(0, t.Count)
        End Function

        Private Function CreateTable() As String
            Dim sb As New StringBuilder("CREATE "), i = 2
            If t(i).Kind = TK.Temp Then sb.Append("TEMP ")
            sb.Append("TABLE ").Append(Emit(i, i + 1)).Append(" (")
            Dim o = i + 1, c = Close(t, o), first = True
            For Each d In Args(t, o + 1, c)
                If Not first Then sb.Append(", ")
                first = False
                Dim u = t(d(0)).Up
                If u = "CONSTRAINT" OrElse u = "PRIMARY" OrElse u = "UNIQUE" OrElse u = "FOREIGN" OrElse u = "CHECK" Then
                    sb.Append(Emit(d(0), d(1)))
                Else
                    Dim k = d(0) + 1
                    sb.Append(Emit(d(0), d(0) + 1)).Append(" ").Append(PgType(k)).Append(" ").Append(Emit(k, d(1)))
                End If
            Next
            Return sb.Append(")").ToString()
        End Function

        ''' <summary>PostgreSQL type for the T-SQL type named at i; i is moved past it.</summary>
        Private Function PgType(ByRef i As Integer) As String
            Dim name = t(i).Text.ToLowerInvariant(), arg = ""
            i += 1
            If i < t.Count AndAlso t(i).Sym("(") Then
                Dim c = Close(t, i)
                arg = String.Join("", t.GetRange(i + 1, c - i - 1).Select(Function(k) k.Text)).ToLowerInvariant()
                i = c + 1
            End If
            Return MapType(name, arg)
        End Function

        Public Shared Function MapType(name As String, arg As String) As String
            Dim a = If(arg = "", "", "(" & arg & ")")
            Select Case name
                Case "bit" : Return "tbit"
                Case "tinyint", "smallint", "int", "integer", "bigint", "real", "date", "xml", "text", "time" : Return name
                Case "decimal", "numeric" : Return "numeric" & a
                Case "money" : Return "numeric(19,4)"
                Case "smallmoney" : Return "numeric(10,4)"
                Case "float" : Return If(arg <> "" AndAlso Val(arg) <= 24, "real", "float8")
                ' datetime2 keeps only three fractional digits here, while SQL Server's datetime2
                ' holds up to seven, so times finer than a millisecond are rounded.
                Case "datetime", "datetime2" : Return "timestamp(3)"
                Case "smalldatetime" : Return "timestamp(0)"
                Case "char", "nchar" : Return "char" & If(arg = "max", "", a)
                Case "varchar", "nvarchar" : Return If(arg = "max", "text", "varchar" & a)
                Case "ntext", "sysname" : Return "text"
                Case "binary", "varbinary", "image", "timestamp", "rowversion" : Return "bytea"
                Case "uniqueidentifier" : Return "uuid"
                Case Else : Return name & a
            End Select
        End Function

        ' CONVERT(type, x, style) and CAST(x AS type)
        Private Function Conv(ty As String, arg As String, x As String, xRaw As Boolean, style As String) As String
            Dim pg = MapType(ty, arg)
            If xRaw Then x = "CAST(" & x & " AS text)"
            Select Case ty
                Case "datetime", "smalldatetime", "datetime2", "date" : Return "CAST(tds_datetime(" & x & ", " & style & ") AS " & pg & ")"
                Case "char", "nchar", "varchar", "nvarchar"
                    Dim s = "tds_str(" & x & ", " & style & ")", n = If(arg = "", "30", arg)
                    If arg = "max" Then Return s
                    Return If(ty.EndsWith("char") AndAlso Not ty.Contains("var"), "rpad(" & s & ", " & n & ")", "left(" & s & ", " & n & ")")
                Case "int", "integer", "bigint", "smallint", "tinyint" : Return "CAST(trunc(tds_num(" & x & ")) AS " & pg & ")"
                Case "decimal", "numeric", "money", "smallmoney", "float", "real" : Return "CAST(tds_num(" & x & ") AS " & pg & ")"
                Case "bit" : Return "CAST(sign(abs(tds_num(" & x & "))) AS tbit)"
                Case Else : Return "CAST(" & x & " AS " & pg & ")"
            End Select
        End Function

        Private Function IsRaw(a() As Integer) As Boolean
            Return a(1) - a(0) = 1 AndAlso (t(a(0)).Kind = TK.Str OrElse t(a(0)).Up = "NULL")
        End Function

        Private Function Part(a() As Integer) As String
            Dim w = t(a(0)).Text
            Return "'" & If(DateParts.ContainsKey(w), DateParts(w), w.ToLowerInvariant()) & "'"
        End Function

        ''' <summary>A T-SQL function call at i (name, "(" at i+1); Nothing when it passes through as written.</summary>
        Private Function Func(i As Integer, c As Integer) As String
            Dim a = Args(t, i + 2, c)
            Dim x = Function(k As Integer) Emit(a(k)(0), a(k)(1))
            Dim tx = Function(k As Integer) "(" & x(k) & ")::text"
            Select Case t(i).Up
                Case "ISNULL"
                    If t(a(1)(0)).Kind = TK.Str AndAlso t(a(1)(0)).Text = "" AndAlso a(1)(1) - a(1)(0) = 1 Then Return "isnull_blank(" & x(0) & ")"
                    Return "coalesce(" & x(0) & ", " & x(1) & ")"
                Case "CONVERT"
                    Dim ty = t(a(0)(0)).Text.ToLowerInvariant(), arg = ""
                    If a(0)(1) - a(0)(0) > 1 Then arg = String.Join("", t.GetRange(a(0)(0) + 2, a(0)(1) - a(0)(0) - 3).Select(Function(k) k.Text)).ToLowerInvariant()
                    Return Conv(ty, arg, x(1), IsRaw(a(1)), If(a.Count > 2, x(2), "0"))
                Case "CAST"
                    Dim asAt = a(0)(1) - 1
                    While t(asAt).Up <> "AS" : asAt -= 1 : End While
                    Dim ty = t(asAt + 1).Text.ToLowerInvariant(), arg = ""
                    If asAt + 2 < a(0)(1) Then arg = String.Join("", t.GetRange(asAt + 3, a(0)(1) - asAt - 4).Select(Function(k) k.Text)).ToLowerInvariant()
                    Return Conv(ty, arg, Emit(a(0)(0), asAt), asAt - a(0)(0) = 1 AndAlso IsRaw({a(0)(0), asAt}), "0")
                Case "DATEPART" : Return "datepart(" & Part(a(0)) & ", tds_dt(" & x(1) & "))"
                Case "DATENAME" : Return "datename(" & Part(a(0)) & ", tds_dt(" & x(1) & "))"
                Case "YEAR", "MONTH", "DAY" : Return "datepart('" & t(i).Text.ToLowerInvariant() & "', tds_dt(" & x(0) & "))"
                Case "DATEADD" : Return "dateadd(" & Part(a(0)) & ", " & x(1) & ", tds_dt(" & x(2) & "))"
                Case "DATEDIFF" : Return "datediff(" & Part(a(0)) & ", tds_dt(" & x(1) & "), tds_dt(" & x(2) & "))"
                Case "LEN", "ISNUMERIC", "LTRIM", "RTRIM", "UPPER", "LOWER" : Return t(i).Text.ToLowerInvariant() & "(" & tx(0) & ")"
                Case "DATALENGTH" : Return "octet_length(" & tx(0) & ")"
                Case "LEFT", "RIGHT" : Return t(i).Text.ToLowerInvariant() & "(" & tx(0) & ", (" & x(1) & ")::int)"
                Case "SUBSTRING" : Return "substring(" & tx(0) & ", (" & x(1) & ")::int, (" & x(2) & ")::int)"
                Case "REPLACE" : Return "replace(" & tx(0) & ", " & tx(1) & ", " & tx(2) & ")"
                Case "CHARINDEX" : Return "charindex(" & tx(0) & ", " & tx(1) & If(a.Count > 2, ", (" & x(2) & ")::int", "") & ")"
                Case "REPLICATE" : Return "replicate(" & tx(0) & ", " & x(1) & ")"
                Case "COUNT", "COUNT_BIG" : Return If(t(i).Up = "COUNT", "CAST(count(" & Emit(i + 2, c) & ") AS int)", "count(" & Emit(i + 2, c) & ")")
                Case "NEWID" : Return "gen_random_uuid()"
                ' IDENT_CURRENT's table argument is ignored and it gives the same value as
                ' SCOPE_IDENTITY. In SQL Server it gives the last identity generated for that
                ' table in any session.
                Case "SCOPE_IDENTITY", "IDENT_CURRENT" : Return "tds_identity()"
                Case "OBJECT_ID" : Return "tds_object_id(" & tx(0) & ")"
                ' Any third argument makes ROUND truncate, even a literal 0. In SQL Server a third
                ' argument of 0 rounds and only a nonzero one truncates.
                Case "ROUND" : Return If(a.Count > 2, "trunc(", "round(") & x(0) & ", (" & x(1) & ")::int)"
                Case "IIF" : Return "(CASE WHEN " & x(0) & " THEN " & x(1) & " ELSE " & x(2) & " END)"
                Case "GETDATE", "SPACE", "ABS", "FLOOR", "CEILING", "COALESCE", "SUM", "MAX", "MIN", "AVG", "NULLIF", "POWER", "SQRT", "SIGN"
                    Return Nothing
            End Select
            Return Nothing
        End Function

        Private Function Emit(a As Integer, b As Integer) As String
            Dim o As New List(Of String), limit As String = Nothing, i = a
            While i < b
                Dim k = t(i), u = k.Up
                Dim nextTok = If(i + 1 < b, t(i + 1), Nothing)
                If k.Sym("(") Then
                    Dim c = Close(t, i)
                    o.Add("(" & Emit(i + 1, c) & ")") : i = c + 1 : Continue While
                End If
                If k.Kind = TK.Word AndAlso nextTok IsNot Nothing AndAlso nextTok.Sym("(") AndAlso (i = a OrElse Not t(i - 1).Sym(".")) Then
                    Dim c = Close(t, i + 1), f = Func(i, c)
                    If f IsNot Nothing Then o.Add(f) : i = c + 1 : Continue While
                End If
                ' x.nodes('/M') in CROSS APPLY, and alias.col.value('.', 'type')
                If (k.Kind = TK.Word OrElse k.Kind = TK.Quoted) Then
                    Dim j = i
                    While j + 2 < b AndAlso t(j + 1).Sym(".") AndAlso t(j + 2).Kind = TK.Word : j += 2 : End While
                    If j > i AndAlso j + 1 < b AndAlso t(j + 1).Sym("(") AndAlso (t(j).Up = "NODES" OrElse t(j).Up = "VALUE") Then
                        Dim c = Close(t, j + 1), fa = Args(t, j + 2, c), colref = Emit(i, j - 1)
                        If t(j).Up = "NODES" Then
                            o.Add("tds_nodes(" & colref & ", " & Emit(fa(0)(0), fa(0)(1)) & ")")
                        Else
                            Dim ty = Tokenize(t(fa(1)(0)).Text), arg = If(ty.Count > 1, String.Join("", ty.Skip(2).Take(ty.Count - 3).Select(Function(q) q.Text)), "")
                            o.Add("CAST(tds_xvalue(" & colref & ", " & Emit(fa(0)(0), fa(0)(1)) & ") AS " & MapType(ty(0).Text.ToLowerInvariant(), arg) & ")")
                        End If
                        i = c + 1 : Continue While
                    End If
                End If
                Select Case k.Kind
                    Case TK.Word
                        Dim prev = If(i > a, t(i - 1).Up, "")
                        If u = "TOP" AndAlso (prev = "SELECT" OrElse prev = "DISTINCT") Then
                            If t(i + 1).Sym("(") Then
                                Dim c = Close(t, i + 1) : limit = Emit(i + 2, c) : i = c + 1
                            Else
                                limit = t(i + 1).Text : i += 2
                            End If
                            ' TOP n PERCENT drops the limit, so every row is returned. SQL Server
                            ' returns that percentage of the rows.
                            If i < b AndAlso t(i).Up = "PERCENT" Then limit = Nothing : i += 1
                            Continue While
                        ElseIf u = "WITH" AndAlso i = 0 Then
                            o.Add("WITH RECURSIVE")
                        ElseIf u = "CROSS" AndAlso nextTok IsNot Nothing AndAlso nextTok.Up = "APPLY" Then
                            o.Add("CROSS JOIN LATERAL") : i += 2 : Continue While
                        ElseIf u = "LIKE" Then
                            ' LIKE always becomes case-insensitive here. In SQL Server, case
                            ' sensitivity follows the collation of the compared text.
                            o.Add("ILIKE")
                        ElseIf u = "INTO" AndAlso prev <> "INSERT" AndAlso nextTok IsNot Nothing AndAlso nextTok.Kind = TK.Temp Then
                            o.Add("INTO TEMP")
                        ElseIf u = "CLUSTERED" OrElse u = "NONCLUSTERED" Then
                        ElseIf u = "ON" AndAlso nextTok IsNot Nothing AndAlso nextTok.Text.Equals("PRIMARY", StringComparison.OrdinalIgnoreCase) AndAlso (i + 2 >= b OrElse Not t(i + 2).Sym("(")) Then
                            i += 2 : Continue While
                        ElseIf u = "TEXTIMAGE_ON" Then
                            i += 2 : Continue While
                        ElseIf u = "IDENTITY" Then
                            If nextTok IsNot Nothing AndAlso nextTok.Sym("(") Then
                                Dim c = Close(t, i + 1), ia = Args(t, i + 2, c)
                                ' The column is emitted as GENERATED BY DEFAULT, so PostgreSQL
                                ' accepts an explicit value inserted into it. SQL Server rejects
                                ' one unless IDENTITY_INSERT is on for the table.
                                o.Add("GENERATED BY DEFAULT AS IDENTITY (START WITH " & Emit(ia(0)(0), ia(0)(1)) & " INCREMENT BY " & Emit(ia(1)(0), ia(1)(1)) & ")")
                                i = c + 1 : Continue While
                            End If
                            o.Add("GENERATED BY DEFAULT AS IDENTITY")
                        ElseIf (u = "KEY" OrElse u = "UNIQUE") AndAlso nextTok IsNot Nothing AndAlso nextTok.Sym("(") Then
                            Dim c = Close(t, i + 1)
                            o.Add(k.Text & " (" & String.Join(", ", Args(t, i + 2, c).Select(Function(r) Emit(r(0), r(0) + 1))) & ")")
                            i = c + 1 : Continue While
                        ElseIf u = "AS" AndAlso nextTok IsNot Nothing AndAlso nextTok.Kind = TK.Str Then
                            o.Add("AS " & QuoteName(nextTok.Text.Replace("''", "'"))) : i += 2 : Continue While
                        ElseIf u = "ADD" AndAlso nextTok IsNot Nothing AndAlso nextTok.Kind <> TK.Sym AndAlso Not {"CONSTRAINT", "PRIMARY", "UNIQUE", "FOREIGN", "CHECK", "COLUMN"}.Contains(nextTok.Up) AndAlso i + 2 < b Then
                            Dim j = i + 2
                            o.Add("ADD " & Emit(i + 1, i + 2) & " " & PgType(j)) : i = j : Continue While
                        ElseIf PgReserved.Contains(u) AndAlso Not (nextTok IsNot Nothing AndAlso nextTok.Sym("(")) Then
                            o.Add(QuoteName(k.Text))
                        Else
                            o.Add(k.Text)
                        End If
                    Case TK.Quoted, TK.Temp : o.Add(QuoteName(k.Text))
                    Case TK.Str : o.Add("'" & k.Text & "'")
                    Case TK.Num : o.Add(If(k.Text.StartsWith("0x", StringComparison.OrdinalIgnoreCase), "'\x" & k.Text.Substring(2) & "'::bytea", k.Text))
                    Case TK.Var
                        ' Any @variable except @@IDENTITY fails here, even one declared earlier in
                        ' the batch. SQL Server accepts declared variables, so a batch that uses
                        ' DECLARE and then reads the variable runs there but not through this
                        ' pass.
                        If k.Text.Equals("@@IDENTITY", StringComparison.OrdinalIgnoreCase) Then o.Add("tds_identity()") Else Throw New Exception("Must declare the scalar variable """ & k.Text & """.")
                    Case Else : o.Add(k.Text)
                End Select
                i += 1
            End While
            Dim s = Join(o)
            Return If(limit Is Nothing, s, s & " LIMIT " & limit)
        End Function

        Private Shared Function Join(o As List(Of String)) As String
            Dim sb As New StringBuilder
            For j = 0 To o.Count - 1
                If j > 0 AndAlso o(j) <> "." AndAlso o(j) <> "," AndAlso o(j - 1) <> "." AndAlso Not (o(j).StartsWith("(") AndAlso o(j - 1).Length > 0 AndAlso Char.IsLetterOrDigit(o(j - 1).Last())) Then sb.Append(" "c)
                sb.Append(o(j))
            Next
            Return sb.ToString()
        End Function
    End Class

    Public Function QuoteName(s As String) As String
        Return """" & s.ToLowerInvariant().Replace("""", """""") & """"
    End Function
End Module
