' SQL Server stand-in: a small working replacement for Microsoft SQL Server, for the tests and the
' README's start command. It speaks the part of TDS 7.4 that System.Data.SqlClient (Mono) uses and
' runs every statement for real on SQLite in a database file, rewriting the T-SQL the program sends.
' Usage: SqlServer <port> <database-file> [schema.sql]
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

Module Program
    Public DbPath As String

    Function Main(args As String()) As Integer
        If args.Length < 2 Then
            Console.Error.WriteLine("usage: SqlServer <port> <database-file> [schema.sql]")
            Return 2
        End If
        Encoding.RegisterProvider(CodePagesEncodingProvider.Instance)
        Dim port = Integer.Parse(args(0))
        DbPath = Path.GetFullPath(args(1))
        Dim fresh = Not File.Exists(DbPath) OrElse New FileInfo(DbPath).Length = 0
        Dim eng As New Engine(DbPath)
        If args.Length > 2 AndAlso (fresh OrElse eng.IsEmpty) Then
            Try
                eng.Exec("BEGIN")
                eng.RunScript(File.ReadAllText(args(2)))
                eng.Exec("COMMIT")
            Catch ex As Exception
                Try : eng.Exec("ROLLBACK") : Catch : End Try
                Console.Error.WriteLine("schema: " & ex.Message)
                Return 1
            End Try
        End If
        eng.Db.Close()
        Dim l As New TcpListener(IPAddress.Loopback, port)
        l.Start()
        Console.WriteLine("listening 127.0.0.1:" & port.ToString)
        Console.Out.Flush()
        While True
            Dim c = l.AcceptTcpClient()
            Dim th As New Thread(Sub() RunSession(c)) With {.IsBackground = True}
            th.Start()
        End While
        Return 0
    End Function

    Private Sub RunSession(c As TcpClient)
        Try
            Using c
                c.NoDelay = True
                Dim s As New Session(c.GetStream())
                s.Run()
            End Using
        Catch ex As Exception
            If Environment.GetEnvironmentVariable("SQLSTUB_DEBUG") IsNot Nothing Then Console.Error.WriteLine("session: " & ex.ToString)
        End Try
    End Sub
End Module

