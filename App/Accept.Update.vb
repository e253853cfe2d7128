' Fills the Accept page from a voter row, drives the accept-button blink through client startup
' scripts, builds operation-log text from the page's controls, and writes vote-record changes for
' deputy registration and general vote updates. Both update paths require State to be DATA. They
' treat grid row i of grdElectionList as ElectionState(i) and check that the election has an
' uncancelled row in DataVoteInfo. They then pass the kept row indexes and column/SQL-value pairs
' to AcceptUpdateData. Logging joins the page title with the caller's name and passes the
' collected input text to OutputFormActionLog.
Imports System.Web.UI

Partial Public Class Accept

    ''' <summary>有権者名を表示します。</summary>
    Private Function showDataPerson( _
            ByRef datVoter As System.Data.DataRow) As Boolean
        ' bolResult only turns False in the Catch. ClearConditionKanjisimeiSex still runs after an
        ' error, before the result is returned.
        Dim bolResult As Boolean = True

        Try

            Dim nowAge As Integer
            Dim nowBirthday As String
            Dim nowGender As Integer
            Dim pollsCode As String
            ' The polls code is read once and feeds both the polls-name split and the
            ' counting-name lookup.
            pollsCode = GetString(datVoter("投票区コード"))

            '投票区名を分離します。
            setPollsNameText(pollsCode)

            '投票区に対応する開票区名を表示します。
            lblCountingName.Text = _
                    MstConstituency.GetCountingNameFromPolls(pollsCode)

            '氏名
            Select Case AppGlobal.System.AcceptKanaText
                ' Any setting other than HIRAGANA falls to the half-width katakana conversion. For
                ' example, a stored full-width katakana name becomes full-width hiragana only
                ' under HIRAGANA.
                Case AcceptKanaTextKind.HIRAGANA
                    '全角仮名で入力要求されている場合
                    txtNameKana.Text = StrConv(GetString(datVoter("カナ氏名")), VbStrConv.Wide + VbStrConv.Hiragana)
                Case Else
                    '半角ｶﾅで入力要求されている場合
                    txtNameKana.Text = StrConv(GetString(datVoter("カナ氏名")), VbStrConv.Narrow + VbStrConv.Katakana)
            End Select

            'Labelに漢字氏名表示をした後、名前記述部分を上書き
            lblNameKanji.Text = GetString(datVoter("漢字氏名"))
            ' The same kanji name goes into the text box. Further down, the box is made
            ' transparent with white text so it overlays the label.
            txtNameKanji.Text = GetString(datVoter("漢字氏名"))

            '生年月日
            nowBirthday = GetDateIntJP(datVoter("生年月日"))
            txtBirthday.Text = nowBirthday
            ' The hidden field keeps the birthday passed through AppGlobal.Format.ToGG, alongside
            ' the text shown in txtBirthday.
            txtHideDate.Value = AppGlobal.Format.ToGG(nowBirthday)
            '年齢
            If AppGlobal.System.SystemBefore Then
                ' Age is computed against the day after a reference date. The reference is
                ' SaveSystemTime when SystemBefore is on, otherwise the row's 執行日.
                nowAge = GetDateIntAge(datVoter("生年月日"), SaveSystemTime.AddDays(1))
            Else
                nowAge = GetDateIntAge(datVoter("生年月日"), GetDate(datVoter("執行日")).AddDays(1))
            End If
            ' A negative age leaves lblAge with whatever text it already had.
            If nowAge >= 0 Then
                lblAge.Text = nowAge.ToString()
            End If
            '性別
            nowGender = GetInteger(datVoter("性別"))
            ' The scan takes the first Mst性別 entry whose Code equals the row's value. With no
            ' match, both gender controls keep their previous text.
            Dim i As Integer = 0
            While i < Mst性別.Length
                If nowGender = Mst性別(i).Code Then
                    lblGender.Text = Mst性別(i).Text
                    txtGender.Text = Mst性別(i).Text
                    Exit While
                End If

                i = i + 1
            End While

            txtNameKanji.BackColor = Drawing.Color.Transparent
            txtNameKanji.ForeColor = Drawing.Color.White

            ' Only codes 1 and 2 add a CSS class to the name cell; any other code leaves its class
            ' attribute untouched.
            Select Case nowGender
                Case 1
                    tdNameKanji.Attributes.Add("class", "male")
                Case 2
                    tdNameKanji.Attributes.Add("class", "female")
                Case Else

            End Select

            '現住所１・２
            lblAddress1.Text = GetString(datVoter("現住所１"))
            lblAddress2.Text = GetString(datVoter("現住所２"))
            ' The check day is filled only on status-change, absentee-acceptance or 不在_返票
            ' screens, and only when the control exists and date checking is switched off.
            If Not Me.TxtAcceptCheckDay Is Nothing And AppGlobal.System.AcceptDateNoCheck _
                    AndAlso (FormIndexOperate.Is当日投票状態変更(Me.Index) Or FormIndexOperate.Is不在受理(Me.Index) _
                    Or Me.Index = FormIndex.不在_返票) Then
                ' The check day is the row's 執行日 formatted with ToJP.
                Me.TxtAcceptCheckDay.Text = AppGlobal.Format.ToJP(GetDate(datVoter("執行日")))
            End If
        Catch ex As Exception
            ' Controls filled before the exception keep their new values; only the result turns
            ' False.
            ShowErrorBox(AppGlobal.User, "検索結果の表示中にエラーが発生しました。", ex)
            bolResult = False
        End Try

        '氏名チェック用
        ClearConditionKanjisimeiSex()

        Return bolResult
    End Function

#Region "受付ボタンの点滅処理"

    ''' <summary>
    ''' Blinking needs four conditions: mEnabledAcceptBlink, an enabled election, no acceptance yet,
    ''' and an enabled accept button. Every other combination sends the stop script instead.
    ''' </summary>
    Private Sub startAcceptButtonBlink()
        '有効な選挙があればボタンを点滅させる
        If Me.mEnabledAcceptBlink AndAlso Me.IsHasEnabledElection Then
            '受付が済んでいなければボタンを点滅させる
            If Not Me.IsAccept AndAlso Me.buttonAcceptEnabled Then
                ' The key "setFlash" lets ScriptManager register this start script at most once
                ' per page for this type.
                ScriptManager.RegisterStartupScript(Me, Me.GetType, "setFlash", "SetBtnFlash(true);", True)
            Else
                stopAcceptButtonBlink()
            End If
        Else
            stopAcceptButtonBlink()
        End If
    End Sub
    ''' <summary>
    ''' Only this stop path touches mIsStartAcceptBlink in this file, resetting it to False.
    ''' </summary>
    Private Sub stopAcceptButtonBlink()
        ScriptManager.RegisterStartupScript(Me, Me.GetType, "setUnFlash", "SetBtnFlash(false);", True)
        mIsStartAcceptBlink = False
    End Sub

