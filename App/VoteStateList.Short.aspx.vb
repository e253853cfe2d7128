' Builds a turnout screen for a chosen election and poll district. Two parallel GridViews show
' elector counts and the votes recorded in each collection time slot, by sex and district, with
' the second grid giving percentages. Page_Init works out the reference dates, the district list
' (mPolls) and the time slots (mTimes), then shapes both grids. Page_Load fills the district and
' election drop-downs on the first request only. CountButton_Click, and after a first count also
' the drop-down and radio handlers, narrow mPolls to the selection, refresh elector data, rebuild
' the grids with SetGridCssScript and fill them through setTouhyouData. That order matters because
' setQualifiVote writes into the DataTables that setDataGridHeader leaves bound to the grids.
Imports System.Drawing
Imports System.Web.UI.WebControls

Partial Class VoteStateList
    Inherits FormBasis

#Region "フィールド"
    ''' <summary>選挙データ配列</summary>
    Private mSenkyoInf() As ElectionData = Nothing
    ''' <summary>時間コレクション</summary>
    Private mTimes As ArrayList = Nothing
    ''' <summary>
    ''' Districts shown in the grids, three rows each; Page_Init chooses them, SetPollsInfo narrows
    ''' them to one entry, and setDataGridHeader widens them back to the full master list when the
    ''' all-city code is in play.
    ''' </summary>
    Private mPolls() As CodeItemString = Nothing
    ''' <summary>
    ''' Parallel arrays of every district code and name from ConstituencyUser; setPollsPlaceList
    ''' pairs them by index, so both must have the same length.
    ''' </summary>
    Private mAllPollsCode() As String = Nothing
    Private mAllPollsName() As String = Nothing
    ''' <summary>システム時刻</summary>
    Private mSaveSystemTime As DateTime
    ''' <summary>画面表示日時</summary>
    Private mNowDateTime As DateTime
#End Region

#Region "クラスメンバー"
    Private THEMACOLOR As Color
    Private THEMAFORECOLOR As Color
    Private THEMAFOCUSCOLOR As Color
    Private THEMASUBBACKCOLOR As Color
    Private THEMASUBFORECOLOR As Color
    Private THEMASUBFOCUSCOLOR As Color
    Private TEXTFOCUSBACKCOLOR As Color
    Private TEXTFOCUSFORECOLOR As Color
    Private DEFAULT_EXECUTEDAY As DateTime
    Private TODAY As DateTime
    Private KIJUN_DAY As DateTime
    ''' <summary>
    ''' True once a count has been made in this session; Page_Load restores it from
    ''' Session(NAME_D_FLG) on every request, and the change handlers recompute only while it is
    ''' True.
    ''' </summary>
    Private PRE_D_FLG As Boolean    '20181019 経過確認修正
    ''' <summary>
    ''' jQuery statements built by SetGridCss: gScript_0 for male rows, gScript_1 for female rows,
    ''' gScript_2 for district-total rows and gScript_3 for the grand-total row.
    ''' </summary>
    Private gScript_0 As String = String.Empty
    Private gScript_1 As String = String.Empty
    Private gScript_2 As String = String.Empty
    Private gScript_3 As String = String.Empty
#End Region

#Region "定数"
    ''' <summary>
    ''' Election drop-down date format passed to AppGlobal.Format.ToJP with the abbreviated era
    ''' below; the formatted date plus the election name forms each item's text.
    ''' </summary>
    Private Const SELECT_FORMAT As String = "gyy/MM/dd執行"
    Private Const SELECT_FORMAT_ERA As EraNameTextKind = EraNameTextKind.Abbreviated

    ''' <summary>
    ''' Thousands separators for counts; two decimals for percentages produced by getPersentString.
    ''' </summary>
    Private Const FORMAT_NUMBER As String = "###,##0"
    Private Const FORMAT_PERCENT As String = "##0.00"
    Private FORMAT_TILE_NOW As String
    ''' <summary>
    ''' Session key under which the has-counted flag survives between requests; CloseButton_Click
    ''' removes it.
    ''' </summary>
    Private Const NAME_D_FLG As String = "PRE_D_FLG"
    '20181019 経過確認修正

    Private Const ALL_POLL_CODE As String = "000"
    ''' <summary>
    ''' Code and label of the pseudo-district standing for the whole city; when this code is
    ''' selected the vote query gets no district filter and every district is listed.
    ''' </summary>
    Private Const ALL_POLL_NAME As String = "全市"
#End Region

#Region "コンストラクタ"
    ''' <summary>
    ''' Stores the theme colours and dates, fills mPolls from the given constituency, then
    ''' recomputes the three dates from application state and loads the full district code and name
    ''' arrays.
    ''' </summary>
    Public Sub New(ByRef datExecute As DateTime, _
                   ByRef datToday As DateTime, _
                   ByRef datKExecute As DateTime, _
                   ByRef objConstituency As Constituency, _
                   ByRef colThema As Color, _
                   ByRef colThemaFore As Color, _
                   ByRef colThemaFocus As Color, _
                   ByRef colThemaSubBack As Color, _
                   ByRef colThemaSubFore As Color, _
                   ByRef colThemaSubFocus As Color, _
                   ByRef colTextFocusBack As Color, _
                   ByRef colTextFocusFore As Color)

        MyBase.New()

        Me.THEMACOLOR = colThema
        Me.THEMAFORECOLOR = colThemaFore
        Me.THEMAFOCUSCOLOR = colThemaFocus
        Me.THEMASUBBACKCOLOR = colThemaSubBack
        Me.THEMASUBFORECOLOR = colThemaSubFore
        Me.THEMASUBFOCUSCOLOR = colThemaSubFocus
        Me.TEXTFOCUSBACKCOLOR = colTextFocusBack
        Me.TEXTFOCUSFORECOLOR = colTextFocusFore
        Me.DEFAULT_EXECUTEDAY = datExecute
        Me.TODAY = datToday
        Me.KIJUN_DAY = datKExecute

        Me.mPolls = Nothing
        ' mPolls stays Nothing unless both a constituency and a terminal exist.
        If (Not objConstituency Is Nothing) And (Not AppGlobal.Terminal Is Nothing) Then
            If AppGlobal.Terminal.ModeKind = TerminalModeKind.VoteEntry Then
                '投票入力モードの時は選挙区は無い
                ReDim Me.mPolls(0)
                ' A vote-entry terminal sees only its own district, named from the constituency by
                ' the terminal's poll code.
                Me.mPolls(0) = New CodeItemString(objConstituency.GetPollsName(AppGlobal.Terminal.PollsCode), AppGlobal.Terminal.PollsCode)
            Else
                Me.mPolls = objConstituency.GetPollsArray()
            End If
        End If
        '======================================
        Dim mFBA As New FormBasisAccept
        Dim mFBAB As New FormBasisAcceptBase
        ' The reference day starts as today's date; a set OnlyExecuteDay replaces it and a set
        ' KeyExecuteDay replaces that, so KeyExecuteDay wins. Comparing a DateTime with Nothing
        ' tests for the default value 0001-01-01.
        Dim kijun_day As DateTime = mFBA.NowDateTime.Date

        If Not AppGlobal.Election.OnlyExecuteDay = Nothing Then
            kijun_day = AppGlobal.Election.OnlyExecuteDay
        End If
        If Not mFBA.KeyExecuteDay = Nothing Then
            kijun_day = mFBA.KeyExecuteDay
        End If

        mFBAB.MstConstituency = New Constituency()
        mFBAB.MstConstituency.GetData(AppGlobal.DB)

        ' These assignments replace the dates received as arguments.
        DEFAULT_EXECUTEDAY = AppGlobal.Election.OnlyExecuteDay
        TODAY = mFBA.NowDateTime.Date
        KIJUN_DAY = kijun_day
        '======================================
        Dim mConstituencyUser As New ConstituencyUser
        Dim ExCommon As ExceptionCommon = Nothing
        mConstituencyUser.GetAllPollsInfo(False, ExCommon)
        Me.mAllPollsCode = mConstituencyUser.ArrAllPollsCode
        Me.mAllPollsName = mConstituencyUser.ArrAllPollsName

    End Sub
