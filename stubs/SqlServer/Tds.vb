' Part of a stand-in for SQL Server used to run the application here (it is not SQL Server).
' TdsSession serves one client connection: the part of TDS 7.4 that Mono's System.Data.SqlClient
' uses (PRELOGIN without TLS, LOGIN7, SQL batches, sp_executesql RPCs, transaction manager
' requests, attention). Results come from SqlEngine, that is from SQLite.

Public Class TdsSession
    ''' <summary>
    ''' The server always reports version 11.0.2100 in PRELOGIN and LOGINACK, whatever the client
    ''' expects, while SQL Server reports the version and build it actually runs.
    ''' </summary>
    Public Const VersionMajor As Byte = 11, VersionMinor As Byte = 0, VersionBuild As Integer = 2100
    Public Shared ReadOnly ProductVersion As String = VersionMajor & "." & VersionMinor & "." & VersionBuild & ".0"
    ' Japanese_CI_AS: LCID 0x0411, ignore case; sort id 0.
    Private Shared ReadOnly Collation As Byte() = {&H11, &H4, &H10, &H0, &H0}

    Private ReadOnly client As TcpClient
    Private ReadOnly net As NetworkStream
    Private ReadOnly dbFile As String
    Private ReadOnly spid As Integer
    Private engine As SqlEngine
    Private packetSize As Integer = 4096, newPacketSize As Integer = 4096
    Private packetId As Integer = 1
    Private ReadOnly o As New ByteWriter()
    Private txCount As Long, txId As Long

    Public Sub New(client As TcpClient, dbFile As String, spid As Integer)
        Me.client = client : Me.dbFile = dbFile : Me.spid = spid
        client.NoDelay = True
        net = client.GetStream()
    End Sub

    Public Sub Run()
        Try
            Do
                Dim type = 0, status = 0
                Dim msg = ReadMessage(type, status)
                If msg Is Nothing Then Exit Do
                ' A reset request on a reused pooled connection here only rolls back an open
                ' transaction and acknowledges the reset, while SQL Server also restores the
                ' session's SET options and drops its temporary objects and other session state.
                If (status And &H8) <> 0 AndAlso engine IsNot Nothing Then  ' pooled connection reused
                    Program.Log("reset " & spid)
                    If engine.InTransaction Then engine.Rollback()
                    EnvChange(18, {}, {})
                End If
                Try
                    Select Case type
                        Case 18 : OnPrelogin()
                        Case 16 : OnLogin(msg)
                        Case 1 : OnBatch(msg)
                        Case 3 : OnRpc(msg)
                        Case 14 : OnTransaction(msg)
                        Case 6 : Program.Log("attention " & spid) : Done(&HFD, &H20, 0, 0)  ' acknowledge
                        Case Else : Throw New NotSupportedException("TDS packet type " & type & " is not supported")
                    End Select
                Catch ex As Exception When Not TypeOf ex Is IOException
                    Program.Log("  failed: " & ex.ToString())
                    If type = 16 OrElse type = 18 Then Throw
                    o.SetLength(0)
                    ' Every failure in a request goes out as error number 50000 with state 1 and
                    ' severity 16, while SQL Server sends the specific number, state and severity
                    ' of each error.
                    ErrorToken(50000, ex.Message)
                    Done(&HFD, &H2, 0, 0)
                End Try
                Flush(True)
                packetSize = newPacketSize
            Loop
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is SocketException OrElse TypeOf ex Is ObjectDisposedException
            ' the client went away
        Catch ex As Exception
            Console.Error.WriteLine("connection " & spid & ": " & ex.Message)
        Finally
            If engine IsNot Nothing Then engine.Dispose()
            client.Close()
        End Try
    End Sub

    ' ---- packets ---------------------------------------------------------------------------------

    ''' <summary>One message, reassembled from its packets (up to the one with the EOM bit).</summary>
    Private Function ReadMessage(ByRef type As Integer, ByRef status As Integer) As Byte()
        Dim ms As New MemoryStream()
        Dim header(7) As Byte
        Do
            If Not ReadExact(header, 8) Then Return Nothing
            type = header(0)
            status = status Or header(1)
            Dim body(((CInt(header(2)) << 8) Or header(3)) - 9) As Byte
            If Not ReadExact(body, body.Length) Then Return Nothing
            ms.Write(body, 0, body.Length)
            If (header(1) And 1) <> 0 Then Return ms.ToArray()
        Loop
    End Function

    Private Function ReadExact(buf As Byte(), count As Integer) As Boolean
        Dim got = 0
        While got < count
            Dim n = net.Read(buf, got, count - got)
            If n <= 0 Then Return False
            got += n
        End While
        Return True
    End Function

    ''' <summary>Sends what is buffered as reply packets of at most the negotiated size; unless final,
    ''' keeps back the part that does not fill a packet.</summary>
    Private Sub Flush(final As Boolean)
        Dim data = o.ToArray()
        Dim max = packetSize - 8, pos = 0
        While data.Length - pos > max OrElse (final AndAlso (pos < data.Length OrElse data.Length = 0))
            Dim n = Math.Min(max, data.Length - pos)
            Dim last = final AndAlso pos + n = data.Length
            Dim packet(n + 7) As Byte
            packet(0) = 4 : packet(1) = If(last, CByte(1), CByte(0))
            packet(2) = CByte((n + 8) >> 8) : packet(3) = CByte((n + 8) And &HFF)
            packet(4) = CByte((spid >> 8) And &HFF) : packet(5) = CByte(spid And &HFF)
            packet(6) = CByte(packetId And &HFF)
            Buffer.BlockCopy(data, pos, packet, 8, n)
            net.Write(packet, 0, packet.Length)
            packetId += 1
            pos += n
            If last Then Exit While
        End While
        o.SetLength(0)
        If pos < data.Length Then o.Raw(data, pos, data.Length - pos)
    End Sub

    Private Shared Function AllHeadersLength(msg As Byte()) As Integer
        If msg.Length < 4 Then Return 0
        Dim n = BitConverter.ToInt32(msg, 0)
        Return If(n >= 4 AndAlso n <= msg.Length, n, 0)
    End Function

    ' ---- requests --------------------------------------------------------------------------------

    Private Sub OnPrelogin()
        ' VERSION, ENCRYPTION = 2 (not supported: no TLS), INSTOPT = 0, MARS = 0
        Dim options = {New Byte() {VersionMajor, VersionMinor, CByte(VersionBuild >> 8), CByte(VersionBuild And &HFF), 0, 0},
                       New Byte() {2}, New Byte() {0}, New Byte() {0}}
        Dim ids = {0, 1, 2, 4}
        Dim offset = options.Length * 5 + 1
        For i = 0 To options.Length - 1
            o.U8(ids(i)) : o.U8(offset >> 8) : o.U8(offset And &HFF) : o.U8(0) : o.U8(options(i).Length)
            offset += options(i).Length
        Next
        o.U8(&HFF)
        For Each opt In options : o.Raw(opt) : Next
    End Sub

    ''' <summary>
    ''' The password is never read and no credential is checked, so any login succeeds, while SQL
    ''' Server checks them and refuses a bad login with error 18456.
    ''' </summary>
    Private Sub OnLogin(msg As Byte())
        Dim wanted = BitConverter.ToInt32(msg, 8)
        Dim field = Function(at As Integer) Encoding.Unicode.GetString(msg, BitConverter.ToUInt16(msg, at), BitConverter.ToUInt16(msg, at + 2) * 2)
        Dim db = field(68)
        If db = "" Then db = "master"
        Program.Log("login " & spid & ": user " & field(40) & ", app " & field(48) & ", database " & db)
        engine = New SqlEngine(dbFile, db)
        EnvChangeText(1, db, "master")
        EnvChange(7, Collation, {})
        EnvChangeText(2, "us_english", "")
        Dim ack As New ByteWriter()
        ack.U8(1) : ack.Raw({&H74, 0, 0, 4})                       ' SQL_TSQL, TDS 7.4
        ack.BVar("Microsoft SQL Server")
        ack.U8(VersionMajor) : ack.U8(VersionMinor) : ack.U8(VersionBuild >> 8) : ack.U8(VersionBuild And &HFF)
        Token(&HAD, ack)
        Dim size = If(wanted >= 512 AndAlso wanted <= 32767, wanted, 4096)
        EnvChangeText(4, size.ToString(), packetSize.ToString())
        Done(&HFD, 0, 0, 0)
        newPacketSize = size                                        ' applies after this reply
    End Sub

    Private Sub OnBatch(msg As Byte())
        Dim at = AllHeadersLength(msg)
        Dim sql = Encoding.Unicode.GetString(msg, at, msg.Length - at)
        Program.Log("batch " & spid & ": " & sql)
        WriteResults(engine.Execute(sql, Nothing), False)
    End Sub

    Private Sub OnRpc(msg As Byte())
        Dim r As New ByteReader(msg) With {.Pos = AllHeadersLength(msg)}
        Do
            Dim nameLen = r.U16()
            Dim proc = If(nameLen = &HFFFF, "#" & r.U16(), r.UStr(nameLen))
            r.U16()                                                 ' option flags
            Dim params As New List(Of KeyValuePair(Of String, Object))
            While r.Pos < msg.Length AndAlso msg(r.Pos) <> &H80 AndAlso msg(r.Pos) < &HFE
                Dim name = r.BStr()
                r.U8()                                              ' status flags
                params.Add(New KeyValuePair(Of String, Object)(name, r.TypedValue()))
            End While
            Dim failed = False
            ' Only sp_executesql, by name or by procedure id 10, is run here. Any other procedure
            ' gets error 2812, including the other system procedures such as sp_prepare and
            ' sp_execute, and stored procedures. SQL Server would run them.
            If (proc = "#10" OrElse proc.ToLowerInvariant().EndsWith("sp_executesql")) AndAlso params.Count > 0 Then
                Dim values As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
                ' The second parameter, the declaration list of the statement's parameters, is
                ' skipped, so each value keeps the type it arrived with, while SQL Server converts
                ' each value to the type declared there.
                For Each p In params.Skip(2)
                    values(p.Key) = p.Value
                Next
                Program.Log("rpc " & spid & ": " & CStr(params(0).Value) & "  " &
                            String.Join(", ", values.Select(Function(p) p.Key & "=" & Convert.ToString(p.Value))))
                Dim results = engine.Execute(CStr(params(0).Value), values)
                WriteResults(results, True)
                failed = results.Any(Function(x) x.ErrorMessage IsNot Nothing)
            Else
                ErrorToken(2812, "Could not find stored procedure '" & proc & "'.")
                failed = True
            End If
            o.U8(&H79) : o.I32(0)                                   ' RETURNSTATUS
            Dim last = r.Pos >= msg.Length
            Done(&HFE, If(failed, 2, 0) Or If(last, 0, 1), 0, 0)
            If last Then Exit Do
            r.U8()                                                  ' batch separator
        Loop
    End Sub

    ''' <summary>Transaction manager request: begin (5), commit (7), rollback (8).</summary>
    Private Sub OnTransaction(msg As Byte())
        Dim r As New ByteReader(msg) With {.Pos = AllHeadersLength(msg)}
        Dim request = r.U16()
        Program.Log("transaction " & spid & ": request " & request)
        Try
            Select Case request
                Case 5
                    ' The isolation level and transaction name sent with a begin request are not
                    ' read, while SQL Server applies that isolation level to the new transaction.
                    BeginTransaction()
                Case 7, 8
                    r.BStr()                                         ' transaction name
                    Dim flags = If(r.Pos < msg.Length, r.U8(), 0)
                    If request = 7 Then engine.Commit() Else engine.Rollback()
                    EnvChange(If(request = 7, 9, 10), {}, BitConverter.GetBytes(txId))
                    If (flags And 1) <> 0 Then BeginTransaction()
                ' Savepoint requests (9) and the distributed transaction requests end in an error
                ' here, while SQL Server carries them out.
                Case Else
                    Throw New NotSupportedException("transaction manager request " & request & " is not supported")
            End Select
            Done(&HFD, 0, 0, 0)
        Catch ex As Exception When TypeOf ex Is SqliteException OrElse TypeOf ex Is NotSupportedException
            ErrorToken(50000, ex.Message.Replace(vbCr, "").Replace(vbLf, " "))
            Done(&HFD, &H2, 0, 0)
        End Try
    End Sub

    Private Sub BeginTransaction()
        engine.BeginTransaction()
        txCount += 1
        txId = (CLng(spid) << 32) Or txCount
        EnvChange(8, BitConverter.GetBytes(txId), {})
    End Sub

    ' ---- results ---------------------------------------------------------------------------------

    Private Sub WriteResults(results As List(Of StmtResult), rpc As Boolean)
        Dim doneToken = If(rpc, &HFF, &HFD)
        For i = 0 To results.Count - 1
            Dim r = results(i)
            Dim more = If(rpc OrElse i < results.Count - 1, 1, 0)
            If r.ErrorMessage IsNot Nothing Then
                ErrorToken(r.ErrorNumber, r.ErrorMessage)
                Done(doneToken, &H2 Or more, 0, 0)
            ElseIf r.Columns IsNot Nothing Then
                ResultSet(r)
                Done(doneToken, &H10 Or more, &HC1, r.Count)
            ElseIf r.Count >= 0 Then
                Dim cmd = If(r.Verb = "INSERT", &HC3, If(r.Verb = "DELETE", &HC4, &HC5))
                Done(doneToken, &H10 Or more, cmd, r.Count)
            Else
                Done(doneToken, more, 0, 0)
            End If
        Next
        If results.Count = 0 AndAlso Not rpc Then Done(&HFD, 0, 0, 0)
    End Sub

    Private Sub ResultSet(r As StmtResult)
        Dim types = Enumerable.Range(0, r.Columns.Count).Select(Function(i) ColumnType.Infer(r.DeclTypes(i), r.Rows, i)).ToArray()
        o.U8(&H81) : o.U16(types.Length)                            ' COLMETADATA
        For i = 0 To types.Length - 1
            o.I32(0) : o.U16(&H1)                                   ' user type, flags: nullable
            types(i).WriteTypeInfo(o, Collation)
            Dim name = r.Columns(i)
            o.BVar(If(name.Length > 128, name.Substring(0, 128), name))
        Next
        For Each row In r.Rows
            o.U8(&HD1)                                              ' ROW
            For i = 0 To types.Length - 1
                types(i).WriteValue(o, row(i))
            Next
            If o.Length > 4 * packetSize Then Flush(False)
        Next
    End Sub

    ' ---- tokens ----------------------------------------------------------------------------------

    Private Sub Token(id As Integer, body As ByteWriter)
        o.U8(id) : o.U16(CInt(body.Length)) : o.Raw(body.ToArray())
    End Sub

    Private Sub Done(token As Integer, status As Integer, curCmd As Integer, count As Long)
        o.U8(token) : o.U16(status) : o.U16(curCmd) : o.I64(Math.Max(0, count))
    End Sub

    Private Sub ErrorToken(number As Integer, message As String)
        Dim w As New ByteWriter()
        w.I32(number) : w.U8(1) : w.U8(16)                          ' state 1, class 16
        w.USVar(If(message.Length > 4000, message.Substring(0, 4000), message))
        ' The line number is always 1 and the procedure name always empty, while SQL Server
        ' reports the line and procedure where the error arose.
        w.BVar(Environment.MachineName) : w.BVar("") : w.I32(1)
        Token(&HAA, w)
    End Sub

    Private Sub EnvChange(type As Integer, newValue As Byte(), oldValue As Byte())
        Dim w As New ByteWriter()
        w.U8(type) : w.U8(newValue.Length) : w.Raw(newValue) : w.U8(oldValue.Length) : w.Raw(oldValue)
        Token(&HE3, w)
    End Sub

    Private Sub EnvChangeText(type As Integer, newValue As String, oldValue As String)
        Dim w As New ByteWriter()
        w.U8(type) : w.BVar(newValue) : w.BVar(oldValue)
        Token(&HE3, w)
    End Sub
