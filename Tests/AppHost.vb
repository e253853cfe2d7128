''' <summary>
''' The application served as start.sh serves it (stand-in, fastcgi-mono-server4, nginx), on free ports, over a copy of the
''' web root whose web.config points at this host's stand-in, on a temporary database loaded with Tests/Data/app-data.sql
''' and the data files a test class adds.
''' </summary>
Public Class AppHost
    Implements IDisposable

    Public ReadOnly Database As StandIn
    Public ReadOnly WebRoot As String
    Public ReadOnly BaseUrl As String
    Private ReadOnly mStart As Process

    Public Sub New()
        Me.New(New String() {})
    End Sub

    Protected Sub New(ByVal dataFiles As String())
        Database = New StandIn(StandIn.FreePort(), {"app-data.sql"}.Concat(dataFiles).Select(Function(f) IO.File.ReadAllText(IO.Path.Combine(StandIn.Root, "Tests/Data", f))).ToArray())
        WebRoot = IO.Path.Combine(Database.Folder, "web")
        Dim source As String = IO.Path.Combine(StandIn.Root, "App")
        IO.Directory.CreateDirectory(WebRoot)
        For Each entry As String In IO.Directory.GetFileSystemEntries(source)
            Dim name As String = IO.Path.GetFileName(entry)
            If name = "web.config" OrElse name = "csv" OrElse name = "obj" Then Continue For
            Process.Start("ln", "-s """ & entry & """ """ & IO.Path.Combine(WebRoot, name) & """").WaitForExit()
        Next
        IO.File.WriteAllText(IO.Path.Combine(WebRoot, "web.config"),
            IO.File.ReadAllText(IO.Path.Combine(source, "web.config")).Replace("Data Source=127.0.0.1,14330", "Data Source=127.0.0.1," & Database.Port))
        Dim appPort As Integer = StandIn.FreePort()
        BaseUrl = "http://127.0.0.1:" & appPort & "/App/"
        Dim info As New ProcessStartInfo("bash", """" & IO.Path.Combine(StandIn.Root, "start.sh") & """")
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        info.EnvironmentVariables("NO_BUILD") = "1"
        info.EnvironmentVariables("APP_PORT") = appPort.ToString
        info.EnvironmentVariables("FCGI_PORT") = StandIn.FreePort().ToString
        info.EnvironmentVariables("DATA_DIR") = Database.Folder
        info.EnvironmentVariables("WEB_ROOT") = WebRoot
        mStart = Process.Start(info)
        If Not mStart.StandardOutput.ReadLine().StartsWith("Login:") Then Throw New InvalidOperationException("start.sh did not start")
        Using warmUp As WebSession = NewSession()
            warmUp.Get("Login.aspx")
        End Using
    End Sub

    Public Function NewSession() As WebSession
        Return New WebSession(BaseUrl)
    End Function

    ''' <summary>A new session that has posted the Login form with this ID and password.</summary>
    Public Function LogIn(ByVal id As String, ByVal password As String) As WebSession
        Dim web As WebSession = NewSession()
        web.Get("Login.aspx")
        web.Post("btnLogin", New Dictionary(Of String, String) From {{"txtLoginID", id}, {"txtPassword", password}})
        Return web
    End Function

    ''' <summary>Reads this host's database over SqlClient, to check what a job wrote.</summary>
    Public Function Query(ByVal sql As String) As DataTable
        Using connection As New SqlConnection("Data Source=127.0.0.1," & Database.Port & ";Initial Catalog=App;User ID=app;Password=app;Pooling=False")
            Dim table As New DataTable
            Using adapter As New SqlDataAdapter(sql, connection)
                adapter.Fill(table)
            End Using
            Return table
        End Using
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Process.Start("kill", "-TERM " & mStart.Id).WaitForExit()
        mStart.WaitForExit(30000)
        Database.Dispose()
    End Sub
End Class
