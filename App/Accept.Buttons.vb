' Handles the toolbar buttons of the Accept page and defines the enums that index its grid
' columns, stored arrays and text boxes. Most handlers call Button_PreClick first, do their work
' through the page's search, accept and cancel methods, then register SetUnLockScreen('lockid') so
' the client lifts the lock it placed before posting back. The confirmation flows run in two
' passes: the first pass registers a dialog and exits, and on OK the client sets a cookie and
' replays the button's postback, so the second pass reads the cookie and acts. Acceptance state is
' shared through Me.IsAccept and the session keys IsAccept, VoterData, EnableElection and
' NEED_COUNTING, which the reset paths remove together.
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Public Class Accept
    Implements System.Web.SessionState.IRequiresSessionState

#Region "定数"
#End Region

#Region "画面設計"
#Region "オブジェクト定義"

#End Region

#End Region

#Region " 列挙定数 "

    ''' <summary> 選挙情報グリッド列 </summary>
    Protected Enum ElectionCol
        ''' <summary> 選択 </summary>
        選択
        ''' <summary> 受付可否 </summary>
        受付可否
        ''' <summary> 選挙名 </summary>
        選挙名
        ''' <summary> 受理日時 </summary>
        受理日時
        ''' <summary> 受付場所 </summary>
        受付場所
        ''' <summary> 男 </summary>
        男
        ''' <summary> 女 </summary>
        女
        ''' <summary> 計 </summary>
        計
        ''' <summary> 交付日 </summary>
        交付日
        ''' <summary> 受付区分 </summary>
        受付区分
        ''' <summary> 投票事由 </summary>
        投票事由
        ''' <summary> 投票方法 </summary>
        投票方法
        ''' <summary> 投票立会人1 </summary>
        投票立会人1
        ''' <summary> 投票立会人2 </summary>
        投票立会人2
        ''' <summary> 代理事由 </summary>
        代理事由
        ''' <summary> 代理補助者1 </summary>
        代理補助者1
        ''' <summary> 代理補助者2 </summary>
        代理補助者2
        ''' <summary> グリッドの列数 </summary>
        [Length]
    End Enum

    ''' <summary> キー入力種別 </summary>
    Private Enum KeyKind
        ''' <summary> 氏名検索 </summary>
        氏名検索 = 900
        ''' <summary> 検索 </summary>
        検索 = 901
        ''' <summary> 受付 </summary>
        受付 = 902
    End Enum

    ''' <summary>
    ''' 受付可否情報格納配列　用インデックス
    ''' </summary>
    Private Enum ListNum
        ''' <summary> 画面状態 </summary>
        画面状態

        ''' <summary> 受付可否 </summary>
        受付可否

        ''' <summary> 投票情報 </summary>
        投票情報

        ''' <summary> 個人番号 </summary>
        個人番号

        ''' <summary> 名簿区分 </summary>
        名簿区分

        ''' <summary> 執行日 </summary>
        執行日

        ''' <summary> 立会人氏名 </summary>
        立会人氏名

        ''' <summary> 選挙人台帳 </summary>
        選挙人台帳

        ''' <summary> 受付可否情報 </summary>
        受付可否情報

        ''' <summary> 世帯コード </summary>
        世帯コード
    End Enum

    ''' <summary> 投票数グリッド列 </summary>
    Protected Enum VoteCol
        ''' <summary> 選挙名 </summary>
        選挙名
        ''' <summary> 男 </summary>
        男
        ''' <summary> 女 </summary>
        女
        ''' <summary> 計 </summary>
        計
    End Enum

    ''' <summary> 選挙人情報格納配列 </summary>
    Private Enum colNum
        ''' <summary> 投票区 </summary>
        投票区
        ''' <summary> 簿冊 </summary>
        簿冊
        ''' <summary> ページ </summary>
        ページ
        ''' <summary> 行 </summary>
        行
        ''' <summary> 性別 </summary>
        性別
        ''' <summary> 執行ID </summary>
        執行ID
        ''' <summary> 執行日 </summary>
        執行日
        ''' <summary> 町丁目 </summary>
        町丁目
    End Enum

    ''' <summary>
    ''' Each member has the same ordinal as the colNum member in the same position, so the two enums
    ''' address parallel slots; for example txtBookNum and 簿冊 are both 1, and lblTownName and 町丁目
    ''' are both 7.
    ''' </summary>
    Private Enum colTxtBoxNum
        ''' <summary> 投票場コード </summary>
        txtPollsCode
        ''' <summary> 簿冊番号 </summary>
        txtBookNum
        ''' <summary> ページ番号 </summary>
        txtPageNum
        ''' <summary> 行番号 </summary>
        txtLineNum
        ''' <summary> 性別コード </summary>
        txtGenderCode
        ''' <summary> 執行ID </summary>
        txtExeDayID
        ''' <summary> 執行日 </summary>
        txtExecuteDay
        ''' <summary> 町丁目 </summary>
        lblTownName
    End Enum

#End Region

#Region " 変数 "


#End Region

#Region "ボタン"


    ''' <summary>
    ''' btn2 and btn3 share this handler, which clears the current voter and search; only the
    ''' control that gets focus afterwards differs.
    ''' </summary>
    Protected Sub btn2_3_Click(sender As System.Object, e As System.EventArgs) Handles btn2.Click, btn3.Click
        grdElectionList.Visible = True
        grdVoteList.Visible = False
        Button_PreClick(sender, e)
        Dim btnText As String = String.Empty

        ' The button caption minus any "<br />" becomes the button name shown in the confirmation
        ' message.
        If sender.Equals(btn2) Then
            btnText = btn2.Text.Replace("<br />", String.Empty).Trim
        ElseIf sender.Equals(btn3) Then
            btnText = btn3.Text.Replace("<br />", String.Empty).Trim
        End If

        Dim ActionScript As String
        Dim strQus As String
        Dim strSwitch As String
        Dim searchActionScript As String
        ' The confirmation runs only when the setting is on and a voter is open but not yet
        ' accepted. A missing, empty or "false" ConfirmClear cookie shows the dialog. Any other
        ' value means the user already confirmed, so the flow jumps to ClearConfirmed and the search is
        ' cleared.
        If AppGlobal.System.AcceptClearAttention = True AndAlso (Me.State = FormAcceptStateKind.DATA And Me.IsAccept = False) Then
            If Request.Cookies(C_CONFIRMCLEAR) Is Nothing OrElse Request.Cookies(C_CONFIRMCLEAR).Value.Length = 0 Then

            ElseIf Not Request.Cookies(C_CONFIRMCLEAR).Value.Equals("false") Then
                GoTo ClearConfirmed
            End If
            ' An empty or missing ConfirmClear cookie falls through the empty branch above to
            ' here, so the dialog is shown.
            AppGlobal.Msg.Show(Me, MessageID.OTHERQUS画面消去確認F3, ACCEPT_TEXT, btnText, True)
            ActionScript = AppGlobal.Msg.mMsgScript
            If sender.Equals(btn2) Then
                ' The empty callback placeholder is replaced so that Cancel returns focus to the
                ' button that was pressed.
                ActionScript = ActionScript.Replace("function(r) {}", "function(r) {if (r == false) {$('#btn2').focus();}}")

            ElseIf sender.Equals(btn3) Then
                ActionScript = ActionScript.Replace("function(r) {}", "function(r) {if (r == false) {$('#btn3').focus();}}")
            End If

            ' The cookie lasts 30*60*1000 = 1,800,000 ms, that is 30 minutes from the click.
            strQus = "var date=new Date();date.setTime(date.getTime()+(30*60*1000));Cookies.set('ConfirmClear',true,{expires:date});"
            ' Cutting at the last "});" and appending text that ends in "});" inserts the OK
            ' branch just before the callback's closing sequence.
            ActionScript = ActionScript.Substring(0, ActionScript.LastIndexOf("});"))
            ' On OK, this sets the cookie and replays the button's own postback href, so this
            ' handler runs a second time and takes the ClearConfirmed path. Cancel leaves the cookie
            ' untouched and nothing posts back.
            ActionScript = ActionScript & "if(r===true){" & strQus & "eval($('#" & CType(sender, LinkButton).ClientID & "').attr('href'));}else{return};});"
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "QUS_4000", ActionScript, True)
            ' The first pass stops here, so nothing is cleared until the user has confirmed.
            Exit Sub
ClearConfirmed:
            strSwitch = Request.Cookies(C_CONFIRMCLEAR).Value
            ' ClearAllCookies also sets ConfirmClear back to "false", so the next clear asks
            ' again.
            If strSwitch.Equals("true") OrElse strSwitch.Equals(String.Empty) Then
                ClearAllCookies()
            End If
        End If
        ' These steps run whether or not a confirmation was needed, and they drop every trace of
        ' the previous acceptance from both the page and the session.
        If AcceptElectionID IsNot Nothing Then
            AcceptElectionID.Clear()
        End If
        Me.IsAccept = False
        Session.Remove("IsAccept")
        Session.Remove("VoterData")
        Session.Remove("EnableElection")
        Session.Remove("NEED_COUNTING")

        If sender.Equals(btn2) Then
            ClearControls()
            txtBirthday.Focus()
            Me.State = FormAcceptStateKind.NODATA
        ElseIf sender.Equals(btn3) Then
            ' For btn3 focus is set by client script after a 50 ms delay rather than by Focus() on
            ' the server.
            ClearControls()
            Me.State = FormAcceptStateKind.NODATA
            searchActionScript = String.Empty
            searchActionScript = "$(function(){setTimeout(function(){$('#txtNameKana').focus()},50)});"
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "setFocus", searchActionScript, True)
        End If


    End Sub

    ''' <summary>
    ''' クリック
    ''' </summary>
    Protected Sub btn4_Click(sender As System.Object,
                             e As System.EventArgs) Handles btn4.Click

        grdElectionList.Visible = True
        grdVoteList.Visible = False
        Button_PreClick(sender, e)

        Me.clearControlNumber()

    End Sub

    ''' <summary>
    ''' クリック
    ''' </summary>
    Protected Sub btn5_Click(sender As System.Object,
                             e As System.EventArgs) Handles btn5.Click

        ' Calls ActionButtonAccept with False, while btnAccept calls it with True.
        Button_PreClick(sender, e)

        ActionButtonAccept(False)

        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "S_UNLOCK", "SetUnLockScreen('lockid');", True)
    End Sub

    ''' <summary>
    ''' クリック
    ''' </summary>
    Protected Sub btn6_Click(sender As System.Object,
                             e As System.EventArgs) Handles btn6.Click

        Dim strQus As String
        Dim ActionScript As String

        ' A missing cookie or "false" shows the dialog. Any other value reaches the Else branch,
        ' where only "true" or an empty value updates the counts; other values only reset focus
        ' and unlock.
        If Request.Cookies(C_CONFIRMVOTENUM) Is Nothing OrElse Request.Cookies(C_CONFIRMVOTENUM).Value.Equals("false") Then
            strQus = "var date=new Date();date.setTime(date.getTime()+(30*60*1000));Cookies.set('ConfirmVoteNum',true,{expires:date});"
            ActionScript = Me.ShowQuestionBox(Me, "投票数を更新しますか？", True)
            ' Session("SELECT_TEXTBOX_ID") must already be set, because ToString on Nothing throws
            ' a NullReferenceException.
            ActionScript = ActionScript.Replace("function(r) {}", "function(r) {if (r == false) {$('#" & Session("SELECT_TEXTBOX_ID").ToString & "').focus();}}")
            ' This cut is taken at the first "});", whereas the btn2/btn3 flow cuts at the last
            ' one.
            ActionScript = ActionScript.Substring(0, ActionScript.IndexOf("});"))
            ' On OK the client also locks the screen before replaying the btn6 postback. The
            ' second pass registers the unlock below.
            ActionScript = ActionScript & "if(r===true){" & strQus & "eval($('#btn6').attr('href'));lockScreen('lockid');}else{return};});"
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "QUSVOTENUM", ActionScript, True)
            Exit Sub
        Else
            Dim strSwitch As String = Request.Cookies(C_CONFIRMVOTENUM).Value
            If strSwitch.Equals("true") OrElse strSwitch.Equals(String.Empty) Then
                ' Resetting the cookie to "false" makes the next btn6 click ask again.
                Response.Cookies(C_CONFIRMVOTENUM).Value = "false"
                If AcceptElectionID IsNot Nothing Then
                    AcceptElectionID.Clear()
                End If
                Me.IsAccept = False
                Session.Remove("IsAccept")
                Session.Remove("VoterData")
                Session.Remove("EnableElection")
                Session.Remove("NEED_COUNTING")

                ClearControls()
                Me.State = FormAcceptStateKind.NODATA

                ' The election grid is hidden and the vote-count grid is shown before GetVoteData
                ' fills it. Here Button_PreClick runs only after the state has been reset.
                grdElectionList.Visible = False
                grdVoteList.Visible = True
                Button_PreClick(sender, e)
                GetVoteData()
            End If
            SetDefaultSearchFocus()
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "S_UNLOCK", "SetUnLockScreen('lockid');", True)
        End If
    End Sub

    ''' <summary>
    ''' クリック
    ''' </summary>
    Protected Sub btn7_10_11_Click(sender As System.Object,
                                   e As System.EventArgs) Handles btn7.Click, btn10.Click, btn11.Click
        ' Redirect is called with endResponse False, so the current request finishes its lifecycle
        ' instead of aborting the thread.
        Button_PreClick(sender, e)
        If sender.Equals(btn7) Then
            '投票状況表
            Response.Redirect("VoteStateList.aspx", False)

        ElseIf sender.Equals(btn10) Then
            '選挙人名簿
            Response.Redirect("VoterList.aspx", False)

        ElseIf sender.Equals(btn11) Then
            'ログアウト
            RemoveSession()
            Session.Remove("JournalData")
            ' LoginMode is set in the session only after RemoveSession has run, so it survives
            ' into the login page.
            Session("LoginMode") = True
            Response.Redirect("Login.aspx", False)
        End If
    End Sub

    ''' <summary>
    ''' クリック
    ''' </summary>
    Protected Sub btn8_Click(sender As System.Object,
                             e As System.EventArgs) Handles btn8.Click
        Button_PreClick(sender, e)
        ' IsAccept is stored in the session as well, so later requests see the voter as accepted.
        If updateDeputy() Then
            Me.IsAccept = True
            Session("IsAccept") = Me.IsAccept
            Me.refreshShow()

            OnChangeState(FormState)

        Else
            Dim cScript As String = String.Empty

            ''ブランクの項目があった時の処理（updateDeputy が出したメッセージはここで登録する）
            cScript = AppGlobal.Msg.SetAcceptAlertScript(String.Empty, AppGlobal.Msg.mMsgScript, "")

            ''代理記載代理人入力ダイアログは updateDeputy が登録済み（ACCEPT_2204）。
            ''末尾の $('#cmb_DeputyReason').focus(); に続けると構文エラーになり、二重にも表示されるため登録しない。
            If cScript.IndexOf("jPromptDeputy") >= 0 Then
                cScript = String.Empty
            ElseIf cScript.Equals(String.Empty) Then
                ' When there is no message to show, focus is moved to the default search box
                ' instead.
                SetDefaultSearchFocus()
            End If

            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "SEARCHINF_1000", cScript, True)
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "S_UNLOCK", "SetUnLockScreen('lockid');", True)
        End If

    End Sub


    ''' <summary>
    ''' クリック
    ''' </summary>
    Protected Sub btn9_Click(sender As System.Object,
                             e As System.EventArgs) Handles btn9.Click

        Button_PreClick(sender, e)

        ' Passes the current male and female vote counts held in mVoteCountM and mVoteCountF.
        Me.DoCanecl(mVoteCountM, mVoteCountF)

        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "S_UNLOCK", "SetUnLockScreen('lockid');", True)
    End Sub

    ''' <summary>
    ''' クリック
    ''' </summary>
    Protected Sub btnSearch_Click(sender As Object,
                                  e As System.EventArgs) Handles btnSearch.Click


        grdElectionList.Visible = True
        grdVoteList.Visible = False

        ' The default search combines roll number and kana name with a bitwise Or.
        Dim kind As SearchKind = SearchKind.名簿番号 Or SearchKind.カナ氏名

        Dim bClear As Boolean
        ' The chain stops at the first non-blank box. For example, "12" in txtBookNum leaves
        ' bClear False and kind unchanged; only all eleven boxes being blank after Trim switches
        ' the search to 選挙人属性.
        If Me.SEARCH_選挙人属性1.Length > 0 Then
            bClear = txtPollsCode.Text.Trim.Length = 0
            If bClear = True Then bClear = txtBookNum.Text.Trim.Length = 0
            If bClear = True Then bClear = txtPageNum.Text.Trim.Length = 0
            If bClear = True Then bClear = txtLineNum.Text.Trim.Length = 0
            If bClear = True Then bClear = txtGenderCode.Text.Trim.Length = 0
            If bClear = True Then bClear = txtExeDayID.Text.Trim.Length = 0
            If bClear = True Then bClear = txtExecuteDay.Text.Trim.Length = 0
            If bClear = True Then bClear = txtNameKana.Text.Trim.Length = 0
            If bClear = True Then bClear = txtBirthday.Text.Trim.Length = 0
            If bClear = True Then bClear = txtNameKanji.Text.Trim.Length = 0
            If bClear = True Then bClear = txtGender.Text.Trim.Length = 0
            If bClear = True Then
                kind = SearchKind.選挙人属性
            End If
        End If

        Dim iMode As Integer
        Dim sCurValue As String

        ' A non-empty C_SEARCHKIND cookie marks a search started by key or barcode input. Its
        ' value picks the kind, and ClearCookie() is registered so the next postback does not
        ' reuse it.
        If Not Request.Cookies(C_SEARCHKIND) Is Nothing AndAlso Request.Cookies(C_SEARCHKIND).Value.Length > 0 Then

            sCurValue = Request.Cookies(C_SEARCHKIND).Value

            ' A value that is not numeric makes Integer.Parse throw.
            iMode = Integer.Parse(sCurValue)
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "Cookie_Key", "ClearCookie();", True)

            ' The cookie value is compared with SearchKind values and with KeyKind 900 or 901. Any
            ' other number keeps the kind worked out above.
            Select Case iMode
                Case SearchKind.バーコード
                    Me.traceActionLog("バーコード検索", e)

                    kind = SearchKind.バーコード
                Case SearchKind.名簿番号
                    Me.traceActionLog("名簿番号入力による検索", e)

                    kind = SearchKind.名簿番号
                Case KeyKind.氏名検索, KeyKind.検索
                    Me.traceActionLog("(キー入力によるボタンクリックと同等の処理実施)", e)

                    kind = SearchKind.名簿番号 Or SearchKind.カナ氏名
            End Select
        Else
            ' Button_PreClick runs only for a real click, not for a search triggered by the
            ' cookie.
            Button_PreClick(sender, e)
        End If

        Dim searchCount As Boolean
        ' A successful search clears acceptance. SearchWhere is removed only when
        ' Session("SearchCount") holds True, which DirectCast requires to be a Boolean.
        If actionSearch(kind) Then
            Me.IsAccept = False
            Session.Remove("IsAccept")
            If Session("SearchCount") IsNot Nothing Then
                searchCount = DirectCast(Session("SearchCount"), Boolean)
                If searchCount Then

                    Session.Remove("SearchWhere")
                End If

            End If
        End If
        ' The form state is refreshed whether or not the search succeeded.
        OnChangeState(FormState)
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "S_UNLOCK", "SetUnLockScreen('lockid');", True)

    End Sub

    ''' <summary>
    ''' クリック
    ''' </summary>
    Protected Sub btnAccept_Click(sender As Object,
                                  e As System.EventArgs) Handles btnAccept.Click

        Dim iMode As Integer
        Dim isBarcodeRead As Boolean
        If Not Request.Cookies(C_ACCEPTKIND) Is Nothing AndAlso Request.Cookies(C_ACCEPTKIND).Value.Length > 0 Then

            iMode = Integer.Parse(Request.Cookies(C_ACCEPTKIND).Value)

            ' Only the value 902 is logged. Any other numeric value is accepted silently, and
            ' Button_PreClick is skipped whenever the cookie is present.
            If iMode.Equals(KeyKind.受付) Then
                Me.traceActionLog("(キー入力によるボタンクリックと同等の処理実施)", e)

            End If

        Else
            Button_PreClick(sender, e)
        End If

        ' ClearCookie() is registered on every path through this handler, not only when the cookie
        ' was set.
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "Cookie_Key", "ClearCookie();", True)

        If mAcceptButtonKeyCount > 0 Then

            ' Both conditions must hold; for example, reaching DigitNumBarcode key presses within
            ' 1.5 seconds of mAcceptButtonKeyTime counts as a barcode read. The counter is reset
            ' before the check, so the next click starts from zero.
            isBarcodeRead = mAcceptButtonKeyCount >= DigitNumBarcode And Date.Now.Subtract(mAcceptButtonKeyTime).TotalSeconds < 2

            mAcceptButtonKeyCount = 0

            If isBarcodeRead Then
                ' A click detected as a barcode read only shows an informational message and exits
                ' without accepting.
                AppGlobal.Msg.Show(Me, MessageID.OTHERINFバーコード読取受付, ACCEPT_TEXT, True)
                ScriptManager.RegisterStartupScript(Me, Me.GetType(), "OTHERINF_4005", AppGlobal.Msg.mMsgScript, True)

                Exit Sub
            End If

        End If

        ' The voter data from the last search is restored from the session before the accept runs.
        If Session("VoterData") IsNot Nothing Then
            SetVoterData(DirectCast(Session("VoterData"), ArrayList))
        End If

        ActionButtonAccept(True)
        OnChangeState(FormState)

        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "S_UNLOCK", "SetUnLockScreen('lockid');", True)
    End Sub


    ''' <summary>
    ''' クリック
    ''' </summary>
    Protected Sub btnFamily_Click(sender As Object,
                                  e As System.EventArgs) Handles btnFamily.Click
        Button_PreClick(sender, e)

        ' The household search needs a voter on screen. In any other state the handler returns
        ' right after Button_PreClick.
        If Me.State <> FormAcceptStateKind.DATA Then
            Exit Sub
        End If

        ' The Boolean result of the household search is not used here.
        actionSearch(SearchKind.世帯コード)


        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "S_UNLOCK", "SetUnLockScreen('lockid');", True)
    End Sub