Public Class Session
    Private ReadOnly ns As Stream
    Private eng As Engine
    Private tranId As Long = 0
    Private inTran As Boolean
    Private Shared nextTran As Long = 1
    Private Const PacketSize As Integer = 4096
    Private ReadOnly debug As Boolean = Environment.GetEnvironmentVariable("SQLSTUB_DEBUG") IsNot Nothing

    Public Sub New(s As Stream)
        ns = s
    End Sub

    Private Function ReadExact(n As Integer) As Byte()
        Dim b(n - 1) As Byte
        Dim got = 0
        While got < n
            Dim k = ns.Read(b, got, n - got)
            If k <= 0 Then Return Nothing
            got += k
        End While
        Return b
    End Function

    Public Sub Run()
        Try
            While True
                Dim ms As New MemoryStream
                Dim type As Byte = 0
                Dim status As Byte = 0
                Dim reset As Boolean = False
                Do
                    Dim h = ReadExact(8)
                    If h Is Nothing Then Return
                    type = h(0) : status = h(1)
                    ' Any reset-connection status bit only rolls back an open transaction here,
                    ' while a real SQL Server also resets the rest of the session state.
                    If (status And &H18) <> 0 Then reset = True
                    Dim len = (CInt(h(2)) << 8) Or h(3)
                    Dim body = ReadExact(len - 8)
                    If body Is Nothing Then Return
                    ms.Write(body, 0, body.Length)
                Loop While (status And 1) = 0
                If reset AndAlso inTran Then
                    Try : eng.Exec("ROLLBACK") : Catch : End Try
                    inTran = False
                End If
                Dim data = ms.ToArray()
                Select Case type
                    Case &H12 : Prelogin()
                    Case &H10 : Login()
                    Case &H1 : SqlBatch(data)
                    Case &H3 : Rpc(data)
                    Case &HE : TranMgr(data)
                    ' An attention packet is only acknowledged; each request runs to completion
                    ' before the next packet is read, so nothing is cancelled, unlike a real
                    ' server that stops the running request.
                    Case &H6
                        Dim w As New TdsWriter
                        w.Done(&H20, 0, 0, True)
                        Send(w)
                    Case Else
                        Return
                End Select
            End While
        Finally
            If eng IsNot Nothing Then
                Try
                    If inTran Then eng.Exec("ROLLBACK")
                Catch
                End Try
                eng.Db.Close()
            End If
        End Try
    End Sub

    Private Sub Send(w As TdsWriter)
        Dim data = w.ToArray()
        Dim pos = 0
        Dim pid As Byte = 1
        Do
            Dim n = Math.Min(PacketSize - 8, data.Length - pos)
            Dim last = pos + n >= data.Length
            Dim pk(n + 7) As Byte
            pk(0) = 4 : pk(1) = If(last, CByte(1), CByte(0))
            pk(2) = CByte((n + 8) >> 8) : pk(3) = CByte((n + 8) And &HFF)
            pk(6) = pid : pid = CByte((pid + 1) And &HFF)
            Array.Copy(data, pos, pk, 8, n)
            ns.Write(pk, 0, pk.Length)
            pos += n
            If last Then Exit Do
        Loop
        ns.Flush()
    End Sub

    Private Sub Prelogin()
        Dim opts As New List(Of Tuple(Of Byte, Byte()))
        opts.Add(Tuple.Create(CByte(0), New Byte() {11, 0, &HB, &HB8, 0, 0}))
        opts.Add(Tuple.Create(CByte(1), New Byte() {2}))
        opts.Add(Tuple.Create(CByte(2), New Byte() {0}))
        opts.Add(Tuple.Create(CByte(4), New Byte() {0}))
        Dim hdr = opts.Count * 5 + 1
        Dim w As New TdsWriter
        Dim off = hdr
        For Each o In opts
            w.B(o.Item1) : w.B(CByte(off >> 8)) : w.B(CByte(off And &HFF)) : w.B(0) : w.B(CByte(o.Item2.Length))
            off += o.Item2.Length
        Next
        w.B(&HFF)
        For Each o In opts : w.Bytes(o.Item2) : Next
        Send(w)
    End Sub

    ''' <summary>
    ''' Any login is accepted without checking credentials or the requested database, unlike SQL
    ''' Server, which authenticates the user.
    ''' </summary>
    Private Sub Login()
        eng = New Engine(Program.DbPath)
        Dim w As New TdsWriter
        ' ENVCHANGE database
        w.EnvChangeStr(1, "mirenia", "master")
        ' ENVCHANGE SQL collation: Japanese, code page 932
        w.B(&HE3) : w.U16(1 + 1 + 5 + 1) : w.B(7) : w.B(5) : w.Bytes(TdsWriter.Collation) : w.B(0)
        ' LOGINACK
        Dim prog = Encoding.Unicode.GetBytes("Microsoft SQL Server")
        w.B(&HAD) : w.U16(1 + 4 + 1 + prog.Length + 4)
        w.B(1) : w.Bytes(New Byte() {&H74, 0, 0, 4})
        w.B(CByte(prog.Length \ 2)) : w.Bytes(prog)
        w.Bytes(New Byte() {11, 0, &HB, &HB8})
        w.Done(0, 0, 0, True)
        Send(w)
    End Sub

    Private Shared Function SkipHeaders(d As Byte()) As Integer
        If d.Length >= 4 Then
            Dim total = BitConverter.ToInt32(d, 0)
            If total >= 4 AndAlso total <= d.Length AndAlso total < 1024 Then Return total
        End If
        Return 0
    End Function

    Private Sub SqlBatch(d As Byte())
        Dim p = SkipHeaders(d)
        Dim text = Encoding.Unicode.GetString(d, p, d.Length - p)
        Dim w As New TdsWriter
        RunText(text, Nothing, w, False)
        Send(w)
    End Sub

    ' Runs each statement; writes results; False when it stopped on an error
    Private Function RunText(text As String, prms As Dictionary(Of String, Object), w As TdsWriter, inProc As Boolean) As Boolean
        If debug Then Console.Error.WriteLine("SQL: " & text)
        Dim stmts As List(Of List(Of Tok))
        Try
            stmts = TSql.SplitStatements(TSql.Tokenize(text))
        Catch ex As Exception
            ' Every tokenizer failure is reported as error 102, whatever its cause.
            w.ErrorTok(102, ex.Message)
            w.Done(2, 0, 0, Not inProc, If(inProc, &HFF, &HFD))
            Return False
        End Try
        If stmts.Count = 0 Then
            If Not inProc Then w.Done(0, 0, 0, True)
            Return True
        End If
        For k = 0 To stmts.Count - 1
            Dim last = k = stmts.Count - 1
            Dim tok = If(inProc, &HFF, &HFD)
            Try
                Dim r = eng.Execute(stmts(k), prms)
                If r.HasRows Then w.ResultSet(r)
                Dim st = 0
                If r.Count >= 0 Then st = &H10
                w.Done(st, r.CurCmd, If(r.Count < 0, 0, r.Count), last AndAlso Not inProc, tok)
            Catch ex As Exception
                If debug Then Console.Error.WriteLine("ERR: " & ex.ToString)
                ' Every error not raised as SqlError gets number 50000, rather than the specific
                ' numbers SQL Server reports.
                Dim num = If(TypeOf ex Is SqlError, DirectCast(ex, SqlError).Number, 50000)
                w.ErrorTok(num, ex.Message)
                w.Done(2, 0, 0, Not inProc, tok)
                Return False
            End Try
        Next
        Return True
    End Function

    Private Sub Rpc(d As Byte())
        Dim r As New TdsReader(d, SkipHeaders(d))
        Dim nameLen = r.U16()
        Dim procName As String = Nothing
        Dim procId = 0
        If nameLen = &HFFFF Then
            procId = r.U16()
        Else
            procName = r.Str(nameLen)
        End If
        r.U16() ' option flags
        Dim values As New List(Of KeyValuePair(Of String, Object))
        While r.Pos < d.Length
            Dim b = d(r.Pos)
            If b = &H80 OrElse b = &HFF OrElse b = &HFE Then Exit While
            Dim pname = r.Str(r.U8())
            r.U8() ' status
            values.Add(New KeyValuePair(Of String, Object)(pname, r.Value()))
        End While
        Dim w As New TdsWriter
        If procId = 10 OrElse (procName IsNot Nothing AndAlso procName.EndsWith("sp_executesql", StringComparison.OrdinalIgnoreCase)) Then
            Dim stmt = CStr(values(0).Value)
            Dim prms As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
            For i = 2 To values.Count - 1
                prms(values(i).Key) = values(i).Value
            Next
            Dim ok = RunText(stmt, prms, w, True)
            If ok Then
                ' The return status is always 0 and no output parameter values are sent back,
                ' unlike a real procedure call.
                w.B(&H79) : w.I32(0)
                w.Done(0, &HE0, 0, True, &HFE)
            End If
        Else
            ' a stored procedure called by name: run as EXEC with its parameters
            Dim prms As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
            Dim sb As New StringBuilder("EXEC " & procName)
            For i = 0 To values.Count - 1
                Dim nm = If(String.IsNullOrEmpty(values(i).Key), "@p" & i.ToString, values(i).Key)
                prms(nm) = values(i).Value
                sb.Append(If(i = 0, " ", ", ") & nm)
            Next
            Dim ok = RunText(sb.ToString, prms, w, True)
            If ok Then
                w.B(&H79) : w.I32(0)
                w.Done(0, &HE0, 0, True, &HFE)
            End If
        End If
        Send(w)
    End Sub

    Private Sub TranMgr(d As Byte())
        Dim r As New TdsReader(d, SkipHeaders(d))
        Dim req = r.U16()
        Dim w As New TdsWriter
        Try
            Select Case req
                Case 5 ' BEGIN
                    If inTran Then Throw New SqlError("A transaction is already open.")
                    eng.Exec("BEGIN")
                    inTran = True
                    tranId = Interlocked.Increment(nextTran)
                    w.B(&HE3) : w.U16(1 + 1 + 8 + 1) : w.B(8) : w.B(8) : w.I64(tranId) : w.B(0)
                Case 7, 8 ' COMMIT / ROLLBACK
                    r.Str(r.U8())
                    Dim flags = If(r.Pos < d.Length, r.U8(), 0)
                    If inTran Then eng.Exec(If(req = 7, "COMMIT", "ROLLBACK"))
                    inTran = False
                    w.B(&HE3) : w.U16(1 + 1 + 1 + 8) : w.B(If(req = 7, CByte(9), CByte(10))) : w.B(0) : w.B(8) : w.I64(tranId)
                    If (flags And 1) <> 0 Then
                        eng.Exec("BEGIN")
                        inTran = True
                        tranId = Interlocked.Increment(nextTran)
                        w.B(&HE3) : w.U16(1 + 1 + 8 + 1) : w.B(8) : w.B(8) : w.I64(tranId) : w.B(0)
                    End If
                ' Save points and other requests do nothing here, while SQL Server creates save
                ' points and rolls back to them.
                Case Else
                    ' save points and others: accepted
            End Select
            w.Done(0, 0, 0, True)
        Catch ex As Exception
            w.ErrorTok(50000, ex.Message)
            w.Done(2, 0, 0, True)
        End Try
        Send(w)
    End Sub
End Class
