' Implements IDatabaseOperate for SQL Server around one SqlConnection, Connetion, which
' CreatConnection builds from a connection-string builder and which DestroyConnection or Dispose
' closes, pool-clears and releases. Command, adapter and transaction creation all work on
' Connetion. GetDataTable and GetDataTableParam only require that Connetion exists, then run the
' command text on a separate connection read from the ClientSqlServer configuration entry, opened
' and disposed per call. CreatConnection must therefore be called first, and OpenConnection before
' GetDataTransaction. Caught failures are either returned as message strings or rethrown as
' ExceptionDbConnect, ExceptionDbSelect or ExceptionDbUpdate with ERROR_FOOTER appended.
Imports System.Data.SqlClient

Friend Class DatabaseOperateSql
    Implements IDatabaseOperate


#Region "定数の定義"

    ''' <summary>
    ''' Appended to every message this class puts into its own exceptions, so the text shows that
    ''' the SQL Server implementation raised it.
    ''' </summary>
    Friend Const ERROR_FOOTER As String = "(SqlServer)"

#End Region

#Region "変数の宣言"

    ''' <summary>
    ''' Nothing until CreatConnection and again after DestroyConnection. The methods that build
    ''' commands, adapters, tables or transactions throw ExceptionDbConnect while it is Nothing,
    ''' whereas CloseConnection simply returns.
    ''' </summary>
    Friend Connetion As SqlConnection = Nothing                     'SQl接続オブジェクト

    ''' <summary>
    ''' Copy of the string given to CreatConnection. DestroyConnection does not reset it, so
    ''' ConcatDatabaseName and ConnectionString keep reporting the last settings.
    ''' </summary>
    Private mConnectionString As SqlConnectionStringBuilder = Nothing   '接続文字列編集オブジェクト

#End Region


#Region "コンストラクタの定義"

    '''<summary> 
    '''コンストラクタ
    '''</summary>
    ''' <remarks></remarks>
    Friend Sub New()

        Connetion = Nothing                                         'SQL接続オブジェクト

    End Sub

#End Region

#Region "プロパティの定義"

    ''' <summary>
    ''' 接続文字列編集オブジェクト
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend ReadOnly Property ConnectionString() As Common.DbConnectionStringBuilder
        Get
            ' Before CreatConnection this returns a fresh empty builder on every read, so changes
            ' made to the returned object are not kept.
            If mConnectionString Is Nothing Then
                Return New SqlConnectionStringBuilder()
            Else
                Return mConnectionString
            End If
        End Get
    End Property

#End Region

#Region "データベースへの接続の管理"

    ''' <summary>
    '''現在のデータベース接続を終了する。
    ''' </summary>
    ''' <param name="wMdbFlg"></param>
    ''' <remarks></remarks>
    Friend Sub CloseConnection(Optional ByVal wMdbFlg As Boolean = False) _
        Implements IDatabaseOperate.CloseConnection
        ' A missing or already closed connection means there is nothing to do; only the Close call
        ' itself can raise an error, which is wrapped with the footer.
        If Connetion Is Nothing Then Exit Sub                       'データベースオブジェクトなし

        If Connetion.State = ConnectionState.Closed Then
            Return
        End If

        Try
            Connetion.Close()
        Catch ex As Exception
            Throw New ExceptionDbConnect(ex.Message & ERROR_FOOTER, ex)
        End Try
    End Sub

    ''' <summary>
    ''' データベース内のオブジェクトを特定するための文字列を編集する。
    ''' </summary>
    ''' <param name="strTableName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function ConcatDatabaseName(ByRef strTableName As String) As String _
        Implements IDatabaseOperate.ConcatDatabaseName
        ' Returns strTableName prefixed with a bracketed ODBC connect string when a data source is
        ' set, and unchanged otherwise. For example, DataSource srv, InitialCatalog db and
        ' integrated security turn T into [ODBC;DRIVER=SQL
        ' Server;SERVER=srv;DATABASE=db;Trusted_Connection=Yes;].T.
        Dim strSql As String

        strSql = strTableName

        If mConnectionString IsNot Nothing Then             '接続文字列設定あり
            If Not String.IsNullOrEmpty(mConnectionString.DataSource) Then '接続先データベースあり
                '#######################################################################################################################
                Dim strServer As String
                Dim strDatabase As String
                Dim strUser As String
                Dim strPassword As String
                Dim strConcatExp As String

                strServer = mConnectionString.DataSource
                strDatabase = mConnectionString.InitialCatalog
                strUser = mConnectionString.UserID
                strPassword = mConnectionString.Password

                strConcatExp = "ODBC;DRIVER=SQL Server;"
                If Not String.IsNullOrEmpty(strServer) Then
                    strConcatExp &= "SERVER=" & strServer & ";"
                End If
                If Not String.IsNullOrEmpty(strDatabase) Then
                    strConcatExp &= "DATABASE=" & strDatabase & ";"
                End If
                ' With integrated security the user ID and password are left out even when the
                ' builder holds them; otherwise each is written only when it is non-empty.
                If mConnectionString.IntegratedSecurity Then
                    strConcatExp &= "Trusted_Connection=Yes;"
                Else
                    If Not String.IsNullOrEmpty(strUser) Then
                        strConcatExp &= "UID=" & strUser & ";"
                    End If
                    If Not String.IsNullOrEmpty(strPassword) Then
                        strConcatExp &= "PWD=" & strPassword & ";"
                    End If
                End If

                strSql = "[" & strConcatExp & "]." & strSql
                '#######################################################################################################################
            End If
        End If

        Return strSql
    End Function

    ''' <summary>
    ''' データベースアクセスコマンドオブジェクト等の作成を行うための接続オブジェクトを作成する。
    ''' </summary>
    ''' <param name="bldBuilder"></param>
    ''' <remarks></remarks>
    Friend Sub CreatConnection(ByVal bldBuilder As Common.DbConnectionStringBuilder) _
        Implements IDatabaseOperate.CreatConnection
        ' Any earlier connection is closed and released first, so the object never holds two. The
        ' new connection is not opened here; OpenConnection does that.
        DestroyConnection()
        Connetion = New SqlConnection(bldBuilder.ConnectionString)
        mConnectionString = New SqlConnectionStringBuilder(bldBuilder.ConnectionString)
    End Sub

    ''' <summary>
    ''' 現在のデータベース接続を無効化する。
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub DestroyConnection() _
        Implements IDatabaseOperate.DestroyConnection
        If Connetion IsNot Nothing Then                             'データベースオブジェクトあり
            Try
                ' The Finally clears the pool and disposes the connection even if Close throws.
                ' ClearPool empties the pool for this connection string, so the next connection
                ' made with it opens a new physical connection.
                If Connetion.State <> ConnectionState.Closed Then   'データベースオープン中

                    Connetion.Close()                               'データベースクローズ
                End If

            Finally
                SqlConnection.ClearPool(Connetion)                  '接続プールクリア
                Connetion.Dispose()                                 '接続の廃棄
            End Try
            Connetion = Nothing
        End If
    End Sub

    ''' <summary>
    ''' オブジェクト廃棄。
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub Dispose() _
        Implements IDatabaseOperate.Dispose
        DestroyConnection()
    End Sub

    ''' <summary>
    ''' データセットへのデータの読込に使用されるデータ アダプタを作成する。
    ''' </summary>
    ''' <param name="strSql">[in] データ読込用のデータ アダプタを作成するためのコマンド内容</param>
    ''' <returns>データアダプタ</returns>
    ''' <remarks></remarks>
    Friend Function GetDataAdapter(ByRef strSql As String) As Common.DbDataAdapter
        '#######################################################################################################################
        Dim cmdCommand As SqlCommand
        Dim dapDataAdapter As SqlDataAdapter

        ' The command is built on Connetion only to carry strSql, and the adapter takes it as its
        ' SelectCommand.
        cmdCommand = DirectCast(GetDataCommand(strSql), SqlCommand)     'データベースコマンドオブジェクト作成
        dapDataAdapter = DirectCast(GetDataAdapter(cmdCommand), SqlDataAdapter)  'データアダプタオブジェクト作成
        cmdCommand.Dispose()                                            'データベースコマンドオブジェクト破棄
        cmdCommand = Nothing

        Return dapDataAdapter

        '#######################################################################################################################
    End Function

    ''' <summary>
    ''' データセットへのデータの読込に使用されるデータ アダプタを作成する。
    ''' </summary>
    ''' <param name="cmdCommand">[in] データ読込用のデータ アダプタを作成するためのコマンド</param>
    ''' <returns>操作オブジェクト</returns>
    ''' <remarks></remarks>
    Friend Function GetDataAdapter(ByVal cmdCommand As Common.DbCommand) As Common.DbDataAdapter _
        Implements IDatabaseOperate.GetDataAdapter
        Dim dapDataAdapterSql As SqlDataAdapter
        Dim expError As ExceptionDbConnect
        Dim strMessage As String

        If Connetion Is Nothing Then
            strMessage = "接続が作成されていません。" & ERROR_FOOTER
            Throw New ExceptionDbConnect(strMessage)
        End If

        dapDataAdapterSql = Nothing                             'データベースアダプタオブジェクト
        expError = Nothing

        Try
            ' The DirectCast sits inside the Try, so a command that is not a SqlCommand is
            ' reported as ExceptionDbConnect rather than as InvalidCastException.
            dapDataAdapterSql = New SqlDataAdapter(DirectCast(cmdCommand, SqlCommand))
        Catch ex As Exception
            strMessage = ex.Message & ERROR_FOOTER

            expError = New ExceptionDbConnect(strMessage, ex)
            If Not dapDataAdapterSql Is Nothing Then            'データアダプタオブジェクト
                dapDataAdapterSql.Dispose()                     'データアダプタオブジェクト破棄
                dapDataAdapterSql = Nothing
            End If
        End Try

        If expError IsNot Nothing Then
            Throw expError
        End If

        Return dapDataAdapterSql                                'データベースアダプタオブジェクト取り出し
    End Function

    ''' <summary>
    ''' データベースアクセス時に使用されるコマンド オブジェクトを作成する。
    ''' </summary>
    ''' <param name="strSql">[in] 実行するコマンドの内容</param>
    ''' <returns>コマンド オブジェクト</returns>
    ''' <remarks></remarks>
    Friend Function GetDataCommand(ByRef strSql As String) As Common.DbCommand _
        Implements IDatabaseOperate.GetDataCommand
        Dim cmdCommand As SqlCommand
        Dim strMessage As String

        If Connetion Is Nothing Then
            strMessage = "接続が作成されていません。" & ERROR_FOOTER
            Throw New ExceptionDbConnect(strMessage)
        End If

        ' Executing this command needs Connetion open, and while a transaction is pending on
        ' Connetion the caller has to set the command's Transaction.
        cmdCommand = Connetion.CreateCommand()
        cmdCommand.CommandText = strSql

        Return cmdCommand
    End Function

    ''' <summary>
    ''' データベースの情報の格納用のテーブルを作成する。
    ''' </summary>
    ''' <param name="strSql">[in] データを読込するためのコマンド内容</param>
    ''' <returns>データテーブルオブジェクト</returns>
    ''' <remarks></remarks>
    Friend Function GetDataTable(ByRef strSql As String) As DataTable
        Dim cmdCommand As SqlCommand
        Dim tblTable As DataTable

        ' Only the CommandText of this command is used further on; the query itself runs on a
        ' separate connection.
        cmdCommand = DirectCast(GetDataCommand(strSql), SqlCommand)
        tblTable = GetDataTable(cmdCommand)                         'データテーブルオブジェクト取得
        cmdCommand.Dispose()                                        'データベースコマンドオブジェクト破棄
        cmdCommand = Nothing

        Return tblTable

    End Function

    ''' <summary>
    ''' テーブルに、データベースから情報を読込む。
    ''' </summary>
    ''' <param name="cmdCommand">[in] データ読込用のコマンド</param>
    ''' <returns>操作オブジェクト</returns>
    ''' <remarks></remarks>
    Friend Function GetDataTable(ByVal cmdCommand As Common.DbCommand) As DataTable _
        Implements IDatabaseOperate.GetDataTable
        Dim dtbDataTable As DataTable                               'データベーステーブルオブジェクト
        Dim strMessage As String
        Dim expError As ExceptionDbSelect                           'エラー時の例外オブジェクト
        Dim cscConnectionSql As SqlConnection                        'データベース接続

        If Connetion Is Nothing Then
            strMessage = "接続が作成されていません。" & ERROR_FOOTER
            Throw New ExceptionDbConnect(strMessage)
        End If

        dtbDataTable = Nothing                                      'データベーステーブルオブジェクト
        expError = Nothing
        strMessage = String.Empty

        'データベースへの接続を取得
        cscConnectionSql = CreateConnection()
        Try
            '接続を宣言
            strMessage = OpenConnection(cscConnectionSql)
            ' OpenConnection and GetTable report failure through strMessage instead of throwing,
            ' so the single check below turns either one into ExceptionDbSelect. For example, an
            ' open failure with message M skips GetTable and is thrown as M(SqlServer).
            If strMessage.Length = 0 Then                           '接続に成功
                dtbDataTable = GetTable(cmdCommand.CommandText, cscConnectionSql, strMessage)
                'データ読込処理を実行
            End If

            If strMessage.Length > 0 Then                           'データ読込に失敗
                strMessage &= ERROR_FOOTER
                Throw New ExceptionDbSelect(strMessage)
            End If

        Finally
            'データベース接続破棄
            cscConnectionSql.Dispose()
        End Try

        Return dtbDataTable
    End Function

    ''' <summary>
    ''' 引数を含むデータベースコマンドの実行結果を読む。
    ''' </summary>
    ''' <param name="strSql">[in] 実行するコマンド内容</param>
    ''' <param name="pSqlParameter">[in] 実行するコマンド内容に含まれる引数の一覧</param>
    ''' <returns>データテーブルオブジェクト</returns>
    ''' <remarks></remarks>
    Friend Function GetDataTableParam(ByRef strSql As String, ByVal pSqlParameter As SqlParameter()) As DataTable
        Dim cmdCommand As SqlCommand
        Dim tblData As DataTable

        cmdCommand = DirectCast(GetDataCommand(strSql), SqlCommand)
        tblData = GetDataTableParam(cmdCommand, pSqlParameter)
        cmdCommand.Dispose()
        cmdCommand = Nothing

        Return tblData
    End Function

    ''' <summary>
    ''' テーブルに、引数を含むデータベースコマンドの実行結果を読む。
    ''' </summary>
    ''' <param name="cmdCommand">[in] 実行するデータベースコマンド</param>
    ''' <param name="pSqlParameter">[in] 実行するコマンド内容に含まれる引数の一覧</param>
    ''' <returns>操作オブジェクト</returns>
    ''' <remarks></remarks>
    Friend Function GetDataTableParam(ByVal cmdCommand As Common.DbCommand, ByVal pSqlParameter As SqlParameter()) As DataTable _
        Implements IDatabaseOperate.GetDataTableParam
        Dim dtbDataTable As DataTable                               'データベーステーブルオブジェクト
        Dim strMessage As String
        Dim expError As ExceptionDbSelect                            'エラー時の例外オブジェクト
        Dim cscConnectionSql As SqlConnection                       'データベース接続
        Dim dapDataAdapterSql As SqlDataAdapter
        Dim sqlParam As SqlParameter

        If Connetion Is Nothing Then                                'データベースオブジェクトなし
            strMessage = "接続が作成されていません。" & ERROR_FOOTER
            Throw New ExceptionDbConnect(strMessage)
        End If

        dtbDataTable = Nothing                                      'データベーステーブルオブジェクト
        dapDataAdapterSql = Nothing
        expError = Nothing
        strMessage = String.Empty

        Try
            cscConnectionSql = CreateConnection()                   'データベースへの接続を取得

            Try
                ' Fill opens the connection itself if it is still closed, so a connection that
                ' failed to open here is tried again by Fill, and any exception from that is
                ' wrapped below.
                strMessage = OpenConnection(cscConnectionSql)   '接続を宣言
                ' The adapter runs the bare command text on the new connection, so any parameters
                ' already on cmdCommand are ignored and only pSqlParameter is used.
                dapDataAdapterSql = New SqlDataAdapter(cmdCommand.CommandText, cscConnectionSql)
                dtbDataTable = New DataTable
                ' Each SqlParameter joins this command's collection. A parameter already owned by
                ' another collection makes Add throw, and so does a Nothing array; both end up as
                ' ExceptionDbSelect.
                For Each sqlParam In pSqlParameter
                    dapDataAdapterSql.SelectCommand.Parameters.Add(sqlParam)
                Next

                dapDataAdapterSql.Fill(dtbDataTable)

            Finally
                'データベース接続破棄
                If Not cscConnectionSql Is Nothing Then
                    cscConnectionSql.Dispose()
                End If
            End Try
        Catch ex As Exception
            ' Every failure in this block, including one from creating the connection, becomes
            ' ExceptionDbSelect, and any partly filled table is released before the throw.
            strMessage = ex.Message & ERROR_FOOTER

            expError = New ExceptionDbSelect(strMessage, ex)
            If Not dtbDataTable Is Nothing Then                 'データテーブルオプジェクトあり
                dtbDataTable.Dispose()                          'データテーブルオプジェクト廃棄
                dtbDataTable = Nothing
            End If
        Finally
            If Not dapDataAdapterSql Is Nothing Then
                dapDataAdapterSql.Dispose()
                dapDataAdapterSql = Nothing
            End If
        End Try

        If expError IsNot Nothing Then
            Throw expError
        End If

        Return dtbDataTable
    End Function

    ''' <summary>
    ''' 指定した分離レベルでトランザクションを開始する。
    ''' </summary>
    ''' <param name="enmLevel">[in] トランザクションの分離レベル</param>
    ''' <returns>トランザクションオブジェクト</returns>
    ''' <remarks></remarks>
    Friend Function GetDataTransaction(ByVal enmLevel As IsolationLevel) As Common.DbTransaction _
        Implements IDatabaseOperate.GetDataTransaction
        Dim traTransaction As SqlTransaction                    'データベーストランザクション
        Dim expError As ExceptionDbUpdate                   'エラー時の例外オブジェクト
        Dim strMessage As String

        If Connetion Is Nothing Then
            strMessage = "接続が作成されていません。" & ERROR_FOOTER
            Throw New ExceptionDbConnect(strMessage)
        End If

        traTransaction = Nothing
        expError = Nothing
        Try
            ' BeginTransaction needs Connetion to be open, so OpenConnection has to be called
            ' first; otherwise the resulting exception is wrapped as ExceptionDbUpdate.
            traTransaction = Connetion.BeginTransaction(enmLevel)
        Catch ex As Exception
            strMessage = ex.Message & ERROR_FOOTER

            expError = New ExceptionDbUpdate(strMessage, ex)
            If Not traTransaction Is Nothing Then               'データトランザクションオブジェクトあり
                traTransaction.Dispose()                        'データトランザクションオブジェクト破棄
                traTransaction = Nothing
            End If
        End Try

        If expError IsNot Nothing Then
            Throw expError
        End If

        Return traTransaction
    End Function

    ''' <summary>
    ''' データベースへ接続する。
    ''' </summary>
    ''' <param name="wMdbFlg"></param>
    ''' <remarks></remarks>
    Friend Sub OpenConnection(Optional ByVal wMdbFlg As Boolean = False) _
        Implements IDatabaseOperate.OpenConnection
        Dim expError As Exception
        Dim strMessage As String

        If Connetion Is Nothing Then
            strMessage = "有効な接続が作成されていません。" & ERROR_FOOTER
            Throw New ExceptionDbConnect(strMessage)
        End If

        ' An open connection is left as it is. Any other state that is not Closed, such as Broken,
        ' is closed first so that Open can run.
        If Connetion.State = ConnectionState.Open Then Exit Sub     'データベース接続済み

        Try
            If Connetion.State <> ConnectionState.Closed Then
                Connetion.Close()
            End If
            Connetion.Open()
        Catch ex As Exception
            expError = ex
            strMessage = expError.Message & ERROR_FOOTER
            Throw New ExceptionDbConnect(strMessage, expError)
        End Try
    End Sub



    ''' <summary>
    ''' テーブルに、データベースから情報を読込む。
    ''' </summary>
    ''' <param name="strSQL">[in] データ取得のためのコマンド内容</param>
    ''' <param name="pConnection">[in] データベース接続（接続済であること）</param>
    ''' <param name="pErrMsg">[out] エラー情報（エラーの場合、空文字列以外で戻る）</param>
    ''' <returns>データテーブルオブジェクト</returns>
    ''' <remarks></remarks>
    Public Function GetTable(ByVal strSQL As String _
                            , ByRef pConnection As SqlConnection _
                            , ByRef pErrMsg As String) As DataTable

        Dim dtbDataTable As DataTable                               'データベーステーブルオブジェクト
        Dim dapDataAdapterSql As SqlDataAdapter                     'データアダプタオブジェクト
        ' pErrMsg is cleared first, so an empty value on return comes with a filled table and a
        ' non-empty value comes with Nothing. An exception with empty text is replaced by a fixed
        ' message, so a failure always leaves a non-empty pErrMsg.
        pErrMsg = String.Empty
        dapDataAdapterSql = New SqlDataAdapter                      'データアダプタオブジェクト作成
        dtbDataTable = New DataTable                                'データベーステーブルオブジェクト作成

        Try
            'データを読込む
            dapDataAdapterSql.SelectCommand = pConnection.CreateCommand
            dapDataAdapterSql.SelectCommand.CommandText = strSQL
            dapDataAdapterSql.Fill(dtbDataTable)                    'データベーステーブルから読み込み

        Catch ex As Exception
            Try
                pErrMsg = ex.Message
                If pErrMsg.Length() = 0 Then
                    pErrMsg = "情報の取得中にエラーが発生しました。"
                End If
            Catch
            End Try
            dtbDataTable.Dispose()
            dtbDataTable = Nothing
        Finally
            dapDataAdapterSql.Dispose()                             'データアダプタオブジェクト破棄
            dapDataAdapterSql = Nothing
        End Try
        Return dtbDataTable
    End Function

    ''' <summary>
    ''' 指定された接続オブジェクトでデータベースに接続する。
    ''' </summary>
    ''' <param name="pConnection">[in] データベース接続オブジェクト</param>
    ''' <returns>エラーメッセージ</returns>
    ''' <remarks></remarks>
    Public Function OpenConnection(ByRef pConnection As SqlConnection) As String
        ' Unlike the Sub overload this never throws for a failed open. It returns the exception
        ' text, or a fixed message when that text is empty, and an empty string on success.
        Dim retErr As String
        retErr = String.Empty
        Try
            pConnection.Open()                                  'データベースに接続
        Catch ex As Exception
            retErr = ex.Message
            If retErr.Length() = 0 Then
                retErr = "接続の試行中にエラーが発生しました。"
            End If
        End Try
        Return retErr
    End Function

    ''' <summary>
    ''' データベースへの接続を管理するオブジェクトを作成する。
    ''' </summary>
    ''' <returns>データベース接続の管理オブジェクト</returns>
    ''' <remarks></remarks>
    Private Function CreateConnection() As SqlConnection
        ' The configuration is read on every call, so each query gets its own connection.
        ' ConnectionStrings returns Nothing for a missing name, which makes this line throw
        ' NullReferenceException.
        Return New SqlConnection(System.Configuration.ConfigurationManager.ConnectionStrings("ClientSqlServer").ConnectionString())
    End Function
#End Region

End Class
