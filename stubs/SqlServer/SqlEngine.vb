' Part of a stand-in for SQL Server used to run the application here (it is not SQL Server).
' SqlEngine runs rewritten statements on one SQLite connection and collects their results;
' the SQLite functions registered here back a few of the T-SQL rewrites.

Public Class StmtResult
    Public Verb As String = ""
    Public Columns As List(Of String)          ' Nothing when the statement returned no result set
    Public DeclTypes As List(Of String)
    Public Rows As New List(Of Object())
    Public Count As Long = -1                  ' rows selected or affected; -1 when none applies
    Public ErrorMessage As String
    Public ErrorNumber As Integer
End Class

Public Class SqlEngine
    Implements IDisposable

    Private ReadOnly conn As SqliteConnection
    Public ReadOnly DbName As String
    Public Property InTransaction As Boolean

    Public Sub New(fileName As String, dbName As String)
        Me.DbName = dbName
        conn = New SqliteConnection("Data Source=" & fileName & ";Version=3")
        conn.Open()
        NonQuery("PRAGMA busy_timeout=20000")
    End Sub

    ''' <summary>Settings made once, when the database file is created.</summary>
    Public Sub Prepare()
        NonQuery("PRAGMA journal_mode=WAL")
    End Sub

    Private Sub NonQuery(sql As String)
        Using cmd As New SqliteCommand(sql, conn)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>SQLite checks a view's body only when it is used: reads every view once and
    ''' returns the errors, as "view: message".</summary>
    Public Function CheckViews() As List(Of String)
        Dim views As New List(Of String), errors As New List(Of String)
        Using cmd As New SqliteCommand("SELECT name FROM sqlite_master WHERE type = 'view'", conn), r = cmd.ExecuteReader()
            While r.Read() : views.Add(r.GetString(0)) : End While
        End Using
        For Each v In views
            Try
                NonQuery("SELECT * FROM [" & v.Replace("]", "]]") & "] LIMIT 0")
            Catch ex As SqliteException
                errors.Add(v & ": " & CleanMessage(ex))
            End Try
        Next
        Return errors
    End Function

    Public Sub BeginTransaction()
        If InTransaction Then Return
        NonQuery("BEGIN IMMEDIATE")
        InTransaction = True
    End Sub

    Public Sub Commit()
        If Not InTransaction Then Return
        NonQuery("COMMIT")
        InTransaction = False
    End Sub

    Public Sub Rollback()
        If Not InTransaction Then Return
        InTransaction = False
        NonQuery("ROLLBACK")
    End Sub

    ''' <summary>Runs a batch statement by statement; stops after the first statement that fails.</summary>
    Public Function Execute(sql As String, params As Dictionary(Of String, Object)) As List(Of StmtResult)
        Dim results As New List(Of StmtResult)
        For Each stmt In SqlRewriter.SplitStatements(sql)
            Dim r = ExecuteStatement(stmt, params)
            results.Add(r)
            If r.ErrorMessage IsNot Nothing Then Exit For
        Next
        Return results
    End Function

    Public Function ExecuteStatement(stmt As List(Of Tok), params As Dictionary(Of String, Object)) As StmtResult
        Dim r As New StmtResult
        Try
            Dim rw = SqlRewriter.Rewrite(stmt, DbName)
            r.Verb = rw.Verb
            For Each part In rw.Statements
                Program.Log("  sqlite> " & part)
                RunOne(part, params, r)
            Next
        Catch ex As Exception
            r.ErrorMessage = CleanMessage(ex)
            r.ErrorNumber = ErrorNumberFor(r.ErrorMessage)
            Program.Log("  error: " & r.ErrorMessage)
        End Try
        Return r
    End Function

    Private Sub RunOne(sql As String, params As Dictionary(Of String, Object), r As StmtResult)
        Using cmd As New SqliteCommand(sql, conn)
            If params IsNot Nothing Then
                For Each p In params
                    If Regex.IsMatch(sql, Regex.Escape(p.Key) & "(?![\w@#$])", RegexOptions.IgnoreCase) Then
                        cmd.Parameters.Add(New SqliteParameter(p.Key, ToSqliteValue(p.Value)))
                    End If
                Next
            End If
            Using reader = cmd.ExecuteReader()
                If reader.FieldCount > 0 Then
                    r.Columns = New List(Of String)
                    r.DeclTypes = New List(Of String)
                    r.Rows = New List(Of Object())
                    For i = 0 To reader.FieldCount - 1
                        r.Columns.Add(reader.GetName(i))
                        r.DeclTypes.Add(If(reader.GetDataTypeName(i), ""))
                    Next
                    While reader.Read()
                        Dim row(reader.FieldCount - 1) As Object
                        For i = 0 To row.Length - 1
                            row(i) = ReadValue(reader, i)
                        Next
                        r.Rows.Add(row)
                    End While
                    r.Count = r.Rows.Count
                ElseIf r.Verb = "INSERT" OrElse r.Verb = "UPDATE" OrElse r.Verb = "DELETE" Then
                    r.Count = Math.Max(0, r.Count) + Math.Max(0, reader.RecordsAffected)
                End If
            End Using
        End Using
    End Sub

    ''' <summary>The stored value. Mono.Data.Sqlite converts by declared type and may throw on text
    ''' it cannot convert (e.g. a bad date); then the value is read as it is stored.</summary>
    Private Shared Function ReadValue(reader As SqliteDataReader, i As Integer) As Object
        If reader.IsDBNull(i) Then Return Nothing
        For Each getter In New Func(Of Object)() {Function() reader.GetValue(i), Function() reader.GetString(i),
                                                  Function() reader.GetInt64(i), Function() reader.GetDouble(i)}
            Try
                Return getter()
            Catch
            End Try
        Next
        Return Nothing
    End Function

    ''' <summary>Parameters go to SQLite as text (strings and dates), integers, reals or blobs.</summary>
    Private Shared Function ToSqliteValue(v As Object) As Object
        If v Is Nothing OrElse TypeOf v Is DBNull Then Return DBNull.Value
        If TypeOf v Is DateTime Then Return FormatDate(CDate(v))
        If TypeOf v Is DateTimeOffset Then Return FormatDate(CType(v, DateTimeOffset).DateTime)
        ' Decimal and Single values are bound as Double, so a decimal parameter keeps only double
        ' precision, unlike SQL Server's exact decimal type.
        If TypeOf v Is Decimal OrElse TypeOf v Is Single Then Return Convert.ToDouble(v)
        If TypeOf v Is Boolean Then Return If(CBool(v), 1L, 0L)
        If TypeOf v Is Guid Then Return v.ToString()
        If TypeOf v Is String Then
            ' A string parameter that reads as a year-first date, optionally with a time, is
            ' rewritten to the stored date form, where SQL Server would keep the string as it was
            ' sent.
            Dim d = ParseDate(CStr(v), False)
            If d.HasValue Then Return FormatDate(d.Value)
        End If
        Return v
    End Function

    Private Shared Function CleanMessage(ex As Exception) As String
        Dim msg = ex.Message.Replace(vbCr, "")
        ' Mono.Data.Sqlite puts the result code name on the first line ("SQLite error", "Constraint ...").
        Dim nl = msg.IndexOf(vbLf)
        If TypeOf ex Is SqliteException AndAlso nl >= 0 Then msg = msg.Substring(nl + 1)
        Return msg.Replace(vbLf, " ").Trim()
    End Function

    Private Shared Function ErrorNumberFor(msg As String) As Integer
        ' Only these six message patterns get SQL Server's numbers. Every other error reports
        ' 50000, the number SQL Server uses for user-raised errors, rather than its own specific
        ' number.
        If msg.StartsWith("no such table") Then Return 208          ' Invalid object name
        If msg.StartsWith("no such column") Then Return 207         ' Invalid column name
        If msg.Contains("syntax error") Then Return 102
        If msg.StartsWith("UNIQUE constraint failed") Then Return 2627
        If msg.StartsWith("NOT NULL constraint failed") Then Return 515
        If msg.Contains("already exists") Then Return 2714
        Return 50000
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            If InTransaction Then Rollback()
        Catch
        End Try
        conn.Dispose()
    End Sub

    ' ---- dates: stored as 'yyyy-MM-dd HH:mm:ss' text ----------------------------------------------

    Private Shared ReadOnly DateRx As New Regex("^\s*(\d{4})[-/.](\d{1,2})[-/.](\d{1,2})(?:[ T]+(\d{1,2}):(\d{1,2})(?::(\d{1,2})(?:\.(\d{1,7}))?)?)?\s*$")
    Private Shared ReadOnly CompactRx As New Regex("^\s*(\d{4})(\d{2})(\d{2})\s*$")
    Private Shared ReadOnly TimeRx As New Regex("^\s*(\d{1,2}):(\d{2})(?::(\d{2})(?:\.(\d{1,7}))?)?\s*$")

    ''' <summary>Parses 'yyyy-MM-dd' / 'yyyy/MM/dd' with an optional time; with loose = True also
    ''' 'yyyyMMdd' and a bare time (taken on 1900-01-01, as SQL Server does).</summary>
    Public Shared Function ParseDate(s As String, loose As Boolean) As DateTime?
        If s Is Nothing Then Return Nothing
        Try
            Dim m = DateRx.Match(s)
            If m.Success Then
                Dim d As New DateTime(CInt(m.Groups(1).Value), CInt(m.Groups(2).Value), CInt(m.Groups(3).Value))
                If m.Groups(4).Success Then
                    Dim frac = If(m.Groups(7).Success, Double.Parse("0." & m.Groups(7).Value, CultureInfo.InvariantCulture), 0)
                    d = d.AddHours(CInt(m.Groups(4).Value)).AddMinutes(CInt(m.Groups(5).Value)) _
                         .AddSeconds(If(m.Groups(6).Success, CInt(m.Groups(6).Value), 0)).AddMilliseconds(Math.Round(frac * 1000))
                End If
                Return d
            End If
            If Not loose Then Return Nothing
            m = CompactRx.Match(s)
            If m.Success Then Return New DateTime(CInt(m.Groups(1).Value), CInt(m.Groups(2).Value), CInt(m.Groups(3).Value))
            m = TimeRx.Match(s)
            If m.Success Then
                Return New DateTime(1900, 1, 1, CInt(m.Groups(1).Value), CInt(m.Groups(2).Value),
                                    If(m.Groups(3).Success, CInt(m.Groups(3).Value), 0))
            End If
            Dim any As DateTime
            If DateTime.TryParse(s, CultureInfo.InvariantCulture, DateTimeStyles.None, any) Then Return any
        Catch ex As ArgumentOutOfRangeException
        End Try
        Return Nothing
    End Function

    Public Shared Function FormatDate(d As DateTime) As String
        Dim s = d.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture)
        ' Time is kept only to the millisecond, so datetime2 precision below that is lost.
        If d.Millisecond <> 0 Then s &= d.ToString(".fff", CultureInfo.InvariantCulture)
        Return s
    End Function

    Public Shared Sub RegisterFunctions()
        SqliteFunction.RegisterFunction(GetType(IsNumericFunction))
        SqliteFunction.RegisterFunction(GetType(ToDateTimeFunction))
        SqliteFunction.RegisterFunction(GetType(DateStyleFunction))
        SqliteFunction.RegisterFunction(GetType(ColInfoFunction))
    End Sub
