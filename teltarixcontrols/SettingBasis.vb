' Saves settings rows to a database inside Serializable transactions and builds the SQL text those
' saves run. ActionSave opens the connection, pairs commands with transactions and runs a list of
' callbacks, either SetPropatyCall delegates or UpdateTableCall delegates such as UpdateTableG and
' UpdateTableS. Those callbacks compare a new DataTable with the one read earlier, pick INSERT,
' UPDATE or DELETE per row through the GetSqlText helpers, and execute each statement through
' ExecuteSql, which throws when the affected row count is not what it expects. ActionSave records
' the database kind in mDbKind, and getSqlText later reads it to decide on the N prefix for text
' literals, so SQL built before any ActionSave call never gets that prefix. The Get helpers turn
' DataRow values, Nothing and DBNull into .NET values and SQL literals.
Imports System.IO
Imports System.Web
Imports System.Globalization

Imports System.Data
Imports System.Data.OleDb
Imports System.Data.Common

''' <summary>
''' 共通設定の基になるクラス
''' </summary>
''' <remarks></remarks>
Public Class SettingBasis

    ''' <summary>
    ''' SQLサーバの種類
    ''' </summary>
    ''' <remarks></remarks>
    Protected mDbKind As DatabaseKind = DatabaseKind.None


    ''' <summary>
    ''' 設定の保存を呼び出すデリゲートメソッド(設定の更新)
    ''' </summary>
    ''' <param name="strComputerName"></param>
    ''' <param name="dbCommand"></param>
    ''' <param name="intRetryCount"></param>
    ''' <returns>True:成功,False:失敗</returns>
    ''' <remarks></remarks>
    Protected Delegate Function SetPropatyCall( _
            ByRef strComputerName As String, _
            ByRef dbCommand As DbCommand(), _
            ByRef intRetryCount As Integer _
        ) As Boolean
    ''' <summary>
    ''' 設定の保存を呼び出すデリゲートメソッド(テーブルの更新)
    ''' </summary>
    ''' <param name="dbCommand"></param>
    ''' <param name="intRetryCount"></param>
    ''' <param name="datUpdate"></param>
    ''' <param name="datBefore"></param>
    ''' <returns>True:成功,False:失敗</returns>
    ''' <remarks></remarks>
    Protected Delegate Function UpdateTableCall( _
            ByRef dbCommand As DbCommand(), _
            ByRef intRetryCount As Integer, _
            ByRef datUpdate As DataTable, _
            ByRef datBefore As DataTable _
        ) As Boolean

    ''' <summary>
    ''' 設定保存処理
    ''' </summary>
    ''' <param name="dbOperate"></param>
    ''' <param name="lstCall"></param>
    ''' <param name="datUpdate"></param>
    ''' <param name="datBefore"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Function ActionSave(ByRef dbOperate As Database,
                                  ByRef lstCall As ArrayList,
                                  ByRef datUpdate As DataTable,
                                  ByRef datBefore As DataTable) As MessageDialogErrorException
        ' Passes an empty computer name to the full overload, so any SetPropatyCall in lstCall
        ' receives String.Empty.
        Return ActionSave(dbOperate, String.Empty, lstCall, datUpdate, datBefore)
    End Function
    ''' <summary>
    ''' 設定保存処理
    ''' </summary>
    ''' <param name="dbOperate"></param>
    ''' <param name="strComputerName"></param>
    ''' <param name="lstCall"></param>
    ''' <param name="datUpdate"></param>
    ''' <param name="datBefore"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Function ActionSave(ByRef dbOperate As Database,
                                  ByRef strComputerName As String,
                                  ByRef lstCall As ArrayList,
                                  ByRef datUpdate As DataTable,
                                  ByRef datBefore As DataTable) As MessageDialogErrorException

        '### データベースオペレーションの確認
        If dbOperate Is Nothing Then
            ' Setup failures are returned rather than thrown, in the same way as database failures
            ' below, so callers only need to test the result for Nothing.
            Return New ExceptionCommon("データベース接続用クラスが準備されていません。")
        End If
        If dbOperate.IsCreated() = False Then
            Return New ExceptionCommon("データベース接続が行われていません。")
        End If
        ' Recorded before any SQL is built because getSqlText reads mDbKind to decide on SQL
        ' Server N'...' literals; the value stays set after this call returns.
        mDbKind = dbOperate.Kind

        '### 処理
        Dim objDlgException As MessageDialogErrorException = Nothing
        Dim transactioners As DbTransaction() = Nothing
        Dim dbCommand As DbCommand() = Nothing
        ' Chooses the delegate type for the whole list. If either table is Nothing, every entry is
        ' invoked as a SetPropatyCall, otherwise as an UpdateTableCall. An entry of the other
        ' delegate type fails the CType cast, and that failure comes back as an ExceptionDbUpdate.
        Dim blnIsPropaty As Boolean = (datUpdate Is Nothing Or datBefore Is Nothing)
        Try

            ' Counts failed attempts and is passed ByRef to each callback, so a callback can see
            ' how many times the whole batch has already been rolled back.
            Dim intRetryCount As Integer = 0
            Dim blnNoRetry As Boolean = False
            ' Each pass is one full attempt. A callback returning False rolls the attempt back and
            ' starts a new one, while an exception leaves the loop through the Catch blocks
            ' without retrying. The loop ends only when every callback returns True or something
            ' throws.
            While blnNoRetry = False

                '### DB通信の準備
                dbOperate.OpenConnection(False)
                ' Gets an array of transactions at Serializable isolation and enlists command i in
                ' transaction i, so GetDataCommand must return at least as many commands as there
                ' are transactions.
                transactioners = dbOperate.GetDataTransaction(IsolationLevel.Serializable)
                dbCommand = dbOperate.GetDataCommand()
                For nocnt As Integer = 0 To transactioners.Length - 1
                    dbCommand(nocnt).Transaction = transactioners(nocnt)
                Next

                '### データ更新・登録・削除

                For no As Integer = 0 To lstCall.Count - 1
                    If (blnIsPropaty) Then
                        ' Callbacks run in list order against the same commands and transactions,
                        ' so all of their statements commit or roll back together.
                        blnNoRetry = CType(lstCall(no), SetPropatyCall).Invoke( _
                            strComputerName, dbCommand, intRetryCount)
                    Else
                        blnNoRetry = CType(lstCall(no), UpdateTableCall).Invoke( _
                            dbCommand, intRetryCount, _
                            datUpdate, datBefore)
                    End If
                    ' The first callback that returns False skips the rest; whatever earlier
                    ' callbacks wrote is rolled back below.
                    If blnNoRetry = False Then
                        Exit For
                    End If
                Next

                If blnNoRetry = False Then
                    ' Rolls back, closes and disposes everything from this attempt so the next
                    ' pass starts with a fresh connection, commands and transactions. The arrays
                    ' are set to Nothing so the cleanup after the loop skips these disposed
                    ' objects if the next pass fails before recreating them.
                    For nocnt As Integer = 0 To transactioners.Length - 1
                        transactioners(nocnt).Rollback()
                    Next
                    dbOperate.CloseConnection(False)

                    For nocnt As Integer = 0 To dbCommand.Length - 1
                        dbCommand(nocnt).Dispose()
                        dbCommand(nocnt) = Nothing
                    Next
                    dbCommand = Nothing
                    For nocnt As Integer = 0 To transactioners.Length - 1
                        transactioners(nocnt).Dispose()
                        transactioners(nocnt) = Nothing
                    Next
                    transactioners = Nothing

                    intRetryCount = intRetryCount + 1
                    ' Waits half a second before the next attempt.
                    System.Threading.Thread.Sleep(500)
                End If
            End While

        Catch ex As ExceptionDbUpdate
            ' An ExceptionDbUpdate, including those thrown by ExecuteSql and the UpdateTable
            ' methods, is kept as is, so its message and SQL text reach the caller.
            objDlgException = ex
        Catch ex As Exception
            ' Any other failure, such as a failed connection open or a wrong delegate cast, is
            ' wrapped in an ExceptionDbUpdate with the original message.
            objDlgException = New ExceptionDbUpdate(ex.Message, ex)
        End Try

        '### DB通信の終了
        Try
            ' Ends the last attempt by committing only when nothing failed and rolling back
            ' otherwise. transactioners is Nothing here if the last failure happened before
            ' GetDataTransaction returned.
            If Not (transactioners Is Nothing) Then
                For no As Integer = 0 To transactioners.Length - 1
                    If (objDlgException Is Nothing) Then
                        transactioners(no).Commit()
                    Else
                        transactioners(no).Rollback()
                    End If
                Next
            End If
        Catch ex As Exception
            ' A failure while committing or rolling back replaces any earlier error with an
            ' ExceptionDbConnect, so the caller sees the finishing failure rather than the first
            ' one.
            objDlgException = New ExceptionDbConnect(ex.Message, ex)
        End Try
        ' Close and disposal run whether or not the save succeeded. The open check covers failures
        ' that happened before OpenConnection completed, and passes whose retry cleanup already
        ' closed the connection.
        If (dbOperate.IsOpened()) Then
            dbOperate.CloseConnection(False)
        End If
        If Not (dbCommand Is Nothing) Then
            For no As Integer = 0 To dbCommand.Length - 1
                dbCommand(no).Dispose()
                dbCommand(no) = Nothing
            Next
            dbCommand = Nothing
        End If
        If Not (transactioners Is Nothing) Then
            For no As Integer = 0 To transactioners.Length - 1
                transactioners(no).Dispose()
                transactioners(no) = Nothing
            Next
            transactioners = Nothing
        End If

        ' Nothing means every callback succeeded and the commit went through; anything else is the
        ' error to show.
        Return objDlgException
    End Function

    ''' <summary>
    ''' テーブル保存処理
    ''' </summary>
    ''' <param name="dbOperate"></param>
    ''' <param name="callUpdateTable"></param>
    ''' <param name="datUpdate"></param>
    ''' <param name="datBefore"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Function ActionSaveTable(ByRef dbOperate As Database,
                                       ByRef callUpdateTable As UpdateTableCall,
                                       ByRef datUpdate As DataTable,
                                       ByRef datBefore As DataTable) As MessageDialogErrorException
        ' Wraps a single UpdateTableCall in a list for ActionSave. Both tables must be
        ' non-Nothing, or ActionSave treats the entry as a SetPropatyCall and the cast fails.
        Dim lstCall As New ArrayList
        lstCall.Add(callUpdateTable)
        Dim objDialogEx As MessageDialogErrorException = _
            ActionSave(dbOperate, lstCall, datUpdate, datBefore)
        lstCall.Clear()
        lstCall = Nothing
        Return objDialogEx
    End Function

    ''' <summary>
    ''' 設定保存処理(設定の更新)
    ''' </summary>
    ''' <param name="dbOperate"></param>
    ''' <param name="lstSetPropaty"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Function ActionSavePropaty(ByRef dbOperate As Database,
                                         ByRef lstSetPropaty As ArrayList) As MessageDialogErrorException
        ' Passing Nothing for both tables puts ActionSave into SetPropatyCall mode, so every entry
        ' of lstSetPropaty must be a SetPropatyCall.
        Return ActionSave(dbOperate, lstSetPropaty, Nothing, Nothing)
    End Function

    ''' <summary>
    ''' 設定保存処理(設定の更新)
    ''' </summary>
    ''' <param name="dbOperate"></param>
    ''' <param name="strComputerName"></param>
    ''' <param name="lstSetPropaty"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Function ActionSavePropaty(ByRef dbOperate As Database,
                                         ByRef strComputerName As String,
                                         ByRef lstSetPropaty As ArrayList) As MessageDialogErrorException
        ' Same as the overload above, except that strComputerName is handed to each
        ' SetPropatyCall.
        Return ActionSave(dbOperate, strComputerName, lstSetPropaty, Nothing, Nothing)
    End Function



    ''' <summary>
    ''' Runs one statement on every command in the array and checks its affected row count. On
    ''' success it returns True; every failing path throws an ExceptionDbUpdate instead of returning
    ''' False. DELETE takes precedence over UPDATE, and UPDATE over INSERT. The INSERT also serves
    ''' as a fallback when an UPDATE touches no row.
    ''' </summary>
    Protected Function ExecuteSql(ByRef dbCommand As DbCommand(), _
                                ByRef intRetryCount As Integer, _
                                ByRef strUpdate As String,
                                ByRef strInsert As String,
                                ByRef strDelete As String) As Boolean
        Dim blnIsSuccess As Boolean = True
        Dim dbException As ExceptionDbUpdate = Nothing

        ' Starts empty so that the Catch blocks can still build their exception if a failure
        ' happens before a statement is chosen.
        Dim strSql As String = String.Empty
        Try
            If Not (String.IsNullOrEmpty(strDelete)) Then
                strSql = strDelete
            Else
                If Not (String.IsNullOrEmpty(strUpdate)) Then
                    strSql = strUpdate
                Else
                    strSql = strInsert
                End If
            End If

            Dim nocnt As Integer
            Dim intRecordCount As Integer
            For nocnt = 0 To dbCommand.Length - 1
                dbCommand(nocnt).CommandText = strSql

                '更新
                intRecordCount = dbCommand(nocnt).ExecuteNonQuery()
                ' Upsert fallback: when an UPDATE matches no row and an INSERT was supplied, the
                ' INSERT runs on the same command inside the same transaction. strSql then stays
                ' the INSERT for any later commands in the array.
                If intRecordCount = 0 And strSql.Equals(strUpdate) And Not (String.IsNullOrEmpty(strInsert)) Then
                    strSql = strInsert
                    dbCommand(nocnt).CommandText = strSql
                    intRecordCount = dbCommand(nocnt).ExecuteNonQuery()
                End If

                'ユーザーによる設定変更を検証
                Dim blnIsDelete As Boolean = False
                ' An UPDATE or INSERT must touch exactly one row, and a DELETE at least one. For
                ' example, an UPDATE-only call whose WHERE includes the old UpdateUser finds no
                ' row, gets 0, fails this rule, and is reported with the changed-by-another-user
                ' message because strInsert is empty.
                If Not (strSql.Equals(strDelete)) And (intRecordCount <> 1) Then
                    blnIsSuccess = False
                    ' The changed-by-another-user message is used when only one of UPDATE and
                    ' INSERT was supplied. With both supplied, the generic could-not-update
                    ' message is used.
                    blnIsDelete = String.IsNullOrEmpty(strUpdate) Or String.IsNullOrEmpty(strInsert)
                End If
                If strSql.Equals(strDelete) And (intRecordCount = 0) Then
                    blnIsSuccess = False
                    blnIsDelete = True
                End If
                ' The exception is only created here and thrown after the Try, so the generic
                ' Catch below cannot wrap it a second time. Exit For stops before the remaining
                ' commands run.
                If blnIsSuccess = False Then
                    If (blnIsDelete) Then
                        dbException = New ExceptionDbUpdate( _
                                "更新しようとしている設定が他のユーザーにより変更されている可能性があります。↓" & "当日投票システム" & "の再起動を行って状態を確認してください。", _
                                Nothing, _
                                strSql)
                    Else
                        dbException = New ExceptionDbUpdate( _
                                "設定を更新できませんでした。", _
                                Nothing, _
                                strSql)
                    End If
                    Exit For
                End If
            Next nocnt
        Catch ex As OleDbException
            Dim intNativeError As Integer = ex.Errors(0).NativeError
            ' Driver errors, dialog errors and any other errors all become an ExceptionDbUpdate
            ' carrying the SQL text being run, so the caller can show which statement failed.
            dbException = New ExceptionDbUpdate(ex.Message, ex, strSql)

            blnIsSuccess = False
        Catch ex As MessageDialogErrorException
            dbException = New ExceptionDbUpdate(ex.Message, ex, strSql)

            blnIsSuccess = False
        Catch ex As Exception
            dbException = New ExceptionDbUpdate(ex.Message, ex, strSql)

            blnIsSuccess = False
        End Try

        ' Throwing rather than returning False means ActionSave catches it, rolls back and does
        ' not retry.
        If Not (dbException Is Nothing) Then
            Throw dbException
        End If
        Return blnIsSuccess
    End Function

    ''' <summary>
    ''' 日付を取得します
    ''' </summary>
    ''' <param name="objValue"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Function GetDate(ByRef objValue As Object) As Date
        ' Nothing, DBNull and values CDate cannot convert all map to Date.MinValue, which
        ' GetSqlDateValue later writes as SQL NULL.
        If Not (objValue Is Nothing) Then
            If IsDBNull(objValue) Then
                Return Date.MinValue
            Else
                Dim datValue As Date
                Try
                    ' CDate follows Visual Basic conversion rules, so string values are parsed
                    ' with the current culture.
                    datValue = CDate(objValue)
                Catch ex As Exception
                    datValue = Date.MinValue
                End Try
                Return datValue
            End If
        Else
            Return Date.MinValue
        End If
    End Function

    ''' <summary>
    ''' フルパスを取得します
    ''' </summary>
    ''' <param name="strCheckPath"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Function GetFullPath(ByRef strCheckPath As String) As String
        ' Absolute paths pass through unchanged. Relative ones are resolved against the physical
        ' folder of the current request's path, so this needs a live HttpContext.
        If Path.IsPathRooted(strCheckPath) Then
            Return strCheckPath
        Else
            Return Path.Combine(HttpContext.Current.Server.MapPath("./"), strCheckPath)
        End If
    End Function

    ''' <summary>
    ''' 整数を取得します
    ''' </summary>
    ''' <param name="objValue"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Function GetInteger(ByRef objValue As Object) As Integer
        ' Integer.MinValue is the default marker for DBNull or for text that does not parse.
        Return GetInteger(objValue, Integer.MinValue)
    End Function

    ''' <summary>
    ''' 整数を取得します
    ''' </summary>
    ''' <param name="objValue"></param>
    ''' <param name="intErrorValue"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Function GetInteger(ByRef objValue As Object, ByRef intErrorValue As Integer) As Integer
        ' DBNull returns the error value directly; any other value is parsed from its ToString
        ' text.
        If IsDBNull(objValue) Then
            Return intErrorValue
        Else
            Dim intValue As Integer = intErrorValue
            ' When AppGlobal.Format is set, its TryParseInteger does the parsing; otherwise
            ' Integer.TryParse with the current culture is used. The failure branch resets
            ' intValue because Integer.TryParse leaves 0 in it. So "abc" returns intErrorValue
            ' rather than 0, while "42" returns 42.
            If AppGlobal.Format Is Nothing Then
                If Not (Integer.TryParse(objValue.ToString(), intValue)) Then
                    intValue = intErrorValue
                End If
            Else
                If Not (AppGlobal.Format.TryParseInteger(objValue.ToString(), intValue)) Then
                    intValue = intErrorValue
                End If
            End If
            Return intValue
        End If
    End Function

    ''' <summary>
    ''' 日付をSQL文用の文字列にします
    ''' </summary>
    ''' <param name="datValue"></param>
    ''' <param name="isOnlyTime"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Function GetSqlDateValue(ByVal datValue As Date, ByRef isOnlyTime As Boolean) As String
        ' Date.MinValue is the no-date marker produced by GetDate, so it becomes the unquoted NULL
        ' keyword. Every other date is formatted by the database object in AppGlobal.DB, with
        ' isOnlyTime passed through.
        If Date.Compare(datValue, Date.MinValue) = 0 Then
            Return "NULL"
        Else
            Return AppGlobal.DB.GetSqlTimeValue(datValue, isOnlyTime)
        End If
    End Function

    ''' <summary>
    ''' 文字列をSQL文用の文字列にします
    ''' </summary>
    ''' <param name="strWord"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Function GetSqlStringValue(ByVal strWord As String) As String
        ' Nothing becomes the unquoted NULL keyword. Otherwise each single quote is doubled and
        ' the whole value is wrapped in quotes, so it's becomes 'it''s'.
        If strWord Is Nothing Then
            strWord = "NULL"
        Else
            If strWord.IndexOf("'"c) >= 0 Then
                strWord = strWord.Replace("'", "''")
            End If
            strWord = "'" & strWord & "'"
        End If
        Return strWord
    End Function

    ''' <summary>
    ''' 文字列を取得します
    ''' </summary>
    ''' <param name="objValue"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Function GetString(ByRef objValue As Object) As String
        ' Uses String.Empty for DBNull. The UpdateTable methods instead pass Nothing, so that a
        ' DBNull column ends up as SQL NULL.
        Return GetString(objValue, String.Empty)
    End Function

    ''' <summary>
    ''' 文字列を取得します
    ''' </summary>
    ''' <param name="objValue"></param>
    ''' <param name="strNullValue"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Function GetString(ByRef objValue As Object, ByRef strNullValue As String) As String
        ' DBNull returns strNullValue, and a String is returned as is. Any other type, such as an
        ' Integer 5, makes DirectCast throw, and the Catch returns its ToString text "5".
        If IsDBNull(objValue) Then
            Return strNullValue
        Else
            Try
                Return DirectCast(objValue, String)
            Catch ex As Exception
                Return objValue.ToString()
            End Try
        End If
    End Function

    ''' <summary>
    ''' UpdateTableCall for the 汎用マスタ table. Each datUpdate row is written as an UPDATE when
    ''' datBefore holds a row with the same ID, CodeI and CodeS, and as an INSERT otherwise. Then
    ''' each datBefore row missing from datUpdate is deleted. UPDATE and DELETE also require
    ''' UpdateUser to still equal the value read into datBefore, so if that column has changed in
    ''' the database, ExecuteSql throws the changed-by-another-user error.
    ''' </summary>
    Protected Function UpdateTableG(ByRef dbCommand As DbCommand(), _
                                   ByRef intRetryCount As Integer, _
                                   ByRef datUpdate As DataTable, _
                                   ByRef datBefore As DataTable) As Boolean
        Dim blnIsSuccess As Boolean = True

        Dim dbException As ExceptionDbUpdate = Nothing
        Try

            ' 設定を登録
            Dim nocnt As Integer
            Dim datRows As DataRow()
            Dim strWheres As String

            ' Rows are handled in order, and the first failure stops the loop; rolling back the
            ' rows already written is left to ActionSave.
            For no As Integer = 0 To datUpdate.Rows.Count - 1

                Dim strFields As String() = _
                {"ID", _
                 "CodeI", _
                 "CodeS", _
                 "DataI", _
                 "DataS", _
                 "DataD"}
                Dim strValues As String() = _
                    New String(strFields.Length - 1) {}

                '### データ型ごとの調整
                For nocnt = 0 To strFields.Length - 1
                    Select Case strFields(nocnt)(strFields(nocnt).Length - 1)
                        Case "I"c
                            strValues(nocnt) = GetString(datUpdate.Rows(no)(strFields(nocnt)))
                            If String.IsNullOrEmpty(strValues(nocnt)) Then
                                strValues(nocnt) = "NULL"
                            Else
                                Dim lngVal As Long
                                ' Integer columns are checked with the invariant culture and
                                ' rewritten as plain digits. So " 12" becomes 12, "-3" stays -3,
                                ' and "1.5" throws a FormatException naming the column. An empty
                                ' or DBNull value becomes NULL.
                                If Not (Long.TryParse(strValues(nocnt), NumberStyles.Integer, CultureInfo.InvariantCulture, lngVal)) Then
                                    Throw New FormatException("整数として扱えない値が指定されています。(" & strFields(nocnt) & ")")
                                End If
                                strValues(nocnt) = lngVal.ToString(CultureInfo.InvariantCulture)
                            End If
                        Case "D"c
                            If strFields(nocnt).Equals("ID") Then
                                strValues(nocnt) = GetSqlStringValue( _
                                        GetString(datUpdate.Rows(no)(strFields(nocnt)), Nothing) _
                                    )
                            Else
                                Dim datVal As Date = GetDate(datUpdate.Rows(no)(strFields(nocnt)))
                                ' isOnlyTime is True when the value's date part equals the date of
                                ' Date.MinValue. Subtracting TimeOfDay from such a value gives
                                ' Date.MinValue, so it is sent as a time of day only, while a
                                ' value on any later day is sent with its date. A missing DataD is
                                ' Date.MinValue itself and becomes NULL inside GetSqlDateValue.
                                strValues(nocnt) = GetSqlDateValue(datVal, Date.Compare(datVal.Subtract(datVal.TimeOfDay), Date.MinValue) = 0)
                            End If
                        Case Else
                            strValues(nocnt) = GetSqlStringValue( _
                                    GetString(datUpdate.Rows(no)(strFields(nocnt)), Nothing) _
                                )
                    End Select
                Next

                ' Builds the key filter from the new row. The same text serves as the
                ' DataTable.Select filter here and as the SQL WHERE below.
                strWheres = getSqlWhereFromDataRow( _
                                New String() _
                                    {"ID", _
                                     "CodeI", _
                                     "CodeS"}, _
                                datUpdate.Rows(no))
                ' Select evaluates the filter against the rows read earlier. Only a match on all
                ' three keys counts as an existing row, with DBNull keys matched through IS NULL.
                datRows = datBefore.Select(strWheres)
                If datRows.Length > 0 Then
                    ' Adding the old UpdateUser to the WHERE makes the UPDATE match zero rows if
                    ' that column has changed since datBefore was read. With no INSERT supplied,
                    ' ExecuteSql then throws.
                    strWheres = strWheres & " AND " & getSqlWhereFromDataRow(New String() {"UpdateUser"}, datRows(0))
                    blnIsSuccess = ExecuteSql(dbCommand, intRetryCount, _
                                            GetSqlTextForUpdateG(strFields, strValues, strWheres), _
                                            Nothing, Nothing)
                Else
                    ' No earlier row has these keys, so the row is inserted; an INSERT affecting
                    ' anything other than one row also throws.
                    blnIsSuccess = ExecuteSql(dbCommand, intRetryCount, _
                                            Nothing, GetSqlTextForInsertG(strFields, strValues), Nothing)
                End If

                If blnIsSuccess = False Then
                    Exit For
                End If
            Next

            ' 事前にあって設定ファイルで消えたものを削除する
            If blnIsSuccess Then
                ' Deletion runs only after all inserts and updates succeeded. It removes each
                ' datBefore row whose keys no longer appear in datUpdate, again guarded by the old
                ' UpdateUser. A DELETE matching no row throws the changed-by-another-user error.
                For no As Integer = 0 To datBefore.Rows.Count - 1
                    strWheres = getSqlWhereFromDataRow( _
                                    New String() _
                                        {"ID", _
                                         "CodeI", _
                                         "CodeS"}, _
                                    datBefore.Rows(no))
                    If datUpdate.Select(strWheres).Length < 1 Then
                        strWheres = strWheres & " AND " & getSqlWhereFromDataRow(New String() {"UpdateUser"}, datBefore.Rows(no))
                        blnIsSuccess = ExecuteSql(dbCommand, intRetryCount, _
                                                Nothing, _
                                                Nothing, _
                                                GetSqlTextForDelete("汎用マスタ", strWheres))
                    End If

                    If blnIsSuccess = False Then
                        Exit For
                    End If
                Next
            End If
        Catch ex As ExceptionDbUpdate
            dbException = ex
        Catch ex As Exception
            dbException = New ExceptionDbUpdate(ex.Message, ex)
        End Try

        ' Other errors, such as the FormatException above, are wrapped and rethrown, so ActionSave
        ' rolls back without retrying.
        If Not (dbException Is Nothing) Then
            blnIsSuccess = False
            Throw dbException
        End If
        Return blnIsSuccess
    End Function
    ''' <summary>
    ''' UpdateTableCall for the SENCOM table. It follows the same insert, update and delete pass as
    ''' UpdateTableG, with three differences: there are eleven columns, all written as quoted text;
    ''' the key is c_id, c_key and c_skey; and the WHERE clauses hold only those key columns.
    ''' </summary>
    Protected Function UpdateTableS(ByRef dbCommand As DbCommand(), _
                                   ByRef intRetryCount As Integer, _
                                   ByRef datUpdate As DataTable, _
                                   ByRef datBefore As DataTable) As Boolean
        Dim blnIsSuccess As Boolean = True
        Dim dbException As ExceptionDbUpdate = Nothing
        Try

            ' 設定を登録
            Dim nocnt As Integer
            Dim strWheres As String

            For no As Integer = 0 To datUpdate.Rows.Count - 1

                Dim strFields As String() = _
                    {"c_id", _
                     "c_key", _
                     "c_skey", _
                     "c_data", _
                     "c_wk", _
                     "c_swk", _
                     "c_ad", _
                     "c_seki", _
                     "c_scd", _
                     "c_ad1", _
                     "c_ad2"}
                Dim strValues As String() = _
                    New String(strFields.Length - 1) {}

                ' SQLに特殊な意味を持つ文字列を回避する
                For nocnt = 0 To strFields.Length - 1
                    ' Every value is sent as a quoted literal whatever its type in the DataTable,
                    ' and DBNull becomes NULL.
                    strValues(nocnt) = GetSqlStringValue(GetString(datUpdate.Rows(no)(strFields(nocnt)), Nothing))
                Next

                strWheres = getSqlWhereFromDataRow(New String() _
                                                 {"c_id", _
                                                  "c_key", _
                                                  "c_skey"}, _
                                                 datUpdate.Rows(no))
                ' With only the key columns in the WHERE, this UPDATE fails only if the matching
                ' row has been removed since datBefore was read.
                If datBefore.Select(strWheres).Length > 0 Then
                    blnIsSuccess = ExecuteSql(dbCommand, intRetryCount, _
                                            GetSqlTextForUpdateS(strFields, strValues, strWheres), _
                                            Nothing, Nothing)
                Else
                    blnIsSuccess = ExecuteSql(dbCommand, intRetryCount, _
                                            Nothing, GetSqlTextForInsertS(strFields, strValues), Nothing)
                End If

                If blnIsSuccess = False Then
                    Exit For
                End If
            Next

            ' 事前にあって設定ファイルで消えたものを削除する
            If blnIsSuccess Then
                For no As Integer = 0 To datBefore.Rows.Count - 1

                    strWheres = getSqlWhereFromDataRow(New String() _
                                             {"c_id", _
                                              "c_key", _
                                              "c_skey"}, _
                                             datBefore.Rows(no))

                    ' SENCOM rows that disappeared from datUpdate are deleted by their key alone.
                    If datUpdate.Select(strWheres).Length < 1 Then
                        blnIsSuccess = ExecuteSql(dbCommand, intRetryCount, _
                                                Nothing, _
                                                Nothing, _
                                                GetSqlTextForDelete("SENCOM", strWheres))
                    End If

                    If blnIsSuccess = False Then
                        Exit For
                    End If
                Next
            End If

        Catch ex As ExceptionDbUpdate
            dbException = ex
        Catch ex As Exception
            dbException = New ExceptionDbUpdate(ex.Message, ex)
        End Try

        If Not (dbException Is Nothing) Then
            blnIsSuccess = False
            Throw dbException
        End If
        Return blnIsSuccess
    End Function

    ''' <summary>
    ''' SQL文を整形
    ''' </summary>
    ''' <param name="strTable"></param>
    ''' <param name="dbOperate"></param>
    ''' <param name="usrAccount"></param>
    ''' <param name="strFields"></param>
    ''' <param name="strValues"></param>
    ''' <param name="strWheres"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function getSqlText(ByRef strTable As String, _
                                ByRef dbOperate As Database, _
                                ByRef usrAccount As UserAccount, _
                                ByRef strFields As String(), _
                                ByRef strValues As String(), _
                                ByRef strWheres As String) As String
        ' The statement type follows from the inputs. Fields with no WHERE give an INSERT, fields
        ' with a WHERE give an UPDATE, a WHERE alone gives a DELETE, and neither returns Nothing.
        ' UpdateTime and UpdateUser are appended only when both a Database and a UserAccount are
        ' given.
        Dim blnIsSetUpdProp As Boolean = Not (dbOperate Is Nothing) And _
                                         Not (usrAccount Is Nothing)
        Dim strSql As String
        Dim strWhere As String = Nothing

        If Not (String.IsNullOrEmpty(strWheres)) Then
            strWhere = " WHERE " & strWheres
        End If

        ' インデックス上限
        Dim intIndexEnd As Integer = 0
        If Not (strFields Is Nothing) Then
            intIndexEnd = UBound(strFields, 1)
        End If

        '値を文字列に
        Dim strValueWords As String() = New String(intIndexEnd) {}
        Dim nocnt As Integer
        Dim ix, intValueLength, jx As Integer
        ' テーブルで文字扱い（nvarchar型orテキスト）
        ' のフィールドに'で囲まれた文字列を含む値を与える
        ' 場合はNを加えるなど調整
        If Not (strFields Is Nothing) Then
            ' Values are copied so that the N prefix below does not change the caller's strValues;
            ' strValues needs at least as many entries as strFields.
            For nocnt = 0 To UBound(strFields, 1)
                strValueWords(nocnt) = strValues(nocnt)
            Next
            ' On SQL Server, quoted values for the listed text columns get an N prefix, so 'abc'
            ' becomes N'abc', while NULL and unquoted numbers are left alone. The check is a
            ' substring search in the comma-separated list, so a field matches whenever its name
            ' occurs anywhere in that text. mDbKind comes from the latest ActionSave call.
            If mDbKind = DatabaseKind.SqlServer Then
                Dim strNwords As String = ""
                If strTable = "SENCOM" Then
                    strNwords = "c_data,c_wk,c_swk,c_ad,c_seki,c_scd,c_ad1,c_ad2"
                End If
                If strTable = "汎用マスタ" Then
                    strNwords = "DataS"
                End If
                For ix = 0 To UBound(strFields, 1)
                    If strNwords.IndexOf(strFields(ix)) >= 0 Then
                        intValueLength = Len(strValueWords(ix))
                        ' The length check keeps a lone quote character from being taken for a
                        ' quoted literal.
                        If (intValueLength >= 2) And (Right(strValueWords(ix), 1) = "'") And _
                            (Left(strValueWords(ix), 1) = "'") Then
                            strValueWords(ix) = "N" & strValueWords(ix)
                        End If
                    End If
                Next
            End If
        End If

        strSql = Nothing
        Dim cno As Integer
        ' For example, table T with fields {a,b}, values {'x',1}, and a Database plus a
        ' UserAccount whose UserID is u gives INSERT INTO
        ' T(a,b,UpdateTime,UpdateUser)VALUES('x',1,<server-now SQL>,'u');
        If Not (IsNullOrEmptyArray(strFields)) And (String.IsNullOrEmpty(strWhere)) Then

            strSql = "INSERT INTO " & strTable & "(" & strFields(0)
            For cno = 1 To strFields.Length - 1
                strSql = strSql & "," & strFields(cno)
            Next cno
            If blnIsSetUpdProp Then
                strSql = strSql & ",UpdateTime,UpdateUser"
            End If
            strSql = strSql & ")VALUES(" & strValueWords(0)
            For jx = 1 To strFields.Length - 1
                strSql = strSql & "," & strValueWords(jx)
            Next jx
            If blnIsSetUpdProp Then
                ' UpdateTime is the database's own server-now expression rather than a value
                ' computed here. UpdateUser is the account's UserID, quoted by GetSqlStringValue.
                strSql = strSql & "," & dbOperate.GetServerNowSql() & _
                         "," & GetSqlStringValue(usrAccount.UserID)

            End If
            strSql = strSql & ");"

        End If

        If Not (IsNullOrEmptyArray(strFields)) And Not (String.IsNullOrEmpty(strWhere)) Then

            ' Sets each field from its possibly prefixed value, then the audit columns when
            ' enabled, then appends the WHERE, for example UPDATE T SET a='x',b=1 WHERE ID='A1';
            strSql = "UPDATE " & strTable & " SET " & strFields(0) & "=" & strValueWords(0)
            For nocnt = 1 To strFields.Length - 1
                strSql = strSql & "," & strFields(nocnt) & "=" & strValueWords(nocnt)
            Next
            If blnIsSetUpdProp Then
                strSql = strSql & ",UpdateTime=" & dbOperate.GetServerNowSql() & _
                         ",UpdateUser=" & GetSqlStringValue(usrAccount.UserID)
            End If
            strSql = strSql & strWhere & ";"
        End If


        If IsNullOrEmptyArray(strFields) And Not (String.IsNullOrEmpty(strWhere)) Then

            ' A WHERE with no fields means delete; GetSqlTextForDelete relies on this by passing
            ' Nothing for everything else.
            strSql = "DELETE FROM " & strTable & strWhere & ";"

        End If

        Return strSql
    End Function

    ''' <summary>
    ''' INSERT文を作成(戻りフィールドなし)します
    ''' </summary>
    ''' <param name="strTable"></param>
    ''' <param name="dbOperate"></param>
    ''' <param name="usrAccount"></param>
    ''' <param name="strFields"></param>
    ''' <param name="strValues"></param>
    ''' <returns>SQL文</returns>
    ''' <remarks></remarks>
    Private Function getSqlTextForInsert(ByRef strTable As String, _
                                               ByRef dbOperate As Database, _
                                               ByRef usrAccount As UserAccount, _
                                               ByRef strFields As String(), _
                                               ByRef strValues As String()) As String
        ' Passing Nothing as the WHERE makes getSqlText build an INSERT.
        Return getSqlText(strTable, dbOperate, usrAccount, _
                          strFields, strValues, Nothing)
    End Function

    ''' <summary>
    ''' 情報更新文を作成します
    ''' </summary>
    ''' <param name="strTable"></param>
    ''' <param name="dbOperate"></param>
    ''' <param name="usrAccount"></param>
    ''' <param name="strFields"></param>
    ''' <param name="strValues"></param>
    ''' <param name="strWhere"></param>
    ''' <returns>SQL文</returns>
    ''' <remarks></remarks>
    Private Function getSqlTextForUpdate(ByRef strTable As String, _
                                              ByRef dbOperate As Database, _
                                              ByRef usrAccount As UserAccount, _
                                              ByRef strFields As String(), _
                                              ByRef strValues As String(), _
                                              ByRef strWhere As String) As String
        ' A non-empty strWhere makes this an UPDATE; an empty or Nothing one would make getSqlText
        ' build an INSERT instead.
        Return getSqlText(strTable, dbOperate, usrAccount, _
                          strFields, strValues, strWhere)
    End Function

    ''' <summary>
    ''' データ行からWHERE句の条件を作成します
    ''' </summary>
    ''' <param name="strFields">条件にするフィールド一覧</param>
    ''' <param name="datRow">値を取得するデータ行</param>
    ''' <returns>等号でつないだ条件（複数の場合はAND）</returns>
    ''' <remarks></remarks>
    Private Function getSqlWhereFromDataRow(ByRef strFields As String(), _
                                            ByRef datRow As DataRow) As String
        ' Joins one condition per field with AND. DBNull gives IS NULL, strings are quoted, and
        ' dates go through GetSqlDateValue. For example, ID='A1', CodeI=3 and a DBNull CodeS give
        ' ID='A1' AND CodeI=3 AND CodeS IS NULL.
        Dim strWhere As String = String.Empty
        For no As Integer = 0 To strFields.Length - 1
            Dim strValue As String
            If IsDBNull(datRow(strFields(no))) Then
                strValue = " IS NULL"
            ElseIf TypeOf datRow(strFields(no)) Is String Then
                strValue = "=" & GetSqlStringValue(DirectCast(datRow(strFields(no)), String))
            ElseIf TypeOf datRow(strFields(no)) Is Date Then
                ' Passing False keeps the date part in date conditions.
                strValue = "=" & GetSqlDateValue(DirectCast(datRow(strFields(no)), Date), False)
            Else
                ' Numbers and other non-string, non-date values are written unquoted, using their
                ' ToString text.
                strValue = "=" & GetString(datRow(strFields(no)))
            End If
            If String.IsNullOrEmpty(strWhere) Then
                strWhere = strFields(no) & strValue
            Else
                strWhere = strWhere & " AND " & strFields(no) & strValue
            End If
        Next
        Return strWhere
    End Function

    ''' <summary>
    ''' データ設定「汎用マスタ」への新規登録用SQL文を取得します
    ''' </summary>
    ''' <param name="strFields">SQL文に設定するフィールド一覧</param>
    ''' <param name="strValues">フィールドに対応する値一覧</param>
    ''' <returns>INSERT文</returns>
    ''' <remarks></remarks>
    Protected Shadows Function GetSqlTextForInsertG( _
                        ByRef strFields As String(), _
                        ByRef strValues As String() _
                    ) As String
        ' Uses the shared AppGlobal.DB and AppGlobal.User, so 汎用マスタ statements get UpdateTime and
        ' UpdateUser whenever both are set.
        Return getSqlTextForInsert("汎用マスタ", AppGlobal.DB, AppGlobal.User, strFields, strValues)
    End Function


    ''' <summary>
    ''' 更新用SQL文を取得します
    ''' </summary>
    ''' <param name="strFields">SQL文に設定するフィールド一覧</param>
    ''' <param name="strValues">フィールドに対応する値一覧</param>
    ''' <param name="strWhere">SQL文に設定するWHERE句</param>
    ''' <returns>UPDATE文</returns>
    ''' <remarks></remarks>
    Protected Function GetSqlTextForUpdateG( _
                        ByRef strFields As String(), _
                        ByRef strValues As String(), _
                        ByRef strWhere As String _
                    ) As String
        Return getSqlTextForUpdate("汎用マスタ", AppGlobal.DB, AppGlobal.User, strFields, strValues, strWhere)
    End Function

    ''' <summary>
    ''' データ設定「SENCOM」への新規登録用SQL文を取得します
    ''' </summary>
    ''' <param name="strFields">SQL文に設定するフィールド一覧</param>
    ''' <param name="strValues">フィールドに対応する値一覧</param>
    ''' <returns>INSERT文</returns>
    ''' <remarks></remarks>
    Protected Shadows Function GetSqlTextForInsertS(ByRef strFields As String(), _
                                                ByRef strValues As String()) As String
        ' Passing Nothing for the database and the user means SENCOM statements built here never
        ' carry UpdateTime or UpdateUser.
        Return getSqlTextForInsert("SENCOM", Nothing, Nothing, strFields, strValues)
    End Function

    ''' <summary>
    ''' 更新用SQL文を取得します
    ''' </summary>
    ''' <param name="strFields">SQL文に設定するフィールド一覧</param>
    ''' <param name="strValues">フィールドに対応する値一覧</param>
    ''' <param name="strWhere">SQL文に設定するWHERE句</param>
    ''' <returns>UPDATE文</returns>
    ''' <remarks></remarks>
    Protected Shadows Function GetSqlTextForUpdateS(ByRef strFields As String(), _
                                                ByRef strValues As String(), _
                                                ByRef strWhere As String) As String
        Return getSqlTextForUpdate("SENCOM", Nothing, Nothing, strFields, strValues, strWhere)
    End Function

    ''' <summary>
    ''' 指定したテーブルから削除するSQL文を取得します
    ''' </summary>
    ''' <param name="strTable"></param>
    ''' <param name="strWheres">等号でつないだ条件（複数の場合はAND）</param>
    ''' <returns>DELETE文</returns>
    ''' <remarks></remarks>
    Protected Function GetSqlTextForDelete(ByRef strTable As String, ByRef strWheres As String) As String
        ' With no fields and a WHERE, getSqlText returns a DELETE; an empty strWheres would make
        ' it return Nothing.
        Return getSqlText(strTable, Nothing, Nothing, Nothing, Nothing, strWheres)
    End Function

    ''' <summary>
    ''' 配列がNothingまたは空かを判定します
    ''' </summary>
    ''' <param name="strArray"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function IsNullOrEmptyArray(ByRef strArray As String()) As Boolean
        ' Treats Nothing and a zero-length array alike, which is how getSqlText tells a DELETE
        ' apart from an INSERT or UPDATE.
        If strArray Is Nothing Then
            Return True
        Else
            Return strArray.Length < 1
        End If
    End Function

End Class
