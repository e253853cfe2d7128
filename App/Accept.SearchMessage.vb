' After a voter search on the Accept page, decides which warnings to show and whether the accept
' button is locked, and separately fills the polls name label. searchVoterShowMessage checks
' terminal or user ID restrictions first, then the voted state, then per-election date rules,
' moves and restore dates, and stops early in several blocking cases. After each
' AppGlobal.Msg.Show, SetAcceptAlertScript is called with a local script string, and its result
' becomes the new string; that string is written back to AppGlobal.Msg.mMsgScript on most exits.
' The method also sets the page fields mLockAcceptButton and NeedContinuing and the session value
' NEED_COUNTING.
Imports System.Web.HttpContext
Imports System.Web.UI.WebControls

Partial Public Class Accept

#Region "定数"
#End Region

#Region "変数"
#End Region

    ''' <summary>
    ''' Most dialogs appear only when isShowMessage is True, but the lock flag, the early returns
    ''' and NeedContinuing are decided the same way either way.
    ''' </summary>
    Private Sub searchVoterShowMessage(
    ByRef staVoter As FormBasisAcceptBase.InfoVoterState _
  , ByRef staElections As FormBasisAcceptBase.InfoElectionState() _
  , ByRef lngPersonNumber As Long _
  , ByRef strListKindCode As String _
  , ByRef datExecuteDay As DateTime _
  , ByRef datVoteInfo As DataTable _
  , ByRef txtDate As TextBox _
  , ByRef isShowMessage As Boolean _
  )

        Dim str受付文言 As String = ACCEPT_TEXT
        ' Running alert script: after each Show, SetAcceptAlertScript is given this value and the
        ' current mMsgScript, and its result replaces this value; the final value is stored back
        ' in AppGlobal.Msg.mMsgScript.
        Dim strMsg As String = String.Empty

        ' A terminal restriction comes before every other check; the message names the ward, the
        ' counting district or the accept-place names, depending on RestrictAccept.
        If staVoter.HasRestrictAccept Then

            If isShowMessage Then
                Select Case staVoter.RestrictAccept
                    Case FormBasisAcceptBase.PeriodKind.受付可能端末行政区外
                        Dim strPollsNames As String = MstConstituency.GetWardNameFromPolls(staVoter.CodePolls)
                        AppGlobal.Msg.Show(Me, MessageID.SEARCHINF端末受付不可管轄区, str受付文言, strPollsNames)
                        strMsg = AppGlobal.Msg.SetAcceptAlertScript(strMsg, AppGlobal.Msg.mMsgScript, "")
                    Case FormBasisAcceptBase.PeriodKind.受付可能端末開票区外
                        Dim strPollsNames As String = MstConstituency.GetCountingNameFromPolls(staVoter.CodePolls)
                        AppGlobal.Msg.Show(Me, MessageID.SEARCHINF端末受付不可管轄区, str受付文言, strPollsNames)
                        strMsg = AppGlobal.Msg.SetAcceptAlertScript(strMsg, AppGlobal.Msg.mMsgScript, "")
                    Case FormBasisAcceptBase.PeriodKind.受付可能開票区外
                        Dim strPollsNames() As String = MstConstituency.GetCanAcceptNames(staVoter.CodePolls)
                        ' The allowed names are joined with "・", so names A and B appear as "A・B"
                        ' after the accept place name.
                        AppGlobal.Msg.Show(Me, MessageID.SEARCHINF受付場所受付不可開票区, MstConstituency.GetAcceptName(AppGlobal.Terminal.AcceptPlaceCode), str受付文言, String.Join("・", strPollsNames))
                        strMsg = AppGlobal.Msg.SetAcceptAlertScript(strMsg, AppGlobal.Msg.mMsgScript, "")
                End Select
            End If
            ' This runs whether or not a message was built, so an unlisted RestrictAccept value or
            ' isShowMessage False still locks the button and sets mMsgScript to the empty script.
            mLockAcceptButton = True
            AppGlobal.Msg.mMsgScript = strMsg
        ElseIf staVoter.UserIDRestrictAccept Then    '利用者IDが投票区により制限されている

            Dim objConstituencyUser As New ConstituencyUser
            Dim strVoterArea As String = String.Empty

            ' The area message and the lock happen only when GetVoterArea returns True; otherwise
            ' this branch leaves both the button flag and mMsgScript unchanged.
            If objConstituencyUser.GetVoterArea(VoterState.CodePolls, AppGlobal.DB, strVoterArea) Then

                AppGlobal.Msg.Show(Me, MessageID.SEARCHINF端末受付不可エリア, str受付文言, strVoterArea)
                strMsg = AppGlobal.Msg.SetAcceptAlertScript(strMsg, AppGlobal.Msg.mMsgScript, "")

                mLockAcceptButton = True
                AppGlobal.Msg.mMsgScript = strMsg

            End If

        Else

            ' A non-empty text is shown with the PERSONINF受付済 message, but the checks below still
            ' run, so more messages can be added after it.
            Dim strMessage As String = searchVoterShowMessage_GetVotedState(staVoter, staElections, datVoteInfo)

            If Not String.IsNullOrEmpty(strMessage) Then

                If isShowMessage Then
                    AppGlobal.Msg.Show(Me, strMessage, MessageID.PERSONINF受付済)
                    strMsg = AppGlobal.Msg.SetAcceptAlertScript(strMsg, AppGlobal.Msg.mMsgScript, "")
                End If

            End If

            ' This is computed once and reused by the disabled-voter branch, by the early exit
            ' before the attribute check and by the transfer-message check further down.
            Dim isAllElectionDisenabled As Boolean = Me.checkAllElectionDisenabled(staElections)

            ' For a voter who is not enabled, the three area kinds are tested in this order, and
            ' the first match locks the button and returns; the multiple-election case runs only
            ' when none of them match.
            If Not staVoter.IsVoterEnabled Then

                If staVoter.HasKind(FormBasisAcceptBase.PeriodKind.受付可能端末行政区外) Then

                    '当日開票※以外

                    If isShowMessage Then
                        Dim strPollsNames As String = MstConstituency.GetWardNameFromPolls(staVoter.CodePolls)
                        AppGlobal.Msg.Show(Me, MessageID.SEARCHINF端末受付不可管轄区, str受付文言, strPollsNames)
                        strMsg = AppGlobal.Msg.SetAcceptAlertScript(strMsg, AppGlobal.Msg.mMsgScript, "")
                    End If

                    mLockAcceptButton = True
                    AppGlobal.Msg.mMsgScript = strMsg
                    Return

                ElseIf staVoter.HasKind(FormBasisAcceptBase.PeriodKind.受付可能端末開票区外) Then

                    '当日開票
                    If isShowMessage Then
                        Dim strPollsNames As String = MstConstituency.GetCountingNameFromPolls(staVoter.CodePolls)
                        AppGlobal.Msg.Show(Me, MessageID.SEARCHINF端末受付不可管轄区, str受付文言, strPollsNames)
                        strMsg = AppGlobal.Msg.SetAcceptAlertScript(strMsg, AppGlobal.Msg.mMsgScript, "")
                    End If

                    mLockAcceptButton = True
                    AppGlobal.Msg.mMsgScript = strMsg
                    Return

                ElseIf staVoter.HasKind(FormBasisAcceptBase.PeriodKind.受付可能開票区外) Then

                    If isShowMessage Then
                        '選挙時
                        Dim strPollsNames() As String = MstConstituency.GetCanAcceptNames(staVoter.CodePolls)
                        AppGlobal.Msg.Show(Me, MessageID.SEARCHINF受付場所受付不可開票区, MstConstituency.GetAcceptName(AppGlobal.Terminal.AcceptPlaceCode), str受付文言, String.Join("・", strPollsNames))
                        strMsg = AppGlobal.Msg.SetAcceptAlertScript(strMsg, AppGlobal.Msg.mMsgScript, "")
                    End If

                    mLockAcceptButton = True
                    AppGlobal.Msg.mMsgScript = strMsg
                    Return

                ElseIf Me.acceptNeedSelectElection Then

                    '選挙複数

                    Dim isAllVoterDisenabled As Boolean = isAllElectionDisenabled

                    ' isAllVoterDisenabled is True when every election is already disabled, or
                    ' else when no entry has ShowEnabledState; with three entries where only the
                    ' second is shown enabled, the loop stops at index 1 and the value is False.
                    If Not isAllVoterDisenabled Then

                        isAllVoterDisenabled = True
                        For i = 0 To staElections.Length - 1

                            If staElections(i).ShowEnabledState Then
                                isAllVoterDisenabled = False
                                Exit For
                            End If
                        Next i
                    End If

                    ' When nothing can be selected, the all-disabled message is shown and the
                    ' method returns, but the button is not locked on this path.
                    If isAllElectionDisenabled OrElse isAllVoterDisenabled Then
                        If isShowMessage Then
                            Me.searchVoterShowMessage_ShowAllDisenabledMessage()
                            strMsg = AppGlobal.Msg.SetAcceptAlertScript(strMsg, AppGlobal.Msg.mMsgScript, "")
                        End If
                        AppGlobal.Msg.mMsgScript = strMsg
                        Return
                    End If

                End If

                ' Or evaluates both sides here; a disabled voter gets past this point only when
                ' selection is needed and not every election is disabled.
                If (isAllElectionDisenabled = True Or Me.acceptNeedSelectElection = False) Then

                    AppGlobal.Msg.mMsgScript = strMsg
                    Return

                End If
            End If

            '選挙前
            If isAllElectionDisenabled = True Then
                ' This is reached for enabled voters too; it returns before the date checks below
                ' and shows the all-disabled message only on selection screens.
                If Me.acceptNeedSelectElection Then
                    If isShowMessage Then
                        Me.searchVoterShowMessage_ShowAllDisenabledMessage()
                        strMsg = AppGlobal.Msg.SetAcceptAlertScript(strMsg, AppGlobal.Msg.mMsgScript, "")
                    End If
                End If
                AppGlobal.Msg.mMsgScript = strMsg
                Return
            End If

            Dim statusCodeAttribute As String = staVoter.CodeAttribute

            ' Attribute codes "2" and "5" add a document-presentation warning on the listed
            ' screens only; there is no return here, so later messages can still be added.
            If statusCodeAttribute = "2" OrElse
                     statusCodeAttribute = "5" Then

                'now date
                If FormIndexOperate.Is投票受付(Me.Index) Or
                   FormIndexOperate.Is入場券再発行(Me.Index) Or
                   Me.Index = FormIndex.不在_投票所 Or
                   FormIndexOperate.Is不在交付(Me.Index) Then

                    If isShowMessage Then
                        AppGlobal.Msg.Show(Me, MessageID.PERSONINF書類呈示船員南極)    '2016/02/17 21:13:36 Add
                        strMsg = AppGlobal.Msg.SetAcceptAlertScript(strMsg, AppGlobal.Msg.mMsgScript, "")
                    End If

                End If

            End If

            Dim datNow As DateTime = NowDateTime.Date
            Dim datInput As DateTime = GetInputDate(txtDate)
            ' When GetInputDate returns DateTime.MinValue, the vote day falls back to today's
            ' date, so intCurrent and intVoteDay are then equal.
            If datInput.Equals(DateTime.MinValue) Then
                datInput = datNow
            End If

            ' Both dates become integers through DateToInteger, so the later checks against move
            ' and restore dates are plain integer comparisons.
            Dim intCurrent As Integer = DateToInteger(datNow)
            Dim intVoteDay As Integer = DateToInteger(datInput)

            Dim str転出選挙名 As String = String.Empty
            ' The moved-voter warning needs all three of these: the AcceptMovedNoneMessage
            ' setting, one of the listed screen kinds, and an enabled voter flagged IsMoved.
            Dim isShowMetingForMoved As Boolean = AppGlobal.System.AcceptMovedNoneMessage
            If isShowMetingForMoved Then
                If Not (FormIndexOperate.Is投票受付(Me.Index) OrElse FormIndexOperate.Is入場券再発行(Me.Index) OrElse FormIndexOperate.Is不在返票以外(Me.Index)) Then
                    isShowMetingForMoved = False
                End If
                If isShowMetingForMoved Then
                    If Not staVoter.IsVoterEnabled OrElse Not staVoter.IsMoved Then
                        isShowMetingForMoved = False
                    End If
                End If
            End If

            ' The loop gives this an inverted meaning: it stays True only when no election is
            ' enabled both for the voter on the vote day and by its own date, so later checks read
            ' True as meaning nothing is acceptable.
            Dim isAllElectionEnabled As Boolean = True
            For electionIndex = 0 To staElections.Length - 1 Step +1

                Dim bolResult As Boolean = False
                Dim INVALID_DATE_KIND As New FormBasisAcceptBase.PeriodKind
                ' IsDateEnabled also fills INVALID_DATE_KIND with the period kind behind a
                ' rejection; the special-case retry and the moved-election list both use that
                ' kind.
                Dim isVoterEnabled As Boolean = staVoter.IsDateEnabled(staElections(electionIndex).Election.WorkKindCode, intVoteDay, bolResult, INVALID_DATE_KIND, Me.Index)

                If Not isVoterEnabled Then
                    ' IsVoterEnabledSpecialCase can override a rejection based on that kind, and a
                    ' voter enabled this way counts as enabled for isAllElectionEnabled and is
                    ' left out of the moved list.
                    isVoterEnabled = Me.IsVoterEnabledSpecialCase(INVALID_DATE_KIND)
                End If

                If isVoterEnabled = True AndAlso staElections(electionIndex).IsDateEnabled(intVoteDay) Then
                    isAllElectionEnabled = False
                End If
                ' Only rejections caused by one of the three move kinds add the election's
                ' official name to the list.
                If isShowMetingForMoved = True AndAlso isVoterEnabled = False Then
                    Select Case INVALID_DATE_KIND
                        Case FormBasisAcceptBase.PeriodKind.県内転出
                            str転出選挙名 = str転出選挙名 & "↓　" & staElections(electionIndex).Election.OfficialName
                        Case FormBasisAcceptBase.PeriodKind.国外転出
                            str転出選挙名 = str転出選挙名 & "↓　" & staElections(electionIndex).Election.OfficialName
                        Case FormBasisAcceptBase.PeriodKind.県外転出
                            str転出選挙名 = str転出選挙名 & "↓　" & staElections(electionIndex).Election.OfficialName
                    End Select
                End If
            Next
            '2015/08/31 能動宣告日警告追加
            If isShowMetingForMoved = True AndAlso Not String.IsNullOrEmpty(str転出選挙名) Then
                If isShowMessage Then
                    AppGlobal.Msg.Show(Me, "↓" & str転出選挙名, MessageID.PERSONINF新住所地未登録)
                End If
            End If
            '2015/08/31 能動宣告日警告追加

            '2015/09/04 ins Start
            If staVoter.Restore <> Integer.MinValue Then
                ' At most one restoration message is shown, for the first election whose date is
                ' not enabled. The restore date sits in period row INDEX_ADD (1); the loop ends
                ' there either way.
                For electionIndex = 0 To staElections.Length - 1 Step +1
                    If staElections(electionIndex).IsDateEnabled(intVoteDay) = False Then
                        If isShowMessage Then
                            Select Case InfoVoterState.INDEX_ADD
                                Case 0
                                    AppGlobal.Msg.Show(Me, MessageID.PERSONINF再転入回復日あり, GetDateIntJP(staVoter.Restore))
                                Case 1
                                    AppGlobal.Msg.Show(Me, MessageID.PERSONINF再転入回復日あり, GetDateIntJP(staVoter.Restore))
                            End Select
                        End If
                        Exit For
                    End If
                Next
            End If
            '2015/09/04 ins End

            If Me.acceptNeedSelectElection Then
                ' On a selection screen where no election is acceptable, a restore date later than
                ' the vote day shows the re-entry message and ends the method at once, before the
                ' steps that update NeedContinuing and mMsgScript.
                If isAllElectionEnabled = True Then

                    If staVoter.HasKind(FormBasisAcceptBase.PeriodKind.再転入回復日指定) AndAlso
                       intVoteDay < staVoter.Restore Then
                        AppGlobal.Msg.Show(Me, MessageID.PERSONINF再転入回復日あり, GetDateIntJP(staVoter.Restore))
                        Exit Sub
                    End If
                End If
            End If

            ' This is reset on every search so a flag from an earlier voter is not kept. It is set
            ' and stored in Session only for a moved voter with a 県政 election.
            NeedContinuing = False
            If Me.acceptNeedSelectElection() Then
                If staVoter.HasMoved(ChangeCodeKind00.県内転出) Then
                    Dim intMoveDay As Integer = staVoter.GetMoveDate(ChangeCodeKind00.県内転出)
                    ' The check runs when the in-prefecture move day is before the vote day or
                    ' before today; one 県政 election is enough, and the loop exits after it.
                    If intMoveDay < intVoteDay Or intMoveDay < intCurrent Then
                        For electionIndex = 0 To staElections.Length - 1 Step +1
                            If staElections(electionIndex).Election.WorkKindCode = ElectionWorkKind.県政 Then
                                ' The same value is also stored in Session under NEED_COUNTING, so
                                ' it outlives this request.
                                NeedContinuing = MESSAGE_ENABLED_書類呈示引続居住証明
                                Session("NEED_COUNTING") = NeedContinuing

                                If isShowMessage Then
                                    AppGlobal.Msg.Show(Me, MessageID.PERSONINF書類呈示引続居住証明)
                                    strMsg = AppGlobal.Msg.SetAcceptAlertScript(strMsg, AppGlobal.Msg.mMsgScript, "")

                                End If
                                Exit For
                            End If
                        Next
                    End If

                End If
            End If

            ' This runs only on selection screens and only for voters with no restore date, where
            ' Integer.MinValue marks none; each move kind below can end the method with the
            ' no-acceptable-election message.
            If Me.acceptNeedSelectElection And staVoter.Restore = Integer.MinValue Then
                ' All three move checks share this flag: once one check clears it, it stays False,
                ' so a later move kind can return only if every earlier check left it True.
                Dim isOutOfDateMove As Boolean = True
                If staVoter.HasMoved(ChangeCodeKind00.県内転出) Then
                    Dim intMoveDay As Integer = staVoter.GetMoveDate(ChangeCodeKind00.県内転出)
                    ' With a move day before the vote day, the flag stays True unless some enabled
                    ' election is 県政 or 国政; a move day on or after the vote day clears it
                    ' outright.
                    If intMoveDay < intVoteDay Then
                        For tempIndex = 0 To staElections.Length - 1 Step +1
                            Dim tempEnabled As Boolean = False
                            Dim INVALID_DATA_KIND As New FormBasisAcceptBase.PeriodKind
                            tempEnabled = staVoter.IsDateEnabled(staElections(tempIndex).Election.WorkKindCode, intVoteDay, tempEnabled, INVALID_DATA_KIND, Me.Index)
                            ' An address move is accepted if 県政 or 国政 is enabled.
                            ' The two moves below accept only 国政.
                            If tempEnabled AndAlso (staElections(tempIndex).Election.WorkKindCode = ElectionWorkKind.県政 Or
                               staElections(tempIndex).Election.WorkKindCode = ElectionWorkKind.国政) Then
                                isOutOfDateMove = False
                                Exit For
                            End If
                        Next
                    ElseIf intMoveDay >= intVoteDay Then
                        isOutOfDateMove = False

                    End If

                    ' The return also needs isAllElectionEnabled, meaning no election passed the
                    ' per-election date check above.
                    If isOutOfDateMove And isAllElectionEnabled Then
                        If isShowMessage Then
                            AppGlobal.Msg.Show(Me, MessageID.SEARCHINF受付可能選挙なし)
                            strMsg = AppGlobal.Msg.SetAcceptAlertScript(strMsg, AppGlobal.Msg.mMsgScript, "")
                        End If
                        AppGlobal.Msg.mMsgScript = strMsg
                        Return
                    End If
                End If

                ' This follows the same pattern as the check above, but only an enabled 国政
                ' election clears the flag.
                If staVoter.HasMoved(ChangeCodeKind00.国外転出) Then
                    Dim intMoveDay As Integer = staVoter.GetMoveDate(ChangeCodeKind00.国外転出)
                    If intMoveDay < intVoteDay Then
                        For tempIndex = 0 To staElections.Length - 1 Step +1
                            Dim tempEnabled As Boolean = False
                            Dim INVALID_DATA_KIND As New FormBasisAcceptBase.PeriodKind
                            tempEnabled = staVoter.IsDateEnabled(staElections(tempIndex).Election.WorkKindCode, intVoteDay, tempEnabled, INVALID_DATA_KIND, Me.Index)
                            If tempEnabled AndAlso staElections(tempIndex).Election.WorkKindCode = ElectionWorkKind.国政 Then
                                isOutOfDateMove = False
                                Exit For
                            End If
                        Next
                    ElseIf intMoveDay >= intVoteDay Then
                        isOutOfDateMove = False

                    End If

                    If isOutOfDateMove And isAllElectionEnabled Then
                        If isShowMessage Then
                            AppGlobal.Msg.Show(Me, MessageID.SEARCHINF受付可能選挙なし)
                            strMsg = AppGlobal.Msg.SetAcceptAlertScript(strMsg, AppGlobal.Msg.mMsgScript, "")
                        End If
                        AppGlobal.Msg.mMsgScript = strMsg
                        Return
                    End If
                End If

                ' This works like the 国外転出 check, applied to moves out of the prefecture.
                If staVoter.HasMoved(ChangeCodeKind00.県外転出) Then
                    Dim intMoveDay As Integer = staVoter.GetMoveDate(ChangeCodeKind00.県外転出)
                    If intMoveDay < intVoteDay Then
                        For tempIndex = 0 To staElections.Length - 1 Step +1
                            Dim tempEnabled As Boolean = False
                            Dim INVALID_DATA_KIND As New FormBasisAcceptBase.PeriodKind
                            tempEnabled = staVoter.IsDateEnabled(staElections(tempIndex).Election.WorkKindCode, intVoteDay, tempEnabled, INVALID_DATA_KIND, Me.Index)
                            If tempEnabled AndAlso staElections(tempIndex).Election.WorkKindCode = ElectionWorkKind.国政 Then
                                isOutOfDateMove = False
                                Exit For
                            End If
                        Next
                    ElseIf intMoveDay >= intVoteDay Then
                        isOutOfDateMove = False

                    End If

                    If isOutOfDateMove And isAllElectionEnabled Then
                        If isShowMessage Then
                            AppGlobal.Msg.Show(Me, MessageID.SEARCHINF受付可能選挙なし)
                            strMsg = AppGlobal.Msg.SetAcceptAlertScript(strMsg, AppGlobal.Msg.mMsgScript, "")
                        End If
                        AppGlobal.Msg.mMsgScript = strMsg
                        Return
                    End If
                End If

            End If

            '2016/03/02 16:00:11 Add Start
            '2016/02/17 21:11:29 ifにてOR条件に受付ボタンを追加

            '2016/05/13 15:42:20 Add 不在者対応
            If FormIndexOperate.Is投票受付(Me.Index) OrElse FormIndexOperate.Is入場券再発行(Me.Index) OrElse FormIndexOperate.Is不在交付(Me.Index) Then

                ' The transfer warning applies on the accept, reissue and absentee-issue screens
                ' when AcceptTransMessage is on; the empty Then branch below skips it on a
                ' selection screen where every election is disabled.
                If AppGlobal.System.AcceptTransMessage AndAlso
                   VoterState.IsVoterEnabled Then

                    '2016/02/17 21:09:50 Update Start 
                    If acceptNeedSelectElection() AndAlso isAllElectionDisenabled Then
                    Else
                        ' AcceptTransDate goes through DateToInteger, so IsDoubleDate receives the
                        ' same integer form used for the vote day.
                        If staVoter.IsDoubleDate(DateToInteger(AppGlobal.System.AcceptTransDate)) Then

                            If isShowMessage Then
                                AppGlobal.Msg.Show(Me, MessageID.PERSONINF新住所地未登録)    '2016/02/17 21:13:36 Add
                                strMsg = AppGlobal.Msg.SetAcceptAlertScript(strMsg, AppGlobal.Msg.mMsgScript, "")
                            End If

                        End If
                    End If

                    '2016/02/17 21:09:57 Update End 

                End If

            End If

            '2016/03/02 16:00:21 Add End

            '2016/02/29 20:10:44 Add Start

            If Me.acceptNeedSelectElection() Then

                Dim isShowAlartAllElectionDisenabled As Boolean = True
                For tempIndex = 0 To staElections.Length - 1 Step +1
                    If staElections(tempIndex).IsDateEnabled(intVoteDay) Then
                        isShowAlartAllElectionDisenabled = False
                        Exit For
                    End If
                Next

            End If
            '2016/02/29 20:10:50 Add End

            AppGlobal.Msg.mMsgScript = strMsg

        End If
    End Sub

    ''' <summary>
    ''' Fills lblPollsName with the polling place name when SHOW_POLLING_PLACE is on and such a name
    ''' exists, and otherwise falls back to the polls name; the header label is set to match
    ''' whichever name was used.
    ''' </summary>
    Private Sub setPollsNameText(ByRef strCode As String)
        ' This is the default header when no name is found: the polling-place header when
        ' SHOW_POLLING_PLACE is on, and the polls-name header otherwise.
        Dim blnHeaderIsPollsName As Boolean = Not SHOW_POLLING_PLACE

        Dim strPollingPlaceOrPollsName As String = String.Empty

        ' For example, with SHOW_POLLING_PLACE on and a code whose place name trims to empty, the
        ' flag stays False and the next block tries the polls name, switching the header to the
        ' polls-name header if one is found.
        If SHOW_POLLING_PLACE AndAlso Not String.IsNullOrEmpty(strCode) Then
            strPollingPlaceOrPollsName = MstConstituency.GetPollsPlaceName(strCode).Trim

            If Not String.IsNullOrEmpty(strPollingPlaceOrPollsName) Then
                blnHeaderIsPollsName = False
            End If
        End If

        ' An empty strCode skips both lookups and leaves the label blank.
        If String.IsNullOrEmpty(strPollingPlaceOrPollsName) AndAlso Not String.IsNullOrEmpty(strCode) Then
            strPollingPlaceOrPollsName = MstConstituency.GetPollsName(strCode).Trim

            If Not String.IsNullOrEmpty(strPollingPlaceOrPollsName) Then
                blnHeaderIsPollsName = True
            End If

        End If

        lblPollsName.Text = strPollingPlaceOrPollsName

        If blnHeaderIsPollsName Then
            lblHPollsName.Text = HEADER_TEXT_POLLS_NAME
        Else
            lblHPollsName.Text = HEADER_TEXT_POLLING_PLACE_NAME
        End If
    End Sub

End Class
