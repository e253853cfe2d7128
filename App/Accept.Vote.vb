Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports SolvebexModule

''' <summary>
''' SA0120 当日投票受付画面クラス
''' </summary>
''' <remarks></remarks>
Partial Public Class Accept

#Region " クラス変数定義 "

#End Region

#Region " 定数定義 "

#End Region

#Region " Pageイベント "

    ''' <summary>
    ''' 初期処理
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)

        ' Initialize runs before MyBase.OnLoad because the base call raises the page's Load event,
        ' so every Load handler sees the page already initialized.
        Me.Initialize() '初期処理

        MyBase.OnLoad(e)

        'フォーカス設定
        If Not Me.IsPostBack AndAlso Me.Session("SelectResult") Is Nothing Then
            ' Default search focus is set only on the first display and only when no selection
            ' result is waiting in the session; otherwise the re-search below decides what is
            ' shown.
            Me.SetDefaultSearchFocus()
        End If

        Me.SetJournalData()

        If Me.Session("SelectResult") IsNot Nothing Then
            Dim selectResult As Hashtable = Me.Session("SelectResult")

            ' A selection handed over in the session hashtable becomes the current voter key:
            ' person number, list kind code and execution day, parsed from their string forms.
            Me.KeyPersonNumber = Long.Parse(selectResult.Item("個人番号").ToString())
            Me.KeyListKindCode = selectResult.Item("名簿区分").ToString()
            Me.KeyExecuteDay = DateTime.Parse(selectResult.Item("執行日").ToString())

            ' Both saved search conditions are emptied before the re-search. As a result, the
            ' NODATA check further down sees empty strings and does not run a second search on the
            ' same load.
            Me.mCurrentSearchCondSqlWhere = String.Empty
            Me.mCurrentSearchCondSqlOrder = String.Empty

            SearchAgain(True, True, True)

            ' The entry is removed after use, so later postbacks do not reload the same voter.
            Me.Session.Remove("SelectResult")
        End If

        '投票入力の場合、前画面で検索していれば、検索しなおし
        If Me.State = FormAcceptStateKind.NODATA Then
            ' A re-search on NODATA happens only when voter data exists in the session and at
            ' least one saved condition (WHERE or ORDER) is non-empty; Nothing or empty strings
            ' skip it.
            If Session.Item("VoterData") IsNot Nothing Then
                If mCurrentSearchCondSqlWhere IsNot Nothing AndAlso mCurrentSearchCondSqlOrder IsNot Nothing Then
                    If mCurrentSearchCondSqlWhere.Length > 0 OrElse mCurrentSearchCondSqlOrder.Length > 0 Then  '前画面で検索している
                        SearchAgain(False, False, True)
                    End If
                End If
            End If
        End If

        ' The journal panel is shown on every load while mEnabledJournal is set, not only on the
        ' first request.
        If mEnabledJournal Then
            showJournal(True)
        End If

        If Not Page.IsPostBack Then
            ' The screen-open action is logged once per visit, because postbacks are excluded.
            traceActionLog("画面呼出", Nothing)
        End If

    End Sub

    ''' <summary>
    ''' 入力により受付可能これば受付ボタンを有効にする。
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Sub AcceptInputControl_Changed(ByVal sender As Object, ByVal e As EventArgs)
        ' Input changes matter only while a voter is displayed (DATA state); in any other state
        ' the accept button is left as it is.
        If Me.State <> FormAcceptStateKind.DATA Then
            Exit Sub
        End If

        Dim ctrl As WebControl = CType(sender, WebControl)
        ' Only a visible, enabled control re-evaluates the accept button, so hidden or disabled
        ' inputs cannot switch it on.
        If ctrl.Visible AndAlso ctrl.Enabled Then
            Me.buttonAcceptEnabled = Me.isCanAcceptButtonClick
        End If
    End Sub

    ''' <summary>
    ''' ボタン押下にログを残す。
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub Button_PreClick(ByVal sender As Object, ByVal e As EventArgs)
        ' The log label comes from the clicked control's text. Example: "<img src=x>当日<br />受付"
        ' loses "<br />", then everything up to the first ">" is cut, leaving "当日受付". With no ">",
        ' IndexOf gives -1, so Substring(0) keeps the whole text. Any other sender type logs only
        ' the suffix.
        Dim runPhase As String = String.Empty

        If TypeOf sender Is HtmlControls.HtmlAnchor Then
            runPhase = CType(sender, HtmlControls.HtmlAnchor).InnerText
            runPhase = runPhase.Replace("<br />", "")
            runPhase = runPhase.Substring(runPhase.IndexOf(">") + 1)
        ElseIf TypeOf sender Is WebControls.LinkButton Then
            runPhase = CType(sender, WebControls.LinkButton).Text
            runPhase = runPhase.Replace("<br />", "")
            runPhase = runPhase.Substring(runPhase.IndexOf(">") + 1)
        End If
        runPhase &= "(ボタンクリックによる処理実施)"
        traceActionLog(runPhase, e)
    End Sub

    ''' <summary>
    ''' フォーカスを失ったときに受付日のチェック
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub TxtAcceptCheckDay_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs)

        If Me.State <> FormAcceptStateKind.DATA Then
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' メモボタンのクリックイベント
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub LblMemo_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        ShowMemo()

    End Sub

