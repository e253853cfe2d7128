' Handles the accept page's actions: cancelling and accepting a shown voter, refreshing the
' election grid's acceptability text and colors for a date, and building the search condition used
' to find voters. actionSearch passes one WHERE string and one ORDER string by reference through a
' chain of actionSearch_Check… methods. Each method appends its own condition and the chain stops
' at the first one that fails, after which searchVoter runs. DoAccept re-evaluates the election
' grid, can hold the accept back for a client-side confirmation round trip that uses a cookie, and
' then calls Accept and refreshShow. Messages are built in the shared AppGlobal.Msg.mMsgScript
' buffer, which methods clear, read and register as ScriptManager startup scripts. Grid rows,
' ElectionState entries and the vote counter arrays are all matched by the same row index.
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Public Class Accept
    Implements System.Web.SessionState.IRequiresSessionState

#Region " 定数定義 "
#End Region

#Region " フィールド定義 "

#End Region

#Region " バーコード読取用プロパティ・フィールド・定数 "

#End Region

#Region " 宣言 "

#End Region

#Region " 受付ボタンクリック時処理 "
    ''' <summary>
    ''' 取消処理
    ''' </summary><remarks></remarks>
    Protected Sub DoCanecl(Optional ByRef wVoteM() As Integer = Nothing, Optional ByRef wVoteF() As Integer = Nothing)
        'モードチェック
        If Me.State <> FormAcceptStateKind.DATA Then
            ' Cancel acts only while a voter record is shown. In any other state the method
            ' returns at once, and neither the counters nor the display change.
            Exit Sub
        End If
        Dim bolOK As Boolean
        '状態遷移チェック
        bolOK = Me.Cancel()
        If bolOK = True Then
            ' Vote counters are adjusted only from the voter list view, when they are passed. Other
            ' views still refresh after a successful cancel.
            If Me.Index = FormIndex.当日_投票 AndAlso wVoteM IsNot Nothing AndAlso wVoteF IsNot Nothing Then

                ' The shown voter's 性別 value, converted by GetInteger, picks which counter array
                ' is decremented below.
                Dim kbn As Integer = GetInteger(DataVoter("性別"))
                Dim wListVote As New ArrayList

                wListVote.Clear()
                ' Collects the indexes of rows that are both checked and show 投票済 in the 受付可否
                ' column. Only those rows have a counter decremented.
                For i As Integer = 0 To grdElectionList.Rows.Count - 1
                    Dim row As GridViewRow = grdElectionList.Rows(i)
                    ' The checkbox must be the second control in the 選択 cell, or CType throws.
                    ' Because this is a non-short-circuit And, both the checkbox cast and the text
                    ' compare run on every row.
                    If CType(row.Cells(ElectionCol.選択).Controls(1), CheckBox).Checked = True And row.Cells(ElectionCol.受付可否).Text = "投票済" Then
                        wListVote.Add(i)
                    End If
                Next

                ' Counters are matched to grid rows by index, so wVoteM and wVoteF must line up
                ' with the grid rows. A count already at zero stays at zero. A 性別 value other than
                ' 1 (男) or 2 (女) changes neither array.
                For j As Integer = 0 To wVoteM.Length - 1
                    ' Looks for row j in the collected list, and Exit For stops at the first
                    ' match, so a row is decremented at most once per cancel. Example: rows 0 and
                    ' 2 collected, kbn = 2, wVoteF = {3,1,5} gives {2,1,4}, and wVoteM is left
                    ' unchanged.
                    For i As Integer = 0 To wListVote.Count - 1
                        If j = GetInteger(wListVote(i)) Then
                            Select Case kbn
                                Case 1
                                    If wVoteM(j) > 0 Then
                                        wVoteM(j) -= 1
                                    End If
                                Case 2
                                    If wVoteF(j) > 0 Then
                                        wVoteF(j) -= 1
                                    End If
                            End Select
                            Exit For
                        End If
                    Next
                Next
            End If
        End If
        ' This runs for every view whenever Cancel returned True, after any counter adjustment, so
        ' the redrawn screen and the state change reflect the cancel.
        If bolOK = True Then
            '表示更新
            Me.refreshShow()
            '状態設定
            Me.OnChangeState(FormState)
        End If
    End Sub
#End Region

#Region " デフォルトフォーカス位置の設定 "
    ''' <summary>
    ''' デフォルトのフォーカス位置を設定する
    ''' </summary>
    ''' <remarks>
    ''' 継承先で上書きする重複での設定は不要
    ''' </remarks>
    Protected Sub SetDefaultSearchFocus()
        ' Starts as Nothing. If no branch below picks a box, no Focus call is made and the
        ' browser's default focus applies.
        Dim txtSetFocus As TextBox = Nothing
        '世帯カードから来た
        If AppGlobal.System.UseFamilyBarcode And (Me.Index = FormIndex.返戻_世帯) Then
            'フォーカスをセットしない
        Else
            'バーコード読み取り？
            If FOCUS_DEFAULT_BARCODE Then
                ' With barcode focus as the default, the box is whatever the session holds under
                ' SELECT_TEXTBOX. An absent entry gives no focus, and a non-TextBox value makes
                ' DirectCast throw.
                txtSetFocus = DirectCast(Me.Session("SELECT_TEXTBOX"), TextBox)
            Else

                ' Only the KANA and BIRTHDAY clear kinds send focus to the kana name box. Any
                ' other AcceptClear value leaves focus unset.
                Select Case AppGlobal.System.AcceptClear
                    Case AcceptClearKind.KANA, AcceptClearKind.BIRTHDAY
                        txtSetFocus = txtNameKana
                End Select

            End If
        End If

        'フォーカスセット
        If Not (txtSetFocus Is Nothing) Then
            txtSetFocus.Focus()
            If txtSetFocus.Text.Length > 0 Then
                ' The select-on-focus script is attached only when the box already has text, so
                ' the old value is highlighted and typing replaces it.
                txtSetFocus.Attributes.Add("onfocus", "this.select();")
            End If
        End If
        txtSetFocus = Nothing
    End Sub
#End Region

#Region " 選挙一覧の選挙可否状態・表示色を更新 "

    ''' <summary>
    ''' 選挙一覧を更新する
    ''' </summary>
    ''' <param name="ctlTxtDate">更新日</param>
    ''' <returns>更新日での選挙可否状態</returns>
    ''' <remarks></remarks>
    Protected Overridable Function SetElectionEnabled(ByRef ctlTxtDate As TextBox) As Boolean
        ' Turns the box's text into a date with GetInputDate and forwards it to the Date overload,
        ' which in turn judges by date (isUseDate True).
        Return SetElectionEnabled(Me.GetInputDate(ctlTxtDate))
    End Function

    ''' <summary>
    ''' 選挙一覧を更新する
    ''' </summary>
    ''' <param name="datDate">更新日</param>
    ''' <returns>更新日での選挙可否状態</returns>
    ''' <remarks></remarks>
    Protected Overridable Function SetElectionEnabled(ByRef datDate As Date) As Boolean
        ' Supplies True for isUseDate, so this form of the call always judges acceptability by the
        ' given date.
        Return SetElectionEnabled(datDate, True)
    End Function

    ''' <summary>
    ''' 選挙一覧を更新する
    ''' </summary>
    ''' <param name="datDate">更新日</param>
    ''' <param name="isUseDate">日付を使用して選挙可否状態を判断するならTrue，選挙期間を使用するならFalse</param>
    ''' <returns>更新日での選挙可否状態</returns>
    ''' <remarks></remarks>
    Protected Overridable Function SetElectionEnabled(ByRef datDate As Date, ByRef isUseDate As Boolean) As Boolean

        ' When either the voter state or the election state array has not been loaded, the grid is
        ' left untouched and False is returned.
        If VoterState Is Nothing Or ElectionState Is Nothing Then
            Return False
        End If
        ' Uses the page's current voter state and election state array for the full evaluation.
        Return SetElectionEnabled(datDate, isUseDate, VoterState, ElectionState)
    End Function

    ''' <summary>
    ''' 選挙一覧を更新する
    ''' </summary>
    ''' <param name="ctlTxtDate">更新日</param>
    ''' <param name="isUseDate">日付を使用して選挙可否状態を判断するならTrue，選挙期間を使用するならFalse</param>
    ''' <returns>更新日での選挙可否状態</returns>
    ''' <remarks></remarks>
    Protected Overridable Function SetElectionEnabled(ByRef ctlTxtDate As TextBox, _
            ByRef isUseDate As Boolean, ByRef staVoter As FormBasisAcceptBase.InfoVoterState, _
            ByRef staElections() As FormBasisAcceptBase.InfoElectionState) As Boolean

        ' Same date conversion as the single-box overload, but with the caller's states instead of
        ' the page's own.
        Return SetElectionEnabled(Me.GetInputDate(ctlTxtDate), isUseDate, staVoter, staElections)
    End Function

    ''' <summary>
    ''' 選挙一覧を更新する
    ''' </summary>
    ''' <param name="datDate">更新日</param>
    ''' <param name="isUseDate">日付を使用して選挙可否状態を判断するならTrue，選挙期間を使用するならFalse</param>
    ''' <returns>更新日での選挙可否状態</returns>
    ''' <remarks></remarks>
    Protected Overridable Function SetElectionEnabled(ByRef datDate As Date, _
            ByRef isUseDate As Boolean, ByRef staVoter As FormBasisAcceptBase.InfoVoterState, _
            ByRef staElections() As FormBasisAcceptBase.InfoElectionState) As Boolean

        '戻り値のデフォルトを設定
        SetElectionEnabled = True

        ' The date is turned into its integer form once, and that value is used for every election
        ' row.
        Dim intDate As Integer = Me.DateToInteger(datDate)
        Dim bolIsEnabled As Boolean      '   選挙可否フラグ False=すべて受付不可

        '選挙一覧を更新
        For i As Integer = 0 To staElections.Length - 1
            ' Election entries past the last grid row are skipped. Grid rows past the end of the
            ' array keep their earlier text and colors.
            If i <= grdElectionList.Rows.Count - 1 Then
                Dim bolIsPeriod As Boolean = False
                Dim bolIsPeriodKind As FormBasisAcceptBase.PeriodKind = FormBasisAcceptBase.PeriodKind.None
                Dim bolIsPeriodMustInput As Boolean = False
                ' The three period values are reset for each row before being passed by reference.
                ' Whatever GetElectionEnabled leaves in them decides the row's colors and text
                ' below.
                bolIsEnabled = GetElectionEnabled( _
                        intDate, isUseDate, staVoter, staElections(i), _
                        bolIsPeriod, bolIsPeriodKind, bolIsPeriodMustInput)
                ' Element 0 of the returned array is applied as the row background and element 1
                ' as the foreground.
                Dim aColor As Drawing.Color() = GetCanAcceptElectionColor(bolIsEnabled, bolIsPeriodKind, bolIsPeriodMustInput)
                Dim strText As String = GetCanAcceptElectionText( _
                        bolIsEnabled, bolIsPeriodKind, bolIsPeriodMustInput, staElections(i).VoteState, staVoter.IsVoterEnabled, staElections(i).IsElectionEnabled)
                ' This 受付可否 text is the value DoCanecl later compares with 投票済 when it picks rows
                ' for counter adjustment.
                grdElectionList.Rows(i).Cells(ElectionCol.受付可否).Text = strText
                grdElectionList.Rows(i).BackColor = aColor(0)
                grdElectionList.Rows(i).ForeColor = aColor(1)
            End If
        Next

        ' Per-row results go only to the grid. The function's own value is set to True at the
        ' start and is not changed in the loop.
        Return SetElectionEnabled

    End Function

