''' <summary>The stand-in on a temporary database, served on the port of the tests' ClientSqlServer connection string (App.config).</summary>
Public Class DatabaseFixture
    Implements IDisposable

    ''' <summary>
    ''' The port is the part of the ClientSqlServer DataSource after the comma, so the program's own
    ''' connection settings reach this server; a DataSource without a comma fails here. The two W8
    ''' rows give users user1 and user2.
    ''' </summary>
    Public ReadOnly Server As New StandIn(New SqlConnectionStringBuilder(ConfigurationManager.ConnectionStrings("ClientSqlServer").ConnectionString).DataSource.Split(","c)(1),
        "INSERT INTO [SENCOM] ([c_id],[c_key],[c_skey],[c_data],[c_swk]) VALUES ('W8','0','1','user1','pw1');" & vbLf &
        "INSERT INTO [SENCOM] ([c_id],[c_key],[c_skey],[c_data],[c_swk]) VALUES ('W8','0','2','user2','pw2');")

    Public Sub New()
        ' The server is already listening when AppGlobal.DB sets up its connection.
        Server.Listen()
        AppGlobal.DB.CreatConnection()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Teardown runs in reverse order: the program's connection goes first, then the server.
        AppGlobal.DB.DestroyConnection()
        Server.Dispose()
    End Sub
End Class

''' <summary>The program's Database class (AppGlobal.DB) reading and writing through the SQL Server stand-in.</summary>
Public Class DatabaseTests
    Implements IClassFixture(Of DatabaseFixture)

    <Fact>
    Public Sub GetDataTableReadsRowsWithTop()
        ' Sorting c_skey descending puts the row with skey '2' first, so TOP 1 returns user2.
        Dim table As DataTable = AppGlobal.DB.GetDataTable("SELECT TOP 1 * FROM [SENCOM] WHERE [c_id]='W8' ORDER BY [c_skey] DESC;")
        Assert.Equal(1, table.Rows.Count)
        Assert.Equal("user2", table.Rows(0)("c_data"))
    End Sub

    <Fact>
    Public Sub GetDataTableParamBindsParameters()
        Dim table As DataTable = AppGlobal.DB.GetDataTableParam("SELECT [c_swk] FROM [SENCOM] WHERE [c_id]='W8' AND [c_data]=@param1;",
                                                                 New SqlParameter() {New SqlParameter("@param1", "user1")})
        Assert.Equal("pw1", table.Rows.Cast(Of DataRow)().Single()("c_swk"))
    End Sub

    <Fact>
    Public Sub TransactionCommitsAndRollsBack()
        ' Both writes report one affected row, but only the committed one should remain under c_id
        ' 'T1'.
        Assert.Equal(1, WriteInTransaction("INSERT INTO [SENCOM] ([c_id],[c_key],[c_skey],[c_data]) VALUES ('T1','0','1','kept');", True))
        Assert.Equal(1, WriteInTransaction("INSERT INTO [SENCOM] ([c_id],[c_key],[c_skey],[c_data]) VALUES ('T1','0','2','undone');", False))
        Dim table As DataTable = AppGlobal.DB.GetDataTable("SELECT [c_data] FROM [SENCOM] WHERE [c_id]='T1';")
        Assert.Equal({"kept"}, table.Rows.Cast(Of DataRow)().Select(Function(r) CStr(r("c_data"))).ToArray())
    End Sub

    <Fact>
    Public Sub AStatementErrorRaisesSqlExceptionWithTheCause()
        ' Record.Exception catches the error instead of failing the test, so its message can be
        ' checked for the bad column name.
        Dim ex As Exception = Record.Exception(Function() AppGlobal.DB.GetDataTable("SELECT [nothing] FROM [SENCOM];"))
        Assert.NotNull(ex)
        Assert.Contains("nothing", ex.Message)
    End Sub

    <Fact>
    Public Sub HasTableAnswersEachNameAndClosesTheConnectionItOpened()
        ' A separate Database instance keeps this test from touching AppGlobal.DB's connection.
        Dim db As New Database
        db.CreatConnection(DatabaseKind.SqlServer)   ' a kind given outright leaves Kind at None
        Try
            ' One answer is returned per name, in the order the names are given.
            Assert.Equal({True, False}, db.HasTable({"SENCOM", "nothing"}))
            Assert.False(db.IsOpened(DatabaseKind.SqlServer))
        Finally
            ' Finally releases the connection even when an assertion fails.
            db.DestroyConnection(DatabaseKind.SqlServer)
        End Try
    End Sub

    ''' <summary>Runs one write as the pages do: GetDataTransaction, GetDataCommand, then Commit or Rollback.</summary>
    Private Function WriteInTransaction(ByVal sql As String, ByVal commit As Boolean) As Integer
        AppGlobal.DB.OpenConnection(False)
        Dim transactions As Common.DbTransaction() = AppGlobal.DB.GetDataTransaction(IsolationLevel.Serializable)
        Dim commands As Common.DbCommand() = AppGlobal.DB.GetDataCommand()
        ' Each command must be attached to its transaction before it runs; both arrays are used at
        ' index 0.
        commands(0).Transaction = transactions(0)
        commands(0).CommandText = sql
        Dim count As Integer = commands(0).ExecuteNonQuery()
        If commit Then transactions(0).Commit() Else transactions(0).Rollback()
        Return count
    End Function

End Class