End Class

''' <summary>ISNUMERIC(x): 1 when x is a number or text that reads as one.</summary>
<SqliteFunction(Name:="ISNUMERIC", Arguments:=1, FuncType:=FunctionType.Scalar)>
Public Class IsNumericFunction
    Inherits SqliteFunction
    Public Overrides Function Invoke(args As Object()) As Object
        Dim v = args(0)
        If v Is Nothing OrElse TypeOf v Is DBNull Then Return 0L
        If TypeOf v Is Long OrElse TypeOf v Is Double Then Return 1L
        Dim d As Double
        Dim ok = Double.TryParse(Convert.ToString(v, CultureInfo.InvariantCulture).Trim(),
                                 NumberStyles.Float Or NumberStyles.AllowThousands Or NumberStyles.AllowCurrencySymbol,
                                 CultureInfo.InvariantCulture, d)
        Return If(ok, 1L, 0L)
    End Function
End Class

''' <summary>todatetime(x): any date text as 'yyyy-MM-dd HH:mm:ss', or NULL.</summary>
<SqliteFunction(Name:="todatetime", Arguments:=1, FuncType:=FunctionType.Scalar)>
Public Class ToDateTimeFunction
    Inherits SqliteFunction
    Public Overrides Function Invoke(args As Object()) As Object
        Dim v = args(0)
        If TypeOf v Is String Then
            Dim d = SqlEngine.ParseDate(CStr(v), True)
            If d.HasValue Then Return SqlEngine.FormatDate(d.Value)
        End If
        Return Nothing
    End Function