#End Region

#Region " 検索、および結果の表示 "

#End Region

#Region " 受付"

    ''' <summary>
    ''' 受付処理
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Function DoAccept(ByRef bolAccept As Boolean) As Boolean
        'モードチェック
        If Me.State <> FormAcceptStateKind.DATA Then Return False
        ' When a check-date box exists, the grid is re-evaluated for its date first, so the
        ' message and accept steps below work against current row states.
        If TxtAcceptCheckDay IsNot Nothing Then Me.SetElectionEnabled(TxtAcceptCheckDay)
        ' The confirmation path applies only to a real accept (bolAccept True) with
        ' AcceptShowMessage configured. Otherwise the method goes straight to Accept.
        If AppGlobal.System.AcceptShowMessage Then
            If (bolAccept) Then
                ' Selecting an election that cannot be accepted stops here with False. The message
                ' script has already been registered by the check.
                If acceptCheckSelectElection() = False Then
                    Return False
                Else
                    Dim strmsg As String
                    Dim strscript As String
                    ' Empties the shared buffer so that only this Msg.Show call's script is read
                    ' back below.
                    AppGlobal.Msg.mMsgScript = String.Empty

                    ' First round trip: with the cookie absent or set to "false", the page only
                    ' emits the confirmation dialog. The client script sets a cookie named
                    ' AcceptInfo, while the server reads C_ACCEPTINFO, so both must name the same
                    ' cookie for the repeated postback to get past this check.
                    If Me.Request.Cookies(C_ACCEPTINFO) Is Nothing OrElse _
                       Me.Request.Cookies(C_ACCEPTINFO).Value.Equals("false") = True Then

                        '受付のメッセージ確認
                        AppGlobal.Msg.Show(Me, MessageID.ACCEPTQUS受付実施, ACCEPT_TEXT)     '受付確認メッセージを表示しますがよろしいですか？

                        '処理確認
                        strscript = AppGlobal.Msg.mMsgScript
                        ' Swaps the message's empty callback for one that puts focus back on the
                        ' element whose ID is in session SELECT_TEXTBOX_ID when the user declines.
                        ' ToString throws if that session entry is missing.
                        strscript = strscript.Replace("function(r) {}", "function(r) {if (r == false) {$('#" & Me.Session("SELECT_TEXTBOX_ID").ToString() & "').focus();}}")

                        'クッキーを一時的に作成する
                        strmsg = "var date=new Date();" & _
                                 "date.setTime(date.getTime()+(30*60*1000));" & _
                                 "Cookies.set('AcceptInfo',true,{expires:date});"

                        'スクリプト作成
                        strscript = strscript.Substring(0, strscript.IndexOf("});"))
                        ' The script is cut at its first "});" and given a new ending. On OK it
                        ' sets the cookie for 30*60*1000 = 1,800,000 ms (30 minutes), evaluates
                        ' btnAccept's postback href to submit again and locks the screen. If the
                        ' message script has no "});", IndexOf returns -1 and Substring throws.
                        strscript = strscript & "if(r===true){" & strmsg & "eval($('#btnAccept').attr('href'));" & _
                                                "SetLockScreen('lockid');" & _
                                               "}else{return};});"
                        'スクリプトの実行
                        System.Web.UI.ScriptManager.RegisterStartupScript(Me, Me.GetType, "ACCEPT_2050", strscript, True)

                        ' Nothing is accepted on this round trip. The actual accept happens on the
                        ' postback that the confirmation script triggers.
                        Return False
                    End If

                    ' On the confirmed postback the response resets the cookie to "false", so the
                    ' next accept asks again. Any other cookie value skips the reset and still
                    ' goes on to accept.
                    If Me.Request.Cookies(C_ACCEPTINFO).Value.Equals("true") OrElse Me.Request.Cookies(C_ACCEPTINFO).Value.Equals(String.Empty) Then
                        'クッキーが作成されていれば削除
                        Me.Response.Cookies(C_ACCEPTINFO).Value = "false"
                    End If
                End If
            End If
        End If

        Dim bolLabelPrint As Boolean         '   ラベル印刷有無
        Dim bolAcceptDone As Boolean         '   受付結果

        '受付
        bolLabelPrint = bolAccept And PrintLabelForm And PrintLabel
        ' A label is printed only for a real accept, and only when both PrintLabelForm and
        ' PrintLabel are set.
        bolAcceptDone = Me.Accept(bolAccept, bolLabelPrint)
        ' The display refresh and after-accept processing run only when Accept reports success.
        ' The method returns Accept's result as is.
        If bolAcceptDone Then
            '表示更新
            Me.refreshShow()
            '受付処理後処理
            Me.DoAcceptAfter(bolAccept, bolLabelPrint)
        End If

        Return bolAcceptDone

    End Function

    ''' <summary>受付対象の選挙が選択されているかチェックする</summary>
    ''' <returns>True-選択されている、False-選択されていない</returns>
    ''' <remarks></remarks>
    Private Function acceptCheckSelectElection() As Boolean
        ' Same check as the list overload, without collecting the selected rows.
        Return acceptCheckSelectElection(Nothing)
    End Function
    ''' <summary>受付対象の選挙が選択されているかチェックする</summary>
    ''' <param name="intSelectRows">選択されていれば、選択されている行番号を格納</param>
    ''' <returns>True-選択されている、False-選択されていない</returns>
    ''' <remarks></remarks>
    Private Function acceptCheckSelectElection(ByRef intSelectRows As ArrayList) As Boolean
        If Not (intSelectRows Is Nothing) Then
            ' Empties the caller's list first, so rows from an earlier call are never returned.
            intSelectRows.Clear()
        End If
        ' When the 選択 column is hidden, no check is made, the result is True and the list stays
        ' empty.
        If Not acceptNeedSelectElection() Then
            '1件しかなければ、チェックしない
            Return True
        End If
        '選挙選択チェック
        For i As Integer = 0 To Me.grdElectionList.Rows.Count - 1
            ' Each checked row is judged by the ElectionState entry at the same index, so
            ' ElectionState needs at least as many entries as the grid has rows.
            If DirectCast(Me.grdElectionList.Rows(i).Cells(ElectionCol.選択).Controls(1), CheckBox).Checked Then
                If ElectionState(i).ShowEnabledState = False Then
                    Dim strscript As String
                    '受付時　選挙名を選択してください。
                    AppGlobal.Msg.Show(Me, MessageID.ACCEPTINF不可選挙選択, ACCEPT_TEXT)

                    strscript = AppGlobal.Msg.mMsgScript
                    ' Replace changes every "});" in the message script, adding a callback that
                    ' returns focus to the session's selected text box once the message closes.
                    strscript = strscript.Replace("});", "}, function(r) {$('#" & Me.Session("SELECT_TEXTBOX_ID").ToString() & "').focus();});")

                    '受付時　選挙名を選択してください。
                    System.Web.UI.ScriptManager.RegisterStartupScript(Me, Me.GetType, "ACCEPTINF_2251", strscript, True)
                    ' On failure the list is emptied, so the caller never gets a partial
                    ' selection.
                    If Not (intSelectRows Is Nothing) Then
                        intSelectRows.Clear()
                    End If
                    Return False
                End If
                If Not (intSelectRows Is Nothing) Then
                    intSelectRows.Add(i)
                End If
            End If
        Next
        ' A visible column with no row checked also returns True, with an empty list.
        Return True
    End Function
    ''' <summary>選挙選択チェック（選挙選択列が表示している場合）を行うかを判定する</summary>
    ''' <returns>True-チェックする、False-チェックしない</returns>
    ''' <remarks></remarks>
    Private Function acceptNeedSelectElection() As Boolean
        ' The decision rests only on whether the 選択 column is visible.
        Return grdElectionList.Columns(ElectionCol.選択).Visible
    End Function
