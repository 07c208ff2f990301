' Stands in for SQL Server for EDKB09's tests and runs: one client connection. Reads TDS
' messages (PRELOGIN, LOGIN7, SQL batch, RPC), runs them in SQLite and writes the token answers.
Imports System.IO
Imports System.Net.Sockets
Imports System.Text
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Public Class Param
    Public Name As String
    Public Output As Boolean
    Public Type As ColType
    Public Value As Object
End Class

Public Class Session
    Private Const DONE = &HFD, DONEPROC = &HFE, DONEINPROC = &HFF
    ' COLMETADATA updatability of ordinary table columns: 2 ("unknown", 0x08) is what SqlClient needs to
    ' see a column as writable (it treats 0 as read-only).
    Private Const UPDATABLE = &H8
    Private ReadOnly Client As TcpClient
    Private ReadOnly Net As Stream
    Private PacketSize As Integer = 4096
    Public Db As Db
    Private FmtOnly As Boolean
    Private Browse As Boolean
    Public Out As Buf
    Private LastDone As Integer

    Public Sub New(c As TcpClient)
        Client = c
        Net = c.GetStream()
    End Sub

    Public Sub Run()
        Try
            Do
                Dim type As Integer, reset As Boolean
                Dim msg = ReadMessage(type, reset)
                If msg Is Nothing Then Exit Do
                ' A reset clears only these two options; SQL Server's connection reset also drops
                ' temporary objects and restores every other SET option.
                If reset Then FmtOnly = False : Browse = False
                Out = New Buf : LastDone = -1
                Dim newSize = 0
                Select Case type
                    Case &H12 : PreLogin()
                    Case &H10 : newSize = Login(msg)
                    Case 1 : Locked(Sub() Batch(msg))
                    Case 3 : Locked(Sub() Rpc(msg))
                    Case 6 : WriteDone(DONE, &H20, 0, 0) ' attention acknowledged
                    Case Else : WriteDone(DONE, 0, 0, 0) ' e.g. transaction manager requests: accepted, no effect
                End Select
                Dim data = Out.ToArray()
                If LastDone >= 0 Then data(LastDone + 1) = CByte(data(LastDone + 1) And &HFE) ' last DONE: no DONE_MORE
                Send(data)
                If newSize > 0 Then PacketSize = newSize
            Loop
        Catch ex As Exception
            Console.Error.WriteLine("session ended: " & ex.Message)
        Finally
            Client.Close()
        End Try
    End Sub

    Private Sub Locked(work As Action)
        If Db Is Nothing Then WriteError(4060, "Not logged in.") : WriteDone(DONE, 2, 0, 0) : Return
        SyncLock Db.Lock
            work()
        End SyncLock
    End Sub

    '--- packets -------------------------------------------------------------------------------

    Private Function ReadExact(n As Integer) As Byte()
        Dim b(n - 1) As Byte
        Dim got = 0
        While got < n
            Dim k = Net.Read(b, got, n - got)
            If k <= 0 Then Return Nothing
            got += k
        End While
        Return b
    End Function

    Private Function ReadMessage(ByRef type As Integer, ByRef reset As Boolean) As Byte()
        Dim ms As New MemoryStream
        reset = False
        Do
            Dim h = ReadExact(8)
            If h Is Nothing Then Return Nothing
            type = h(0)
            If (h(1) And &H18) <> 0 Then reset = True ' RESETCONNECTION / RESETCONNECTIONSKIPTRAN
            Dim body = ReadExact(h(2) * 256 + h(3) - 8)
            If body Is Nothing Then Return Nothing
            ms.Write(body, 0, body.Length)
            If (h(1) And 1) <> 0 Then Return ms.ToArray()
        Loop
    End Function

    Private Sub Send(data As Byte())
        Dim max = PacketSize - 8, off = 0, id = 1
        Do
            Dim n = Math.Min(max, data.Length - off)
            Dim last = off + n >= data.Length
            ' The SPID in every packet header is 51 for all sessions, whereas SQL Server sends
            ' each connection's own session id.
            Dim h As Byte() = {4, CByte(If(last, 1, 0)), CByte((n + 8) >> 8), CByte((n + 8) And &HFF), 0, 51, CByte(id And &HFF), 0}
            Net.Write(h, 0, 8)
            Net.Write(data, off, n)
            off += n : id += 1
            If last Then Exit Do
        Loop
        Net.Flush()
    End Sub

    '--- login ---------------------------------------------------------------------------------

    Private Sub PreLogin()
        ' VERSION, ENCRYPTION = NOT_SUP, INSTOPT, MARS off; 4 options * 5 bytes + terminator = 21.
        Dim opts As Byte() = {0, 0, 21, 0, 6, 1, 0, 27, 0, 1, 2, 0, 28, 0, 1, 4, 0, 29, 0, 1, &HFF,
                              13, 0, 16, 0, 0, 0, 2, 0, 0}
        Out.Bytes(opts)
    End Sub

    Private Function Login(msg As Byte()) As Integer
        Dim size = BitConverter.ToInt32(msg, 8)
        If size < 512 OrElse size > 32767 Then size = 4096
        Dim r As New Rd(msg) With {.Pos = 68}
        Dim ib = r.U16(), cch = r.U16()
        ' Only the database name is taken from the login record; user name and password are never
        ' read, so any credentials are accepted, unlike SQL Server.
        Dim name = Encoding.Unicode.GetString(msg, ib, cch * 2)
        Try
            ' An unknown database name gets a new SQLite file, with a matching schema file if
            ' there is one, instead of error 4060 as on SQL Server.
            Db = Db.Open(name)
        Catch ex As Exception
            WriteError(4060, "Cannot open database """ & name & """ requested by the login. " & ex.Message)
            WriteDone(DONE, 2, 0, 0)
            Return 0
        End Try
        Env(1, If(name = "", "master", name), "master")
        Dim c As New Buf
        c.U8(7) : c.U8(5) : c.Bytes(Collation) : c.U8(0)
        Out.Token(&HE3, c)
        Env(4, size.ToString(), "4096")
        Dim a As New Buf
        a.U8(1) : a.Bytes(New Byte() {&H74, 0, 0, 4}) : a.BVarChar("Microsoft SQL Server") : a.Bytes(New Byte() {13, 0, 16, 0})
        Out.Token(&HAD, a)
        WriteDone(DONE, 0, 0, 0)
        Return size
    End Function

    Private Sub Env(type As Integer, newValue As String, oldValue As String)
        Dim b As New Buf
        b.U8(type) : b.BVarChar(newValue) : b.BVarChar(oldValue)
        Out.Token(&HE3, b)
    End Sub

    '--- tokens --------------------------------------------------------------------------------

    Public Sub WriteDone(tok As Integer, status As Integer, curCmd As Integer, count As Long)
        If tok = DONE Then LastDone = Out.Length
        Out.U8(tok) : Out.U16(If(tok = DONEPROC, status, status Or 1)) : Out.U16(curCmd) : Out.I64(count)
    End Sub

    ''' <summary>SQLite's message without Mono.Data.Sqlite's "SQLite error" line.</summary>
    Private Shared Function ErrorText(ex As Exception) As String
        Return Regex.Replace(ex.Message, "^SQLite error\s*", "").Trim()
    End Function

    Public Sub WriteError(number As Integer, message As String)
        Dim b As New Buf
        b.I32(number) : b.U8(1) : b.U8(16) : b.UsVarChar(message) : b.BVarChar("STANDIN") : b.BVarChar("") : b.I32(1)
        Out.Token(&HAA, b)
    End Sub

    '--- SQL batch -----------------------------------------------------------------------------

    Private Sub Batch(msg As Byte())
        Dim skip = BitConverter.ToInt32(msg, 0) ' ALL_HEADERS
        RunText(Encoding.Unicode.GetString(msg, skip, msg.Length - skip), Nothing, False)
    End Sub

    ''' <summary>Splits on ';' outside quotes, brackets and -- comments (which are dropped); SET FMTONLY/NO_BROWSETABLE become statements of their own.</summary>
    Public Shared Function SplitSql(text As String) As List(Of String)
        Dim parts As New List(Of String), sb As New StringBuilder, close As Char = ChrW(0)
        Dim k = 0
        While k < text.Length
            Dim c = text(k)
            k += 1
            If close = ChrW(0) AndAlso c = "-"c AndAlso k < text.Length AndAlso text(k) = "-"c Then ' comment to end of line
                While k < text.Length AndAlso text(k) <> ControlChars.Lf
                    k += 1
                End While
                Continue While
            End If
            If close <> ChrW(0) Then
                If c = close Then close = ChrW(0)
                sb.Append(c)
            ElseIf c = "'"c OrElse c = """"c OrElse c = "["c Then
                close = If(c = "["c, "]"c, c) : sb.Append(c)
            ElseIf c = ";"c Then
                parts.Add(sb.ToString()) : sb.Clear()
            Else
                sb.Append(c)
            End If
        End While
        parts.Add(sb.ToString())
        Dim result As New List(Of String)
        For Each p In parts
            Dim last = 0
            For Each m As Match In Regex.Matches(p, "\bSET\s+(FMTONLY|NO_BROWSETABLE)\s+(ON|OFF)\b", RegexOptions.IgnoreCase)
                result.Add(p.Substring(last, m.Index - last)) : result.Add(m.Value)
                last = m.Index + m.Length
            Next
            result.Add(p.Substring(last))
        Next
        result.RemoveAll(Function(s) s.Trim() = "")
        Return result
    End Function

    ''' <summary>Runs the statements of a batch (or of sp_executesql when inProc). After an error the rest is skipped but for SET options.</summary>
    Public Function RunText(text As String, pars As Dictionary(Of String, Object), inProc As Boolean) As Boolean
        Dim tok = If(inProc, DONEINPROC, DONE)
        Dim failed = False, any = False
        ' As on SQL Server, SET options changed inside sp_executesql end with it.
        Dim fmtOnlyBefore = FmtOnly, browseBefore = Browse
        For Each st In SplitSql(text)
            any = True
            ' Any other SET statement, such as NOCOUNT or DATEFORMAT, only gets a DONE and has no
            ' effect, while SQL Server applies it.
            If Regex.IsMatch(st, "^\s*SET\s", RegexOptions.IgnoreCase) Then
                Dim m = Regex.Match(st, "^\s*SET\s+(\w+)\s+(ON|OFF)\s*$", RegexOptions.IgnoreCase)
                If m.Success AndAlso m.Groups(1).Value.ToUpperInvariant() = "FMTONLY" Then FmtOnly = m.Groups(2).Value.ToUpperInvariant() = "ON"
                If m.Success AndAlso m.Groups(1).Value.ToUpperInvariant() = "NO_BROWSETABLE" Then Browse = m.Groups(2).Value.ToUpperInvariant() = "ON"
                WriteDone(tok, 0, 0, 0)
                Continue For
            End If
            ' SQL Server goes on with the next statement after most statement-level errors such as
            ' constraint violations; the stub stops at the first one.
            If failed Then Continue For
            Try
                Exec(st, pars, inProc)
            Catch ex As Exception
                WriteError(If(TypeOf ex Is SqlErr, CType(ex, SqlErr).Number, 50000), ErrorText(ex))
                WriteDone(tok, 2, 0, 0)
                failed = True
            End Try
        Next
        If Not any Then WriteDone(tok, 0, 0, 0)
        If inProc Then FmtOnly = fmtOnlyBefore : Browse = browseBefore
        Return Not failed
    End Function

    Private Sub Exec(st As String, pars As Dictionary(Of String, Object), inProc As Boolean)
        Dim sql = Db.Translate(st)
        Dim first = Regex.Match(sql, "^\s*(\w+)").Groups(1).Value.ToUpperInvariant()
        If first = "SELECT" OrElse first = "WITH" OrElse first = "PRAGMA" OrElse first = "VALUES" Then
            Query(sql, pars, inProc)
            Return
        End If
        Dim tok = If(inProc, DONEINPROC, DONE)
        If FmtOnly Then WriteDone(tok, 0, 0, 0) : Return
        Dim n = NonQuery(sql, pars)
        Select Case first
            Case "INSERT" : WriteDone(tok, &H10, &HC3, n)
            Case "DELETE" : WriteDone(tok, &H10, &HC4, n)
            Case "UPDATE" : WriteDone(tok, &H10, &HC5, n)
            Case Else : WriteDone(tok, 0, &HC6, 0)
        End Select
    End Sub

    '--- SQLite --------------------------------------------------------------------------------

    ''' <summary>A SQLite command with the @-parameters of sql bound from pars (names compared case-insensitively).</summary>
    Public Function MakeCmd(sql As String, pars As Dictionary(Of String, Object)) As SqliteCommand
        Dim cmd As New SqliteCommand(sql, Db.Conn)
        Dim scan = Regex.Replace(sql, "'(?:[^']|'')*'", "''")
        Dim seen As New HashSet(Of String)
        For Each m As Match In Regex.Matches(scan, "@\w+")
            If Not seen.Add(m.Value) Then Continue For
            Dim v As Object = Nothing
            If pars Is Nothing OrElse Not pars.TryGetValue(m.Value, v) Then Throw New SqlErr(137, "Must declare the scalar variable """ & m.Value & """.")
            If v Is Nothing Then
                v = DBNull.Value
            ElseIf TypeOf v Is DateTime OrElse TypeOf v Is Boolean Then
                v = If(TypeOf v Is Boolean, ColType.ToLong(v), CObj(ColType.ToStr(v)))
            End If
            Dim p As New SqliteParameter()
            p.ParameterName = m.Value
            p.Value = v
            cmd.Parameters.Add(p)
        Next
        Return cmd
    End Function

    Public Function NonQuery(sql As String, pars As Dictionary(Of String, Object)) As Integer
        Using cmd = MakeCmd(sql, pars)
            Return cmd.ExecuteNonQuery()
        End Using
    End Function

    Public Function Scalar(sql As String, Optional pars As Dictionary(Of String, Object) = Nothing) As Object
        Using cmd = MakeCmd(sql, pars)
            Dim v = cmd.ExecuteScalar()
            Return If(TypeOf v Is DBNull, Nothing, v)
        End Using
    End Function

    ''' <summary>Runs a query and writes its result set: COLMETADATA [TABNAME COLINFO] ROW* DONE(INPROC).</summary>
    Public Sub Query(sql As String, pars As Dictionary(Of String, Object), inProc As Boolean)
        ' Column info, keys and identity flags come only from the first table after FROM, matched
        ' by column name, so joined columns of the same name take that table's info; SQL Server
        ' describes each column by its own source.
        Dim tm = Regex.Match(sql, "\bfrom\s+(?:\[([^\]]+)\]|([\w#]+))", RegexOptions.IgnoreCase)
        Dim table = If(tm.Success, tm.Groups(1).Value & tm.Groups(2).Value, "")
        Dim tinfo = If(table = "", New List(Of ColInfo), Db.Columns(table))
        Dim names As New List(Of String), rows As New List(Of Object())
        Using cmd = MakeCmd(sql, pars)
            Using r = cmd.ExecuteReader()
                For i = 0 To r.FieldCount - 1
                    names.Add(r.GetName(i))
                Next
                While Not FmtOnly AndAlso r.Read()
                    Dim vals(names.Count - 1) As Object
                    For i = 0 To names.Count - 1
                        Try
                            vals(i) = r.GetValue(i)
                        Catch
                            vals(i) = r.GetString(i)
                        End Try
                        If TypeOf vals(i) Is DBNull Then vals(i) = Nothing
                    Next
                    rows.Add(vals)
                End While
            End Using
        End Using
        Dim tok = If(inProc, DONEINPROC, DONE)
        If names.Count = 0 Then WriteDone(tok, 0, &HC1, 0) : Return
        Dim cols(names.Count - 1) As ColInfo, types(names.Count - 1) As ColType
        For i = 0 To names.Count - 1
            Dim n = names(i)
            cols(i) = tinfo.Find(Function(c) String.Equals(c.Name, n, StringComparison.OrdinalIgnoreCase))
            If cols(i) IsNot Nothing Then types(i) = ColType.FromDecl(cols(i).DeclType)
            If types(i) Is Nothing Then
                Dim k = i
                Dim firstVal = rows.Select(Function(x) x(k)).FirstOrDefault(Function(x) x IsNot Nothing)
                types(i) = ColType.FromValue(firstVal)
            End If
        Next
        Out.U8(&H81) : Out.U16(names.Count)
        For i = 0 To names.Count - 1
            ' Always nullable: SqlClient reads non-nullable columns in the fixed-length (non-N) row format.
            Dim flags = 1
            If cols(i) IsNot Nothing Then flags = flags Or If(cols(i).IsIdentity, &H10, UPDATABLE)
            Out.I32(0) : Out.U16(flags)
            types(i).WriteInfo(Out, table)
            Out.BVarChar(names(i))
        Next
        If Browse Then
            Dim t As New Buf
            If table <> "" Then t.U8(1) : t.UsVarChar(table) : Out.Token(&HA4, t)
            Dim ci As New Buf
            For i = 0 To names.Count - 1
                ci.U8(i + 1)
                If cols(i) Is Nothing Then ci.U8(0) : ci.U8(&H4) Else ci.U8(1) : ci.U8(If(cols(i).IsKey, &H8, 0))
            Next
            Out.Token(&HA5, ci)
        End If
        For Each row In rows
            Out.U8(&HD1)
            For i = 0 To names.Count - 1
                types(i).WriteValue(Out, row(i))
            Next
        Next
        WriteDone(tok, If(FmtOnly, 0, &H10), &HC1, rows.Count)
    End Sub

    '--- RPC -----------------------------------------------------------------------------------

    Private Sub Rpc(msg As Byte())
        Dim r As New Rd(msg) With {.Pos = BitConverter.ToInt32(msg, 0)}
        Do While Not r.AtEnd
            Dim nameLen = r.U16()
            Dim name As String
            If nameLen = &HFFFF Then
                Dim id = r.U16()
                ' Only procedure id 10 is served; other ids, such as those of sp_prepare or
                ' sp_execute, become procid names and fail with error 2812, while SQL Server runs
                ' them.
                name = If(id = 10, "sp_executesql", "procid" & id)
            Else
                name = r.Str(nameLen)
            End If
            r.U16() ' option flags
            Dim ps As New List(Of Param)
            Dim failed As Exception = Nothing
            Try
                While Not r.AtEnd AndAlso r.D(r.Pos) <> &H80 AndAlso r.D(r.Pos) <> &HFF
                    Dim p As New Param
                    p.Name = r.Str(r.U8())
                    p.Output = (r.U8() And 1) <> 0
                    p.Type = ColType.ReadInfo(r)
                    p.Value = p.Type.ReadValue(r)
                    ps.Add(p)
                End While
            Catch ex As Exception
                failed = ex
                r.Pos = r.D.Length
            End Try
            Dim more = Not r.AtEnd
            If more Then r.Pos += 1
            RunProc(name, ps, more, failed)
        Loop
    End Sub

    Private Sub RunProc(name As String, ps As List(Of Param), more As Boolean, failed As Exception)
        Dim n = Regex.Replace(Db.Translate(name), "[\[\]]", "").Trim()
        Dim outs As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        Dim ok = True
        Try
            If failed IsNot Nothing Then Throw failed
            If n.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase) Then
                Dim pars As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
                For i = 2 To ps.Count - 1
                    pars(ps(i).Name) = ps(i).Value
                Next
                ' Output parameters of sp_executesql return the value sent in, since nothing here
                ' assigns them; SQL Server returns what the statement set.
                ok = RunText(CStr(ps(0).Value), pars, True)
            Else
                Procedures.Run(Me, n, ps, outs)
            End If
        Catch ex As Exception
            WriteError(If(TypeOf ex Is SqlErr, CType(ex, SqlErr).Number, 50000), ErrorText(ex))
            ok = False
        End Try
        If ok Then
            For i = 0 To ps.Count - 1
                Dim p = ps(i)
                If Not p.Output Then Continue For
                Dim v = p.Value
                If outs.ContainsKey(p.Name) Then v = outs(p.Name)
                Out.U8(&HAC) : Out.U16(i) : Out.BVarChar(p.Name) : Out.U8(1) : Out.I32(0) : Out.U16(0)
                p.Type.WriteInfo(Out)
                p.Type.WriteValue(Out, v)
            Next
            ' RETURNSTATUS is always 0, whereas SQL Server sends the procedure's RETURN value.
            Out.U8(&H79) : Out.I32(0)
        End If
        WriteDone(DONEPROC, If(ok, 0, 2) Or If(more, 1, 0), &HE0, 0)
    End Sub
End Class
