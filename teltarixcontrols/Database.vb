' Wraps a SQL Server helper held in mSql behind members that dispatch on a database kind, and
' reads and writes the executable's configuration file for connection strings and server-switching
' settings. A caller first calls CreatConnection, which takes the kind from the connection string
' setting, destroys any earlier connection and builds a new one for the main or sub server;
' OpenConnection and CloseConnection then open and close it, and the query helpers pass their work
' to mSql. Most overloads without a kind argument use mKind, which CreatConnection() sets and
' Dispose clears, while the schema, table and column checks and IsCreated() re-read the kind from
' configuration. mMainSub records which server is in use, and GetConnectionStringSql and
' IsDisconnected read it. Apart from SqlServer, no kind reaches a connection here; the Jet kinds
' only change the text that the SQL literal helpers produce.
Imports System.Configuration
Imports System.Data.Common
Imports System.Data.SqlClient

''' <summary>
''' データベースを利用するための汎用処理群を実装するクラス
''' </summary>
Public Class Database
#Region "定数定義"

    ''' <summary>
    ''' メインDB
    ''' </summary>
    Public Const DB_MAIN As Integer = 0

    ''' <summary>
    ''' サブDB
    ''' </summary>
    Public Const DB_SUB As Integer = 1

    ''' <summary>
    ''' SQLServerにおけるトランザクション分離レベル
    ''' </summary>
    Public Const SQL_ISOLATIONLEVEL As IsolationLevel = Data.IsolationLevel.Serializable

    ''' <summary>
    ''' リトライ回数
    ''' </summary>
    Public Const UPDATE_RETRY_COUNT As Integer = 3

    ''' <summary>
    ''' リトライ間隔
    ''' </summary>
    Public Const UPDATE_RETRY_SLEEP As Integer = 500

    ''' <summary>
    ''' 接続情報設定キー(DB種別)
    ''' </summary>
    Private Const KEY_DB_KIND As String = "DbKind"

    ''' <summary>
    ''' 接続情報設定キー(使用するサーバ)
    ''' </summary>
    Private Const KEY_USE_SUBSERVER As String = "UseSubServer"

    ''' <summary>
    ''' 接続情報設定キー(サーバ切り替えパスワード)
    ''' </summary>
    Private Const KEY_SWITCHING_SUB_PWD As String = "SwitchingSubPWD"

    ''' <summary>
    ''' 接続情報設定キー(切り替え中メッセージ)
    ''' </summary>
    Private Const KEY_SUB_CONNECTING_SHOWING As String = "SubConnectingShowing"

    ''' <summary>
    ''' 主従構成時のMDBデータ保存パス
    ''' </summary>
    Private Const KEY_MAIN_MDB_SAVE_PATH As String = "MainMdbSavePath"

    ''' <summary>
    ''' 接続情報設定値(SQLServer)
    ''' </summary>
    Private Const VALUE_KIND_SQL As String = "SQL"

    ''' <summary>
    ''' 接続情報設定値(Subサーバを使用)
    ''' </summary>
    Private Const VALUE_USE_SUBSERVER As String = "USE"

    ''' <summary>
    ''' 接続文字列設定キー(SQL)
    ''' </summary>
    Private Const KEY_CONNECT_SQL As String = "ClientSqlServer"

    ''' <summary>
    ''' 接続文字列のキー接尾語(サブサーバ)
    ''' </summary>
    Private Const KEY_CONNECT_ADD_SUB As String = "Sub"

    ''' <summary>
    ''' SQLServerにおけるサーバ時刻取得コマンド
    ''' </summary>
    Private Const SQL_SERVER_NOW As String = "GETDATE()"

    ''' <summary>
    ''' SQLServerにおける日付取得コマンド
    ''' </summary>
    Private Const SQL_SERVER_DATE As String = "CONVERT(datetime,CONVERT(nvarchar,GETDATE(),111),111)"

#End Region

#Region "変数定義"

    ''' <summary>
    ''' 利用するDB種別(SQL/Access)
    ''' </summary>
    Private mKind As DatabaseKind = Nothing

    ''' <summary>
    ''' SQLServer操作クラス
    ''' </summary>
    Private mSql As DatabaseOperateSql = Nothing

    ''' <summary>
    ''' 主従どちらに接続中か
    ''' </summary>
    Private mMainSub As Integer = DB_MAIN

#End Region

#Region "初期化/破棄"

    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    Public Sub New()
        ' Starts with no kind, so until CreatConnection() succeeds most members that dispatch on
        ' mKind fall into their fallback branch, which returns Nothing or an empty string, or does
        ' nothing.
        mKind = DatabaseKind.None
        ' The helper is created once here and reused across every CreatConnection and
        ' DestroyConnection cycle; Dispose is the member here that calls its Dispose.
        mSql = New DatabaseOperateSql
    End Sub

#End Region

#Region "プロパティ"

    ''' <summary>
    ''' 現在のデータベース種別
    ''' </summary>
    Public ReadOnly Property Kind() As DatabaseKind
        Get
            ' Reflects mKind, which CreatConnection() sets from configuration and Dispose resets
            ' to None; the CreatConnection overload that takes a kind leaves it unchanged.
            Return Me.mKind
        End Get
    End Property

    ''' <summary>
    ''' 主従どちらに接続中か
    ''' </summary>
    Public ReadOnly Property MainSub As Integer
        Get
            ' Holds DB_MAIN or DB_SUB; it is reset to DB_MAIN whenever a SqlServer connection is
            ' destroyed, and set to another server only when CreatConnection is given one
            ' explicitly.
            Return mMainSub
        End Get
    End Property

#End Region

