' Stands in for SQL Server: the TDS protocol side of one client connection (pre-login without
' encryption, login, SQL batches, transaction manager requests, reset of pooled connections, attention).
Imports System.Net.Sockets

''' <summary>Builds the tokens of one TDS response.</summary>
Class TokenWriter
    Public ReadOnly Buf As New MemoryStream()
    Private ReadOnly w As New BinaryWriter(Buf, Encoding.Unicode)

    Sub B(v As Integer)
        w.Write(CByte(v And &HFF))
    End Sub
    Sub U16(v As Integer)
        w.Write(CUShort(v And &HFFFF))
    End Sub
    Sub I32(v As Integer)
        w.Write(v)
    End Sub
    Sub I64(v As Long)
        w.Write(v)
    End Sub
    Sub Bytes(v As Byte())
        w.Write(v)
    End Sub
    Sub BVarChar(s As String)
        B(s.Length) : Bytes(Encoding.Unicode.GetBytes(s))
    End Sub
    Sub UsVarChar(s As String)
        U16(s.Length) : Bytes(Encoding.Unicode.GetBytes(s))
    End Sub

    Public Shared ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}   ' Latin1_General, case-insensitive

    Sub EnvChange(type As Integer, newValue As String, oldValue As String)
        B(&HE3) : U16(3 + 2 * (newValue.Length + oldValue.Length))
        B(type) : BVarChar(newValue) : BVarChar(oldValue)
    End Sub
    Sub EnvChangeBin(type As Integer, newValue As Byte(), oldValue As Byte())
        B(&HE3) : U16(3 + newValue.Length + oldValue.Length)
        B(type) : B(newValue.Length) : Bytes(newValue) : B(oldValue.Length) : Bytes(oldValue)
    End Sub

    Sub Done(status As Integer, curCmd As Integer, count As Long, Optional inProc As Boolean = False)
        B(If(inProc, &HFF, &HFD)) : U16(status) : U16(curCmd) : I64(count)
    End Sub

    Sub [Error](number As Integer, msg As String)
        Dim server = "SQLSTUB"
        B(&HAA) : U16(4 + 1 + 1 + 2 + 2 * msg.Length + 1 + 2 * server.Length + 1 + 4)
        ' Every error goes out with class 16, state 1, an empty procedure name and line number 1,
        ' whatever failed, whereas SQL Server reports the actual severity, state, procedure and
        ' line of the error.
        I32(number) : B(1) : B(16) : UsVarChar(msg) : BVarChar(server) : BVarChar("") : I32(1)
    End Sub

    Sub LoginAck()
        Dim prog = "Microsoft SQL Server"
        B(&HAD) : U16(1 + 4 + 1 + 2 * prog.Length + 4)
        ' The acknowledgement always names the same TDS version and server version, whatever the
        ' client asked for, whereas SQL Server answers with a TDS version matched to the client's
        ' login request.
        B(1) : Bytes({&H74, 0, 0, 4}) : BVarChar(prog) : Bytes({15, 0, 0, 0})
    End Sub

    Sub ColMetadata(cols As List(Of Column))
        B(&H81) : U16(cols.Count)
        For Each c In cols
            I32(0) : U16(&H9)   ' user type; nullable, updateable
            Select Case c.Type
                Case ColType.TinyInt : B(&H26) : B(1)
                Case ColType.SmallInt : B(&H26) : B(2)
                Case ColType.Int : B(&H26) : B(4)
                Case ColType.BigInt : B(&H26) : B(8)
                Case ColType.Bit : B(&H68) : B(1)
                Case ColType.Float : B(&H6D) : B(8)
                Case ColType.Real : B(&H6D) : B(4)
                Case ColType.Decimal : B(&H6A) : B(17) : B(c.Precision) : B(c.Scale)
                Case ColType.DateTime : B(&H6F) : B(8)
                Case Else : B(&HE7) : U16(If(c.Max, &HFFFF, 8000)) : Bytes(Collation)
            End Select
            BVarChar(c.Name)
        Next
    End Sub

    Sub Row(cols As List(Of Column), values As Object())
        B(&HD1)
        For i = 0 To cols.Count - 1
            Dim c = cols(i), v = values(i)
            If c.Type = ColType.NVarChar Then
                Dim data = If(v Is Nothing, Nothing, Encoding.Unicode.GetBytes(CStr(v)))
                If c.Max Then
                    If data Is Nothing Then
                        I64(-1)
                    Else
                        I64(data.Length)
                        If data.Length > 0 Then I32(data.Length) : Bytes(data)
                        I32(0)
                    End If
                ElseIf data Is Nothing Then
                    U16(&HFFFF)
                Else
                    U16(data.Length) : Bytes(data)
                End If
                Continue For
            End If
            If v Is Nothing Then B(0) : Continue For
            Select Case c.Type
                Case ColType.TinyInt : B(1) : B(CByte(v))
                Case ColType.SmallInt : B(2) : w.Write(CShort(v))
                Case ColType.Int : B(4) : I32(CInt(v))
                Case ColType.BigInt : B(8) : I64(CLng(v))
                Case ColType.Bit : B(1) : B(If(CBool(v), 1, 0))
                Case ColType.Float : B(8) : w.Write(CDbl(v))
                Case ColType.Real : B(4) : w.Write(CSng(v))
                Case ColType.Decimal
                    Dim d = CDec(v)
                    Dim scaled = Decimal.Truncate(Math.Abs(d) * CDec(Math.Pow(10, c.Scale)))
                    Dim mag = (New Numerics.BigInteger(scaled)).ToByteArray()
                    Dim mb(15) As Byte
                    Array.Copy(mag, mb, Math.Min(mag.Length, 16))
                    B(17) : B(If(d < 0, 0, 1)) : Bytes(mb)
                Case ColType.DateTime
                    Dim dt = CDate(v), base = New DateTime(1900, 1, 1)
                    Dim days = CInt((dt.Date - base).TotalDays)
                    Dim ticks = CInt(Math.Round(dt.TimeOfDay.TotalMilliseconds * 0.3))
                    B(8) : I32(days) : I32(ticks)
            End Select
        Next
    End Sub
End Class

''' <summary>One client connection.</summary>
Class TdsSession
    Private ReadOnly client As TcpClient
    Private ReadOnly stream As NetworkStream
    Private db As DbSession
    Private packetSize As Integer = 4096
    Private transactionId As Long

    Sub New(c As TcpClient)
        client = c
        stream = c.GetStream()
    End Sub

    Sub Run()
        Try
            Do
                Dim type, status As Integer
                Dim msg = ReadMessage(type, status)
                If msg Is Nothing Then Exit Do
                If (status And &H8) <> 0 AndAlso db IsNot Nothing Then db.Reset()   ' reset of a pooled connection
                Select Case type
                    Case 18 : PreLogin()
                    Case 16 : Login(msg)
                    Case 1 : Batch(msg)
                    Case 3 : Rpc(msg)
                    Case 14 : TransactionRequest(msg)
                    Case 6
                        Dim w As New TokenWriter()
                        w.Done(&H20, 0, 0)
                        Send(w)
                    Case Else
                        Dim w As New TokenWriter()
                        w.Error(50000, "The SQL Server stand-in does not support TDS message type " & type & ".")
                        w.Done(2, 0, 0)
                        Send(w)
                End Select
            Loop
        Catch ex As IOException
        Catch ex As SocketException
        Catch ex As Exception
            Console.Error.WriteLine("session: " & ex.ToString())
        Finally
            If db IsNot Nothing Then db.Dispose()
            client.Close()
        End Try
    End Sub

    ''' <summary>Reads packets up to the end of a message; Nothing when the client has gone.</summary>
    Private Function ReadMessage(ByRef type As Integer, ByRef status As Integer) As Byte()
        Dim all As New MemoryStream(), first = True
        Do
            Dim h = ReadExact(8)
            If h Is Nothing Then Return Nothing
            If first Then type = h(0) : status = h(1) : first = False
            Dim len = (CInt(h(2)) << 8) Or h(3)
            Dim body = ReadExact(len - 8)
            If body Is Nothing Then Return Nothing
            all.Write(body, 0, body.Length)
            If (h(1) And 1) <> 0 Then Exit Do
        Loop
        Return all.ToArray()
    End Function

    Private Function ReadExact(n As Integer) As Byte()
        Dim b(n - 1) As Byte, got = 0
        While got < n
            Dim r = stream.Read(b, got, n - got)
            If r <= 0 Then Return Nothing
            got += r
        End While
        Return b
    End Function

    ''' <summary>Sends the tokens as a tabular-result message in packets of the agreed size.</summary>
    Private Sub Send(w As TokenWriter, Optional type As Integer = 4)
        Dim data = w.Buf.ToArray(), pos = 0, id = 1
        Do
            Dim n = Math.Min(packetSize - 8, data.Length - pos)
            Dim last = pos + n >= data.Length
            Dim p(n + 7) As Byte
            p(0) = CByte(type) : p(1) = CByte(If(last, 1, 0))
            p(2) = CByte((n + 8) >> 8) : p(3) = CByte((n + 8) And &HFF)
            p(4) = 0 : p(5) = 51 : p(6) = CByte(id And &HFF) : p(7) = 0
            Array.Copy(data, pos, p, 8, n)
            stream.Write(p, 0, p.Length)
            pos += n : id += 1
            If last Then Exit Do
        Loop
    End Sub

    Private Sub PreLogin()
        ' VERSION, ENCRYPTION (not supported), INSTOPT, THREADID, MARS (off)
        Dim w As New TokenWriter()
        Dim opts = {New Byte() {15, 0, 7, &HD0, 0, 0}, New Byte() {2}, New Byte() {0}, New Byte() {}, New Byte() {0}}
        Dim offset = opts.Length * 5 + 1
        For i = 0 To opts.Length - 1
            w.B(i) : w.B(offset >> 8) : w.B(offset) : w.B(opts(i).Length >> 8) : w.B(opts(i).Length)
            offset += opts(i).Length
        Next
        w.B(&HFF)
        For Each o In opts : w.Bytes(o) : Next
        Send(w)
    End Sub

    Private Shared Function LoginString(msg As Byte(), at As Integer) As String
        Dim ib = BitConverter.ToUInt16(msg, at), cch = BitConverter.ToUInt16(msg, at + 2)
        Return Encoding.Unicode.GetString(msg, ib, cch * 2)
    End Function

    Private Sub Login(msg As Byte())
        ' Only the requested packet size and the database name are read from the login record.
        ' User name and password are never checked, so a login fails only when the catalog cannot
        ' be opened, whereas SQL Server authenticates the user.
        Dim requested = BitConverter.ToInt32(msg, 8)
        Dim database = LoginString(msg, 68)
        Dim w As New TokenWriter()
        Try
            If database = "" Then database = "master"
            db = New DbSession(Catalog.Open(database))
        Catch ex As SqlError
            w.Error(ex.Number, ex.Message)
            w.Done(2, 0, 0)
            Send(w)
            Return
        End Try
        w.EnvChange(1, database, "master")
        w.EnvChangeBin(7, TokenWriter.Collation, {})
        w.EnvChange(2, "us_english", "")
        w.LoginAck()
        Dim size = If(requested >= 512 AndAlso requested <= 32767, requested, 4096)
        w.EnvChange(4, size.ToString(), "4096")
        w.Done(0, 0, 0)
        Send(w)
        packetSize = size
    End Sub

    ''' <summary>Skips the ALL_HEADERS block at the start of a request.</summary>
    Private Shared Function SkipHeaders(msg As Byte()) As Integer
        If msg.Length < 4 Then Return 0
        Dim total = BitConverter.ToInt32(msg, 0)
        If total >= 4 AndAlso total <= msg.Length AndAlso msg.Length >= 22 Then Return total
        Return 0
    End Function

    Private Sub Batch(msg As Byte())
        Dim start = SkipHeaders(msg)
        Respond(Encoding.Unicode.GetString(msg, start, msg.Length - start), Nothing, False)
    End Sub

    ''' <summary>Runs a batch and sends its results; inside a procedure call (sp_executesql) with DONEINPROC.</summary>
    Private Sub Respond(sql As String, params As Dictionary(Of String, Object), proc As Boolean)
        Dim w As New TokenWriter()
        If db Is Nothing Then
            w.Error(50000, "Not logged in.") : w.Done(2, 0, 0) : Send(w) : Return
        End If
        Dim results = db.Execute(sql, params)
        If Settings.Verbose Then Console.WriteLine("batch: " & sql.Replace(vbCr, " ").Replace(vbLf, " ") & If(results.Count > 0 AndAlso results.Last().Kind = "error", "  => " & results.Last().Message, ""))
        If results.Count = 0 AndAlso Not proc Then results.Add(New Result With {.Kind = "done"})
        Dim failed = False
        For i = 0 To results.Count - 1
            Dim r = results(i), more = If(proc OrElse i < results.Count - 1, 1, 0)
            Select Case r.Kind
                Case "rows"
                    w.ColMetadata(r.Columns)
                    For Each row In r.Rows : w.Row(r.Columns, row) : Next
                    w.Done(&H10 Or more, &HC1, r.Rows.Count, proc)
                Case "count"
                    w.Done(&H10 Or more, r.CurCmd, r.Count, proc)
                Case "done"
                    w.Done(more, 0, 0, proc)
                Case "error"
                    w.Error(r.Number, r.Message)
                    w.Done(2 Or more, 0, 0, proc)
                    failed = True
            End Select
        Next
        If proc Then
            w.B(&H79) : w.I32(If(failed, 1, 0))
            w.B(&HFE) : w.U16(If(failed, 2, 0)) : w.U16(&HE0) : w.I64(0)
        End If
        Send(w)
    End Sub

    ''' <summary>A remote procedure call: sp_executesql with its parameters (parameterised SqlCommand).</summary>
    Private Sub Rpc(msg As Byte())
        Dim p = SkipHeaders(msg)
        Dim nameLen = BitConverter.ToUInt16(msg, p), proc As String
        p += 2
        If nameLen = &HFFFF Then
            proc = If(BitConverter.ToUInt16(msg, p) = 10, "sp_executesql", "#" & BitConverter.ToUInt16(msg, p))
            p += 2
        Else
            proc = Encoding.Unicode.GetString(msg, p, nameLen * 2) : p += nameLen * 2
        End If
        p += 2
        Dim values As New List(Of KeyValuePair(Of String, Object))
        Try
            While p < msg.Length
                Dim nl = msg(p)
                Dim pname = Encoding.Unicode.GetString(msg, p + 1, nl * 2).ToLowerInvariant()
                p += 1 + nl * 2 + 1
                values.Add(New KeyValuePair(Of String, Object)(pname, ReadValue(msg, p)))
            End While
        Catch ex As SqlError
            proc = ex.Message
        End Try
        ' Only sp_executesql is run here. Any other procedure name, or a call with no parameters,
        ' gets error 2812, and output parameters are never sent back. SQL Server executes any
        ' stored procedure in the catalog and returns output values.
        If Not proc.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase) OrElse values.Count = 0 Then
            Dim w As New TokenWriter()
            w.Error(2812, If(proc.Contains(" "), proc, "Could not find stored procedure '" & proc & "'."))
            w.Done(2, 0, 0)
            Send(w)
            Return
        End If
        Dim params As New Dictionary(Of String, Object)
        For i = 2 To values.Count - 1
            params(values(i).Key) = values(i).Value
        Next
        Respond(CStr(values(0).Value), params, True)
    End Sub

    ''' <summary>One parameter value (TYPE_INFO and data) as a value SQLite can bind.</summary>
    Private Shared Function ReadValue(m As Byte(), ByRef p As Integer) As Object
        Dim type = m(p)
        p += 1
        Select Case type
            Case &H26, &H68, &H6D, &H6F, &H6E, &H24, &H6A, &H6C
                p += 1
                Dim scale = 0
                If type = &H6A OrElse type = &H6C Then scale = m(p + 1) : p += 2
                Dim len = m(p)
                p += 1
                If len = 0 Then Return Nothing
                Dim at = p
                p += len
                Select Case type
                    Case &H26 : Return If(len = 1, CLng(m(at)), If(len = 2, CLng(BitConverter.ToInt16(m, at)), If(len = 4, CLng(BitConverter.ToInt32(m, at)), BitConverter.ToInt64(m, at))))
                    Case &H68 : Return CLng(If(m(at) <> 0, 1, 0))
                    Case &H6D : Return If(len = 4, CDbl(BitConverter.ToSingle(m, at)), BitConverter.ToDouble(m, at))
                    Case &H6F
                        Dim d = New DateTime(1900, 1, 1).AddDays(If(len = 4, BitConverter.ToUInt16(m, at), BitConverter.ToInt32(m, at)))
                        d = If(len = 4, d.AddMinutes(BitConverter.ToUInt16(m, at + 2)), d.AddMilliseconds(Math.Round(BitConverter.ToInt32(m, at + 4) / 0.3)))
                        Return d.ToString("yyyy-MM-dd HH:mm:ss")
                    Case &H6E
                        Dim v = If(len = 4, CLng(BitConverter.ToInt32(m, at)), (CLng(BitConverter.ToInt32(m, at)) << 32) Or BitConverter.ToUInt32(m, at + 4))
                        Return v / 10000.0
                    Case &H24 : Return New Guid(m.Skip(at).Take(16).ToArray()).ToString()
                    Case Else
                        Dim mag = New Numerics.BigInteger(m.Skip(at + 1).Take(len - 1).Concat({CByte(0)}).ToArray())
                        Dim v = CDbl(mag) / Math.Pow(10, scale)
                        Return If(m(at) = 0, -v, v)
                End Select
            Case &HE7, &HA7, &HEF, &HAF, &HA5, &HAD
                Dim max = BitConverter.ToUInt16(m, p)
                p += 2
                If type <> &HA5 AndAlso type <> &HAD Then p += 5
                Dim data As Byte()
                If max = &HFFFF Then
                    Dim total = BitConverter.ToInt64(m, p)
                    p += 8
                    If total = -1 Then Return Nothing
                    Dim ms As New MemoryStream()
                    Do
                        Dim chunk = BitConverter.ToInt32(m, p)
                        p += 4
                        If chunk = 0 Then Exit Do
                        ms.Write(m, p, chunk) : p += chunk
                    Loop
                    data = ms.ToArray()
                Else
                    Dim len = BitConverter.ToUInt16(m, p)
                    p += 2
                    If len = &HFFFF Then Return Nothing
                    data = m.Skip(p).Take(len).ToArray()
                    p += len
                End If
                If type = &HA5 OrElse type = &HAD Then Return data
                Return If(type = &HE7 OrElse type = &HEF, Encoding.Unicode.GetString(data), Encoding.Latin1.GetString(data))
            Case &H28, &H2A
                Dim scale = 0
                If type = &H2A Then scale = m(p) : p += 1
                Dim len = m(p)
                p += 1
                If len = 0 Then Return Nothing
                Dim at = p
                p += len
                Dim dateAt = at + len - 3
                Dim days = m(dateAt) Or (CInt(m(dateAt + 1)) << 8) Or (CInt(m(dateAt + 2)) << 16)
                Dim d = New DateTime(1, 1, 1).AddDays(days)
                If type = &H2A Then
                    Dim t As Long = 0
                    For k = dateAt - 1 To at Step -1 : t = (t << 8) Or m(k) : Next
                    d = d.AddTicks(CLng(t * Math.Pow(10, 7 - scale)))
                End If
                Return d.ToString("yyyy-MM-dd HH:mm:ss")
            Case &H30 : p += 1 : Return CLng(m(p - 1))
            Case &H34 : p += 2 : Return CLng(BitConverter.ToInt16(m, p - 2))
            Case &H38 : p += 4 : Return CLng(BitConverter.ToInt32(m, p - 4))
            Case &H7F : p += 8 : Return BitConverter.ToInt64(m, p - 8)
            Case &H32 : p += 1 : Return CLng(m(p - 1))
            Case &H3E : p += 8 : Return BitConverter.ToDouble(m, p - 8)
        End Select
        ' Type codes outside the cases above, such as time, datetimeoffset, xml or table-valued
        ' parameters, end with this error, whereas SQL Server accepts them.
        Throw New SqlError("Parameter type 0x" & type.ToString("X2") & " is not supported by the stand-in.")
    End Function

    Private Sub TransactionRequest(msg As Byte())
        Dim start = SkipHeaders(msg)
        Dim request = BitConverter.ToUInt16(msg, start)
        Dim w As New TokenWriter()
        Try
            Select Case request
                Case 5  ' begin
                    db.BeginTransaction()
                    transactionId += 1
                    w.EnvChangeBin(8, BitConverter.GetBytes(transactionId), {})
                Case 7, 8  ' commit, rollback
                    db.EndTransaction(request = 7)
                    w.EnvChangeBin(If(request = 7, 9, 10), {}, BitConverter.GetBytes(transactionId))
                ' Only begin, commit and rollback are handled. Other transaction manager requests,
                ' such as save points or distributed-transaction requests, get error 50000 here,
                ' whereas SQL Server carries them out.
                Case Else
                    Throw New SqlError("Transaction request " & request & " is not supported.")
            End Select
            w.Done(0, 0, 0)
        Catch ex As Exception When TypeOf ex Is SqlError OrElse TypeOf ex Is SqliteException
            w.Error(50000, ex.Message)
            w.Done(2, 0, 0)
        End Try
        Send(w)
    End Sub
End Class