#End Region

#Region " 検索処理（検索キーの解析） "

    ''' <summary>
    ''' 検索実行
    ''' </summary>
    ''' <param name="intSearchKind">検索条件</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function actionSearch(ByVal intSearchKind As Integer) As Boolean

        ' strWhere and strOrder are passed by reference through every check method. Each method
        ' appends to them, so the order of checks below sets the order of conditions.
        Dim bolResult As Boolean = False
        Dim strWhere As String = String.Empty
        Dim strOrder As String = String.Empty
        ' Stays Integer.MinValue unless the barcode check supplies an election ID.
        Dim intElectionID As Integer = Integer.MinValue

        Me.ClearConditionKanjisimeiSex()
        ' Clears the shared message buffer so that scripts registered by the checks carry only
        ' messages from this search.
        AppGlobal.Msg.mMsgScript = String.Empty

        ' The attribute condition is added automatically only when AcceptAbsentDifferentAttr is
        ' off and SEARCH_選挙人属性1 has a value.
        Dim bolCheckedAttr As Boolean = Not AppGlobal.System.AcceptAbsentDifferentAttr
        If bolCheckedAttr Then
            bolCheckedAttr = Not String.IsNullOrEmpty(SEARCH_選挙人属性1)
        End If

        Dim bolBarcodeKbn As Boolean = False

        '受付バーコード
        If (intSearchKind And SearchKind.バーコード) = SearchKind.バーコード Then

            bolResult = actionSearch_CheckBarcodeSearch(strWhere, strOrder, intElectionID)
            ' Records only whether the barcode check succeeded. If the attribute check then fails,
            ' bolResult is False while this flag stays True, so the manual-field checks are
            ' skipped and the search ends with False.
            bolBarcodeKbn = bolResult
            If bolResult And bolCheckedAttr Then
                bolResult = actionSearch_CheckAttributeSearch(strWhere, strOrder)
            End If
        End If

        ' When no barcode was requested or the barcode check failed, the manual-key checks run. A
        ' failed barcode result is overwritten here, so with kind バーコード plus カナ氏名 and a bad
        ' barcode the kana search still runs.
        If bolBarcodeKbn = False Then

            '他の入力項目が空かどうか
            bolResult = actionSearch_CheckOtherInput(intSearchKind)

            '番号検索（バーコード、世帯バーコード）
            If bolResult And (intSearchKind And SearchKind.名簿番号) = SearchKind.名簿番号 Then
                ' Each later check runs only while bolResult is still True, so the first failing
                ' check ends the chain with its own message.
                bolResult = actionSearch_CheckNumberSearch(strWhere, strOrder)
            End If

            'かな検索（世帯バーコード除く）
            If bolResult And (intSearchKind And SearchKind.カナ氏名) = SearchKind.カナ氏名 Then
                bolResult = actionSearch_CheckKanaSearch(strWhere, strOrder)
            End If

            '世帯選択
            If bolResult And (intSearchKind And SearchKind.世帯コード) = SearchKind.世帯コード Then
                bolResult = actionSearch_CheckFamilySearch(strWhere, strOrder)
            End If

            '属性チェックがある場合
            If bolResult And ((intSearchKind And SearchKind.選挙人属性) = SearchKind.選挙人属性 Or bolCheckedAttr) Then
                ' Runs for an explicit attribute search and also whenever bolCheckedAttr forces
                ' the attribute condition onto other searches.
                bolResult = actionSearch_CheckAttributeSearch(strWhere, strOrder)
            End If

            '世帯選択
            If bolResult And (intSearchKind And SearchKind.世帯バーコード) = SearchKind.世帯バーコード Then
                bolResult = actionSearch_CheckFamilyBarcodeSearch(strWhere, strOrder)
            End If
        End If

        'デシジョンテーブル（検索データチェック）
        If bolResult And strWhere.Length < 1 Then
            ' All checks passed but none added a condition, meaning no key was entered. A message
            ' is shown and the gender box is cleared.
            AppGlobal.Msg.Show(Me, MessageID.SEARCHINF条件未設定)
            Dim script As String = AppGlobal.Msg.SetAcceptAlertScript("", AppGlobal.Msg.mMsgScript, "")
            System.Web.UI.ScriptManager.RegisterStartupScript(Me, Me.GetType, "SEARCHINF_1000", script, True)

            txtGender.Text = String.Empty
            bolResult = False
        End If

        If bolResult = False Then
            ' On failure a record that is already shown stays shown (DATA). Any other state
            ' becomes NODATA.
            If (Me.State <> FormAcceptStateKind.DATA) Then
                Me.State = FormAcceptStateKind.NODATA
            End If
            Return bolResult
        End If

        ' The flags compare the whole kind value. A combined kind therefore counts as none of
        ' 世帯コード, バーコード or 世帯バーコード, and only a pure 選挙人属性 search passes False. The
        ' searchVoter result does not change the return value.
        If Me.searchVoter(strWhere, strOrder, True, True, _
                                        intSearchKind <> SearchKind.選挙人属性, _
                                        intElectionID, _
                                        intSearchKind = SearchKind.世帯コード, _
                                        intSearchKind = SearchKind.バーコード, _
                                        intSearchKind = SearchKind.世帯バーコード) Then
        End If

        Return bolResult

    End Function