#End Region

#Region "メソッド"


    ''' <summary>
    ''' COOKIEを初期化する
    ''' </summary>
    Private Sub ClearAllCookies()
        ' The flag cookies go back to "false" and the kind or value cookies to empty. Handlers
        ' treat an empty C_SEARCHKIND or C_ACCEPTKIND as absent, so later clicks follow the normal
        ' click path.
        AppGlobal.Msg.mMsgScript = String.Empty
        Response.Cookies(C_ACCEPTINFO).Value = "false"
        Response.Cookies(C_REJECTINFO).Value = "false"
        Response.Cookies(C_REJECTVALUE).Value = String.Empty
        Response.Cookies(C_CANCELINFO).Value = "false"
        Response.Cookies(C_SEARCHKIND).Value = String.Empty
        Response.Cookies(C_ACCEPTKIND).Value = String.Empty
        Response.Cookies(C_CONFIRMCLEAR).Value = "false"
        Response.Cookies(C_CONFIRMCLEARNUM).Value = "false"
        Response.Cookies(C_CONFIRMVOTENUM).Value = "false"
        Response.Cookies(C_SHOWMEMO).Value = "false"
    End Sub

    ''' <summary>ボタンのON/OFFを行う</summary>
    ''' <param name="pLinkBtn">対になるコントロールID</param>
    ''' <param name="pEnable">ボタンを有効にする場合 true</param>
    Private Sub SetBtnEnable(pLinkBtn As LinkButton, pEnable As Boolean)
        ' LinkButton renders an anchor, on which a disabled attribute does not stop clicks, so
        ' pointer-events none is added as well and removed again on enable.
        With pLinkBtn
            If pEnable = True Then
                .Attributes.Remove("disabled")
                .Style.Remove("pointer-events")
            Else
                .Attributes.Add("disabled", "disabled")
                .Style.Add("pointer-events", "none")
            End If
        End With
    End Sub

    ''' <summary>
    ''' 現在の状態に応じた初期フォーカスを返す
    ''' </summary>
    Private Function GetFocusControl() As String
        Dim sTextboxId As String = String.Empty
        ' In barcode mode the ID comes from the TextBox stored in Session("SELECT_TEXTBOX"), which
        ' must be present or reading .ID throws.
        If FOCUS_DEFAULT_BARCODE Then
            sTextboxId = CType(Session("SELECT_TEXTBOX"), TextBox).ID
        Else
            ' An AcceptClear value other than KANA or BIRTHDAY returns an empty string.
            Select Case AppGlobal.System.AcceptClear
                Case AcceptClearKind.KANA
                    sTextboxId = txtNameKana.ID

                Case AcceptClearKind.BIRTHDAY
                    sTextboxId = txtNameKana.ID

            End Select
        End If

        Return sTextboxId

    End Function

    ''' <summary>
    ''' A click on btn12 posts back, and this handler adds no work of its own.
    ''' </summary>
    Protected Sub btn12_Click(sender As Object,
                              e As System.EventArgs) Handles btn12.Click

    End Sub

#End Region

End Class
