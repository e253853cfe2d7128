' Cancels the vote acceptance of the elections ticked in the election grid, and also validates
' index selections, runs the accept button and resets the entry form. Cancel checks the form
' state, the selection and the rows in DataVoteInfo, then needs two requests: the first only shows
' a confirm dialog whose OK handler sets a CancelInfo cookie and replays btn9, and the second,
' seeing the cookie, writes the changes through AcceptUpdateData. Messages go through
' AppGlobal.Msg and reach the browser as ScriptManager startup scripts. ClearControls resets the
' shared form fields and per-person state.
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Public Class Accept

    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Returns True only when the cancellation was written; each failed check registers an alert
    ''' script and returns False, and the first confirmation request also returns False by design.
    ''' </summary>
    Protected Overridable Function Cancel() As Boolean

        Dim result As Boolean

        ' Only a form in the DATA state can cancel; Exit Function returns the function's default
        ' value, False.
        If Me.State <> FormAcceptStateKind.DATA Then
            result = False
            Exit Function
        End If

        Dim strScript As String = String.Empty

        '要素の選択を確認
        If Not acceptNeedSelectElection() Then
            ' Nothing has been changed yet at this point, so an early exit here leaves no partial
            ' update.
            AppGlobal.Msg.Show(Me, MessageID.ACCEPTINF取消不可画面)
            strScript = AppGlobal.Msg.SetAcceptAlertScript(String.Empty, AppGlobal.Msg.mMsgScript, "")
            ScriptManager.RegisterStartupScript(Me, Me.GetType, "ACCEPTINF_2600", strScript, True)
            result = False
            Exit Function
        End If

        '投票情報がない場合終了
        If DataVoteInfo.Rows.Count < 1 Then
            ' With no vote rows loaded there is nothing to cancel, whatever is ticked.
            AppGlobal.Msg.Show(Me, MessageID.ACCEPTINF取消投票未実行)
            strScript = AppGlobal.Msg.SetAcceptAlertScript(String.Empty, AppGlobal.Msg.mMsgScript, "")
            ScriptManager.RegisterStartupScript(Me, Me.GetType, "ACCEPTINF_2601", strScript, True)
            result = False
            Exit Function
        End If

        Dim bolResult As Boolean = True

        ' Parallel lists: the same position holds a grid row index and the 処理ID of that election's
        ' active vote row, and the restore step below relies on that pairing.
        Dim intIndexList As New ArrayList, intVoteProcessNumList As New ArrayList

        '選択した要素の処理IDを取得するため繰返し
        For intIndex As Integer = 0 To grdElectionList.Rows.Count - 1
            '選択されていない場合次へ
            If Not DirectCast(grdElectionList.Rows(intIndex).Cells(ElectionCol.選択).Controls(1), CheckBox).Checked Then
                ' The tick box is the second control in the 選択 cell; unticked rows are skipped.
                Continue For
            End If

            Dim strThisSql As String
            Dim drVoteInfo() As DataRow

            '選択した選挙の投票情報をDataRowオブジェクト配列へ設定
            Dim intElectID As Integer = ElectionState(intIndex).Election.ID
            ' Filter for this election's rows not yet cancelled, e.g. election ID 12 gives
            ' "[選挙ID]=12 AND [取消日時] IS NULL".
            strThisSql = "[選挙ID]=" & intElectID.ToString() & " AND [取消日時] IS NULL"
            Try
                drVoteInfo = DataVoteInfo.Select(strThisSql)
                '選択した選挙の投票情報がない場合エラー
                If drVoteInfo.Length < 1 Then
                    ' A ticked election with no active vote row (never voted or already cancelled)
                    ' fails the whole cancel.
                    AppGlobal.Msg.Show(Me, MessageID.ACCEPTINF不可選挙選択取消)
                    strScript = AppGlobal.Msg.SetAcceptAlertScript(String.Empty, AppGlobal.Msg.mMsgScript, "")
                    ScriptManager.RegisterStartupScript(Me, Me.GetType, "ACCEPTINF_2252", strScript, True)
                    bolResult = False
                End If

                ' When bolResult is already False the empty drVoteInfo is never indexed.
                ' CANCEL_ENABLED_投票状態 acts as an allow list: blank entries are ignored, and if
                ' every entry is blank the check is skipped; with {"1","2"} a row in state "3" is
                ' refused.
                If bolResult And Not CANCEL_ENABLED_投票状態 Is Nothing Then
                    Dim strVoteState As String = GetString(drVoteInfo(0)("投票状態"))
                    Dim bolUseVoteState As Boolean = False
                    Dim bolEnableVoteState As Boolean = False
                    For intState As Integer = 0 To CANCEL_ENABLED_投票状態.Length - 1
                        If Not String.IsNullOrEmpty(CANCEL_ENABLED_投票状態(intState)) Then
                            bolUseVoteState = True
                            If CANCEL_ENABLED_投票状態(intState).Equals(strVoteState) Then
                                bolEnableVoteState = True
                                Exit For
                            End If
                        End If
                    Next
                    If bolUseVoteState And Not bolEnableVoteState Then
                        AppGlobal.Msg.Show(Me, CANCEL_ENABLED_投票状態_MESSAGE)
                        strScript = AppGlobal.Msg.SetAcceptAlertScript(String.Empty, AppGlobal.Msg.mMsgScript, "")
                        ScriptManager.RegisterStartupScript(Me, Me.GetType, "ACCEPTINF_VOTE", strScript, True)
                        bolResult = False
                    End If
                End If

                If bolResult Then
                    '選択した要素のインデックスと処理IDの配列へ追加
                    intIndexList.Add(intIndex)
                    ' Only the first matching row's 処理ID is kept for the later restore lookup.
                    intVoteProcessNumList.Add(GetInteger(drVoteInfo(0)("処理ID")))
                End If

                drVoteInfo = Nothing
            Catch ex As Exception
                ' The error box is shown but bolResult is left unchanged, so the loop carries on
                ' with the next row.
                ShowErrorBox(AppGlobal.User, "投票情報の確認中にエラーが発生しました。", ex, strThisSql)
            End Try

            If Not bolResult Then
                ' The first refused election stops the scan; rows collected before it are not
                ' updated because bolResult is now False.
                Exit For
            End If
        Next

        '該当がない場合終了
        If bolResult AndAlso intIndexList.Count < 1 Then
            ' Reached only when every check passed but no row was ticked.
            AppGlobal.Msg.Show(Me, MessageID.ACCEPTINF選挙未選択)
            strScript = AppGlobal.Msg.SetAcceptAlertScript(String.Empty, AppGlobal.Msg.mMsgScript, "")
            ScriptManager.RegisterStartupScript(Me, Me.GetType, "ACCEPTINF_2250", strScript, True)
            bolResult = False
        End If

        If bolResult Then
            ' Cleared so the confirm script below is built from an empty message buffer.
            AppGlobal.Msg.mMsgScript = String.Empty
            Dim strSetting As String
            Dim strCookieValue As String
            '操作者確認待避画面への遷移が条件を満たしている場合、メッセージボックスの表示を行う
            If Me.Request.Cookies.Item(C_CANCELINFO) Is Nothing OrElse _
                Me.Request.Cookies.Item(C_CANCELINFO).Value.Length = 0 OrElse _
                Me.Request.Cookies.Item(C_CANCELINFO).Value.Equals("false") Then

                ' Cookie absent, empty or "false" means the operator has not yet confirmed, so
                ' this request only asks.
                Dim strText As String = btn9.Text
                ' The last two characters of btn9's caption are put into the question; a caption
                ' shorter than two characters would make Substring throw.
                Dim strMsgText As String = strText.Substring(strText.Length - 2)
                AppGlobal.Msg.Show(Me, MessageID.ACCEPTQUS取消実施, strMsgText)
                strSetting = AppGlobal.Msg.mMsgScript
                ' If the dialog is declined, focus returns to the text box whose client ID is
                ' stored in Session("SELECT_TEXTBOX_ID"), which must be set.
                strSetting = strSetting.Replace("function(r) {}", "function(r) {if (r == false) {$('#" & Me.Session("SELECT_TEXTBOX_ID").ToString & "').focus();}}")

                strCookieValue = "var date=new Date();date.setTime(date.getTime()+(30*60*1000));Cookies.set('CancelInfo',true,{expires:date});"
                ' Cuts the script at its first "});" and appends an OK handler that sets a
                ' CancelInfo cookie for 30*60*1000 ms (30 minutes), replays btn9's postback href
                ' and locks the screen; a script without "});" would make Substring throw.
                strSetting = strSetting.Substring(0, strSetting.IndexOf("});")) & _
                             "if(r===true){" & strCookieValue & "eval($('#btn9').attr('href'));lockScreen('lockid');}else{return};});"
                ScriptManager.RegisterStartupScript(Me, Me.GetType, "ACCEPT_2056", strSetting, True)
                ' False stops this request; the update happens on the postback the dialog
                ' triggers.
                bolResult = False
            Else
                ' Confirmed request: the cookie is reset to "false" so the next cancel asks again.
                Dim strVal As String = Me.Request.Cookies.Item(C_CANCELINFO).Value
                If strVal.Equals("true") OrElse _
                    strVal.Equals(String.Empty) Then
                    '操作者確認待避用ボタンのパラメータキャッシュ更新
                    Me.Response.Cookies.Item(C_CANCELINFO).Value = "false"
                End If
            End If
        End If

        If bolResult Then
            Dim checkAcceptList As ArrayList
            Dim keyList As ArrayList

            '受付のSQL生成
            checkAcceptList = New ArrayList()
            ' Each entry is a column name and SQL value text; 取消日時 gets the server's current time
            ' expression.
            checkAcceptList.Add(New String() {"取消日時", AppGlobal.DB.GetServerNowSql()})
            keyList = New ArrayList()
            ' Stamps every selected election's acceptance as cancelled in one call.
            bolResult = AcceptUpdateData(intIndexList, checkAcceptList, keyList)

            '選択した要素の投票情報を更新するSQL文字列を生成
            If bolResult And Not CANCEL_ENABLED_投票状態 Is Nothing Then
                ' Integer.MinValue means "2" is not allowed, and the vote row restore below is
                ' skipped.
                Dim intCancelStateIndex As Integer = Integer.MinValue
                For intState As Integer = 0 To CANCEL_ENABLED_投票状態.Length - 1
                    If CANCEL_ENABLED_投票状態(intState).Equals("2") Then
                        intCancelStateIndex = intState
                        Exit For
                    End If
                Next
                If intCancelStateIndex <> Integer.MinValue Then
                    Dim dataKeyList As ArrayList = New ArrayList()
                    For intIndex As Integer = 0 To intIndexList.Count - 1
                        Dim intElectionIdx As Integer = CInt(intIndexList(intIndex))
                        Dim intElectID As Integer = ElectionState(intElectionIdx).Election.ID
                        Dim strThisSql As String
                        ' Finds the row in state "2" with the 処理ID captured during validation, so
                        ' only the row just checked is restored.
                        strThisSql = "[選挙ID]=" & intElectID.ToString() & " AND [投票状態]='" & CANCEL_ENABLED_投票状態(intCancelStateIndex) & "'" & _
                            " AND [処理ID]=" & CInt(intVoteProcessNumList(intIndex)).ToString()

                        ' The three lists are reused for each election, so they are emptied before
                        ' building its update.
                        dataKeyList.Clear()
                        checkAcceptList.Clear()
                        keyList.Clear()

                        Dim drVoteInfo() As DataRow
                        Try
                            drVoteInfo = DataVoteInfo.Select(strThisSql)
                            If drVoteInfo.Length > 0 Then
                                Dim dteDeliveryDay As Date = GetDate(drVoteInfo(0)("不在交付日"))
                                ' Only rows whose 不在交付日 differs from New Date(0) are restored;
                                ' others add no key and are skipped below.
                                If Not dteDeliveryDay = New Date(0) Then
                                    dataKeyList.Add(intIndexList(intIndex))

                                    '他項目クリア用SQL
                                    checkAcceptList.Add(New String() {"受付区分", GetSqlStringValue(GetString(drVoteInfo(0)("受付区分")))})
                                    ' 投票状態 goes back to "1" while the reception, proxy, absentee
                                    ' request and delivery values are written back from the
                                    ' current row.
                                    checkAcceptList.Add(New String() {"投票状態", GetSqlStringValue("1")})
                                    checkAcceptList.Add(New String() {"投票事由", GetSqlStringValue(GetString(drVoteInfo(0)("投票事由")))})
                                    checkAcceptList.Add(New String() {"投票方法", GetSqlStringValue(GetString(drVoteInfo(0)("投票方法")))})
                                    checkAcceptList.Add(New String() {"代理事由", GetSqlStringValue(GetString(drVoteInfo(0)("代理事由")))})
                                    checkAcceptList.Add(New String() {"代理補助者氏名１", GetSqlStringValue(GetString(drVoteInfo(0)("代理補助者氏名１")))})
                                    checkAcceptList.Add(New String() {"代理補助者氏名２", GetSqlStringValue(GetString(drVoteInfo(0)("代理補助者氏名２")))})
                                    checkAcceptList.Add(New String() {"不在請求日", GetSqlStringValue(GetString(drVoteInfo(0)("不在請求日")))})
                                    checkAcceptList.Add(New String() {"不在請求方法", GetSqlStringValue(GetString(drVoteInfo(0)("不在請求方法")))})
                                    checkAcceptList.Add(New String() {"不在請求者区分", GetSqlStringValue(GetString(drVoteInfo(0)("不在請求者区分")))})
                                    checkAcceptList.Add(New String() {"不在交付日", GetSqlStringValue(GetString(drVoteInfo(0)("不在交付日")))})
                                    checkAcceptList.Add(New String() {"不在交付方法", GetSqlStringValue(GetString(drVoteInfo(0)("不在交付方法")))})
                                    checkAcceptList.Add(New String() {"不在交付場所", GetSqlStringValue(GetString(drVoteInfo(0)("不在交付場所")))})
                                    checkAcceptList.Add(New String() {"不在交付処理日時", GetSqlTimeValue(GetDate(drVoteInfo(0)("不在交付処理日時")))})
                                    checkAcceptList.Add(New String() {"不在交付処理端末", GetSqlStringValue(GetString(drVoteInfo(0)("不在交付処理端末")))})
                                    checkAcceptList.Add(New String() {"不在施設番号", GetSqlStringValue(GetString(drVoteInfo(0)("不在施設番号")))})
                                    checkAcceptList.Add(New String() {"滞在地転送先郵便番号", GetSqlStringValue(GetString(drVoteInfo(0)("滞在地転送先郵便番号")))})
                                    checkAcceptList.Add(New String() {"滞在地転送先住所１", GetSqlStringValue(GetString(drVoteInfo(0)("滞在地転送先住所１")))})
                                    checkAcceptList.Add(New String() {"滞在地転送先住所２", GetSqlStringValue(GetString(drVoteInfo(0)("滞在地転送先住所２")))})
                                    ' The literal NULL clears the voting result, place and
                                    ' processing stamps.
                                    checkAcceptList.Add(New String() {"投票日", "NULL"})
                                    checkAcceptList.Add(New String() {"投票結果", "NULL"})
                                    checkAcceptList.Add(New String() {"投票場所", "NULL"})
                                    checkAcceptList.Add(New String() {"投票処理日時", "NULL"})
                                    checkAcceptList.Add(New String() {"投票処理端末", "NULL"})
                                    checkAcceptList.Add(New String() {"名簿対照処理日時", "NULL"})
                                    checkAcceptList.Add(New String() {"名簿対照処理端末", "NULL"})
                                End If
                            End If
                        Catch ex As Exception
                            ShowErrorBox(AppGlobal.User, "投票情報の確認中にエラーが発生しました。", ex, strThisSql)
                        End Try
                        '投票情報更新
                        If Not dataKeyList.Count > 0 Then Continue For
                        ' Updates one election at a time, passing the full selection too; the
                        ' first failure stops the rest.
                        bolResult = AcceptUpdateData(dataKeyList, checkAcceptList, keyList, intIndexList)
                        If Not bolResult Then Exit For
                    Next
                    dataKeyList.Clear()
                    dataKeyList = Nothing
                End If
            End If
            ' Both lists exist on every path into this block, so they can be cleared
            ' unconditionally.
            checkAcceptList.Clear()
            keyList.Clear()
            checkAcceptList = Nothing
            keyList = Nothing
        End If

        intIndexList.Clear()
        intVoteProcessNumList.Clear()
        intIndexList = Nothing
        intVoteProcessNumList = Nothing

        If bolResult Then
            AppGlobal.Msg.Show(Me, MessageID.ACCEPTINF取消完了)
            strScript = AppGlobal.Msg.SetAcceptAlertScript(String.Empty, AppGlobal.Msg.mMsgScript, "")
            ' SetUnLockScreen releases the lock the confirm handler set before the postback.
            ScriptManager.RegisterStartupScript(Me, Me.GetType, "ACCEPTINF_2014", strScript & "SetUnLockScreen('lockid');", True)
        End If

        If bolResult And Not mFormJournal Is Nothing Then
            Dim strNameKanji As String = String.Empty
            ' The name shown on the form comes from the label while the kanji text box is hidden.
            If Not txtNameKanji.Visible Then
                strNameKanji = lblNameKanji.Text
            Else
                strNameKanji = txtNameKanji.Text
            End If
            ' Logs a 取消 entry and keeps the journal list in Session("JournalData").
            mFormJournal.AddItem(KeyPersonNumber, KeyListKindCode, KeyExecuteDay, NowDateTime, _
                                 strNameKanji, "取消", tblJournal, mLstJournalData, False)
            Me.Session("JournalData") = mLstJournalData
        End If

        result = bolResult
        Return result
    End Function

    ''' <summary>
    ''' 該当一覧選択チェック処理
    ''' </summary>
    Protected Function CheckAccept(ByRef intIndexList As ArrayList) As Boolean
        ' Returns False at the first listed index whose election is not ShowEnabledState, after
        ' showing a message with ACCEPT_TEXT; out of range indices are ignored and an empty list
        ' gives True. The list is not modified despite ByRef.
        Dim bolResult As Boolean
        Dim intIndex As Integer

        bolResult = True

        For intCount As Integer = 0 To intIndexList.Count - 1
            ' Each item is converted from Object to Integer, so the list must hold integers.
            intIndex = intIndexList(intCount)
            If intIndex >= 0 And intIndex < ElectionState.Length Then
                If Not ElectionState(intIndex).ShowEnabledState Then
                    AppGlobal.Msg.Show(Me, MessageID.ACCEPTINF不可選挙選択, ACCEPT_TEXT)
                    bolResult = False
                    Exit For
                Else
                    If Not bolResult Then Exit For
                End If
            End If
        Next

        CheckAccept = bolResult

    End Function

    Protected Overridable Sub ClearControls()
        ' Resets the form and also discards the search data.
        Me.ClearControls(True)
    End Sub

    ''' <summary>
    ''' 「受付・投票」ボタン処理
    ''' </summary>
    Protected Sub ActionButtonAccept(ByRef bolAccept As Boolean)
        Dim bolResult As Boolean

        ' DoAccept gets bolAccept ByRef, so the caller sees any change it makes.
        bolResult = DoAccept(bolAccept)

        If bolResult Then
            ' IsAccept is set and mirrored into Session only on success; a failed accept leaves
            ' the previous value.
            Me.IsAccept = True
            Me.Session("IsAccept") = Me.IsAccept
        End If
    End Sub

    Protected Sub ClearControls(ByRef bolDisposeSearchData As Boolean)

        ' Only radio buttons that are direct children of pnlWay are unticked; nested ones are not
        ' reached.
        For intIndex As Integer = 0 To pnlWay.Controls.Count - 1
            If pnlWay.Controls(intIndex).GetType() Is GetType(RadioButton) Then
                DirectCast(pnlWay.Controls(intIndex), RadioButton).Checked = False
            End If
        Next

        If bolDisposeSearchData Then
            ' Skipped when the caller wants the current search results kept.
            Me.DisposeSearchData()
        End If

        ' ReDim with upper bound 1 gives two slots, both emptied by the loop below.
        ReDim WitnessName(1)

        For intIndex As Integer = 0 To WitnessName.Length - 1
            WitnessName(intIndex) = Nothing
        Next

        ReDim DeputyName(1)

        For intIndex As Integer = 0 To DeputyName.Length - 1
            DeputyName(intIndex) = Nothing
        Next

        DeputyCode = Nothing
        RejectCode = Nothing
        VoteReason = Nothing
        VoteWay = Nothing

        ' Resets the accept button key counter and lock so the next person starts unlocked.
        mAcceptButtonKeyCount = 0
        mLockAcceptButton = False

        txtPollsCode.Text = String.Empty
        txtBookNum.Text = String.Empty
        txtPageNum.Text = String.Empty
        txtLineNum.Text = String.Empty
        txtGenderCode.Text = String.Empty
        txtExeDayID.Text = String.Empty
        txtExecuteDay.Text = String.Empty
        lblTownName.Text = String.Empty
        txtNameKanji.BackColor = Drawing.Color.Empty
        txtNameKanji.ForeColor = Drawing.Color.Empty
        tdNameKanji.Attributes.Add("class", "")
        ' The polling place name is reset through setPollsNameText with Nothing.
        setPollsNameText(Nothing)
        lblCountingName.Text = String.Empty
        txtNameKana.Text = String.Empty
        lblNameKanji.Text = String.Empty
        txtNameKanji.Text = String.Empty
        txtBirthday.Text = String.Empty
        lblAge.Text = String.Empty
        lblGender.Text = String.Empty
        txtGender.Text = String.Empty
        lblAddress1.Text = String.Empty
        lblAddress2.Text = String.Empty
        txtHideDate.Value = String.Empty

        ' The vote list is replaced with an empty one to match the cleared person.
        Call ShowEmptVoteList()

        ' The attribute, ticket and change labels are cleared last, after the list is emptied.
        lblAttribute.Text = String.Empty
        lblTicketState.Text = String.Empty
        lblChangeState.Text = String.Empty

    End Sub

End Class
