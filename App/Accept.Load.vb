' Loads and initializes the same-day voting reception page and keeps its per-voter state alive
' across postbacks through Session. On every request the parameterless Initialize restores voter
' data, search conditions, journal and the accept flag from Session, fixes the page's reception
' rules and Index, then calls the three-argument Initialize overload. That overload does work only
' on the first request: it resets voter keys and data, applies system settings to controls and
' registers the client scripts, then moves State from UNINITIALIZE to NODATA. GetVoteData tallies
' non-cancelled votes with state '7' at the user's polling place into mVoteCountM and mVoteCountF,
' one slot per election, split by gender code 1 and 2. chkChoice_CheckedChanged enables or
' disables the accept, btn5 and btn9 buttons from the checked election rows.
Imports System.Collections.Generic
Imports System.Linq
Imports Microsoft.VisualBasic
Imports System
Imports System.Collections
Imports System.ComponentModel
Imports System.Data
Imports System.Data.SqlClient
Imports System.Drawing
Imports System.Runtime.CompilerServices
Imports System.Web
Imports System.Web.Security
Imports System.Web.SessionState
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.WebControls.WebControl
Imports SELVOTE5Doc.SELVOTEDAC.BASE

Partial Public Class Accept

#Region "変数"

#End Region

#Region "コントロール"
#End Region

    ''' <summary>
    ''' Exits at once on postback, so every reset below runs only on the first request; it reads
    ''' Me.Index and TxtAcceptCheckDay, so the parameterless Initialize must set both before calling
    ''' it.
    ''' </summary>
    Protected Overridable Overloads Sub Initialize(ByRef strFileNameBG As String, ByRef frmOwner As Control, ByRef intFormIndex As Integer)
        If IsPostBack = True Then Exit Sub

        State = FormAcceptStateKind.UNINITIALIZE
        IsAccept = False

        IsHasEnabledElection = False

        'NOTE:初回読み込み時の処理は基本クラスInitialize()の内部で行っているのでここには記述しない

        '2013/08/16 追加ここから-------------------------------------------------------
        If TxtAcceptCheckDay IsNot Nothing Then

        End If
        '2013/08/16 追加ここまで-------------------------------------------------------

        If TxtAcceptCheckDay IsNot Nothing Then
            ' The day field is editable only when the user's level is strictly above
            ' AcceptLevelDayChange; with a setting of 3, a level-3 user gets a disabled field and
            ' a level-4 user an enabled one.
            TxtAcceptCheckDay.Enabled = (AppGlobal.System.AcceptLevelDayChange < AppGlobal.User.Level)
        End If
        ' This runs after the Enabled rule, so both can apply: for the listed same-day and
        ' provisional-registration forms the day field also becomes read-only once the system is
        ' not in pre-election mode and AcceptDateNoCheck is on.
        If AppGlobal.System.SystemBefore = False And AppGlobal.System.AcceptDateNoCheck = True Then
            '選挙前でなければ
            If Me.Index = FormIndex.当日_投票 Or Me.Index = FormIndex.当日_追加 Or Me.Index = FormIndex.当日_転入 Or Me.Index = FormIndex.当日_有権_市内 Or Me.Index = FormIndex.仮登録_一括_当日 Or Me.Index = FormIndex.仮登録_一括 Or Me.Index = FormIndex.仮登録 Or Me.Index = FormIndex.仮登録_18_仮齢確認 Or Me.Index = FormIndex.仮登録_追加情報 Then
                If TxtAcceptCheckDay IsNot Nothing Then
                    TxtAcceptCheckDay.ReadOnly = True
                End If
            End If
        End If

        ' Exactly one control of each name and gender pair is visible, textbox when
        ' AcceptUseConditionKanjisimei is on and label otherwise; ClearConditionKanjisimeiSex
        ' decides what to clear from this visibility.
        If AppGlobal.System.AcceptUseConditionKanjisimei = True Then
            lblNameKanji.Visible = False
            txtNameKanji.Visible = True
        Else
            txtNameKanji.Visible = False
            lblNameKanji.Visible = True
        End If

        If AppGlobal.System.AcceptUseConditionKanjisimei = True Then
            lblGender.Visible = False
            txtGender.Visible = True
        Else
            txtGender.Visible = False
            lblGender.Visible = True
        End If

        ' An empty btn5.Text acts as the no-permission marker: chkChoice_CheckedChanged keeps btn5
        ' disabled whenever its text is empty, so users below AcceptLevelDoReject can never enable
        ' it.
        If AppGlobal.System.AcceptLevelDoReject > AppGlobal.User.Level Then
            btn5.Text = String.Empty
        End If

        'NOTE: 個人番号Keyを未設定にする。
        Me.KeyPersonNumber = Long.MinValue
        ' MinValue and empty values mark "no voter loaded"; since SetVoterData runs earlier in the
        ' parameterless Initialize, these first-request resets override anything restored from
        ' Session.
        Me.KeyListKindCode = String.Empty
        Me.KeyExecuteDay = Date.MinValue

        Me.DataVoter = Nothing
        Me.DataChanges = Nothing
        Me.DataTicket = Nothing
        Me.DataVoteInfo = Nothing

        Me.VoterFamilyCode = Long.MinValue
        Me.VoterFamilyBarCode = String.Empty

        Me.VoterState = Nothing
        Me.ElectionState = Nothing


        Me.mSavedLocalVoterInfo = False '選挙人情報が呼び出し元から渡されたかどうか

        ' A fresh empty list on each first request, so election IDs from a previous voter never
        ' carry over.
        Me.AcceptElectionID = New ArrayList

        'エラーポップアップ初期化
        Me.InitializeErrorBox(frmOwner, AppGlobal.System)

        ' The error box needs InitializeErrorBox above; it is shown only when message loading
        ' recorded a DB exception and the DB helper classifies that exception as a disconnection.
        If AppGlobal.Msg.DbEX IsNot Nothing Then
            If AppGlobal.DB.IsDisconnected(AppGlobal.Msg.DbEX) Then
                Me.ShowErrorBox(AppGlobal.User, "メッセージ情報の作成でエラーが発生しました。", AppGlobal.Msg.DbEX, AppGlobal.Msg.DbSql)
            End If
        End If

        'デフォルトデータベースを接続している場合エラーメッセージ取得
        Me.GetMasterData()

        Call initializeNumberPanel()

        '画面に設定情報を適用
        'NOTE: 先に InitializeBinderで受付起動日情報をクライアントに伝送しておくこと
        Call initializeControlsFromSystemSetting()


        ' Sends the server clock to the client twice, once as an era-style date string from the
        ' pattern "gy年M月d日" and once as NowDateTime.ToString, so the client display starts from
        ' server time rather than the browser clock.
        Dim strWarekiDate As String = AppGlobal.Format.ToJP(Me.NowDateTime, "gy年M月d日")
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "Timekey", "GetServerTime('" & strWarekiDate & "','" & Me.NowDateTime.ToString & "');", True)


        'ClientのTimerを開始する
        '*** 開始メッセージ ***
        AppGlobal.Msg.Show(Me, MessageID.OTHERQUSバーコード検索による破棄確認, ACCEPT_TEXT, True)

        ' The message script is placed inside a single-quoted JavaScript string literal below, so
        ' every single quote is replaced with "@1"; an unreplaced quote would end the literal and
        ' break the startup script.
        Dim scriptMsg As String = AppGlobal.Msg.mMsgScript.Replace("'", "@1")
        ' Gives the client the barcode textbox UniqueID, the barcode digit count, the escaped
        ' message and the list-number-end textbox UniqueID, so client code can find these controls
        ' by their rendered names.
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "Searchkey", "SetSearchInfo('" & mTxtBarcode.UniqueID & "','" & DigitNumBarcode & "','" & scriptMsg & "','" & mTxtListNumberEnd.UniqueID & "');", True)
        '元号リストを設定
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "EraList", "GetEraInfo('" & AppGlobal.Format.GetEraList & "');", True)

        ' UserPlaceName and UserAreaName must already be in Session; ToString on a missing entry
        ' throws a NullReferenceException.
        LblVotePlace.Text = Session("UserPlaceName").ToString
        LblArea.Text = Session("UserAreaName").ToString

        Call ClearControls()

        ' Moves to NODATA only if nothing earlier in this method changed State from UNINITIALIZE,
        ' so a state set during setup is kept.
        If Me.State = FormAcceptStateKind.UNINITIALIZE Then
            Me.State = FormAcceptStateKind.NODATA
        End If
    End Sub


    'ClearControlsでは、kanji,seibetsuのtext.Textを空にできない
    Protected Sub ClearConditionKanjisimeiSex()
        ' Clears only in label mode, where the textboxes are hidden; while the textboxes are
        ' visible their typed search conditions are kept.
        If txtNameKanji.Visible = False Then
            Me.txtNameKanji.Text = String.Empty
            Me.txtGender.Text = String.Empty
        End If
    End Sub


    ''' <summary>
    ''' Runs on every request, first load and postback alike, before the page's event handlers use
    ''' the restored fields.
    ''' </summary>
    Protected Overridable Overloads Sub Initialize()

        ' Restores the saved voter list; SetVoterData maps each list position to a field.
        If Session("VoterData") IsNot Nothing Then
            SetVoterData(DirectCast(Session("VoterData"), ArrayList))
        End If

        If Session("SearchData") IsNot Nothing Then
            Dim wSearchData As ArrayList = DirectCast(Session("SearchData"), ArrayList)
            ' SearchData is expected to hold the WHERE clause at index 0 and the ORDER clause at
            ' index 1.
            mCurrentSearchCondSqlWhere = wSearchData(0).ToString
            mCurrentSearchCondSqlOrder = wSearchData(1).ToString
        End If

        If Session("SearchCount") IsNot Nothing Then
            mSearchResultOne = DirectCast(Session("SearchCount"), Boolean)
        End If

        If Journal.IsUsable = False Then
            divJournal.Visible = False
        Else
            Dim mlstJournal As New ArrayList

            If Session("JournalData") IsNot Nothing Then
                mlstJournal = DirectCast(Session("JournalData"), ArrayList)
            End If
            ' Journal receives the Session list; when the list has entries afterwards it is
            ' written back so the next postback rebuilds the same journal rows.
            mFormJournal = New Journal(Nothing, Me, tblJournal, IsPostBack, mlstJournal)
            If mlstJournal.Count > 0 Then
                Session("JournalData") = mlstJournal
            End If
            mLstJournalData = mlstJournal
        End If

        If Session("IsAccept") IsNot Nothing Then
            Me.IsAccept = DirectCast(Session("IsAccept"), Boolean)
        End If

        ' Both flags default to True, and per-terminal values replace them only when
        ' AcceptUnitAction is on.
        mCheckListBefore = True
        mAcceptVoteBefore = True

        If AppGlobal.System.AcceptUnitAction = True Then
            mCheckListBefore = AppGlobal.Terminal.CheckListBefore
            mAcceptVoteBefore = AppGlobal.Terminal.AcceptVoteBefore
        End If

        ' A terminal that skips the list check but accepts votes beforehand gets only 名簿対照
        ' enabled; every other vote action is turned off.
        If (mCheckListBefore = False And mAcceptVoteBefore = True) Then
            Me.VOTE_ENABLED_交付 = False
            Me.VOTE_ENABLED_返票 = False
            Me.VOTE_ENABLED_保留 = False
            Me.VOTE_ENABLED_拒否 = False
            Me.VOTE_ENABLED_交付無効 = False
            Me.VOTE_ENABLED_受理無効 = False
            Me.VOTE_ENABLED_名簿対照 = True
            Me.VOTE_ENABLED_NONE = False
        End If

        ' Cancellation is allowed only for votes in these three state codes; for any other state
        ' the 取消当日以外 message is used.
        Me.CANCEL_ENABLED_投票状態 = {"7", "1", "3"}

        CANCEL_ENABLED_投票状態_MESSAGE = MessageID.ACCEPTINF取消当日以外

        Me.FORM_ACCEPT_KIND = FormBasisAcceptBase.AcceptKind.当日

        Me.TRACE_ACTION_LOG = True

        '受付日入力欄
        TxtAcceptCheckDay = Me.txtAcceptDay

        Me.SHOW_POLLING_PLACE = AppGlobal.System.AcceptShowPollingPlace


        ' Must be set before the overload below, whose read-only rule for the day field checks
        ' Me.Index.
        Me.Index = FormIndex.当日_投票

        'エラーポップアップ初期化（下の初期化はポストバックで抜けるため、毎回ここで生成する）
        Me.InitializeErrorBox(Me, AppGlobal.System)
        '基本動作初期化の実行
        Me.Initialize("当日BG", Me, Me.Index)

        ' The state display and default reception day are set only on the first request; on
        ' postback the controls keep their posted values.
        If IsPostBack = False Then
            Me.OnChangeState(Me.State)
            Me.SetDefaultAcceptDay(Me.txtAcceptDay)
        End If

        ' Theme and focus colors are applied again on every request, postbacks included.
        Me.OnChangeTextFocusBackColor(Me.TextFocusBackColor)
        Me.OnChangeTextFocusForeColor(Me.TextFocusForeColor)
        Me.OnChangeThemaSubBackColor(Me.ThemaSubBackColor)
        Me.OnChangeThemaSubForeColor(Me.ThemaSubForeColor)
        Me.OnChangeThemaSubFocusColor(Me.ThemaSubFocusColor)
        CtlPreAcceptFocus = Me.btnAccept
        ' The count arrays get one slot per grid row when the grid already has rows, otherwise one
        ' per election; GetVoteData resizes them again when it finds vote rows.
        mElections = AppGlobal.Election.GetElectionDataArray()
        If mElections.Count > 0 Then
            If Me.grdElectionList.Rows.Count > 0 Then
                ReDim mVoteCountM(0 To Me.grdElectionList.Rows.Count - 1)
                ReDim mVoteCountF(0 To Me.grdElectionList.Rows.Count - 1)
            Else
                ReDim mVoteCountM(0 To mElections.Count - 1)
                ReDim mVoteCountF(0 To mElections.Count - 1)
            End If
        End If

        If AppGlobal.System.VoteNumRate <> VoteViewKind.None Then
        End If
        Call GetMasterData()

        Call initializeNumberPanel()
        EnabledAcceptBlink = True
    End Sub
    ''' <summary>
    ''' btn10 is disabled for users below AcceptVotePrintEnabled; for others it is enabled when
    ''' OnlyExecuteDay has a value, and otherwise only while FormState is DATA.
    ''' </summary>
    Protected Sub InitializePrintListEnabled()
        If AppGlobal.User.Level < AppGlobal.System.AcceptVotePrintEnabled Then
            '総括用台帳出力ボタンは押せない
            Me.btn10.Attributes.Add("class", "btn_mukou")
            Me.SetBtnEnable(btn10, False)
        Else
            If AppGlobal.Election.OnlyExecuteDay <> Nothing Then
                '投票所出力ボタン押せるに変更
                Me.btn10.Attributes.Add("class", "btn")
                Me.SetBtnEnable(btn10, True)
            Else
                If Me.FormState = FormAcceptStateKind.DATA Then
                    '投票所出力ボタン押せるに変更
                    Me.btn10.Attributes.Add("class", "btn")
                    Me.SetBtnEnable(btn10, True)
                Else
                    '投票所出力ボタン押せないに変更
                    Me.btn10.Attributes.Add("class", "btn_mukou")
                    Me.SetBtnEnable(btn10, False)
                End If
            End If
        End If
    End Sub

    '***********************************************************************
    ' Function Name : GetVoteData
    ' Created on    : 2010/03/25
    '***********************************************************************
    Private Sub GetVoteData(ByRef staElections() As FormBasisAcceptBase.InfoElectionState)
        ' The first element's ExecuteDay filters the query for every election, so staElections
        ' must hold at least one element.
        Dim wExeDay As Date = staElections(0).Election.ExecuteDay
        Dim wSql As String = String.Empty

        Dim wParms As SqlParameter()

        Dim wTable As DataTable = Nothing
        Dim wPlaceID As String = Session("UserPlaceCode").ToString

        wTable = Nothing

        'sql文作成
        wSql = String.Empty
        ' Joins vote info to the voter register on person number, list kind and execute day, keeps
        ' non-cancelled rows with state '7', and counts people per election and gender.
        wSql = "SELECT DISTINCT  T.選挙ID,D.性別,COUNT(*) AS 人数 FROM 投票情報 T ,選挙人台帳 D"
        wSql = wSql & " WHERE  T.個人番号 = D.個人番号 AND"
        wSql = wSql & " T.[名簿区分] = D.[名簿区分] AND"
        wSql = wSql & " T.[執行日] = D.[執行日] AND"
        wSql = wSql & " T.取消日時 IS NULL AND T.投票状態 = '7'"
        wSql = wSql & " AND T.[投票場所] = @param1"
        wSql = wSql & " AND T.[執行日] = @param2"
        wSql = wSql & " GROUP BY T.選挙ID,D.性別"
        wSql = wSql & " ORDER BY T.選挙ID,D.性別,COUNT(*)"

        Dim wPrm As String = String.Empty

        ReDim wParms(1)
        ' Place code and execute day are passed as parameters, so neither value is built into the
        ' SQL text.
        wParms(0) = New SqlParameter("@param1", wPlaceID)
        wParms(1) = New SqlParameter("@param2", wExeDay)

        wTable = AppGlobal.DB.GetDataTableParam(wSql, wParms)

        Dim i As Integer = 0
        Dim intSex As Integer = Integer.MinValue
        If wTable.Rows.Count > 0 Then
            ' The arrays are reset only when rows come back; with no rows, counts from an earlier
            ' call stay in place.
            ReDim mVoteCountM(0 To staElections.Count - 1)
            ReDim mVoteCountF(0 To staElections.Count - 1)

            Dim wSetList As New ArrayList

            For j As Integer = 0 To wTable.Rows.Count - 1

                ' Gender 1 goes to the male array and 2 to the female array, and any other code is
                ' skipped; a row with 選挙ID 12, 性別 2 and 人数 35 sets mVoteCountF(1) to 35 when
                ' staElections(1).Election.ID is 12.
                intSex = DispNumber(wTable.Rows(j).Item("性別"))

                For k As Integer = 0 To staElections.Count - 1
                    If staElections(k).Election.ID = DispNumber(wTable.Rows(j).Item("選挙ID")) And intSex = 1 Then
                        mVoteCountM(k) = DispNumber(wTable.Rows(j).Item("人数"))
                        ' Stops at the first election with a matching ID, so only that slot
                        ' receives the count.
                        Exit For    '20090527追加
                    ElseIf staElections(k).Election.ID = DispNumber(wTable.Rows(j).Item("選挙ID")) And intSex = 2 Then
                        mVoteCountF(k) = DispNumber(wTable.Rows(j).Item("人数"))
                        Exit For    '20090527追加
                    End If
                Next
            Next
        End If

        wTable.Dispose()

    End Sub

    ''' <summary>
    ''' Same tally as the other overload, but over mElections and with no execute-day filter, and it
    ''' also binds the per-election totals to grdVoteList.
    ''' </summary>
    Private Sub GetVoteData()
        grdVoteList.DataSource = Nothing
        Dim wExeDay As Date = Date.MinValue
        Dim wSql As String = String.Empty

        Dim wParms As SqlParameter()

        Dim wTable As DataTable = Nothing
        Dim wPlaceID As String = Session("UserPlaceCode").ToString

        wTable = Nothing

        'sql文作成
        wSql = String.Empty
        wSql = "SELECT DISTINCT  T.選挙ID,D.性別,COUNT(*) AS 人数 FROM 投票情報 T ,選挙人台帳 D"
        wSql = wSql & " WHERE  T.個人番号 = D.個人番号 AND"
        wSql = wSql & " T.[名簿区分] = D.[名簿区分] AND"
        wSql = wSql & " T.[執行日] = D.[執行日] AND"
        wSql = wSql & " T.取消日時 IS NULL AND T.投票状態 = '7'"
        wSql = wSql & " AND T.[投票場所] = @param1"
        ' Without a 執行日 condition, votes on every execute day at this place are counted together.
        wSql = wSql & " GROUP BY T.選挙ID,D.性別"
        wSql = wSql & " ORDER BY T.選挙ID,D.性別,COUNT(*)"


        Dim wPrm As String = String.Empty

        ReDim wParms(0)
        wParms(0) = New SqlParameter("@param1", wPlaceID)

        wTable = AppGlobal.DB.GetDataTableParam(wSql, wParms)

        Dim i As Integer = 0
        Dim intSex As Integer = Integer.MinValue
        If wTable.Rows.Count > 0 Then
            ReDim mVoteCountM(0 To mElections.Count - 1)
            ReDim mVoteCountF(0 To mElections.Count - 1)

            For j As Integer = 0 To wTable.Rows.Count - 1

                intSex = DispNumber(wTable.Rows(j).Item("性別"))

                For k As Integer = 0 To mElections.Count - 1
                    If mElections(k).ID = DispNumber(wTable.Rows(j).Item("選挙ID")) And intSex = 1 Then
                        mVoteCountM(k) = DispNumber(wTable.Rows(j).Item("人数"))
                        Exit For    '20090527追加
                    ElseIf mElections(k).ID = DispNumber(wTable.Rows(j).Item("選挙ID")) And intSex = 2 Then
                        mVoteCountF(k) = DispNumber(wTable.Rows(j).Item("人数"))
                        Exit For    '20090527追加
                    End If
                Next
            Next
        End If

        Dim dt As New DataTable
        dt.Columns.Add("選挙名")
        dt.Columns.Add("男")
        dt.Columns.Add("女")
        dt.Columns.Add("計")

        ' With no vote rows the arrays are recreated zero-filled, so the grid still shows 0 for
        ' every election.
        If wTable Is Nothing OrElse wTable.Rows.Count = 0 Then
            ReDim mVoteCountM(0 To mElections.Count - 1)
            ReDim mVoteCountF(0 To mElections.Count - 1)
        End If
        ' One grid row per election, in mElections order; VoteCol values must match the column
        ' order added above, and 計 is the sum, so 40 men and 35 women give 75.
        For ii As Integer = 0 To mElections.Count - 1
            Dim dr As DataRow = dt.NewRow
            dr(VoteCol.選挙名) = mElections(ii).Name
            dr(VoteCol.男) = mVoteCountM(ii)
            dr(VoteCol.女) = mVoteCountF(ii)
            dr(VoteCol.計) = mVoteCountM(ii) + mVoteCountF(ii)
            dt.Rows.Add(dr)
        Next
        grdVoteList.DataSource = dt
        grdVoteList.DataBind()
        grdVoteList.RowStyle.BackColor = Color.FromArgb(188, 226, 232)
        wTable.Dispose()
    End Sub

    '***********************************************************************
    ' Function Name : getVoteWay
    ' Return Type   : String
    ' Created on    : 2010/03/18
    '***********************************************************************
    Private Function getVoteWay(ByRef bolCheck As Boolean) As String

        ' Stays empty when no radio button in pnlWay is checked.
        Dim WayKind As String = String.Empty

        '投票方法の取得
        For i = 0 To Me.pnlWay.Controls.Count - 1
            Try
                If TypeOf Me.pnlWay.Controls(i) Is RadioButton Then
                    Dim rdoWayKind As RadioButton = DirectCast(Me.pnlWay.Controls(i), RadioButton)
                    If rdoWayKind.Checked = True Then
                        ' The method code is the single ClientID character right after the page's
                        ' ClientID prefix; with a page ClientID of length 4 and a radio ClientID
                        ' "Pg01Kxyz" the result is "K".
                        WayKind = rdoWayKind.ClientID.Substring(Me.ClientID.Length, 1).Trim
                        Exit For
                    End If
                End If
            Catch ex As Exception
                ' If reading the ClientID throws, for example when it is shorter than the prefix
                ' plus one, the result is empty and the loop moves on to the next control.
                WayKind = String.Empty
            End Try
        Next

        ' bolCheck False returns the raw selection; True passes it through CheckVoteAcceptWay and
        ' returns empty when the check fails.
        If bolCheck = False Then
            '選択された手段のみ返す場合
            getVoteWay = WayKind
        Else
            'SELVOTE.pages.Accept.FormAccept側と同じ
            If CheckVoteAcceptWay(WayKind) = True Then
                '不正なIDがある場合
                getVoteWay = WayKind
            Else
                getVoteWay = String.Empty
            End If
        End If
    End Function

    Private Sub SetVoteData()
    End Sub


    ''' <summary>
    ''' Counts checked election rows and, among them, rows whose 受付可否 cell reads "投票済"; with 3
    ''' checked and 1 of them voted, accept is enabled, btn5 follows its text and btn9 is enabled.
    ''' </summary>
    Sub chkChoice_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim CheckBoxValue As Boolean
        Dim intChk As Integer = 0
        Dim intSai As Integer = 0

        '交付済みカウント
        For Each row As GridViewRow In Me.grdElectionList.Rows
            CheckBoxValue = DirectCast(row.FindControl("chkChoice"), CheckBox).Checked
            If CheckBoxValue Then
                intChk += 1
                ' The match is on exact cell text, so any other wording in the cell counts as not
                ' yet voted.
                If row.Cells(ElectionCol.受付可否).Text = "投票済" Then
                    intSai += 1
                End If
            End If
        Next

        If intChk > 0 Then
            '選挙が一つ以上選択されている
            If intChk = intSai Then
                '全てチェックが付いている選挙が投票済の場合
                btnAccept.Attributes.Add("class", "btn_mukou  icw40")
                imgAccept.Attributes.Add("disabled", "disabled")
                Me.SetBtnEnable(btnAccept, False)
                btn5.Attributes.Add("class", "btn_mukou")
                Me.SetBtnEnable(btn5, False)
            Else
                btnAccept.Attributes.Add("class", "btn icw40")
                imgAccept.Attributes.Remove("disabled")
                Me.SetBtnEnable(btnAccept, True)
                ' btn5 text is emptied in the first-request Initialize for users below
                ' AcceptLevelDoReject, so those users never get btn5 enabled here.
                If String.IsNullOrEmpty(btn5.Text) Then
                    btn5.Attributes.Add("class", "btn_mukou")
                    Me.SetBtnEnable(btn5, False)
                Else
                    btn5.Attributes.Add("class", "btn")
                    Me.SetBtnEnable(btn5, True)
                End If
            End If

            If intSai > 0 Then
                '選択している選挙に投票済がある場合
                btn9.Attributes.Add("class", "btn")
                Me.SetBtnEnable(btn9, True)
            Else
                '選択している選挙に投票済がない
                btn9.Attributes.Add("class", "btn_mukou")
                Me.SetBtnEnable(btn9, False)
            End If
        Else
            btnAccept.Attributes.Add("class", "btn_mukou  icw40")
            imgAccept.Attributes.Add("disabled", "disabled")
            Me.SetBtnEnable(btnAccept, False)
            btn5.Attributes.Add("class", "btn_mukou")
            Me.SetBtnEnable(btn5, False)
            btn9.Attributes.Add("class", "btn_mukou")
            Me.SetBtnEnable(btn9, False)
        End If
        ' Restores the enabled-election flag from Session before the blink starts, so the blink
        ' uses the value saved from the previous request.
        If Session("EnableElection") IsNot Nothing Then
            IsHasEnabledElection = DirectCast(Session("EnableElection"), Boolean)
        End If
        startAcceptButtonBlink()
    End Sub
    ''' <summary>
    ''' Each list position selects a field through the ListNum values; a shorter list leaves later
    ''' fields untouched, positions outside ListNum are ignored, and a value of the wrong type
    ''' throws InvalidCastException.
    ''' </summary>
    Private Sub SetVoterData(ByRef wDataList As ArrayList)
        For i As Integer = 0 To wDataList.Count - 1
            Select Case i
                Case ListNum.画面状態
                    Me.FormState = DirectCast(wDataList(i), FormAcceptStateKind)
                Case ListNum.受付可否
                    Me.ElectionState = DirectCast(wDataList(i), FormBasisAcceptBase.InfoElectionState())
                Case ListNum.投票情報
                    Me.DataVoteInfo = DirectCast(wDataList(i), DataTable)
                Case ListNum.個人番号
                    Me.KeyPersonNumber = DirectCast(wDataList(i), Long)
                Case ListNum.名簿区分
                    Me.KeyListKindCode = DirectCast(wDataList(i), String)
                Case ListNum.執行日
                    Me.KeyExecuteDay = DirectCast(wDataList(i), Date)
                Case ListNum.立会人氏名
                    Me.Def立会人氏名 = DirectCast(wDataList(i), String())
                Case ListNum.選挙人台帳
                    Me.DataVoter = DirectCast(wDataList(i), DataRow)
                Case ListNum.受付可否情報
                    Me.VoterState = DirectCast(wDataList(i), FormBasisAcceptBase.InfoVoterState)
                Case ListNum.世帯コード  '選挙人情報を作成・選挙人台帳の個人番号を取得する。
                    Me.VoterFamilyCode = DirectCast(wDataList(i), Long)
            End Select
        Next
    End Sub

    Protected Sub Page_Init1(sender As Object, e As EventArgs) Handles Me.Init
    End Sub

    ''' <summary>
    ''' Digit-only fields get IME disabled and the kana and kanji name fields get it active, so
    ''' Japanese input starts only where names are typed.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        txtPollsCode.Style.Add("ime-mode", "disabled")
        txtBookNum.Style.Add("ime-mode", "disabled")
        txtPageNum.Style.Add("ime-mode", "disabled")
        txtLineNum.Style.Add("ime-mode", "disabled")
        txtGenderCode.Style.Add("ime-mode", "disabled")
        txtExeDayID.Style.Add("ime-mode", "disabled")
        txtNameKana.Style.Add("ime-mode", "active")
        txtNameKanji.Style.Add("ime-mode", "active")
        txtBirthday.Style.Add("ime-mode", "disabled")

        ' Session("SELECT_TEXTBOX") must hold a TextBox, or the cast or the call throws; that box
        ' then selects all its text when it gets focus.
        DirectCast(Session("SELECT_TEXTBOX"), TextBox).Attributes.Add("onfocus", "this.select();")

        If Not IsPostBack Then
            ShowEmptVoteList()
        End If
    End Sub

    '***********************************************************************
    ' Function Name : ShowEmptVoteList
    ' Parameters    : なし
    ' Return Type   : なし
    ' Created on    : 2010/02/06
    '***********************************************************************
    Private Sub ShowEmptVoteList()
        '空の状態の交付一覧を表示
        grdElectionList.DataSource = Nothing
        ' Binding Nothing first clears any earlier data before the placeholder table is bound.
        grdElectionList.DataBind()
        Dim grdDt As New DataTable
        Dim wDr As DataRow
        grdDt.Columns.Add("選択")
        grdDt.Columns.Add("受付可否")
        grdDt.Columns.Add("選挙名")
        grdDt.Columns.Add("受理日時")
        grdDt.Columns.Add("受付場所")
        grdDt.Columns.Add("男")
        grdDt.Columns.Add("女")
        grdDt.Columns.Add("計")
        grdDt.Columns.Add("交付日")
        grdDt.Columns.Add("受付区分")
        grdDt.Columns.Add("投票事由")
        grdDt.Columns.Add("投票方法")
        grdDt.Columns.Add("投票立会人1")
        grdDt.Columns.Add("投票立会人2")
        grdDt.Columns.Add("代理事由")
        grdDt.Columns.Add("代理補助者氏名1")
        grdDt.Columns.Add("代理補助者氏名2")
        wDr = grdDt.NewRow
        ' A single blank row makes the GridView render its header, because a GridView bound to
        ' zero rows shows no header without an empty-data template; the row is hidden below.
        grdDt.Rows.Add(wDr)

        grdElectionList.DataSource = grdDt
        grdElectionList.DataBind()
        grdElectionList.Rows(0).Visible = False
    End Sub

    ''' <summary>
    ''' Sessionを消す
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub RemoveSession()
        ' Only these four keys are cleared; JournalData, IsAccept, SearchCount and SearchWhere
        ' stay in Session.
        Session.Remove("VoterData")
        Session.Remove("SearchData")
        Session.Remove("EnableElection")
        Session.Remove("NEED_COUNTING")
    End Sub

    '***********************************************************************
    ' Function Name : SetJournalData
    ' Parameters    : なし
    ' Return Type   : なし
    ' Created on    : 2010/02/09
    '***********************************************************************
    Private Sub SetJournalData()
        ' Journal list entries 4, 5 and 6 must be Label arrays for time, name and state; each
        ' tblJournal row takes its texts from the same index, and rows beyond the time array keep
        ' their current text.
        If Session("JournalData") IsNot Nothing Then
            Dim wJournal As ArrayList
            wJournal = DirectCast(Session("JournalData"), ArrayList)
            Dim wlblTimeArray As Label() = DirectCast(wJournal(4), Label())
            Dim wlblNameArray As Label() = DirectCast(wJournal(5), Label())
            Dim wlblStateArray As Label() = DirectCast(wJournal(6), Label())

            For intCnt As Integer = 0 To tblJournal.Rows.Count - 1
                ' Labels are found by ID suffix, so row intCnt must contain lblBasisTime,
                ' lblBasisName and lblBasisState with that index appended.
                Dim wlblTime As Label = DirectCast(Me.tblJournal.Rows(intCnt).Cells(0).FindControl("lblBasisTime" & intCnt), Label)
                Dim wlblName As Label = DirectCast(Me.tblJournal.Rows(intCnt).Cells(1).FindControl("lblBasisName" & intCnt), Label)
                Dim wlblState As Label = DirectCast(Me.tblJournal.Rows(intCnt).Cells(2).FindControl("lblBasisState" & intCnt), Label)

                If intCnt <= wlblTimeArray.Count - 1 Then
                    wlblTime.Text = wlblTimeArray(intCnt).Text
                    wlblName.Text = wlblNameArray(intCnt).Text
                    wlblState.Text = wlblStateArray(intCnt).Text
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Shows the election grid instead of the vote-count grid, reloads the search conditions saved
    ''' under SearchWhere and runs the search again.
    ''' </summary>
    Protected Sub btn1_Click(sender As Object, e As EventArgs) Handles btn1.Click
        grdElectionList.Visible = True
        grdVoteList.Visible = False

        Call Button_PreClick(sender, e)
        If Session("SearchWhere") IsNot Nothing Then
            Dim wPrpList As ArrayList = DirectCast(Session("SearchWhere"), ArrayList)
            mCurrentSearchCondSqlWhere = wPrpList(0).ToString
            mCurrentSearchCondSqlOrder = wPrpList(1).ToString
        End If

        ' Only a successful re-search clears the accept flag in both the page and Session.
        If Me.SearchAgain(True, True, True) = True Then

            'ボタン押下処理
            '受付済以外を取得していた場合は投票情報取得⇒画面を端末情報に戻し、選挙人情報ソート処理発行
            Me.IsAccept = False
            Session.Remove("IsAccept")
        End If

        'ボタンクリック処理を終了
        Call OnChangeState(Me.FormState)
        '画面解除
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "S_UNLOCK", "SetUnLockScreen('lockid');", True)
    End Sub

End Class