#Region "パブリック関数"

    ''' <summary>
    ''' データベース接続を切断します
    ''' </summary>
    Public Sub CloseConnection(Optional ByVal wMdbFlg As Boolean = False)

        ' Delegates with mKind; if CreatConnection() never ran, mKind is None and nothing is
        ' closed.
        Call CloseConnection(mKind, wMdbFlg)

    End Sub

    ''' <summary>
    ''' データベース接続を切断します
    ''' </summary>
    ''' <param name="enmKind">データベース種別</param>
    Public Sub CloseConnection(ByRef enmKind As DatabaseKind, Optional ByVal wMdbFlg As Boolean = False)

        ' The error is held and thrown after the Try, so MessageDialogErrorException instances
        ' pass through unchanged and any other failure reaches the caller as ExceptionDbConnect
        ' with the original as the inner exception.
        Dim objException As MessageDialogErrorException = Nothing

        Try
            Select Case enmKind
                Case DatabaseKind.SqlServer
                    ' Only SqlServer has a close step; other kinds return without error.
                    Call mSql.CloseConnection(False)
            End Select
        Catch ex As MessageDialogErrorException
            objException = ex
        Catch ex As Exception
            objException = New ExceptionDbConnect(ex.Message, ex)
        End Try

        If objException IsNot Nothing Then
            Throw objException
        End If

    End Sub

    ''' <summary>
    ''' データベース名を付与したテーブル名を取得します
    ''' </summary>
    ''' <param name="strTableName">テーブル名</param>
    ''' <returns>データベース名を付与したテーブル名</returns>
    Public Function ConcatDatabaseName(ByRef strTableName As String) As String

        ' Non-SqlServer kinds, including None before CreatConnection, get the table name back
        ' unchanged; mSql does the qualifying for SqlServer.
        Select Case mKind
            Case DatabaseKind.SqlServer
                Return mSql.ConcatDatabaseName(strTableName)
            Case Else
                Return strTableName
        End Select

    End Function

    ''' <summary>
    ''' データベース接続を確立します
    ''' </summary>
    ''' <param name="intMainSub">接続名</param>
    Public Sub CreatConnection(Optional ByVal intMainSub As Integer = -1)

        ' The kind comes from the ClientSqlServer connection string entry, not from the DbKind app
        ' setting, so the saved connection string is what makes SqlServer selectable.
        Dim enmKind As DatabaseKind = GetSettingDatabaseKind()

        If enmKind = DatabaseKind.None Then
            Throw New ExceptionDbConnect("使用するデータベースの種類が指定されていません。")
        End If

        ' mKind is committed before connecting, so if building the connection throws, Kind already
        ' reports the configured kind.
        mKind = enmKind
        Call CreatConnection(mKind, intMainSub)

    End Sub

    ''' <summary>
    ''' データベース接続を確立します
    ''' </summary>
    ''' <param name="enmKind">データベース種別</param>
    Public Sub CreatConnection(ByRef enmKind As DatabaseKind, Optional ByVal intMainSub As Integer = -1)

        ' Destroying first resets mMainSub to DB_MAIN, so the default intMainSub of -1 reaches
        ' GetConnectionStringSql as "use mMainSub" and selects the main entry: calling
        ' CreatConnection() while on the sub server reconnects to ClientSqlServer, not
        ' ClientSqlServerSub.
        Call DestroyConnection(enmKind)

        Select Case enmKind
            Case DatabaseKind.SqlServer
                Call mSql.CreatConnection(GetConnectionStringSql(intMainSub))
                ' mMainSub is updated only after mSql.CreatConnection returns, so a failed connect
                ' to the sub server leaves it at DB_MAIN.
                If intMainSub <> -1 Then
                    mMainSub = intMainSub
                End If
        End Select

    End Sub

    ''' <summary>
    ''' データベース接続オブジェクトを破棄します
    ''' </summary>
    Public Sub DestroyConnection()

        Call DestroyConnection(mKind)

    End Sub

    ''' <summary>
    ''' データベース接続オブジェクトを破棄します
    ''' </summary>
    ''' <param name="enmKind">データベース種別</param>
    Public Sub DestroyConnection(ByRef enmKind As DatabaseKind)

        Select Case enmKind
            Case DatabaseKind.SqlServer
                ' Reset before destroying, so MainSub reports DB_MAIN even if
                ' mSql.DestroyConnection throws; for other kinds mMainSub keeps its value.
                mMainSub = DB_MAIN
                Call mSql.DestroyConnection()
        End Select

    End Sub

    ''' <summary>
    ''' このインスタンスが保持するオブジェクトを破棄します
    ''' </summary>
    Public Sub Dispose()

        ' Unlike DestroyConnection this leaves mMainSub alone; after it, mKind is None, so the
        ' overloads that dispatch on mKind no longer reach mSql.
        Call mSql.Dispose()

        mKind = DatabaseKind.None

    End Sub

    ''' <summary>
    ''' データベースへの接続情報を取得します
    ''' </summary>
    ''' <returns>データベースへの接続情報</returns>
    Public Overloads Function GetConnection() As DbConnection

        Return GetConnection(mKind, 0)

    End Function

    ''' <summary>
    ''' データベースへの接続情報を取得します
    ''' </summary>
    ''' <returns>データベースへの接続情報</returns>
    ''' <param name="intIndex">接続ID</param>
    Public Overloads Function GetConnection(ByRef intIndex As Integer) As DbConnection

        Return GetConnection(mKind, intIndex)

    End Function

    ''' <summary>
    ''' データベースへの接続情報を取得します
    ''' </summary>
    ''' <returns>データベースへの接続情報</returns>
    ''' <param name="enmKind">データベース種別</param>
    ''' <param name="intIndex">接続ID</param>
    Public Overloads Function GetConnection(ByRef enmKind As DatabaseKind, ByRef intIndex As Integer) As DbConnection

        Select Case enmKind
            Case DatabaseKind.SqlServer
                ' Returns mSql's Connetion as it is; intIndex does not affect the result, so every
                ' index gives the same object.
                Return Me.mSql.Connetion
            Case Else
                Return Nothing
        End Select

    End Function

    ''' <summary>
    ''' SQL用接続情報を生成します
    ''' </summary>
    ''' <returns>SQL用接続情報</returns>
    Public Function GetConnectionStringSql(Optional ByVal intMainSub As Integer = -1) As SqlConnectionStringBuilder

        ' -1 means the current server; for example, after CreatConnection(DB_SUB) a later
        ' GetConnectionStringSql() builds from ClientSqlServerSub.
        If intMainSub = -1 Then
            intMainSub = mMainSub
        End If

        Dim connStr As String = KEY_CONNECT_SQL
        ' Any value other than DB_SUB, including an out-of-range number such as 5, selects the
        ' main entry ClientSqlServer.
        If intMainSub = DB_SUB Then
            connStr = connStr + KEY_CONNECT_ADD_SUB
        End If
        Dim connSet As ConnectionStringSettings = ConfigurationManager.ConnectionStrings(connStr)
        ' A missing entry yields an empty builder rather than an error, so no exception is raised
        ' at this point.
        If connSet IsNot Nothing Then
            Return New SqlConnectionStringBuilder(connSet.ConnectionString)
        Else
            Return New SqlConnectionStringBuilder()
        End If

    End Function

    ''' <summary>
    ''' データベースからデータを取得するためのオブジェクトを取得します
    ''' </summary>
    ''' <param name="strSql">取得用SQL</param>
    ''' <returns>データ取得用オブジェクト</returns>
    ''' <remarks>返される配列は非決定です。すべての要素に対する処理が必要です。</remarks>
    Public Overloads Function GetDataAdapter(ByRef strSql As String) As DbDataAdapter()

        Return GetDataAdapter(mKind, strSql)

    End Function

    ''' <summary>
    ''' データベースからデータを取得するためのオブジェクトを取得します
    ''' </summary>
    ''' <param name="enmKind">データベース種別</param>
    ''' <param name="strSql">取得用SQL</param>
    ''' <returns>データ取得用オブジェクト</returns>
    ''' <remarks>返される配列は非決定です。すべての要素に対する処理が必要です。</remarks>
    Public Overloads Function GetDataAdapter(ByRef enmKind As DatabaseKind, ByRef strSql As String) As DbDataAdapter()

        ' Stays Nothing for every kind but SqlServer, so callers must handle a Nothing array; for
        ' SqlServer it holds exactly one adapter.
        Dim objAdapters As DbDataAdapter() = Nothing

        Select Case enmKind
            Case DatabaseKind.SqlServer
                ReDim objAdapters(0)
                objAdapters(0) = Me.mSql.GetDataAdapter(strSql)
        End Select

        Return objAdapters

    End Function

    ''' <summary>
    ''' データベースからデータを取得するためのオブジェクトを取得します
    ''' </summary>
    ''' <returns>データ取得用オブジェクト</returns>
    ''' <remarks>返される配列は非決定です。すべての要素に対する処理が必要です。</remarks>
    Public Overloads Function GetDataAdapter(ByRef cmdCommand As DbCommand) As DbDataAdapter()

        Return GetDataAdapter(mKind, cmdCommand)

    End Function

    ''' <summary>
    ''' データベースからデータを取得するためのオブジェクトを取得します
    ''' </summary>
    ''' <param name="enmKind">データベース種別</param>
    ''' <returns>データ取得用オブジェクト</returns>
    ''' <remarks>返される配列は非決定です。すべての要素に対する処理が必要です。</remarks>
    Public Overloads Function GetDataAdapter(ByRef enmKind As DatabaseKind, ByRef cmdCommand As DbCommand) As DbDataAdapter()

        ' The check compares exact runtime types, so a class derived from SqlCommand is rejected
        ' as well; a Nothing command with the SqlServer kind fails on GetType before this message
        ' can be raised.
        If enmKind = DatabaseKind.SqlServer AndAlso cmdCommand.GetType IsNot GetType(SqlCommand) Then
            Throw New ExceptionDbSelect("指定された種別とコマンドの型が一致しません。" & "(SqlServer)")
        End If

        Dim objAdapters As DbDataAdapter() = Nothing

        Select Case enmKind
            Case DatabaseKind.SqlServer
                ReDim objAdapters(0)
                ' The CType cannot fail here, because the type check above has already run for the
                ' SqlServer kind.
                objAdapters(0) = Me.mSql.GetDataAdapter(CType(cmdCommand, SqlCommand))

        End Select

        Return objAdapters

    End Function

    ''' <summary>
    ''' データベースにデータを継続するためのオブジェクトを取得します
    ''' </summary>
    ''' <returns>データ継続用オブジェクト</returns>
    ''' <remarks>返される配列は非決定です。すべての要素に対する処理が必要です。</remarks>
    Public Overloads Function GetDataCommand() As DbCommand()

        Return GetDataCommand(mKind)

    End Function

    ''' <summary>
    ''' データベースにデータを継続するためのオブジェクトを取得します
    ''' </summary>
    ''' <param name="enmKind">データベース種別</param>
    ''' <returns>データ継続用オブジェクト</returns>
    ''' <remarks>返される配列は非決定です。すべての要素に対する処理が必要です。</remarks>
    Public Overloads Function GetDataCommand(ByRef enmKind As DatabaseKind) As DbCommand()
        ' Stays Nothing for kinds other than SqlServer; for SqlServer the single command comes
        ' from the connection's CreateCommand, so it is bound to that connection but to no
        ' transaction.
        Dim objCommands As DbCommand() = Nothing
        Select Case enmKind
            Case DatabaseKind.SqlServer
                ReDim objCommands(0)
                ' IsCreated treats a Nothing Connetion as not created, so calling this before
                ' CreatConnection fails here.
                objCommands(0) = Me.mSql.Connetion.CreateCommand

        End Select

        Return objCommands

    End Function

    ''' <summary>
    ''' データベースからデータを取得します
    ''' </summary>
    ''' <param name="strSql">取得用SQL</param>
    ''' <returns>データ</returns>
    Public Overloads Function GetDataTable(ByRef strSql As String) As DataTable

        Return GetDataTable(Me.mKind, strSql)

    End Function

    ''' <summary>
    ''' データベースからデータを取得します
    ''' </summary>
    ''' <param name="enmKind">データベース種別</param>
    ''' <param name="strSql">取得用SQL</param>
    ''' <returns>データ</returns>
    Public Overloads Function GetDataTable(ByRef enmKind As DatabaseKind, ByRef strSql As String) As DataTable

        ' Non-SqlServer kinds return Nothing rather than an empty table, so callers must check
        ' before touching Rows.
        Select Case enmKind
            Case DatabaseKind.SqlServer
                Return mSql.GetDataTable(strSql)
            Case Else
                Return Nothing
        End Select

    End Function

    ''' <summary>
    ''' データベースからデータを取得します
    ''' </summary>
    ''' <param name="cmdCommand">取得用SQLコマンド</param>
    ''' <returns>データ</returns>
    Public Overloads Function GetDataTable(ByRef cmdCommand As DbCommand) As DataTable

        Return GetDataTable(Me.mKind, cmdCommand)

    End Function

    ''' <summary>
    ''' データベースからデータを取得します
    ''' </summary>
    ''' <param name="enmKind">データベース種別</param>
    ''' <param name="cmdCommand">取得用SQLコマンド</param>
    ''' <returns>データ</returns>
    Public Overloads Function GetDataTable(ByRef enmKind As DatabaseKind, ByRef cmdCommand As DbCommand) As DataTable

        '作成時に種別と異なるのは不健全
        If enmKind = DatabaseKind.SqlServer AndAlso cmdCommand.GetType IsNot GetType(SqlCommand) Then
            Throw New ExceptionDbSelect("指定された種別とコマンドの型が一致しません。" & "(SqlServer)")
        End If

        ' After the type check, the SqlServer branch can cast safely; every other kind returns
        ' Nothing without running the command.
        Select Case enmKind
            Case DatabaseKind.SqlServer
                Return mSql.GetDataTable(CType(cmdCommand, SqlCommand))
            Case Else
                Return Nothing
        End Select

    End Function

    ''' <summary>
    ''' データベースからデータを取得します
    ''' </summary>
    ''' <param name="strSql">取得用SQL</param>
    ''' <param name="pSqlParameter">SQLパラメーター</param>
    ''' <returns>データ</returns>
    Public Function GetDataTableParam(ByRef strSql As String, ByVal pSqlParameter() As SqlParameter) As DataTable
        ' Does not look at mKind: the parameters are SqlParameter, so this goes straight to mSql
        ' even when Kind is None.
        Return mSql.GetDataTableParam(strSql, pSqlParameter)
    End Function


    ''' <summary>
    ''' トランザクション領域を取得します
    ''' </summary>
    ''' <returns>トランザクション領域</returns>
    Public Overloads Function GetDataTransaction(ByRef enmLevel As System.Data.IsolationLevel) As DbTransaction()

        Return GetDataTransaction(mKind, enmLevel)

    End Function

    ''' <summary>
    ''' トランザクション領域を取得します
    ''' </summary>
    ''' <param name="enmKind">データベース種別</param>
    ''' <returns>トランザクション領域</returns>
    Public Overloads Function GetDataTransaction(ByRef enmKind As DatabaseKind, ByRef enmLevel As System.Data.IsolationLevel) As DbTransaction()

        ' Returns a one-element array for SqlServer and Nothing for any other kind, matching the
        ' shape of the adapter and command getters.
        Dim objTransactions As DbTransaction() = Nothing

        Select Case enmKind
            Case DatabaseKind.SqlServer
                ReDim objTransactions(0)
                objTransactions(0) = Me.mSql.GetDataTransaction(IsolationLevel.Serializable)
        End Select

        Return objTransactions

    End Function

    ''' <summary>
    ''' スキーマ名を取得します
    ''' </summary>
    ''' <param name="strTableName">テーブル名</param>
    ''' <returns>スキーマ名</returns>
    Public Overloads Function GetSchemaName(ByRef strTableName As String) As String

        ' Uses the kind from configuration rather than mKind, so it does not depend on
        ' CreatConnection() having set mKind, but it still needs a created connection because
        ' getDatabaseTableSchema checks IsCreated.
        Dim strSchemaNames As String() = Me.GetSchemaName(Me.GetSettingDatabaseKind, New String() {strTableName})
        If strSchemaNames Is Nothing Then
            Return String.Empty
        End If

        ' A table that is not found still returns String.Empty, because each slot is preset to
        ' empty before the lookup.
        Return strSchemaNames(0)

    End Function


    ''' <summary>
    ''' スキーマ名を取得します
    ''' </summary>
    ''' <param name="strTableNames">テーブル名</param>
    ''' <returns>スキーマ名</returns>
    Public Overloads Function GetSchemaName(ByRef strTableNames As String()) As String()

        Return Me.GetSchemaName(Me.GetSettingDatabaseKind, strTableNames)

    End Function

    ''' <summary>
    ''' スキーマ名を取得します
    ''' </summary>
    ''' <param name="enmKind">データベース種別</param>
    ''' <param name="strTableNames">テーブル名</param>
    ''' <returns>スキーマ名</returns>
    Public Overloads Function GetSchemaName(ByRef enmKind As DatabaseKind, ByRef strTableNames As String()) As String()

        Dim objException As MessageDialogErrorException = Nothing
        Dim strSchemas As String() = Nothing

        ' Errors come back as a return value rather than being thrown, so strSchemas is only
        ' meaningful when objException is Nothing.
        objException = Me.getDatabaseTableSchema(enmKind, strTableNames, strSchemas, Nothing)

        If objException IsNot Nothing Then
            Throw objException
        End If

        Return strSchemas

    End Function

    ''' <summary>
    ''' 現在の日付を取得する為のSQL文を取得します
    ''' </summary>
    ''' <returns>日付取得用SQL文</returns>
    Public Function GetServerDateSql() As String

        Return GetServerDateSql(mKind)

    End Function

    ''' <summary>
    ''' 現在の日付を取得する為のSQL文を取得します
    ''' </summary>
    ''' <param name="enmKind">データベース種別</param>
    ''' <returns>日付取得用SQL文</returns>
    Public Function GetServerDateSql(ByRef enmKind As DatabaseKind) As String

        Select Case enmKind
            Case DatabaseKind.SqlServer
                ' Style 111 renders the server time as yyyy/mm/dd, and converting that text back
                ' to datetime drops the time part, giving midnight of the server's current day.
                Return "(" & Database.SQL_SERVER_DATE & ")"
            Case DatabaseKind.MdbJet, DatabaseKind.MdbJetDouble
                ' Jet gets no server clock here: the client's Now is embedded as a #...# literal
                ' when the SQL text is built, so text built earlier and run later carries the
                ' earlier date.
                Return "(#" & AppGlobal.Format.ToGG(Now, "yyyy/MM/dd") & "#)"
            Case Else
                Return String.Empty
        End Select

    End Function

    ''' <summary>
    ''' 現在時刻を取得する為のSQL文を取得します
    ''' </summary>
    ''' <returns>時刻取得用SQL文</returns>
    Public Function GetServerNowSql() As String

        Return GetServerNowSql(mKind)

    End Function

    ''' <summary>
    ''' 現在時刻を取得する為のSQL文を取得します
    ''' </summary>
    ''' <param name="enmKind">データベース種別</param>
    ''' <returns>時刻取得用SQL文</returns>
    Public Function GetServerNowSql(ByRef enmKind As DatabaseKind) As String

        Select Case enmKind
            Case DatabaseKind.SqlServer
                ' GETDATE() is evaluated by SQL Server when the statement runs, so the time is the
                ' server's, not the client's.
                Return "(" & Database.SQL_SERVER_NOW & ")"
            Case DatabaseKind.MdbJet, DatabaseKind.MdbJetDouble
                ' Unlike the SQL Server branch, this fixes the client's current time into the text
                ' with seconds precision.
                Return "(#" & AppGlobal.Format.ToGG(Now, "yyyy/MM/dd HH:mm:ss") & "#)"
            Case Else
                Return String.Empty
        End Select

    End Function

    ''' <summary>
    ''' 設定ファイルからデータベース種別を取得します
    ''' </summary>
    Public Function GetSettingDatabaseKind() As DatabaseKind

        ' Only the presence of the ClientSqlServer connection string decides the kind; no branch
        ' yields a Jet kind.
        Dim strConnectionString As String = ConfigurationManager.ConnectionStrings(Database.KEY_CONNECT_SQL).ConnectionString

        If strConnectionString IsNot Nothing Then
            Return DatabaseKind.SqlServer
        Else
            Return DatabaseKind.None
        End If

    End Function

    ''' <summary>
    ''' データベース上での日付値表現を取得します
    ''' </summary>
    ''' <param name="datDate">変換元の値</param>
    ''' <returns>SQL上における日時リテラル</returns>
    Public Function GetSqlDateTimeValue(ByRef datDate As Date) As String

        ' Nothing for a Date means Date.MinValue, which is mapped to the keyword NULL, so that
        ' exact value is never written as a literal.
        If datDate = Nothing Then
            Return "NULL"
        End If

        ' Kind reads mKind, so before CreatConnection (None) the Case Else branch produces the SQL
        ' Server style quoted literal with milliseconds (yyyy/MM/dd HH:mm:ss.fff); Jet uses #...#
        ' without milliseconds.
        Select Case Kind
            Case DatabaseKind.MdbJet, DatabaseKind.MdbJetDouble
                Return "#" & AppGlobal.Format.ToGG(datDate, "yyyy/MM/dd HH:mm:ss") & "#"
            Case Else
                Return "'" & AppGlobal.Format.ToGG(datDate, "yyyy/MM/dd HH:mm:ss.fff") & "'"
        End Select

    End Function

    ''' <summary>
    ''' データベース上での時刻表現を取得します
    ''' </summary>
    ''' <param name="datDate">変換元の値</param>
    ''' <returns>SQL上における日時リテラル</returns>
    Public Function GetSqlTimeValue(ByRef datDate As Date) As String

        ' Defaults to the full date-and-time form rather than the time alone.
        Return GetSqlTimeValue(datDate, False)

    End Function

    ''' <summary>
    ''' データベース上での時刻表現を取得します
    ''' </summary>
    ''' <param name="datDate">変換元の値</param>
    ''' <returns>SQL上における日時リテラル</returns>
    Public Function GetSqlTimeValue(ByRef datDate As Date, ByRef isOnlyTime As Boolean) As String

        ' Date.MinValue becomes NULL whatever isOnlyTime says.
        If datDate = Nothing Then
            Return "NULL"
        End If

        Dim strTime As String
        ' With isOnlyTime True only HH:mm:ss is emitted, e.g. '13:05:09' on SQL Server and
        ' #13:05:09# on Jet; neither form carries milliseconds, unlike GetSqlDateTimeValue.
        If isOnlyTime Then
            strTime = AppGlobal.Format.ToGG(datDate, "HH:mm:ss")
        Else
            strTime = AppGlobal.Format.ToGG(datDate, "yyyy/MM/dd HH:mm:ss")
        End If

        Select Case Kind
            Case DatabaseKind.MdbJet, DatabaseKind.MdbJetDouble
                Return "#" & strTime & "#"
            Case Else
                Return "'" & strTime & "'"
        End Select

    End Function

    ''' <summary>
    ''' データベース上での日付表現を取得します
    ''' </summary>
    ''' <param name="datDate">変換元の値</param>
    ''' <returns>SQL上における日付リテラル</returns>
    Public Function GetSqlDayValue(ByRef datDate As Date) As String

        ' Defaults bolMinValueNull to True, so Date.MinValue becomes NULL.
        Return GetSqlDayValue(datDate, True)

    End Function

    ''' <summary>
    ''' データベース上での日付表現を取得します
    ''' </summary>
    ''' <param name="datDate">変換元の値</param>
    ''' <param name="bolMinValueNull">開始日の場合にNULLに変換する場合にTrue</param>
    ''' <returns>SQL上における日付リテラル</returns>
    Public Function GetSqlDayValue(ByRef datDate As Date, ByRef bolMinValueNull As Boolean) As String

        ' With bolMinValueNull False, Date.MinValue is formatted as an ordinary date literal
        ' instead of NULL; And evaluates both sides, which is harmless here because both are plain
        ' values.
        If datDate = Nothing And bolMinValueNull Then
            Return "NULL"
        End If

        ' Only the date part is kept, so any time of day on datDate is left out of the literal.
        Dim strDate As String = AppGlobal.Format.ToGG(datDate, "yyyy/MM/dd")

        Select Case Kind
            Case DatabaseKind.MdbJet, DatabaseKind.MdbJetDouble
                Return "#" & strDate & "#"
            Case Else
                Return "'" & strDate & "'"
        End Select

    End Function

    ''' <summary>
    ''' 大文字小文字を常に大文字に変換するSQL文を返します
    ''' </summary>
    ''' <param name="strItem">置き換え項目</param>
    ''' <returns>置換用SQL文</returns>
    Public Function GetUpperSql(ByRef strItem As String) As String

        Return GetUpperSql(strItem, mKind)

    End Function

    ''' <summary>
    ''' 大文字小文字を常に大文字に変換するSQL文を返します
    ''' </summary>
    ''' <param name="strItem">置き換え項目</param>
    ''' <param name="enmKind">データベース種別</param>
    ''' <returns>置換用SQL文</returns>
    Public Function GetUpperSql(ByRef strItem As String, ByRef enmKind As DatabaseKind) As String

        ' strItem is inserted as it is, so it must already be a valid column name or expression;
        ' StrConv with 1 is the Jet uppercase conversion, and an unknown kind returns an empty
        ' string instead of an expression.
        Select Case enmKind
            Case DatabaseKind.SqlServer
                Return "(" & "Upper(" & strItem & "))"
            Case DatabaseKind.MdbJet, DatabaseKind.MdbJetDouble
                Return "(" & "StrConv(" & strItem & ",1))"
            Case Else
                Return String.Empty
        End Select

    End Function

    ''' <summary>
    ''' 指定された列が存在する事を確認します。
    ''' </summary>
    ''' <param name="strTableName">テーブル名</param>
    ''' <param name="strColName">列名</param>
    Public Overloads Function HasColumn(ByRef strTableName As String, ByRef strColName As String) As Boolean

        ' A Nothing result maps to False; on error the three-argument overload throws rather than
        ' returning Nothing.
        Dim bolhas As Boolean() = Me.HasColumn(Me.GetSettingDatabaseKind, strTableName, New String() {strColName})

        If bolhas Is Nothing Then
            Return False
        End If

        Return bolhas(0)

    End Function

    ''' <summary>
    ''' 指定された列が存在する事を確認します。
    ''' </summary>
    ''' <param name="strTableName">テーブル名</param>
    ''' <param name="strColNames">列名配列</param>
    Public Overloads Function HasColumn(ByRef strTableName As String, ByRef strColNames As String()) As Boolean()

        Return Me.HasColumn(Me.GetSettingDatabaseKind, strTableName, strColNames)

    End Function

    ''' <summary>
    ''' 指定された列が存在する事を確認します。
    ''' </summary>
    ''' <param name="enmKind">データベース種別</param>
    ''' <param name="strTableName">テーブル名</param>
    ''' <param name="strColNames">列名配列</param>
    Public Overloads Function HasColumn(ByRef enmKind As DatabaseKind, ByRef strTableName As String, ByRef strColNames As String()) As Boolean()

        ' Validation throws ExceptionCommon before any query, checking in this order: a Nothing
        ' array, an empty array, then an empty table name.
        If strColNames Is Nothing Then
            Throw New ExceptionCommon("列名の指定が無効です。")
        End If
        If strColNames.Length < 1 Then
            Throw New ExceptionCommon("列名が指定されていません。")
        End If
        If String.IsNullOrEmpty(strTableName) Then
            Throw New ExceptionCommon("テーブル名が指定されていません。")
        End If

        Dim bolHas(strColNames.Length - 1) As Boolean
        Dim objException As MessageDialogErrorException = Nothing
        Dim strSql As String = Nothing
        Dim objTable As DataTable = Nothing
        Dim i As Integer

        Try

            ' TOP 1 keeps the read small; the result still carries the table's full column set
            ' even when it has no rows, so an empty table answers correctly.
            strSql = "SELECT TOP 1 * FROM " & strTableName & ";"

            objTable = AppGlobal.DB.GetDataTable(strSql)

            For i = 0 To strColNames.Length - 1
                ' DataColumnCollection's string indexer returns Nothing for an unknown name, so
                ' each entry is True exactly when that column came back; e.g. {"ID","X"} gives
                ' {True, False} when only ID exists, in the caller's order.
                bolHas(i) = (objTable.Columns(strColNames(i)) IsNot Nothing)

            Next

        Catch ex As MessageDialogErrorException
            objException = ex

        Catch ex As Exception
            ' Errors that are not already MessageDialogErrorException are wrapped in
            ' ExceptionDbSelect together with the SQL text that was run.
            objException = New ExceptionDbSelect("列の確認中にエラーが発生しました。", ex, strSql)

        Finally
            If objTable IsNot Nothing Then
                ' The table is disposed in Finally on every path, so the returned array holds no
                ' reference to it.
                objTable.Dispose()
            End If
            objTable = Nothing

        End Try

        If objException IsNot Nothing Then
            ' On error the partly filled array is dropped and the held exception is thrown
            ' instead.
            bolHas = Nothing
            Throw objException
        End If

        Return bolHas

    End Function

    ''' <summary>
    ''' 指定されたテーブルが存在する事を確認します
    ''' </summary>
    ''' <param name="strTableName">存在確認を行うテーブル名</param>
    Public Overloads Function HasTable(ByRef strTableName As String) As Boolean

        ' A Nothing result maps to False; the three-argument overload throws instead of returning
        ' Nothing on error.
        Dim bolhas As Boolean() = Me.HasTable(Me.GetSettingDatabaseKind, New String() {strTableName})

        If bolhas Is Nothing Then
            Return False
        End If

        Return bolhas(0)

    End Function

    ''' <summary>
    ''' 指定されたテーブルが存在する事を確認します
    ''' </summary>
    ''' <param name="strTableNames">存在確認を行うテーブル名配列</param>
    Public Overloads Function HasTable(ByRef strTableNames As String()) As Boolean()

        Dim enmKind As DatabaseKind = Me.GetSettingDatabaseKind

        Return Me.HasTable(enmKind, strTableNames)

    End Function

    ''' <summary>
    ''' 指定されたテーブルが存在する事を確認します
    ''' </summary>
    ''' <param name="enmKind">データベース種別</param>
    ''' <param name="strTableNames">存在確認を行うテーブル名配列</param>
    Public Overloads Function HasTable(ByRef enmKind As DatabaseKind, ByRef strTableNames As String()) As Boolean()

        Dim bolHases As Boolean() = Nothing
        Dim objException As MessageDialogErrorException = Nothing

        ' Passing Nothing to the ByRef schema parameter makes VB supply a temporary, so only the
        ' table-exists flags come back.
        objException = Me.getDatabaseTableSchema(enmKind, strTableNames, Nothing, bolHases)

        If objException IsNot Nothing Then
            Throw objException
        End If

        Return bolHases

    End Function

    ''' <summary>
    ''' このクラスの接続が作成されている場合にTrueを返します
    ''' </summary>
    Public Overloads Function IsCreated() As Boolean

        ' Uses the configured kind, not mKind.
        Dim enmKind As DatabaseKind = Me.GetSettingDatabaseKind

        Return Me.IsCreated(enmKind)

    End Function

    ''' <summary>
    ''' このクラスの接続が作成されている場合にTrueを返します
    ''' </summary>
    ''' <param name="enmKind">データベース種別</param>
    Public Overloads Function IsCreated(ByRef enmKind As DatabaseKind) As Boolean

        Select Case enmKind
            Case DatabaseKind.SqlServer
                ' Created only means that mSql holds a connection object; whether it is open is
                ' what IsOpened answers.
                Return Me.mSql.Connetion IsNot Nothing
            Case Else
                Return False
        End Select

    End Function

    ''' <summary>
    ''' データベースに接続中の場合にTrueを返します
    ''' </summary>
    ''' <returns>接続中の場合にTrue</returns>
    Public Overloads Function IsOpened() As Boolean

        Return IsOpened(mKind)

    End Function

    ''' <summary>
    ''' データベースに接続中の場合にTrueを返します
    ''' </summary>
    ''' <param name="enmKind">データベース種別</param>
    ''' <returns>接続中の場合にTrue</returns>
    Public Overloads Function IsOpened(ByRef enmKind As DatabaseKind) As Boolean

        If enmKind = DatabaseKind.SqlServer AndAlso Me.mSql.Connetion IsNot Nothing Then
            ' ConnectionState is a flag enum with Closed as 0, so any other state, including
            ' Connecting and Broken, counts as opened.
            Return Me.mSql.Connetion.State > ConnectionState.Closed
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' データベース種別の設定が存在する場合にTrueを返します
    ''' </summary>
    Public Function IsSetting() As Boolean

        ' Reads the DbKind app setting that SaveSettingDatabaseKind writes; GetSettingDatabaseKind
        ' does not read this key, and any non-empty value counts as set.
        Dim strKind As String = ConfigurationManager.AppSettings.Item(KEY_DB_KIND)

        If strKind IsNot Nothing Then
            Return strKind.Length > 0
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' テーブルが存在するか調べる
    ''' </summary>
    ''' <param name="strTable">存在確認を行うテーブル名</param>
    ''' <returns>テーブルが存在する場合 : True 
    '''          存在しない場合      : False</returns>
    Public Function IsTable(ByVal strTable As String) As Boolean

        Dim objTable As DataTable
        Dim bolTable As Boolean

        Dim strSql As String

        '存在する項目を選択
        strSql = "SELECT COUNT(*) FROM " & strTable

        ' Any exception from the query, not only a missing table or view, leaves the result False;
        ' a failed connection also reports the table as absent.
        bolTable = False
        Try
            'SQL実行
            objTable = GetDataTable(strSql)
            bolTable = True

        Catch
            'テーブル・ビューがない場合
            '処理なし

        End Try

        Return bolTable

    End Function

    ''' <summary>
    ''' ビューテーブルがあった場合Tableは存在しないため、SQL文に対応させる
    ''' </summary>
    ''' <param name="strTable">テーブル</param>
    Public Function FromViewToSQL(strTable As String) As String
        ' Returns the replacement subquery, aliased a, only for the one listed name; every other
        ' name yields an empty string, which callers can test to keep the plain table name.
        Dim strSQL As String = ""

        'ビューテーブルならSQL文を置き換える
        If strTable.Equals("速報集計時刻当日マスタ") Then
            strSQL = "(SELECT * FROM 汎用マスタ WHERE ([ID]='TIM20')) As a"
        End If

        Return strSQL
    End Function


    ''' <summary>
    ''' データベースに接続します
    ''' </summary>
    Public Sub OpenConnection(Optional ByVal wMdbFlg As Boolean = False)

        ' Delegates with mKind; with None this reaches the unusable-kind branch and throws
        ' ExceptionDbConnect.
        Call OpenConnection(mKind, wMdbFlg)

    End Sub

    ''' <summary>
    ''' データベースに接続します
    ''' </summary>
    ''' <param name="enmKind">データベース種別</param>
    Public Sub OpenConnection(ByRef enmKind As DatabaseKind, Optional ByVal wMdbFlg As Boolean = False)

        Dim objException As MessageDialogErrorException = Nothing

        Try

            Select Case enmKind
                Case DatabaseKind.SqlServer
                    Call mSql.OpenConnection(False)

                Case Else
                    ' An unsupported kind is recorded rather than thrown inside the Try, so it
                    ' leaves through the same single Throw as the caught errors.
                    objException = New ExceptionDbConnect("使用できないデータベース種別が指定されています。")
            End Select
        Catch ex As MessageDialogErrorException
            objException = ex
        Catch ex As Exception
            objException = New ExceptionDbConnect(ex.Message, ex)
        End Try

        If objException IsNot Nothing Then
            Throw objException
        End If

    End Sub

    ''' <summary>
    ''' SQL用接続情報を保存します
    ''' </summary>
    ''' <param name="strServer">サーバー名</param>
    ''' <param name="strDataBase">データベース名</param>
    ''' <param name="bolLoginWindows">Windows認証を使用する場合にTrue</param>
    ''' <param name="strUser">ユーザ名</param>
    ''' <param name="strPassword">パスワード</param>
    Public Sub SaveConnectionStringSql(ByRef strServer As String, _
                                       ByRef strDataBase As String, _
                                       ByRef bolLoginWindows As Boolean, _
                                       ByRef strUser As String, _
                                       ByRef strPassword As String, _
                                       Optional ByVal intMainSub As Integer = DB_MAIN)

        ' Same key choice as GetConnectionStringSql: DB_SUB writes ClientSqlServerSub and anything
        ' else writes ClientSqlServer; the default here is DB_MAIN, not -1, so there is no
        ' current-server mode.
        Dim connStr As String = KEY_CONNECT_SQL
        If intMainSub = DB_SUB Then
            connStr = connStr + KEY_CONNECT_ADD_SUB
        End If
        Dim objConnBuilder As SqlConnectionStringBuilder = _
            Me.createSqlConnectionStringBuilder(strServer, strDataBase, bolLoginWindows, _
                                                strUser, strPassword)
        Dim objConfig As System.Configuration.Configuration = Nothing

        Try
            ' Opens the executable's own configuration file; a failure is wrapped in
            ' ExceptionCommon before anything is changed.
            objConfig = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None)

        Catch ex As Exception
            Throw New ExceptionCommon(ex.Message, ex)

        End Try
        ' Removing and then adding replaces any existing entry of the same name with the new one.
        objConfig.ConnectionStrings.ConnectionStrings.Remove(connStr)

        Dim NewSetting As New ConnectionStringSettings()
        NewSetting.Name = connStr
        NewSetting.ProviderName = "System.Data.SqlClient"
        NewSetting.ConnectionString = objConnBuilder.ConnectionString
        objConfig.ConnectionStrings.ConnectionStrings.Add(NewSetting)

        ' Modified writes only the changed entries; RefreshSection makes the next
        ' ConfigurationManager.ConnectionStrings read in this process see the new value, which
        ' GetConnectionStringSql and GetSettingDatabaseKind rely on.
        objConfig.Save(ConfigurationSaveMode.Modified)
        ConfigurationManager.RefreshSection("connectionStrings")

    End Sub

    ''' <summary>
    ''' データベース種別を設定ファイルに保存します
    ''' </summary>
    Public Sub SaveSettingDatabaseKind(ByRef enmKind As DatabaseKind)

        Dim strKind As String = Nothing
        ' Only SqlServer maps to a stored value ("SQL"); every other kind throws below before the
        ' configuration file is opened.
        Select Case enmKind
            Case DatabaseKind.SqlServer
                strKind = VALUE_KIND_SQL
        End Select

        If strKind Is Nothing Then
            Throw New ExceptionCommon("使用できないデータベース種別が指定されています。")
        End If


        Dim objConfig As System.Configuration.Configuration = Nothing

        Try
            objConfig = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None)

        Catch ex As Exception
            Throw New ExceptionCommon(ex.Message, ex)

        End Try

        ' The same remove-then-add pattern replaces DbKind, and the refresh lets IsSetting see the
        ' new value.
        objConfig.AppSettings.Settings.Remove(KEY_DB_KIND)
        objConfig.AppSettings.Settings.Add(KEY_DB_KIND, strKind)

        objConfig.Save(ConfigurationSaveMode.Modified)
        ConfigurationManager.RefreshSection("appSettings")

    End Sub

    ''' <summary>
    ''' サブサーバ使用設定を設定ファイルに保存します
    ''' </summary>
    Public Sub SaveSettingUseSubServer(ByVal pUse As Boolean)
        ' True stores "USE"; False stores an empty string rather than removing the key, and
        ' GetSettingUseSubServer treats empty and missing alike as not in use.
        SaveAppSettings(KEY_USE_SUBSERVER, IIf(pUse, VALUE_USE_SUBSERVER, "").ToString())
    End Sub

    ''' <summary>
    ''' サブサーバ切り替え中メッセージ設定を設定ファイルに保存します
    ''' </summary>
    Public Sub SaveSettingSubConnectingShowing(ByVal pShowing As String)
        SaveAppSettings(KEY_SUB_CONNECTING_SHOWING, pShowing)
    End Sub

    ''' <summary>
    ''' サブサーバ切り替えパスワード設定を設定ファイルに保存します
    ''' </summary>
    Public Sub SaveSettingSwitchingSubPWD(ByVal pPWD As String)
        SaveAppSettings(KEY_SWITCHING_SUB_PWD, pPWD)
    End Sub

    ''' <summary>
    ''' サブサーバ使用設定を取得します
    ''' </summary>
    Public Function GetSettingUseSubServer() As Boolean

        Dim value As String = ConfigurationManager.AppSettings.Item(KEY_USE_SUBSERVER)
        ' A missing key becomes an empty string; the value is upper-cased before comparing, so
        ' "use" or "Use" also count as enabled.
        Return IIf(IsNothing(value), "", value).ToString().ToUpper() = VALUE_USE_SUBSERVER

    End Function

    ''' <summary>
    ''' サブサーバ切り替え中メッセージ設定を取得します
    ''' </summary>
    Public Function GetSettingSubConnectingShowing() As String

        Dim value As String = ConfigurationManager.AppSettings.Item(KEY_SUB_CONNECTING_SHOWING)
        ' A missing key yields an empty string, never Nothing.
        Return IIf(IsNothing(value), "", value).ToString

    End Function

    ''' <summary>
    ''' サブサーバ切り替えパスワード設定を取得します
    ''' </summary>
    Public Function GetSettingSwitchingSubPWD() As String

        Dim value As String = ConfigurationManager.AppSettings.Item(KEY_SWITCHING_SUB_PWD)
        ' A missing key yields an empty string, never Nothing.
        Return IIf(IsNothing(value), "", value).ToString

    End Function

    ''' <summary>
    ''' サーバー名を取得します
    ''' </summary>
    Public Function GetSettingServerName() As String

        Dim value As String = ""
        Dim idx As Integer

        '呼び出し元がアプリケーション概要に書いた書式に依存
        value = GetConnectionStringSql(DB_MAIN).DataSource
        ' Reduces the main server's Data Source to a host name: leading backslashes are stripped
        ' and everything from the next backslash on is cut, so \\srv\inst becomes srv and a plain
        ' srv stays srv.
        value = value.TrimStart(New Char() {"\"c})
        idx = value.IndexOf("\")
        If idx < 0 Then
            value = value
        Else
            value = value.Substring(0, idx)
        End If

        Return value

    End Function

    ''' <summary>
    ''' ping疎通を確認します
    ''' </summary>
    Public Function Ping(ByVal pHost As String, ByRef pEx As System.Exception) As Boolean

        Dim result As Boolean = False
        Dim pingSender As New System.Net.NetworkInformation.Ping
        Dim pingReply As System.Net.NetworkInformation.PingReply = Nothing
        Try
            ' Waits at most 3000 ms; an exception, for example from an unresolvable host, is
            ' handed back through pEx and leaves the result False.
            pingReply = pingSender.Send(pHost, 3000)
            If pingReply.Status = System.Net.NetworkInformation.IPStatus.Success Then
                result = True
            End If
        Catch ex As System.Exception
            pEx = ex
        End Try
        If Not IsNothing(pingReply) Then
            If pingReply.Status = System.Net.NetworkInformation.IPStatus.Success Then
                result = True
            End If
        End If
        ' The Ping instance is disposed on every path, because exceptions from Send are caught
        ' above.
        pingSender.Dispose()

        Return result

    End Function

    ''' <summary>
    ''' 切断されたかどうかを判別します
    ''' </summary>
    Public Function IsDisconnected(ByRef pException As System.Exception) As Boolean

        Dim result As Boolean = False

        ' Only considered on SqlServer, while on the main server, with the sub server enabled in
        ' settings; in every other case the answer is False, including while already on the sub
        ' server.
        If Kind = DatabaseKind.SqlServer AndAlso MainSub = DB_MAIN AndAlso GetSettingUseSubServer() Then
            If Not IsNothing(pException) Then
                Dim bEx As System.Exception = pException.GetBaseException()
                ' The innermost exception is checked by type name, and the texts matched below are
                ' Japanese message wording, so a message in another language matches neither
                ' branch.
                If bEx.GetType.Name = "SqlException" Then
                    Dim msg As String = bEx.Message
                    If msg.Contains("トランスポート レベルのエラー") Then
                        result = True
                    ElseIf msg.Contains("タイムアウトに達しました") Then
                        'pingで確認
                        If Not Ping(GetSettingServerName, Nothing) Then
                            result = True
                        End If
                    End If
                    msg = Nothing
                End If
                bEx = Nothing
            End If
        End If

        Return result

    End Function

    ''' <summary>
    ''' 設定を保存します
    ''' </summary>
    Public Sub SaveAppSettings(ByVal pKey As String, _
                               ByVal pValue As String)

        Dim objConfig As System.Configuration.Configuration = Nothing
        Try
            objConfig = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None)

        Catch ex As Exception
            Throw New ExceptionCommon(ex.Message, ex)

        End Try

        ' Removing then adding replaces the key, and refreshing appSettings lets the Get* readers
        ' see the new value without a restart.
        objConfig.AppSettings.Settings.Remove(pKey)
        objConfig.AppSettings.Settings.Add(pKey, pValue)

        objConfig.Save(ConfigurationSaveMode.Modified)
        ConfigurationManager.RefreshSection("appSettings")

    End Sub

    ''' <summary>
    ''' 設定を取得します
    ''' </summary>
    Public Function GetAppSettings(ByVal pKey As String, _
                                   ByRef pValue As String) As Boolean

        Try
            ' A missing key leaves pValue as Nothing and still returns True; False comes only from
            ' an exception while reading, with pValue set to an empty string.
            pValue = ConfigurationManager.AppSettings(pKey)
        Catch ex As Exception
            pValue = ""
            Return False
        End Try

        Return True

    End Function

#End Region

#Region "プライベート関数"

    ''' <summary>
    ''' SQL接続文字列を作成します
    ''' </summary>
    ''' <param name="strServer">サーバー名</param>
    ''' <param name="strDataBase">データベース名</param>
    ''' <param name="bolLoginWindows">Windows認証を使用する場合にTrue</param>
    ''' <param name="strUser">ユーザ名</param>
    ''' <param name="strPassword">パスワード</param>
    ''' <returns>SQL接続文字列</returns>
    Private Function createSqlConnectionStringBuilder(ByRef strServer As String, _
                                                      ByRef strDataBase As String, _
                                                      ByRef bolLoginWindows As Boolean, _
                                                      ByRef strUser As String, _
                                                      ByRef strPassword As String) As SqlConnectionStringBuilder

        Dim connBuilder As New SqlConnectionStringBuilder

        connBuilder.DataSource = strServer
        connBuilder.InitialCatalog = strDataBase
        connBuilder.IntegratedSecurity = bolLoginWindows
        connBuilder.UserID = strUser
        connBuilder.Password = strPassword
        ' PersistSecurityInfo False keeps the password out of the connection's ConnectionString
        ' once it is open, and Pooling True lets repeated open and close cycles reuse physical
        ' connections.
        connBuilder.PersistSecurityInfo = False
        connBuilder.Pooling = True

        Return connBuilder

    End Function

    ''' <summary>
    ''' データベースに存在するテーブルのスキーマ名を取得します
    ''' </summary>
    ''' <param name="enmKind">データベース種別</param>
    ''' <param name="strTableNames">取得対象の配列</param>
    ''' <param name="strSchemaNames">スキーマ名を返す</param>
    ''' <param name="bolHasTables">テーブルの有無を返す配列</param>
    Private Function getDatabaseTableSchema(ByRef enmKind As DatabaseKind, _
                                            ByRef strTableNames As String(), _
                                            ByRef strSchemaNames As String(), _
                                            ByRef bolHasTables As Boolean() _
                                            ) As MessageDialogErrorException

        Dim connSql As DbConnection
        Dim objExceptionCheck As MessageDialogErrorException
        Dim objException As MessageDialogErrorException = Nothing
        Dim blnConnectionCreate As Boolean
        Dim i As Integer

        ' Validation returns an exception instead of throwing; Jet kinds pass this first check,
        ' but IsCreated returns False for them, so they stop at "connection not created" before
        ' connSql is used.
        Select Case enmKind
            Case DatabaseKind.SqlServer, DatabaseKind.MdbJet, DatabaseKind.MdbJetDouble
            Case Else
                Return New ExceptionDbConnect("使用できないデータベース種別が指定されています。")
        End Select
        If strTableNames Is Nothing Then
            Return New ExceptionDbConnect("確認対象のテーブル名に無効な値が設定されています。")
        End If
        If strTableNames.Length < 1 Then
            Return New ExceptionDbConnect("確認対象のテーブル名が指定されていません。")
        End If
        If Not Me.IsCreated(enmKind) Then
            Return New ExceptionDbConnect("接続が作成されていません。")
        End If

        connSql = Nothing
        Select Case enmKind
            Case DatabaseKind.SqlServer
                connSql = Me.mSql.Connetion
        End Select

        ' The out arrays are sized to the input and preset to empty and False before querying, so
        ' a table that is not found, or a query that fails partway, leaves its entry at these
        ' defaults.
        ReDim strSchemaNames(strTableNames.Length - 1)
        ReDim bolHasTables(strTableNames.Length - 1)
        For i = 0 To strTableNames.Length - 1
            strSchemaNames(i) = String.Empty
            bolHasTables(i) = False
        Next

        objExceptionCheck = Nothing
        blnConnectionCreate = False
        ' Opens the connection only if it is not already open and remembers doing so, so the close
        ' below runs only for a connection this method opened, and a connection the caller opened
        ' stays open.
        If connSql.State <> ConnectionState.Open Then
            Try
                Me.OpenConnection(enmKind)
                blnConnectionCreate = True

            Catch ex As MessageDialogErrorException
                ' If opening fails, the query below is skipped and blnConnectionCreate stays
                ' False, so no close is attempted.
                objExceptionCheck = ex

            End Try
        End If

        If objExceptionCheck Is Nothing Then
            'SQL実行
            Dim objTables As DataTable = Nothing
            Dim strFilter As String
            Dim dataRow As DataRow()
            Dim strTable As String
            Dim objSchema As Object

            Try

                ' For SQL Server the Tables schema collection has one row per table, with
                ' TABLE_SCHEMA and TABLE_NAME columns that the filter and lookup below use.
                objTables = connSql.GetSchema("Tables")
                For i = 0 To strTableNames.Length - 1
                    ' Single quotes are doubled for the DataTable.Select filter syntax, e.g. a'b
                    ' becomes [TABLE_NAME]='a''b'.
                    strFilter = "[TABLE_NAME]='" & strTableNames(i).Replace("'", "''") & "'"
                    dataRow = objTables.Select(strFilter)

                    bolHasTables(i) = dataRow.Length > 0
                    If bolHasTables(i) Then
                        ' If the same name exists in several schemas, the first row's schema is
                        ' taken; a DBNull schema leaves String.Empty.
                        objSchema = dataRow(0).Item("TABLE_SCHEMA")
                        If Not IsDBNull(objSchema) Then
                            strSchemaNames(i) = CType(objSchema, String)
                        End If
                    End If

                Next
            Catch ex As Exception
                strTable = "データベースの情報を取得中にエラーが発生しました。"
                Select Case enmKind
                    Case DatabaseKind.SqlServer
                        strTable = strTable & "(SqlServer)"
                End Select
                ' The message gets "(SqlServer)" appended for that kind, plus the provider's
                ' message on a new line.
                objException = New ExceptionDbSelect(strTable & vbNewLine & ex.Message, ex)
            Finally
                If objTables IsNot Nothing Then
                    objTables.Dispose()
                End If
                objTables = Nothing

            End Try

        End If

        If blnConnectionCreate Then
            Try
                ' A failure while closing is reported only when nothing failed earlier, so the
                ' first error wins.
                Me.CloseConnection(enmKind)

            Catch ex As MessageDialogErrorException
                If objException Is Nothing Then
                    objException = ex
                End If

            End Try
        End If

        Return objException

    End Function

#End Region

End Class