#End Region

#Region " Methods "

    ''' <summary>
    ''' 受付処理
    ''' </summary>
    ''' <param name="bolAccept">"投票"(true)または"拒否"(false)</param>
    ''' <returns>処理成功(True)・失敗(False)</returns>
    ''' <remarks></remarks>
    Protected Overloads Overridable Function Accept(ByRef bolAccept As Boolean, ByRef bolPrintLabel As Boolean) As Boolean
        Dim blnReturn As Boolean = True

        Dim lstIndex As New ArrayList  '集計対象選挙リストインデックス

        ' When election selection is not required, lstIndex stays empty and the empty list is
        ' passed to the detail overload unchanged.
        Dim selectElectionCheck As Boolean = Me.acceptNeedSelectElection()
        If selectElectionCheck Then

            blnReturn = Me.acceptCheckSelectElection(lstIndex) '選択された選挙チェック

        End If

        ' This branch applies only when selection is required and the selection check passed but
        ' yielded no index. The message script's empty callback is replaced with one that focuses
        ' the textbox whose ID is stored in the session under SELECT_TEXTBOX_ID.
        If selectElectionCheck And blnReturn AndAlso lstIndex.Count < 1 Then

            '全てが回収済の場合Warning出す。

            '２２５０警告制御追加

            Dim strScript As String
            AppGlobal.Msg.Show(Me, MessageID.ACCEPTINF選挙未選択)
            strScript = AppGlobal.Msg.mMsgScript
            strScript = strScript.Replace("function(r) {}", "function(r) {" + "$('#" + Me.Session("SELECT_TEXTBOX_ID").ToString() + "')" & ".focus();" & "}")
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "ACCEPTINF_2250", strScript, True)
            blnReturn = False

        End If

        '受付処理制御用集計処理確認

        If blnReturn = True Then

            ' The detail overload performs validation, the database update and vote counting; its
            ' result decides whether accepted election IDs and the journal are recorded.
            blnReturn = Me.Accept(bolAccept, lstIndex, bolPrintLabel) '集計処理

        End If


        If blnReturn Then
            ' AcceptElectionID is rebuilt on each success rather than appended to, so it holds
            ' only the elections from this acceptance.
            If AcceptElectionID IsNot Nothing Then
                AcceptElectionID.Clear()
            Else
                AcceptElectionID = New ArrayList
            End If

            Dim intIndexNo As Integer
            Dim intIndex As Integer
            For intIndex = 0 To lstIndex.Count - 1
                intIndexNo = DirectCast(lstIndex.Item(intIndex), Integer)
                ' Indices outside ElectionState are skipped. Example: lstIndex {0, 2} with two
                ' elections adds only ElectionState(0).Election.ID.
                If intIndexNo >= 0 And intIndexNo < ElectionState.Length Then
                    AcceptElectionID.Add(ElectionState(intIndexNo).Election.ID)
                End If
            Next
        End If
        lstIndex.Clear()
        lstIndex = Nothing

        ' A journal line is written only on success and only when a journal form exists.
        If blnReturn And mFormJournal IsNot Nothing Then
            ''投票ジャーナルの実績を作成する
            Dim mAcceptText As String
            If bolAccept Then
                mAcceptText = ACCEPT_TEXT
            Else
                mAcceptText = "拒否"
            End If
            ''（改行が来たときの対応）
            mAcceptText = mAcceptText.Replace("\n", String.Empty)
            If mAcceptText.Length < 1 Then
                If bolAccept Then
                    mAcceptText = ACCEPT_TEXT
                Else
                    mAcceptText = "拒否"
                End If
            End If

            Dim NameKanji As String = String.Empty
            ' The name comes from the label when the textbox is hidden, so the journal uses
            ' whichever field is actually displayed.
            If txtNameKanji.Visible = False Then
                NameKanji = Me.lblNameKanji.Text
            Else
                NameKanji = Me.txtNameKanji.Text
            End If

            mFormJournal.AddItem(Me.KeyPersonNumber, Me.KeyListKindCode, Me.KeyExecuteDay, Me.NowDateTime, NameKanji, mAcceptText, Me.tblJournal, mLstJournalData, False)
            ' The updated journal list is stored back in the session under "JournalData".
            Me.Session.Item("JournalData") = mLstJournalData
        End If

        Return blnReturn
    End Function

    ''' <summary>
    ''' 投票（拒否）処理
    ''' </summary>
    ''' <param name="bolAccept">"投票"またはtrue"拒否"またはFalse</param>
    ''' <returns></returns>
    Protected Overloads Overridable Function Accept(ByRef bolAccept As Boolean, ByRef intIndexList As ArrayList, ByRef bolPrintLabel As Boolean) As Boolean

        'フォーカス設定のため
        Dim strFocused As String = "$('#" + Me.Session("SELECT_TEXTBOX_ID").ToString() + "').focus();"

        'スクリプト登録用
        Dim strScript As String = String.Empty

        ' Every early Return False below leaves the database untouched, because the only update
        ' call comes after all checks.
        Dim dteAcceptDay As Date    '受付年月日
        Dim strHostName As String
        Dim alSqlFieldList As ArrayList

        Dim blnTran As Boolean

        '拒否理由
        Dim rejectReasonCode As String = Nothing

        '名簿対照・投票チェックBox選択チェック
        If (mCheckListBefore = False And mAcceptVoteBefore = False) Then

            ' ２３０２警告制御追加
            AppGlobal.Msg.Show(Me, MessageID.ACCEPTINF当日不可端末)
            strScript = AppGlobal.Msg.mMsgScript
            strScript = strScript.Replace("function(r) {}", "function(r) {" + strFocused + "}")
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "ACCEPTINF_2302", strScript, True)

            Return False
        End If

        '受付日の取得
        dteAcceptDay = Me.AcceptGetDay(Me.txtAcceptDay, "受付日", True)
        ' AcceptGetDay reports failure with the default Date value. Whatever script
        ' AppGlobal.Msg.mMsgScript currently holds is registered with the focus callback spliced
        ' in.
        If dteAcceptDay = Nothing Then
            strScript = AppGlobal.Msg.mMsgScript
            strScript = strScript.Replace("function(r) {}", "function(r) {" + strFocused + "}")
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "ACCEPTINF_2250", strScript, True)
            Return False
        End If

        '年齢制限チェック
        If Not Me.CheckReachAge(intIndexList, dteAcceptDay, True) Then
            ' ２３０４警告制御追加
            AppGlobal.Msg.Show(Me, MessageID.ACCEPTINF当日不可選挙選択)
            strScript = AppGlobal.Msg.mMsgScript
            strScript = strScript.Replace("function(r) {}", "function(r) {" + strFocused + "}")
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "ACCEPTINF_2304", strScript, True)
            Return False
        End If

        '拒否の場合、拒否理由が入っているかチェックする
        If bolAccept = False Then
            '名簿対照を行なっていない選挙が選択されているかチェック
            If Me.mAcceptVoteBefore Then

                '拒否理由が入っているかチェックする
                Dim mReasonCode As New Hashtable  '拒否
                Dim jsSerializer As Script.Serialization.JavaScriptSerializer = New Script.Serialization.JavaScriptSerializer()
                ' The code-to-text map is serialized to JSON for the client prompt. Hashtable.Add
                ' throws if a code appears twice in Mst拒否理由コード.
                For intCnt As Integer = 0 To Mst拒否理由コード.Length - 1
                    mReasonCode.Add(Mst拒否理由コード(intCnt).Code, Mst拒否理由コード(intCnt).ItemText)
                Next

                Dim jsonREJECTLIST As String = jsSerializer.Serialize(mReasonCode)

                ' Without a reason cookie, or with it set to "false", the page does not reject
                ' yet. It asks for confirmation, and on "true" opens jPromptReject. The prompt
                ' callback keeps the chosen reason in cookies for 30 minutes and evaluates the
                ' href of #btn5.
                If Me.Request.Cookies(C_REJECTINFO) Is Nothing OrElse Me.Request.Cookies(C_REJECTINFO).Value.Equals("false") Then
                    AppGlobal.Msg.Show(Me, MessageID.ACCEPTQUS拒否実施)
                    strScript = AppGlobal.Msg.mMsgScript
                    strScript = strScript.Replace("function(r) {}", "function(r) {if (r == false) {" + "$('#" + Me.Session("SELECT_TEXTBOX_ID").ToString() + "').focus();}}")

                    ' The dialog option text between "background:" and "}, function(r)" is cut
                    ' from the message script and reused as the prompt's options.
                    Dim _indexS As Integer = strScript.IndexOf("background:")
                    Dim _indexE As Integer = strScript.IndexOf("}, function(r)")
                    Dim _option As String = strScript.Substring(_indexS, _indexE - _indexS)

                    'PromotRejectの起動スクリプト
                    Dim _openWindow As String = "jPromptReject(" & "'" & "当日投票受付｜当日投票システム" & "',"
                    _openWindow &= "'" & jsonREJECTLIST & "',"
                    _openWindow &= "{" & _option & "},"
                    _openWindow &= "function(rs){if(rs!==null&&rs>=0){var date=new Date();date.setTime(date.getTime()+(30*60*1000));Cookies.set('RejectInfo',true,{expires:date});"
                    _openWindow &= "Cookies.set('RejectValue',rs,{expires:date});eval($('#btn5').attr('href'))}else {return}});"

                    ' Truncating at the first "});" drops the callback's closing part. The
                    ' appended text adds a branch that opens the reject prompt when the answer is
                    ' true and closes the call again.
                    strScript = strScript.Substring(0, strScript.IndexOf("});"))
                    strScript = strScript & "if(r===true){" & _openWindow & "}else{return};});"

                    ScriptManager.RegisterStartupScript(Me, Me.GetType(), "ACCEPT_2054", strScript, True)
                    Return False
                Else
                    Dim _info As String = Me.Request.Cookies(C_REJECTINFO).Value
                    Dim _value As String = Me.Request.Cookies(C_REJECTVALUE).Value

                    ' When the cookie says "true" or is empty, the stored reason is taken and the
                    ' response cookie is reset to "false", so the next rejection prompts again.
                    ' Any other value leaves rejectReasonCode as Nothing, and the check below
                    ' stops processing.
                    If _info.Equals("true") OrElse _info.Equals(String.Empty) Then

                        Me.Response.Cookies(C_REJECTINFO).Value = "false"

                        rejectReasonCode = _value
                    End If
                End If
            Else
                ' ２３０３警告制御追加
                AppGlobal.Msg.Show(Me, MessageID.ACCEPTINF当日拒否不可端末)
                strScript = AppGlobal.Msg.mMsgScript
                strScript = strScript.Replace("function(r) {}", "function(r) {" + strFocused + "}")
                ScriptManager.RegisterStartupScript(Me, Me.GetType(), "ACCEPTINF_2303", strScript, True)
                Return False
            End If

        End If

        '投票方法
        Dim strVoteWay As String = Nothing
        ' The vote way is read only in list-check mode; an empty result aborts the acceptance.
        If mCheckListBefore Then '名簿対照処理
            strVoteWay = Me.getVoteWay(True)
            If strVoteWay.Length < 1 Then
                Return False
            End If
        End If

        '選んだ選挙区が全て反映済みかどうか照合
        If Not CheckVoteAccept(intIndexList, Me.mCheckListBefore, Me.mAcceptVoteBefore) Then
            Return False
        End If


        ' A rejection without a reason code ends here without any update.
        If Not bolAccept AndAlso rejectReasonCode Is Nothing Then
            '拒否理由が入力されていない
            Return False
        End If

        '投票立会人の取得
        Dim strWitness() As String = Nothing
        ' Witnesses are needed only when recording a vote; Nothing means they could not be
        ' obtained.
        If Me.mAcceptVoteBefore Then '投票処理
            strWitness = Me.AcceptGetWitness(Me)
            If strWitness Is Nothing Then
                Return False
            End If
        End If

        '更新用のリストは作成（実績テーブル登録用）
        alSqlFieldList = New ArrayList
        '処理区分
        alSqlFieldList.Add(New String() {"受付区分", Me.GetSqlStringValue("02")})
        '投票状態
        If Me.mAcceptVoteBefore Then
            ' Each list entry pairs a column name with a ready SQL literal. The status value
            ' depends on the mode and, in vote mode, on whether this is an accept or a reject.
            If bolAccept = True Then
                ' 投票済
                alSqlFieldList.Add(New String() {"投票状態", Me.GetSqlStringValue("7")})
            Else
                ' 拒否
                alSqlFieldList.Add(New String() {"投票状態", Me.GetSqlStringValue("5")})
            End If
        Else
            ' 投票用紙準備
            alSqlFieldList.Add(New String() {"投票状態", Me.GetSqlStringValue("10")})
        End If

        Try
            ' The terminal name is the reverse-DNS host name of the client address. If that lookup
            ' raises SocketException, the raw address is used instead; either way it is stored
            ' upper-cased.
            strHostName = System.Net.Dns.GetHostEntry(System.Web.HttpContext.Current.Request.ServerVariables("REMOTE_ADDR")).HostName
        Catch ex As System.Net.Sockets.SocketException
            strHostName = System.Web.HttpContext.Current.Request.ServerVariables("REMOTE_ADDR")
        End Try

        If Me.mCheckListBefore Then
            '名簿対照処理情報反映
            '名簿対照処理日時
            alSqlFieldList.Add(New String() {"名簿対照処理日時", AppGlobal.DB.GetServerNowSql()})
            '名簿対照処理端末
            alSqlFieldList.Add(New String() {"名簿対照処理端末", Me.GetSqlStringValue(strHostName.ToUpper())})
            '投票方法
            alSqlFieldList.Add(New String() {"投票方法", Me.GetSqlStringValue(strVoteWay)})
            ' For vote way "3", deputy fields are written only when DeputyCode is non-empty. For
            ' any other way they are explicitly set to NULL, clearing earlier values.
            If strVoteWay.Equals("3") Then
                If Not Me.DeputyCode Is Nothing AndAlso Me.DeputyCode.Length > 0 Then
                    '代理事由
                    alSqlFieldList.Add(New String() {"代理事由", Me.GetSqlStringValue(Me.DeputyCode)})
                    '代理補助者氏名１
                    alSqlFieldList.Add(New String() {"代理補助者氏名１", Me.GetSqlStringValue(Me.DeputyName(0))})
                    '代理補助者氏名2
                    alSqlFieldList.Add(New String() {"代理補助者氏名２", Me.GetSqlStringValue(Me.DeputyName(1))})
                End If
            Else
                '代理事由
                alSqlFieldList.Add(New String() {"代理事由", "NULL"})
                '代理補助者氏名１
                alSqlFieldList.Add(New String() {"代理補助者氏名１", "NULL"})
                '代理補助者氏名2
                alSqlFieldList.Add(New String() {"代理補助者氏名２", "NULL"})
            End If
        End If

        ' Recording a vote also sets every absentee-acceptance column to NULL, so the row keeps
        ' only the same-day vote.
        If Me.mAcceptVoteBefore Then
            '投票情報の反映
            '投票年月日（受付年月日）
            alSqlFieldList.Add(New String() {"投票日", Me.GetSqlDayValue(dteAcceptDay)})
            '投票結果
            alSqlFieldList.Add(New String() {"投票結果", Me.GetSqlStringValue("1")}) '投票済票
            '投票場所
            alSqlFieldList.Add(New String() {"投票場所", Me.GetSqlStringValue(Me.Session("UserPlaceCode").ToString())})
            '投票処理日時
            alSqlFieldList.Add(New String() {"投票処理日時", AppGlobal.DB.GetServerNowSql()})
            '投票処理端末
            alSqlFieldList.Add(New String() {"投票処理端末", Me.GetSqlStringValue(strHostName.ToUpper())})
            '投票立会人１
            alSqlFieldList.Add(New String() {"投票立会人１", Me.GetSqlStringValue(strWitness(0))})
            '投票立会人２
            alSqlFieldList.Add(New String() {"投票立会人２", Me.GetSqlStringValue(strWitness(1))})

            '拒否の場合
            If bolAccept = False Then
                '拒否理由
                alSqlFieldList.Add(New String() {"拒否理由", Me.GetSqlStringValue(rejectReasonCode)})
            End If
            '不在受理日
            alSqlFieldList.Add(New String() {"不在受理日", "NULL"})
            '不在受理方法
            alSqlFieldList.Add(New String() {"不在受理方法", "NULL"})
            '不在受理結果
            alSqlFieldList.Add(New String() {"不在受理結果", "NULL"})
            '不在受理場所
            alSqlFieldList.Add(New String() {"不在受理場所", "NULL"})
            '不在受理処理日時
            alSqlFieldList.Add(New String() {"不在受理処理日時", "NULL"})
            '不在受理処理端末
            alSqlFieldList.Add(New String() {"不在受理処理端末", "NULL"})

        End If

        '受付更新処理
        blnTran = Me.AcceptUpdateData(intIndexList, alSqlFieldList, New ArrayList)

        ' The field list is no longer needed after the update call, so it is cleared and released.
        alSqlFieldList.Clear()
        alSqlFieldList = Nothing

        '完了メッセージ
        If blnTran AndAlso AppGlobal.System.AcceptAfterMsg Then
            AppGlobal.Msg.Show(Me, MessageID.ACCEPTINF受付完了当日)
            Dim strScriptMsg As String = AppGlobal.Msg.SetAcceptAlertScript("", AppGlobal.Msg.mMsgScript, "")
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "ACCEPTINF_2002", strScriptMsg, True)
        End If

        If blnTran AndAlso Me.mAcceptVoteBefore Then

            ' After a successful vote, the witnesses are saved as defaults together with the
            ' acceptance day.
            Me.AcceptSaveDefaultWitness(strWitness, dteAcceptDay, False)

        End If


        ' Counters change only when counts (not rates) are shown. For each election index in the
        ' list, the male or female counter rises by one according to 性別 1 or 2; other values count
        ' nothing. Example: list {1} with 性別 2 makes mVoteCountF(1) one higher. Exit For stops at
        ' the first match, so a repeated index is counted once.
        If blnTran AndAlso AppGlobal.System.VoteNumRate = VoteViewKind.投票数 Then
            Dim VOTER_SEX As Integer = Me.GetInteger(DataVoter.Item("性別"))
            For IDX As Integer = 0 To Me.mVoteCountM.Length - 1
                For intIndex As Integer = 0 To intIndexList.Count - 1
                    If IDX = Me.GetInteger(intIndexList.Item(intIndex)) Then
                        Select Case VOTER_SEX
                            '男
                            Case 1
                                Me.mVoteCountM(IDX) = Me.mVoteCountM(IDX) + 1
                            '女
                            Case 2
                                Me.mVoteCountF(IDX) = Me.mVoteCountF(IDX) + 1
                        End Select
                        Exit For
                    End If
                Next
            Next
            ' SetVoteData is called with the counters just updated.
            Me.SetVoteData()

        End If

        Return blnTran
    End Function


#End Region

End Class