#End Region

#Region "[TRACE]操作ログの出力"


    ''' <summary>
    ''' 操作ログとして記録する内容を生成します。
    ''' </summary>
    Private Sub traceActionLog( _
             ByRef strName As String, _
             ByVal evtAction As System.EventArgs)

        ' This overload always asks for the input section as well, by passing True.
        Me.traceActionLog(strName, evtAction, True)

    End Sub


    ''' <summary>
    ''' 操作ログとして記録する内容を生成します。
    ''' </summary>
    Private Sub traceActionLog( _
             ByRef strName As String, _
             ByVal evtAction As System.EventArgs, _
             ByRef isGetInput As Boolean)

        ' With TRACE_ACTION_LOG off, nothing is built or written.
        If TRACE_ACTION_LOG = False Then
            '操作ログの出力を行わない設定です
        Else

            Dim strTitle As String
            Dim strAction As String
            Dim strInput As String

            '操作ログ - 動作内容
            strTitle = Me.Page.Title
            ' With a page title "受付" and strName "検索" the title becomes "受付 検索"; an empty page
            ' title gives just "検索".
            If (String.IsNullOrEmpty(strTitle)) Then
                strTitle = strName
            Else
                strTitle = strTitle & " " & strName
            End If

            '操作ログ - 操作の種類
            strAction = String.Empty
            ' strAction was just set to empty, so this branch and the one at 171 are not taken.
            ' strLog is then strInput, or Nothing when that is empty.
            If (String.IsNullOrEmpty(strAction) = False) Then
                strAction = _
                        "押下されたキーの種類" & vbTab & strAction
            End If

            '操作ログ - 入力項目
            '操作ログ - 入力内容
            strInput = Me.traceActionLog_GetInputDataString(isGetInput)
            ' The non-empty parts are joined with CRLF, and strLog stays Nothing when both are
            ' empty.
            Dim strLog As String = Nothing
            If (String.IsNullOrEmpty(strAction) = False) Then
                If (String.IsNullOrEmpty(strLog)) Then
                    strLog = strAction
                Else
                    strLog = strLog & vbCrLf & strAction
                End If
            End If
            If (String.IsNullOrEmpty(strInput) = False) Then
                If (String.IsNullOrEmpty(strLog)) Then
                    strLog = strInput
                Else
                    strLog = strLog & vbCrLf & strInput
                End If
            End If

            ' The log goes out under AppGlobal.User with the combined title.
            Me.OutputFormActionLog(AppGlobal.User, strTitle, strLog)

        End If

    End Sub

    Private Function traceActionLog_GetInputDataString( _
            ByRef isGetInput As Boolean) As String

        Dim strData As String
        Dim strName As String
        Dim strValue As String

        ' The text always starts with the voter-display heading. Each call to
        ' traceActionLog_GetInputDataStringCreate returns the accumulated text, which replaces
        ' strResult.
        Dim strResult As String = "選挙人の表示"
        ' Only in DATA state are the polls name, kanji name and gender labels added; otherwise a
        ' tab and "(表示なし)" follow the heading.
        If Me.State = FormAcceptStateKind.DATA Then
            '選挙人を表示している場合

            '投票区名
            strResult = Me.traceActionLog_GetInputDataStringCreate(strResult, Me.lblHPollsName, Me.lblPollsName)
            '漢字氏名
            strResult = Me.traceActionLog_GetInputDataStringCreate(strResult, Me.lblHNameKanji, Me.lblNameKanji)
            '性別
            strResult = Me.traceActionLog_GetInputDataStringCreate(strResult, Me.lblHGender, Me.lblGender)

        Else
            '表示している選挙人がいない
            strResult = strResult & vbTab & "(表示なし)"

        End If

        ' When isGetInput is False, the caller gets only the voter-display section.
        If (isGetInput = False) Then
            '入力項目・入力内容は取得しない
            Return strResult
        End If
        '入力項目・入力内容を取得する場合

        '名簿番号情報
        strData = String.Empty
        ' Only visible number inputs are recorded. If none is visible, strData stays empty and the
        ' "名簿番号の入力" section is left out at 255.
        If Me.txtPollsCode.Visible Then
            strData = Me.traceActionLog_GetInputDataStringCreate(strData, _
                    Me.lblPollsCode, Me.txtPollsCode)
        End If
        If Me.txtBookNum.Visible Then
            strData = Me.traceActionLog_GetInputDataStringCreate(strData, _
                    Me.lblBookNum, Me.txtBookNum)
        End If
        If Me.txtPageNum.Visible Then
            strData = Me.traceActionLog_GetInputDataStringCreate(strData, _
                    Me.lblPageNum, Me.txtPageNum)
        End If
        If Me.txtLineNum.Visible Then
            strData = Me.traceActionLog_GetInputDataStringCreate(strData, _
                    Me.lblLineNum, Me.txtLineNum)
        End If
        If Me.txtGenderCode.Visible Then
            strData = Me.traceActionLog_GetInputDataStringCreate(strData, _
                    Me.lblGenderCode, Me.txtGenderCode)

        End If
        If Me.txtExeDayID.Visible Then
            '執行日ID
            strData = Me.traceActionLog_GetInputDataStringCreate(strData, _
                    Me.lblExeDayID, Me.txtExeDayID)
        End If
        If Me.txtExecuteDay.Visible Then
            '執行日
            strData = Me.traceActionLog_GetInputDataStringCreate(strData, _
                    Me.lblExecuteDay, Me.txtExecuteDay)
        End If
        If (String.IsNullOrEmpty(strData) = False) Then
            strResult = strResult & vbCrLf & "名簿番号の入力" & strData
        End If

        '検索条件
        strResult = strResult & vbCrLf & "検索条件の入力"
        'カナ
        strResult = Me.traceActionLog_GetInputDataStringCreate(strResult, _
                Me.lblHNameKana, Me.txtNameKana)
        '「漢字」
        If (Me.txtNameKanji.Visible) Then
            strResult = Me.traceActionLog_GetInputDataStringCreate(strResult, _
                    Me.lblHNameKanji, Me.txtNameKanji)
        End If
        '生年月日
        strResult = Me.traceActionLog_GetInputDataStringCreate(strResult, _
                Me.lblHBirthday, Me.txtBirthday)
        '「性別」
        If (Me.txtGender.Visible) Then
            strResult = Me.traceActionLog_GetInputDataStringCreate(strResult, _
                    Me.lblHGender, Me.txtGender)
        End If

        '選挙の選択
        strResult = strResult & vbCrLf & "選挙の選択"
        ' An empty grid, or a hidden first row, is logged as "no elections displayed".
        If (Me.grdElectionList.Rows.Count > 0) Then
            '表示されている選挙がある

            If (Me.grdElectionList.Rows(0).Visible = False) Then
                strResult = strResult & vbTab & "(選挙が表示されていません)"

            Else
                ' Without the selection column, a note is added, but every row is still listed,
                ' each marked "/選択不可".
                If (isNeedElectionSelect = False) Then
                    '選挙を選択する必要がない
                    strResult = strResult & vbTab & "(選択列が表示されていません)"
                End If

                For Each grwVoteElection As System.Web.UI.WebControls.GridViewRow In Me.grdElectionList.Rows
                    strName = grwVoteElection.Cells.Item(ElectionCol.選挙名).Text
                    strValue = grwVoteElection.Cells.Item(ElectionCol.受付可否).Text
                    If (isNeedElectionSelect) Then
                        Dim strSelectOnOff As String = "選択なし"
                        ' The second control in the selection cell is cast to a CheckBox. For
                        ' example, a 受付可否 cell showing "可" with the box ticked is logged as
                        ' "可/選択あり".
                        If (grwVoteElection.Cells.Item(ElectionCol.選択).Controls(1) IsNot Nothing) Then
                            If DirectCast(grwVoteElection.Cells.Item(ElectionCol.選択).Controls(1), Global.System.Web.UI.WebControls.CheckBox).Checked Then
                                strSelectOnOff = "選択あり"
                            End If
                        End If
                        strValue = strValue & "/" & strSelectOnOff
                    Else
                        strValue = strValue & "/選択不可"
                    End If
                    strResult = Me.traceActionLog_GetInputDataStringCreate(strResult, strName, strValue)
                Next grwVoteElection

            End If

        Else
            '表示されている選挙はない
            strResult = strResult & vbTab & "(選挙が表示されていません)"
        End If

        '受付関連の入力
        strData = String.Empty
        ' Only direct children of pnlAccept are passed in. Each call receives the accumulated
        ' strData and returns its replacement.
        For Each objControl As System.Web.UI.Control In Me.pnlAccept.Controls
            strData = Me.traceActionLog_GetInputDataStringOnControl(objControl, strData)
        Next objControl

        If (String.IsNullOrEmpty(strData) = False) Then
            strResult = strResult & vbCrLf & "受付関連の入力" & strData
        End If

        Return strResult

    End Function