End Class

''' <summary>The TDS type a result column is sent as: from its declared type in SQLite, or, for an
''' expression, from its values. Every column is sent nullable.</summary>
Public Class ColumnType
    Public Enum Kinds
        Int1
        Int2
        Int4
        Int8
        Bit
        Float
        Dec
        DateTimeN
        Text
        Binary
    End Enum

    Public Kind As Kinds
    Public Scale As Integer

    ''' <summary>
    ''' Date, datetime2 and datetimeoffset columns are all sent as the older datetime type, and time
    ''' and uniqueidentifier columns are sent as text. SQL Server sends each with its own TDS type:
    ''' DATEN, DATETIME2N, DATETIMEOFFSETN, TIMEN and GUID.
    ''' </summary>
    Private Shared ReadOnly Declared As New Dictionary(Of String, Kinds) From {
        {"tinyint", Kinds.Int1}, {"smallint", Kinds.Int2}, {"int", Kinds.Int4}, {"integer", Kinds.Int4}, {"bigint", Kinds.Int8},
        {"bit", Kinds.Bit}, {"boolean", Kinds.Bit}, {"float", Kinds.Float}, {"real", Kinds.Float}, {"double", Kinds.Float},
        {"datetime", Kinds.DateTimeN}, {"smalldatetime", Kinds.DateTimeN}, {"date", Kinds.DateTimeN}, {"datetime2", Kinds.DateTimeN},
        {"datetimeoffset", Kinds.DateTimeN}, {"char", Kinds.Text}, {"varchar", Kinds.Text}, {"nchar", Kinds.Text},
        {"nvarchar", Kinds.Text}, {"text", Kinds.Text}, {"ntext", Kinds.Text}, {"xml", Kinds.Text}, {"uniqueidentifier", Kinds.Text},
        {"sysname", Kinds.Text}, {"time", Kinds.Text}, {"clob", Kinds.Text}, {"binary", Kinds.Binary}, {"varbinary", Kinds.Binary},
        {"image", Kinds.Binary}, {"blob", Kinds.Binary}, {"timestamp", Kinds.Binary}, {"rowversion", Kinds.Binary}}
    Private Shared ReadOnly DateText As New Regex("^\d{4}-\d{2}-\d{2} \d{2}:\d{2}:\d{2}(\.\d{1,7})?$")
    Private Shared ReadOnly Day0 As New DateTime(1900, 1, 1)

    Public Shared Function Infer(decl As String, rows As List(Of Object()), col As Integer) As ColumnType
        Dim m = Regex.Match(decl.ToLowerInvariant(), "^\s*(\w+)\s*(?:\(\s*(\d+)\s*(?:,\s*(\d+)\s*)?\))?")
        Dim name = If(m.Success, m.Groups(1).Value, "")
        If name = "decimal" OrElse name = "numeric" Then
            Return New ColumnType With {.Kind = Kinds.Dec, .Scale = If(m.Groups(3).Success, Math.Min(38, CInt(m.Groups(3).Value)), 0)}
        End If
        ' Money and smallmoney columns go out as decimal with scale 4, not as SQL Server's MONEYN
        ' type.
        If name.EndsWith("money") Then Return New ColumnType With {.Kind = Kinds.Dec, .Scale = 4}
        If Declared.ContainsKey(name) Then Return New ColumnType With {.Kind = Declared(name)}
        ' An expression: judge by all its values (COUNT(*) and the like come out as int).
        Dim hasText = False, allDates = True, hasInt = False, big = False, hasReal = False, hasBlob = False
        For Each row In rows
            Dim v = row(col)
            If v Is Nothing OrElse TypeOf v Is DBNull Then Continue For
            If TypeOf v Is String Then
                hasText = True
                allDates = allDates AndAlso DateText.IsMatch(CStr(v))
            ElseIf TypeOf v Is Byte() Then
                hasBlob = True
            ElseIf TypeOf v Is Double OrElse TypeOf v Is Single OrElse TypeOf v Is Decimal Then
                hasReal = True
            ElseIf TypeOf v Is DateTime Then
                hasText = True
            Else
                hasInt = True
                Dim l = Convert.ToInt64(v)
                big = big OrElse l > Integer.MaxValue OrElse l < Integer.MinValue
            End If
        Next
        Dim k = If(hasBlob, Kinds.Binary, If(hasText, If(allDates AndAlso Not hasInt AndAlso Not hasReal, Kinds.DateTimeN, Kinds.Text),
                If(hasReal, Kinds.Float, If(hasInt, If(big, Kinds.Int8, Kinds.Int4), Kinds.Text))))
        Return New ColumnType With {.Kind = k}
    End Function

    Public Sub WriteTypeInfo(o As ByteWriter, collation As Byte())
        Select Case Kind
            Case Kinds.Int1 : o.U8(&H26) : o.U8(1)                   ' INTN
            Case Kinds.Int2 : o.U8(&H26) : o.U8(2)
            Case Kinds.Int4 : o.U8(&H26) : o.U8(4)
            Case Kinds.Int8 : o.U8(&H26) : o.U8(8)
            Case Kinds.Bit : o.U8(&H68) : o.U8(1)                    ' BITN
            Case Kinds.Float : o.U8(&H6D) : o.U8(8)                  ' FLTN
            ' Precision is always sent as 38 with a 17-byte value, whatever precision the column
            ' declares, while SQL Server sends the declared precision and the length that matches
            ' it.
            Case Kinds.Dec : o.U8(&H6A) : o.U8(17) : o.U8(38) : o.U8(Scale)   ' DECIMALN
            Case Kinds.DateTimeN : o.U8(&H6F) : o.U8(8)                   ' DATETIMN
            ' Every text column is sent as nvarchar(max) and every binary column as
            ' varbinary(max), whatever length or char/varchar kind was declared, while SQL Server
            ' sends the declared type and length.
            Case Kinds.Text : o.U8(&HE7) : o.U16(&HFFFF) : o.Raw(collation)   ' NVARCHAR(MAX)
            Case Kinds.Binary : o.U8(&HA5) : o.U16(&HFFFF)           ' VARBINARY(MAX)
        End Select
    End Sub

    ''' <summary>Writes a value; one that does not fit the column's type goes as NULL.</summary>
    Public Sub WriteValue(o As ByteWriter, v As Object)
        If v IsNot Nothing AndAlso TypeOf v Is DBNull Then v = Nothing
        Select Case Kind
            Case Kinds.Int1, Kinds.Int2, Kinds.Int4, Kinds.Int8
                Dim size = If(Kind = Kinds.Int1, 1, If(Kind = Kinds.Int2, 2, If(Kind = Kinds.Int4, 4, 8)))
                Dim l As Long
                Dim ok = ToLong(v, l)
                If ok AndAlso size = 1 Then ok = l >= 0 AndAlso l <= 255
                If ok AndAlso size = 2 Then ok = l >= Short.MinValue AndAlso l <= Short.MaxValue
                If ok AndAlso size = 4 Then ok = l >= Integer.MinValue AndAlso l <= Integer.MaxValue
                If Not ok Then o.U8(0) : Return
                o.U8(size) : o.Raw(BitConverter.GetBytes(l), 0, size)
            Case Kinds.Bit
                Dim l As Long
                If Not ToLong(v, l) Then o.U8(0) : Return
                o.U8(1) : o.U8(If(l <> 0, 1, 0))
            Case Kinds.Float
                Dim d As Double
                If Not ToDouble(v, d) Then o.U8(0) : Return
                o.U8(8) : o.Raw(BitConverter.GetBytes(d))
            Case Kinds.Dec
                Dim d As Double, dv As Decimal
                Try
                    If TypeOf v Is Decimal Then
                        dv = CDec(v)
                    ElseIf ToDouble(v, d) Then
                        dv = CDec(d)
                    Else
                        o.U8(0) : Return
                    End If
                    dv = Decimal.Truncate(Decimal.Round(dv, Scale, MidpointRounding.AwayFromZero) * CDec(Math.Pow(10, Scale)))
                Catch ex As OverflowException
                    o.U8(0) : Return
                End Try
                Dim bits = Decimal.GetBits(dv)
                o.U8(17) : o.U8(If(dv < 0, 0, 1)) : o.I32(bits(0)) : o.I32(bits(1)) : o.I32(bits(2)) : o.I32(0)
            Case Kinds.DateTimeN
                Dim dt As DateTime
                If TypeOf v Is DateTime Then
                    dt = CDate(v)
                ElseIf TypeOf v Is String AndAlso SqlEngine.ParseDate(CStr(v), True).HasValue Then
                    dt = SqlEngine.ParseDate(CStr(v), True).Value
                Else
                    o.U8(0) : Return
                End If
                If dt.Year < 1753 Then o.U8(0) : Return
                Dim ticks = CLng(Math.Round(dt.TimeOfDay.Ticks * 300.0 / TimeSpan.TicksPerSecond))
                Dim days = (dt.Date - Day0).Days
                If ticks >= 300L * 86400 Then ticks = 0 : days += 1
                o.U8(8) : o.I32(days) : o.I32(CInt(ticks))
            Case Kinds.Text
                If v Is Nothing Then o.I64(-1) : Return
                Dim s As String
                If TypeOf v Is DateTime Then
                    s = SqlEngine.FormatDate(CDate(v))
                ElseIf TypeOf v Is Byte() Then
                    s = Encoding.UTF8.GetString(CType(v, Byte()))
                ElseIf TypeOf v Is Boolean Then
                    s = If(CBool(v), "1", "0")
                Else
                    s = Convert.ToString(v, CultureInfo.InvariantCulture)
                End If
                Plp(o, Encoding.Unicode.GetBytes(s))
            Case Kinds.Binary
                If v Is Nothing Then o.I64(-1) : Return
                Plp(o, If(TryCast(v, Byte()), Encoding.UTF8.GetBytes(Convert.ToString(v, CultureInfo.InvariantCulture))))
        End Select
    End Sub

    Private Shared Sub Plp(o As ByteWriter, data As Byte())
        o.I64(data.Length)
        If data.Length > 0 Then o.I32(data.Length) : o.Raw(data)
        o.I32(0)
    End Sub

    Private Shared Function ToLong(v As Object, ByRef l As Long) As Boolean
        If v Is Nothing Then Return False
        If TypeOf v Is Boolean Then l = If(CBool(v), 1, 0) : Return True
        If TypeOf v Is String Then
            If Long.TryParse(CStr(v).Trim(), NumberStyles.Integer, CultureInfo.InvariantCulture, l) Then Return True
        End If
        Dim d As Double
        If TypeOf v Is Long OrElse TypeOf v Is Integer OrElse TypeOf v Is Short OrElse TypeOf v Is Byte Then l = Convert.ToInt64(v) : Return True
        If Not ToDouble(v, d) OrElse d > Long.MaxValue OrElse d < Long.MinValue Then Return False
        l = CLng(Math.Truncate(d))
        Return True
    End Function

    Private Shared Function ToDouble(v As Object, ByRef d As Double) As Boolean
        If v Is Nothing OrElse TypeOf v Is DateTime OrElse TypeOf v Is Byte() Then Return False
        If TypeOf v Is String Then
            Return Double.TryParse(CStr(v).Trim(), NumberStyles.Float, CultureInfo.InvariantCulture, d)
        End If
        d = Convert.ToDouble(v, CultureInfo.InvariantCulture)
        Return Not Double.IsNaN(d) AndAlso Not Double.IsInfinity(d)
    End Function