#Region "各検索条件のチェック処理（SQL文に条件の追記を含む"

    ''' <summary>
    ''' 検索SQL文の追記（属性検索）
    ''' </summary>
    ''' <param name="strSqlWhere"></param>
    ''' <param name="strSqlOrder"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function actionSearch_CheckAttributeSearch(ByRef strSqlWhere As String, ByRef strSqlOrder As String) As Boolean

        'パラメータのチェック
        If SEARCH_選挙人属性1.Length < 1 Then
            ' Without a first attribute value this screen cannot search by attribute, so an alert
            ' is registered and False is returned.
            AppGlobal.Msg.Show(Me, MessageID.SEARCHINF検索不可画面属性)
            AppGlobal.Msg.mMsgScript = AppGlobal.Msg.SetAcceptAlertScript("", AppGlobal.Msg.mMsgScript, "")
            System.Web.UI.ScriptManager.RegisterStartupScript(Me, Me.GetType, "SEARCHINF_1003", AppGlobal.Msg.mMsgScript, True)
            Return False
        End If

        'SQL連結
        If strSqlWhere.Length > 0 Then
            ' Joins onto an earlier condition with AND. The ORDER string is joined through
            ' AddSqlOrderString instead.
            strSqlWhere = strSqlWhere & " AND "
        End If
        ' Two attribute values give an IN condition on both. Otherwise the condition is equality
        ' with the first value only.
        If SEARCH_選挙人属性1.Length > 0 And SEARCH_選挙人属性2.Length > 0 Then
            strSqlWhere &= "d.[選挙人属性]IN(" & Me.GetSqlStringValue(SEARCH_選挙人属性1) & "," & Me.GetSqlStringValue(SEARCH_選挙人属性2) & ")"
        Else
            strSqlWhere &= "d.[選挙人属性]=" & Me.GetSqlStringValue(SEARCH_選挙人属性1)
        End If

        ' First attribute "3" or "4" sorts by kana name. Any other value sorts by register
        ' position: polling district, book, page, line, then attribute.
        If SEARCH_選挙人属性1.Equals("3") Or SEARCH_選挙人属性1.Equals("4") Then
            strSqlOrder = Me.AddSqlOrderString(strSqlOrder, "d.[カナ氏名]ASC")
        Else
            '点字・音読者でない場合には
            strSqlOrder = Me.AddSqlOrderString(strSqlOrder, "d.[投票区コード]ASC,d.[簿冊番号]ASC,d.[頁番号]ASC,d.[行番号]ASC,d.[選挙人属性]ASC")
        End If

        Return True
    End Function

    ''' <summary>
    ''' 検索SQL文の追記（バーコード検索）
    ''' </summary>
    ''' <param name="strSqlWhere"></param>
    ''' <param name="strSqlOrder"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function actionSearch_CheckBarcodeSearch(ByRef strSqlWhere As String, _
            ByRef strSqlOrder As String, _
            ByRef intElectionID As Integer) As Boolean

        'パラメータのチェック
        If (mTxtBarcode Is Nothing) Then
            ' The search cannot read a barcode on a screen without a barcode box, so an alert is
            ' registered and False is returned.
            AppGlobal.Msg.Show(Me, MessageID.SEARCHINF検索不可画面バーコード)
            AppGlobal.Msg.mMsgScript = AppGlobal.Msg.SetAcceptAlertScript("", AppGlobal.Msg.mMsgScript, "")
            System.Web.UI.ScriptManager.RegisterStartupScript(Me, Me.GetType, "SEARCHINF_1004", AppGlobal.Msg.mMsgScript, True)
            Return False
        End If

        ' The second argument is True only when this form's accept kind is 期日前.
        Return Me.CheckBarcodeSearch(mTxtBarcode, FORM_ACCEPT_KIND = FormBasisAcceptBase.AcceptKind.期日前, strSqlWhere, strSqlOrder, intElectionID)

    End Function

    ''' <summary>
    ''' 検索SQL文の追記（世帯選択）
    ''' </summary>
    ''' <param name="strSqlWhere"></param>
    ''' <param name="strSqlOrder"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function actionSearch_CheckFamilySearch(ByRef strSqlWhere As String, ByRef strSqlOrder As String) As Boolean

        'パラメータのチェック
        If VoterFamilyCode = Long.MinValue Then
            ' Long.MinValue means no family code is known. The message depends on whether a voter
            ' is currently shown.
            If Me.State = FormAcceptStateKind.DATA Then
                AppGlobal.Msg.Show(Me, MessageID.SEARCHINF世帯検索不能)
                Dim script As String = AppGlobal.Msg.SetAcceptAlertScript("", AppGlobal.Msg.mMsgScript, "")
                System.Web.UI.ScriptManager.RegisterStartupScript(Me, Me.GetType, "SEARCHINF_1005", script, True)
            Else
                AppGlobal.Msg.Show(Me, MessageID.SEARCHINF世帯検索対象未表示)
                Dim script As String = AppGlobal.Msg.SetAcceptAlertScript("", AppGlobal.Msg.mMsgScript, "")
                System.Web.UI.ScriptManager.RegisterStartupScript(Me, Me.GetType, "SEARCHINF_1006", script, True)
            End If
            Return False
        End If

        'SQL連結
        If strSqlWhere.Length > 0 Then
            strSqlWhere = strSqlWhere & " AND "
            ' Unlike the attribute check, this also appends a comma to ORDER before
            ' AddSqlOrderString is called, whenever WHERE already has content.
            strSqlOrder = strSqlOrder & ","
        End If

        ' The family code is inserted as a number through ToString, without GetSqlStringValue.
        strSqlWhere &= "d.[世帯コード]=" & VoterFamilyCode.ToString()
        strSqlOrder = Me.AddSqlOrderString(strSqlOrder, "d.[投票区コード]ASC,d.[簿冊番号]ASC,d.[頁番号]ASC,d.[行番号]ASC")

        Return True

    End Function

    ''' <summary>
    ''' 検索SQL文の追記（世帯選択）
    ''' </summary>
    ''' <param name="strSqlWhere"></param>
    ''' <param name="strSqlOrder"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function actionSearch_CheckFamilyBarcodeSearch(ByRef strSqlWhere As String, ByRef strSqlOrder As String) As Boolean

        'パラメータのチェック
        If VoterFamilyBarCode = String.Empty Then
            ' An empty family barcode means nothing to search by. Unlike the family-code check,
            ' the raw message script is registered without SetAcceptAlertScript.
            If Me.State = FormAcceptStateKind.DATA Then
                AppGlobal.Msg.Show(Me, MessageID.SEARCHINF世帯検索不能)
                System.Web.UI.ScriptManager.RegisterStartupScript(Me, Me.GetType, "SEARCHINF_1005", AppGlobal.Msg.mMsgScript, True)
            Else
                AppGlobal.Msg.Show(Me, MessageID.SEARCHINF世帯検索対象未表示)
                System.Web.UI.ScriptManager.RegisterStartupScript(Me, Me.GetType, "SEARCHINF_1006", AppGlobal.Msg.mMsgScript, True)
            End If
            Return False
        End If

        'SQL連結
        If strSqlWhere.Length > 0 Then
            strSqlWhere = strSqlWhere & " AND "
            strSqlOrder = strSqlOrder & ","
        End If

        ' The family barcode is matched against the 予備４ column, passed through GetSqlStringValue
        ' like the other string values.
        strSqlWhere &= "d.[予備４]=" & Me.GetSqlStringValue(VoterFamilyBarCode)
        strSqlOrder = Me.AddSqlOrderString(strSqlOrder, "d.[投票区コード]ASC,d.[簿冊番号]ASC,d.[頁番号]ASC,d.[行番号]ASC")

        Return True

    End Function

    ''' <summary>
    ''' 検索SQL文の追記（かな検索）
    ''' </summary>
    ''' <param name="strSqlWhere"></param>
    ''' <param name="strSqlOrder"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function actionSearch_CheckKanaSearch(ByRef strSqlWhere As String, ByRef strSqlOrder As String) As Boolean
        ' CheckKanaSearch gets the kana, birthday, kanji and gender boxes and appends to both
        ' strings. The script registered next uses whatever mMsgScript holds, on success as well
        ' as failure.
        Dim bolResult As Boolean = Me.CheckKanaSearch(Me, txtNameKana, txtBirthday, txtNameKanji, txtGender, strSqlWhere, strSqlOrder)
        '当クラス内でバーコードのスクリプトセットが必要
        System.Web.UI.ScriptManager.RegisterStartupScript(Me, Me.GetType, "SEARCHINF_1002", AppGlobal.Msg.mMsgScript, True)

        Return bolResult
    End Function

    ''' <summary>
    ''' 検索SQL文の追記（番号検索）
    ''' </summary>
    ''' <param name="strSqlWhere"></param>
    ''' <param name="strSqlOrder"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function actionSearch_CheckNumberSearch(ByRef strSqlWhere As String, ByRef strSqlOrder As String) As Boolean
        ' Conditions are built on a copy, so the caller's WHERE changes only when every number
        ' field is valid.
        Dim strWhereBackup As String = strSqlWhere
        Dim intErrorIndex As Integer = -1
        ' A placeholder, replaced whenever an error index is set.
        Dim intMessageID As MessageID = CType(0, MessageID)

        ' The text box list and the item-kind list run in parallel, index for index.
        Dim arrNumber As ArrayList = getNumberTextboxArray()
        Dim arrNumKind As ArrayList = getNumberItemListArray()

        Dim inti As Integer
        ' Number fields must be filled from the first one on. An empty field is an error only when
        ' the field right after it has text. For example: polls code filled, book empty, page
        ' empty, line filled gives SEARCHINF名簿番号入力抜け at the page field (index 2), not at the book field.
        For inti = 0 To arrNumber.Count - 1
            Dim strText As String = CType(arrNumber(inti), TextBox).Text.Trim()
            If strText.Length > 0 Then
                ' GetNumberSearchSql appends the condition for a filled box to the copy. False
                ' marks that box as the error position.
                If Not GetNumberSearchSql(CType(arrNumKind(inti), BarcodeItemKind), strText, strWhereBackup) Then
                    intErrorIndex = inti
                    intMessageID = MessageID.SEARCHINF名簿番号入力不正     '入力エラーです。
                    System.Web.UI.ScriptManager.RegisterStartupScript(Me, Me.GetType, "SEARCHINF_1007", AppGlobal.Msg.mMsgScript, True)
                    Exit For
                End If
            Else
                'テキストなしでそれよりあとにあればエラー
                If inti < arrNumber.Count - 1 AndAlso CType(arrNumber(inti + 1), TextBox).Text.Trim.Length > 0 Then
                    intErrorIndex = inti
                    intMessageID = MessageID.SEARCHINF名簿番号入力抜け     '入力エラーです。
                    System.Web.UI.ScriptManager.RegisterStartupScript(Me, Me.GetType, "SEARCHINF_1008", AppGlobal.Msg.mMsgScript, True)
                    Exit For
                End If
            End If
        Next

        ' The copy starts from the caller's string, so a length below 1 means nothing was given
        ' before and nothing was entered here. True is returned then, leaving other search kinds
        ' to supply the condition.
        If strWhereBackup.Length < 1 And intErrorIndex < 0 Then
            Return True
        ElseIf intErrorIndex >= 0 Then
            AppGlobal.Msg.Show(Me, intMessageID)   '入力エラーです。
            Dim strID As String = CType(arrNumber(intErrorIndex), TextBox).ID
            ' The alert's closing script focuses the box that failed, found by the error index.
            Dim strScript As String = AppGlobal.Msg.SetAcceptAlertScript("", AppGlobal.Msg.mMsgScript, "$('#" & strID & "').focus();")
            System.Web.UI.ScriptManager.RegisterStartupScript(Me, Me.GetType, "SEARCHINF_100x", strScript, True)
            Return False
        Else
            arrNumber.Clear()
            arrNumKind.Clear()
            arrNumber = Nothing
            arrNumKind = Nothing
            strSqlOrder = Me.AddSqlOrderString(strSqlOrder, "d.[投票区コード]ASC,d.[簿冊番号]ASC,d.[頁番号]ASC,d.[行番号]ASC")
            ' Success: the copy with the new number conditions becomes the caller's WHERE, and a
            ' register-position ORDER has been added.
            strSqlWhere = strWhereBackup
        End If

        Return True

    End Function

    ''' <summary>
    ''' バーコード検索・世帯選択・かな検索・漢字検索・属性検索 以外の検索項目を設定できてないか見る。
    ''' </summary>
    ''' <param name="intSearchKind"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function actionSearch_CheckOtherInput(ByVal intSearchKind As Integer) As Boolean

        ' Only a pure family-code or family-barcode search skips this check. Combined kinds are
        ' still checked.
        If intSearchKind = SearchKind.世帯コード Or intSearchKind = SearchKind.世帯バーコード Then
            Return True
        End If

        Dim lblName As String = Nothing
        Dim txtControl As TextBox = Nothing

        'かな検索以外の可能性がある項目
        If (intSearchKind And SearchKind.名簿番号) <> SearchKind.名簿番号 Then
            If txtPollsCode.Text.Length > 0 Then
                txtControl = txtPollsCode
                lblName = lblPollsCode.Text
                ' The message uses the on-screen label and falls back to a fixed name when the
                ' label is empty.
                If lblName.Length < 1 Then lblName = "投票区コード"
            ElseIf txtBookNum.Text.Length > 0 Then
                txtControl = txtBookNum
                lblName = lblBookNum.Text
                If lblName.Length < 1 Then lblName = "簿冊番号"
            ElseIf txtPageNum.Text.Length > 0 Then
                txtControl = txtPageNum
                lblName = lblPageNum.Text
                If lblName.Length < 1 Then lblName = "頁番号"
            ElseIf txtLineNum.Text.Length > 0 Then
                txtControl = txtLineNum
                lblName = lblLineNum.Text
                If lblName.Length < 1 Then lblName = "行番号"
            ElseIf txtGenderCode.Text.Length > 0 Then
                txtControl = txtGenderCode
                lblName = lblGenderCode.Text
                If lblName.Length < 1 Then lblName = "性別"
            ElseIf txtExeDayID.Text.Length > 0 Then
                txtControl = txtExeDayID
                lblName = lblExeDayID.Text
                If lblName.Length < 1 Then lblName = "執行日ID"
            ElseIf txtExecuteDay.Text.Length > 0 Then
                txtControl = txtExecuteDay
                lblName = lblExecuteDay.Text
                If lblName.Length < 1 Then lblName = "執行日"
            End If
        End If

        ' Name, birthday and gender boxes are checked only when no number-area box was found and
        ' the kind lacks カナ氏名. Example: kind カナ氏名 only with 12 in the book box reports the book
        ' label.
        If (intSearchKind And SearchKind.カナ氏名) <> SearchKind.カナ氏名 Then
            '未入力のもの　修正　vs　追加作業中に発見
            'かな検索
            If lblName Is Nothing Then
                If txtNameKana.Text.Length > 0 Then
                    txtControl = txtNameKana
                    lblName = lblHNameKana.Text
                    If lblName.Length < 1 Then lblName = "カナ氏名"
                ElseIf txtNameKanji.Text.Length > 0 Then
                    txtControl = txtNameKanji
                    lblName = lblHNameKanji.Text
                    If lblName.Length < 1 Then lblName = "漢字氏名"
                ElseIf txtBirthday.Text.Length > 0 Then
                    txtControl = txtBirthday
                    lblName = lblHBirthday.Text
                    If lblName.Length < 1 Then lblName = "生年月日"
                ElseIf txtGender.Text.Length > 0 Then
                    txtControl = txtGender
                    lblName = lblHGender.Text
                    If lblName.Length < 1 Then lblName = "性別"
                End If
            End If
        End If


        ' A filled box that this search kind does not use blocks the search. The alert names the
        ' field and focuses its box.
        If Not lblName Is Nothing Then

            AppGlobal.Msg.Show(Me, MessageID.SEARCHINF入力不可項目入力済み, lblName)
            Dim scrt As String = String.Empty

            scrt = AppGlobal.Msg.SetAcceptAlertScript(String.Empty, _
                                                      AppGlobal.Msg.mMsgScript, _
                                                      "$('#" & txtControl.ID & "').focus();")


            System.Web.UI.ScriptManager.RegisterStartupScript(Me, Me.GetType, "SEARCHINF_1009", scrt, True)

            Return False
        End If

        Return True

    End Function

