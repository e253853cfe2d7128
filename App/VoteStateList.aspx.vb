' Shows, for one election and one or all polling districts, each district's elector count and how
' many of those electors voted by each tally time. Counts go into TurnoutGV and percentages into
' TurnoutRateGV, in male, female and subtotal rows plus three grand-total rows. Page_Init runs on
' every request: it fixes the dates, builds mPolls, loads mTimes and shapes both grids with
' setDataGridHeader. Page_Load fills the dropdowns on first display only. CountButton_Click, and
' afterwards the dropdown and radio handlers, narrow mPolls, reshape the grids and fill them via
' setQualifiVote, which writes into the DataTables left in the grids' DataSource.
Imports System.Data
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.SessionState
Imports System.Drawing

Partial Public Class VoteStateList
    Inherits FormBasis
    Implements System.Web.SessionState.IRequiresSessionState

    '''<summary>
    '''Head1 コントロール。
    '''</summary>
    Protected WithEvents Head1 As Global.System.Web.UI.HtmlControls.HtmlHead

    '''<summary>
    '''LblNow コントロール。
    '''</summary>
    Protected WithEvents LblNow As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''CountButton コントロール。
    '''</summary>
    Protected WithEvents CountButton As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''CloseButton コントロール。
    '''</summary>
    Protected WithEvents CloseButton As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''CmbPollsPlace コントロール。
    '''</summary>
    Protected WithEvents CmbPollsPlace As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''CmbElection コントロール。
    '''</summary>
    Protected WithEvents CmbElection As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''TimeRadioButton コントロール。
    '''</summary>
    Protected WithEvents TimeRadioButton As Global.System.Web.UI.WebControls.RadioButton

    '''<summary>
    '''TotalRadioButton コントロール。
    '''</summary>
    Protected WithEvents TotalRadioButton As Global.System.Web.UI.WebControls.RadioButton

    '''<summary>
    '''hdnDispList コントロール。
    '''</summary>
    Protected WithEvents hdnDispList As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''liTab1 コントロール。
    '''</summary>
    Protected WithEvents liTab1 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''liTab2 コントロール。
    '''</summary>
    Protected WithEvents liTab2 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''ulTab コントロール。
    '''</summary>
    Protected WithEvents ulTab As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''TurnoutGV コントロール。
    '''</summary>
    Protected WithEvents TurnoutGV As Global.System.Web.UI.WebControls.GridView

    '''<summary>
    '''liList1 コントロール。
    '''</summary>
    Protected WithEvents liList1 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''TurnoutRateGV コントロール。
    '''</summary>
    Protected WithEvents TurnoutRateGV As Global.System.Web.UI.WebControls.GridView

    '''<summary>
    '''liList2 コントロール。
    '''</summary>
    Protected WithEvents liList2 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''ulList コントロール。
    '''</summary>
    Protected WithEvents ulList As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''form1 コントロール。
    '''</summary>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    ''' <summary>
    ''' Date format for the election labels in CmbElection; each label is this formatted execute
    ''' day, a space and the election name.
    ''' </summary>
    Private Const SELECT_FORMAT As String = "gyy/MM/dd執行"
    Private Const SELECT_FORMAT_ERA As EraNameTextKind = EraNameTextKind.NORMAL
    ''' <summary>
    ''' Count format: 12345 becomes "12,345" and 0 stays "0".
    ''' </summary>
    Private Const FORMAT_NUMBER As String = "###,##0"
    ''' <summary>
    ''' Percent format with two decimals, so 21.7 shows as "21.70"; getPersentString has already
    ''' rounded the value before formatting.
    ''' </summary>
    Private Const FORMAT_PERCENT As String = "##0.00"
    ''' <summary>
    ''' Era date of mSaveSystemTime ("gy年M月d日"), set in Page_Init and passed to the client-side
    ''' GetServerTime call.
    ''' </summary>
    Private FORMAT_TILE_NOW As String

    ''' <summary>
    ''' Elections listed in CmbElection, in the order their items are added; filled by
    ''' setElectionList.
    ''' </summary>
    Private mSenkyoInf() As ElectionData = Nothing
    ''' <summary>
    ''' Time-of-day TimeSpans from the tally-time master, ordered by CodeI. Each one is a grid
    ''' column, and setQualifiVote also uses one extra index, mTimes.Count, for the all-day column.
    ''' </summary>
    Private mTimes As ArrayList = Nothing
    ''' <summary>
    ''' Districts shown as blocks of three grid rows. Page_Init, SetPollsInfo and setDataGridHeader
    ''' each replace it, so what it holds depends on where in the request it is read.
    ''' </summary>
    Private mPolls() As CodeItemString = Nothing
    ''' <summary>
    ''' Codes and names of all districts, index-aligned, from ConstituencyUser; setPollsPlaceList
    ''' pairs them by index.
    ''' </summary>
    Private mAllPollsCode() As String = Nothing
    Private mAllPollsName() As String = Nothing
    ''' <summary>
    ''' Server clock value read together with the tally times, or the web server's clock if that
    ''' query fails; it drives the title date and the client clock.
    ''' </summary>
    Private mSaveSystemTime As DateTime
    Private mNowDateTime As DateTime
    Private THEMACOLOR As Color
    Private THEMAFORECOLOR As Color
    Private THEMAFOCUSCOLOR As Color
    Private THEMASUBBACKCOLOR As Color
    Private THEMASUBFORECOLOR As Color
    Private THEMASUBFOCUSCOLOR As Color
    Private TEXTFOCUSBACKCOLOR As Color
    Private TEXTFOCUSFORECOLOR As Color

    ''' <summary>
    ''' Election day from AppGlobal.Election.OnlyExecuteDay. It is used for the grid header times,
    ''' for choosing the default election and for the RefreshData day argument.
    ''' </summary>
    Private DEFAULT_EXECUTEDAY As DateTime
    Private TODAY As DateTime
    ''' <summary>
    ''' Reference day: today, replaced by OnlyExecuteDay when that is set and then by
    ''' FormBasisAccept.KeyExecuteDay when that is set, the latter winning.
    ''' </summary>
    Private KIJUN_DAY As DateTime
    ''' <summary>
    ''' Copy of the session value under NAME_D_FLG for this request. It is true only after
    ''' CountButton_Click has run in the session and no fresh (non-postback) load has reset it. The
    ''' dropdown and radio handlers recalculate only when it is true.
    ''' </summary>
    Private PRE_D_FLG As Boolean '前日フラグ

    ''' <summary>
    ''' jQuery statements built by SetGridCss: gScript_0 for each block's first row, gScript_1 for
    ''' its second and gScript_2 for its third (painted yellow). Each is wrapped in a
    ''' changebackcolor_N function run 25 ms after it is registered. gScript_3 is never appended to
    ''' in this file, so its function body stays empty.
    ''' </summary>
    Private gScript_0 As String = String.Empty
    Private gScript_1 As String = String.Empty
    Private gScript_2 As String = String.Empty
    Private gScript_3 As String = String.Empty

    ''' <summary>
    ''' Session key under which the "already counted" flag survives postbacks.
    ''' </summary>
    Private Const NAME_D_FLG As String = "PRE_D_FLG"
    ''' <summary>
    ''' Dropdown value and mPolls code meaning every district; it also turns off the district filter
    ''' in setQualifiVote's SQL.
    ''' </summary>
    Private Const ALL_POLL_CODE As String = "000"
    Private Const ALL_POLL_NAME As String = "全市"

    '''<summary>
    '''Profile プロパティ。
    '''</summary>
    Protected ReadOnly Property Profile() As Global.System.Web.Profile.DefaultProfile
        Get
            ' CType throws InvalidCastException if the context profile is not a DefaultProfile.
            Return CType(Me.Context.Profile, Global.System.Web.Profile.DefaultProfile)
        End Get
    End Property

    '''<summary>
    '''ApplicationInstance プロパティ。
    '''</summary>
    Protected Shadows ReadOnly Property ApplicationInstance() As Global.ASP.global_asax
        Get
            Return CType(Me.Context.ApplicationInstance, Global.ASP.global_asax)
        End Get
    End Property

    ''' <summary>
    ''' Alternative constructor taking dates, a constituency and theme colours. It stores the
    ''' colours and fills mPolls either with the terminal's own district or with every district of
    ''' the constituency. It then recomputes the three dates and the district code and name arrays
    ''' from global state, so the date arguments do not outlast the call.
    ''' </summary>
    Public Sub New(ByRef datExecute As Date, ByRef datToday As Date, ByRef datKExecute As Date, _
                    ByRef objConstituency As Constituency, _
                    ByRef colThema As Color, ByRef colThemaFore As Color, ByRef colThemaFocus As Color, _
                    ByRef colThemaSubBack As Color, ByRef colThemaSubFore As Color, ByRef colThemaSubFocus As Color, _
                    ByRef colTextFocusBack As Color, ByRef colTextFocusFore As Color)

        THEMACOLOR = colThema
        THEMAFORECOLOR = colThemaFore
        THEMAFOCUSCOLOR = colThemaFocus
        THEMASUBBACKCOLOR = colThemaSubBack
        THEMASUBFORECOLOR = colThemaSubFore
        THEMASUBFOCUSCOLOR = colThemaSubFocus
        TEXTFOCUSBACKCOLOR = colTextFocusBack
        TEXTFOCUSFORECOLOR = colTextFocusFore

        '選挙当日の日付を保持
        DEFAULT_EXECUTEDAY = datExecute
        TODAY = datToday '現在
        KIJUN_DAY = datKExecute '今日かもしれない日

        '選挙より投票所情報の取得
        mPolls = Nothing
        ' And evaluates both sides; when either the constituency or AppGlobal.Terminal is Nothing,
        ' mPolls stays Nothing.
        If (objConstituency IsNot Nothing) And (AppGlobal.Terminal IsNot Nothing) Then
            If (AppGlobal.Terminal.ModeKind = TerminalModeKind.SPECIFIC) Then
                ' 投票所機:投票所の名前が取れるよう設定
                ReDim mPolls(0)
                ' A SPECIFIC-mode terminal sees only its own district: a single entry whose name
                ' is looked up from the terminal's PollsCode.
                mPolls(0) = New CodeItemString(objConstituency.GetPollsName(AppGlobal.Terminal.PollsCode), AppGlobal.Terminal.PollsCode)
            Else
                mPolls = objConstituency.GetPollsArray()
            End If
        End If
        '領域制御変数のインスタンス化
        Dim objFBase As New FormBasisAccept
        Dim objFABase As New FormBasisAcceptBase
        ' Same date rule as Page_Init: start from today, then use OnlyExecuteDay if set, then
        ' KeyExecuteDay if set. For example, OnlyExecuteDay set and KeyExecuteDay at MinValue
        ' gives KIJUN_DAY = OnlyExecuteDay.
        Dim datEDay As DateTime = objFBase.NowDateTime.Date
        If AppGlobal.Election.OnlyExecuteDay <> DateTime.MinValue Then
            datEDay = AppGlobal.Election.OnlyExecuteDay
        End If
        If objFBase.KeyExecuteDay <> DateTime.MinValue Then
            datEDay = objFBase.KeyExecuteDay
        End If
        objFABase.MstConstituency = New Constituency
        objFABase.MstConstituency.GetData(AppGlobal.DB)

        DEFAULT_EXECUTEDAY = AppGlobal.Election.OnlyExecuteDay
        TODAY = objFBase.NowDateTime.Date '現在
        KIJUN_DAY = datEDay '今日かもしれない日

        '全選択コード取得
        Dim objConstUser As New ConstituencyUser
        ' Fills the index-aligned code and name arrays that setPollsPlaceList later pairs up.
        objConstUser.GetAllPollsInfo(False, Nothing)
        mAllPollsCode = objConstUser.ArrAllPollsCode
        mAllPollsName = objConstUser.ArrAllPollsName

    End Sub
    ''' <summary>
    ''' Used by ASP.NET to create the page. Page_Init sets the date and district fields on every
    ''' request; the colours are not read anywhere on the page.
    ''' </summary>
    Public Sub New()
    End Sub
    Private Sub CloseButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CloseButton.Click
        ' Clearing the flag makes the next visit start uncounted; Redirect with False lets the
        ' current request finish instead of ending the response at once.
        Session.Remove(NAME_D_FLG)
        '選挙人名簿表示画面
        Response.Redirect("Accept.aspx", False)
    End Sub

    Private Sub CmbPollsPlace_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CmbPollsPlace.SelectedIndexChanged
        Dim sciptString As String
        Dim electionId As Integer
        Dim pollsCode As String
        ' hdnDispList holds the id of the tab the client last showed. JavaScriptStringEncode
        ' escapes it for the single-quoted jQuery selector, so the script clicks that tab again
        ' after 15 ms and the page reopens on it.
        Dim strScript As String = HttpUtility.JavaScriptStringEncode(hdnDispList.Value)
        sciptString = "<script type='text/javascript'>$(function() {" & _
            "setTimeout(function() { $('#" & strScript & "').trigger('click'); }, 15);" & _
            "});</script>"

        ' With no district selected, or before the first count (PRE_D_FLG false), nothing is
        ' recalculated and only the tab-restoring script is sent.
        If CmbPollsPlace.SelectedIndex < 0 Then
            Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "uplist", sciptString)
            Return
        End If
        If Not (PRE_D_FLG) Then
            Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "uplist", sciptString)
            Return
        End If

        pollsCode = CmbPollsPlace.SelectedValue

        ' CInt throws if the value is not numeric; setQualifiVote reads the election from
        ' CmbElection again on its own.
        electionId = CInt(CmbElection.SelectedValue)
        ' Order matters here. SetPollsInfo must narrow mPolls before SetGridCssScript sizes the
        ' grids from it, and the grids must be sized before setTouhyouData writes into their
        ' DataSource tables.
        SetPollsInfo(CmbPollsPlace.SelectedItem.Text, pollsCode)
        Try
            ' RefreshData receives the election day only when it equals the reference day;
            ' otherwise it gets DateTime.MinValue. A failure shows the error box and returns
            ' before any grid is redrawn.
            If DEFAULT_EXECUTEDAY <> KIJUN_DAY Then
                AppGlobal.Elector.RefreshData(Me, AppGlobal.DB, AppGlobal.Election, DateTime.MinValue, pollsCode)
            Else
                AppGlobal.Elector.RefreshData(Me, AppGlobal.DB, AppGlobal.Election, DEFAULT_EXECUTEDAY, pollsCode)
            End If

        Catch objError As Exception
            ShowErrorBox(AppGlobal.User, "当日有権者数の取得中にエラーが発生しました。", objError)
            Return
        End Try


        SetGridCssScript()
        setTouhyouData()
        ' Sent as a startup script, at the end of the form, unlike the early returns above. Both
        ' use the key "uplist"; ASP.NET ignores a second registration with the same type and key
        ' in the same category.
        Page.ClientScript.RegisterStartupScript(Me.GetType(), "uplist", sciptString)
    End Sub

    ''' <summary>
    ''' Recalculates when the election changes, with the same steps as the district handler. The
    ''' election id is not read here because setQualifiVote takes it from CmbElection itself.
    ''' </summary>
    Private Sub CmbElection_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CmbElection.SelectedIndexChanged
        Dim sciptString As String
        Dim strScript As String = HttpUtility.JavaScriptStringEncode(hdnDispList.Value)
        sciptString = "<script type='text/javascript'>$(function() {" & _
            "setTimeout(function() { $('#" & strScript & "').trigger('click'); }, 15);" & _
            "});</script>"

        ' Or evaluates both operands; an empty election selection or no prior count sends only the
        ' tab script.
        If CmbElection.SelectedIndex < 0 Or Not (PRE_D_FLG) Then
            Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "uplist", sciptString)
            Return
        End If

        SetPollsInfo(CmbPollsPlace.SelectedItem.Text, CmbPollsPlace.SelectedValue)
        Try
            If DEFAULT_EXECUTEDAY <> KIJUN_DAY Then
                AppGlobal.Elector.RefreshData(Me, AppGlobal.DB, AppGlobal.Election, DateTime.MinValue, CmbPollsPlace.SelectedValue)
            Else
                AppGlobal.Elector.RefreshData(Me, AppGlobal.DB, AppGlobal.Election, DEFAULT_EXECUTEDAY, CmbPollsPlace.SelectedValue)
            End If

        Catch objError As Exception
            ShowErrorBox(AppGlobal.User, "当日有権者数の取得中にエラーが発生しました。", objError)
            Return
        End Try

        SetGridCssScript()
        setTouhyouData()
        Page.ClientScript.RegisterStartupScript(Me.GetType(), "uplist", sciptString)
    End Sub

    ''' <summary>
    ''' Runs on every request, before view state is restored. It fixes DEFAULT_EXECUTEDAY, TODAY and
    ''' KIJUN_DAY, loads the district arrays, chooses mPolls, reads the tally times and server
    ''' clock, and binds the empty, labelled grids that later handlers fill.
    ''' </summary>
    Protected Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        Dim objFBase As New FormBasisAccept
        Dim objFABase As New FormBasisAcceptBase
        ' Reference day rule: today, overridden by OnlyExecuteDay when set, then by KeyExecuteDay
        ' when set.
        Dim datEDay As DateTime = objFBase.NowDateTime.Date
        If AppGlobal.Election.OnlyExecuteDay <> DateTime.MinValue Then
            datEDay = AppGlobal.Election.OnlyExecuteDay
        End If
        If objFBase.KeyExecuteDay <> DateTime.MinValue Then
            datEDay = objFBase.KeyExecuteDay
        End If
        objFABase.MstConstituency = New Constituency
        objFABase.MstConstituency.GetData(AppGlobal.DB)

        DEFAULT_EXECUTEDAY = AppGlobal.Election.OnlyExecuteDay
        TODAY = objFBase.NowDateTime.Date '現在
        KIJUN_DAY = datEDay '今日かもしれない日

        '全選択コード取得
        Dim objConstUser As New ConstituencyUser
        objConstUser.GetAllPollsInfo(False, Nothing)
        mAllPollsCode = objConstUser.ArrAllPollsCode
        mAllPollsName = objConstUser.ArrAllPollsName


        '選挙より投票所情報の取得
        mPolls = Nothing
        Dim strPollsCode As String = CStr(Session("UserPlaceCode"))
        Dim strPollsName As String = CStr(Session("UserPlaceName"))
        ' mPolls is chosen in this order. A SPECIFIC terminal gets its own district. A session
        ' code containing "A" or "S" gets one ALL_POLL_CODE entry named ALL_POLL_NAME. Any other
        ' session code gets that one district, and no session code gets every district of the
        ' constituency. With no terminal, mPolls stays Nothing.
        If (objFABase.MstConstituency IsNot Nothing) AndAlso (AppGlobal.Terminal IsNot Nothing) Then
            If (AppGlobal.Terminal.ModeKind = TerminalModeKind.SPECIFIC) Then
                ' 投票所機:投票所の名前が取れるよう設定
                ReDim mPolls(0)
                mPolls(0) = New CodeItemString(objFABase.MstConstituency.GetPollsName(AppGlobal.Terminal.PollsCode), AppGlobal.Terminal.PollsCode)

            ElseIf (strPollsCode IsNot Nothing) AndAlso ((strPollsCode.IndexOf("A") > -1) OrElse (strPollsCode.IndexOf("S") > -1)) Then
                Dim atokenItem() As CodeItemString
                ReDim atokenItem(0)
                atokenItem(0) = New CodeItemString(ALL_POLL_NAME, ALL_POLL_CODE)
                mPolls = atokenItem
            ElseIf (strPollsCode IsNot Nothing) Then
                Dim atokenItem() As CodeItemString
                ReDim atokenItem(0)
                atokenItem(0) = New CodeItemString(strPollsName, strPollsCode)
                mPolls = atokenItem

            Else
                ' A non-SPECIFIC terminal without a session district shows every district of the
                ' constituency.
                mPolls = objFABase.MstConstituency.GetPollsArray()
            End If
        End If

        InitializeErrorBox(Me, AppGlobal.System)

        '前回の閉局実施時の現在時刻の取得・日付単位の時刻のリストを作成
        Dim pollsName As String = String.Empty
        ' Only a SPECIFIC terminal appends its district name to the page title, as "（name分）".
        If AppGlobal.Terminal.ModeKind = TerminalModeKind.SPECIFIC Then
            pollsName = mPolls(0).Text
        End If

        'タイトル編集
        If pollsName.Length > 0 Then
            Page.Title = Page.Title + "（" + pollsName + "分）"
        End If
        mTimes = New ArrayList
        mNowDateTime = System.DateTime.Now
        Dim objTimeTable As System.Data.DataTable = Nothing
        Try
            ' The tally-time master may exist as a table or only as a view; in the latter case
            ' FromViewToSQL supplies the source expression used in the FROM clause.
            Dim strPreKijutToujituMaster As String = "速報集計時刻当日マスタ"
            If Not (AppGlobal.DB.IsTable(strPreKijutToujituMaster)) Then
                strPreKijutToujituMaster = AppGlobal.DB.FromViewToSQL(strPreKijutToujituMaster)
            End If
            Dim strSql As String
            ' Each row carries DataD (the tally time) and the server's current time from
            ' GetServerNowSql, so one query yields both the column times and the server clock.
            strSql = "SELECT [DataD]AS[集計時刻]," & AppGlobal.DB.GetServerNowSql & "AS[現在日時] FROM " & strPreKijutToujituMaster & " ORDER BY [CodeI] ASC;"
            objTimeTable = AppGlobal.DB.GetDataTable(strSql)
            For i As Integer = 0 To objTimeTable.Rows.Count - 1
                ' Only the time of day is kept. The grid headers add it to DEFAULT_EXECUTEDAY, and
                ' setQualifiVote compares it as hour*100+minute.
                mTimes.Add(GetDate(objTimeTable.Rows(i).Item("集計時刻")).TimeOfDay) ' 時間のみ抽出
            Next
            ' With zero rows, mSaveSystemTime keeps its field default, DateTime.MinValue, and the
            ' grids get no time columns.
            If 0 < objTimeTable.Rows.Count Then
                mSaveSystemTime = GetDate(objTimeTable.Rows(0).Item("現在日時"))
            End If
        Catch ex As Exception
            ' After a failed query the page still renders, with no time columns and the web
            ' server's clock.
            mTimes.Clear()
            mSaveSystemTime = System.DateTime.Now
        Finally
            If objTimeTable IsNot Nothing Then
                objTimeTable.Dispose()
                objTimeTable = Nothing
            End If
        End Try
        '画面のタイトル設定(現在日時)
        FORMAT_TILE_NOW = AppGlobal.Format.ToJP(mSaveSystemTime, "gy年M月d日")

        ' Passes the formatted title date and the server time to the client-side GetServerTime
        ' function once the form has loaded.
        Page.ClientScript.RegisterStartupScript( _
            Me.GetType, "Timekey", "GetServerTime('" & FORMAT_TILE_NOW & "','" & mSaveSystemTime.ToString & "');", True)

        TurnoutGV.AutoGenerateColumns = False
        TurnoutGV.UseAccessibleHeader = True
        TurnoutRateGV.AutoGenerateColumns = False
        TurnoutRateGV.UseAccessibleHeader = True


        ' Shapes both grids and fills the label column on every request, because a GridView's
        ' DataSource is not kept across postbacks. The header row exists only after that bind, so
        ' the TableSection lines must come after it.
        setDataGridHeader(TurnoutGV, TurnoutRateGV)

        ' TableHeader makes the header row render inside thead.
        TurnoutGV.HeaderRow.TableSection = TableRowSection.TableHeader
        TurnoutRateGV.HeaderRow.TableSection = TableRowSection.TableHeader

        ' On first display the colour scripts are sent as script blocks; on postbacks
        ' SetGridCssScript registers them as startup scripts instead.
        If Not Page.IsPostBack Then

            SetGridCss(TurnoutGV)


            Dim strScipt0 As String = "setTimeout(changebackcolor_0, 25);function changebackcolor_0() {" + gScript_0 + "}"
            Dim strScipt1 As String = "setTimeout(changebackcolor_1, 25);function changebackcolor_1() {" + gScript_1 + "}"
            Dim strScipt2 As String = "setTimeout(changebackcolor_2, 25);function changebackcolor_2() {" + gScript_2 + "}"
            Dim strScipt3 As String = "setTimeout(changebackcolor_3, 25);function changebackcolor_3() {" + gScript_3 + "}"
            Page.ClientScript.RegisterClientScriptBlock(Me.GetType, "SetColor_0", strScipt0, True)
            Page.ClientScript.RegisterClientScriptBlock(Me.GetType, "SetColor_1", strScipt1, True)
            Page.ClientScript.RegisterClientScriptBlock(Me.GetType, "SetColor_2", strScipt2, True)
            Page.ClientScript.RegisterClientScriptBlock(Me.GetType, "SetColor_3", strScipt3, True)
        End If

    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' CBool(Nothing) is False, so a missing session value counts as not yet counted. When the
        ' flag is set, all four selectors post back at once so that any change redraws the grids.
        If CBool(Me.Session(NAME_D_FLG)).Equals(True) Then
            PRE_D_FLG = True
            CmbPollsPlace.AutoPostBack = True
            CmbElection.AutoPostBack = True
            TimeRadioButton.AutoPostBack = True
            TotalRadioButton.AutoPostBack = True
        End If
        ' On postbacks the dropdown contents and selection come from view state, so the lists are
        ' filled only on first display.
        If Page.IsPostBack Then
            Return
        End If
        Dim negoId As Integer
        Dim sciptString As String

        ' A fresh load always starts uncounted: the flag and session value are reset, and
        ' auto-postback stays off until CountButton_Click.
        PRE_D_FLG = False
        Me.Session(NAME_D_FLG) = False
        setPollsPlaceList()
        CmbPollsPlace.Focus()
        ' Preselects the election whose execute day equals DEFAULT_EXECUTEDAY. Integer.MinValue
        ' means none matched or there was no election data, so nothing is selected.
        negoId = setElectionList(DEFAULT_EXECUTEDAY)
        If negoId >= 0 Then
            CmbElection.SelectedIndex = negoId
        End If
        CmbPollsPlace.AutoPostBack = False
        CmbElection.AutoPostBack = False
        TimeRadioButton.AutoPostBack = False
        TotalRadioButton.AutoPostBack = False

        'サーバーとクライアントのカウンター時計ずれ補正
        Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "CookieKey", "ClearCookie();", True)

        '初期表示用
        sciptString = "<script type='text/javascript'>$(function() {" & _
            "setTimeout(function() { $('#liTab1').trigger('click'); }, 15);" & _
            "});</script>"
        ' On first display the first tab, liTab1, is clicked; later responses click the tab named
        ' in hdnDispList instead.
        Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "deflist", sciptString)
    End Sub
    ''' <summary>
    ''' Handles both radio buttons. TotalRadioButton.Checked switches setQualifiVote between
    ''' cumulative counts and per-interval counts.
    ''' </summary>
    Private Sub TimeRadioButton_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TotalRadioButton.CheckedChanged, TimeRadioButton.CheckedChanged
        Dim sciptString As String
        Dim strScript As String = HttpUtility.JavaScriptStringEncode(hdnDispList.Value)
        sciptString = "<script type='text/javascript'>$(function() {" & _
            "setTimeout(function() { $('#" & strScript & "').trigger('click'); }, 15);" & _
            "});</script>"

        If (CmbPollsPlace.SelectedIndex < 0) OrElse (CmbElection.SelectedIndex < 0) OrElse Not (PRE_D_FLG) Then
            Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "uplist", sciptString)
            Return
        End If

        SetPollsInfo(CmbPollsPlace.SelectedItem.Text, CmbPollsPlace.SelectedValue)
        Try
            If DEFAULT_EXECUTEDAY <> KIJUN_DAY Then
                AppGlobal.Elector.RefreshData(Me, AppGlobal.DB, AppGlobal.Election, DateTime.MinValue, CmbPollsPlace.SelectedValue)
            Else
                AppGlobal.Elector.RefreshData(Me, AppGlobal.DB, AppGlobal.Election, DEFAULT_EXECUTEDAY, CmbPollsPlace.SelectedValue)
            End If
        Catch objError As Exception
            ShowErrorBox(AppGlobal.User, "当日有権者数の取得中にエラーが発生しました。", objError)
            Return
        End Try


        SetGridCssScript()
        setTouhyouData()
        ' This handler sends the tab script as a script block, while the dropdown handlers send it
        ' as a startup script.
        Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "uplist", sciptString)
    End Sub

    ''' <summary>
    ''' Returns lngCount as a percentage of lngElector, rounded half up to two decimals. For
    ''' example, 1234 of 5678: 1234/5678*10000 = 2173.3, adding 0.5 and taking Int gives 2173, and
    ''' dividing by 100 gives 21.73, shown as "21.73". A count at or above the elector number
    ''' returns "100", and zero or negative inputs return "0" unformatted.
    ''' </summary>
    Private Function getPersentString(ByRef lngElector As Long, ByRef lngCount As Long) As String
        If (lngElector <= 0) OrElse (lngCount <= 0) Then
            Return "0"
        End If

        If (lngElector > lngCount) Then
            Dim dblData As Double = Int((lngCount / lngElector) * 10000 + 0.5) / 100
            Return AppGlobal.Format.ToStringNumber(dblData, FORMAT_PERCENT)
        End If

        Return "100"
    End Function
    ''' <summary>
    ''' Gives both grids mTimes.Count + 3 columns and mPolls.Length * 3 + 3 rows, and writes the row
    ''' labels into column 0. Column 1 holds the elector count, column 2 the all-day figure, and
    ''' columns 3 onward one value per tally time. For example, 2 districts and 4 times give 7
    ''' columns and 9 rows. The bound DataTables stay in each grid's DataSource for setQualifiVote
    ''' to fill. Nothing is built when mPolls or mTimes is Nothing.
    ''' </summary>
    Private Function setDataGridHeader(ByVal pTurnoutGV As GridView, ByVal pTurnoutRateGV As GridView) As Boolean
        Dim objGV As GridView

        Dim astrDataField() As String
        Dim objTable As New System.Data.DataTable
        Dim objTable_2 As New System.Data.DataTable

        Dim exceptionMessage As MessageDialogErrorException = Nothing

        Dim nCell As Integer
        Dim nCount As Integer
        Dim nColumn As Integer
        Dim nRow As Integer
        Dim nRowCount As Integer    '最終行
        Dim objGrid As System.Data.DataTable

        Dim objGrid_2 As System.Data.DataTable


        Dim objGV_2 As GridView

        objGV = pTurnoutGV
        objGV_2 = pTurnoutRateGV

        '選挙人数、投票者数時刻、投票者率時刻の配列が必要
        If mPolls Is Nothing Then
            Return False
        End If

        If mTimes Is Nothing Then
            Return False
        End If

        ' When "all districts" is chosen, or mPolls holds only the ALL_POLL_CODE entry, mPolls is
        ' widened to every district of a freshly loaded constituency so that each district gets
        ' its own block.
        If CmbPollsPlace.SelectedValue.Equals(ALL_POLL_CODE) OrElse _
           mPolls(0).Code.Equals(ALL_POLL_CODE) Then

            Dim objform As New FormBasisAccept

            objform.MstConstituency = New Constituency
            objform.MstConstituency.GetData(AppGlobal.DB)
            mPolls = objform.MstConstituency.GetPollsArray()

        End If

        '列数の再調整（1列目は項目名、2列目は属性計、3列目→時刻なし投票数）
        nColumn = 1 'この列目で調整
        ' nColumn = 1 shifts the time columns past the label column, and the +2 covers the elector
        ' and all-day columns.
        nCount = mTimes.Count + nColumn + 2 '時刻数＋1列分＋属性計＋属性計率
        ' Both grids are trimmed and grown together, on the assumption that they start with equal
        ' column counts. New columns bind to fields named "C" plus their index, for example "C5".
        While (objGV.Columns.Count > nCount)
            objGV.Columns.RemoveAt(objGV.Columns.Count - 1)
            objGV_2.Columns.RemoveAt(objGV_2.Columns.Count - 1)
        End While
        Do While (objGV.Columns.Count < nCount)
            objGV.Columns.Add(New BoundField With {.DataField = "C" & objGV.Columns.Count})
            objGV_2.Columns.Add(New BoundField With {.DataField = "C" & objGV_2.Columns.Count})
        Loop

        ' 1列目にヘッダー行は不要
        objGV.Columns(0).HeaderText = String.Empty
        objGV_2.Columns(0).HeaderText = String.Empty


        nCell = 0
        'ヘッダー再設定
        For nRow = 0 To mTimes.Count - 1
            nCell = nRow + nColumn + 2 '期日前投票をｶｳﾝﾄｱｯﾌﾟしない1列+1なし列
            ' The header for time slot n sits in column n + 3 and shows the tally time on
            ' DEFAULT_EXECUTEDAY as "HH:mm".
            objGV.Columns(nCell).HeaderText = AppGlobal.Format.ToGG(DEFAULT_EXECUTEDAY.Add(CType(mTimes(nRow), TimeSpan)), "HH:mm")
            objGV_2.Columns(nCell).HeaderText = AppGlobal.Format.ToGG(DEFAULT_EXECUTEDAY.Add(CType(mTimes(nRow), TimeSpan)), "HH:mm")
        Next

        ' 行数(投票区数×3行分+属性の集計3行分)
        nRowCount = (mPolls.Length * 3) + 3

        ' A grid holding more rows than needed is unbound first, so the rebinding below can shrink
        ' it.
        If objGV.Rows.Count > nRowCount Then
            objGV.DataSource = Nothing
            objGV.DataBind()
        End If

        ' 行の再調整
        astrDataField = GetDataField()
        For nCount = 0 To objGV.Columns.Count - 1
            objTable.Columns.Add(astrDataField(nCount), System.Type.GetType("System.String"))
            objTable_2.Columns.Add(astrDataField(nCount), System.Type.GetType("System.String"))
        Next

        ' Each pass adds one empty row to each table and rebinds, stopping once TurnoutGV shows
        ' nRowCount rows. A grid already at that size is left bound to its previous source.
        Do While (objGV.Rows.Count < nRowCount)
            objTable.Rows.Add(New Object() {String.Empty})
            objGV.DataSource = objTable
            objGV.DataBind()

            objTable_2.Rows.Add(New Object() {String.Empty})
            objGV_2.DataSource = objTable_2
            objGV_2.DataBind()


        Loop
        objTable.Dispose()
        objTable_2.Dispose()

        ' 項目行
        objGrid = objGV.DataSource
        objGrid_2 = objGV_2.DataSource


        Dim nPoll1 As Integer
        Dim nPoll2 As Integer
        Dim nPoll3 As Integer

        nPoll1 = 0
        nPoll2 = 0
        nPoll3 = 0

        ' District i owns rows 3i (male), 3i + 1 (female) and 3i + 2 (subtotal); for example,
        ' district 1 uses rows 3, 4 and 5.
        For i As Integer = 0 To mPolls.Length - 1
            nPoll1 = (i * 3) + 0 '性別 = 1
            nPoll2 = (i * 3) + 1 '性別 = 2
            nPoll3 = (i * 3) + 2 '区計

            objGrid.Rows(nPoll1)(0) = mPolls(i).Text + "（男）"
            objGrid.Rows(nPoll2)(0) = mPolls(i).Text + "（女）"
            objGrid.Rows(nPoll3)(0) = "区　計"

            objGrid_2.Rows(nPoll1)(0) = mPolls(i).Text + "（男）"
            objGrid_2.Rows(nPoll2)(0) = mPolls(i).Text + "（女）"
            objGrid_2.Rows(nPoll3)(0) = "区　計"
        Next
        ' The three grand-total rows follow the last district block, at mPolls.Length * 3, +1 and
        ' +2.
        objGrid.Rows(mPolls.Length * 3)(0) = "合　計（男）"
        objGrid_2.Rows(mPolls.Length * 3)(0) = "合　計（男）"

        objGrid.Rows((mPolls.Length * 3) + 1)(0) = "合　計（女）"
        objGrid_2.Rows((mPolls.Length * 3) + 1)(0) = "合　計（女）"

        objGrid.Rows((mPolls.Length * 3) + 2)(0) = "合　計"
        objGrid_2.Rows((mPolls.Length * 3) + 2)(0) = "合　計"

        objGV.DataSource = objGrid
        objGV.DataBind()

        objGV_2.DataSource = objGrid_2
        objGV_2.DataBind()

    End Function
    ''' <summary>
    ''' Builds jQuery right-align statements for each three-row block of pDGV: first rows into
    ''' gScript_0, second rows into gScript_1, and subtotal rows, also painted yellow, into
    ''' gScript_2. The selectors match the fixed columns g_Cl1 and g_Cl2 and each column from index
    ''' 3 up, by the client-side class g_R plus the row index. With 9 rows, m takes the values 0, 3
    ''' and 6, so grand-total row 8 is yellow as well. The selectors carry no grid id.
    ''' </summary>
    Private Sub SetGridCss(ByVal pDGV As GridView)
        Dim mm1 As Integer
        Dim mm2 As Integer

        Dim mm4 As Integer

        gScript_0 = String.Empty

        For m As Integer = 0 To pDGV.Rows.Count - 1 Step 3


            mm1 = m
            mm2 = m + 1

            mm4 = m + 2


            gScript_0 = gScript_0 & "$(""div.g_Cl.g_Cl1.g_FCl div.g_C.g_BR.g_R" & mm1 & """).css({'text-align':'right'});"
            gScript_0 = gScript_0 & "$(""div.g_Cl.g_Cl2.g_FCl div.g_C.g_BR.g_R" & mm1 & """).css({'text-align':'right'});"

            gScript_1 = gScript_1 & "$(""div.g_Cl.g_Cl1.g_FCl div.g_C.g_BR.g_R" & mm2 & """).css({'text-align':'right'});"
            gScript_1 = gScript_1 & "$(""div.g_Cl.g_Cl2.g_FCl div.g_C.g_BR.g_R" & mm2 & """).css({'text-align':'right'});"


            gScript_2 = gScript_2 & "$(""div.g_Cl.g_Cl1.g_FCl div.g_C.g_BR.g_R" & mm4 & """).css({'text-align':'right', 'background-color': 'Yellow'});"
            gScript_2 = gScript_2 & "$(""div.g_Cl.g_Cl2.g_FCl div.g_C.g_BR.g_R" & mm4 & """).css({'text-align':'right', 'background-color': 'Yellow'});"


            For nColumn As Integer = 3 To pDGV.Columns.Count - 1 ' 3列目から修正(2列目をタイトル列とする)

                gScript_0 = gScript_0 & "$(""div.g_Cl.g_Cl" & nColumn & " div.g_C.g_BR.g_R" & mm1 & """).css({'text-align':'right'});"
                gScript_1 = gScript_1 & "$(""div.g_Cl.g_Cl" & nColumn & " div.g_C.g_BR.g_R" & mm2 & """).css({'text-align':'right'});"
                gScript_2 = gScript_2 & "$(""div.g_Cl.g_Cl" & nColumn & " div.g_C.g_BR.g_R" & mm4 & """).css({'text-align':'right', 'background-color': 'Yellow'});"
            Next
        Next
    End Sub
    ''' <summary>
    ''' Fills CmbPollsPlace with district names as text and codes as values. When at least one
    ''' district exists, it adds an "all" entry whose text comes from ConstituencyUser.AllPollName
    ''' and whose value is ALL_POLL_CODE. It then selects the session's UserPlaceCode, or the "all"
    ''' entry when that code is not listed.
    ''' </summary>
    Private Sub setPollsPlaceList()
        Dim nNego As Integer
        Dim oItem As System.Web.UI.WebControls.ListItem

        CmbPollsPlace.Items.Clear()
        Dim pollNameDictionary As New System.Collections.Generic.Dictionary(Of String, String)

        For i As Integer = 0 To mAllPollsCode.Count - 1
            ' Names are the dictionary keys, so two districts with the same name make Add throw
            ' ArgumentException.
            pollNameDictionary.Add(mAllPollsName(i), mAllPollsCode(i))
        Next

        If pollNameDictionary.Count > 0 Then
            Dim consteUser As New ConstituencyUser
            pollNameDictionary.Add(consteUser.AllPollName, ALL_POLL_CODE)
        End If


        CmbPollsPlace.DataSource = pollNameDictionary
        CmbPollsPlace.DataTextField = "Key"
        CmbPollsPlace.DataValueField = "Value"
        CmbPollsPlace.DataBind()

        oItem = CmbPollsPlace.Items.FindByValue(CStr(Session("UserPlaceCode")))

        If oItem Is Nothing Then
            oItem = CmbPollsPlace.Items.FindByValue(ALL_POLL_CODE)
        End If

        ' If neither value is found, IndexOf returns -1 and no district is selected.
        nNego = CmbPollsPlace.Items.IndexOf(oItem)
        CmbPollsPlace.SelectedIndex = nNego
    End Sub
    ''' <summary>
    ''' Fills CmbElection with one label per election, each valued by its election ID. It returns
    ''' the index of the first election whose ExecuteDay equals datDefaultExecute, or
    ''' Integer.MinValue when none matches or there is no election data. The selection is cleared
    ''' here, and the caller applies the returned index.
    ''' </summary>
    Private Function setElectionList(ByRef datDefaultExecute As Date) As Integer
        Dim pDescDic As Dictionary(Of String, Integer)
        Dim nReturn As Integer

        If AppGlobal.Election Is Nothing Then
            Return Integer.MinValue
        End If

        CmbElection.Items.Clear()
        nReturn = Integer.MinValue
        pDescDic = New Dictionary(Of String, Integer)

        mSenkyoInf = AppGlobal.Election.GetElectionDataArray

        For nC As Integer = 0 To mSenkyoInf.Length - 1
            Dim StrBuf As String = AppGlobal.Format.ToJP(mSenkyoInf(nC).ExecuteDay, SELECT_FORMAT, SELECT_FORMAT_ERA)
            StrBuf = StrBuf + " " + mSenkyoInf(nC).Name
            ' Two elections with the same day and name produce the same label and make Add throw.
            pDescDic.Add(StrBuf, mSenkyoInf(nC).ID)

            If (nReturn < 0) AndAlso (mSenkyoInf(nC).ExecuteDay = datDefaultExecute) Then
                nReturn = nC
            End If
        Next

        CmbElection.DataSource = pDescDic
        CmbElection.DataTextField = "Key"
        CmbElection.DataValueField = "Value"
        CmbElection.DataBind()
        CmbElection.SelectedIndex = -1

        Return nReturn
    End Function
    ''' <summary>
    ''' Queries vote counts grouped by district, sex, hour and minute. For every district block and
    ''' for the total block, it filters that table per column and sex, adds up the counts, and
    ''' writes counts and percentages into the tables left in the grids' DataSource. It returns
    ''' False when inputs are missing or a query fails; the elector column is still filled in that
    ''' case.
    ''' </summary>
    Private Function setQualifiVote() As Boolean
        Dim pCountList(,) As Long ' 2次元 ' (投票区4+合計1)*3(男、女、区計)
        Dim pRowTotalList() As Long

        If (mPolls Is Nothing) Or (mTimes Is Nothing) Then
            Return False
        ElseIf CmbPollsPlace.SelectedIndex < 0 Then
            Return False
        ElseIf (CmbElection.SelectedIndex < 0) OrElse (CmbPollsPlace.SelectedIndex < 0) Then
            Return False
        End If

        Dim electionId As Integer = CInt(CmbElection.SelectedValue)
        ' The execute day is looked up from the chosen election, not taken from
        ' DEFAULT_EXECUTEDAY.
        Dim onlyExecuteDay As DateTime = AppGlobal.Election.GetElectionData(electionId).ExecuteDay
        Dim pollsCode As String
        Dim bFlag As Boolean
        Dim TimeSql As String
        Dim MinuteSql As String
        Dim sql As String
        Dim TotalList(,) As Long
        Dim maleCount As Long
        Dim femaleCount As Long
        Dim pDataTable As System.Data.DataTable
        Dim pTurnout As System.Data.DataTable
        Dim pTurnoutRate As System.Data.DataTable
        Dim objError As Exception
        Dim nColumn As Integer
        Dim nRow As Integer
        Dim pRows() As DataRow
        Dim spTimeFrom As TimeSpan
        Dim spTimeTo As TimeSpan
        Dim nCount As Integer
        Dim nTotalRow As Integer    '最終行
        Dim pTempTable As DataTable

        TimeSql = "DATEPART(hour,v.[投票処理日時])"
        MinuteSql = "DATEPART(minute,v.[投票処理日時])"
        sql = "SELECT d.[投票区コード],d.[性別]"
        sql = sql + "," + TimeSql + "AS[時]," + MinuteSql + "AS[分]"
        sql = sql + ",COUNT(*)AS[件数] FROM [投票情報] v INNER JOIN [選挙人台帳] d"
        sql = sql + " ON v.[個人番号]=d.[個人番号] AND v.[名簿区分]=d.[名簿区分] AND v.[執行日]=d.[執行日]"
        sql = sql + " WHERE v.[執行日]=" + GetSqlDayValue(onlyExecuteDay)
        sql = sql + " AND v.[選挙ID]=" + electionId.ToString()
        ' Only votes with 投票状態 '7' and no 取消日時 are counted.
        sql = sql + " AND v.[投票状態]='7' AND v.[取消日時] IS NULL"

        pollsCode = CmbPollsPlace.SelectedValue
        ' For ALL_POLL_CODE no district filter is applied; otherwise the code is embedded with its
        ' single quotes doubled.
        If Not pollsCode.Equals(ALL_POLL_CODE) Then
            sql = sql + " AND d.[投票区コード] = '" + pollsCode.Replace("'", "''") + "'"
        End If

        sql = sql + " GROUP BY d.[投票区コード],d.[性別]," + TimeSql + "," + MinuteSql
        sql = sql + " ORDER BY d.[投票区コード],d.[性別]," + TimeSql + "," + MinuteSql
        sql = sql + ";"

        bFlag = True
        pDataTable = Nothing
        Try
            pDataTable = AppGlobal.DB.GetDataTable(sql)
        Catch objError
            ShowErrorBox(AppGlobal.User, "投票情報の取得中にエラーが発生しました。", objError, sql)
            bFlag = False
        End Try

        ' pRowTotalList has mPolls.Length * 3 + 1 slots: three per district plus one grand-total
        ' slot. pCountList adds a second dimension of mTimes.Count + 1, whose last index is the
        ' all-day column. For the total block (i = mPolls.Length) only the first of the three
        ' indexes exists, hence the guard.
        ReDim pRowTotalList(mPolls.Length * 3)
        ReDim pCountList((mPolls.Length * 3), mTimes.Count)
        For i As Integer = 0 To mPolls.Length

            pRowTotalList((i * 3) + 0) = 0 '男
            If (i < mPolls.Length) Then
                pRowTotalList((i * 3) + 1) = 0 '女
                pRowTotalList((i * 3) + 2) = 0 '区計
            End If

            For j As Integer = 0 To mTimes.Count
                pCountList((i * 3) + 0, j) = 0 '男
                If (i < mPolls.Length) Then
                    pCountList((i * 3) + 1, j) = 0 '女
                    pCountList((i * 3) + 2, j) = 0 '区計
                End If
            Next
        Next
        pTurnout = TurnoutGV.DataSource
        pTurnoutRate = TurnoutRateGV.DataSource

        TurnoutGV.AutoGenerateColumns = False
        TurnoutGV.UseAccessibleHeader = True
        TurnoutRateGV.AutoGenerateColumns = False
        TurnoutRateGV.UseAccessibleHeader = True

        maleCount = 0
        femaleCount = 0
        ' TotalList(col, 0) and TotalList(col, 1) collect the male and female vote totals over all
        ' districts for each column.
        ReDim TotalList(mTimes.Count, 1) '合計列分と男女分で2件

        For nRow = 0 To mPolls.Length

            ' 人数取得
            If (nRow < mPolls.Length) Then
                ' Sex arguments 1, 2 and 0 are stored in the male, female and subtotal slots,
                ' matching rows 3n, 3n + 1 and 3n + 2.
                pRowTotalList((nRow * 3) + 0) = AppGlobal.Elector.GetCount(electionId, mPolls(nRow).Code, 1)
                pRowTotalList((nRow * 3) + 1) = AppGlobal.Elector.GetCount(electionId, mPolls(nRow).Code, 2)
                pRowTotalList((nRow * 3) + 2) = AppGlobal.Elector.GetCount(electionId, mPolls(nRow).Code, 0)
                ' As each district is visited, the grand-total elector slot accumulates the
                ' district totals, and maleCount and femaleCount accumulate the male and female
                ' counts.
                pRowTotalList(mPolls.Length * 3) = pRowTotalList(mPolls.Length * 3) + pRowTotalList((nRow * 3) + 2) '全選管範囲の合計

                maleCount = maleCount + pRowTotalList((nRow * 3) + 0) '全選管範囲の合計
                femaleCount = femaleCount + pRowTotalList((nRow * 3) + 1) '全選管範囲の合計
            End If

            '投票数取得
            If bFlag Then
                Try

                    ' A filter is built per cell for DataTable.Select. It uses the district code
                    ' and 性別 = i + 1 for i = 0 and 1, omits sex for i = 2 (the subtotal), and uses
                    ' no district for the total block. Time bounds use hour*100+minute. There is
                    ' an upper bound "< t(col)" except on the last time column and the all-day
                    ' column. In per-interval mode, columns 1 up to the last time column also get
                    ' a lower bound ">= t(col-1)". For example, with times 09:00, 12:00, 15:00,
                    ' 20:00, a vote at 13:45 lands only in the 15:00 column per-interval, but in
                    ' 15:00 and 20:00 when cumulative.
                    For nColumn = 0 To mTimes.Count
                        nCount = 2
                        If (nRow = mPolls.Length) Then
                            nCount = 0
                        End If
                        For i As Integer = 0 To nCount

                            sql = String.Empty
                            If (nRow < mPolls.Length) Then
                                sql = "[投票区コード]='" + mPolls(nRow).Code + "'"
                            End If
                            If (i < 2) AndAlso (nRow < mPolls.Length) Then
                                If sql.Length > 0 Then
                                    sql = sql + " AND "
                                End If
                                sql = sql + "[性別]=" + (i + 1).ToString()
                            End If

                            If (nColumn < mTimes.Count - 1) Then
                                spTimeFrom = CType(mTimes(nColumn), TimeSpan)
                                If sql.Length > 0 Then
                                    sql = sql + " AND "
                                End If
                                sql = sql + "(([時]*100)+[分])<" + ((spTimeFrom.Hours * 100) + spTimeFrom.Minutes).ToString
                            End If

                            If (nColumn > 0) AndAlso (nColumn < mTimes.Count) AndAlso Not TotalRadioButton.Checked Then
                                spTimeTo = CType(mTimes(nColumn - 1), TimeSpan)
                                If sql.Length > 0 Then
                                    sql = sql + " AND "
                                End If
                                sql = sql + "(([時]*100)+[分])>=" + ((spTimeTo.Hours * 100) + spTimeTo.Minutes).ToString
                            End If

                            ' 投票区、性別、時間(from～to)を抽出
                            pRows = pDataTable.Select(sql)

                            If (pRows IsNot Nothing) Then
                                For nC2 As Integer = 0 To pRows.Length - 1
                                    pCountList((nRow * 3) + i, nColumn) = pCountList((nRow * 3) + i, nColumn) + GetLong(pRows(nC2).Item("件数"), 0) '投票数
                                Next
                            End If
                            sql = String.Empty
                        Next
                    Next

                Catch objError
                    ShowErrorBox(AppGlobal.User, "投票者数の取得中にエラーが発生しました。", objError, sql)
                    bFlag = False
                End Try
            End If

            ' 最終行の場合性別合計(男女)を求める
            If (nRow.Equals(mPolls.Length)) Then

                For nTotalRow = 0 To mPolls.Length - 1
                    For nColumn = 0 To mTimes.Count

                        TotalList(nColumn, 0) = TotalList(nColumn, 0) + pCountList(nTotalRow * 3, nColumn)
                        TotalList(nColumn, 1) = TotalList(nColumn, 1) + pCountList((nTotalRow * 3) + 1, nColumn)

                    Next
                Next

            End If

            nCount = 1

            ' 有権者数の格納
            pTurnout.Rows(nRow * 3)(0 + nCount) = AppGlobal.Format.ToStringNumber(maleCount, FORMAT_NUMBER)
            pTurnout.Rows((nRow * 3) + 1)(0 + nCount) = AppGlobal.Format.ToStringNumber(femaleCount, FORMAT_NUMBER)
            pTurnout.Rows((nRow * 3) + 2)(0 + nCount) = AppGlobal.Format.ToStringNumber(pRowTotalList(nRow * 3), FORMAT_NUMBER)

            pTurnoutRate.Rows(nRow * 3)(0 + nCount) = AppGlobal.Format.ToStringNumber(maleCount, FORMAT_NUMBER)
            pTurnoutRate.Rows((nRow * 3) + 1)(0 + nCount) = AppGlobal.Format.ToStringNumber(femaleCount, FORMAT_NUMBER)
            pTurnoutRate.Rows((nRow * 3) + 2)(0 + nCount) = AppGlobal.Format.ToStringNumber(pRowTotalList(nRow * 3), FORMAT_NUMBER)

            ' 有権者数の格納
            If (nRow < mPolls.Length) Then
                pTurnout.Rows((nRow * 3) + 0)(0 + nCount) = AppGlobal.Format.ToStringNumber(pRowTotalList((nRow * 3) + 0), FORMAT_NUMBER)
                pTurnout.Rows((nRow * 3) + 1)(0 + nCount) = AppGlobal.Format.ToStringNumber(pRowTotalList((nRow * 3) + 1), FORMAT_NUMBER)
                pTurnout.Rows((nRow * 3) + 2)(0 + nCount) = AppGlobal.Format.ToStringNumber(pRowTotalList((nRow * 3) + 2), FORMAT_NUMBER)
                pTurnoutRate.Rows((nRow * 3) + 0)(0 + nCount) = AppGlobal.Format.ToStringNumber(pRowTotalList((nRow * 3) + 0), FORMAT_NUMBER)
                pTurnoutRate.Rows((nRow * 3) + 1)(0 + nCount) = AppGlobal.Format.ToStringNumber(pRowTotalList((nRow * 3) + 1), FORMAT_NUMBER)
                pTurnoutRate.Rows((nRow * 3) + 2)(0 + nCount) = AppGlobal.Format.ToStringNumber(pRowTotalList((nRow * 3) + 2), FORMAT_NUMBER)

            End If

            ' 投票者数の格納
            If (bFlag) Then
                ' The last index, mTimes.Count, is written to column 2, the all-day column; time
                ' index n goes to column n + 3, matching the headers set by setDataGridHeader.
                For nColumn = 0 To mTimes.Count
                    If (nColumn = mTimes.Count) Then
                        If nRow.Equals(mPolls.Length) Then

                            ' In the total block, the male and female rows set TotalList against
                            ' maleCount and femaleCount. The grand row sets all votes against the
                            ' grand-total elector count.
                            pTurnout.Rows((nRow * 3) + 0)(1 + nCount) = AppGlobal.Format.ToStringNumber(TotalList(nColumn, 0), FORMAT_NUMBER)
                            pTurnout.Rows((nRow * 3) + 1)(1 + nCount) = AppGlobal.Format.ToStringNumber(TotalList(nColumn, 1), FORMAT_NUMBER)
                            pTurnout.Rows((nRow * 3) + 2)(1 + nCount) = AppGlobal.Format.ToStringNumber(pCountList((nRow * 3) + 0, nColumn), FORMAT_NUMBER)

                            pTurnoutRate.Rows((nRow * 3) + 0)(1 + nCount) = getPersentString(maleCount, TotalList(nColumn, 0))
                            pTurnoutRate.Rows((nRow * 3) + 1)(1 + nCount) = getPersentString(femaleCount, TotalList(nColumn, 1))
                            pTurnoutRate.Rows((nRow * 3) + 2)(1 + nCount) = getPersentString(pRowTotalList((nRow * 3) + 0), pCountList((nRow * 3) + 0, nColumn))

                        Else

                            pTurnout.Rows((nRow * 3) + 0)(1 + nCount) = AppGlobal.Format.ToStringNumber(pCountList(nRow * 3, nColumn), FORMAT_NUMBER)
                            pTurnoutRate.Rows((nRow * 3) + 0)(1 + nCount) = getPersentString(pRowTotalList(nRow * 3), pCountList(nRow * 3, nColumn))

                        End If

                        If (nRow < mPolls.Length) Then

                            pTurnout.Rows((nRow * 3) + 1)(1 + nCount) = AppGlobal.Format.ToStringNumber(pCountList((nRow * 3) + 1, nColumn), FORMAT_NUMBER)
                            pTurnout.Rows((nRow * 3) + 2)(1 + nCount) = AppGlobal.Format.ToStringNumber(pCountList((nRow * 3) + 2, nColumn), FORMAT_NUMBER)

                            pTurnoutRate.Rows((nRow * 3) + 1)(1 + nCount) = getPersentString(pRowTotalList((nRow * 3) + 1), pCountList((nRow * 3) + 1, nColumn))
                            pTurnoutRate.Rows((nRow * 3) + 2)(1 + nCount) = getPersentString(pRowTotalList((nRow * 3) + 2), pCountList((nRow * 3) + 2, nColumn))
                        End If

                    Else

                        If (nRow.Equals(mPolls.Length)) Then

                            pTurnout.Rows((nRow * 3) + 0)(nColumn + 2 + nCount) = AppGlobal.Format.ToStringNumber(TotalList(nColumn, 0), FORMAT_NUMBER)
                            pTurnout.Rows((nRow * 3) + 1)(nColumn + 2 + nCount) = AppGlobal.Format.ToStringNumber(TotalList(nColumn, 1), FORMAT_NUMBER)
                            pTurnout.Rows((nRow * 3) + 2)(nColumn + 2 + nCount) = AppGlobal.Format.ToStringNumber(pCountList((nRow * 3) + 0, nColumn), FORMAT_NUMBER)

                            pTurnoutRate.Rows((nRow * 3) + 0)(nColumn + 2 + nCount) = getPersentString(maleCount, TotalList(nColumn, 0))
                            pTurnoutRate.Rows((nRow * 3) + 1)(nColumn + 2 + nCount) = getPersentString(femaleCount, TotalList(nColumn, 1))
                            pTurnoutRate.Rows((nRow * 3) + 2)(nColumn + 2 + nCount) = getPersentString(pRowTotalList((nRow * 3) + 0), pCountList((nRow * 3) + 0, nColumn))

                        Else

                            pTurnout.Rows((nRow * 3) + 0)(nColumn + 2 + nCount) = AppGlobal.Format.ToStringNumber(pCountList(nRow * 3, nColumn), FORMAT_NUMBER)
                            pTurnoutRate.Rows((nRow * 3) + 0)(nColumn + 2 + nCount) = getPersentString(pRowTotalList((nRow * 3) + 0), pCountList((nRow * 3), nColumn))

                        End If

                        If (nRow < mPolls.Length) Then

                            pTurnout.Rows((nRow * 3) + 1)(nColumn + 2 + nCount) = AppGlobal.Format.ToStringNumber(pCountList((nRow * 3) + 1, nColumn), FORMAT_NUMBER)
                            pTurnout.Rows((nRow * 3) + 2)(nColumn + 2 + nCount) = AppGlobal.Format.ToStringNumber(pCountList((nRow * 3) + 2, nColumn), FORMAT_NUMBER)

                            pTurnoutRate.Rows((nRow * 3) + 1)(nColumn + 2 + nCount) = getPersentString(pRowTotalList((nRow * 3) + 1), pCountList((nRow * 3) + 1, nColumn))
                            pTurnoutRate.Rows((nRow * 3) + 2)(nColumn + 2 + nCount) = getPersentString(pRowTotalList((nRow * 3) + 2), pCountList((nRow * 3) + 2, nColumn))

                        End If
                    End If
                Next
            End If
        Next

        ' Rebinding puts the filled tables on screen; binding rebuilds the header row, so
        ' TableSection is set again.
        TurnoutGV.DataSource = pTurnout
        TurnoutGV.DataBind()

        TurnoutRateGV.DataSource = pTurnoutRate
        TurnoutRateGV.DataBind()

        TurnoutGV.HeaderRow.TableSection = TableRowSection.TableHeader
        TurnoutRateGV.HeaderRow.TableSection = TableRowSection.TableHeader

        ' The vote table is disposed only after every Select has read from it.
        If pDataTable IsNot Nothing Then
            pDataTable.Dispose()
            pDataTable = Nothing
        End If

        pRowTotalList = Nothing
        pCountList = Nothing

        If Not (bFlag) Then
            pTempTable = Nothing
        End If

        Return bFlag
    End Function

    ''' <summary>
    ''' Runs setQualifiVote and does not pass on its result.
    ''' </summary>
    Private Function setTouhyouData() As Boolean
        setQualifiVote()
    End Function
    ''' <summary>
    ''' Handles the first explicit count. It checks both selections, showing a message and moving
    ''' focus when one is empty. It then narrows the districts, refreshes elector data, reshapes the
    ''' grids, puts the page into counted mode (session flag set, auto-postback on) and fills the
    ''' grids.
    ''' </summary>
    Private Sub CountButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CountButton.Click
        Dim electionId As Integer
        Dim pollsCode As String
        Dim sciptString As String
        Dim strScript As String
        If CmbPollsPlace.SelectedIndex < 0 Then
            AppGlobal.Msg.Show(Me, MessageID.OTHERINF項目未選択, "投票区")
            ' The message script prepared by AppGlobal.Msg.Show is registered as a startup script
            ' so that the client displays it.
            Page.ClientScript.RegisterStartupScript(Me.GetType(), "keyLoginID", AppGlobal.Msg.mMsgScript, True)
            CmbPollsPlace.Focus()
            Return
        End If
        If CmbElection.SelectedIndex < 0 Then
            AppGlobal.Msg.Show(Me, MessageID.OTHERINF項目未選択, "選挙名")
            Page.ClientScript.RegisterStartupScript(Me.GetType(), "keyLoginID", AppGlobal.Msg.mMsgScript, True)
            CmbElection.Focus()
            Return
        End If

        pollsCode = CmbPollsPlace.SelectedValue
        electionId = CInt(CmbElection.SelectedValue)
        SetPollsInfo(CmbPollsPlace.SelectedItem.Text, pollsCode)
        Try
            If DEFAULT_EXECUTEDAY <> KIJUN_DAY Then
                AppGlobal.Elector.RefreshData(Me, AppGlobal.DB, AppGlobal.Election, DateTime.MinValue, pollsCode)
            Else
                AppGlobal.Elector.RefreshData(Me, AppGlobal.DB, AppGlobal.Election, DEFAULT_EXECUTEDAY, pollsCode)
            End If

        Catch objError As Exception
            ShowErrorBox(AppGlobal.User, "当日有権者数の取得中にエラーが発生しました。", objError)
            Return
        End Try

        SetGridCssScript()

        ' From here on the dropdown and radio handlers recalculate on every change, and Page_Load
        ' keeps this mode across postbacks through the session value.
        PRE_D_FLG = True
        Session(NAME_D_FLG) = True
        CmbPollsPlace.AutoPostBack = True
        CmbElection.AutoPostBack = True
        TimeRadioButton.AutoPostBack = True
        TotalRadioButton.AutoPostBack = True

        setTouhyouData()
        '画面ロックを解除する
        Page.ClientScript.RegisterStartupScript(Me.GetType, "lockKey", "SetUnLockScreen(""lockid"");", True)

        '入力項目の起動
        strScript = HttpUtility.JavaScriptStringEncode(hdnDispList.Value)
        sciptString = "<script type='text/javascript'>$(function() {" & _
        "setTimeout(function() { $('#" & strScript & "').trigger('click'); }, 15);" & _
        "});</script>"

        Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "uplist", sciptString)


    End Sub


    ''' <summary>
    ''' Returns TurnoutGV's BoundField DataField names in column order. DirectCast throws
    ''' InvalidCastException for a column of any other type.
    ''' </summary>
    Private Function GetDataField() As String()
        Dim strDataField As String = String.Empty

        For nC As Integer = 0 To TurnoutGV.Columns.Count - 1
            Dim pBoundField As BoundField = DirectCast(TurnoutGV.Columns(nC), BoundField)

            If pBoundField IsNot Nothing Then
                strDataField = strDataField + pBoundField.DataField + ","
            End If
        Next

        ' The trailing comma is removed so that Split yields exactly one name per BoundField.
        strDataField = strDataField.TrimEnd(","c)

        Return strDataField.Split(","c)
    End Function
    ''' <summary>
    ''' Reshapes both grids, sets their thead sections, rebuilds the colour scripts, and registers
    ''' them as startup scripts under the keys that Page_Init uses for script blocks.
    ''' setDataGridHeader runs twice, and each run is followed by the header section settings that
    ''' need its freshly bound header row.
    ''' </summary>
    Private Sub SetGridCssScript()
        setDataGridHeader(TurnoutGV, TurnoutRateGV)
        TurnoutGV.HeaderRow.TableSection = TableRowSection.TableHeader
        TurnoutRateGV.HeaderRow.TableSection = TableRowSection.TableHeader
        setDataGridHeader(TurnoutGV, TurnoutRateGV)
        TurnoutGV.HeaderRow.TableSection = TableRowSection.TableHeader
        TurnoutRateGV.HeaderRow.TableSection = TableRowSection.TableHeader

        SetGridCss(TurnoutGV)

        Dim strScipt0 As String = "setTimeout(changebackcolor_0, 25);function changebackcolor_0() {" + gScript_0 + "}"
        Dim strScipt1 As String = "setTimeout(changebackcolor_1, 25);function changebackcolor_1() {" + gScript_1 + "}"
        Dim strScipt2 As String = "setTimeout(changebackcolor_2, 25);function changebackcolor_2() {" + gScript_2 + "}"
        Dim strScipt3 As String = "setTimeout(changebackcolor_3, 25);function changebackcolor_3() {" + gScript_3 + "}"
        Page.ClientScript.RegisterStartupScript(Me.GetType, "SetColor_0", strScipt0, True)
        Page.ClientScript.RegisterStartupScript(Me.GetType, "SetColor_1", strScipt1, True)
        Page.ClientScript.RegisterStartupScript(Me.GetType, "SetColor_2", strScipt2, True)
        Page.ClientScript.RegisterStartupScript(Me.GetType, "SetColor_3", strScipt3, True)

    End Sub
    ''' <summary>
    ''' When its check passes, replaces mPolls with one CodeItemString built from the selected text
    ''' and code. setDataGridHeader widens mPolls again for ALL_POLL_CODE, so a single district
    ''' yields one block plus the totals.
    ''' </summary>
    Private Sub SetPollsInfo(ByVal pPollName As String, ByVal pPollCode As String)
        If Not mPolls.Equals(ALL_POLL_CODE) AndAlso mPolls.Length > 0 Then
            mPolls = Nothing
            ReDim mPolls(0)
            mPolls(0) = New CodeItemString(pPollName, pPollCode)
        End If
    End Sub
End Class