End Class

''' <summary>datestyle(x, style): CONVERT(varchar, x, style). Dates are formatted by style, other values as text.</summary>
<SqliteFunction(Name:="datestyle", Arguments:=2, FuncType:=FunctionType.Scalar)>
Public Class DateStyleFunction
    Inherits SqliteFunction
    Public Overrides Function Invoke(args As Object()) As Object
        Dim v = args(0)
        If v Is Nothing OrElse TypeOf v Is DBNull Then Return Nothing
        Dim d = If(TypeOf v Is String, SqlEngine.ParseDate(CStr(v), False), Nothing)
        ' Only text in a year-first date form is formatted by style. Any other value comes back as
        ' plain text whatever the style.
        If Not d.HasValue Then Return Convert.ToString(v, CultureInfo.InvariantCulture)
        Dim fmt As String
        Select Case Convert.ToInt32(args(1))
            Case 112 : fmt = "yyyyMMdd"
            Case 111 : fmt = "yyyy/MM/dd"
            Case 11 : fmt = "yy/MM/dd"
            Case 12 : fmt = "yyMMdd"
            Case 23 : fmt = "yyyy-MM-dd"
            Case 101 : fmt = "MM/dd/yyyy"
            Case 103 : fmt = "dd/MM/yyyy"
            Case 108, 8, 24 : fmt = "HH:mm:ss"
            Case 120, 20 : fmt = "yyyy-MM-dd HH:mm:ss"
            Case 121, 21, 126 : fmt = "yyyy-MM-dd HH:mm:ss.fff"
            ' Styles not listed give the stored yyyy-MM-dd HH:mm:ss form rather than SQL Server's
            ' own format for that style.
            Case Else : Return SqlEngine.FormatDate(d.Value)
        End Select
        Return d.Value.ToString(fmt, CultureInfo.InvariantCulture)
    End Function
End Class

''' <summary>colinfo(declared type, INFORMATION_SCHEMA.COLUMNS column name): the value SQL Server
''' would show for a column of that declared type.</summary>
<SqliteFunction(Name:="colinfo", Arguments:=2, FuncType:=FunctionType.Scalar)>
Public Class ColInfoFunction
    Inherits SqliteFunction
    Public Overrides Function Invoke(args As Object()) As Object
        Dim m = Regex.Match(If(TryCast(args(0), String), ""), "^\s*([A-Za-z0-9_]+)\s*(?:\(\s*(\w+)\s*(?:,\s*(\d+)\s*)?\))?")
        Dim name = If(m.Success, m.Groups(1).Value.ToLowerInvariant(), "sql_variant")
        Dim n = If(m.Groups(2).Success, m.Groups(2).Value, Nothing)
        Dim isChar = name.Contains("char") OrElse name.EndsWith("text")
        Dim isUnicode = isChar AndAlso name.StartsWith("n")
        Dim len As Long = If(n Is Nothing, If(name.EndsWith("text"), 1073741823L, 1L),
                             If(n.ToLowerInvariant() = "max", -1L, CLng(Val(n))))
        Dim prec As Object = Nothing, radix As Object = 10L, scale As Object = 0L
        Select Case name
            Case "tinyint" : prec = 3L
            Case "smallint" : prec = 5L
            Case "int", "integer" : prec = 10L
            Case "bigint" : prec = 19L
            Case "float" : prec = 53L : radix = 2L : scale = Nothing
            Case "real" : prec = 24L : radix = 2L : scale = Nothing
            Case "money" : prec = 19L : scale = 4L
            Case "smallmoney" : prec = 10L : scale = 4L
            Case "decimal", "numeric"
                prec = If(n Is Nothing, 18L, CLng(Val(n)))
                scale = If(m.Groups(3).Success, CLng(m.Groups(3).Value), 0L)
            Case Else : radix = Nothing : scale = Nothing
        End Select
        Select Case CStr(args(1)).ToUpperInvariant()
            Case "DATA_TYPE" : Return name
            Case "CHARACTER_MAXIMUM_LENGTH" : Return If(isChar, CObj(len), Nothing)
            Case "CHARACTER_OCTET_LENGTH" : Return If(isChar, CObj(If(len > 0 AndAlso isUnicode, len * 2, len)), Nothing)
            Case "NUMERIC_PRECISION" : Return prec
            Case "NUMERIC_PRECISION_RADIX" : Return radix
            Case "NUMERIC_SCALE" : Return scale
            Case "DATETIME_PRECISION"
                Select Case name
                    Case "datetime" : Return 3L
                    Case "smalldatetime", "date" : Return 0L
                    Case "datetime2", "time", "datetimeoffset" : Return 7L
                End Select
            ' The character set and collation are fixed (cp932 or UNICODE, and Japanese_CI_AS)
            ' whatever the column uses, unlike SQL Server, which reports each column's own
            ' collation.
            Case "CHARACTER_SET_NAME" : If isChar Then Return If(isUnicode, "UNICODE", "cp932")
            Case "DOMAIN_NAME", "DOMAIN_SCHEMA", "DOMAIN_CATALOG", "COLLATION_CATALOG", "COLLATION_SCHEMA",
                 "CHARACTER_SET_CATALOG", "CHARACTER_SET_SCHEMA" : Return Nothing
            Case "COLLATION_NAME" : If isChar Then Return "Japanese_CI_AS"
        End Select
        Return Nothing
    End Function
End Class
