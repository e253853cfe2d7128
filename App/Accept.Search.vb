' Supports the acceptance page's number entry, voter search, result display and reset to an empty
' form. initializeNumberPanel uses the system settings to choose which number fields appear, and
' stores the first shown textbox in Session("SELECT_TEXTBOX"); clearControlNumber later focuses
' that textbox. SearchAgain and refreshShow lead into searchVoter, which loads data through
' SearchVoterAction, writes the journal, chains alert scripts and saves the voter into the
' session. SearchVoterDataShow fills the panels step by step from tables that are already loaded.
' Browser cookies, set by injected script and read on the next postback, carry the user's answers
' to the clear-confirmation and memo alerts.
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Public Class Accept


    ''' <summary>
    ''' コントロールの初期化
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub clearControlNumber()

        ' The confirmation only applies while a voter is shown (DATA) and has not been accepted
        ' yet; in any other state the form is cleared at once.
        If AppGlobal.System.AcceptClearAttention AndAlso (Me.State = FormAcceptStateKind.DATA And Not Me.IsAccept) Then
            ' A missing, empty or "false" cookie means the user has not yet confirmed the clear,
            ' so the page shows the question and stops instead of clearing.
            If (Me.Request.Cookies(C_CONFIRMCLEARNUM) Is Nothing OrElse Me.Request.Cookies(C_CONFIRMCLEARNUM).Value.Length = 0) _
                OrElse Me.Request.Cookies(C_CONFIRMCLEARNUM).Value.Equals("false") Then

                Dim title As String = Me.ACCEPT_TEXT
                ' Strips the line break markup from the button caption so it reads as plain text
                ' inside the message.
                AppGlobal.Msg.Show(Me, MessageID.OTHERQUS画面消去確認F4, title, Me.btn4.Text.Replace("<br />", String.Empty).Trim, False)
                Dim msgScript = AppGlobal.Msg.mMsgScript
                ' Fills the dialog's empty callback so that answering "no" returns focus to the
                ' clear button.
                msgScript = msgScript.Replace("function(r) {}", "function(r) {" & _
                       "if (r == false) {" & _
                       "$('#btn4').focus();" & _
                       "}" & _
                       "}")

                ' On OK, the script stores a 'ConfirmClearNum' cookie for 30 minutes (30*60*1000
                ' ms) and then runs btn4's href. The same clear request posts back again, and this
                ' time it takes the Else branch.
                Dim setCookie1 As String = "var date=new Date();date.setTime(date.getTime()+(30*60*1000));Cookies.set('ConfirmClearNum',true,{expires:date});"
                ' Cuts the generated script at its last "});" and appends a new callback ending,
                ' so the OK branch is placed inside the callback before it closes.
                msgScript = msgScript.Substring(0, msgScript.LastIndexOf("});"))
                msgScript = msgScript & "if(r===true){" & setCookie1 & "eval($('#btn4').attr('href'));}else{return};});"

                ScriptManager.RegisterStartupScript(Me, Me.GetType(), "QUS_4001", msgScript, True)

                ' Nothing is cleared on this request; the real clearing waits for the confirmed
                ' postback.
                Exit Sub

            Else

                ' A "true" cookie is the confirmation from the previous round, so the cookies are
                ' reset before clearing, and the next clear asks again.
                Select Case Me.Request.Cookies(C_CONFIRMCLEARNUM).Value
                    Case "true", String.Empty
                        Me.ClearAllCookies()
                    Case Else
                End Select

            End If
        End If

        '投票選挙ID格納
        If Not Me.AcceptElectionID Is Nothing Then Me.AcceptElectionID.Clear()

        ' Resetting the accept flag in both the field and the session keeps later requests from
        ' treating the cleared voter as accepted.
        Me.IsAccept = False

        Me.Session.Remove("IsAccept")

        '全てのコントロールの初期化
        Me.ClearControls()

        'Focusを加える
        CType(Me.Session("SELECT_TEXTBOX"), TextBox).Focus()

        ' Changes state only after the controls are cleared, so the NODATA screen starts empty.
        Me.State = FormAcceptStateKind.NODATA

        '既に読み込んだ有権者情報を破棄
        Me.Session.Remove("VoterData")
        ' These session entries are written by searchVoter on success; removing them keeps a later
        ' request from reusing the old voter.
        Me.Session.Remove("EnableElection")
        Me.Session.Remove("NEED_COUNTING")
    End Sub

    ''' <summary>
    ''' Lists the barcode item kinds of the visible number fields, in the same order as
    ''' getNumberTextboxArray, so the first entries of the two lists match one to one. This list can
    ''' have one extra trailing entry for the execute-day field.
    ''' </summary>
    Private Function getNumberItemListArray() As ArrayList
        Dim necessaryItems As New ArrayList
        If txtPollsCode.Visible Then
            necessaryItems.Add(BarcodeItemKind.投票区コード)
        End If
        If txtBookNum.Visible Then
            necessaryItems.Add(BarcodeItemKind.簿冊番号)
        End If
        If txtPageNum.Visible Then
            necessaryItems.Add(BarcodeItemKind.頁番号)
        End If
        If txtLineNum.Visible Then
            necessaryItems.Add(BarcodeItemKind.行番号)
        End If
        If txtGenderCode.Visible Then
            necessaryItems.Add(BarcodeItemKind.性別コード)
        End If
        If txtExeDayID.Visible Then
            necessaryItems.Add(BarcodeItemKind.執行日ID)
        End If
        If txtExecuteDay.Visible Then
            ' The execute-day item depends on the date style setting: GG adds the Western-year
            ' kind, JP adds the Japanese-era kind, and any other value adds nothing even when the
            ' field is visible.
            Select Case AppGlobal.System.AcceptExecuteDay
                Case AcceptExecuteDayKind.GG
                    necessaryItems.Add(BarcodeItemKind.執行日西暦)
                Case AcceptExecuteDayKind.JP
                    necessaryItems.Add(BarcodeItemKind.執行日和暦)
            End Select
        End If

        Return necessaryItems
    End Function

    ''' <summary>
    ''' Returns the visible number textboxes in panel order. The execute-day textbox is not included
    ''' here, unlike the item list above.
    ''' </summary>
    Private Function getNumberTextboxArray() As ArrayList
        Dim necessaryItems As New ArrayList
        If txtPollsCode.Visible Then
            necessaryItems.Add(txtPollsCode)
        End If
        If txtBookNum.Visible Then
            necessaryItems.Add(txtBookNum)
        End If
        If txtPageNum.Visible Then
            necessaryItems.Add(txtPageNum)
        End If
        If txtLineNum.Visible Then
            necessaryItems.Add(txtLineNum)
        End If
        If txtGenderCode.Visible Then
            necessaryItems.Add(txtGenderCode)
        End If
        If txtExeDayID.Visible Then
            necessaryItems.Add(txtExeDayID)
        End If
        Return necessaryItems
    End Function

    ''' <summary>
    ''' 投票選挙ＩＤ取得処理を行います。
    ''' </summary>
    ''' <remarks></remarks>
    Private Function getSelectElectionID(ByRef datVoteInfo As DataTable, _
                                        ByRef strCodeVote As String, _
                                        ByRef strKindVote As String, _
                                        ByRef strMessageActionName As String, _
                                        ByRef bolNotUsefulError As Boolean) As ArrayList
        ' Any failure for a checked election turns this False. The loop then stops and the caller
        ' gets Nothing instead of a list.
        Dim bolSuccess As Boolean = True

        '選挙IDを格納する配列
        Dim arlElectionID As New ArrayList

        Dim bolEnableCheck As Boolean
        ' A check is made only when the form needs an election choice and both the accept code and
        ' vote kind are non-empty. Otherwise an empty list (not Nothing) is returned.
        bolEnableCheck = acceptNeedSelectElection()
        If bolEnableCheck Then
            bolEnableCheck = False
            If strCodeVote IsNot Nothing AndAlso strKindVote IsNot Nothing Then
                If strCodeVote.Length > 0 Then bolEnableCheck = strKindVote.Length > 0
            End If
        End If
        If bolEnableCheck Then
            '選択した選挙ID取得
            Dim intCnt As Integer
            ' Grid row i is matched to ElectionState(i), so the grid must list elections in the
            ' same order as that array.
            For intCnt = 0 To grdElectionList.Rows.Count - 1
                ' The row checkbox is expected as the second control of the first cell; any other
                ' layout makes this cast fail.
                If CType(grdElectionList.Rows(intCnt).Cells(0).Controls(1), CheckBox).Checked Then
                    'チェックボックスがチェックされている場合
                    Dim intElectionID As Integer = Me.ElectionState(intCnt).Election.ID

                    'SQL文字列作成
                    Dim strFilter As String = "[選挙ID]=" & intElectionID.ToString _
                        & " AND [受付区分]=" & Me.GetSqlStringValue(strCodeVote) _
                        & " AND [投票状態]=" & Me.GetSqlStringValue(strKindVote) _
                        & " AND [取消日時] IS NULL"

                    '選挙が参加可能かの判断
                    Try
                        ' An election qualifies only if the vote info has a row for it with this
                        ' accept code and vote state and no cancel time. For example, checking
                        ' election 12 builds a filter for 選挙ID 12 plus those two codes.
                        Dim datEnableRows As DataRow() = datVoteInfo.Select(strFilter)
                        If datEnableRows.Length > 0 Then
                            'エラーなし。（処理を行う）
                            arlElectionID.Add(intElectionID)
                        Else
                            'エラーあり
                            If bolNotUsefulError Then
                                '投票種類が違うとエラー
                                If strMessageActionName.Length > 0 Then
                                    ' The message is shown only when an action name is given; the
                                    ' failure is recorded either way. When bolNotUsefulError is
                                    ' False, a non-matching election is just left out.
                                    AppGlobal.Msg.Show(Me, MessageID.ACCEPTINF不可選挙選択, strMessageActionName)
                                End If
                                bolSuccess = False
                            End If
                        End If
                    Catch ex As Exception
                        ' A bad filter or column name is reported with the filter text, and the
                        ' whole selection fails.
                        Me.ShowErrorBox(AppGlobal.User, "投票情報の確認中にエラーが発生しました。", ex, strFilter)
                        bolSuccess = False
                    End Try

                End If

                '失敗時は処理を中止する
                If Not bolSuccess Then Exit For
            Next
        End If

        If Not bolSuccess Then
            '失敗時は配列を空にする
            arlElectionID.Clear()
            ' Callers must tell Nothing (a failure, already reported) apart from an empty list (no
            ' election qualified).
            arlElectionID = Nothing
        End If

        Return arlElectionID
    End Function

    Private Function hasAcceptInputControlValue(Optional ByVal pnlControl As Control = Nothing) As Boolean
        Dim bolResult As Boolean = True

        If pnlControl Is Nothing Then pnlControl = Me.pnlAccept
        If CType(pnlControl, Panel).Enabled And pnlControl.Visible Then
            Dim nControl As Control
            For Each nControl In pnlControl.Controls
                If nControl.Equals(btnAccept) Then '受付ボタン
                    Continue For
                Else
                End If
            Next
        End If

        Return bolResult
    End Function

    Private Sub initializeControlsFromSystemSetting()
        ' Without loaded system settings, the controls keep their markup defaults.
        If AppGlobal.System Is Nothing Then Exit Sub
        '参照ボタンの表示
        btnFamily.Visible = AppGlobal.System.AcceptFamlyCodeUse

        ' Applies the personal-data font to the kanji name, and the address labels are passed with
        ' it both times.
        Me.SetFontForPersonal(lblNameKanji, lblAddress1, lblAddress2)
        Me.SetFontForPersonal(txtNameKanji, lblAddress1, lblAddress2)

        Dim iLoop As Integer
        For iLoop = 0 To tblJournal.Rows.Count - 1
            ' Journal row i holds its name label in the second cell with ID "lblBasisName" & i, so
            ' the IDs must follow row numbers.
            Dim nControl As Control = tblJournal.Rows(iLoop).Cells(1).FindControl("lblBasisName" & iLoop)
            Me.SetFontForPersonal(nControl, Nothing, Nothing)
        Next

        Me.SetFontForPersonal(lblChangeState, Nothing, Nothing)

        ' Both branches replace in opposite directions, so calling this again after a setting
        ' change still gives the matching caption: hiragana "かな" or katakana "カナ".
        Select Case AppGlobal.System.AcceptKanaText
            Case AcceptKanaTextKind.HIRAGANA
                lblHNameKana.Text = lblHNameKana.Text.Replace("カナ", "かな")
                btn3.Text = "かな氏名<br />クリア"
            Case Else
                lblHNameKana.Text = lblHNameKana.Text.Replace("かな", "カナ")
                btn3.Text = "カナ氏名<br />クリア"
        End Select
    End Sub

    ''' <summary>
    ''' 番号入力欄初期化処理を行います。
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub initializeNumberPanel()
        'フォーカスを移す位置の初期化
        mTxtBarcode = Nothing   '（部分一致検索時に使用）
        ' Tracks the last shown number field; each shown field below overwrites it, so the last
        ' one in panel order wins.
        mTxtListNumberEnd = Nothing   '（署名簿の最終番号　特殊動作時に使用）
        mLblMemo1 = Nothing   '（処理対象の画面項目名称　部分一致検索時に使用）
        mLblMemo2 = Nothing   '（処理対象の画面項目名称 2　部分一致検索時に使用）
        ' With no settings, the polls code and execute-ID fields become the defaults, and no
        ' session textbox is stored.
        If AppGlobal.System Is Nothing Then
            mTxtBarcode = txtPollsCode
            mTxtListNumberEnd = txtExeDayID
            Exit Sub
        End If

        ' intTxtBoxIdx is indexed by colNum column position. 0 marks a shown column and 1 a hidden
        ' one.
        Dim arr As Array = [Enum].GetValues(GetType(colNum))

        Dim intTxtBoxIdx() As Integer = New Integer(arr.Length) {}

        Dim width As String
        Dim intWidth As Integer = 0   '・・・表示項目幅
        Dim intPanelWidth As Integer = 0 '・・・パネル幅

        '投票所コード表示幅（文字）
        width = String.Empty

        'テーブルの幅取得
        If IsNumeric(Me.tblNumberField.Width) Then
            ' The table width must be a plain number to be used. Otherwise the width stays 0, and
            ' the town-name check below fails.
            intPanelWidth = CInt(tblNumberField.Width)
        End If

        Dim fldExistence As Boolean

        ' A field is shown only when its caption setting is not Nothing. The caption setting also
        ' supplies the label text.
        fldExistence = Not AppGlobal.System.AcceptTextVote Is Nothing
        initializeNumberPanelPubPartsSet(fldExistence, Me.txtPollsCode, Me.lblPollsCode)
        If fldExistence Then
            Me.lblPollsCode.Text = AppGlobal.System.AcceptTextVote
            ' Only the first shown field becomes the barcode and focus target, because later
            ' fields test for Nothing before taking over.
            If mTxtBarcode Is Nothing Then
                mTxtBarcode = Me.txtPollsCode
                mLblMemo1 = Me.lblPollsCode
            End If

            mTxtListNumberEnd = Me.txtPollsCode

            intTxtBoxIdx(colNum.投票区) = 0
            width = txtPollsCode.Style.Item("width")
            ' The style width must be in "NNpx" form; for example "80px" adds 80. A missing or
            ' non-numeric width makes CInt throw.
            intWidth += CInt(width.Replace("px", ""))
        Else
            intTxtBoxIdx(colNum.投票区) = 1
        End If

        fldExistence = Not AppGlobal.System.AcceptTextBook Is Nothing
        initializeNumberPanelPubPartsSet(fldExistence, Me.txtBookNum, Me.lblBookNum)
        If fldExistence Then
            Me.lblBookNum.Text = AppGlobal.System.AcceptTextBook
            If mTxtBarcode Is Nothing Then
                mTxtBarcode = Me.txtBookNum
                mLblMemo1 = Me.lblBookNum
            End If

            mTxtListNumberEnd = Me.txtBookNum

            intTxtBoxIdx(colNum.簿冊) = 0
            width = txtBookNum.Style.Item("width")
            intWidth += CInt(width.Replace("px", ""))
        Else
            intTxtBoxIdx(colNum.簿冊) = 1
        End If

        'ページ
        fldExistence = Not AppGlobal.System.AcceptTextPage Is Nothing
        initializeNumberPanelPubPartsSet(fldExistence, Me.txtPageNum, Me.lblPageNum)
        If fldExistence Then
            Me.lblPageNum.Text = AppGlobal.System.AcceptTextPage
            If mTxtBarcode Is Nothing Then
                'フォーカスはページへ
                mTxtBarcode = Me.txtPageNum
                mLblMemo1 = Me.lblPageNum
            End If

            mTxtListNumberEnd = Me.txtPageNum

            intTxtBoxIdx(colNum.ページ) = 0
            width = txtPageNum.Style.Item("width")
            intWidth += CInt(width.Replace("px", ""))
        Else
            intTxtBoxIdx(colNum.ページ) = 1
        End If

        '行
        fldExistence = Not AppGlobal.System.AcceptTextLine Is Nothing
        initializeNumberPanelPubPartsSet(fldExistence, Me.txtLineNum, Me.lblLineNum)
        If fldExistence Then
            Me.lblLineNum.Text = AppGlobal.System.AcceptTextLine
            If mTxtBarcode Is Nothing Then
                'フォーカスは行へ
                mTxtBarcode = Me.txtLineNum
                mLblMemo1 = Me.lblLineNum
            End If

            mTxtListNumberEnd = Me.txtLineNum

            intTxtBoxIdx(colNum.行) = 0
            width = txtLineNum.Style.Item("width")
            intWidth += CInt(width.Replace("px", ""))
        Else
            intTxtBoxIdx(colNum.行) = 1
        End If

        '性別コード
        fldExistence = Not AppGlobal.System.AcceptTextSex Is Nothing
        initializeNumberPanelPubPartsSet(fldExistence, Me.txtGenderCode, Me.lblGenderCode)
        If fldExistence Then
            Me.lblGenderCode.Text = AppGlobal.System.AcceptTextSex
            If mTxtBarcode Is Nothing Then
                'フォーカスは性別へ
                mTxtBarcode = Me.txtGenderCode
                mLblMemo1 = Me.lblGenderCode
            End If

            mTxtListNumberEnd = Me.txtGenderCode

            intTxtBoxIdx(colNum.性別) = 0
            width = txtGenderCode.Style.Item("width")
            intWidth += CInt(width.Replace("px", ""))
        Else
            intTxtBoxIdx(colNum.性別) = 1
        End If

        '対象者
        fldExistence = Not AppGlobal.System.AcceptTextElect Is Nothing
        initializeNumberPanelPubPartsSet(fldExistence, Me.txtExeDayID, Me.lblExeDayID)
        If fldExistence Then
            Me.lblExeDayID.Text = AppGlobal.System.AcceptTextElect
            If mTxtBarcode Is Nothing Then
                'フォーカスは対象者へ
                mTxtBarcode = Me.txtExeDayID
                mLblMemo1 = Me.lblExeDayID
            End If


            mTxtListNumberEnd = Me.txtExeDayID

            intTxtBoxIdx(colNum.執行ID) = 0
            width = txtExeDayID.Style.Item("width")
            intWidth += CInt(width.Replace("px", ""))
        Else
            intTxtBoxIdx(colNum.執行ID) = 1
        End If

        '執行日
        fldExistence = (AppGlobal.System.AcceptExecuteDay <> AcceptExecuteDayKind.None) AndAlso (Not AppGlobal.System.AcceptTextExecuteDay Is Nothing)
        initializeNumberPanelPubPartsSet(fldExistence, Me.txtExecuteDay, Me.lblExecuteDay)
        If fldExistence Then
            Me.lblExecuteDay.Text = AppGlobal.System.AcceptTextExecuteDay
            If mTxtBarcode Is Nothing Then
                'フォーカスは執行日へ
                mTxtBarcode = Me.txtExecuteDay
                mLblMemo1 = Me.lblExecuteDay
            End If


            mTxtListNumberEnd = Me.txtExecuteDay

            intTxtBoxIdx(colNum.執行日) = 0
            width = txtExecuteDay.Style.Item("width")
            intWidth += CInt(width.Replace("px", ""))
        Else
            intTxtBoxIdx(colNum.執行日) = 1
        End If

        '町名
        Dim townNameWidth As Integer = CInt(lblTownName.Style.Item("width").Replace("px", ""))
        ' The town name needs the setting, a positive town code position, and enough room left
        ' after the number fields. For example, a 600 px panel with fields of 100, 80 and 80
        ' leaves 340, which fits a 300 px town label.
        fldExistence = AppGlobal.System.AcceptShowTownName And AppGlobal.System.PlaceAddCodeTown > 0 And (intPanelWidth - intWidth >= townNameWidth)
        lblTownName.Visible = fldExistence
        lblHTownName.Visible = fldExistence

        If fldExistence Then
            'フォーカス移動有効
            intTxtBoxIdx(colNum.町丁目) = 0
        Else
            '無効
            intTxtBoxIdx(colNum.町丁目) = 1
        End If

        '（使用しない項目のテーブル項目を削除）
        For iCol As Integer = intTxtBoxIdx.Length - 1 To 0 Step -1
            For iLoop As Integer = 0 To Me.tblNumberField.Rows.Count - 1
                If intTxtBoxIdx(iCol) = 1 Then
                    ' Hides the hidden column's cell in every row, so headers and inputs stay
                    ' aligned.
                    Me.tblNumberField.Rows(iLoop).Cells(iCol).Visible = False
                End If
            Next
        Next

        '選択テキストボックスを取得
        Dim strSelectTextbox As String = String.Empty

        ' The first shown column is mapped by position to a colTxtBoxNum name. That name must
        ' equal the textbox ID for FindControl to find it.
        For iLoopCol = 0 To intTxtBoxIdx.Length - 1
            If strSelectTextbox.Length.Equals(0) AndAlso intTxtBoxIdx(iLoopCol).Equals(0) Then
                strSelectTextbox = [Enum].GetName(GetType(colTxtBoxNum), (iLoopCol))

                '初期表示
                Session("SELECT_TEXTBOX_ID") = strSelectTextbox
                Dim txtBox As TextBox = CType(Me.Page.FindControl(strSelectTextbox), TextBox)
                ' clearControlNumber focuses this stored textbox after every clear.
                Session("SELECT_TEXTBOX") = txtBox
                Exit For
            End If
        Next

        ' When no number field was chosen, the polls name header label gets the memo style
        ' instead.
        If mLblMemo1 Is Nothing And mLblMemo2 Is Nothing Then mLblMemo1 = lblHPollsName


        If mLblMemo1 IsNot Nothing Then mLblMemo1.Attributes.Add("class", "LblMemo")
        If mLblMemo2 IsNot Nothing Then mLblMemo2.Attributes.Add("class", "LblMemo")

    End Sub

    ''' <summary>
    ''' 個人情報初期化処理を行います
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub initializePersonalPanel()
        'レイアウト設定
        Dim fldExistence As Boolean = False

        ' Counting-name labels are shown only for plural wards. Without settings they stay hidden.
        If Not AppGlobal.System Is Nothing Then fldExistence = AppGlobal.System.PluralWard

        'レイアウト変更
        lblCountingName.Visible = fldExistence
        lblHCountingName.Visible = fldExistence

        If Not fldExistence Then
            ' With the counting name hidden, the polls name takes the width of the kana name box
            ' so the row stays filled.
            lblPollsName.Width = txtNameKana.Width
        Else
            'プロパティに設定
            lblPollsName.Width = mDefaultPollsNameWidth
        End If
    End Sub

    ''' <summary>
    ''' 入場券再発行の有効可否を取得する
    ''' </summary>
    ''' <returns>True：発行可能　／False：発行不可</returns>
    ''' <remarks></remarks>
    Private Function checkCanReissueAccept() As Boolean
        ' Reissue needs a displayed voter; in any other state it fails without a message.
        If Not Me.State = FormAcceptStateKind.DATA Then Return False

        Const N_STR_ERR As String = "入場券再発行日"
        Dim bolNomal As Boolean = True

        '有効期間の判断をする必要があるか？
        Select Case FORM_ACCEPT_KIND
            ' bolNomal picks the date rule. Early-voting kinds need the accept date inside the
            ' voting period, and election-day kinds need it to be on or after the election day. An
            ' unknown kind allows the reissue.
            Case AcceptKind.期日前, AcceptKind.期日前再発行
                bolNomal = True
            Case AcceptKind.当日, AcceptKind.当日再発行
                bolNomal = False
            Case Else
                '通常起こりえない
                Return True
        End Select

        Dim bolIsUse As Boolean = False
        Select Case FORM_ACCEPT_KIND
            Case AcceptKind.期日前, AcceptKind.当日
                '入場券発行
                bolIsUse = True
            Case AcceptKind.期日前再発行, AcceptKind.当日再発行
                '入場券再発行
                bolIsUse = False
            Case Else
                '通常起こりえない
                Return True
        End Select

        Dim acceptDay As Date = GetInputDate(Me.TxtAcceptCheckDay)
        ' CheckDayNum is the entered date as an integer. Integer.MinValue here means no date,
        ' which skips the age check.
        Dim CheckDayNum As Integer = DateToInteger(acceptDay)

        '再発行可能？
        Dim isCanReissue As Boolean = False

        Dim isCheckResult As Boolean = False
        ' Elections are checked only for an enabled voter. Otherwise the loop is skipped and the
        ' generic refusal message is shown.
        If VoterState.IsVoterEnabled Then
            For iLoop As Integer = 0 To Me.ElectionState.Length - 1
                '有権者有効，かつ選挙無効の場合、処理する
                If VoterState.IsKindEnabled(Me.ElectionState(iLoop).Election.WorkKindCode) Then
                    '選挙の状態が見られない または 選挙が有効である
                    If Me.ElectionState(iLoop).IsElectionEnabled Or Me.ElectionState(iLoop).VoteState <> Integer.MinValue Then
                        '受付日指定なし または　指定日が選挙の対象者年齢に達している
                        If CheckDayNum = Integer.MinValue Or Me.ElectionState(iLoop).IsDateReachAge(CheckDayNum) Then

                            '日付による判断をする
                            If acceptDay <> Nothing Then
                                ' Early voting, worked example: with VoteStart on day 10 and
                                ' ExecuteDay on day 20, an accept date of day 20 is outside [10,
                                ' 20), so isCheckResult is True and this election cannot be
                                ' reissued.
                                If bolNomal Then
                                    '期間内にあるか？
                                    isCheckResult = Not (Me.ElectionState(iLoop).Election.VoteStart <= acceptDay And acceptDay < Me.ElectionState(iLoop).Election.ExecuteDay)
                                Else
                                    '指定した内容より有効期間がまだあるか？
                                    isCheckResult = Me.ElectionState(iLoop).Election.ExecuteDay > acceptDay
                                End If
                            End If

                            'これで再発行入力可！
                            isCanReissue = Not isCheckResult

                            '１つでも処理可能であればＯＫ
                            If isCanReissue Then Exit For
                        End If
                    End If
                End If
            Next
        End If

        ' The first qualifying election allows reissue. isCheckResult reflects only the last
        ' election that was evaluated, and it chooses which refusal message is shown.
        If isCanReissue Then
            Return True
        Else
            If isCheckResult Then
                AppGlobal.Msg.Show(Me, MessageID.ACCEPTINF再発行不可処理日, N_STR_ERR)
            Else
                AppGlobal.Msg.Show(Me, MessageID.ACCEPTINF再発行不可)
            End If
        End If

        Return isCanReissue
    End Function


    ''' <summary>
    ''' Repeats the last search, either with the saved WHERE clause (when bolUseSearchWhere is set
    ''' and one exists) or with the saved key of person number, list kind and execute day.
    ''' </summary>
    Protected Overloads Function SearchAgain(ByRef bolShowMemo As Boolean, ByRef bolAddLog As Boolean, ByRef bolUseSearchWhere As Boolean) As Boolean
        Dim useKeyInfo As Boolean = True
        If bolUseSearchWhere And Not String.IsNullOrEmpty(Me.mCurrentSearchCondSqlWhere) Then useKeyInfo = False

        Dim bolResult As Boolean = True
        If useKeyInfo Then
            ' In key mode, all three key parts must be set. Long.MinValue and Nothing mean a part
            ' is unset.
            bolResult = Not (Me.KeyPersonNumber = Long.MinValue) And _
                Not String.IsNullOrEmpty(Me.KeyListKindCode) And _
                    Not Me.KeyExecuteDay = Nothing

        Else
            bolResult = Not String.IsNullOrEmpty(Me.mCurrentSearchCondSqlWhere)

        End If


        If Not bolResult Then
            AppGlobal.Msg.Show(Me, MessageID.SEARCHINF再検索未設定)
            Dim msgScript = AppGlobal.Msg.SetAcceptAlertScript("", _
                                    AppGlobal.Msg.mMsgScript, "")
            ' The alert is registered here because searchVoter, which normally registers messages,
            ' is not reached on this path.
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "SEARCHINF_1001", msgScript, True)

            '入力画面に移る
            Me.State = FormAcceptStateKind.NODATA

            ' Returns to the input screen with False, so callers know no voter is shown.
            Return bolResult
        Else
            Dim sqlWhere As String
            Dim sqlOrder As String
            If useKeyInfo Then
                ' The key search selects exactly the saved voter through alias d and uses no
                ' ordering.
                sqlWhere = "d.[個人番号]=" & Me.KeyPersonNumber.ToString _
                    & " AND d.[名簿区分]=" & Me.GetSqlStringValue(Me.KeyListKindCode) _
                    & " AND d.[執行日]=" & Me.GetSqlDayValue(Me.KeyExecuteDay)

                sqlOrder = String.Empty
            Else
                sqlWhere = Me.mCurrentSearchCondSqlWhere
                sqlOrder = Me.mCurrentSearchCondSqlOrder
            End If


            ' Passes the caller's memo and log flags through the short searchVoter overload, which
            ' applies its own default options.
            bolResult = Me.searchVoter(sqlWhere, sqlOrder, bolShowMemo, bolAddLog)
            Return bolResult
        End If

    End Function

    ''' <summary>
    ''' 特別な表示を行う場合
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub SearchAttribute()
        ' A successful attribute search shows a new voter, so any earlier accept flag is dropped.
        If Me.actionSearch(SearchKind.選挙人属性) Then
            Me.IsAccept = False
            Me.Session.Remove("IsAccept")
        End If
    End Sub


    Protected Overrides Function SearchVoterDataShow(ByRef isDisposeSearch As Boolean, _
                                                ByRef datVoter As DataRow, _
                                                ByRef datChanges As DataTable, _
                                                ByRef datVoterInfo As DataTable, _
                                                ByRef datTicket As DataTable, _
                                                ByRef staVoter As FormBasisAcceptBase.InfoVoterState, _
                                                ByRef staElections() As FormBasisAcceptBase.InfoElectionState, _
                                                ByRef intDefaultID As Integer) As Boolean
        Dim bolResult As Boolean = True
        ' Each display step below runs only if the one before it succeeded. A failure clears the
        ' controls again, so no half-filled screen is left.
        Me.ClearControls(isDisposeSearch)

        '投票用紙　選挙人番号など
        bolResult = Me.showDataNumbers(datVoter)

        '選挙人氏名　住所など
        If bolResult Then bolResult = Me.showDataPerson(datVoter)

        '選挙及び受付方法
        If bolResult Then bolResult = Me.showDataElection(staVoter, staElections, datVoterInfo, intDefaultID)

        '異動事由表示
        If bolResult Then bolResult = Me.showDataDetails(datVoter, datChanges, datTicket)

        '受付内容表示（チェックボッスは変化なし）
        If bolResult Then bolResult = Me.ShowDataAccept(datVoter, datChanges, datVoterInfo, datTicket, staVoter, staElections)

        '背景色変更
        If bolResult Then Me.showDataBackColor(staVoter, staElections)

        ' Acceptance is possible only if display succeeded, the voter is enabled, and at least one
        ' election is not disabled.
        Me.IsHasEnabledElection = bolResult AndAlso _
                                    staVoter.IsVoterEnabled AndAlso _
                                    Not checkAllElectionDisenabled(staElections)
        Me.buttonAcceptEnabled = bolResult AndAlso _
                                     Me.isCanAcceptButtonClick

        '失敗時
        If Not bolResult Then Me.ClearControls(isDisposeSearch)

        '表示処理
        Return bolResult
    End Function

    ''' <summary>
    ''' 受付内容表示（チェックボッスは変化なし）
    ''' </summary>
    ''' <param name="datVoter">選挙人個人テーブル</param>
    ''' <param name="datChanges">異動事項テーブル</param>
    ''' <param name="datVoteInfo">投票情報</param>
    ''' <param name="datTicket">入場券発行情報</param>
    ''' <param name="staVoter">選挙人状態</param>
    ''' <param name="staElections">投票情報・選挙状態</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Overrides Function ShowDataAccept(ByRef datVoter As DataRow, _
                                    ByRef datChanges As DataTable, _
                                    ByRef datVoteInfo As DataTable, _
                                    ByRef datTicket As DataTable, _
                                    ByRef staVoter As FormBasisAcceptBase.InfoVoterState, _
                                    ByRef staElections() As FormBasisAcceptBase.InfoElectionState) As Boolean

        ' The base class fills the accept area first; this override then chooses the default
        ' acceptance method radio button.
        Dim bolResult As Boolean = MyBase.ShowDataAccept(datVoter, datChanges, datVoteInfo, datTicket, staVoter, staElections)

        Dim strAcceptCd As String = String.Empty

        If bolResult Then
            bolResult = MyBase.GetDefaultAcceptCode(datVoter, datVoteInfo, strAcceptCd)

        End If

        If bolResult Then
            For iLoop As Integer = 0 To Me.pnlWay.Controls.Count - 1
                ' A radio button is matched by the single character right after this page's
                ' ClientID prefix in its own ClientID. For example, if that character is "2" and
                ' the default code is "2", the button is checked. Each button's ClientID must be
                ' longer than the prefix.
                If Me.pnlWay.Controls(iLoop).GetType Is GetType(RadioButton) AndAlso _
                    Me.pnlWay.Controls(iLoop).ClientID.Substring(Me.ClientID.Length, 1).Equals(strAcceptCd) Then
                    CType(Me.pnlWay.Controls(iLoop), RadioButton).Checked = True
                    Exit For
                End If
            Next
        End If

        Return bolResult
    End Function

    ''' <summary>
    ''' Redisplays the current voter. Without locally saved data it searches again by key, with no
    ''' memo and no log; otherwise it redraws from the held tables.
    ''' </summary>
    Private Sub refreshShow()
        If Not Me.mSavedLocalVoterInfo Then
            Me.SearchAgain(False, False, False)
        Else
            Me.SearchVoterDataShow(False, _
                               Me.DataVoter, _
                               Me.DataChanges, Me.DataVoteInfo, Me.DataTicket, _
                               Me.VoterState, Me.ElectionState, Integer.MinValue)
        End If
        ' The saved-data flag is used once, so the next refresh searches again unless it is set
        ' anew.
        Me.mSavedLocalVoterInfo = False
    End Sub

    ''' <summary>
    ''' 有権者を検索する
    ''' </summary>
    Private Function searchVoter(ByRef strSqlWhere As String, ByRef strSqlOrder As String, _
                                      ByRef isShowMessageBox As Boolean, ByRef bolAddLog As Boolean) As Boolean

        ' The short form uses these defaults: search limit on, no default election ID, and none of
        ' the family or barcode-only modes.
        Return searchVoter(strSqlWhere, strSqlOrder, isShowMessageBox, bolAddLog, True, Integer.MinValue, False, False, False)
    End Function

    ''' <summary>
    ''' 有権者を検索する
    ''' </summary>
    Private Function searchVoter(ByRef strSqlWhere As String, ByRef strSqlOrder As String, _
                                      ByRef isShowMessageBox As Boolean, ByRef bolAddLog As Boolean, _
                                            ByRef bolUseLimit As Boolean, ByRef intDefaultID As Integer, _
                                            ByRef isOnlyFamilyCode As Boolean, ByRef isOnlyBarcode As Boolean, _
                                            ByRef isOnlyFamilyBarCode As Boolean) As Boolean
        ' Alert scripts from each stage are chained into this string and registered once at the
        ' end under ACCEPT_MSG.
        Dim msgScript As String = String.Empty

        '検索処理
        Dim bolSuccess As Boolean = Me.SearchVoterAction( _
                    strSqlWhere, strSqlOrder, isShowMessageBox, _
                    bolUseLimit, intDefaultID, isOnlyBarcode, isOnlyFamilyCode, isOnlyFamilyBarCode, _
                    Me.KeyPersonNumber, Me.mCurrentSearchCondSqlWhere, Me.mCurrentSearchCondSqlOrder, _
                    Me.KeyPersonNumber, Me.KeyListKindCode, Me.KeyExecuteDay, _
                    Me.DataVoter, Me.VoterFamilyCode, Me.DataChanges, Me.DataTicket, _
                    Me.DataVoteInfo, Me.VoterState, Me.ElectionState _
                    )

        '処理成功時の共通処理
        If bolSuccess And Not Me.mFormJournal Is Nothing And bolAddLog Then
            Dim strName As String = String.Empty
            ' Logs the name from whichever of the kanji label or textbox is visible, so the
            ' journal matches the screen.
            If Not txtNameKanji.Visible Then
                strName = Me.lblNameKanji.Text
            Else
                strName = txtNameKanji.Text
            End If

            Me.mFormJournal.AddItem(Me.KeyPersonNumber, Me.KeyListKindCode, Me.KeyExecuteDay _
                                    , NowDateTime, strName, Me.tblJournal, mLstJournalData)

            ' Stores the journal in the session so later requests see the updated list.
            Me.Session("JournalData") = mLstJournalData

        Else

            ' Runs whenever no entry was added (a failed search, no journal, or logging off) to
            ' rebuild the journal display.
            SetJournalData()

        End If


        If bolSuccess Then
            ' Builds the voter and election status messages from the data just loaded. Their
            ' script is taken as the first part of the chain.
            Me.searchVoterShowMessage(Me.VoterState, Me.ElectionState, Me.KeyPersonNumber, _
                                      Me.KeyListKindCode, Me.KeyExecuteDay, Me.DataVoteInfo, _
                                      Me.TxtAcceptCheckDay, isShowMessageBox)
            msgScript = AppGlobal.Msg.mMsgScript
        End If

        If bolSuccess Then

            Dim strMemo As String = Me.getMemoText(Me.DataVoter)
            If (Not strMemo Is Nothing) AndAlso Not String.IsNullOrEmpty(strMemo.Trim) Then

                ' The memo alert is shown only when the ShowMemo cookie is missing or "false". Its
                ' OK button locks the screen, sets the cookie for 30 minutes and goes to
                ' AcceptMemo.aspx.
                If Me.Request.Cookies(C_SHOWMEMO) Is Nothing OrElse
                        Me.Request.Cookies(C_SHOWMEMO).Value.Equals("false") Then

                    Dim setCookie As String = "var date=new Date();date.setTime(date.getTime()+(30*60*1000));Cookies.set('ShowMemo',true,{expires:date});"

                    ' メモのアラート（PERSONINFメモ：本文はメモで置き換わる）。OKで申し送り画面へ移る。先のメッセージの後に続ける
                    AppGlobal.Msg.Show(Me, MessageID.PERSONINFメモ, strMemo)
                    Dim memoScript As String = AppGlobal.Msg.SetAcceptAlertScript(AppGlobal.Msg.mMsgScript, _
                                                                   "SetLockScreen('lockid');window.location = 'AcceptMemo.aspx';" & setCookie, "")
                    msgScript = AppGlobal.Msg.SetAcceptAlertScript(msgScript, memoScript, "")
                    ' 登録は下の ACCEPT_MSG が行う（ここでも登録するとアラートが二重に出る）
                Else

                    Select Case Me.Request.Cookies(C_SHOWMEMO).Value
                        Case "true", String.Empty
                            ' After the memo page round trip, the cookie is set back to "false" on
                            ' the response, so the next voter with a memo gets the alert again.
                            Me.Response.Cookies(C_SHOWMEMO).Value = "false"
                        Case Else
                    End Select

                End If

            End If
        End If

        If bolSuccess Then

            '現在の状態を変更
            Me.State = FormAcceptStateKind.DATA


            'セッションに有権者登録
            Dim list As New ArrayList

            ' Readers of Session("VoterData") depend on this order: state, elections, vote info,
            ' the three key parts, witness name, voter row, voter state, family code.
            list.Add(FormAcceptStateKind.DATA)
            list.Add(Me.ElectionState)
            list.Add(Me.DataVoteInfo)

            list.Add(Me.KeyPersonNumber)
            list.Add(Me.KeyListKindCode)
            list.Add(Me.KeyExecuteDay)

            list.Add(Me.Def立会人氏名)
            list.Add(Me.DataVoter)
            list.Add(Me.VoterState)
            list.Add(Me.VoterFamilyCode)

            Me.Session("VoterData") = list

            list = New ArrayList
            ' Saves the WHERE and ORDER clauses so SearchAgain can repeat this search.
            list.Add(Me.mCurrentSearchCondSqlWhere)
            list.Add(Me.mCurrentSearchCondSqlOrder)

            Me.Session("SearchData") = list

            ' clearControlNumber removes this flag together with VoterData, so the two stay in
            ' step.
            Me.Session("EnableElection") = Me.IsHasEnabledElection

        Else
            msgScript = AppGlobal.Msg.mMsgScript

            ' When no voter matches, closing the alert runs btn4's href, which moves the user on
            ' to acceptance input.
            If msgScript.IndexOf("指定された条件に一致する有権者は登録されていません") > (-1) Then
                'クイック受付で有権者未登録の場合、受付入力へ遷移
                msgScript = AppGlobal.Msg.SetAcceptAlertScript(msgScript, "eval($('#btn4').attr('href'));", "")
            Else
                msgScript = AppGlobal.Msg.SetAcceptAlertScript("", msgScript, "")
            End If
        End If


        ' Registers the chained script once, so each alert appears a single time.
        If msgScript.Length > 0 Then ScriptManager.RegisterStartupScript(Me, Me.GetType(), "ACCEPT_MSG", msgScript, True)

        Me.startAcceptButtonBlink()

        Return bolSuccess
    End Function

End Class
