' Stands in for SQL Server: one client connection. It logs the client in, then runs each batch, RPC
' and transaction request on PostgreSQL and answers in TDS tokens.

Public Class Session
    Private Class Scope
        Public Sql As String
        Public Vars As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Public Names As New Dictionary(Of String, String)
        Public InProc As Boolean
    End Class
    Private Class SqlError
        Inherits Exception
        Public Number As Integer
        Public Sub New(n As Integer, msg As String)
            MyBase.New(msg) : Number = n
        End Sub
    End Class
    Private Class ReturnSignal
        Inherits Exception
    End Class

    Private Shared ReadOnly Ready As New HashSet(Of String)
    Private Shared ReadOnly AllNames As New Dictionary(Of String, Concurrent.ConcurrentDictionary(Of String, String))
    Private Shared ReadOnly Unnamed As New HashSet(Of String)(("?column? case coalesce count sum max min avg int2 int4 int8 numeric text varchar bpchar timestamp " &
        "float4 float8 date rpad left right datepart datename dateadd datediff tds_identity tds_str tds_datetime tds_num isnull_blank round trunc len " &
        "replace substring charindex upper lower ltrim rtrim getdate octet_length replicate space abs floor ceiling isnumeric tbit tinyint xml " &
        "tds_xvalue tds_object_id nullif concat sign power sqrt bool gen_random_uuid").Split(" "c))

    Private ReadOnly client As TcpClient
    Private ReadOnly tds As TdsStream
    Private pg As NpgsqlConnection
    Private tx As NpgsqlTransaction
    Private txId As Long
    Private ReadOnly savepoints As New HashSet(Of String)
    Private names As Concurrent.ConcurrentDictionary(Of String, String)
    Private out As TdsWriter
    Private lastCount As Long
    Private ReadOnly smallCache As New Dictionary(Of String, String)

    Public Sub New(c As TcpClient, spid As Integer)
        client = c
        tds = New TdsStream(c.GetStream()) With {.Spid = spid}
    End Sub

    Public Sub Run()
        Try
            Do
                Dim type As Byte, status As Byte
                Dim data = tds.Read(type, status)
                If data Is Nothing Then Exit Do
                out = New TdsWriter
                Dim r As New TdsReader(data), closeAfter = False
                Select Case type
                    ' PRELOGIN: version 11.0, ENCRYPTION = 2 (not supported), no instance, no MARS
                    Case &H12 : tds.Send(4, New Byte() {0, 0, 26, 0, 6, 1, 0, 32, 0, 1, 2, 0, 33, 0, 1, 3, 0, 34, 0, 0, 4, 0, 34, 0, 1, &HFF, 11, 0, 0, 0, 0, 0, 2, 0, 0}) : Continue Do
                    Case &H10 : closeAfter = Not Login(data)
                    Case &H1
                        r.SkipHeaders()
                        Request(Sub() RunBatch(Encoding.Unicode.GetString(data, r.Pos, data.Length - r.Pos), New Scope), &HFD)
                    Case &H3 : Request(Sub() Rpc(r), &HFE)
                    Case &HE : Request(Sub() TransMgr(r), &HFD)
                    ' An attention packet gets its DONE acknowledgement without anything being
                    ' cancelled. Each request has already run to its end before the next packet is
                    ' read, whereas SQL Server stops the running batch.
                    Case &H6 : out.Done(&HFD, &H20, 0, -1)
                    ' Packet types that are not handled get a plain DONE with no error, where SQL
                    ' Server would reject them.
                    Case Else : out.Done(&HFD, 0, 0, -1)
                End Select
                tds.Send(4, out.Ms.ToArray())
                If closeAfter Then Exit Do
            Loop
        Catch ex As IOException
        Catch ex As Exception
            Console.Error.WriteLine(ex.ToString())
        Finally
            Try
                If pg IsNot Nothing Then pg.Close()
            Catch
            End Try
            client.Close()
        End Try
    End Sub

    Private Function Login(data As Byte()) As Boolean
        Dim str = Function(off As Integer) Encoding.Unicode.GetString(data, BitConverter.ToUInt16(data, off), BitConverter.ToUInt16(data, off + 2) * 2)
        ' The login's user name and password are never checked, so any credentials are accepted,
        ' unlike SQL Server, which refuses a failed login.
        Dim size = BitConverter.ToInt32(data, 8), db = str(68)
        If db = "" Then db = Program.Setting("Database", "posbackoffice")
        Try
            pg = New NpgsqlConnection(Program.PgConnection(db))
            pg.Open()
            SyncLock Ready
                If Not Ready.Contains(db) Then
                    Using c As New NpgsqlCommand(File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Setup.sql")), pg)
                        c.ExecuteNonQuery()
                    End Using
                    pg.ReloadTypes()
                    Dim map As New Concurrent.ConcurrentDictionary(Of String, String)
                    Using c As New NpgsqlCommand("SELECT lname, name FROM tds_names", pg), rd = c.ExecuteReader()
                        While rd.Read() : map(rd.GetString(0)) = rd.GetString(1) : End While
                    End Using
                    AllNames(db) = map : Ready.Add(db)
                End If
                names = AllNames(db)
            End SyncLock
        Catch ex As Exception
            Console.Error.WriteLine(ex.Message)
            out.Error(4060, "Cannot open database """ & db & """ requested by the login. The login failed. " & ex.Message, 11)
            out.Done(&HFD, 2, 0, -1)
            Return False
        End Try
        out.EnvChange(1, db, "master")
        out.EnvChange(7, New Byte() {9, 4, &HD0, 0, &H34}, New Byte() {})
        out.LoginAck()
        out.EnvChange(4, size.ToString(), "4096")
        out.Done(&HFD, 0, 0, -1)
        tds.PacketSize = Math.Max(512, size)
        Return True
    End Function

    ''' <summary>Runs one request; any error ends it with an ERROR token.</summary>
    Private Sub Request(body As Action, doneToken As Integer)
        Try
            body()
            out.Done(doneToken, 0, 0, -1)
        Catch ex As ReturnSignal
            out.Done(doneToken, 0, 0, -1)
        Catch ex As Exception
            Dim n = 50000, msg = ex.Message
            If TypeOf ex Is SqlError Then n = CType(ex, SqlError).Number Else Console.Error.WriteLine(ex.ToString())
            out.Error(n, msg, 16)
            out.Done(doneToken, 2, 0, -1)
        End Try
    End Sub

    Private Sub Rpc(r As TdsReader)

        r.SkipHeaders()
        Dim n = r.U16(), name = If(n = &HFFFF, If(r.U16() = 10, "sp_executesql", "?"), r.UStr(n))
        r.U16()
        Dim ps As New List(Of KeyValuePair(Of String, Object)), cols As New List(Of Col), outs As New Dictionary(Of String, String)
        While Not r.AtEnd AndAlso r.B(r.Pos) < &H80
            Dim pn = r.UStr(r.U8()), isOut = (r.U8() And 1) = 1
            ps.Add(New KeyValuePair(Of String, Object)(pn, r.Value()))
            cols.Add(If(isOut, r.LastCol, Nothing))
            If isOut Then outs(pn) = pn
        End While
        Dim sc As New Scope With {.InProc = True}
        If name.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase) Then
            For Each p In ps.Skip(2)
                sc.Vars(p.Key) = Literal(p.Value)
            Next
            RunBatch(CStr(ps(0).Value), sc)
        Else
            RunProc(name, ps.Select(Function(p) New KeyValuePair(Of String, String)(If(p.Key = "", Nothing, p.Key), Literal(p.Value))).ToList(), sc, outs)
        End If
        ' The return status is always 0. A RETURN n inside the procedure does not set it, whereas
        ' SQL Server sends that value back.
        out.ReturnStatus(0)
        For k = 0 To ps.Count - 1
            If cols(k) Is Nothing Then Continue For
            Dim lit As String = Nothing, v As Object = DBNull.Value
            If sc.Vars.TryGetValue(ps(k).Key, lit) AndAlso lit <> "NULL" Then
                Dim s = Unquote(lit).Trim("("c, ")"c), inv = Globalization.CultureInfo.InvariantCulture
                Select Case cols(k).Kind
                    Case ColKind.Int, ColKind.Dec, ColKind.Float : v = Decimal.Parse(s, Globalization.NumberStyles.Float, inv)
                    Case ColKind.Bit : v = s <> "0"
                    Case ColKind.DateTime : v = DateTime.Parse(s, inv)
                    Case ColKind.VarBinary : v = Enumerable.Range(0, (s.Length - 2) \ 2).Select(Function(i) Convert.ToByte(s.Substring(2 + i * 2, 2), 16)).ToArray()
                    Case Else : v = s
                End Select
                If cols(k).Kind = ColKind.Dec Then cols(k).Size = Math.Max(cols(k).Size, (Decimal.GetBits(CDec(v))(3) >> 16) And 255)
            End If
            out.ReturnValue(k, ps(k).Key, cols(k), v)
        Next
    End Sub

    Private Sub TransMgr(r As TdsReader)
        r.SkipHeaders()
        Dim kind = r.U16()
        Select Case kind
            Case 5 : BeginTx()
            Case 7, 8
                Dim name = r.UStr(r.U8() \ 2), flags = r.U8()
                If kind = 7 Then CommitTx() Else RollbackTx(name)
                If (flags And 1) = 1 Then BeginTx()
            Case 9
                Dim name = r.UStr(r.U8() \ 2)
                ' SAVE TRANSACTION outside a transaction is silently ignored here, while SQL
                ' Server raises an error.
                If tx IsNot Nothing Then tx.Save(name) : savepoints.Add(name)
        End Select
    End Sub

    Private Sub BeginTx()
        ' A nested BEGIN TRAN is ignored, and the first COMMIT ends everything. @@TRANCOUNT
        ' therefore never exceeds 1, while SQL Server counts nesting levels and commits only at
        ' the outermost COMMIT.
        If tx IsNot Nothing Then Return
        tx = pg.BeginTransaction() : txId += 1 : savepoints.Clear()
        out.EnvChange(8, BitConverter.GetBytes(txId), New Byte() {})
    End Sub
    Private Sub CommitTx()
        If tx Is Nothing Then Return
        tx.Commit() : tx = Nothing
        out.EnvChange(9, New Byte() {}, BitConverter.GetBytes(txId))
    End Sub
    Private Sub RollbackTx(name As String)
        If tx Is Nothing Then Return
        If name <> "" AndAlso savepoints.Contains(name) Then tx.Rollback(name) : Return
        tx.Rollback() : tx = Nothing
        out.EnvChange(10, New Byte() {}, BitConverter.GetBytes(txId))
    End Sub

    ''' <summary>A value as a T-SQL literal.</summary>
    Private Shared Function Literal(v As Object) As String
        If v Is Nothing OrElse TypeOf v Is DBNull Then Return "NULL"
        If TypeOf v Is String Then Return "N'" & CStr(v).Replace("'", "''") & "'"
        If TypeOf v Is Boolean Then Return If(CBool(v), "1", "0")
        If TypeOf v Is DateTime Then Return "'" & CDate(v).ToString("yyyy-MM-dd HH:mm:ss.fff", Globalization.CultureInfo.InvariantCulture) & "'"
        If TypeOf v Is Byte() Then Return "0x" & BitConverter.ToString(CType(v, Byte())).Replace("-", "")
        If TypeOf v Is Guid OrElse TypeOf v Is TimeSpan Then Return "'" & v.ToString() & "'"
        Dim s = Convert.ToString(v, Globalization.CultureInfo.InvariantCulture)
        Return If(s.StartsWith("-"), "(" & s & ")", s)
    End Function

    Private Shared Function Src(k As Tok) As String
        Select Case k.Kind
            Case TK.Str : Return "N'" & k.Text & "'"
            Case TK.Quoted : Return "[" & k.Text.Replace("]", "]]") & "]"
            Case Else : Return k.Text
        End Select
    End Function
    Private Shared Function Unquote(lit As String) As String
        Dim t = Tokenize(lit)
        Return If(t.Count = 1 AndAlso t(0).Kind = TK.Str, t(0).Text.Replace("''", "'"), If(lit = "NULL", Nothing, lit))
    End Function

    ' ------------------------------------------------------------------ statements

    Private Sub RunBatch(sql As String, sc As Scope)
        sc.Sql = sql
        Dim t = Tokenize(sql)
        Spellings(t, sc.Names)
        RunRange(t, 0, t.Count, sc)
    End Sub

    Private Sub RunRange(t As List(Of Tok), a As Integer, b As Integer, sc As Scope)
        Dim i = a
        While i < b
            If t(i).Sym(";") Then i += 1 : Continue While
            Dim e = StmtEnd(t, i, b)
            RunStmt(t, i, e, sc)
            i = e
        End While
    End Sub

    Private Sub RunStmt(t As List(Of Tok), a As Integer, e As Integer, sc As Scope)
        Dim b = e
        While b > a AndAlso t(b - 1).Sym(";") : b -= 1 : End While
        If b <= a Then Return
        Dim w = t(a).Up, w2 = If(a + 1 < b, t(a + 1).Up, "")
        Select Case w
            Case "IF", "WHILE"
                Dim c = CondEnd(t, a + 1, b), bodyEnd = StmtEnd(t, c, b), guard = 0
                If w = "WHILE" Then
                    While Cond(t, a + 1, c, sc)
                        RunRange(t, c, bodyEnd, sc) : guard += 1
                        ' The iteration cap stops a WHILE loop that never ends. SQL Server has no
                        ' such limit and would keep looping.
                        If guard > 100000 Then Throw New SqlError(50000, "WHILE loop did not end.")
                    End While
                ElseIf Cond(t, a + 1, c, sc) Then
                    RunRange(t, c, bodyEnd, sc)
                ElseIf bodyEnd < b AndAlso t(bodyEnd).Up = "ELSE" Then
                    RunRange(t, bodyEnd + 1, b, sc)
                End If
            Case "BEGIN"
                If w2 = "TRAN" OrElse w2 = "TRANSACTION" Then
                    BeginTx()
                Else
                    Dim en = b - 1
                    While en > a AndAlso t(en).Up <> "END" : en -= 1 : End While
                    RunRange(t, a + 1, en, sc)
                End If
            Case "COMMIT" : CommitTx()
            Case "ROLLBACK" : RollbackTx(If(a + 2 < b, t(a + 2).Text, ""))
            ' USE does not switch the database, and PRINT sends no message to the client. SQL
            ' Server sends an ENVCHANGE for USE and an INFO message for PRINT.
            Case "USE", "PRINT"
            ' Any value after RETURN is dropped.
            Case "RETURN" : Throw New ReturnSignal()
            Case "RAISERROR"
                ' Only the message is used; severity, state and format arguments are ignored.
                ' Every RAISERROR ends the request as error 50000 with severity 16, whereas in SQL
                ' Server a severity of 10 or less is only an informational message and does not
                ' stop the batch.
                Dim s = Subst(t, a + 1, b, sc), i = If(s(0).Sym("("), 1, 0)
                Throw New SqlError(50000, If(s(i).Kind = TK.Str, s(i).Text.Replace("''", "'"), s(i).Text))
            Case "DECLARE"
                For Each d In Args(t, a + 1, b)
                    Dim eq = d(0) + 1
                    While eq < d(1) AndAlso Not t(eq).Sym("=") : eq += 1 : End While
                    If t(d(0) + 1).Up = "TABLE" Then Throw New SqlError(50000, "Table variables are not supported.")
                    ' The declared type is not applied. The variable keeps whatever literal the
                    ' expression gives, for example DECLARE @n int = '5' stays N'5', where SQL
                    ' Server would convert it to 5.
                    sc.Vars(t(d(0)).Text) = If(eq < d(1), Eval(t, eq + 1, d(1), sc), "NULL")
                Next
            Case "SET"
                If At(t, a + 1).Kind = TK.Var Then
                    sc.Vars(t(a + 1).Text) = Eval(t, a + 3, b, sc)
                ElseIf w2 = "IDENTITY_INSERT" AndAlso t(b - 1).Up = "OFF" Then
                    Query("SELECT tds_sync_identity(" & "'" & String.Join("", t.GetRange(a + 2, b - a - 3).Select(Function(k) Src(k))).Replace("'", "''") & "')", Nothing)
                End If
            Case "EXEC", "EXECUTE" : ExecStmt(t, a + 1, b, sc)
            Case "CREATE", "ALTER"
                Dim p = ProcAt(t, a + 1)
                If p >= 0 Then CreateProc(t, p, b, sc) Else Exec(t, a, b, sc)
            Case "DROP"
                If w2 = "PROC" OrElse w2 = "PROCEDURE" Then
                    Dim i = If(t(a + 2).Up = "IF", a + 4, a + 2)
                    Query("DELETE FROM tds_procs WHERE name = '" & ObjName(t, i).ToLowerInvariant().Replace("'", "''") & "'", Nothing)
                Else
                    Exec(t, a, b, sc)
                End If
            Case "SELECT"
                If At(t, a + 1).Kind = TK.Var AndAlso At(t, a + 2).Sym("=") Then SelectAssign(t, a, b, sc) Else Exec(t, a, b, sc)
            Case Else : Exec(t, a, b, sc)
        End Select
    End Sub

    Private Function Cond(t As List(Of Tok), a As Integer, b As Integer, sc As Scope) As Boolean
        Dim q = Tokenize("SELECT CASE WHEN")
        q.AddRange(t.GetRange(a, b - a)) : q.AddRange(Tokenize("THEN 1 ELSE 0 END"))
        Return Eval(q, 0, q.Count, sc, True) = "1"
    End Function

    ''' <summary>Value of an expression (or, whole = True, of a one-column query) as a literal.</summary>
    Private Function Eval(t As List(Of Tok), a As Integer, b As Integer, sc As Scope, Optional whole As Boolean = False) As String
        Dim q = If(whole, New List(Of Tok), Tokenize("SELECT"))
        q.AddRange(t.GetRange(a, b - a))
        Dim v As Object = DBNull.Value
        Query(Translate(Subst(q, 0, q.Count, sc)), Sub(rd)
                                                        If rd.Read() Then v = rd.GetValue(0)
                                                    End Sub)
        Return Literal(v)
    End Function

    ' SELECT @a = x, @b = y FROM ...
    Private Sub SelectAssign(t As List(Of Tok), a As Integer, b As Integer, sc As Scope)
        Dim q = Tokenize("SELECT"), targets As New List(Of String)
        For Each r In Args(t, a + 1, b)
            If q.Count > 1 Then q.Add(New Tok(TK.Sym, ",", 0))
            targets.Add(t(r(0)).Text)
            q.AddRange(t.GetRange(r(0) + 2, r(1) - r(0) - 2))
        Next
        Query(Translate(Subst(q, 0, q.Count, sc)), Sub(rd)
                                                        If rd.Read() Then
                                                            For k = 0 To targets.Count - 1 : sc.Vars(targets(k)) = Literal(rd.GetValue(k)) : Next
                                                        End If
                                                    End Sub)
    End Sub

    Private Function Subst(t As List(Of Tok), a As Integer, b As Integer, sc As Scope) As List(Of Tok)
        Dim r As New List(Of Tok)
        For j = a To b - 1
            Dim k = t(j)
            If k.Kind = TK.Var Then
                Dim v As String = Nothing
                Select Case k.Text.ToUpperInvariant()
                    Case "@@ROWCOUNT" : v = lastCount.ToString()
                    ' @@ERROR is always 0 here, whereas SQL Server gives the number of the last
                    ' statement's error.
                    Case "@@ERROR" : v = "0"
                    ' @@TRANCOUNT can only be 0 or 1 here, because nested transactions are not
                    ' counted.
                    Case "@@TRANCOUNT" : v = If(tx Is Nothing, "0", "1")
                    Case "@@SPID" : v = tds.Spid.ToString()
                    ' @@VERSION is a fixed text.
                    Case "@@VERSION" : v = "'Microsoft SQL Server stand-in on PostgreSQL'"
                    Case Else : sc.Vars.TryGetValue(k.Text, v)
                End Select
                If v IsNot Nothing Then r.AddRange(Tokenize(v)) : Continue For
            End If
            r.Add(k)
        Next
        Return r
    End Function

    Private Function Translate(t As List(Of Tok)) As String
        Return New Translator With {.Describe = AddressOf Describe}.Run(t)
    End Function

    Private Function Describe(sql As String) As List(Of String)
        Dim r As New List(Of String)
        Query(sql, Sub(rd)
                       For k = 0 To rd.FieldCount - 1 : r.Add(rd.GetName(k)) : Next
                   End Sub)
        Return r
    End Function

    ''' <summary>Runs PostgreSQL text; inside a transaction a failed statement is undone alone, as SQL Server does.</summary>
    Private Sub Query(sql As String, read As Action(Of NpgsqlDataReader))
        Do
            If tx IsNot Nothing Then tx.Save("tds_stmt")
            Try
                Using c As New NpgsqlCommand(sql, pg, tx) With {.CommandTimeout = 0}, rd = c.ExecuteReader()
                    lastCount = rd.RecordsAffected
                    If read IsNot Nothing Then read(rd)
                End Using
                If tx IsNot Nothing Then tx.Release("tds_stmt")
                Return
            Catch ex As PostgresException
                If tx IsNot Nothing Then tx.Rollback("tds_stmt")
                ' '' where SQL Server reads a number or a date (CASE ... ELSE '' END): 0 or 1900-01-01, and again
                Dim p = ex.Position - 1
                If (ex.SqlState = "22P02" OrElse ex.SqlState.StartsWith("2200")) AndAlso p >= 0 AndAlso p + 1 < sql.Length AndAlso sql.Substring(p, 2) = "''" Then
                    sql = sql.Substring(0, p) & If(ex.SqlState = "22P02", "'0'", "'1900-01-01'") & sql.Substring(p + 2)
                    Continue Do
                End If
                ' Only missing tables, missing columns and unique violations get SQL Server's
                ' error numbers; every other PostgreSQL error is reported as 50000.
                Dim n = 50000, msg = ex.MessageText
                If ex.SqlState = "42P01" AndAlso msg.StartsWith("relation") Then n = 208 : msg = "Invalid object name " & msg.Replace("relation ", "").Replace(" does not exist", "").Replace("""", "'") & "."
                If ex.SqlState = "42703" AndAlso msg.StartsWith("column") Then n = 207 : msg = "Invalid column name " & msg.Replace("column ", "").Replace(" does not exist", "").Replace("""", "'") & "."
                If ex.SqlState = "23505" Then n = 2627 : msg = "Violation of PRIMARY KEY or UNIQUE KEY constraint. " & msg
                Console.Error.WriteLine(ex.MessageText & " in: " & sql)
                Throw New SqlError(n, msg)
            End Try
        Loop
    End Sub

    Private Sub Exec(t As List(Of Tok), a As Integer, b As Integer, sc As Scope)
        Dim toks = Subst(t, a, b, sc), sql = Translate(toks), first = toks(0).Up, second = If(toks.Count > 1, toks(1).Up, "")
        If (first = "CREATE" OrElse first = "ALTER") AndAlso (second = "TABLE" OrElse second = "VIEW") Then RecordNames(toks)
        Dim tok = If(sc.InProc, &HFF, &HFD)
        Query(sql, Sub(rd)
                       If rd.FieldCount > 0 Then
                           Dim n = WriteResult(rd, sc)
                           out.Done(tok, 1, &HC1, n)
                           lastCount = n
                       Else
                           Dim cmd = If(first = "INSERT", &HC3, If(first = "DELETE", &HC4, If(first = "UPDATE", &HC5, If(first = "SELECT" OrElse first = "WITH", &HC2, 0))))
                           out.Done(tok, 1, cmd, If(cmd = 0, -1, rd.RecordsAffected))
                       End If
                   End Sub)
    End Sub

    Private Sub RecordNames(t As List(Of Tok))
        Dim found As New Dictionary(Of String, String)
        Spellings(t, found, True)
        SyncLock Ready
            For Each kv In found.Where(Function(x) Not names.ContainsKey(x.Key)).ToList()
                names(kv.Key) = kv.Value
                Using c As New NpgsqlCommand("INSERT INTO tds_names VALUES (@l, @n) ON CONFLICT DO NOTHING", pg)
                    c.Parameters.AddWithValue("l", kv.Key) : c.Parameters.AddWithValue("n", kv.Value)
                    c.ExecuteNonQuery()
                End Using
            Next
        End SyncLock
    End Sub

    Private Function WriteResult(rd As NpgsqlDataReader, sc As Scope) As Long
        Dim n = rd.FieldCount, cols As New List(Of Col), rows As New List(Of Object())
        While rd.Read()
            Dim v(n - 1) As Object
            For k = 0 To n - 1
                Try
                    v(k) = rd.GetValue(k)
                Catch ex As InvalidCastException
                    v(k) = rd.GetProviderSpecificValue(k).ToString()
                End Try
            Next
            rows.Add(v)
        End While
        Dim schema As IList(Of Schema.NpgsqlDbColumn) = Nothing, small As New Dictionary(Of Integer, String)
        For k = 0 To n - 1
            Dim pgName = rd.GetName(k), ft = rd.GetFieldType(k), c As New Col With {.Kind = ColKind.NVarChar}
            If Not sc.Names.TryGetValue(pgName, c.Name) Then c.Name = If(Unnamed.Contains(pgName), "", If(names.ContainsKey(pgName), names(pgName), pgName))
            Dim kk = k
            If ft Is GetType(Integer) Then
                c.Kind = ColKind.Int : c.Size = 4
            ElseIf ft Is GetType(Long) Then
                c.Kind = ColKind.Int : c.Size = 8
            ElseIf ft Is GetType(Short) Then
                c.Kind = ColKind.Int : c.Size = 2
                Try
                    If schema Is Nothing Then schema = rd.GetColumnSchema()
                    If schema(k).TableOID <> 0 Then small(k) = schema(k).TableOID & "," & schema(k).ColumnAttributeNumber
                Catch ex As Exception
                End Try
            ElseIf ft Is GetType(Byte) Then
                c.Kind = ColKind.Int : c.Size = 1
            ElseIf ft Is GetType(Boolean) Then
                c.Kind = ColKind.Bit
            ElseIf ft Is GetType(Decimal) Then
                c.Kind = ColKind.Dec
                c.Size = rows.Select(Function(r) If(TypeOf r(kk) Is Decimal, (Decimal.GetBits(CDec(r(kk)))(3) >> 16) And 255, 0)).DefaultIfEmpty(0).Max()
            ElseIf ft Is GetType(Double) OrElse ft Is GetType(Single) Then
                c.Kind = ColKind.Float : c.Size = If(ft Is GetType(Single), 4, 8)
            ElseIf ft Is GetType(DateTime) Then
                c.Kind = ColKind.DateTime
            ElseIf ft Is GetType(Byte()) Then
                c.Kind = ColKind.VarBinary
                c.Size = If(rows.Any(Function(r) TypeOf r(kk) Is Byte() AndAlso CType(r(kk), Byte()).Length > 8000), -1, 0)
            Else
                For Each r In rows
                    If Not TypeOf r(kk) Is DBNull Then r(kk) = If(TypeOf r(kk) Is Array, String.Join(",", CType(r(kk), Array).Cast(Of Object)()), r(kk).ToString())
                Next
                c.Size = If(rows.Any(Function(r) TypeOf r(kk) Is String AndAlso CStr(r(kk)).Length > 4000), -1, 0)
            End If
            cols.Add(c)
        Next
        ' smallint columns declared bit or tinyint (domains of smallint) go out as bit and tinyint
        rd.Close()
        For Each kv In small
            Dim ty As String = Nothing
            If Not smallCache.TryGetValue(kv.Value, ty) Then
                Using c As New NpgsqlCommand("SELECT atttypid::regtype::text FROM pg_attribute WHERE attrelid = " & kv.Value.Replace(",", " AND attnum = "), pg, tx)
                    ty = CStr(c.ExecuteScalar())
                End Using
                smallCache(kv.Value) = ty
            End If
            If ty = "tbit" Then cols(kv.Key).Kind = ColKind.Bit
            If ty = "tinyint" Then cols(kv.Key).Size = 1
        Next
        out.ColMetadata(cols)
        For Each r In rows
            out.Row(cols, r)
        Next
        Return rows.Count
    End Function

    ' ------------------------------------------------------------------ procedures

    Private Sub CreateProc(t As List(Of Tok), i As Integer, b As Integer, sc As Scope)
        Dim name = ObjName(t, i).ToLowerInvariant(), asAt = i, d = 0
        While asAt < b AndAlso Not (d = 0 AndAlso t(asAt).Up = "AS")
            If t(asAt).Sym("(") Then d += 1
            If t(asAt).Sym(")") Then d -= 1
            asAt += 1
        End While
        Dim ps As New List(Of String), pEnd = asAt
        If t(i).Sym("(") Then i += 1 : pEnd = Close(t, i - 1)
        If pEnd > i Then
            For Each p In Args(t, i, pEnd)
                Dim eq = p(0), outp = t(p(1) - 1).Up.StartsWith("OUT")
                While eq < p(1) AndAlso Not t(eq).Sym("=") : eq += 1 : End While
                ' A parameter that has no default gets NULL. SQL Server instead fails the call
                ' when such a parameter is not supplied.
                Dim def = If(eq < p(1), String.Join(" ", t.GetRange(eq + 1, p(1) - eq - 1 - If(outp, 1, 0)).Select(Function(k) Src(k))), "NULL")
                Dim tyEnd = If(eq < p(1), eq, p(1) - If(outp, 1, 0))
                ps.Add(t(p(0)).Text & vbTab & def & vbTab & String.Join(" ", t.GetRange(p(0) + 1, tyEnd - p(0) - 1).Select(Function(k) Src(k))))
            Next
        End If
        Using c As New NpgsqlCommand("INSERT INTO tds_procs VALUES (@n, @p, @b) ON CONFLICT (name) DO UPDATE SET params = @p, body = @b", pg, tx)
            c.Parameters.AddWithValue("n", name) : c.Parameters.AddWithValue("p", String.Join(vbLf, ps))
            c.Parameters.AddWithValue("b", sc.Sql.Substring(t(asAt).Pos + 2))
            c.ExecuteNonQuery()
        End Using
        out.Done(If(sc.InProc, &HFF, &HFD), 1, 0, -1)
    End Sub

    ' EXEC name args | EXEC ('sql') | EXEC sp_executesql N'sql', N'decl', @p = v
    Private Sub ExecStmt(t As List(Of Tok), a As Integer, b As Integer, sc As Scope)
        If t(a).Sym("(") Then
            Dim s = Subst(t, a + 1, Close(t, a), sc)
            ' Only string literals inside the parentheses are kept, so a variable that held a
            ' number contributes nothing to the executed text.
            RunBatch(String.Join("", s.Where(Function(k) k.Kind = TK.Str).Select(Function(k) k.Text.Replace("''", "'"))), New Scope)
            Return
        End If
        ' In EXEC @rc = proc, the @rc variable is skipped and never assigned a return code.
        If t(a).Kind = TK.Var AndAlso At(t, a + 1).Sym("=") Then a += 2
        Dim i = a, name = ObjName(t, i), al As New List(Of KeyValuePair(Of String, String)), outs As New Dictionary(Of String, String)
        If i < b Then
            For Each r In Args(t, i, b)
                Dim st = r(0), en = r(1), pn As String = Nothing
                If t(st).Kind = TK.Var AndAlso st + 1 < en AndAlso t(st + 1).Sym("=") Then pn = t(st).Text : st += 2
                If t(en - 1).Up.StartsWith("OUT") Then en -= 1 : If t(st).Kind = TK.Var Then outs(If(pn, "#" & al.Count)) = t(st).Text
                al.Add(New KeyValuePair(Of String, String)(pn, String.Join(" ", Subst(t, st, en, sc).Select(Function(k) Src(k)))))
            Next
        End If
        If name.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase) Then
            Dim inner As New Scope With {.InProc = True}
            For Each p In al.Skip(2) : inner.Vars(p.Key) = p.Value : Next
            RunBatch(Unquote(al(0).Value), inner)
        Else
            RunProc(name, al, sc, outs)
        End If
    End Sub

    Private Sub RunProc(name As String, args As List(Of KeyValuePair(Of String, String)), sc As Scope, outs As Dictionary(Of String, String))
        Dim ps As String = Nothing, body As String = Nothing
        Query("SELECT params, body FROM tds_procs WHERE name = '" & name.ToLowerInvariant().Replace("'", "''") & "'", Sub(rd)
                                                                                                                     If rd.Read() Then ps = rd.GetString(0) : body = rd.GetString(1)
                                                                                                                 End Sub)
        If body Is Nothing Then
            If Not name.Equals("sp_tables", StringComparison.OrdinalIgnoreCase) Then Throw New SqlError(2812, "Could not find stored procedure '" & name & "'.")
            ' Any arguments are ignored, and only user tables are listed. SQL Server's sp_tables
            ' filters by name, owner and type, and it also lists views.
            body = "SELECT DB_NAME() AS TABLE_QUALIFIER, 'dbo' AS TABLE_OWNER, name AS TABLE_NAME, 'TABLE' AS TABLE_TYPE, NULL AS REMARKS FROM sysobjects WHERE xtype = 'U'"
            body = body.Replace("DB_NAME()", "'" & pg.Database & "'") : ps = ""
        End If
        Dim inner As New Scope With {.InProc = True}, k = 0
        For Each line In ps.Split({vbLf}, StringSplitOptions.RemoveEmptyEntries)
            Dim f = line.Split(vbTab(0)), v = f(1)
            ' An argument whose name matches no parameter is silently dropped, whereas SQL Server
            ' reports that it is not a parameter of the procedure.
            Dim named = args.FirstOrDefault(Function(x) f(0).Equals(x.Key, StringComparison.OrdinalIgnoreCase))
            If named.Value IsNot Nothing Then
                v = named.Value
            ElseIf k < args.Count AndAlso args(k).Key Is Nothing Then
                v = args(k).Value
            End If
            If v.Equals("DEFAULT", StringComparison.OrdinalIgnoreCase) Then v = f(1)
            inner.Vars(f(0)) = If(v = "NULL" OrElse f(2) = "", v, "CAST(" & v & " AS " & f(2) & ")")   ' as SQL Server converts to the parameter's type
            If outs IsNot Nothing Then
                Dim target As String = Nothing
                If outs.TryGetValue(f(0), target) OrElse outs.TryGetValue("#" & k, target) Then outs(f(0)) = target
            End If
            k += 1
        Next
        Try
            RunBatch(body, inner)
        Catch ex As ReturnSignal
        End Try
        If outs IsNot Nothing Then
            For Each kv In outs.Where(Function(x) inner.Vars.ContainsKey(x.Key)).ToList() : sc.Vars(kv.Value) = inner.Vars(kv.Key) : Next
        End If
    End Sub
End Class