#End Region

#Region "更新"
    ''' <summary>
    ''' Registers deputy details for the checked elections. Each checked election needs an
    ''' uncancelled vote record whose 投票方法 is "3". The deputy details then come from AcceptGetDeputy
    ''' and are written with AcceptUpdateData. Returns False at the first failed check, and a
    ''' message is shown for each failed check.
    ''' </summary>
    Private Function updateDeputy() As Boolean
        If Me.State <> FormAcceptStateKind.DATA Then
            Return False
        Else

            ' When acceptNeedSelectElection is False, deputy registration is refused on this
            ' screen.
            If acceptNeedSelectElection() = False Then
                AppGlobal.Msg.Show(Me, MessageID.ACCEPTINF代理登録不可画面)
                Return False
            End If

            ' An empty DataVoteInfo means no vote exists yet to attach a deputy to.
            If Me.DataVoteInfo.Rows.Count < 1 Then
                AppGlobal.Msg.Show(Me, MessageID.ACCEPTINF代理投票未実行)
                Return False
            End If

            Dim bolResult As Boolean = True

            Dim altCheckedElectionIndex As New System.Collections.ArrayList

            ' The selection CheckBox sits at Controls(1) of the selection cell, and grid row i is
            ' read as ElectionState(i).
            For i As Integer = 0 To Me.grdElectionList.Rows.Count - 1
                If DirectCast(Me.grdElectionList.Rows(i).Cells(ElectionCol.選択).Controls(1), Global.System.Web.UI.WebControls.CheckBox).Checked Then
                    'チェックされている行

                    'チェックされている選挙の投票情報があるか検査します。
                    Dim electionId As Integer = Me.ElectionState(i).Election.ID

                    ' For election ID 12 the filter is "[選挙ID]=12 AND [取消日時] IS NULL", so
                    ' cancelled vote rows are ignored.
                    Dim filter As String = _
                            "[選挙ID]=" & electionId.ToString() & _
                            " AND [取消日時] IS NULL"

                    Try
                        Dim assignedVoteInfo() As Global.System.Data.DataRow = Me.DataVoteInfo.Select(filter)
                        ' A checked election with no live vote row fails the whole run, not just
                        ' that election.
                        If assignedVoteInfo.Length < 1 Then
                            '選択されている選挙の投票情報がない場合、この選挙は処理されません。
                            AppGlobal.Msg.Show(Me, MessageID.ACCEPTINF代理投票済未選択)
                            bolResult = False
                        End If

                        Dim keepVoteWay As String


                        If bolResult Then
                            ' Only the first matching row's 投票方法 is checked, and it must be the
                            ' string "3".
                            keepVoteWay = Me.GetString(assignedVoteInfo(0)("投票方法"))
                            If Not (keepVoteWay.Equals("3")) Then
                                '投票方法が「3」でない投票情報は処理できません。
                                AppGlobal.Msg.Show(Me, MessageID.ACCEPTINF代理投票済未選択)
                                bolResult = False
                            End If
                        End If

                        If bolResult Then
                            altCheckedElectionIndex.Add(i)
                        End If

                        assignedVoteInfo = Nothing


                    Catch ex As Exception
                        ShowErrorBox(AppGlobal.User, "投票情報の確認中にエラーが発生しました。", ex, filter)
                        bolResult = False
                    End Try

                    ' The first failure stops the loop. Because bolResult stays False, indexes
                    ' gathered before it are never written.
                    If Not bolResult Then
                        Exit For
                    End If

                End If

            Next

            ' Reaching here with no failure but nothing collected means no row was checked.
            If bolResult AndAlso altCheckedElectionIndex.Count < 1 Then
                AppGlobal.Msg.Show(Me, MessageID.ACCEPTINF代理投票済未選択)
                bolResult = False
            End If

            If bolResult Then
                ' The deputy fields are cleared first, so that if all three are still Nothing
                ' after AcceptGetDeputy, nothing was entered. New String(1) gives two slots,
                ' indexes 0 and 1.
                Me.DeputyCode = Nothing
                Me.DeputyName = New String(1) {}
                For i As Integer = 0 To Me.DeputyName.Length - 1
                    Me.DeputyName(i) = Nothing
                Next

                ' The message script is registered under "ACCEPT_2204" whatever AcceptGetDeputy
                ' returned.
                bolResult = Me.AcceptGetDeputy(Me, "3", False)
                ScriptManager.RegisterStartupScript(Me, Me.GetType, "ACCEPT_2204", AppGlobal.Msg.mMsgScript, True)

                ' With no deputy code and no helper names there is nothing to write, so the update
                ' is skipped.
                If Me.DeputyCode Is Nothing AndAlso _
                        Me.DeputyName(0) Is Nothing AndAlso Me.DeputyName(1) Is Nothing Then
                    bolResult = False
                End If
            End If

            If bolResult Then
                '対象となる選挙への投票情報に対する変更内容

                '選挙関連です。
                '対象となる選挙を変更することはありません。

                '変更内容から更新内容を生成します。
                Dim altSqlVoteInfoSet As New System.Collections.ArrayList

                '同時に設定しない場合　指定
                If Not updateDeputy_IsSetCommon() Then
                    ' Outside common-setting mode, 投票方法 '3' goes into the third list passed to
                    ' AcceptUpdateData, separate from the deputy columns.
                    altSqlVoteInfoSet.Add({"投票方法", Me.GetSqlStringValue("3")})
                End If
                Dim altSqlVoteInfo As New System.Collections.ArrayList
                If Not Me.DeputyCode Is Nothing Then
                    altSqlVoteInfo.Add({"代理事由", Me.GetSqlStringValue(Me.DeputyCode)})
                End If

                If Not Me.DeputyName(0) Is Nothing Then
                    altSqlVoteInfo.Add({"代理補助者氏名１", Me.GetSqlStringValue(Me.DeputyName(0))})
                End If

                If Not Me.DeputyName(1) Is Nothing Then
                    altSqlVoteInfo.Add({"代理補助者氏名２", Me.GetSqlStringValue(Me.DeputyName(1))})
                End If

                ' In common-setting mode, 投票方法 follows the deputy code: a non-empty code gives
                ' '3'. Only helper names, with a Nothing or empty code, gives '1'.
                If updateDeputy_IsSetCommon() AndAlso altSqlVoteInfo.Count > 0 Then

                    If Not String.IsNullOrEmpty(Me.DeputyCode) Then
                        altSqlVoteInfo.Add({"投票方法", Me.GetSqlStringValue("3")})
                    Else
                        altSqlVoteInfo.Add({"投票方法", Me.GetSqlStringValue("1")})
                    End If

                End If

                '受付データ更新
                bolResult = Me.AcceptUpdateData(altCheckedElectionIndex, _
                        altSqlVoteInfo, altSqlVoteInfoSet)
                ' Both lists are emptied and released once AcceptUpdateData has returned.
                altSqlVoteInfo.Clear()
                altSqlVoteInfoSet.Clear()
                altSqlVoteInfo = Nothing
                altSqlVoteInfoSet = Nothing


            End If

            altCheckedElectionIndex.Clear()
            altCheckedElectionIndex = Nothing

            If bolResult Then
                Dim strFocusControlId As String = GetFocusControl()

                Call AppGlobal.Msg.Show(Me, MessageID.ACCEPTINF受付完了代理)
                ' The message script's closing "});" is replaced with a callback that focuses the
                ' control from GetFocusControl when the dialog returns true.
                ' SetUnLockScreen('lockid') is appended afterwards.
                ScriptManager.RegisterStartupScript(Me, Me.GetType, "ACCEPTINF_2011", AppGlobal.Msg.mMsgScript.Replace("});", "},function(r){if (r == true) {$('#" + strFocusControlId + "').focus();}});") + "SetUnLockScreen('lockid');", True)
            End If

            Return bolResult

        End If
    End Function

    ''' <summary>
    ''' True only on the deputy-registration screen and only when AcceptDeputySetCommon is on.
    ''' </summary>
    Private Function updateDeputy_IsSetCommon() As Boolean
        If FormIndexOperate.Is代理投票登録(Me.Index) AndAlso AppGlobal.System.AcceptDeputySetCommon Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Writes VoteReason, VoteWay and deputy columns to the checked elections' vote records. Every
    ''' checked election must have an uncancelled vote row; unlike updateDeputy, the 投票方法 value is
    ''' not checked. On success it marks the page accepted and redraws it.
    ''' </summary>
    Protected Overridable Function updateVote() As Boolean
        If Me.State <> FormAcceptStateKind.DATA Then
            Return False
        Else

            ' An empty DataVoteInfo stops the update before any row is read.
            If Me.DataVoteInfo.Rows.Count < 1 Then
                AppGlobal.Msg.Show(Me, MessageID.ACCEPTINF選挙未選択)

                Return False
            End If

            Dim bolResult As Boolean = True

            Dim altCheckedElectionIndex As New System.Collections.ArrayList

            For i As Integer = 0 To Me.grdElectionList.Rows.Count - 1
                ' As in updateDeputy, the CheckBox is Controls(1) of the selection cell, and row i
                ' maps to ElectionState(i).
                If DirectCast(Me.grdElectionList.Rows(i).Cells(ElectionCol.選択).Controls(1), Global.System.Web.UI.WebControls.CheckBox).Checked Then
                    'チェックされている行

                    'チェックされている選挙の投票情報があるか検査します。
                    Dim electionId As Integer = Me.ElectionState(i).Election.ID

                    ' Rows whose 取消日時 is set do not count, so only live votes can be changed.
                    Dim filter As String = _
                            "[選挙ID]=" & electionId.ToString() & _
                            " AND [取消日時] IS NULL"

                    Try
                        Dim assignedVoteInfo() As Global.System.Data.DataRow = Me.DataVoteInfo.Select(filter)
                        ' One checked election without a live vote fails the whole update.
                        If assignedVoteInfo.Length < 1 Then
                            '選択されている選挙の投票情報がない場合、この選挙は処理されません。
                            AppGlobal.Msg.Show(Me, MessageID.ACCEPTINF取消投票未実行)

                            bolResult = False
                        End If

                        If bolResult Then
                            altCheckedElectionIndex.Add(i)
                        End If

                        assignedVoteInfo = Nothing


                    Catch ex As Exception
                        ShowErrorBox(AppGlobal.User, "投票情報の確認中にエラーが発生しました。", ex, filter)
                        bolResult = False
                    End Try

                    If Not bolResult Then
                        Exit For
                    End If

                End If

            Next

            ' No failure but no kept index means no row was checked.
            If bolResult AndAlso altCheckedElectionIndex.Count < 1 Then

                AppGlobal.Msg.Show(Me, MessageID.ACCEPTINF取消投票未実行)

                bolResult = False
            End If

            If bolResult Then
                '対象となる選挙への投票情報に対する変更内容

                '選挙関連です。
                '対象となる選挙を変更することはありません。

                '変更内容から更新内容を生成します。
                Dim altSqlVoteInfo As New System.Collections.ArrayList


                ' A Nothing VoteReason or VoteWay leaves that column out of the update.
                If Not Me.VoteReason Is Nothing Then
                    altSqlVoteInfo.Add({"投票事由", Me.GetSqlStringValue(Me.VoteReason)})
                End If
                If Not Me.VoteWay Is Nothing Then
                    altSqlVoteInfo.Add({"投票方法", Me.GetSqlStringValue(Me.VoteWay)})
                End If


                ' With VoteWay "3" and a non-empty deputy code, the code and both helper names are
                ' written. Any other non-Nothing VoteWay writes the literal NULL to all three
                ' deputy columns. A Nothing VoteWay leaves them as they are.
                If "3".Equals(Me.VoteWay) Then
                    If Not Me.DeputyCode Is Nothing AndAlso Me.DeputyCode.Length > 0 Then
                        altSqlVoteInfo.Add({"代理事由", Me.GetSqlStringValue(Me.DeputyCode)})
                        altSqlVoteInfo.Add({"代理補助者氏名１", Me.GetSqlStringValue(Me.DeputyName(0))})
                        altSqlVoteInfo.Add({"代理補助者氏名２", Me.GetSqlStringValue(Me.DeputyName(1))})
                    End If
                ElseIf Me.VoteWay IsNot Nothing Then
                    ' 代理以外は初期化
                    altSqlVoteInfo.Add({"代理事由", "NULL"})
                    altSqlVoteInfo.Add({"代理補助者氏名１", "NULL"})
                    altSqlVoteInfo.Add({"代理補助者氏名２", "NULL"})
                End If


                ' The third list passed to AcceptUpdateData is always empty here.
                Dim altSqlVoteInfoWhere As New System.Collections.ArrayList

                '受付データ更新
                bolResult = Me.AcceptUpdateData(altCheckedElectionIndex, _
                        altSqlVoteInfo, altSqlVoteInfoWhere)
                altSqlVoteInfo.Clear()
                altSqlVoteInfoWhere.Clear()
                altSqlVoteInfo = Nothing
                altSqlVoteInfoWhere = Nothing

            End If

            altCheckedElectionIndex.Clear()
            altCheckedElectionIndex = Nothing



            If bolResult Then
                ' The confirmation is shown only after AcceptUpdateData succeeds.
                Me.ShowInformationBox(Me, "投票情報を更新しました。")
            End If

            If bolResult Then
                '受付済みとしてIsAcceptを設定し、セッションに保存する。

                IsAccept = True
                ' The flag is also stored in Session under "IsAccept", so it outlasts this
                ' request. refreshShow and SetDefaultSearchFocus then redraw the page and reset
                ' focus.
                Session("IsAccept") = IsAccept

                refreshShow()
                SetDefaultSearchFocus()
            End If

            Return bolResult

        End If
    End Function
#End Region


End Class
