' Caches elector counts per election and poll code, split into male and female, so they can be
' looked up without further queries. RefreshData resets the cache and reads the elections for a
' date from the passed ElectionInformation. It then gathers poll codes from the terminal setting
' or the 選挙人台帳 table, and stores one ElectorData for each poll code and election pair, using
' counts from the Module1 helpers. GetCount and IsCount search that list and answer 0 or False
' until a refresh has finished, because the initialized flag is set only at the very end of a
' successful RefreshData. Dispose resets the flag, date and list, and RefreshData calls it both
' before loading and after a failure.
Option Strict On
Option Explicit On

Imports System
Imports System.Collections

Public Class ElectorCount

    ''' <summary>
    ''' Read-only record of one election's elector counts in one poll code. The two counts sit in a
    ''' two-element array, with index 0 for male and index 1 for female.
    ''' </summary>
    Private Class ElectorData
        Private mElectionID As Integer '選挙ID
        Private mExecuteDay As Date '執行日付
        Private mPollCode As String '投票区名
        Private mCountNumber() As Long '選挙人数(男／女)

        ''' <summary>
        ''' コンストラクタ
        ''' </summary>
        ''' <param name="intElectionID">選挙ID</param>
        ''' <param name="datExecuteDay">執行日付</param>
        ''' <param name="strPollCode">投票区名</param>
        ''' <param name="lngCountM">選挙人数(男)</param>
        ''' <param name="lngCountF">選挙人数(女)</param>
        Public Sub New(ByRef intElectionID As Integer, _
                       ByRef datExecuteDay As Date, _
                       ByRef strPollCode As String, _
                       ByRef lngCountM As Long, _
                       ByRef lngCountF As Long)
            mElectionID = intElectionID '選挙ID
            mExecuteDay = datExecuteDay '執行日付
            mPollCode = strPollCode '投票区名
            mCountNumber = New Long(1) {lngCountM, lngCountF} '選挙人数(男／女)
        End Sub

        ''' <summary>
        ''' 選挙ID
        ''' </summary>
        Public ReadOnly Property ElectionID() As Integer
            Get
                Return mElectionID
            End Get
        End Property

        ''' <summary>
        ''' 執行日付
        ''' </summary>
        Public ReadOnly Property ExecuteDay() As Date
            Get
                Return mExecuteDay
            End Get
        End Property

        ''' <summary>
        ''' 投票区名
        ''' </summary>
        Public ReadOnly Property PollCode() As String
            Get
                Return mPollCode
            End Get
        End Property

        ''' <summary>
        ''' 選挙人数
        ''' </summary>
        Public Function CountNumber(ByRef intKind As Integer) As Long
            ' Kind 1 gives the male count, kind 2 the female count, and any other value, including
            ' the documented 0, gives the sum. Example: counts 120 and 130 with kind 0 give 250.
            Select Case intKind
                Case 1
                    Return mCountNumber(0)
                Case 2
                    Return mCountNumber(1)
                Case Else
                    Return mCountNumber(0) + mCountNumber(1)
            End Select
        End Function

    End Class

    ''' <summary>
    ''' Stays Nothing until RefreshData gets past the election check; after that it holds
    ''' ElectorData entries in the order they were loaded.
    ''' </summary>
    Private mCountList As ArrayList = Nothing '選挙人一覧データ
    Private mInitialize As Boolean '初期化済フラグ
    Private mExecuteDay As Date '執行日付

    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    Public Sub New()
        ' Starts from the same reset state that Dispose leaves: not initialized, MinValue date and
        ' no list.
        Me.Dispose()
    End Sub

    ''' <summary>
    ''' 初期化済フラグ
    ''' </summary>
    Public ReadOnly Property Initialize() As Boolean
        Get
            Return mInitialize
        End Get
    End Property

    ''' <summary>
    ''' 執行日付
    ''' </summary>
    Public ReadOnly Property ExecuteDay() As Date
        Get
            ' Reports MinValue rather than a leftover date whenever no successful refresh has been
            ' recorded.
            If mInitialize Then
                Return mExecuteDay
            Else
                Return Date.MinValue
            End If
        End Get
    End Property

    ''' <summary>
    ''' 破棄
    ''' </summary>
    Public Sub Dispose()

        Me.mInitialize = False  '初期化済フラグ
        mExecuteDay = Date.MinValue

        ' Entries are cleared one by one, then the list is emptied and dropped. Lookups therefore
        ' rely on mInitialize being False, not on the list's contents.
        If Me.mCountList IsNot Nothing Then
            For i As Integer = 0 To (Me.mCountList.Count - 1)
                Me.mCountList.Item(i) = Nothing
            Next i
            Me.mCountList.Clear()
            Me.mCountList = Nothing
        End If

    End Sub

    ''' <summary>
    ''' 選挙人数取得
    ''' </summary>
    ''' <param name="intElectionID">[in]選挙ID</param>
    ''' <param name="strPollCode">[in]投票区コード</param>
    ''' <param name="intSex">[in]性別 0:全部／1:男／2:女</param>
    ''' <returns>選挙人数</returns>
    Public Function GetCount(ByRef intElectionID As Integer, _
                             ByRef strPollCode As String, _
                             ByRef intSex As Integer) As Long

        ' This check must come before the loop, because mCountList is Nothing whenever the cache
        ' is not initialized.
        If mInitialize = False Then
            Return 0
        End If

        ' Linear search using an ordinal, case-sensitive Equals on the poll code. The first entry
        ' matching both election ID and poll code wins, so any later entry with the same pair is
        ' never reached.
        For i As Integer = 0 To Me.mCountList.Count - 1
            With CType(Me.mCountList.Item(i), ElectorData)
                If (.ElectionID = intElectionID) AndAlso (.PollCode.Equals(strPollCode)) Then
                    Return .CountNumber(intSex)
                End If
            End With
        Next i

        ' An unknown election or poll code gives 0, the same answer as an uninitialized cache;
        ' IsCount is the way to tell these cases apart.
        Return 0

    End Function

    ''' <summary>
    ''' 選挙人一覧された投票区かどうか
    ''' </summary>
    ''' <param name="intElectionID">[in]選挙ID</param>
    ''' <param name="strPollCode">[in]投票区コード</param>
    Public Function IsCount(ByRef intElectionID As Integer, _
                            ByRef strPollCode As String) As Boolean

        If mInitialize = False Then
            Return False
        End If

        ' Uses the same matching rule as GetCount: equal election ID and ordinal-equal poll code,
        ' first match wins.
        For i As Integer = 0 To Me.mCountList.Count - 1
            With CType(Me.mCountList.Item(i), ElectorData)
                If (.ElectionID = intElectionID) AndAlso (.PollCode.Equals(strPollCode)) Then
                    Return True
                End If
            End With
        Next i

        Return False

    End Function

    ''' <summary>
    ''' データ取得
    ''' </summary>
    ''' <param name="frmOwner">[in]メイン画面</param>
    ''' <param name="dbOperate">[in]データベース操作クラス</param>
    ''' <param name="elElection">[in]選挙情報保持クラス</param>
    ''' <param name="datExecuteDay">[in]執行年月日</param>
    Public Sub RefreshData(ByRef frmOwner As FormBasis, _
                           ByRef dbOperate As Database, _
                           ByRef elElection As ElectionInformation, _
                           ByRef datExecuteDay As Date, _
                           ByVal pPollsCode As String)

        Dim returnExecute As Date = Nothing

        ' These checks throw before Dispose is called, so an invalid call leaves previously loaded
        ' data and the initialized flag untouched.
        If dbOperate Is Nothing Then
            Throw New ExceptionCommon("データベース接続用クラスが準備されていません。")
        End If
        If (dbOperate.IsCreated = False) Then
            Throw New ExceptionCommon("データベース接続が行われていません。")
        End If
        If (elElection Is Nothing) Then
            Throw New ExceptionCommon("選挙情報保持クラスが準備されていません。")
        End If

        '二重取得チェック -----------------------------------------------------------
        Me.Dispose() '破棄
        '選挙データ取得
        Dim stElection As ElectionData() = elElection.GetElectionDataArray(datExecuteDay.Date)
        ' With no elections on that date, the method returns after the reset, leaving mInitialize
        ' False and ExecuteDay reporting MinValue.
        If stElection.Length < 1 Then
            stElection = Nothing
            Exit Sub
        End If
        '変数の初期化 ---------------------------------------------------------------
        Dim errdata As MessageDialogErrorException = Nothing '画面表示用エラーデータ
        Dim daView As DataTable = Nothing '異動データ用_引数用
        Dim daListView As DataTable = Nothing 'テンポラリ
        Dim aryListPollCode As ArrayList = Nothing '選挙人一覧画面表示対応投票区

        Dim commandText As String = String.Empty 'コマンド
        ' The list is created only here, after at least one election was found.
        mCountList = New ArrayList() '選挙人一覧データ初期化
        Dim strPollsCode1 As String = String.Empty '単一投票区コード

        ' A terminal in SPECIFIC mode is limited to its own poll code, which then replaces
        ' pPollsCode and skips the database query entirely.
        If AppGlobal.Terminal IsNot Nothing Then
            If AppGlobal.Terminal.ModeKind = TerminalModeKind.SPECIFIC Then
                strPollsCode1 = AppGlobal.Terminal.PollsCode
            End If
        End If

        Dim strPollCode As String = pPollsCode
        Dim strPollCodeFind As String '検索用投票区コード
        Dim i As Integer
        Dim j As Integer
        Dim strPollsCodeTmp As String
        Dim strListCodeTmp As String
        Dim lngCount_pre As Long
        Dim lngCount_pre_F As Long

        Try
            aryListPollCode = New ArrayList()
            If strPollsCode1.Length > 0 Then
                '投票区は単一できる
                aryListPollCode.Add(strPollsCode1)
            Else
                '投票区は全部選択する（データベースから取得）
                '検索用投票区コード
                strPollCodeFind = strPollCode
                'コマンド
                commandText = "SELECT DISTINCT [投票区コード] FROM [選挙人台帳]"
                ' The value "000" omits the WHERE clause, so every distinct poll code in the table
                ' is read. Any other value restricts the result to that one code, with single
                ' quotes doubled inside the SQL literal.
                If strPollCode.Equals("000") = False Then
                    commandText &= ("  WHERE [投票区コード] = '" & strPollCodeFind.Replace("'", "''") & "'")
                End If
                commandText &= "  ORDER BY [投票区コード] ASC;"
                '投票区
                daListView = dbOperate.GetDataTable(commandText)
                'テンポラリーの投票区コードは選挙人一覧画面表示対応投票区に設定する
                For i = 0 To daListView.Rows.Count - 1
                    ' getString turns DBNull into an empty string, so a null poll code is kept as
                    ' an empty entry.
                    aryListPollCode.Add(getString(daListView.Rows(i)("投票区コード")))
                Next i
                'Dispose
                daListView.Dispose()
                daListView = Nothing
                'コマンド
                commandText = String.Empty
            End If

            ' The outer loop runs over poll codes and the inner loop over elections, giving one
            ' entry per pair. Example: 3 poll codes and 2 elections yield 6 entries, grouped by
            ' poll code.
            For j = 0 To aryListPollCode.Count - 1

                strPollsCodeTmp = CType(aryListPollCode.Item(j), String)
                strPollCodeFind = String.Empty
                strListCodeTmp = String.Empty

                strPollCodeFind = strPollsCodeTmp

                For i2 As Integer = 0 To stElection.Count - 1

                    ' daView is passed here, read by both count calls below, and disposed at the
                    ' end of each pass over an election.
                    Call GET_MOVEDATA_GLOBAL(stElection(i2).ID.ToString, _
                                                                stElection(i2).ListCode, stElection(i2).ExecuteDay, _
                                                                strPollCodeFind, _
                                                                strListCodeTmp, _
                                                        daView)
                    '選挙人一覧の執行日付
                    returnExecute = stElection(0).ExecuteDay

                    ' Counts are requested separately with kind 1 and kind 2, and these become the
                    ' male and female slots of the stored entry.
                    lngCount_pre = Module1.K_TOUJITU_YUKEN_GLOBAL(stElection(i2).WorkKindCode, _
                                                                    strPollsCodeTmp, _
                                                                    1, "2", _
                                                                    stElection(i2).ID.ToString, _
                                                                    stElection(i2).ListCode, stElection(i2).ExecuteDay, _
                                                                    daView, False)
                    lngCount_pre_F = Module1.K_TOUJITU_YUKEN_GLOBAL(stElection(i2).WorkKindCode, _
                                                                      strPollsCodeTmp, _
                                                                      2, "2", _
                                                                      stElection(i2).ID.ToString, _
                                                                      stElection(i2).ListCode, stElection(i2).ExecuteDay, _
                                                                      daView, False)
                    'Table設定
                    If stElection(i2).WorkKindCode = ElectionWorkKind.県政 Then
                        ' For 県政 elections, when the system setting is VOTED_ADD, the
                        ' K_TOUJITU_TEN_GLOBAL results are added to both counts before the entry
                        ' is stored.
                        If AppGlobal.System.TransPrefAddVoter = TransPrefAddVoterKind.VOTED_ADD Then
                            lngCount_pre = lngCount_pre + Module1.K_TOUJITU_TEN_GLOBAL(CStr(i2), _
                                                                                        strPollsCodeTmp, _
                                                                                        "1", _
                                                                                        stElection(i2).ID.ToString, _
                                                                                        stElection(i2).ListCode, stElection(i2).ExecuteDay, _
                                                                                        daView, False, True)
                            lngCount_pre_F = lngCount_pre_F + Module1.K_TOUJITU_TEN_GLOBAL(CStr(i2), _
                                                                                        strPollsCodeTmp, _
                                                                                        "2", _
                                                                                        stElection(i2).ID.ToString, _
                                                                                        stElection(i2).ListCode, stElection(i2).ExecuteDay, _
                                                                                        daView, False, True)
                        End If
                    End If
                    Call mCountList.Add(New ElectorData(stElection(i2).ID, stElection(i2).ExecuteDay, _
                                                        strPollsCodeTmp, _
                                                        lngCount_pre, lngCount_pre_F))
                    ' Disposed after every election, so each pass works with the table produced
                    ' for that pass.
                    Call daView.Dispose()
                    daView = Nothing
                Next
            Next j


        Catch ex As MessageDialogErrorException
            ' The error is held rather than rethrown here, so the Finally block can release tables
            ' and lists first.
            errdata = ex

        Catch ex As Exception
            ' Any other exception is wrapped in ExceptionCommon with the original as its inner
            ' exception. Assigning it to errdata requires ExceptionCommon to derive from
            ' MessageDialogErrorException.
            errdata = New ExceptionCommon(ex.Message, ex)

        Finally
            ' Only non-Nothing here when a failure happened inside the election loop before that
            ' pass's Dispose.
            If daView IsNot Nothing Then
                With daView
                    Call .Dispose()
                End With
                daView = Nothing
            End If
            If daListView IsNot Nothing Then
                Call daListView.Dispose()
                daListView = Nothing
            End If
            If aryListPollCode IsNot Nothing Then
                aryListPollCode.Clear()
                aryListPollCode = Nothing
            End If
            If stElection IsNot Nothing Then
                For i = 0 To stElection.Length - 1
                    stElection(i) = Nothing
                Next i
                stElection = Nothing
            End If
        End Try

        ' On failure, Dispose throws away any entries already added before rethrowing, so a
        ' half-filled list is never marked initialized.
        If errdata IsNot Nothing Then
            Me.Dispose() '初期化
            Throw errdata '例外の再スロー
        End If

        ' A passed date is stored without its time part. MinValue means the first election's
        ' execute day is stored instead.
        If datExecuteDay <> Date.MinValue Then
            mExecuteDay = datExecuteDay.Date
        Else
            mExecuteDay = returnExecute.Date
        End If

        ' Set last, only after every poll code and election pair was stored without error; this is
        ' what enables GetCount and IsCount.
        mInitialize = True '初期化済フラグ

    End Sub

    ''' <summary>
    ''' object on stringへキャストする
    ''' </summary>
    ''' <param name="objValue">Object</param>
    ''' <returns>string</returns>
    ''' <remarks>隠蔽関数</remarks>
    Private Function getString(ByRef objValue As Object) As String
        ' DBNull becomes an empty string.
        If (IsDBNull(objValue)) Then
            Return String.Empty '入力してない場合は空（DBNull.Value）
        End If
        Try
            ' Strings are returned unchanged. Other types fail the DirectCast and fall back to
            ' ToString with surrounding whitespace trimmed, so only non-string values are trimmed.
            Return DirectCast(objValue, String)
        Catch ex As Exception
            Return objValue.ToString.Trim
        End Try
    End Function

End Class
