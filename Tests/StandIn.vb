''' <summary>Starts the SQL Server stand-in (stubs/SqlServer) on a temporary database made from the application's schema.</summary>
Public Class StandIn
    Implements IDisposable

    Public Shared ReadOnly Root As String = FindRoot()
    ''' <summary>
    ''' Each instance gets its own folder named by a fresh GUID, so fixtures running side by side
    ''' never share a database file. Dispose deletes the folder.
    ''' </summary>
    Public ReadOnly Folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "apptest-" & Guid.NewGuid().ToString("N"))
    Public ReadOnly Port As Integer
    Private mProcess As Process

    Public ReadOnly Property DatabaseFile As String
        Get
            Return IO.Path.Combine(Folder, "app.db")
        End Get
    End Property

    Public ReadOnly Property ConnectionString As String
        Get
            ' Address and port are joined with a comma, the SQL Server client's form for a port
            ' other than the default one.
            Return "Data Source=127.0.0.1," & Port & ";Initial Catalog=App;User ID=app;Password=app;Pooling=True"
        End Get
    End Property

    ''' <summary>Creates the database from schema.sql and runs the given SQL into it; it is to be served on port.</summary>
    Public Sub New(ByVal port As Integer, ByVal ParamArray sqlTexts As String())
        Me.Port = port
        IO.Directory.CreateDirectory(Folder)
        ' Each SQL text is written to data0.sql, data1.sql and so on. Each file is added as a
        ' --run argument in the order given, so a later text can rely on rows from an earlier one.
        Dim args As String = "--db """ & DatabaseFile & """ --schema """ & IO.Path.Combine(Root, "App/App_Data/schema.sql") & """"
        For i As Integer = 0 To sqlTexts.Length - 1
            Dim file As String = IO.Path.Combine(Folder, "data" & i & ".sql")
            IO.File.WriteAllText(file, sqlTexts(i))
            args &= " --run """ & file & """"
        Next
        Using load As Process = StartMono(args)
            ' Both streams are read before waiting for the loader to exit. The combined text goes
            ' into the exception when the exit code is not zero.
            Dim output As String = load.StandardOutput.ReadToEnd() & load.StandardError.ReadToEnd()
            load.WaitForExit()
            If load.ExitCode <> 0 Then Throw New InvalidOperationException("loading the database failed: " & output)
        End Using
    End Sub

    ''' <summary>Serves the database on Port until disposed.</summary>
    Public Sub Listen()
        ' This starts a second process that serves the file the constructor already filled. Listen
        ' must therefore come after construction.
        mProcess = StartMono("--port " & Port & " --db """ & DatabaseFile & """ --schema """ & IO.Path.Combine(Root, "App/App_Data/schema.sql") & """")
        Dim listening As New Threading.ManualResetEventSlim()
        ' The handlers are attached before the Begin…ReadLine calls, so the "listening" line
        ' cannot arrive unseen. Error lines are read and dropped.
        AddHandler mProcess.OutputDataReceived, Sub(sender, e) If e.Data IsNot Nothing AndAlso e.Data.Contains("listening") Then listening.Set()
        AddHandler mProcess.ErrorDataReceived, Sub(sender, e) Return
        mProcess.BeginOutputReadLine()
        mProcess.BeginErrorReadLine()
        ' On timeout the process is left running for Dispose to kill.
        If Not listening.Wait(TimeSpan.FromSeconds(30)) Then Throw New InvalidOperationException("the stand-in did not start")
    End Sub

    Private Shared Function StartMono(ByVal args As String) As Process
        Dim info As New ProcessStartInfo("mono", """" & IO.Path.Combine(Root, "stubs/SqlServer/bin/Debug/net48/SqlServer.exe") & """ " & args)
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        info.RedirectStandardError = True
        Return Process.Start(info)
    End Function

    Public Shared Function FreePort() As Integer
        Dim listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        listener.Start()
        Dim port As Integer = CType(listener.LocalEndpoint, Net.IPEndPoint).Port
        listener.Stop()
        Return port
    End Function

    Private Shared Function FindRoot() As String
        Dim dir As String = AppDomain.CurrentDomain.BaseDirectory
        ' Trimming the trailing "/" makes GetDirectoryName return the parent: "/r/Tests/bin/"
        ' becomes "/r/Tests/bin" and then "/r/Tests".
        Do Until IO.File.Exists(IO.Path.Combine(dir, "App.slnx"))
            dir = IO.Path.GetDirectoryName(dir.TrimEnd("/"c))
        Loop
        Return dir
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The process exists only if Listen ran. Waiting for its exit lets it release the database
        ' file before the folder is deleted.
        If mProcess IsNot Nothing AndAlso Not mProcess.HasExited Then
            mProcess.Kill()
            mProcess.WaitForExit()
        End If
        ' An IOException while deleting the folder is ignored, so teardown does not fail the test
        ' run.
        Try
            IO.Directory.Delete(Folder, True)
        Catch ex As IO.IOException
        End Try
    End Sub

End Class