#End Region

#End Region

#Region " 検索や受付のキーの操作 "

    ''' <summary>
    ''' 入力系コントロールにkeydownイベントを追加する
    ''' </summary>
    ''' <param name="bolAddHandler">追加する時True</param>
    ''' <remarks></remarks>
    Private Overloads Sub addAcceptInputControlEvent(ByRef bolAddHandler As Boolean, Optional ByRef pnlControl As Control = Nothing)
        ' With no panel given, pnlAccept is used. Because the parameter is ByRef, a caller's
        ' Nothing variable is also set to pnlAccept.
        If pnlControl Is Nothing Then
            pnlControl = pnlAccept
        End If

        ' Visits only the panel's direct children, not nested controls, and passes over btnAccept.
        For Each ctl As Control In pnlControl.Controls
            If Not ctl.Equals(btnAccept) Then
            End If
        Next
    End Sub

    ''' <summary>
    ''' 全ページ共通ボタンにkeydownイベントを追加する。
    ''' Viewステート内では検索項目部・選挙人リスト部以外で定義されているもの
    ''' </summary>
    ''' <param name="bolAddHandler">追加する時True</param>
    ''' <remarks></remarks>
    Private Overloads Sub addCommonButtonEvent(ByRef bolAddHandler As Boolean)
    End Sub

    ''' <summary>
    ''' 全ページ共通ボタンにkeydownイベントを追加する
    ''' </summary>
    ''' <param name="cntParent">追加する時True</param>
    ''' <param name="bolAddHandler"></param>
    ''' <remarks></remarks>
    Private Overloads Sub addCommonButtonEvent(ByRef cntParent As Control, ByRef bolAddHandler As Boolean)

        ' Recurses into every control that is not a Button, so buttons at any depth are reached.
        ' btnFamily and btnAccept are passed over.
        For Each ctl As Control In cntParent.Controls
            If TypeOf ctl Is Button Then
                'クリックした時のpostBackのイベント内で呼ばれる処理内で処理の値を設定し、左枠再描画によるボタン更新後にkeydownイベントを発生させる
                If ctl.Equals(btnFamily) = False And ctl.Equals(btnAccept) = False Then
                    Dim btn As Button = CType(ctl, Button)
                    If bolAddHandler Then
                    End If
                End If
            Else
                Call addCommonButtonEvent(ctl, bolAddHandler)
            End If
        Next
    End Sub

#End Region

#Region " 共通コントロール領域表示 "

    ''' <summary>
    ''' 発番日変更時処理
    ''' </summary>
    ''' <param name="bolChecked"></param>
    ''' <param name="staElections"></param>
    ''' <remarks></remarks>
    Private Sub changeElectionListSelect(ByRef bolChecked As Boolean, ByRef staElections() As FormBasisAcceptBase.InfoElectionState)
        Dim intRow As Integer = Integer.MinValue
        For inti As Integer = 0 To Me.grdElectionList.Rows.Count - 1
        Next

        ' Turning selection off unchecks every row. Turning it on checks only rows whose state is
        ' acceptable and leaves other rows as they were, so a row checked earlier stays checked.
        ' staElections must cover every grid row.
        For inti As Integer = 0 To Me.grdElectionList.Rows.Count - 1
            If Not bolChecked Then
                DirectCast(Me.grdElectionList.Rows(inti).Cells(ElectionCol.選択).Controls(1), CheckBox).Checked = False
            Else
                If staElections(inti).ShowEnabledState Then    '受付可ならチェックを入れる
                    DirectCast(Me.grdElectionList.Rows(inti).Cells(ElectionCol.選択).Controls(1), CheckBox).Checked = True
                End If
            End If
        Next
        If intRow <> Integer.MinValue Then
        End If

    End Sub

    ''' <summary>
    ''' 発番日変更時処理
    ''' </summary>
    ''' <param name="bolChecked">True-ON False-OFF</param>
    ''' <remarks></remarks>
    Private Sub changeElectionListSelect(ByRef bolChecked As Boolean)
        Dim intRow As Integer = Integer.MinValue
        For inti As Integer = 0 To Me.grdElectionList.Rows.Count - 1

        Next

        ' Same selection rule as the overload above, but judged by the page's own ElectionState
        ' array, which must cover every grid row.
        For inti As Integer = 0 To Me.grdElectionList.Rows.Count - 1
            If Not bolChecked Then
                DirectCast(Me.grdElectionList.Rows(inti).Cells(ElectionCol.選択).Controls(1), CheckBox).Checked = False
            Else
                If ElectionState(inti).ShowEnabledState Then    '受付可ならチェックを入れる
                    DirectCast(Me.grdElectionList.Rows(inti).Cells(ElectionCol.選択).Controls(1), CheckBox).Checked = True
                End If
            End If
        Next
        If intRow <> Integer.MinValue Then
        End If

    End Sub

#End Region
End Class