#End Region

#Region "プロパティ"
#End Region

#Region "コマンド"
    ''' <summary>
    ''' 戻る
    ''' </summary>
    Private Sub CloseButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CloseButton.Click
        ' With the flag gone, the next visit starts without auto-postback and without
        ' recomputation on selection changes.
        Session.Remove(NAME_D_FLG)  '20181019 経過確認修正
        Response.Redirect("Accept.aspx", False)
    End Sub

    ''' <summary>
    ''' 投票区選択
    ''' </summary>
    Private Sub CmbPollsPlace_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CmbPollsPlace.SelectedIndexChanged
        '20181026 未入力クリック時のエラー予外修正 s
        Dim id As String = System.Web.HttpUtility.JavaScriptStringEncode(Me.hdnDispList.Value)
        ' Script that, 15 ms after the DOM is ready, clicks the element whose id came back in the
        ' hidden field hdnDispList; the id is JavaScript-encoded before it is placed in the
        ' selector.
        Dim script As String = "<script type='text/javascript'>$(function() {setTimeout(function() { $('#" & id & "').trigger('click'); }, 15);});</script>"

        ' Without a selection, or before any count has been made, only the script is emitted;
        ' otherwise the same sequence as CountButton_Click runs for the newly chosen district.
        If CmbPollsPlace.SelectedIndex < 0 OrElse PRE_D_FLG = False Then
            Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "uplist", script)
        Else
            Dim PollsCode As String = CmbPollsPlace.SelectedValue
            Dim Electionid As Integer = CInt(CmbElection.SelectedValue)
            ' Narrows mPolls to the chosen district before the grids are rebuilt.
            SetPollsInfo(CmbPollsPlace.SelectedItem.Text, PollsCode)
            Try
                ' When the configured execution day differs from the reference day, RefreshData is
                ' called without a day argument; otherwise DEFAULT_EXECUTEDAY is passed.
                If DEFAULT_EXECUTEDAY <> KIJUN_DAY Then
                    AppGlobal.Elector.RefreshData(Me, AppGlobal.DB, AppGlobal.Election, , PollsCode)
                Else
                    AppGlobal.Elector.RefreshData(Me, AppGlobal.DB, AppGlobal.Election, DEFAULT_EXECUTEDAY, PollsCode)
                End If
            Catch ex As Exception
                Me.ShowErrorBox(AppGlobal.User, "当日有権者数の取得中にエラーが発生しました。", ex)
                ' On failure the error box is shown and the grids are neither rebuilt nor
                ' refilled.
                Exit Sub
            End Try
            ' SetGridCssScript binds the blank DataTables that setTouhyouData then fills, so the
            ' two calls cannot swap places.
            SetGridCssScript()
            setTouhyouData()
            Page.ClientScript.RegisterStartupScript(Me.GetType(), "uplist", script)
        End If
        '20181026 未入力クリック時のエラー予外修正 e
    End Sub

    ''' <summary>
    ''' 選挙選択
    ''' </summary>
    Private Sub CmbElection_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CmbElection.SelectedIndexChanged

        '20181026 未入力クリック時のエラー予外修正 s
        Dim id As String = System.Web.HttpUtility.JavaScriptStringEncode(Me.hdnDispList.Value)
        Dim script As String = "<script type='text/javascript'>$(function() {setTimeout(function() { $('#" & id & "').trigger('click'); }, 15);});</script>"
        If CmbElection.SelectedIndex < 0 Or PRE_D_FLG = False Then
            Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "uplist", script)
        Else
            ' Keeps the selected district but recomputes for the new election, which
            ' setQualifiVote reads from CmbElection.
            SetPollsInfo(CmbPollsPlace.SelectedItem.Text, CmbPollsPlace.SelectedValue)
            Try
                If DEFAULT_EXECUTEDAY <> KIJUN_DAY Then
                    AppGlobal.Elector.RefreshData(Me, AppGlobal.DB, AppGlobal.Election, , CmbPollsPlace.SelectedValue)
                Else
                    AppGlobal.Elector.RefreshData(Me, AppGlobal.DB, AppGlobal.Election, DEFAULT_EXECUTEDAY, CmbPollsPlace.SelectedValue)
                End If
            Catch ex As Exception
                Me.ShowErrorBox(AppGlobal.User, "当日有権者数の取得中にエラーが発生しました。", ex)
                Exit Sub
            End Try

            SetGridCssScript()
            ' Fills the grids for the election just chosen.
            setTouhyouData()

            Page.ClientScript.RegisterStartupScript(Me.GetType(), "uplist", script)
        End If
        '20181026 未入力クリック時のエラー予外修正 e

    End Sub

    ''' <summary>
    ''' Page Init
    ''' </summary>
    Protected Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init

        ' Runs on every request before view state is loaded. It recomputes the dates and district
        ' arrays, chooses mPolls, loads the time slots and shapes both grids so they exist before
        ' any event handler touches them.
        Dim mFBA As New FormBasisAccept
        Dim mFBAB As New FormBasisAcceptBase
        Dim kijun_day As DateTime = mFBA.NowDateTime.Date

        If Not AppGlobal.Election.OnlyExecuteDay = Nothing Then
            kijun_day = AppGlobal.Election.OnlyExecuteDay
        End If
        If Not mFBA.KeyExecuteDay = Nothing Then
            kijun_day = mFBA.KeyExecuteDay
        End If

        mFBAB.MstConstituency = New Constituency()
        mFBAB.MstConstituency.GetData(AppGlobal.DB)

        DEFAULT_EXECUTEDAY = AppGlobal.Election.OnlyExecuteDay
        ' Same date rules as the constructor: KeyExecuteDay, then OnlyExecuteDay, then today.
        TODAY = mFBA.NowDateTime.Date
        KIJUN_DAY = kijun_day
        Dim mConstituencyUser As New ConstituencyUser
        Dim ExCommon As ExceptionCommon = Nothing
        mConstituencyUser.GetAllPollsInfo(False, ExCommon)
        Me.mAllPollsCode = mConstituencyUser.ArrAllPollsCode
        Me.mAllPollsName = mConstituencyUser.ArrAllPollsName
        '20181026 未入力クリック時のエラー予外修正s
        '20181026 未入力クリック時のエラー予外修正 s
        Me.mPolls = Nothing
        ' The session's user place code and name decide the district list below.
        Dim userPlaceCode As String = CType(Me.Session.Item("UserPlaceCode"), String)
        Dim userPlaceName As String = CType(Me.Session.Item("UserPlaceName"), String)
        ' Choice of mPolls, first match wins: a vote-entry terminal gets its own district; a place
        ' code containing A or S gets the single all-city entry; any other place code gets one
        ' entry built from the session code and name; otherwise every district in the master is
        ' listed.
        If (Not mFBAB.MstConstituency Is Nothing) AndAlso (Not AppGlobal.Terminal Is Nothing) Then
            If AppGlobal.Terminal.ModeKind = TerminalModeKind.VoteEntry Then
                '投票入力モードの時は選挙区は無い
                ReDim Me.mPolls(0)
                Me.mPolls(0) = New CodeItemString(mFBAB.MstConstituency.GetPollsName(AppGlobal.Terminal.PollsCode), AppGlobal.Terminal.PollsCode)
            ElseIf userPlaceCode IsNot Nothing AndAlso (userPlaceCode.IndexOf("A") > -1 OrElse userPlaceCode.IndexOf("S") > -1) Then
                Dim pollscds(0) As CodeItemString
                pollscds(0) = New CodeItemString(Me.ALL_POLL_NAME, Me.ALL_POLL_CODE)
                Me.mPolls = pollscds
            ElseIf Not userPlaceCode Is Nothing AndAlso Not userPlaceCode Is Nothing Then
                Dim pollscds(0) As CodeItemString
                pollscds(0) = New CodeItemString(userPlaceName, userPlaceCode)
                Me.mPolls = pollscds
            Else
                Me.mPolls = mFBAB.MstConstituency.GetPollsArray()
            End If
        End If
        '======================================
        InitializeErrorBox(Me, AppGlobal.System)
        Dim pollplace As String = String.Empty
        If AppGlobal.Terminal.ModeKind = TerminalModeKind.VoteEntry Then
            ' In vote-entry mode the page title gets the district name appended; other modes leave
            ' the title unchanged.
            pollplace = mPolls(0).Text
        End If
        If pollplace.Length > 0 Then
            Page.Title = (Page.Title & "（" & pollplace & "分）")
        End If
        '時間コレクション
        mTimes = New ArrayList()
        '画面上の現在日時
        mNowDateTime = DateTime.Now

        '速報集計時刻当日マスタの集計時刻の収得
        Dim TimeTable As DataTable = Nothing
        Try
            Dim SQL As String = "速報集計時刻当日マスタ"
            ' When IsTable reports no table of this name, the name is replaced by what
            ' FromViewToSQL returns before it is used after FROM.
            If AppGlobal.DB.IsTable(SQL) = False Then
                SQL = AppGlobal.DB.FromViewToSQL(SQL)
            End If
            ' Each row gives one collection time (DataD) and the server's current time; ordering
            ' by CodeI fixes the left-to-right order of the time columns.
            SQL = "SELECT [DataD]AS[集計時刻]," & AppGlobal.DB.GetServerNowSql() & "AS[現在日時] FROM " & SQL & " ORDER BY [CodeI] ASC;"
            TimeTable = AppGlobal.DB.GetDataTable(SQL)
            ' Only the time of day is kept; setQualifiVote compares it as hours*100+minutes, e.g.
            ' 10:30 becomes 1030.
            For i As Integer = 0 To TimeTable.Rows.Count - 1
                'HH:mm形式の集計時刻を集計時刻コレクションに追加
                mTimes.Add(Me.GetDate(TimeTable.Rows(i).Item("集計時刻")).TimeOfDay)
            Next
            ' Server time is taken from the first row; with no rows mSaveSystemTime keeps its
            ' default value.
            If TimeTable.Rows.Count > 0 Then
                mSaveSystemTime = Me.GetDate(TimeTable.Rows(0).Item("現在日時"))
            End If
        Catch ex As Exception
            'エラーの時はコレクション無し
            mTimes.Clear()
            ' On any failure there are no time columns and the local clock is used as server time.
            Me.mSaveSystemTime = DateTime.Now
        Finally
            If TimeTable Is Nothing = False Then
                TimeTable.Dispose()
                TimeTable = Nothing
            End If
        End Try
        ' The era-formatted date and the raw server time are handed to the client function
        ' GetServerTime when the page starts.
        Dim titleTime As String = AppGlobal.Format.ToJP(Me.mSaveSystemTime, "gy年M月d日")
        '画面起動時サーバー時刻取得 s
        Page.ClientScript.RegisterStartupScript(Me.GetType(), "Timekey", "GetServerTime('" & titleTime & "','" & Me.mSaveSystemTime.ToString & "');", True)
        '画面起動時サーバー時刻取得 e
        TurnoutGV.AutoGenerateColumns = False
        TurnoutGV.UseAccessibleHeader = True
        TurnoutRateGV.AutoGenerateColumns = False
        TurnoutRateGV.UseAccessibleHeader = True
        ' Shapes both grids from mPolls and mTimes; the header rows are then moved into a thead
        ' section, which is possible only after binding has created them.
        setDataGridHeader(TurnoutGV, TurnoutRateGV)
        TurnoutGV.HeaderRow.TableSection = TableRowSection.TableHeader
        TurnoutRateGV.HeaderRow.TableSection = TableRowSection.TableHeader
        '20181026 未入力クリック時のエラー予外修正 e
        '20181026 未入力クリック時のエラー予外修正 s
        If IsPostBack = False Then

            ' On the first request only, the alignment and highlight scripts are built and emitted
            ' as client script blocks; postbacks emit them through SetGridCssScript instead.
            SetGridCss(TurnoutGV)
            Dim script As String = "setTimeout(changebackcolor_0, 25);function changebackcolor_0() {" + gScript_0 + "}"
            Dim script_1 As String = "setTimeout(changebackcolor_1, 25);function changebackcolor_1() {" + gScript_1 + "}"
            Dim script_2 As String = "setTimeout(changebackcolor_2, 25);function changebackcolor_2() {" + gScript_2 + "}"
            Dim script_3 As String = "setTimeout(changebackcolor_3, 25);function changebackcolor_3() {" + gScript_3 + "}"
            Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "SetColor_0", script, True)
            Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "SetColor_1", script_1, True)
            Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "SetColor_2", script_2, True)
            Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "SetColor_3", script_3, True)
        End If
        '20181026 未入力クリック時のエラー予外修正 e


    End Sub

    ''' <summary>
    ''' Page Load
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        '経過確認チェック
        If CType(Session(NAME_D_FLG), Boolean).Equals(True) Then
            ' Session(NAME_D_FLG) is absent on a first visit, and CType of Nothing to Boolean
            ' gives False, so auto-postback is switched on only after CountButton_Click has stored
            ' True. Event handlers run after Load, so they already see this flag.
            PRE_D_FLG = True
            CmbPollsPlace.AutoPostBack = True
            CmbElection.AutoPostBack = True
            TimeRadioButton.AutoPostBack = True
            TotalRadioButton.AutoPostBack = True
        End If

        ' Postbacks stop here, so the drop-downs keep their view-state contents and selections.
        If Page.IsPostBack = True Then
            Return
        End If

        ' First request: reset the flag, fill both drop-downs, select the election whose execution
        ' day equals DEFAULT_EXECUTEDAY, and keep auto-postback off until a count is made.
        PRE_D_FLG = False
        Session(NAME_D_FLG) = False
        setPollsPlaceList()
        CmbPollsPlace.Focus()

        '選挙欄初期表示
        Dim selct As Integer = Me.setElectionList(DEFAULT_EXECUTEDAY)
        If selct >= 0 Then
            CmbElection.SelectedIndex = selct
        End If
        CmbPollsPlace.AutoPostBack = False
        CmbElection.AutoPostBack = False

        TimeRadioButton.AutoPostBack = False
        TotalRadioButton.AutoPostBack = False
        ' Clears client cookies and, 15 ms after the DOM is ready, clicks #liTab1.
        Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "CookieKey", "ClearCookie();", True)
        Dim script As String = "<script type='text/javascript'>$(function() {setTimeout(function() { $('#liTab1').trigger('click'); }, 15);});</script>"
        Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "deflist", script)

    End Sub

    ''' <summary>
    ''' 時間選択
    ''' </summary>
    Private Sub TimeRadioButton_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TimeRadioButton.CheckedChanged, TotalRadioButton.CheckedChanged
        ' Handles both radio buttons. The recomputation runs only when a district and an election
        ' are selected and a count has already been made; TotalRadioButton.Checked switches
        ' setQualifiVote between per-slot and cumulative counts.
        Dim id As String = System.Web.HttpUtility.JavaScriptStringEncode(Me.hdnDispList.Value)
        Dim script As String = "<script type='text/javascript'>$(function() {setTimeout(function() { $('#" & id & "').trigger('click'); }, 15);});</script>"

        If CmbPollsPlace.SelectedIndex >= 0 AndAlso CmbElection.SelectedIndex >= 0 AndAlso PRE_D_FLG = True Then
            SetPollsInfo(CmbPollsPlace.SelectedItem.Text, CmbPollsPlace.SelectedValue)
            Try
                If DEFAULT_EXECUTEDAY <> KIJUN_DAY Then
                    AppGlobal.Elector.RefreshData(Me, AppGlobal.DB, AppGlobal.Election, , CmbPollsPlace.SelectedValue)
                Else
                    AppGlobal.Elector.RefreshData(Me, AppGlobal.DB, AppGlobal.Election, DEFAULT_EXECUTEDAY, CmbPollsPlace.SelectedValue)
                End If
            Catch ex As Exception
                Me.ShowErrorBox(AppGlobal.User, "当日有権者数の取得中にエラーが発生しました。", ex)
                Exit Sub
            End Try
            SetGridCssScript()
            setTouhyouData()
            Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "uplist", script)
        Else
            Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "uplist", script)
        End If
    End Sub

#End Region


#Region "privateメソッド"

    ''' <summary>
    ''' Returns the turnout percentage as text. It gives "0" when either number is zero or negative
    ''' and "100" when votes reach or exceed electors. Otherwise it takes votes/electors*100 rounded
    ''' half up to two decimals: 1234 of 5000 gives 2468+0.5, truncated to 2468 and divided by 100,
    ''' which is 24.68; 1 of 3 gives 33.33.
    ''' </summary>
    Private Function getPersentString(ByRef lngElector As Long, ByRef lngCount As Long) As String

        getPersentString = String.Empty
        If lngElector <= 0 OrElse lngCount <= 0 Then
            getPersentString = "0"
        ElseIf lngElector <= lngCount Then
            getPersentString = "100"
        Else
            Dim Percent As Double = Int((lngCount / lngElector * 10000) + 0.5) / 100
            ' Only this branch applies the two-decimal format; the 0 and 100 cases come back
            ' without decimals.
            getPersentString = AppGlobal.Format.ToStringNumber(Percent, Me.FORMAT_PERCENT)
        End If

    End Function

    ''' <summary>DataGridヘッダーの表示文字列を設定する</summary>
    Private Function setDataGridHeader(ByVal pTurnoutGV As GridView, _
                                       ByVal pTurnoutRateGV As GridView) As Boolean

        ' Shapes both grids to one label column plus mTimes.Count+2 data columns and
        ' mPolls.Length*3+1 rows, labels every row, and leaves an all-blank DataTable bound to
        ' each grid for setQualifiVote to fill. Without districts or time slots it returns False
        ' and changes nothing.
        If mPolls Is Nothing Then Return False
        If mTimes Is Nothing Then Return False
        Dim dieOtherEx As MessageDialogErrorException = Nothing

        Dim Dt As New DataTable()
        Dim DtRte As New DataTable()
        Dim dataFields() As String

        With pTurnoutGV

            ' If the selection or the single mPolls entry is the all-city code, mPolls is reloaded
            ' with every district from the master, so the grid gets three rows per district rather
            ' than one all-city block.
            If CmbPollsPlace.SelectedValue.Equals(ALL_POLL_CODE) OrElse mPolls(0).Code.Equals(ALL_POLL_CODE) Then

                Dim mFBA As New FormBasisAccept
                mFBA.MstConstituency = New Constituency()
                mFBA.MstConstituency.GetData(AppGlobal.DB)
                mPolls = mFBA.MstConstituency.GetPollsArray()
            End If


            '投票区,時間*4列に調整
            Const COL_TIME As Integer = 1 'COL_TIME:同列時間の開始位置
            Const COL_HEADER As Integer = 2 'COL_HEADER ヘダー幅
            Dim iCol As Integer = COL_TIME
            ' Target column count: with 5 time slots, 5+1+2 = 8, namely label, elector count,
            ' all-votes total and five slot columns.
            Dim col As Integer = mTimes.Count + iCol + COL_HEADER '調整後の列幅
            ' Both grids are trimmed or extended together using TurnoutGV's column count; added
            ' columns bind to fields named C plus their index.
            While .Columns.Count() > col
                .Columns.RemoveAt(.Columns.Count() - 1)
                pTurnoutRateGV.Columns.RemoveAt(pTurnoutRateGV.Columns.Count() - 1)
            End While

            ' Grows both grids until TurnoutGV has exactly col columns.
            While .Columns.Count() < col
                .Columns.Add(New BoundField With {.DataField = "C" & .Columns.Count()})
                pTurnoutRateGV.Columns.Add(New BoundField With {.DataField = "C" & pTurnoutRateGV.Columns.Count()})
            End While
            'Col  ROW が同じ場合 変更なしで設定完了

            .Columns(0).HeaderText = String.Empty
            pTurnoutRateGV.Columns(0).HeaderText = String.Empty


            '時刻をヘッダーに設定
            Dim c As Integer = 0
            ' Slot headers start at column 3; each is the slot time added to DEFAULT_EXECUTEDAY
            ' and formatted HH:mm. Columns 1 and 2 keep the header text they already had.
            For i As Integer = 0 To (mTimes.Count() - 1)
                c = i + iCol + COL_HEADER

                .Columns(c).HeaderText = AppGlobal.Format.ToGG(DEFAULT_EXECUTEDAY.Add(CType(mTimes(i), TimeSpan)), "HH:mm")
                pTurnoutRateGV.Columns(c).HeaderText = AppGlobal.Format.ToGG(DEFAULT_EXECUTEDAY.Add(CType(mTimes(i), TimeSpan)), "HH:mm")
            Next


            ' Three rows per district (male, female, district total) plus one grand-total row; 2
            ' districts give 7 rows.
            Dim newRows As Integer = mPolls.Length() * 3 + 1
            '行数調整
            If .Rows.Count() > newRows Then
                .DataSource = Nothing
                .DataBind()
            End If

            ' DataTable columns take the BoundField data field names so each grid column finds its
            ' field; GetDataField must return a name for every column indexed here.
            dataFields = GetDataField()
            For i As Integer = 0 To .Columns.Count - 1
                Dt.Columns.Add(dataFields(i), Type.GetType("System.String"))
                DtRte.Columns.Add(dataFields(i), Type.GetType("System.String"))
            Next i

            ' Adds one blank row and rebinds on each pass until the grid shows newRows rows. When
            ' the grid already has exactly newRows rows, as on the second call from
            ' SetGridCssScript, nothing is added and the DataTable bound earlier in the request is
            ' reused below.
            While .Rows.Count < newRows
                Dt.Rows.Add(String.Empty)
                .DataSource = Dt
                .DataBind()

                DtRte.Rows.Add(String.Empty)
                pTurnoutRateGV.DataSource = DtRte
                pTurnoutRateGV.DataBind()
            End While
            Dt.Dispose()
            DtRte.Dispose()
            ' The label column is filled in the DataTables now bound to the grids; setQualifiVote
            ' later reads these same tables back through DataSource.
            Dim m1stCol As DataTable = CType(.DataSource, DataTable)
            Dim m1stColRate As DataTable = CType(pTurnoutRateGV.DataSource, DataTable)
            Dim index_male As Integer = 0
            Dim index_Famale As Integer = 0
            Dim index_total As Integer = 0
            ' District n occupies rows 3n (male), 3n+1 (female) and 3n+2 (district total).
            For n As Integer = 0 To mPolls.Length() - 1
                index_male = n * 3 + 0
                index_Famale = n * 3 + 1
                index_total = n * 3 + 2

                m1stCol.Rows(index_male).Item(0) = mPolls(n).Text & "（男）"
                m1stCol.Rows(index_Famale).Item(0) = mPolls(n).Text & "（女）"
                m1stCol.Rows(index_total).Item(0) = "区　計"
                '率
                m1stColRate.Rows(index_male).Item(0) = mPolls(n).Text & "（男）"
                m1stColRate.Rows(index_Famale).Item(0) = mPolls(n).Text & "（女）"
                m1stColRate.Rows(index_total).Item(0) = "区　計"
            Next

            ' The grand total goes in the last row, index mPolls.Length*3; with 2 districts that
            ' is row 6.
            m1stCol.Rows(mPolls.Length() * 3).Item(0) = "合　計"
            m1stColRate.Rows(mPolls.Length() * 3).Item(0) = "合　計"

            .DataSource = m1stCol
            .DataBind()

            pTurnoutRateGV.DataSource = m1stColRate
            pTurnoutRateGV.DataBind()
        End With

    End Function

    ''' <summary>
    ''' Builds jQuery statements that right-align the data cells of each row and paint
    ''' district-total and grand-total rows yellow. Cells of the client-side grid are addressed by
    ''' column class g_Cl&lt;n&gt; and row class g_R&lt;n&gt;.
    ''' </summary>
    Private Sub SetGridCss(ByVal pDGV As GridView)
        gScript_0 = String.Empty
        ' The counter is advanced by 2 inside the body and by 1 by Next, so it visits every third
        ' row: 0, 3, 6, and so on. Each visit covers the male (i), female (i+1) and district-total
        ' (i+2) rows; with 7 rows it visits 0, 3 and 6.
        For i As Integer = 0 To pDGV.Rows.Count - 1
            Dim row0 As Integer = i
            Dim row1 As Integer = i + 1
            Dim row2 As Integer = i + 2

            ' Columns 1 and 2 also carry the g_FCl class and get their own selectors; columns from
            ' 3 up are matched by g_Cl<n> alone.
            gScript_0 += "$(""div.g_Cl.g_Cl1.g_FCl div.g_C.g_BR.g_R" & row0 & """).css({'text-align':'right'});"
            gScript_0 += "$(""div.g_Cl.g_Cl2.g_FCl div.g_C.g_BR.g_R" & row0 & """).css({'text-align':'right'});"

            gScript_1 += "$(""div.g_Cl.g_Cl1.g_FCl div.g_C.g_BR.g_R" & row1 & """).css({'text-align':'right'});"
            gScript_1 += "$(""div.g_Cl.g_Cl2.g_FCl div.g_C.g_BR.g_R" & row1 & """).css({'text-align':'right'});"

            ' District-total rows get a yellow background on top of right alignment.
            gScript_2 += "$(""div.g_Cl.g_Cl1.g_FCl div.g_C.g_BR.g_R" & row2 & """).css({'text-align':'right', 'background-color': 'Yellow'});"
            gScript_2 += "$(""div.g_Cl.g_Cl2.g_FCl div.g_C.g_BR.g_R" & row2 & """).css({'text-align':'right', 'background-color': 'Yellow'});"

            'TurnoutGV TurnoutRateGV の列は右詰めとする
            For col As Integer = 3 To pDGV.Columns.Count - 1
                gScript_0 += "$(""div.g_Cl.g_Cl" & col & " div.g_C.g_BR.g_R" & row0 & """).css({'text-align':'right'});"

                gScript_1 += "$(""div.g_Cl.g_Cl" & col & " div.g_C.g_BR.g_R" & row1 & """).css({'text-align':'right'});"

                gScript_2 += "$(""div.g_Cl.g_Cl" & col & " div.g_C.g_BR.g_R" & row2 & """).css({'text-align':'right', 'background-color': 'Yellow'});"
            Next

            i += 2
        Next

        ' The grand-total row index is mPolls.Length*3, the last row laid out by
        ' setDataGridHeader.
        Dim rowcout As Integer = mPolls.Length() * 3

        gScript_3 += "$(""div.g_Cl.g_Cl1.g_FCl div.g_C.g_BR.g_R" & rowcout & """).css({'text-align':'right', 'background-color': 'Yellow'});"
        gScript_3 += "$(""div.g_Cl.g_Cl2.g_FCl div.g_C.g_BR.g_R" & rowcout & """).css({'text-align':'right', 'background-color': 'Yellow'});"

        'TotalTurnoutGV　,TotalTurnoutRateGV の列は右詰めとする
        For col As Integer = 3 To pDGV.Columns.Count - 1
            gScript_3 += "$(""div.g_Cl.g_Cl" & col & " div.g_C.g_BR.g_R" & rowcout & """).css({'text-align':'right', 'background-color': 'Yellow'});"
        Next



    End Sub

    ''' <summary>投票所マスタの一覧を初期表示する</summary>
    Private Sub setPollsPlaceList()

        ' Fills the district drop-down with the name as text and the code as value. It appends the
        ' all-city entry when at least one district exists, then preselects the session's
        ' UserPlaceCode, falling back to the all-city code.
        CmbPollsPlace.Items.Clear()
        Dim ALLPolls As New Dictionary(Of String, String)

        For i As Integer = 0 To Me.mAllPollsCode.Count - 1
            ' Dictionary.Add throws on a repeated key, so two districts sharing a name would fail
            ' here.
            ALLPolls.Add(Me.mAllPollsName(i), Me.mAllPollsCode(i))
        Next

        If ALLPolls.Count > 0 Then
            Dim consti As New ConstituencyUser
            ALLPolls.Add(consti.AllPollName, Me.ALL_POLL_CODE)
        End If

        CmbPollsPlace.DataSource = ALLPolls
        CmbPollsPlace.DataTextField = "Key"
        CmbPollsPlace.DataValueField = "Value"
        CmbPollsPlace.DataBind()
        Dim listItem1 As ListItem = CmbPollsPlace.Items.FindByValue(CType(Session("UserPlaceCode"), String))
        If listItem1 Is Nothing = True Then
            listItem1 = CmbPollsPlace.Items.FindByValue(Me.ALL_POLL_CODE)
        End If
        ' If neither value is found, IndexOf(Nothing) gives -1 and nothing is selected;
        ' CountButton_Click then asks for a district.
        Dim selct As Integer = CmbPollsPlace.Items.IndexOf(listItem1)
        CmbPollsPlace.SelectedIndex = selct

    End Sub

    ''' <summary>選挙一覧を初期表示し、該当行を返す</summary>
    ''' <param name="datDefaultExecute">デフォルトの執行日</param>
    ''' <returns>デフォルトの執行日の行インデックス</returns>
    ''' <remarks></remarks>
    Private Function setElectionList(ByRef datDefaultExecute As DateTime) As Integer

        ' Without election data Integer.MinValue is returned; Page_Load applies only indexes of
        ' zero or more.
        If AppGlobal.Election Is Nothing Then

            Return Integer.MinValue

        End If

        CmbElection.Items.Clear()
        Dim SortKey As String

        Dim selct As Integer = Integer.MinValue

        ' Keyed by era-formatted execution date plus name and valued by election ID; Add throws if
        ' two elections produce the same key.
        Dim objSortedList As New Dictionary(Of String, Integer)

        mSenkyoInf = AppGlobal.Election.GetElectionDataArray()
        Dim datExecute As String = String.Empty
        For i As Integer = 0 To mSenkyoInf.Length - 1
            datExecute = AppGlobal.Format.ToJP(mSenkyoInf(i).ExecuteDay, SELECT_FORMAT, SELECT_FORMAT_ERA)
            SortKey = datExecute & " " & mSenkyoInf(i).Name

            objSortedList.Add(SortKey, mSenkyoInf(i).ID)
            ' The first election whose execution day equals the given day wins. Its array position
            ' is returned as the drop-down index, which assumes the items are bound in the order
            ' of mSenkyoInf.
            If selct < 0 Then
                If mSenkyoInf(i).ExecuteDay = datDefaultExecute Then
                    selct = i
                End If
            End If
        Next

        CmbElection.DataSource = objSortedList
        CmbElection.DataTextField = "Key"
        CmbElection.DataValueField = "Value"
        CmbElection.DataBind()

        ' The selection is cleared here; the caller sets it from the returned index.
        CmbElection.SelectedIndex = -1

        Return selct

    End Function


    ''' <summary>画面表示する為の全投票者数の情報を取得する</summary>
    ''' <returns>True:正常 False:異常</returns>
    Private Function setQualifiVote() As Boolean

        Dim qualifiSum(,) As Long
        Dim TurnoutStatus() As Long
        Dim SQL As String
        Dim CmbSenkyoId As Integer
        Dim ExecuteDay As DateTime
        Dim PollsCode As String
        Dim execute As Boolean
        Dim dt As DataTable
        Dim dieOtherEx As ExceptionCommon
        Dim objdr As DataRow()

        ' Fills both grids: elector counts per district and sex come from AppGlobal.Elector, vote
        ' counts per time slot from one grouped query over the voting records, and turnout
        ' percentages from both. Returns False when a prerequisite is missing or a query fails;
        ' after a query failure the grids are still rebound with only the elector columns written.
        If mPolls Is Nothing Then Return False
        If mTimes Is Nothing Then Return False
        If CmbPollsPlace.SelectedIndex < 0 Then Return False
        If CmbElection.SelectedIndex < 0 Then Return False
        If CmbPollsPlace.SelectedIndex < 0 Then Return False

        ' The execution day comes from the selected election rather than DEFAULT_EXECUTEDAY, so
        ' the query follows the drop-down.
        CmbSenkyoId = CInt(CmbElection.SelectedValue)
        ExecuteDay = AppGlobal.Election.GetElectionData(CmbSenkyoId).ExecuteDay
        PollsCode = CmbPollsPlace.SelectedValue

        '投票情報から集計
        '20com 全投票数欄は当日の有権者数を描画すると仕様に記載されているので、max表示可能時刻まで繰り返し部分を修正
        Dim DATEPARTHOUR As String = "DATEPART(hour,v.[投票処理日時])"
        Dim DATEPARTMINUTE As String = "DATEPART(minute,v.[投票処理日時])"
        ' Counts voting records per district, sex, hour and minute for that day and election,
        ' limited to state '7' and to records without a cancellation time. With one row per
        ' minute, the slot filters below can regroup the rows without another query.
        SQL = "SELECT d.[投票区コード],d.[性別]" & _
              "," & DATEPARTHOUR & "AS[時]," & DATEPARTMINUTE & "AS[分]"
        SQL += ",COUNT(*)AS[件数] FROM [投票情報] v INNER JOIN [選挙人台帳] d"
        SQL += " ON v.[個人番号]=d.[個人番号] AND v.[名簿区分]=d.[名簿区分] AND v.[執行日]=d.[執行日]"
        SQL += " WHERE v.[執行日]=" & GetSqlDayValue(ExecuteDay)
        SQL += " AND v.[選挙ID]=" & CmbSenkyoId.ToString()
        SQL += " AND v.[投票状態]='7' AND v.[取消日時] IS NULL"

        ' For the all-city code no district filter is added; otherwise the code is quoted with
        ' single quotes doubled.
        If PollsCode.Equals(Me.ALL_POLL_CODE) = False Then
            SQL += " AND d.[投票区コード] = '" & PollsCode.Replace("'", "''") & "'"
        End If
        SQL += " GROUP BY d.[投票区コード],d.[性別]," & DATEPARTHOUR & "," & DATEPARTMINUTE
        SQL += " ORDER BY d.[投票区コード],d.[性別]," & DATEPARTHOUR & "," & DATEPARTMINUTE
        '20com
        SQL += ";"
        execute = True

        '-----------------------
        Dim Dtsql As DataTable = Nothing
        Try
            Dtsql = AppGlobal.DB.GetDataTable(SQL)
        Catch ex As Exception
            Me.ShowErrorBox(AppGlobal.User, "投票情報の取得中にエラーが発生しました。", ex, SQL)
            ' With execute False, the per-slot pass below is skipped for every district, leaving
            ' only the elector columns.
            execute = False
        End Try
        '-----------------------
        '20com:TurnoutStatus名前のみ変更
        ReDim TurnoutStatus(mPolls.Count * 3)
        ReDim qualifiSum(mPolls.Count * 3, mTimes.Count)

        For i As Integer = 0 To mPolls.Count

            TurnoutStatus(i * 3) = 0  '合計投票数クリア
            If i < mPolls.Count Then
                TurnoutStatus(i * 3 + 1) = 0 '男性 ...TurnoutStatusに有権者数入れる （仕様書の全投票者数のTurnoutStatus Table1）
                TurnoutStatus(i * 3 + 2) = 0 '女性  .TurnoutStatusに有権者数入れる
            End If
            For j As Integer = 0 To mTimes.Count
                qualifiSum(i * 3, j) = 0      'My合計投票数クリア 
                If i < mPolls.Count Then
                    qualifiSum(i * 3 + 1, j) = 0 '男性 ...qualifiSumに有権者数入れる （仕様書の全投票者数のqualifiSum Table2）
                    qualifiSum(i * 3 + 2, j) = 0 '女性 .qualifiSumに有権者数入れる
                End If
            Next
        Next
        ' Reads the DataTables bound by setDataGridHeader earlier in this request; a GridView does
        ' not keep DataSource across postbacks, so that call must come first.
        Dim dtShow As DataTable = CType(TurnoutGV.DataSource, DataTable)
        Dim dtShowRate As DataTable = CType(TurnoutRateGV.DataSource, DataTable)
        TurnoutGV.AutoGenerateColumns = False
        TurnoutGV.UseAccessibleHeader = True

        TurnoutRateGV.AutoGenerateColumns = False
        TurnoutRateGV.UseAccessibleHeader = True

        ' j runs one past the last district; that extra pass (j = mPolls.Count) fills the
        ' grand-total row.
        For j As Integer = 0 To mPolls.Count 'Table Poll
            'targetPollsCodeの取得
            If j < mPolls.Count Then
                ' Row order matches the labels: 3j male (sex 1), 3j+1 female (sex 2), 3j+2
                ' district total (sex 0).
                TurnoutStatus(j * 3) = AppGlobal.Elector.GetCount(CmbSenkyoId, mPolls(j).Code, 1) '男性有権者数の取得 'TURNOUT_STATUS_SOUDAI1
                TurnoutStatus(j * 3 + 1) = AppGlobal.Elector.GetCount(CmbSenkyoId, mPolls(j).Code, 2) '女性有権者数の取得 'TURNOUT_STATUS_SOUDAI2
                TurnoutStatus(j * 3 + 2) = AppGlobal.Elector.GetCount(CmbSenkyoId, mPolls(j).Code, 0) '区計有権者数の取得 'TURNOUT_STATUS_SOUDAI3

                ' Each district total is added into the grand-total elector count.
                TurnoutStatus(mPolls.Count * 3) += TurnoutStatus(j * 3 + 2) '合計有権者数の計算
            End If


            If execute = True Then
                Try
                    ' For each slot c and row k, a DataTable.Select filter is built. It adds the
                    ' district for real districts and 性別 k+1 for k 0 and 1. It adds an upper bound
                    ' before slot c's time, except for the last slot and the all-votes column. It
                    ' adds a lower bound at the previous slot's time, except in the first slot,
                    ' the all-votes column or cumulative mode.
                    For c As Integer = 0 To mTimes.Count 'Table Time
                        ' The grand-total pass uses only k = 0, with neither district nor sex
                        ' filter.
                        For k As Integer = 0 To If(j = mPolls.Count, 0, 2)  'Table Sex
                            SQL = String.Empty
                            If j < mPolls.Count Then
                                SQL = "[投票区コード]='" & mPolls(j).Code & "'"
                            End If

                            If k < 2 AndAlso j < mPolls.Count Then
                                If SQL.Length > 0 Then SQL += " AND "
                                SQL += "[性別]=" & (k + 1).ToString()
                            End If

                            If c < mTimes.Count - 1 Then
                                Dim t1 As TimeSpan = CType(mTimes(c), TimeSpan)
                                If SQL.Length > 0 Then SQL += " AND "
                                SQL += "(([時]*100)+[分])<" & (t1.Hours() * 100 + t1.Minutes).ToString()
                            End If

                            ' With slots 10:00, 12:00 and 14:00 in per-slot mode, c0 counts votes
                            ' before 1000, c1 from 1000 to before 1200, c2 from 1200 on, and c3
                            ' everything. With TotalRadioButton checked, c1 becomes everything
                            ' before 1200 and c2 everything.
                            If c > 0 AndAlso c < mTimes.Count AndAlso TotalRadioButton.Checked = False Then
                                Dim t1 As TimeSpan = CType(mTimes(c - 1), TimeSpan)
                                If SQL.Length > 0 Then SQL += " AND "
                                SQL += "(([時]*100)+[分])>=" & (t1.Hours() * 100 + t1.Minutes).ToString()
                            End If

                            ' For the grand-total pass with the all-votes column the filter stays
                            ' empty, which makes Select return every row.
                            objdr = Dtsql.Select(SQL)

                            If objdr Is Nothing = False Then
                                For d As Integer = 0 To objdr.Length - 1
                                    ' The per-minute rows matching the filter are summed by their
                                    ' 件数 counts.
                                    qualifiSum(j * 3 + k, c) += Me.GetLong(objdr(d).Item("件数"), 0)
                                Next
                            End If

                            SQL = String.Empty
                        Next
                    Next

                Catch ex As Exception
                    ' A filter failure stops the slot pass for this district and for every later
                    ' one.
                    Me.ShowErrorBox(AppGlobal.User, "投票者数の取得中にエラーが発生しました。", ex, SQL)
                    execute = False
                End Try
            End If

            ' Column 1 holds the elector count in both grids and column 2 the all-votes figure;
            ' slot t goes to column t+3, matching the headers set by setDataGridHeader.
            Dim NumRows As Integer = 1

            dtShow.Rows(j * 3)(0 + NumRows) = AppGlobal.Format.ToStringNumber(TurnoutStatus(j * 3), FORMAT_NUMBER) '件数（TurnoutStatus）の描画 (仕様書の全投票者数のTable1)
            dtShowRate.Rows(j * 3)(0 + NumRows) = AppGlobal.Format.ToStringNumber(TurnoutStatus(j * 3), FORMAT_NUMBER)
            'For Total Column
            If j < mPolls.Count() Then
                'Total Male
                dtShow.Rows(j * 3 + 1)(0 + NumRows) = AppGlobal.Format.ToStringNumber(TurnoutStatus(j * 3 + 1), FORMAT_NUMBER)
                dtShow.Rows(j * 3 + 2)(0 + NumRows) = AppGlobal.Format.ToStringNumber(TurnoutStatus(j * 3 + 2), FORMAT_NUMBER)
                dtShowRate.Rows(j * 3 + 1)(0 + NumRows) = AppGlobal.Format.ToStringNumber(TurnoutStatus(j * 3 + 1), FORMAT_NUMBER)
                dtShowRate.Rows(j * 3 + 2)(0 + NumRows) = AppGlobal.Format.ToStringNumber(TurnoutStatus(j * 3 + 2), FORMAT_NUMBER)
            End If
            'For Total By Time
            If execute = True Then
                For t As Integer = 0 To mTimes.Count() 'Table Time
                    If t = mTimes.Count() Then
                        dtShow.Rows(j * 3)(1 + NumRows) = AppGlobal.Format.ToStringNumber(qualifiSum(j * 3, t), FORMAT_NUMBER)
                        ' The rate grid shows each row's votes as a percentage of that same row's
                        ' electors, via getPersentString.
                        dtShowRate.Rows(j * 3)(1 + NumRows) = getPersentString(TurnoutStatus(j * 3), qualifiSum(j * 3, t))
                        If j < mPolls.Count Then
                            dtShow.Rows(j * 3 + 1)(1 + NumRows) = AppGlobal.Format.ToStringNumber(qualifiSum(j * 3 + 1, t), FORMAT_NUMBER)
                            dtShow.Rows(j * 3 + 2)(1 + NumRows) = AppGlobal.Format.ToStringNumber(qualifiSum(j * 3 + 2, t), FORMAT_NUMBER)
                            dtShowRate.Rows(j * 3 + 1)(1 + NumRows) = getPersentString(TurnoutStatus(j * 3 + 1), qualifiSum(j * 3 + 1, t))
                            dtShowRate.Rows(j * 3 + 2)(1 + NumRows) = getPersentString(TurnoutStatus(j * 3 + 2), qualifiSum(j * 3 + 2, t))
                        End If
                    Else
                        ' Slot values go three columns in, after the label, elector and all-votes
                        ' columns.
                        dtShow.Rows(j * 3)(t + 2 + NumRows) = AppGlobal.Format.ToStringNumber(qualifiSum(j * 3, t), FORMAT_NUMBER)
                        dtShowRate.Rows(j * 3)(t + 2 + NumRows) = getPersentString(TurnoutStatus(j * 3), qualifiSum(j * 3, t))
                        If j < mPolls.Count Then
                            'Time Male
                            dtShow.Rows(j * 3 + 1)(t + 2 + NumRows) = AppGlobal.Format.ToStringNumber(qualifiSum(j * 3 + 1, t), FORMAT_NUMBER)
                            dtShow.Rows(j * 3 + 2)(t + 2 + NumRows) = AppGlobal.Format.ToStringNumber(qualifiSum(j * 3 + 2, t), FORMAT_NUMBER)
                            dtShowRate.Rows(j * 3 + 1)(t + 2 + NumRows) = getPersentString(TurnoutStatus(j * 3 + 1), qualifiSum(j * 3 + 1, t))
                            dtShowRate.Rows(j * 3 + 2)(t + 2 + NumRows) = getPersentString(TurnoutStatus(j * 3 + 2), qualifiSum(j * 3 + 2, t))
                        End If

                    End If
                Next
            End If

        Next

        ' Rebinding renders the filled tables; the header row must be moved into thead again after
        ' each DataBind.
        With Me.TurnoutGV
            .DataSource = dtShow
            .DataBind()
            .HeaderRow.TableSection = TableRowSection.TableHeader

        End With

        With Me.TurnoutRateGV
            .DataSource = dtShowRate
            .DataBind()
            .HeaderRow.TableSection = TableRowSection.TableHeader
        End With

        If Dtsql Is Nothing = False Then
            Dtsql.Dispose()
            Dtsql = Nothing
        End If

        TurnoutStatus = Nothing
        qualifiSum = Nothing

        If execute = False Then
            dt = Nothing
        End If

        Return execute
    End Function

    ''' <summary>全投票者数を検索する</summary>
    Private Function setTouhyouData() As Boolean

        ' Delegates to setQualifiVote; no caller uses a result.
        setQualifiVote()

    End Function

#End Region

#Region "ボタンクリック"
    ''' <summary>
    ''' Requires a district and an election, otherwise shows a message and focuses the empty
    ''' drop-down. It then narrows mPolls, refreshes elector data, rebuilds and fills the grids, and
    ''' records in Session that a count has been made. After that, drop-down and radio changes post
    ''' back and recompute on their own.
    ''' </summary>
    Private Sub CountButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CountButton.Click


        If CmbPollsPlace.SelectedIndex < 0 Then
            AppGlobal.Msg.Show(Me, MessageID.ACCEPTINF項目未指定, "投票区")
            Page.ClientScript.RegisterStartupScript(Me.GetType(), "keyLoginID", AppGlobal.Msg.mMsgScript, True)
            CmbPollsPlace.Focus()
            Return
        End If

        If CmbElection.SelectedIndex < 0 Then
            AppGlobal.Msg.Show(Me, MessageID.ACCEPTINF項目未指定, "選挙名")
            Page.ClientScript.RegisterStartupScript(Me.GetType(), "keyLoginID", AppGlobal.Msg.mMsgScript, True)
            CmbElection.Focus()
            Return
        End If
        Dim PollsCode As String = CmbPollsPlace.SelectedValue
        Dim Electionid As Integer = CInt(CmbElection.SelectedValue)
        SetPollsInfo(CmbPollsPlace.SelectedItem.Text, PollsCode)
        Try
            If DEFAULT_EXECUTEDAY <> KIJUN_DAY Then
                AppGlobal.Elector.RefreshData(Me, AppGlobal.DB, AppGlobal.Election, , PollsCode)
            Else
                AppGlobal.Elector.RefreshData(Me, AppGlobal.DB, AppGlobal.Election, DEFAULT_EXECUTEDAY, PollsCode)
            End If
        Catch ex As Exception
            Me.ShowErrorBox(AppGlobal.User, "当日有権者数の取得中にエラーが発生しました。", ex)
            Exit Sub
        End Try

        ' Must precede setTouhyouData, which fills the DataTables bound here.
        SetGridCssScript()

        ' From here on the flag lives in Session, so Page_Load re-enables auto-postback on every
        ' later request until CloseButton_Click removes it.
        PRE_D_FLG = True
        Session(NAME_D_FLG) = True
        CmbPollsPlace.AutoPostBack = True
        CmbElection.AutoPostBack = True

        TimeRadioButton.AutoPostBack = True
        TotalRadioButton.AutoPostBack = True

        setTouhyouData()
        ' Calls the client function SetUnLockScreen with lockid once the page has loaded.
        Page.ClientScript.RegisterStartupScript(Me.GetType(), "lockKey", "SetUnLockScreen(""lockid"");", True)
        Dim id As String = System.Web.HttpUtility.JavaScriptStringEncode(Me.hdnDispList.Value)
        Dim script As String = "<script type='text/javascript'>$(function() {setTimeout(function() { $('#" & id & "').trigger('click'); }, 15);});</script>"
        Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "uplist", script)
    End Sub
#End Region

    ''' <summary>
    ''' Returns the DataField names of TurnoutGV's columns in column order, for setDataGridHeader to
    ''' name its DataTable columns. Each column is cast to BoundField, so a column of another type
    ''' throws an InvalidCastException.
    ''' </summary>
    Private Function GetDataField() As String()
        Dim fld As String = String.Empty

        For i As Integer = 0 To TurnoutGV.Columns.Count - 1
            Dim BF As BoundField = CType(TurnoutGV.Columns(i), BoundField)
            If BF IsNot Nothing Then
                fld &= BF.DataField & ","
            End If
        Next i

        fld = fld.TrimEnd(","c)

        Return fld.Split(","c)
    End Function

    ''' <summary>
    ''' Rebuilds both grids' layout and labels and moves their header rows into thead. It then
    ''' builds the alignment and highlight scripts and registers them to run at startup, each after
    ''' 25 ms. The second setDataGridHeader call finds the rows in place and reuses the DataTables
    ''' the first call bound.
    ''' </summary>
    Private Sub SetGridCssScript()

        setDataGridHeader(TurnoutGV, TurnoutRateGV)
        TurnoutGV.HeaderRow.TableSection = TableRowSection.TableHeader
        TurnoutRateGV.HeaderRow.TableSection = TableRowSection.TableHeader
        setDataGridHeader(TurnoutGV, TurnoutRateGV)
        TurnoutGV.HeaderRow.TableSection = TableRowSection.TableHeader
        TurnoutRateGV.HeaderRow.TableSection = TableRowSection.TableHeader
        SetGridCss(TurnoutGV)
        Dim script_0 As String = "setTimeout(changebackcolor_0, 25);function changebackcolor_0() {" + gScript_0 + "}"
        Dim script_1 As String = "setTimeout(changebackcolor_1, 25);function changebackcolor_1() {" + gScript_1 + "}"
        Dim script_2 As String = "setTimeout(changebackcolor_2, 25);function changebackcolor_2() {" + gScript_2 + "}"
        Dim script_3 As String = "setTimeout(changebackcolor_3, 25);function changebackcolor_3() {" + gScript_3 + "}"
        ' Startup scripts are emitted at the end of the form, after the grid elements they
        ' address.
        Page.ClientScript.RegisterStartupScript(Me.GetType(), "SetColor_0", script_0, True)
        Page.ClientScript.RegisterStartupScript(Me.GetType(), "SetColor_1", script_1, True)
        Page.ClientScript.RegisterStartupScript(Me.GetType(), "SetColor_2", script_2, True)
        Page.ClientScript.RegisterStartupScript(Me.GetType(), "SetColor_3", script_3, True)
    End Sub

    ''' <summary>
    ''' When mPolls has any entries, it is replaced by a one-element array holding the given name
    ''' and code. Later layout and counting then cover only that district, unless setDataGridHeader
    ''' widens it again for the all-city code. mPolls must not be Nothing when this runs.
    ''' </summary>
    Private Sub SetPollsInfo(ByVal pPollName As String, ByVal pPollCode As String)
        If mPolls.Equals(Me.ALL_POLL_CODE) = False AndAlso mPolls.Count() > 0 Then
            mPolls = Nothing
            ReDim mPolls(0)
            mPolls(0) = New CodeItemString(pPollName, pPollCode)
        End If
    End Sub
End Class