End Class

''' <summary>Little-endian writer for TDS tokens.</summary>
Public Class ByteWriter
    Inherits MemoryStream
    Public Sub U8(v As Integer)
        WriteByte(CByte(v And &HFF))
    End Sub
    Public Sub U16(v As Integer)
        U8(v) : U8(v >> 8)
    End Sub
    Public Sub I32(v As Integer)
        Raw(BitConverter.GetBytes(v))
    End Sub
    Public Sub I64(v As Long)
        Raw(BitConverter.GetBytes(v))
    End Sub
    Public Sub Raw(b As Byte(), Optional offset As Integer = 0, Optional count As Integer = -1)
        Write(b, offset, If(count < 0, b.Length - offset, count))
    End Sub
    Public Sub BVar(text As String)
        U8(text.Length) : Raw(Encoding.Unicode.GetBytes(text))
    End Sub
    Public Sub USVar(text As String)
        U16(text.Length) : Raw(Encoding.Unicode.GetBytes(text))
    End Sub
End Class

''' <summary>Little-endian reader for requests, including typed RPC parameter values.</summary>
Public Class ByteReader
    Private ReadOnly d As Byte()
    Public Pos As Integer
    Private Shared ReadOnly Day0 As New DateTime(1900, 1, 1)

    Public Sub New(data As Byte())
        d = data
    End Sub
    Public Function U8() As Integer
        Pos += 1 : Return d(Pos - 1)
    End Function
    Public Function U16() As Integer
        Pos += 2 : Return BitConverter.ToUInt16(d, Pos - 2)
    End Function
    Public Function I32() As Integer
        Pos += 4 : Return BitConverter.ToInt32(d, Pos - 4)
    End Function
    Public Function I64() As Long
        Pos += 8 : Return BitConverter.ToInt64(d, Pos - 8)
    End Function
    Public Function Bytes(n As Integer) As Byte()
        Dim b(n - 1) As Byte
        Buffer.BlockCopy(d, Pos, b, 0, n) : Pos += n
        Return b
    End Function
    Public Function UStr(chars As Integer) As String
        Return Encoding.Unicode.GetString(Bytes(chars * 2))
    End Function
    Public Function BStr() As String
        Return UStr(U8())
    End Function
    ''' <summary>Little-endian unsigned integer of n bytes.</summary>
    Private Function UInt(n As Integer) As Long
        Dim v As Long = 0
        For i = n - 1 To 0 Step -1 : v = (v << 8) Or d(Pos + i) : Next
        Pos += n
        Return v
    End Function
    Private Function Plp() As Byte()
        If I64() = -1 Then Return Nothing
        Dim ms As New MemoryStream()
        Do
            Dim n = I32()
            If n = 0 Then Return ms.ToArray()
            ms.Write(d, Pos, n) : Pos += n
        Loop
    End Function

    ''' <summary>TYPE_INFO followed by the value, as sent for an RPC parameter.</summary>
    Public Function TypedValue() As Object
        Dim t = U8()
        Select Case t
            Case &H1F : Return Nothing                                          ' NULL
            Case &H30 : Return FixedValue(&H26, 1)                              ' tinyint, bit, smallint, int, bigint
            Case &H32 : Return FixedValue(&H68, 1)
            Case &H34 : Return FixedValue(&H26, 2)
            Case &H38 : Return FixedValue(&H26, 4)
            Case &H7F : Return FixedValue(&H26, 8)
            Case &H3B : Return FixedValue(&H6D, 4)                              ' real, float
            Case &H3E : Return FixedValue(&H6D, 8)
            Case &H3D : Return FixedValue(&H6F, 8)                              ' datetime, smalldatetime
            Case &H3A : Return FixedValue(&H6F, 4)
            Case &H3C : Return FixedValue(&H6E, 8)                              ' money, smallmoney
            Case &H7A : Return FixedValue(&H6E, 4)
            Case &H24, &H26, &H68, &H6D, &H6E, &H6F                             ' GUID, INTN, BITN, FLTN, MONEYN, DATETIMN
                U8()
                Dim n = U8()
                Return If(n = 0, Nothing, FixedValue(t, n))
            Case &H6A, &H6C                                                     ' DECIMALN, NUMERICN
                U8() : U8()
                Dim scale = U8(), n = U8()
                If n = 0 Then Return Nothing
                Dim positive = U8() = 1
                Dim mag = Bytes(n - 1)
                Dim v As Decimal = 0
                For i = mag.Length - 1 To 0 Step -1 : v = v * 256D + mag(i) : Next
                For i = 1 To scale : v /= 10D : Next
                Return If(positive, v, -v)
            Case &H28                                                           ' DATEN
                If U8() = 0 Then Return Nothing
                Return New DateTime(1, 1, 1).AddDays(UInt(3))
            Case &H29, &H2A, &H2B                                               ' TIMEN, DATETIME2N, DATETIMEOFFSETN
                Dim scale = U8(), n = U8()
                If n = 0 Then Return Nothing
                Dim timeLen = If(scale <= 2, 3, If(scale <= 4, 4, 5))
                Dim time = TimeSpan.FromTicks(UInt(timeLen) * CLng(Math.Pow(10, 7 - scale)))
                If t = &H29 Then Return time.ToString()
                Dim value = New DateTime(1, 1, 1).AddDays(UInt(3)).Add(time)
                If t = &H2B Then
                    Pos += 2
                    value = value.AddMinutes(BitConverter.ToInt16(d, Pos - 2))
                End If
                Return value
            Case &HA5, &HA7, &HAD, &HAF, &HE7, &HEF                             ' var/char/binary types
                Dim maxLen = U16()
                If t <> &HA5 AndAlso t <> &HAD Then Pos += 5                    ' collation
                Dim data As Byte()
                If maxLen = &HFFFF Then
                    data = Plp()
                Else
                    Dim n = U16()
                    data = If(n = &HFFFF, Nothing, Bytes(n))
                End If
                If data Is Nothing Then Return Nothing
                If t = &HE7 OrElse t = &HEF Then Return Encoding.Unicode.GetString(data)
                If t = &HA7 OrElse t = &HAF Then Return AnsiText(data)
                Return data
            Case &H22, &H23, &H63                                               ' IMAGE, TEXT, NTEXT
                I32()
                If t <> &H22 Then Pos += 5
                Dim n = I32()
                If n = -1 Then Return Nothing
                Dim data = Bytes(n)
                Return If(t = &H63, CObj(Encoding.Unicode.GetString(data)), If(t = &H23, CObj(AnsiText(data)), data))
        End Select
        Throw New NotSupportedException("parameter type 0x" & t.ToString("X2") & " is not supported")
    End Function

    Private Function FixedValue(t As Integer, n As Integer) As Object
        Select Case t
            Case &H26
                Dim raw = Bytes(n)
                Select Case n
                    Case 1 : Return raw(0)
                    Case 2 : Return BitConverter.ToInt16(raw, 0)
                    Case 4 : Return BitConverter.ToInt32(raw, 0)
                    Case Else : Return BitConverter.ToInt64(raw, 0)
                End Select
            Case &H68 : Return U8() <> 0
            Case &H6D
                Dim raw = Bytes(n)
                Return If(n = 4, CDbl(BitConverter.ToSingle(raw, 0)), BitConverter.ToDouble(raw, 0))
            Case &H6E
                If n = 4 Then Return I32() / 10000D
                Dim hi = CLng(I32()), lo = CLng(I32()) And &HFFFFFFFFL
                Return ((hi << 32) Or lo) / 10000D
            Case &H6F
                If n = 4 Then
                    Dim days = U16(), minutes = U16()
                    Return Day0.AddDays(days).AddMinutes(minutes)
                End If
                Dim dayCount = I32(), ticks = CLng(I32()) And &HFFFFFFFFL
                Return Day0.AddDays(dayCount).AddMilliseconds(Math.Round(ticks * 1000.0 / 300.0))
            Case &H24 : Return New Guid(Bytes(16))
        End Select
        Throw New NotSupportedException("parameter type 0x" & t.ToString("X2") & " is not supported")
    End Function

    Private Shared Function AnsiText(data As Byte()) As String
        Try
            Return Encoding.GetEncoding(932).GetString(data)
        Catch ex As ArgumentException
            Return Encoding.UTF8.GetString(data)
        End Try
    End Function
End Class
