' A stand-in for SQL Server used to run the application here (it is not SQL Server).
' It keeps the data in a SQLite file, runs .sql files into it and, given a port, serves the part of
' TDS 7.4 that Mono's System.Data.SqlClient uses on 127.0.0.1.
'
'   mono SqlServer.exe [--port N] --db FILE [--schema SCHEMA.sql] [--run DATA.sql ...] [--verbose]

Public Module Program
    Public Verbose As Boolean

    Public Function Main(args As String()) As Integer
        Dim port As Integer = 0, dbFile As String = Nothing, schema As String = Nothing
        Dim runs As New List(Of String)
        Dim i = 0
        While i < args.Length
            Dim arg = args(i)
            Dim value = If(i + 1 < args.Length, args(i + 1), Nothing)
            Select Case arg
                Case "--port" : port = Integer.Parse(value) : i += 1
                Case "--db" : dbFile = value : i += 1
                Case "--schema" : schema = value : i += 1
                Case "--run" : runs.Add(value) : i += 1
                Case "--verbose" : Verbose = True
                Case Else
                    Console.Error.WriteLine("unknown argument: " & arg)
                    Return Usage()
            End Select
            If value Is Nothing AndAlso arg <> "--verbose" Then Return Usage()
            i += 1
        End While
        If dbFile Is Nothing Then Return Usage()
        dbFile = Path.GetFullPath(dbFile)
        SqlEngine.RegisterFunctions()

        If Not File.Exists(dbFile) Then
            If schema Is Nothing Then Console.Error.WriteLine("the database file does not exist and no --schema was given") : Return 2
            Using eng As New SqlEngine(dbFile, "master")
                eng.Prepare()
                If Not RunFile(eng, schema) Then
                    eng.Dispose()
                    SqliteConnection.ClearAllPools()
                    For Each f In {dbFile, dbFile & "-wal", dbFile & "-shm"}
                        If File.Exists(f) Then File.Delete(f)
                    Next
                    Console.Error.WriteLine("the schema did not run cleanly; no database was made")
                    Return 1
                End If
            End Using
            Console.WriteLine("created " & dbFile & " from " & schema)
        End If
        For Each f In runs
            Using eng As New SqlEngine(dbFile, "master")
                If Not RunFile(eng, f) Then Return 1
            End Using
            Console.WriteLine("ran " & f)
        Next
        If port = 0 Then Return 0

        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Console.WriteLine("listening on 127.0.0.1:" & port)
        Console.Out.Flush()
        Dim spid = 50
        Do
            Dim client = listener.AcceptTcpClient()
            spid += 1
            Dim session As New TdsSession(client, dbFile, spid)
            Dim t As New Thread(AddressOf session.Run) With {.IsBackground = True}
            t.Start()
        Loop
    End Function

    Private Function Usage() As Integer
        Console.Error.WriteLine("usage: mono SqlServer.exe [--port N] --db FILE [--schema SCHEMA.sql] [--run DATA.sql ...] [--verbose]")
        Return 2
    End Function

    ''' <summary>Runs a .sql file in one SQLite transaction: batches split at lines that are exactly
    ''' GO, statements at ';'. Every failing statement is reported; any failure rolls the file back.</summary>
    Public Function RunFile(eng As SqlEngine, fileName As String) As Boolean
        Dim text = File.ReadAllText(fileName, Encoding.UTF8)
        ' A line such as GO 5 does not split the file here, unlike sqlcmd, which takes a repeat
        ' count after GO.
        Dim batches = Regex.Split(text, "^[ \t]*GO[ \t]*\r?$", RegexOptions.Multiline Or RegexOptions.IgnoreCase)
        Dim failures = 0
        eng.BeginTransaction()
        For Each batch In batches
            For Each stmt In SqlRewriter.SplitStatements(batch)
                Dim r = eng.ExecuteStatement(stmt, Nothing)
                If r.ErrorMessage IsNot Nothing Then
                    failures += 1
                    Dim shown = SqlRewriter.Join(stmt)
                    If shown.Length > 300 Then shown = shown.Substring(0, 300) & " ..."
                    Console.Error.WriteLine(fileName & ": " & r.ErrorMessage & Environment.NewLine & "    in: " & shown)
                End If
            Next
        Next
        For Each e In eng.CheckViews()
            failures += 1
            Console.Error.WriteLine(fileName & ": view " & e)
        Next
        ' The file commits or rolls back as a whole, whereas sqlcmd keeps each statement that
        ' succeeded before a failure.
        If failures = 0 Then eng.Commit() Else eng.Rollback()
        If failures > 0 Then Console.Error.WriteLine(fileName & ": " & failures & " statement(s) failed; the file was rolled back")
        Return failures = 0
    End Function

    Public Sub Log(s As String)
        If Verbose Then Console.Error.WriteLine(s)
    End Sub
End Module
