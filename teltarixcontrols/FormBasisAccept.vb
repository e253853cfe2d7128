' Base class for vote-acceptance web forms. It holds the voter being processed: the key fields,
' the voter row, the vote-info, change and ticket tables, and per-election states. It checks the
' chosen voting method, deputy details, witnesses and selected elections, then writes one
' vote-info row per selected election. AcceptUpdateData is the central path. For each selected
' election index it builds an UPDATE for the current uncancelled row or an INSERT for a new one,
' runs that SQL on every transaction the database layer returns, and commits or rolls back all of
' them together. For the Jet database kinds it then copies the written values into DataVoteInfo.
' Deputy details come back through browser cookies set by a client-side prompt, so AcceptGetDeputy
' must run before DeputyCode or DeputyName are read. Other helpers build HTML status text from
' existing vote rows and tab-separated trace strings from form controls.
Imports sys = System
Imports System.Data.Common

Public Class FormBasisAccept
    Inherits FormBasisAcceptBase

    Private mTxtBarcode As System.Web.UI.WebControls.TextBox
    Public ReadOnly Property TxtBarcode() As System.Web.UI.WebControls.TextBox
        Get
            Return mTxtBarcode
        End Get
    End Property
    Private mEnabledJournal As Boolean = False
    Public Property EnabledJournal() As Boolean
        Get
            Return mEnabledJournal
        End Get
        Set(ByVal value As Boolean)
            If (mEnabledJournal <> value) Then

            End If
            mEnabledJournal = value
        End Set
    End Property
    Private mEnabledAcceptBlink As Boolean = False


    ''' <summary>
    ''' The three Key fields identify the voter's vote-info rows: person number, list kind code and
    ''' execution day. Both SQL builders put them into INSERT values and UPDATE WHERE clauses, so
    ''' they must be set before AcceptUpdateData runs.
    ''' </summary>
    Public KeyPersonNumber As Long
    Public KeyListKindCode As String
    Public KeyExecuteDay As Date

    Public AcceptElectionID As ArrayList
    ''' <summary>
    ''' When not Nothing, AcceptGetWitness reads indexes 0 and 1 with a non-short-circuit Or, so the
    ''' array must have at least two elements.
    ''' </summary>
    Public WitnessName As String()
    ''' <summary>
    ''' AcceptGetDeputy writes indexes 0 and 1 and loops over Length, so this must be allocated with
    ''' at least two elements before a deputy is read; a Nothing array throws there.
    ''' </summary>
    Public DeputyName As String()
    ''' <summary>
    ''' Filled from the DeputyReason entry of the deputy cookie. CheckVoteAcceptWay rejects
    ''' acceptance when it is Nothing or empty.
    ''' </summary>
    Public DeputyCode As String
    Public RejectCode As String

    ''' <summary>
    ''' Codes for 投票方法. Only CODE_投票方法_代理 changes control flow here: AcceptGetDeputy does nothing
    ''' for any other code.
    ''' </summary>
    Protected Const CODE_投票方法_一般 As String = "1"
    Protected Const CODE_投票方法_点字 As String = "2"
    Protected Const CODE_投票方法_代理 As String = "3"

    Private Const IS_CURRENT_SEARCH_COND As Boolean = True
    Private mCurrentSearchCondSqlWhere As String
    Private mCurrentSearchCondSqlOrder As String

    ''' <summary>
    ''' Starting value of str投票方法 in GetDefaultAcceptCode, kept when no matching vote row supplies a
    ''' method.
    ''' </summary>
    Protected Const DEFAULT_投票方法 As String = CODE_投票方法_一般

    ''' <summary>
    ''' GetDefaultAcceptCode passes this as the accept kind. Its first character is neither '1' nor
    ''' '5', so GetVoteInfoForAcceptDefault filters on an exact [受付区分] match.
    ''' </summary>
    Protected Const FIX_受付区分 As String = "02"
    ''' <summary>
    ''' The three FIX_投票状態 codes are the states whose row's 投票方法 GetDefaultAcceptCode adopts as the
    ''' default method.
    ''' </summary>
    Protected Const FIX_投票状態_用紙交付 As String = "7"
    Protected Const FIX_投票状態_名簿対照 As String = "10"
    Protected Const FIX_投票状態_投票拒否 As String = "5"
    ''' <summary>
    ''' searchVoterShowMessage_GetVotedState treats a 期日前 or 当日 election as already voted only when
    ''' the row's 投票結果 equals this code.
    ''' </summary>
    Protected Const FIX_投票結果 As String = "1"

    ''' <summary>
    ''' Search results for the current voter. DisposeSearchData disposes the three tables and sets
    ''' all four to Nothing. AcceptUpdateData and the message helpers select from DataVoteInfo, so
    ''' they need it filled first.
    ''' </summary>
    Protected DataVoter As DataRow
    Protected DataChanges As DataTable
    Protected DataTicket As DataTable
    Protected DataVoteInfo As DataTable

    ''' <summary>
    ''' Long.MinValue marks "no voter" after DisposeSearchData.
    ''' </summary>
    Protected VoterFamilyCode As Long
    Protected VoterFamilyBarCode As String
    ''' <summary>
    ''' Indexes passed in intIndexList arguments refer to positions in ElectionState. Index lists
    ''' are bounds-checked against it, and out-of-range entries are skipped rather than reported.
    ''' </summary>
    Protected VoterState As FormBasisAcceptBase.InfoVoterState
    Protected ElectionState As FormBasisAcceptBase.InfoElectionState()
    Protected SEARCH_選挙人属性1 As String = String.Empty
    Protected SEARCH_選挙人属性2 As String = String.Empty
    Protected TRACE_ACTION_LOG As Boolean = False
    Protected TxtAcceptCheckDay As System.Web.UI.WebControls.TextBox = Nothing
    Protected IsAccept As Boolean

    ''' <summary>
    ''' Cleared at the start of each AcceptUpdateData call. It becomes True only when the
    ''' post-commit copy into DataVoteInfo succeeds.
    ''' </summary>
    Private mSavedLocalVoterInfo As Boolean


    ''' <summary>
    ''' Column positions of a journal row: time, name, state.
    ''' </summary>
    Public Enum JournalCol As Integer
        時刻 = 0
        氏名 = 1
        状態 = 2
    End Enum

    ''' <summary>
    ''' Values are distinct powers of two, so several search kinds can be combined in one Integer
    ''' and tested bit by bit.
    ''' </summary>
    Protected Enum SearchKind As Integer
        バーコード = 2
        名簿番号 = 4
        カナ氏名 = 8
        世帯コード = 16
        選挙人属性 = 32
        世帯バーコード = 64
    End Enum

    ''' <summary>
    ''' Delegates to the user's permission check with a fixed numeric ID.
    ''' </summary>
    Protected ReadOnly Property isEnabledAcceptBefore() As Boolean
        Get
            Return AppGlobal.User.IsEnabled(100)
        End Get
    End Property
    ''' <summary>
    ''' The system-wide BeforeShiftAbsence setting turns this on for every user; otherwise the
    ''' user's permission check decides.
    ''' </summary>
    Protected ReadOnly Property isEnabledAcceptAbsence() As Boolean
        Get
            If (AppGlobal.System.BeforeShiftAbsence) Then
                Return True
            Else
                Return AppGlobal.User.IsEnabled(400)
            End If
        End Get
    End Property
    ''' <summary>
    ''' Overridable hook. The base does nothing, so bolWide comes back unchanged unless a derived
    ''' form overrides it.
    ''' </summary>
    Protected Overridable Sub OnWideElectionList(ByRef bolWide As Boolean)

    End Sub

    ''' <summary>
    ''' Two-request handshake for deputy details. On the first request no DeputyInfo cookie exists,
    ''' or it holds "false". The method queues client script for a prompt dialog and returns False,
    ''' so the caller stops. The dialog's callback stores DeputyInfo=true and the JSON answer in
    ''' DeputyValue, then re-posts through #btn8. On that second request the cookies are reset and
    ''' the JSON is loaded into DeputyCode and DeputyName, and the method returns True. A DeputyInfo
    ''' value other than "true", "false" or empty returns True with the deputy fields left as they
    ''' were.
    ''' </summary>
    Protected Function AcceptGetDeputy(ByRef frmOwner As FormBasisAccept,
                                            ByRef strCodeWay As String, ByRef bolShowConfirm As Boolean) As Boolean
        ' Any method other than CODE_投票方法_代理 returns False at once, with no script queued and the
        ' deputy fields untouched.
        If (Not strCodeWay.Equals(CODE_投票方法_代理)) Then
            Return False
        End If

        ' Cleared so that only the script built in this call reaches the page.
        AppGlobal.Msg.mMsgScript = String.Empty

        Dim strJScript As String

        If (Request.Cookies("DeputyInfo") Is Nothing OrElse Request.Cookies("DeputyInfo").Value.Equals("false")) Then
            AppGlobal.Msg.Show(Me, MessageID.ACCEPTQUS代理補助者登録)
            ' Msg.Show leaves the confirmation dialog's script in mMsgScript; it is read back here
            ' so the deputy prompt can be spliced into it below.
            strJScript = AppGlobal.Msg.mMsgScript
            Dim _acceptAddDeputy As New AcceptAddDeputy(DataVoteInfo, frmOwner)
            Dim _dlgscript As String
            ' The callback runs only when the dialog returns a value (rs not undefined). Both
            ' cookies expire after 30*60*1000 ms, that is 30 minutes. Evaluating #btn8's href
            ' posts the form again so the second phase of this method runs.
            _dlgscript = "jPromptDeputy('当日投票受付｜当日投票システム','" & _acceptAddDeputy.gJsStr & "',{background:'#F5C431',btnbackground:'#F5C431'},"
            _dlgscript += "function(rs){if(rs!==undefined){var date=new Date();date.setTime(date.getTime()+(30*60*1000));Cookies.set('DeputyInfo',true,{expires:date});"
            _dlgscript += "Cookies.set('DeputyValue',rs,{expires:date});eval($('#btn8').attr('href'));lockScreen('lockid');}});"
            _dlgscript += "$('#cmb_DeputyReason').focus();"

            If bolShowConfirm Then
                ' Cuts the confirmation script at its first "});" and reattaches the closing with
                ' the prompt inside "if(r===true)", so the deputy dialog opens only after the user
                ' confirms. The confirmation script must contain "});", or Substring gets a length
                ' of -1 and throws.
                strJScript = strJScript.Substring(0, strJScript.IndexOf("});"))
                strJScript = strJScript & "if(r===true){" & _dlgscript & "}else{return};});"
                AppGlobal.Msg.mMsgScript = strJScript
            Else
                ' Without confirmation the deputy prompt replaces the message script entirely and
                ' opens directly.
                AppGlobal.Msg.mMsgScript = _dlgscript
            End If

            ' False here means the prompt is pending; the caller is expected to wait for the
            ' re-post rather than continue.
            Return False
        Else
            ' Both cookies are written together by the dialog callback. A DeputyInfo cookie
            ' without DeputyValue makes this line throw.
            Dim _infoDeputyLogin As String = Request.Cookies("DeputyInfo").Value
            Dim _infoDeputyValue As String = Request.Cookies("DeputyValue").Value
            ' Setting the cookies back to "false" and empty means the next deputy acceptance
            ' prompts again instead of reusing these answers.
            If (_infoDeputyLogin.Equals("true") OrElse _infoDeputyLogin.Equals(String.Empty)) Then
                Response.Cookies("DeputyInfo").Value = "false"
                Response.Cookies("DeputyValue").Value = ""

                ' Cleared before parsing so that names or a reason from an earlier voter do not
                ' survive when the cookie yields no data.
                DeputyCode = Nothing
                For i As Integer = 0 To DeputyName.Length - 1
                    DeputyName(i) = Nothing
                Next

                ' The cookie holds URL-encoded JSON. It is decoded and parsed into a Hashtable
                ' keyed DeputyReason, Deputy1 and Deputy2. A missing key gives Nothing, and
                ' ToString on it throws.
                Dim _jsData As String = Server.UrlDecode(_infoDeputyValue)
                Dim _serializer = New System.Web.Script.Serialization.JavaScriptSerializer()
                Dim _deputyInfo As New Collections.Hashtable
                _deputyInfo = _serializer.Deserialize(Of Collections.Hashtable)(_jsData)
                If Not _deputyInfo Is Nothing Then
                    DeputyCode = _deputyInfo("DeputyReason").ToString
                    DeputyName(0) = _deputyInfo("Deputy1").ToString
                    DeputyName(1) = _deputyInfo("Deputy2").ToString
                End If
            End If
        End If

        ' Reached both after reading the cookies and when DeputyInfo had an unexpected value.
        Return True
    End Function
    Protected Function AcceptGetRejection(ByRef frmOwner As FormBasisAccept) As String
        Return RejectCode
    End Function
    ''' <summary>
    ''' Picks the witness pair by precedence. First comes WitnessName if either name is set, then
    ''' the saved defaults Def立会人氏名 if either is set. Failing both, when AcceptNeedWitness is on,
    ''' the user is asked whether to accept without witnesses. Declining returns Nothing, which the
    ''' caller takes as a stop. Agreeing, or the setting being off, returns a pair of Nothings. Each
    ''' return is a new two-element array, so callers may modify it.
    ''' </summary>
    Protected Function AcceptGetWitness(ByRef frmOwner As FormBasisAccept) As String()
        If (Not WitnessName Is Nothing AndAlso
                (Not WitnessName(0) Is Nothing Or Not WitnessName(1) Is Nothing)) Then
            Return {WitnessName(0), WitnessName(1)}

        ElseIf (Not Def立会人氏名 Is Nothing AndAlso
                (Not Def立会人氏名(0) Is Nothing Or Not Def立会人氏名(1) Is Nothing)) Then
            Return {Def立会人氏名(0), Def立会人氏名(1)}

        ElseIf (AppGlobal.System.AcceptNeedWitness) Then
            ' Only a False answer from the question takes this branch. A True answer falls through
            ' to the empty pair at the end.
            If (Not AppGlobal.Msg.Show(Me, MessageID.ACCEPTQUS立会人未設定受付)) Then
                ' The same test as the first branch, so this returns a pair only if WitnessName
                ' gained a name while the question was shown; otherwise Nothing.
                If (Not WitnessName Is Nothing AndAlso
                        (Not WitnessName(0) Is Nothing Or Not WitnessName(1) Is Nothing)) Then
                    Return {WitnessName(0), WitnessName(1)}
                Else
                    Return Nothing
                End If

            End If
        End If

        Return {Nothing, Nothing}
    End Function
    ''' <summary>
    ''' Stores witness names as the defaults together with the accept day they came from. With
    ''' bolSaveAlways False, existing defaults win only when both names are already set. For
    ''' example, defaults {"A", Nothing} are overwritten, but {"A","B"} are kept. strSavedNames
    ''' Nothing never overwrites.
    ''' </summary>
    Protected Sub AcceptSaveDefaultWitness(ByRef strSavedNames As String(), ByRef datSavedAcceptDay As Date,
                                                ByRef bolSaveAlways As Boolean)

        ' The And is not short-circuiting, so both default slots are read whenever bolSaveAlways
        ' is False. Def立会人氏名 must therefore be an allocated two-element array.
        If (strSavedNames Is Nothing OrElse
                (Not bolSaveAlways AndAlso
                Not Def立会人氏名(0) Is Nothing And Not Def立会人氏名(1) Is Nothing)) Then

            Return
        End If

        Def立会人氏名(0) = strSavedNames(0)
        Def立会人氏名(1) = strSavedNames(1)
        Def立会人氏名取得受付日 = datSavedAcceptDay
    End Sub

    ''' <summary>
    ''' Passing Nothing as the cancel list means every selected election updates its current
    ''' uncancelled row when one exists.
    ''' </summary>
    Protected Function AcceptUpdateData(ByRef intIndexList As ArrayList,
                                            ByRef strEditList As ArrayList, ByRef strWhereList As ArrayList) As Boolean

        Return AcceptUpdateData(intIndexList, strEditList, strWhereList, Nothing)
    End Function
    ''' <summary>
    ''' Writes one vote-info row per selected election inside transactions. After the connection
    ''' opens, each in-range index gets either an UPDATE of its current uncancelled row or an INSERT
    ''' of a new row, with columns from strEditList (pairs of column name and ready-made SQL
    ''' literal). The SQL runs on every transaction and must affect exactly one row each time. The
    ''' first failure stops the loop, and all transactions then roll back together. Indexes in
    ''' intCancelIndex always get a new row even if a current one exists.
    ''' </summary>
    Protected Function AcceptUpdateData(ByRef intIndexList As ArrayList,
                                            ByRef strEditList As ArrayList, ByRef strWhereList As ArrayList,
                                            ByRef intCancelIndex As ArrayList) As Boolean

        If (Not AppGlobal.System.SystemBefore AndAlso
            Not AppGlobal.DB.GetSettingDatabaseKind() = DatabaseKind.SqlServer) Then

        End If

        Dim isSuccess As Boolean = True

        Dim intLoop As Integer,
            intLoopSub As Integer,
            intLoopSQL As Integer,
            intProcessID As Integer,
            intErrTry As Integer

        Dim isoTrans As IsolationLevel

        Dim objTrans() As DbTransaction = Nothing,
            comUpdate() As DbCommand = Nothing
        Dim strSQLVoteInfo As String = String.Empty

        Dim intElectionID As New ArrayList(),
            strSetFields As New ArrayList(),
            objSetValues As New ArrayList()

        ' Reset first so a failed or non-Jet update never leaves True from an earlier call.
        mSavedLocalVoterInfo = False
        Dim isExistsVoteInfo As Boolean = False
        intErrTry = 0

        ' Opening is retried after UPDATE_RETRY_SLEEP ms until intErrTry reaches
        ' UPDATE_RETRY_COUNT, giving UPDATE_RETRY_COUNT+1 attempts in all. With a count of 3,
        ' attempts 0 to 3 run and the fourth failure ends the method. Only
        ' MessageDialogErrorException is retried; any other exception leaves the method uncaught.
        Do
            Try
                AppGlobal.DB.OpenConnection(False)
            Catch excErr As MessageDialogErrorException
                ' isExistsVoteInfo is still False at this point, so an exhausted retry is always
                ' reported with the re-search message.
                If (Not intErrTry < Database.UPDATE_RETRY_COUNT) Then
                    If (Not isExistsVoteInfo) Then
                        Me.ShowErrorBox(AppGlobal.User, "指定された選挙の投票状態が変更されている可能性があります。↓再検索を行って状態を確認してください。", excErr, strSQLVoteInfo)
                    Else
                        Me.ShowErrorBox(AppGlobal.User, "情報の更新中にエラーが発生しました。", excErr, strSQLVoteInfo)
                    End If
                    If (AppGlobal.DB.IsOpened) Then
                        AppGlobal.DB.CloseConnection(False)
                    End If

                    Return False
                End If

                Threading.Thread.Sleep(Database.UPDATE_RETRY_SLEEP)
                intErrTry = intErrTry + 1
                Continue Do
            End Try
            Exit Do
        Loop
        intProcessID = 0
        strSQLVoteInfo = String.Empty

        Try
            ' The database layer returns an array of transactions opened with Snapshot isolation.
            ' Commands are paired with transactions by index, so GetDataCommand must return at
            ' least as many commands as there are transactions.
            objTrans = AppGlobal.DB.GetDataTransaction(IsolationLevel.Snapshot)

            comUpdate = AppGlobal.DB.GetDataCommand()
            For intLoop = 0 To objTrans.Length - 1
                comUpdate(intLoop).Transaction = objTrans(intLoop)
            Next

            ' Out-of-range indexes are skipped silently, so a list holding only bad indexes
            ' commits nothing and returns True.
            For intLoop = 0 To intIndexList.Count - 1

                Dim intIndex As Integer = CInt(intIndexList.Item(intLoop))
                If (intIndex < 0 Or
                        intIndex >= ElectionState.Length) Then

                    Continue For
                End If

                Dim intElecID As Integer = ElectionState(intIndex).Election.ID
                Dim _voteInfos As DataRow() = Nothing

                ' Decides between UPDATE and INSERT from the in-memory DataVoteInfo, not the
                ' database. An empty table always means INSERT.
                isExistsVoteInfo = False
                If (DataVoteInfo.Rows.Count > 0) Then
                    ' A linear scan of the cancel list. When the election's index is listed, an
                    ' empty row array forces an INSERT even if a current row exists.
                    Dim bolCancel As Boolean = intCancelIndex IsNot Nothing
                    If bolCancel Then
                        bolCancel = False
                        For intLoopSQL = 0 To intCancelIndex.Count - 1
                            If intIndex = CInt(intCancelIndex.Item(intLoopSQL)) Then
                                bolCancel = True
                                Exit For
                            End If
                        Next
                    End If
                    If bolCancel Then
                        _voteInfos = New DataRow() {}
                    Else
                        ' The current row is the one for this election with no 取消日時. Only the
                        ' first match is used below.
                        _voteInfos = DataVoteInfo.Select("[選挙ID]=" & intElecID.ToString() & " AND [取消日時] IS NULL")
                    End If

                    isExistsVoteInfo = _voteInfos.Length > 0
                End If

                Dim voteCode As ArrayList = Nothing
                Dim preVoteCode As ArrayList = Nothing
                strSQLVoteInfo = String.Empty
                If (isExistsVoteInfo) Then
                    ' The row's 処理ID is added to the caller's WHERE list only for this election,
                    ' then removed right after the SQL is built. This keeps one election's ID out
                    ' of the next election's UPDATE. Remove matches this exact array instance.
                    Dim strWhere As String() = {"[投票情報].[処理ID]", Me.GetInteger(_voteInfos(0)("処理ID")).ToString()}
                    strWhereList.Add(strWhere)
                    strSQLVoteInfo = Me.getSqlUpdateVoteInfoText(strEditList, strWhereList,
                                                                    intElecID, _voteInfos(0)("UpdateTime"), _voteInfos(0)("UpdateUser"),
                                                                    preVoteCode, voteCode)
                    strWhereList.Remove(strWhere)
                End If

                If (Not isExistsVoteInfo) Then
                    ' The new 処理ID is one more than the highest existing one for this election,
                    ' cancelled rows included, or 0 when none exist. Rows with 処理ID 0 and 1 give
                    ' 2.
                    Dim intElecOpe As Integer = Integer.MinValue
                    Dim _rowExists() As DataRow = DataVoteInfo.Select("[選挙ID]=" & intElecID.ToString(), "[処理ID] DESC")
                    If (_rowExists.Length > 0) Then
                        intElecOpe = Me.GetInteger(_rowExists(0)("処理ID"))
                    End If

                    If (intElecOpe = Integer.MinValue) Then
                        intElecOpe = 0
                    Else
                        intElecOpe = intElecOpe + 1
                    End If

                    strSQLVoteInfo = Me.getSqlInsertVoteInfoText(strEditList, intElecID, intElecOpe,
                                                                    preVoteCode, voteCode)
                    _rowExists = Nothing

                End If

                ' Each transaction's command runs the same text. Exactly one affected row is
                ' required. On an UPDATE, zero rows means the key, 処理ID, 取消日時 or UpdateUser no
                ' longer match, so the row changed since it was loaded.
                For intLoopSub = 0 To objTrans.Length - 1
                    comUpdate(intLoopSub).CommandText = strSQLVoteInfo
                    Dim intUpdRecords As Integer = comUpdate(intLoopSub).ExecuteNonQuery()

                    isSuccess = (intUpdRecords = 1)
                    If (Not isSuccess) Then
                        If (isExistsVoteInfo And intUpdRecords < 1) Then
                            Me.ShowErrorBox(AppGlobal.User, "指定された選挙の投票状態が変更されている可能性があります。↓再検索を行って状態を確認してください。", Nothing,
                                                comUpdate(intLoopSub).CommandText)
                        Else
                            Me.ShowErrorBox(AppGlobal.User, "投票状態を更新できませんでした。", Nothing, comUpdate(intLoopSub))
                        End If
                        Exit For
                    End If
                Next

                ' The first failed election ends the whole loop. Later elections are not tried,
                ' and the rollback below also undoes the earlier ones.
                If (Not isSuccess) Then
                    Exit For
                End If

                ' The field and value lists are built only for the Jet database kinds, so only
                ' those elections are queued for the in-memory copy after commit.
                If (Not voteCode Is Nothing And Not preVoteCode Is Nothing) Then
                    intElectionID.Add(intElecID)
                    strSetFields.Add(preVoteCode)
                    objSetValues.Add(voteCode)
                End If
            Next

        Catch excApp As MessageDialogErrorException
            ' The message depends on whether the election being processed at the time had an
            ' existing row.
            If (Not isExistsVoteInfo) Then
                Me.ShowErrorBox(AppGlobal.User, "指定された選挙の投票状態が変更されている可能性があります。↓再検索を行って状態を確認してください。", excApp, strSQLVoteInfo)
            Else
                Me.ShowErrorBox(AppGlobal.User, "情報の更新中にエラーが発生しました。", excApp, strSQLVoteInfo)
            End If

            isSuccess = False

        Catch excSys As Exception
            If (Not isExistsVoteInfo) Then
                Me.ShowErrorBox(AppGlobal.User, "指定された選挙の投票状態が変更されている可能性があります。↓再検索を行って状態を確認してください。", excSys, strSQLVoteInfo)
            Else
                Me.ShowErrorBox(AppGlobal.User, "更新中にエラーが発生しました。", excSys, strSQLVoteInfo)
            End If

            isSuccess = False

        End Try
        ' Every transaction is committed when all statements succeeded, otherwise each one is
        ' rolled back. An exception during this step is reported and makes the result False.
        Try

            If (Not objTrans Is Nothing) Then
                For intLoop = 0 To objTrans.Length - 1
                    If (isSuccess) Then
                        objTrans(intLoop).Commit()
                    Else
                        objTrans(intLoop).Rollback()
                    End If
                Next
            End If

        Catch excTrans As Exception
            Me.ShowErrorBox(AppGlobal.User, "更新処理中にエラーが発生しました。", excTrans)
            isSuccess = False
        End Try

        ' Cleanup runs whatever the outcome: close the connection, then dispose commands and
        ' transactions.
        If (AppGlobal.DB.IsOpened()) Then
            AppGlobal.DB.CloseConnection(False)
        End If

        If (Not comUpdate Is Nothing) Then
            For intLoop = 0 To comUpdate.Length - 1
                comUpdate(intLoop).Dispose()
                comUpdate(intLoop) = Nothing
            Next
            comUpdate = Nothing
        End If
        If (Not objTrans Is Nothing) Then
            For intLoop = 0 To objTrans.Length - 1
                objTrans(intLoop).Dispose()
                objTrans(intLoop) = Nothing
            Next
            objTrans = Nothing
        End If
        ' The in-memory copy runs only after a successful commit, so DataVoteInfo never shows
        ' values that were rolled back.
        If (isSuccess) Then
            mSavedLocalVoterInfo = acceptUpdateDataLocalSave(intElectionID, strSetFields, objSetValues)
        End If

        ' Each entry is itself an ArrayList from the SQL builders and is cleared before the outer
        ' lists are dropped.
        For intLoop = 0 To strSetFields.Count - 1
            CType(strSetFields.Item(intLoop), ArrayList).Clear()
            CType(objSetValues.Item(intLoop), ArrayList).Clear()
            strSetFields(intLoop) = Nothing
            objSetValues(intLoop) = Nothing
        Next
        intElectionID.Clear()
        strSetFields.Clear()
        objSetValues.Clear()
        intElectionID = Nothing
        strSetFields = Nothing
        objSetValues = Nothing

        Return isSuccess
    End Function
    ''' <summary>
    ''' Copies committed values into DataVoteInfo, one election at a time. It finds that election's
    ''' first row with no 取消日時, or appends a blank row when there is none. It writes each field by
    ''' name, then calls AcceptChanges so the row is not pending as a change. It returns False for
    ''' an empty ID list (every non-Jet database) or on any exception, leaving elections processed
    ''' before the error already changed.
    ''' </summary>
    Private Function acceptUpdateDataLocalSave(ByRef intIDList As ArrayList,
                                                    ByRef strFieldsList As ArrayList, ByRef objValuesList As ArrayList) As Boolean
        If (intIDList.Count < 1) Then
            Return False
        End If

        Dim isSuccess As Boolean = True
        Dim intID As Integer,
            intLoop As Integer,
            intRow As Integer,
            intColumn As Integer

        Dim strFields As ArrayList,
            objValues As ArrayList
        Try
            For intLoop = 0 To intIDList.Count - 1
                intID = CInt(intIDList(intLoop))

                ' intColumn walks row indexes here. Integer.MinValue marks "no current row found".
                intRow = Integer.MinValue
                For intColumn = 0 To Me.DataVoteInfo.Rows.Count - 1
                    If (IsDBNull(Me.DataVoteInfo.Rows(intColumn)("取消日時")) AndAlso
                            CInt(Me.DataVoteInfo.Rows(intColumn)("選挙ID")) = intID) Then
                        intRow = intColumn
                        Exit For
                    End If
                Next
                If (intRow < 0) Then
                    ' A newly inserted election has no local row yet. The new row is filled
                    ' entirely from the field list, which includes the key columns and 取消日時 from
                    ' the SQL builders.
                    Me.DataVoteInfo.Rows.Add(Me.DataVoteInfo.NewRow())
                    intRow = Me.DataVoteInfo.Rows.Count - 1
                End If

                strFields = CType(strFieldsList(intLoop), ArrayList)
                objValues = CType(objValuesList(intLoop), ArrayList)

                Me.DataVoteInfo.Rows(intRow).BeginEdit()
                For intColumn = 0 To strFields.Count - 1
                    Me.DataVoteInfo.Rows(intRow).Item(CStr(strFields(intColumn))) = objValues(intColumn)
                Next

                Me.DataVoteInfo.Rows(intRow).EndEdit()
                ' Marks the copy as unchanged, so it is not mistaken for a pending edit of the
                ' loaded data.
                Me.DataVoteInfo.Rows(intRow).AcceptChanges()
                ' Runs after every election so name columns derived from the changed values stay
                ' current.
                Me.GetVoterVoteInfoSetNameColumns(DataVoteInfo, False)
            Next

        Catch excSys As Exception
            isSuccess = False
        End Try

        Return isSuccess
    End Function

    ''' <summary>
    ''' Returns False for any arguments.
    ''' </summary>
    Protected Function ActionPrintHomeAddressLabel(ByRef strHomeCode As String,
                                                       ByRef bolNotAction As Boolean, ByRef bolAskPrint As Boolean,
                                                       ByRef wHomeData As String()) As Boolean

        Return False

    End Function

    ''' <summary>
    ''' An address counts as usable when the zip or either address line is longer than three
    ''' characters. For example, zip "123" alone is not enough, while address1 "abcd" is. The
    ''' parameters are ByRef, so Nothing arguments are replaced with empty strings in the caller's
    ''' variables too.
    ''' </summary>
    Private Function actionPrintSendAddress_IsAddressUse(ByRef strZip As String, ByRef strAddress1 As String, ByRef strAddress2 As String) As Boolean
        Dim isUse As Boolean = False

        If (strZip Is Nothing) Then strZip = String.Empty
        If (strAddress1 Is Nothing) Then strAddress1 = String.Empty
        If (strAddress2 Is Nothing) Then strAddress2 = String.Empty

        isUse = (strZip.Length > 3)
        If (Not isUse) Then isUse = (strAddress1.Length > 3)
        If (Not isUse) Then isUse = (strAddress2.Length > 3)

        Return isUse
    End Function
    ''' <summary>
    ''' Shows the print confirmation question only when bolAskPrint is True.
    ''' </summary>
    Protected Sub ActionPrintTicket(ByRef bolAskPrint As Boolean)

        If (bolAskPrint) Then
            If (Not AppGlobal.Msg.Show(Me, MessageID.PRINTQUS実行入場券)) Then
            End If
        End If

    End Sub
    ''' <summary>
    ''' True only when every checked election's IsDateReachAge result for the accept day equals
    ''' isReachAge. The first election that disagrees returns False. A Nothing list checks all
    ''' elections; otherwise only in-range listed indexes are checked. An empty list or an empty
    ''' ElectionState returns True.
    ''' </summary>
    Protected Function CheckReachAge(ByRef intIndexList As ArrayList,
                                         ByRef datAcceptDay As Date, ByRef isReachAge As Boolean) As Boolean
        ' The accept day is converted once to the integer form that IsDateReachAge takes.
        Dim intDay As Integer = DateToInteger(datAcceptDay)
        Dim bolNotReachAge As Boolean = (Not isReachAge)

        If (intIndexList Is Nothing) Then
            For intLoop As Integer = 0 To ElectionState.Length - 1
                If (ElectionState(intLoop).IsDateReachAge(intDay) = bolNotReachAge) Then
                    Return False
                End If
            Next
        Else
            Dim intLoop As Integer, intIndex As Integer
            For intLoop = 0 To intIndexList.Count - 1

                intIndex = CInt(intIndexList.Item(intLoop))
                If (Not (intIndex < 0 Or intIndex >= ElectionState.Length)) Then

                    If (ElectionState(intIndex).IsDateReachAge(intDay) = bolNotReachAge) Then
                        Return False
                    End If
                End If
            Next
        End If

        Return True
    End Function

    ''' <summary>
    ''' True when no election is enabled, including for an empty array. The first enabled election
    ''' returns False.
    ''' </summary>
    Protected Function checkAllElectionDisenabled(ByRef staElections As FormBasisAcceptBase.InfoElectionState()) As Boolean
        For intLoop As Integer = 0 To staElections.Length - 1
            If (staElections(intLoop).IsElectionEnabled) Then
                Return False
            End If
        Next

        Return True
    End Function

    ''' <summary>
    ''' Resets all per-voter search state. After this ElectionState is Nothing, so index-based
    ''' methods such as AcceptUpdateData and CheckReachAge throw until a new search fills it again.
    ''' </summary>
    Protected Overridable Sub DisposeSearchData()

        If (DataChanges Is Nothing = False) Then
            DataChanges.Dispose()
        End If

        If (DataTicket Is Nothing = False) Then
            DataTicket.Dispose()
        End If

        If (DataVoteInfo Is Nothing = False) Then
            DataVoteInfo.Dispose()
        End If

        DataVoter = Nothing
        DataChanges = Nothing
        DataTicket = Nothing
        DataVoteInfo = Nothing
        VoterFamilyCode = Long.MinValue
        Me.VoterFamilyBarCode = String.Empty
        VoterState = Nothing
        ElectionState = Nothing
    End Sub

    ''' <summary>
    ''' Overridable hook run after acceptance; the base does nothing.
    ''' </summary>
    Protected Overridable Sub DoAcceptAfter(ByRef bolAccept As Boolean, ByRef bolPrintLabel As Boolean)
        'ここには書かない
    End Sub

    ''' <summary>
    ''' The empty vote code makes the other overload skip the [投票状態] condition.
    ''' </summary>
    Protected Function GetVoteInfoForAcceptDefault(ByRef strAcceptKind As String,
                                                       ByRef datVoter As DataRow, ByRef datVoteInfo As DataTable) As DataRow()

        Return GetVoteInfoForAcceptDefault(strAcceptKind, String.Empty, datVoter, datVoteInfo)
    End Function
    ''' <summary>
    ''' Builds a DataTable.Select filter for uncancelled rows with the voter's 執行日 and 名簿区分. An
    ''' accept kind starting with '1' or '5' matches [受付区分]&gt;='10'; any other kind must match
    ''' exactly, so "02" gives "[受付区分]='02'". A non-empty strVoteCode also restricts [投票状態]. Errors
    ''' inside the Try are shown and return Nothing, while no match returns an empty array.
    ''' </summary>
    Protected Function GetVoteInfoForAcceptDefault(ByRef strAcceptKind As String, ByRef strVoteCode As String,
                                                    ByRef datVoter As DataRow, ByRef datVoteInfo As DataTable) As DataRow()

        Dim datResult() As DataRow = Nothing

        ' These two reads are outside the Try, so a voter row lacking 執行日 or 名簿区分 throws to the
        ' caller instead of returning Nothing.
        Dim dtExec As Date = Me.GetDate(datVoter.Item("執行日"))
        Dim strListKind As String = Me.GetString(datVoter.Item("名簿区分"))

        Try
            Dim strFilter As String
            strFilter = "[執行日]=" & GetSqlDayValue(dtExec) & " AND [取消日時] IS NULL"
            strFilter = strFilter & " AND [名簿区分]='" & strListKind & "'"
            ' An empty strAcceptKind throws on the (0) index here; the Catch turns that into an
            ' error box and a Nothing result.
            If (strAcceptKind(0) = "1"c Or strAcceptKind(0) = "5"c) Then
                strFilter = strFilter & " AND [受付区分]>='" & "10" & "'"
            Else
                strFilter = strFilter & " AND [受付区分]='" & strAcceptKind & "'"
            End If

            If (strVoteCode.Length > 0) Then
                strFilter = strFilter & " AND [投票状態]='" & strVoteCode & "'"
            End If
            datResult = datVoteInfo.Select(strFilter)

        Catch excSys As Exception
            Me.ShowErrorBox(AppGlobal.User, "投票情報の確認中にエラーが発生しました。", excSys)
            datResult = Nothing

        End Try

        Return datResult
    End Function


    ''' <summary>
    ''' KeyExecuteDay, when set, wins over AppGlobal.Election.OnlyExecuteDay, which in turn wins
    ''' over today. Comparing a Date with Nothing tests against the default Date value.
    ''' </summary>
    Protected Sub ShowBallotDeliveryCount()
        Dim datCurDay As Date = NowDateTime.Date
        If (AppGlobal.Election.OnlyExecuteDay <> Nothing) Then
            datCurDay = AppGlobal.Election.OnlyExecuteDay
        End If
        If (KeyExecuteDay <> Nothing) Then datCurDay = KeyExecuteDay
    End Sub
    ''' <summary>
    ''' Overridable display hook; the base returns True without showing anything.
    ''' </summary>
    Protected Overridable Function ShowDataAccept(ByRef datVoter As DataRow, ByRef datChanges As DataTable, ByRef datVoteInfo As DataTable,
                                                     ByRef datTicket As DataTable,
                                                     ByRef staVoter As FormBasisAcceptBase.InfoVoterState,
                                                     ByRef staElections As FormBasisAcceptBase.InfoElectionState()) As Boolean
        Return True
    End Function

    Protected Sub SleepPrintAction()
        SleepPrintAction(1)
    End Sub
    ''' <summary>
    ''' A count below 1 is raised to 1.
    ''' </summary>
    Protected Sub SleepPrintAction(ByVal intLoopCount As Integer)
        If (intLoopCount < 1) Then intLoopCount = 1
    End Sub

    ''' <summary>
    ''' Sets str投票方法 to DEFAULT_投票方法, then takes the 投票方法 of the first row with accept kind FIX_受付区分
    ''' whose 投票状態 is one of the three FIX_投票状態 codes. No such row keeps the default and returns
    ''' True. A failed lookup (Nothing) or an error returns False, with the default or an earlier
    ''' assigned value left in place.
    ''' </summary>
    Protected Function GetDefaultAcceptCode(ByRef datVoter As DataRow, ByRef datVoteInfo As DataTable,
                                            ByRef str投票方法 As String) As Boolean

        Dim isSuccess As Boolean = True
        str投票方法 = DEFAULT_投票方法

        Dim _datVoteInfo() As DataRow = GetVoteInfoForAcceptDefault(FIX_受付区分, datVoter, datVoteInfo)
        isSuccess = Not _datVoteInfo Is Nothing

        If (isSuccess) Then
            Try
                Dim intLoop As Integer
                Dim strVoteCode As String
                For intLoop = 0 To _datVoteInfo.Length - 1
                    strVoteCode = GetString(_datVoteInfo(intLoop)("投票状態"))
                    If (strVoteCode.Equals(FIX_投票状態_用紙交付) Or
                            strVoteCode.Equals(FIX_投票状態_名簿対照) Or
                            strVoteCode.Equals(FIX_投票状態_投票拒否)) Then
                        str投票方法 = GetString(_datVoteInfo(intLoop)("投票方法"))
                        Exit For
                    End If
                Next

            Catch excSys As Exception
                Me.ShowErrorBox(AppGlobal.User, "検索結果の表示中にエラーが発生しました。", excSys)
                isSuccess = False

            End Try
        End If

        Return isSuccess
    End Function


    ''' <summary>
    ''' bolMemo is True when the voter's メモ is not blank after trimming. Any error shows a message,
    ''' sets bolMemo False and returns False.
    ''' </summary>
    Private Function checkHaveMemo(ByRef datVoter As DataRow, ByRef bolMemo As Boolean) As Boolean
        Dim isSuccess As Boolean = True

        Try
            bolMemo = Not String.IsNullOrEmpty(Me.GetString(datVoter.Item("メモ")).Trim())

        Catch excSys As Exception
            Me.ShowErrorBox(AppGlobal.User, "情報の確認中にエラーが発生しました。", excSys)
            isSuccess = False
            bolMemo = False
        End Try

        Return isSuccess
    End Function
    Private Sub defaultFunction()
    End Sub
    ''' <summary>
    ''' Returns the raw メモ text, or Nothing after showing an error.
    ''' </summary>
    Protected Function getMemoText(ByRef datVoter As DataRow) As String
        Dim strMemo As String = Nothing

        Try
            strMemo = Me.GetString(datVoter.Item("メモ"))
        Catch excSys As Exception
            Me.ShowErrorBox(AppGlobal.User, "情報の確認中にエラーが発生しました。", excSys)
            strMemo = Nothing
        End Try
        Return strMemo
    End Function


    ''' <summary>
    ''' Builds an INSERT for one election. It writes the fixed key columns, 処理ID and a NULL 取消日時,
    ''' then each strEditList pair, whose second element is a ready-formatted SQL literal inserted
    ''' verbatim, then the server's current time and user. For the Jet database kinds it also fills
    ''' strSetFields and objSetValues with the same columns and typed values for the local copy; for
    ''' other kinds both come back Nothing.
    ''' </summary>
    Private Function getSqlInsertVoteInfoText(ByRef strEditList As ArrayList,
                                                  ByRef intElectionID As Integer, ByRef intOperateID As Integer,
                                                  ByRef strSetFields As ArrayList, ByRef objSetValues As ArrayList) As String

        Dim IsReconstructFields As Boolean = False
        strSetFields = Nothing
        objSetValues = Nothing

        'Access用
        Select Case AppGlobal.DB.Kind
            Case DatabaseKind.MdbJet, DatabaseKind.MdbJetDouble
                strSetFields = New ArrayList()
                objSetValues = New ArrayList()
                IsReconstructFields = True
            Case Else

        End Select

        ' 取消日時 is always NULL on insert, which makes the new row the election's current one for
        ' the Select filters used elsewhere.
        Dim strFields As String = "INSERT INTO [投票情報]([個人番号],[名簿区分],[執行日],[選挙ID],[処理ID],[取消日時]"
        Dim strValues As String = " VALUES(" & KeyPersonNumber.ToString()
        strValues = strValues & "," & GetSqlStringValue(KeyListKindCode)
        strValues = strValues & "," & GetSqlDayValue(KeyExecuteDay)
        strValues = strValues & "," & intElectionID.ToString()
        strValues = strValues & "," & intOperateID.ToString()
        strValues = strValues & "," & "NULL"
        If (IsReconstructFields) Then
            strSetFields.Add("個人番号")
            objSetValues.Add(KeyPersonNumber)
            strSetFields.Add("名簿区分")
            objSetValues.Add(KeyListKindCode)
            strSetFields.Add("執行日")
            objSetValues.Add(KeyExecuteDay)
            strSetFields.Add("選挙ID")
            ' 選挙ID is stored locally as a Short, matching what getSqlSaveVoteInfoReconstructValue
            ' produces for that field.
            objSetValues.Add(CShort(intElectionID))
            strSetFields.Add("処理ID")
            objSetValues.Add(intOperateID)
            strSetFields.Add("取消日時")
            objSetValues.Add(System.DBNull.Value)
        End If

        Dim intLoop As Integer
        Dim strEdit As String()
        For intLoop = 0 To strEditList.Count - 1
            strEdit = CType(strEditList.Item(intLoop), String())
            strFields = strFields & ",[" & strEdit(0) & "]"
            strValues = strValues & "," & strEdit(1)


            ' Turns the SQL literal back into a typed value for the local row.
            If (IsReconstructFields) Then getSqlSaveVoteInfoReconstructValue(strEdit(0), strEdit(1), strSetFields, objSetValues)
        Next

        ' A server-side expression for the current time. Its text goes through the same
        ' reconstruction, which keeps it as raw text unless it reads as NULL, a number, a #date#
        ' or a quoted literal.
        Dim strSqlNow As String = AppGlobal.DB.GetServerNowSql()

        strFields = strFields & ",[UpdateTime],[UpdateUser])"
        strValues = strValues & "," & strSqlNow & "," & GetSqlStringValue(AppGlobal.User.UserID) & ");"

        If (IsReconstructFields) Then
            getSqlSaveVoteInfoReconstructValue("UpdateTime", strSqlNow, strSetFields, objSetValues)
            strSetFields.Add("UpdateUser")
            objSetValues.Add(AppGlobal.User.UserID)
        End If

        Return strFields & strValues
    End Function
    ''' <summary>
    ''' Builds an UPDATE for one election's current row. The SET clause comes from strEditList plus
    ''' UpdateTime and UpdateUser. The WHERE clause has the voter key, the election, any extra
    ''' strWhereList conditions, a NULL 取消日時 and the UpdateUser the row had when loaded. Zero
    ''' affected rows therefore means the row was cancelled or updated under another user in the
    ''' meantime. strEditList must hold at least one pair, because the UPDATE keyword is written
    ''' only with the first pair.
    ''' </summary>
    Private Function getSqlUpdateVoteInfoText(ByRef strEditList As ArrayList, ByRef strWhereList As ArrayList,
                                                  ByRef intElectionID As Integer,
                                                  ByRef objOldTime As Object, ByRef objOldUser As Object,
                                                  ByRef strSetFields As ArrayList, ByRef objSetValues As ArrayList) As String

        Dim IsReconstructFields As Boolean = False
        strSetFields = Nothing
        objSetValues = Nothing

        'Access用
        Select Case AppGlobal.DB.Kind
            Case DatabaseKind.MdbJet, DatabaseKind.MdbJetDouble
                strSetFields = New ArrayList()
                objSetValues = New ArrayList()
                IsReconstructFields = True
            Case Else

        End Select

        Dim strSet As String = Nothing

        Dim intLoop As Integer
        Dim strEdit As String()
        ' Each pair is (column name, SQL literal); the literal is used verbatim, so callers must
        ' quote strings and format dates themselves.
        For intLoop = 0 To strEditList.Count - 1
            strEdit = CType(strEditList.Item(intLoop), String())
            If (intLoop = 0) Then
                strSet = "UPDATE [投票情報] SET [" & strEdit(0) & "]=" & strEdit(1)
            Else
                strSet = strSet & ",[" & strEdit(0) & "]=" & strEdit(1)
            End If

            If (IsReconstructFields) Then getSqlSaveVoteInfoReconstructValue(strEdit(0), strEdit(1), strSetFields, objSetValues)
        Next

        Dim strSqlNow As String = AppGlobal.DB.GetServerNowSql()
        strSet = strSet & ",[UpdateTime]=" & strSqlNow
        strSet = strSet & ",[UpdateUser]=" & GetSqlStringValue(AppGlobal.User.UserID)
        If (IsReconstructFields) Then
            getSqlSaveVoteInfoReconstructValue("UpdateTime", strSqlNow, strSetFields, objSetValues)
            strSetFields.Add("UpdateUser")
            objSetValues.Add(AppGlobal.User.UserID)
        End If

        strSet = strSet & " WHERE [投票情報].[個人番号]=" & KeyPersonNumber.ToString()
        strSet = strSet & " AND [投票情報].[名簿区分]=" & GetSqlStringValue(KeyListKindCode)
        strSet = strSet & " AND [投票情報].[執行日]=" & GetSqlDayValue(KeyExecuteDay)
        strSet = strSet & " AND [投票情報].[選挙ID]=" & intElectionID.ToString()
        ' The key columns are added to the local field list so a row appended by
        ' acceptUpdateDataLocalSave still gets its key.
        If (IsReconstructFields) Then
            strSetFields.Add("個人番号")
            objSetValues.Add(KeyPersonNumber)
            strSetFields.Add("名簿区分")
            objSetValues.Add(KeyListKindCode)
            strSetFields.Add("執行日")
            objSetValues.Add(KeyExecuteDay)
            strSetFields.Add("選挙ID")
            objSetValues.Add(CShort(intElectionID))
        End If

        Dim strWhere() As String
        If Not strWhereList Is Nothing Then
            For intLoop = 0 To strWhereList.Count - 1
                strWhere = CType(strWhereList.Item(intLoop), String())
                ' A name containing a dot is taken as already qualified and used as given, as for
                ' the [投票情報].[処理ID] condition from AcceptUpdateData; other names are bracketed.
                ' For example {"[投票情報].[処理ID]","3"} adds " AND [投票情報].[処理ID]=3".
                If (strWhere(0).IndexOf("."c) >= 0) Then
                    strSet = strSet & " AND " & strWhere(0) & "=" & strWhere(1)
                Else
                    strSet = strSet & " AND [" & strWhere(0) & "]=" & strWhere(1)
                End If
            Next
        End If
        strSet = strSet & " AND [投票情報].[取消日時] IS NULL"
        ' DBNull needs IS NULL because "=NULL" never matches in SQL.
        strSet = strSet & " AND [投票情報].[UpdateUser]" & If(IsDBNull(objOldUser), " IS NULL", "=" & GetSqlStringValue(GetString(objOldUser)))
        strSet = strSet & ";"
        Return strSet
    End Function
    ''' <summary>
    ''' Converts a SQL literal back into a typed value and appends it with its field name. It first
    ''' strips matching outer parentheses repeatedly, so "((5))" becomes "(5)" and then "5". NULL
    ''' becomes DBNull. 個人番号, 選挙ID and 不在証明書発行 are parsed as Long, Short and Byte. #...# becomes a
    ''' Date, and '...' becomes a string with doubled quotes collapsed. Any other value becomes an
    ''' Integer if it parses, otherwise the raw text. An empty strSqlValue throws on the (0) index.
    ''' </summary>
    Private Sub getSqlSaveVoteInfoReconstructValue(ByRef strField As String, ByVal strSqlValue As String,
                                                       ByRef strFields As ArrayList, ByRef objValues As ArrayList)
        ' The Or evaluates both sides; either list being Nothing adds nothing.
        If (strFields Is Nothing Or objValues Is Nothing) Then Return

        strFields.Add(strField)

        Dim intChar As Integer
        ' chrFirst and chrLast are refreshed after each strip, so the date and quote tests below
        ' see the stripped text.
        Dim chrFirst As Char = strSqlValue(0),
            chrLast As Char = strSqlValue(strSqlValue.Length - 1)
        Do While (strSqlValue.Length > 2 AndAlso
                    chrFirst = "(" AndAlso chrLast = ")")

            strSqlValue = strSqlValue.Substring(1, strSqlValue.Length - 2)
            chrFirst = strSqlValue(0)
            chrLast = strSqlValue(strSqlValue.Length - 1)
        Loop

        If (strSqlValue.ToUpper().Equals("NULL")) Then
            objValues.Add(System.DBNull.Value)
            Return
        ElseIf (strField.Equals("個人番号")) Then
            ' When the typed parse fails, control falls through to the generic date, quote and
            ' integer rules instead of returning.
            Dim lngValue As Long = Long.MinValue
            If (AppGlobal.Format.TryParseLong(strSqlValue, lngValue)) Then
                objValues.Add(lngValue)
                Return
            End If

        ElseIf (strField.Equals("選挙ID")) Then
            Dim intValue As Integer = Integer.MinValue
            If (AppGlobal.Format.TryParseInteger(strSqlValue, intValue)) Then
                objValues.Add(CShort(intValue))
                Return
            End If
        ElseIf (strField.Equals("不在証明書発行")) Then
            ' CByte throws for values outside 0 to 255.
            Dim intValue As Integer = Integer.MinValue
            If (AppGlobal.Format.TryParseInteger(strSqlValue, intValue)) Then
                objValues.Add(CByte(intValue))
                Return
            End If
        End If

        '日付
        Dim _bolFindDate As Boolean = (strSqlValue.Length > 1 AndAlso
                                        chrFirst = "#" AndAlso chrLast = "#")
        ' A #...# literal is parsed without the hash marks; if the parse fails, the integer and
        ' raw-text fallbacks still apply.
        If (_bolFindDate) Then
            Dim datValue As Date = Nothing
            If (AppGlobal.Format.TryParseDate(strSqlValue.Substring(1, strSqlValue.Length - 2), datValue)) Then
                objValues.Add(datValue)
                Return
            End If
        ElseIf (strSqlValue.Length > 1 AndAlso
                chrFirst = "'" AndAlso chrLast = "'") Then
            Dim strValue As String = strSqlValue.Substring(1, strSqlValue.Length - 2)
            ' Quotes are doubled inside SQL strings, so "'a''b'" is stored as a'b.
            If (strValue.IndexOf("'") >= 0) Then
                strValue = strValue.Replace("''", "'")
            End If
            objValues.Add(strValue)
            Return
        End If

        ' Any other value becomes an Integer if it parses, otherwise the raw text, which keeps
        ' server expressions such as the current-time SQL as text.
        intChar = Integer.MinValue
        If (AppGlobal.Format.TryParseInteger(strSqlValue, intChar)) Then
            objValues.Add(intChar)
            Return
        End If
        objValues.Add(strSqlValue)
    End Sub

    Private Function hasRadioButtonFocused(ByRef rdoTarget As System.Web.UI.WebControls.RadioButton) As Boolean
        If (rdoTarget Is Nothing OrElse rdoTarget.Parent Is Nothing) Then Return False

        Dim cntCheck As System.Web.UI.Control
        For Each cntCheck In rdoTarget.Parent.Controls
            If (TypeOf (cntCheck) Is System.Web.UI.WebControls.RadioButton) AndAlso
               CType(cntCheck, System.Web.UI.WebControls.RadioButton).Enabled AndAlso
               cntCheck.Visible Then
            End If
        Next

        Return False
    End Function
    ''' <summary>
    ''' Shows or hides the input box and its caption together.
    ''' </summary>
    Protected Sub initializeNumberPanelPubPartsSet(ByRef bolVisible As Boolean,
                                                       ByRef txtInput As System.Web.UI.WebControls.TextBox,
                                                       ByRef lblCaption As System.Web.UI.WebControls.Label)

        txtInput.Visible = bolVisible
        lblCaption.Visible = bolVisible

    End Sub
    Protected Sub initializeNumberPanelSetNumberFont(ByRef lblCaption As System.Web.UI.WebControls.Label,
                                                        ByRef dblConvert As Double)
        If (lblCaption.Text Is Nothing) Then Return

    End Sub
    ''' <summary>
    ''' False unless PrintLabelForm is set; True when PrintLabel is set; otherwise False.
    ''' </summary>
    Private Function isChangePrintLabelEnable() As Boolean
        If (Not PrintLabelForm) Then Return False
        If (PrintLabel) Then Return True

        If (Not AppGlobal.Terminal Is Nothing AndAlso
            Not String.IsNullOrEmpty(LabelLayoutName)) Then

        End If

        Return False
    End Function
    Protected Function searchVoterShowMessage_GetVotedState(ByRef staVoter As InfoVoterState,
                                                                ByRef staElections As InfoElectionState(),
                                                                ByRef datVoteInfo As DataTable) As String

        Dim strResult As String = Nothing

        ' Not binds tighter than Or, so the operation checks are grouped inside the parentheses
        ' before AndAlso applies the voter check.
        If ((FormIndexOperate.Is投票受付(Index) Or FormIndexOperate.Is入場券再発行(Index) Or FormIndexOperate.Is不在返票以外(Index)) AndAlso
                staVoter.IsVoterEnabled) Then
            strResult = String.Empty

            Dim strListLine As String = String.Empty,
            intLoopElections As Integer,
            isMatchCancelNull As Boolean,
            datSelect() As DataRow

            Dim strValueBuf As String,
                datValueBuf1 As Date,
                datValueBuf2 As Date,
                strValueBuf2 As String
            Try
                For intLoopElections = 0 To staElections.Length - 1
                    strListLine = "[選挙ID]=" & staElections(intLoopElections).Election.ID.ToString()
                    strListLine = strListLine & " AND [取消日時] IS NULL"
                    ' Only the first uncancelled row per election is looked at.
                    datSelect = datVoteInfo.Select(strListLine)

                    isMatchCancelNull = False

                    If (datSelect.Length > 0) Then
                        Select Case staElections(intLoopElections).VoteState
                            Case VoteStateKind.期日前, VoteStateKind.当日
                                ' 期日前 and 当日 count as done only when 投票結果 equals FIX_投票結果.
                                isMatchCancelNull = Me.GetString(datSelect(0)("投票結果")).Equals(FIX_投票結果)

                            Case VoteStateKind.交付

                                ' Reads as (Not Is不在受理) Or Is不在受理交付不要: the issued check runs on
                                ' every form except 不在受理, and also on 不在受理交付不要. A row without 投票結果
                                ' counts when 不在交付日 is set and 不在受理日 is not. Dates equal to the
                                ' default Date count as unset.
                                If (Not FormIndexOperate.Is不在受理(Index) Or FormIndexOperate.Is不在受理交付不要(Index)) Then
                                    Select Case staElections(intLoopElections).AcceptKind
                                        Case CODE_受付区分_施設, CODE_受付区分_滞在地, CODE_受付区分_在宅郵便,
                                             CODE_受付区分_国外,
                                             CODE_受付区分_船員_船舶内_名簿登録地, CODE_受付区分_船員_船舶内_指定港
                                            strValueBuf = Me.GetString(datSelect(0)("投票結果"))
                                            If (String.IsNullOrEmpty(strValueBuf)) Then
                                                datValueBuf1 = Me.GetDate(datSelect(0)("不在交付日"))
                                                isMatchCancelNull = Not datValueBuf1 = Nothing
                                                datValueBuf1 = Me.GetDate(datSelect(0)("不在受理日"))
                                                isMatchCancelNull = isMatchCancelNull And datValueBuf1 = Nothing
                                            End If
                                    End Select
                                End If

                            Case VoteStateKind.受理
                                If (Not FormIndexOperate.Is不在受理(Index)) Then
                                    ' For these kinds an accepted row without 投票結果 counts when
                                    ' both 不在交付日 and 不在受理日 are set.
                                    Select Case staElections(intLoopElections).AcceptKind
                                        Case CODE_受付区分_名簿登録地, CODE_受付区分_施設, CODE_受付区分_滞在地, CODE_受付区分_在宅郵便,
                                             CODE_受付区分_国外,
                                             CODE_受付区分_船員_船舶内_名簿登録地, CODE_受付区分_船員_船舶内_指定港
                                            strValueBuf = Me.GetString(datSelect(0)("投票結果"))
                                            If (String.IsNullOrEmpty(strValueBuf)) Then
                                                datValueBuf1 = Me.GetDate(datSelect(0)("不在交付日"))
                                                isMatchCancelNull = Not datValueBuf1 = Nothing
                                                datValueBuf1 = Me.GetDate(datSelect(0)("不在受理日"))
                                                isMatchCancelNull = isMatchCancelNull And Not datValueBuf1 = Nothing
                                            End If

                                        ' These kinds count as accepted with no 不在交付日 and a set
                                        ' 不在受理日.
                                        Case CODE_受付区分_南極, CODE_受付区分_船員_指定港, CODE_受付区分_船員_洋上
                                            strValueBuf = Me.GetString(datSelect(0)("投票結果"))
                                            If (String.IsNullOrEmpty(strValueBuf)) Then
                                                datValueBuf1 = Me.GetDate(datSelect(0)("不在交付日"))
                                                isMatchCancelNull = datValueBuf1 = Nothing
                                                datValueBuf1 = Me.GetDate(datSelect(0)("不在受理日"))
                                                isMatchCancelNull = isMatchCancelNull And Not datValueBuf1 = Nothing

                                            End If
                                    End Select
                                End If

                        End Select
                    End If

                    ' For a row that counted, this picks the date, processing time and place
                    ' columns that belong to its VoteState.
                    If (isMatchCancelNull) Then
                        datValueBuf1 = Nothing
                        datValueBuf2 = Nothing
                        strValueBuf2 = String.Empty
                        Select Case staElections(intLoopElections).VoteState
                            Case VoteStateKind.期日前, VoteStateKind.当日
                                datValueBuf1 = Me.GetDate(datSelect(0)("投票日"))
                                datValueBuf2 = Me.GetDate(datSelect(0)("投票処理日時"))
                                strValueBuf2 = Me.GetString(datSelect(0)("投票場所"))

                            Case VoteStateKind.交付
                                datValueBuf1 = Me.GetDate(datSelect(0)("不在交付日"))
                                datValueBuf2 = Me.GetDate(datSelect(0)("不在交付処理日時"))
                                strValueBuf2 = Me.GetString(datSelect(0)("不在交付場所"))

                            Case VoteStateKind.受理
                                datValueBuf1 = Me.GetDate(datSelect(0)("不在受理日"))
                                datValueBuf2 = Me.GetDate(datSelect(0)("不在受理処理日時"))
                                strValueBuf2 = Me.GetString(datSelect(0)("不在受理場所"))

                        End Select
                        strValueBuf = String.Empty
                        ' 当日 looks the place up as a polling place and every other state as an
                        ' accept place. An empty lookup falls back to the fixed labels below.
                        If (staElections(intLoopElections).VoteState = VoteStateKind.当日) Then
                            strValueBuf = MstConstituency.GetPollsName(strValueBuf2)
                        Else
                            strValueBuf = MstConstituency.GetAcceptName(strValueBuf2)
                        End If
                        If (String.IsNullOrEmpty(strValueBuf)) Then
                            Select Case staElections(intLoopElections).VoteState
                                Case VoteStateKind.期日前
                                    strValueBuf = "期日前投票"
                                Case VoteStateKind.当日
                                    strValueBuf = "当日投票"
                                Case VoteStateKind.交付, VoteStateKind.受理
                                    Select Case staElections(intLoopElections).AcceptKind
                                        Case CODE_受付区分_名簿登録地
                                            strValueBuf = "不在者投票"
                                        Case CODE_受付区分_施設
                                            strValueBuf = "不在者[指定施設投票]の受付"
                                        Case CODE_受付区分_滞在地
                                            strValueBuf = "不在者[滞在地投票]の受付"
                                        Case CODE_受付区分_在宅郵便
                                            strValueBuf = "不在者[郵便投票]の受付"
                                        Case CODE_受付区分_国外
                                            strValueBuf = "不在者[国外投票]の受付"

                                        Case CODE_受付区分_南極
                                            strValueBuf = "不在者[南極投票]の受付"
                                        Case CODE_受付区分_船員_船舶内_名簿登録地
                                            strValueBuf = "不在者[船員投票（船舶内 名簿登録地）]の受付"
                                        Case CODE_受付区分_船員_船舶内_指定港
                                            strValueBuf = "不在者[船員投票（船舶内 指定港）]の受付"
                                        Case CODE_受付区分_船員_指定港
                                            strValueBuf = "不在者[船員投票（指定港）]の受付"
                                        Case CODE_受付区分_船員_洋上
                                            strValueBuf = "不在者[船員投票（洋上）]の受付"
                                    End Select
                            End Select
                        End If

                        strListLine = String.Empty
                        Select Case staElections(intLoopElections).VoteState
                            Case VoteStateKind.期日前
                                strListLine = "・<@選挙/>の期日前投票を↓　<@日時/><@場所/>の窓口において受付しました。"
                            Case VoteStateKind.当日
                                strListLine = "・<@選挙/>の当日投票を↓　<@日時/><@場所/>の窓口において受付しました。"
                            Case VoteStateKind.交付
                                Select Case staElections(intLoopElections).AcceptKind
                                    Case CODE_受付区分_名簿登録地
                                    Case CODE_受付区分_施設
                                        ' A 一括処理ID (batch ID) other than Integer.MinValue selects
                                        ' the wording for a batch, so GetInteger's
                                        ' Integer.MinValue result marks a single hand-over.
                                        Select Case Me.GetInteger(datSelect(0)("不在交付一括処理ID"))
                                            Case Integer.MinValue
                                                strListLine = "・<@選挙/>の不在者[指定施設投票]の用紙を↓　<@日時/><@場所/>において、↓　「<@施設/>」宛に交付しました。"
                                            Case Else
                                                strListLine = "・<@選挙/>の不在者[指定施設投票]の用紙を↓　<@日時/><@場所/>において、↓　「<@施設/>」宛の一括分に含めて、交付しました。"
                                        End Select
                                    Case CODE_受付区分_滞在地
                                        strListLine = "・<@選挙/>の不在者[滞在地投票]の用紙を↓　<@日時/><@場所/>において交付しました。"
                                    Case CODE_受付区分_在宅郵便
                                        strListLine = "・<@選挙/>の不在者[郵便投票]の用紙を↓　<@日時/><@場所/>において交付しました。"
                                    Case CODE_受付区分_国外
                                        strListLine = "・<@選挙/>の不在者[国外投票]の用紙を↓　<@日時/><@場所/>において交付しました。"
                                    Case CODE_受付区分_南極
                                        strListLine = "・<@選挙/>の不在者[南極投票]の用紙を↓　<@日時/><@場所/>において交付しました。"
                                    Case CODE_受付区分_船員_船舶内_名簿登録地
                                        strListLine = "・<@選挙/>の不在者[船員投票（船舶内 名簿登録地）]の用紙を↓　<@日時/><@場所/>において交付しました。"
                                    Case CODE_受付区分_船員_船舶内_指定港
                                        strListLine = "・<@選挙/>の不在者[船員投票（船舶内 指定港）]の用紙を↓　<@日時/><@場所/>において交付しました。"
                                End Select
                            Case VoteStateKind.受理
                                Select Case staElections(intLoopElections).AcceptKind
                                    Case CODE_受付区分_名簿登録地
                                        strListLine = "・<@選挙/>の不在者投票を↓　<@日時/><@場所/>の窓口において直接受理しました。"
                                    Case CODE_受付区分_施設
                                        Select Case Me.GetInteger(datSelect(0)("不在受理一括処理ID"))
                                            Case Integer.MinValue
                                                strListLine = "・<@選挙/>の不在者[指定施設投票]の用紙を↓　<@日時/><@場所/>において、↓　「<@施設/>」より受理しました。"
                                            Case Else
                                                strListLine = "・<@選挙/>の不在者[指定施設投票]の用紙を↓　<@日時/><@場所/>において、↓　「<@施設/>」よりの一括分に含めて、受理しました。"
                                        End Select
                                    Case CODE_受付区分_滞在地
                                        strListLine = "・<@選挙/>の不在者[滞在地投票]の用紙を↓　<@日時/><@場所/>において受理しました。"
                                    Case CODE_受付区分_在宅郵便
                                        strListLine = "・<@選挙/>の不在者[郵便投票]の用紙を↓　<@日時/><@場所/>において受理しました。"
                                    Case CODE_受付区分_国外
                                        strListLine = "・<@選挙/>の不在者[国外投票]の用紙を↓　<@日時/><@場所/>において受理しました。"
                                    Case CODE_受付区分_南極
                                        strListLine = "・<@選挙/>の不在者[南極投票]の用紙を↓　<@日時/><@場所/>において受理しました。"
                                    Case CODE_受付区分_船員_船舶内_名簿登録地
                                        strListLine = "・<@選挙/>の不在者[船員投票（船舶内 名簿登録地）]の用紙を↓　<@日時/><@場所/>において受理しました。"
                                    Case CODE_受付区分_船員_船舶内_指定港
                                        strListLine = "・<@選挙/>の不在者[船員投票（船舶内 指定港）]の用紙を↓　<@日時/><@場所/>において受理しました。"
                                    Case CODE_受付区分_船員_指定港
                                        strListLine = "・<@選挙/>の不在者[船員投票（指定港）]の用紙を↓　<@日時/><@場所/>において受理しました。"
                                    Case CODE_受付区分_船員_洋上
                                        strListLine = "・<@選挙/>の不在者[船員投票（洋上）]の用紙を↓　<@日時/><@場所/>において受理しました。"
                                End Select
                        End Select
                        If (Not String.IsNullOrEmpty(strListLine)) Then
                            strListLine = strListLine.Replace("<@選挙/>", staElections(intLoopElections).Election.Name)
                            ' The date-time part is filled only when both the day and the
                            ' processing time are set; otherwise the placeholder is removed.
                            If (datValueBuf1 <> Nothing And datValueBuf2 <> Nothing) Then
                                strListLine = strListLine.Replace("<@日時/>", AppGlobal.Format.ToJP(datValueBuf1, "gy年M月d日") & " " & AppGlobal.Format.ToJP(datValueBuf2, "H時m分s秒") & " ")
                            Else
                                strListLine = strListLine.Replace("<@日時/>", "")
                            End If
                            strListLine = strListLine.Replace("<@場所/>", strValueBuf)
                            strListLine = strListLine.Replace("<@施設/>", Me.GetString(datSelect(0)("不在施設番号T")))

                            strListLine = strListLine.Replace("↓　", "<br>")
                            ' Everything up to and including the first "・" is dropped, and the
                            ' text is placed after an empty span inside the list item.
                            strListLine = "<ul class=""inner""><li><span></span>" & strListLine.Substring(strListLine.IndexOf("・") + 1)
                            strListLine = strListLine + "</li></ul>"
                            strResult &= "↓" & strListLine
                        End If
                    End If
                Next

            Catch excSys As Exception
                Me.OnlyOutputError(AppGlobal.User, excSys.Message, excSys, String.Empty)
            End Try

        End If

        ' One more leading "↓" goes on the whole text, so a non-empty result starts with "↓↓".
        If (String.IsNullOrEmpty(strResult) = False) Then
            strResult = "↓" & strResult
        End If

        Return strResult
    End Function
    ''' <summary>
    ''' Shows the information message that no election can be accepted.
    ''' </summary>
    Protected Sub searchVoterShowMessage_ShowAllDisenabledMessage()
        AppGlobal.Msg.Show(Me, MessageID.SEARCHINF受付可能選挙なし)
    End Sub


    ''' <summary>
    ''' Sets focus among the target's sibling radio buttons that are enabled and visible. The
    ''' checked one wins; otherwise the first usable one in control order gets focus. Returns False
    ''' when the target or its parent is Nothing, or when no sibling is usable.
    ''' </summary>
    Private Function selectUsableRadioButton(ByRef rdoTarget As System.Web.UI.WebControls.RadioButton) As Boolean
        If (rdoTarget Is Nothing) OrElse (rdoTarget.Parent Is Nothing) Then Return False

        Dim cntFocus As System.Web.UI.Control = Nothing
        For Each cntCheck As System.Web.UI.Control In rdoTarget.Parent.Controls

            If (TypeOf (cntCheck) Is System.Web.UI.WebControls.RadioButton) AndAlso
               CType(cntCheck, System.Web.UI.WebControls.RadioButton).Enabled AndAlso
               cntCheck.Visible = True Then
                If (CType(cntCheck, System.Web.UI.WebControls.RadioButton).Checked) Then
                    cntCheck.Focus()
                    cntFocus = Nothing
                    Return True
                ElseIf (cntFocus Is Nothing) Then
                    ' The first usable but unchecked button is kept as the fallback if none is
                    ' checked.
                    cntFocus = cntCheck
                End If
            End If
        Next

        If (cntFocus IsNot Nothing) Then
            cntFocus.Focus()
            cntFocus = Nothing
            Return True
        End If

        Return False
    End Function
    Private Sub setStateControlKeyFocus()
        Dim bolUseTabFocus As Boolean = AppGlobal.System.AcceptUseTabFocus
        Dim bolUseEnterFocus As Boolean = AppGlobal.System.AcceptUseEnterFocus

        For Each cntSearch As System.Web.UI.Control In Me.Controls
        Next
    End Sub
    Protected Function showDataBackColor(ByRef staVoter As InfoVoterState,
                                             ByRef staElections As InfoElectionState()) As Boolean
        Dim isSuccess As Boolean = True
        Dim enumKind As ElectionKind = ElectionKind.NONE
        If staElections.Length > 0 Then
            enumKind = staElections(0).Election.KindCode
        End If


        Return isSuccess
    End Function

    Protected Sub showJournal(ByRef bolVisible As Boolean)

        If (Not bolVisible) Then Return

        If (bolVisible) Then


        End If

    End Sub


    ''' <summary>
    ''' Appends one tab-separated entry: an empty strResult with name "Name" and value "x" gives a
    ''' tab followed by 【Name】x.
    ''' </summary>
    Protected Function traceActionLog_GetInputDataStringCreate(ByRef strResult As String,
                                                                   ByRef strName As String, ByRef strValue As String) As String
        Return strResult & vbTab & "【" & strName & "】" & strValue
    End Function
    ''' <summary>
    ''' Works out a caption and a display value for one input control. The caption comes from a
    ''' Label name control, with CRLF removed and trimmed. Radio buttons and check boxes log 選択 or
    ''' 未選択. Text boxes and labels log their text, or (未入力) when it is empty. A DropDownList matches
    ''' neither text test, so it always logs (未選択).
    ''' </summary>
    Protected Function traceActionLog_GetInputDataStringCreate(ByRef strResult As String,
                                                                   ByVal cntName As System.Web.UI.Control, ByVal cntValue As System.Web.UI.Control) As String
        Dim strName As String = String.Empty
        If (TypeOf (cntName) Is System.Web.UI.WebControls.Label) Then
            strName = CType(cntName, System.Web.UI.WebControls.Label).Text.Replace(vbCrLf, String.Empty).Trim()
        End If

        Dim strValue As String = String.Empty
        ' RadioButton is tested before CheckBox because RadioButton derives from CheckBox in
        ' System.Web.UI.WebControls, and the CheckBox test would otherwise catch it first.
        If (TypeOf (cntValue) Is System.Web.UI.WebControls.RadioButton) Then

            ' The caption element's ID is the ClientID with its first three characters replaced by
            ' "lbl", so "rdoWay1" looks up "lblWay1". Replace swaps every occurrence of that
            ' prefix text. A missing element leaves Nothing, and reading InnerText then throws.
            Dim _lblId As String = cntValue.ClientID.Replace(cntValue.ClientID.Substring(0, 3), "lbl")
            strName = (CType(Me.FindControl(_lblId), System.Web.UI.HtmlControls.HtmlGenericControl)).InnerText


            If (CType(cntValue, System.Web.UI.WebControls.RadioButton).Checked) Then
                strValue = "選択"
            Else
                strValue = "未選択"
            End If
        ElseIf (TypeOf (cntValue) Is System.Web.UI.WebControls.CheckBox) Then
            If (CType(cntValue, System.Web.UI.WebControls.CheckBox).Checked) Then
                strValue = "選択"
            Else
                strValue = "未選択"
            End If

        Else
            Dim strWork As String = String.Empty
            If (cntValue Is Nothing = False) Then
                If (TypeOf (cntValue) Is System.Web.UI.WebControls.TextBox) Then
                    strWork = CType(cntValue, System.Web.UI.WebControls.TextBox).Text
                ElseIf (TypeOf (cntValue) Is System.Web.UI.WebControls.Label) Then
                    strWork = CType(cntValue, System.Web.UI.WebControls.Label).Text
                End If
            End If

            If (String.IsNullOrEmpty(strWork)) Then
                If (TypeOf (cntValue) Is System.Web.UI.WebControls.DropDownList) Then
                    strValue = "(未選択)"
                Else
                    strValue = "(未入力)"
                End If
            Else
                strValue = strWork
            End If

        End If

        Return traceActionLog_GetInputDataStringCreate(strResult, strName, strValue)

    End Function

    ''' <summary>
    ''' Walks a control tree in order and appends one trace entry per visible TextBox, DropDownList,
    ''' RadioButton or CheckBox. An invisible control is skipped together with its children.
    ''' Containers recurse, passing the growing string through each call.
    ''' </summary>
    Protected Function traceActionLog_GetInputDataStringOnControl(ByRef cntTarget As System.Web.UI.Control,
                                                                      ByRef strResult As String) As String
        If (cntTarget.Visible = False) Then
            Return strResult
        End If

        If (TypeOf (cntTarget) Is System.Web.UI.WebControls.TextBox) Then
            Dim cntName As System.Web.UI.Control = Nothing
            If (cntTarget.Parent Is Nothing = False) Then
                ' The caption is the sibling Label with ID "lblH" plus the ClientID without its
                ' first three characters, so "txtName" looks up "lblHName". When it is missing,
                ' the caption is left empty.
                Dim cntBuf As System.Web.UI.Control = cntTarget.Parent.FindControl("lblH" & cntTarget.ClientID.Substring(3, cntTarget.ClientID.Length - 3))
                If cntBuf Is Nothing = False AndAlso TypeOf (cntBuf) Is System.Web.UI.WebControls.Label Then
                    cntName = cntBuf
                End If
            End If
            Return traceActionLog_GetInputDataStringCreate(strResult, cntName, cntTarget)

        ElseIf (TypeOf (cntTarget) Is System.Web.UI.WebControls.DropDownList) Then
            Dim cntName As System.Web.UI.Control = Nothing
            If (cntTarget.Parent Is Nothing = False) Then
                Dim cntBuf As System.Web.UI.Control = cntTarget.Parent.FindControl("lblH" & cntTarget.ClientID.Substring(3, cntTarget.ClientID.Length - 3))
                If cntBuf Is Nothing = False AndAlso TypeOf (cntBuf) Is System.Web.UI.WebControls.Label Then
                    cntName = cntBuf
                End If
            End If
            Return traceActionLog_GetInputDataStringCreate(strResult, cntName, cntTarget)

        ElseIf (TypeOf (cntTarget) Is System.Web.UI.WebControls.RadioButton) Then
            ' A radio button or check box serves as both name and value; the overload finds the
            ' radio button's caption itself.
            Return traceActionLog_GetInputDataStringCreate(strResult, cntTarget, cntTarget)

        ElseIf (TypeOf (cntTarget) Is System.Web.UI.WebControls.CheckBox) Then
            Return traceActionLog_GetInputDataStringCreate(strResult, cntTarget, cntTarget)

        Else

            Dim cntSearch As System.Web.UI.Control
            For Each cntSearch In cntTarget.Controls
                strResult = traceActionLog_GetInputDataStringOnControl(cntSearch, strResult)
            Next

        End If

        Return strResult
    End Function


    ''' <summary>
    ''' Validates the chosen voting method. When a method is given and AcceptNeedDeputy is on,
    ''' AcceptGetDeputy runs first. If it returns True, a deputy reason and at least one deputy name
    ''' are required. If it returns False (not the deputy method, or the prompt has just been
    ''' queued), the deputy fields are not checked, and any non-empty method passes. An empty method
    ''' always fails with a message.
    ''' </summary>
    Protected Function CheckVoteAcceptWay(ByRef strInputCode As String) As Boolean

        Dim strWayCode As String = strInputCode
        ' Nothing is treated as an empty method, so it fails the final check instead of throwing.
        If (strWayCode Is Nothing) Then strWayCode = String.Empty

        Dim _blnHasValue As Boolean
        If (strWayCode.Length > 0 And AppGlobal.System.AcceptNeedDeputy) Then
            ' Inside this If AcceptNeedDeputy is True, so bolShowConfirm is always False here and
            ' the deputy prompt opens without a confirmation step.
            If (Me.AcceptGetDeputy(Me, strWayCode, Not AppGlobal.System.AcceptNeedDeputy)) Then

                If (AppGlobal.System.AcceptNeedDeputy) Then
                    _blnHasValue = Not DeputyCode Is Nothing
                    If (_blnHasValue) Then _blnHasValue = DeputyCode.Length > 0
                    If (Not _blnHasValue) Then
                        AppGlobal.Msg.Show(Me, MessageID.ACCEPTINF項目未指定, "代理事由")
                        Return False
                    End If

                    ' One non-empty name in any DeputyName slot is enough.
                    _blnHasValue = False
                    For intLoop As Integer = 0 To DeputyName.Length - 1
                        If (Not DeputyName(intLoop) Is Nothing AndAlso
                            DeputyName(intLoop).Length > 0) Then

                            _blnHasValue = True
                            Exit For
                        End If
                    Next

                    If (Not _blnHasValue) Then
                        AppGlobal.Msg.Show(Me, MessageID.ACCEPTINF項目未指定, "代理補助者氏名")
                        Return False
                    End If
                End If
            End If
        End If

        If (strWayCode.Length < 1) Then
            AppGlobal.Msg.Show(Me, MessageID.ACCEPTINF項目未指定, "投票方法")
            Return False
        End If

        Return True

    End Function
    ''' <summary>
    ''' Checks that every selected in-range election is in an enabled state. The first disabled one
    ''' shows a message and returns False. Errors show a message and return False.
    ''' </summary>
    Protected Function CheckVoteAccept(ByRef intIndexList As ArrayList,
                                           ByRef bolCheckListBefore As Boolean, ByRef bolAcceptVoteBefore As Boolean) As Boolean

        ' Not binds tighter than And, so the check is skipped only when bolCheckListBefore is
        ' False and bolAcceptVoteBefore is True; (False, True) returns True at once, and (True,
        ' True) runs the loop.
        If (Not bolCheckListBefore And bolAcceptVoteBefore) Then Return True


        Dim isSuccess As Boolean = True

        Dim intLoop As Integer, intIndex As Integer

        Try
            For intLoop = 0 To intIndexList.Count - 1

                intIndex = CInt(intIndexList.Item(intLoop))

                ' Out-of-range indexes are skipped, as in the other index-list methods.
                If (Not (intIndex < 0 Or intIndex >= ElectionState.Length)) Then

                    If (Not ElectionState(intIndex).ShowEnabledState) Then
                        AppGlobal.Msg.Show(Me, MessageID.ACCEPTINF不可選挙選択, "受付")
                        Return False

                    ElseIf (Not isSuccess) Then
                        Exit For
                    End If
                End If
            Next

        Catch excApp As MessageDialogErrorException
            Me.ShowErrorBox(AppGlobal.User, "情報の確認中にエラーが発生しました。", excApp)
            isSuccess = False

        Catch excSys As Exception
            Me.ShowErrorBox(AppGlobal.User, "確認中にエラーが発生しました。", excSys)
            isSuccess = False

        End Try

        Return isSuccess

    End Function

End Class
