' Holds the per-request state of the acceptance page: whether acceptance is allowed, settings for
' cancel rules, search, initial focus and display, the person and execution day to preselect,
' journal options, saved search SQL fragments for printing, and references to the server controls
' on the form. The class inherits FormBasisAccept and implements IRequiresSessionState, so ASP.NET
' gives each request read-write access to the session. A page instance is rebuilt on every
' request, so none of these instance fields keep their values across a postback by themselves;
' anything that must persist has to go to session, view state or a hidden field such as
' txtHideDate.
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic
Imports System.Drawing
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Partial Public Class Accept
    Inherits FormBasisAccept
    Implements System.Web.SessionState.IRequiresSessionState

    ' 受付の可否
    Public AcceptBlinkFlag As Integer  ' Accept_blink 持ち越し用
    ''' <summary>
    ''' Public String fields with no initializer, so both are Nothing until some code assigns them.
    ''' </summary>
    Public VoteReason As String
    Public VoteWay As String

    ' 色定数定義
    Public Const THEMACOLOR As String = "#F5C431"

    ' 一覧チェック保持
    Private mCheckListBefore As Boolean

    '受付チェックボックスチェック保持
    Private mAcceptVoteBefore As Boolean

    ' <<<<<<<<<<<<<<<<<<<<<<<<<-----DEF Start
    Private Const IS_CURRENT_SEARCH_COND As Boolean = True
    ' =======================================
    ' ボタンテキスト
    ' =======================================
    ' 受付中のコマンドボタンテキスト
    Private Const FUNCTION_TEXT_F12 As String = "終了"

    ' 受付ボタン
    Private Const ACCEPT_TEXT As String = "受付"

    ' 検索ボタン
    Private Const SEARCH_TEXT_NORMAL As String = "検索"
    ''' <summary>
    ''' The two caption constants are alternatives for the search button, plain search versus search
    ''' again; being Const, they cannot be changed at run time.
    ''' </summary>
    Private Const SEARCH_TEXT_CONTROL As String = "再検索"
    ''' <summary>
    ''' Despite their upper-case names, these four are instance fields, not constants, and start as
    ''' Nothing; the first is a web FontInfo while the other three are System.Drawing Font objects,
    ''' so values cannot be assigned directly between the two kinds.
    ''' </summary>
    Private SEARCH_FONT_NORMAL As Web.UI.WebControls.FontInfo
    Private SEARCH_FONT_CONTROL As Font
    Private SEARCH_FOCUSFONT_NORMAL As Font
    Private SEARCH_FOCUSFONT_CONTROL As Font

    ' 説明：ヘッダーテキスト
    Private HEADER_TEXT_POLLS_NAME As String
    ''' <summary>
    ''' Instance String field like the one above it, Nothing until set, so code building header text
    ''' from it must assign it first.
    ''' </summary>
    Private HEADER_TEXT_POLLING_PLACE_NAME As String

    ' JavaScriptのキー
    Private Const JS_LOCK_ID As String = "lockid"

    ' 設定ファイルキー定義
    ' キャンセルボタンの有効条件：投票状態
    Protected CANCEL_ENABLED_投票状態() As String
    ''' <summary>
    ''' Kept next to the state array above it; both are Protected, so classes derived from this page
    ''' can read or replace the cancel rule and its message.
    ''' </summary>
    Protected CANCEL_ENABLED_投票状態_MESSAGE As MessageID
    ' 検索開始時に選挙人指定するか
    Protected SEARCH_DEFAULT_SELECT As Boolean
    ' 初期フォーカスをバーコードにするか
    Protected FOCUS_DEFAULT_BARCODE As Boolean
    ' 通番を表示するか
    Protected SHOW_PERSON_NUMBER As Boolean
    ' 投票所を表示するか
    Protected SHOW_POLLING_PLACE As Boolean
    ' 書類呈示（引続居住証明）のメッセージを使用するか
    Protected MESSAGE_ENABLED_書類呈示引続居住証明 As Boolean = True

    ' 初期選択フォーカス
    Protected CtlPreAcceptFocus As Control

    '一つでも選挙が取得できている場合=TRUE
    Protected IsHasEnabledElection As Boolean

    ' <<<<<<<<<<<<<<<<<<<<<--- DEF End

    ' 選挙人本人異動の背景色
    Private PERSONAL_CHANGE_CANNTVOTE As Color
    ''' <summary>
    ''' Color is a structure, so this field and the one above default to Color.Empty rather than
    ''' Nothing until assigned.
    ''' </summary>
    Private PERSONAL_CHANGE_CANVOTE As Color

    ' 人物の指定
    Private mDefaultKeyPersonNumber As Long
    ''' <summary>
    ''' Together with the Long above (default 0) and the execute day below (default Date.MinValue),
    ''' this forms the key of the person to preselect; all three hold defaults until set.
    ''' </summary>
    Private mDefaultKeyListKindCode As String

    ' 人物の執行日の指定
    Private mDefaultKeyExecuteDay As Date

    ' 日誌クラス
    Private mFormJournal As Journal

    ' FormBasis
    Private mFormBasis As FormBasis

    ' FormBasisContents
    Private mFormBasisContents As FormBasisContents

    ' 以下よりControls.Add
    Private mTxtBarcode As TextBox
    ''' <summary>
    ''' These controls are created in code and added through Controls.Add, and they are not declared
    ''' WithEvents, so no Handles clause can attach to their events.
    ''' </summary>
    Private mTxtListNumberEnd As TextBox
    Private mLblMemo1 As Label
    Private mLblMemo2 As Label


    ' 有権者日誌を記録するか判定
    Private mEnabledJournal As Boolean

    ''' <summary>
    ''' Boolean defaults to False, so blinking stays off unless set; compare with the public
    ''' AcceptBlinkFlag above, which carries the blink value over.
    ''' </summary>
    Private mEnabledAcceptBlink As Boolean
    ' 日誌文字列
    Private mLstJournalData As ArrayList


    ' Clickイベントへの対策<< mAcceptButtonKeyIn  
    ' 総計（２が受付ボタンを押した時に許容される）
    Private mAcceptButtonKeyCount As Integer
    ' 最初にキーアップがなされた時刻
    Private mAcceptButtonKeyTime As Date
    ' >> End

    ' 印刷対策関数 << 
    Private mCurrentSearchCondSqlWhere As String
    ''' <summary>
    ''' Paired with the WHERE fragment above; both start as Nothing, so any code that joins them
    ''' into a print query must handle a page where no search has run yet.
    ''' </summary>
    Private mCurrentSearchCondSqlOrder As String
    ' >> End
    Private mSavedLocalVoterInfo As Boolean
    ''' <summary>
    ''' Both Booleans here default to False on each new page instance.
    ''' </summary>
    Private mChangePrintLabelEnable As Boolean

    ' 送り先コントロール点滅起動フラグ
    Private mIsStartAcceptBlink As Boolean

    ' 印刷解除ボタンを選んでＥｎｔｅｒキー入力防止用フラグ
    Private mLockAcceptButton As Boolean

    ' フレームイベントとの整合性をとる
    Private mIsCloseMethod As Boolean

    ''' <summary>
    ''' Integer width that stays 0 until measured or assigned, so any layout based on it is unset
    ''' before then.
    ''' </summary>
    Private mDefaultPollsNameWidth As Integer

    ' 座標取得用ListButton（選挙名、同名選挙）
    Private mDefaultStateBarLeft As Integer
    ''' <summary>
    ''' Right edge paired with the left edge above; both default to 0 until captured.
    ''' </summary>
    Private mDefaultStateBarRight As Integer

    ' 検索結果が1件の時
    Private mSearchResultOne As Boolean

    ' 引続居住証明の提示が必要な時（Session("NEED_COUNTING")へ保存）
    Private NeedContinuing As Boolean

    ''' <summary>
    ''' String login identifier, Nothing until the page assigns it.
    ''' </summary>
    Private mLoginID As String

    ''' <summary>
    ''' Arrays declared without bounds stay Nothing until ReDim or assignment, so indexing either
    ''' one before then throws a NullReferenceException.
    ''' </summary>
    Private mVoteCountM() As Integer
    Private mVoteCountF() As Integer

    ''' <summary>
    ''' Same rule as the count arrays: Nothing until filled, so check the reference before using
    ''' Length or looping.
    ''' </summary>
    Private mElections() As ElectionData

    ''' <summary>
    ''' Each key's value is its constant's name without the C_ prefix, for example C_ACCEPTINFO
    ''' holds "AcceptInfo"; keep that pattern when adding keys so that reading and writing code use
    ''' the same spelling.
    ''' </summary>
    Protected Const C_ACCEPTINFO As String = "AcceptInfo"
    Protected Const C_REJECTINFO As String = "RejectInfo"
    Protected Const C_REJECTVALUE As String = "RejectValue"
    Protected Const C_CANCELINFO As String = "CancelInfo"
    ''' <summary>
    ''' Protected constants are shared by derived page classes; changing a value changes the key on
    ''' every side that uses it.
    ''' </summary>
    Protected Const C_SEARCHKIND As String = "SearchKind"
    Protected Const C_ACCEPTKIND As String = "AcceptKind"
    Protected Const C_CONFIRMCLEAR As String = "ConfirmClear"
    Protected Const C_CONFIRMCLEARNUM As String = "ConfirmClearNum"
    Protected Const C_CONFIRMVOTENUM As String = "ConfirmVoteNum"
    Protected Const C_SHOWMEMO As String = "ShowMemo"

#Region "コントロール変数定義"
    ''' <summary>
    ''' The UpdatePanels declared below (udpnlVoteList and pnlRight) require a ScriptManager on the
    ''' page to do partial rendering.
    ''' </summary>
    Protected WithEvents ScriptManager1 As ScriptManager
    Protected WithEvents LblNow As System.Web.UI.WebControls.Label
    Protected WithEvents LblArea As System.Web.UI.WebControls.Label
    Protected WithEvents LblVotePlace As System.Web.UI.WebControls.Label
    Protected WithEvents lblPollsCode As System.Web.UI.WebControls.Label
    Protected WithEvents lblBookNum As System.Web.UI.WebControls.Label
    Protected WithEvents lblPageNum As System.Web.UI.WebControls.Label
    Protected WithEvents lblLineNum As System.Web.UI.WebControls.Label
    Protected WithEvents lblGenderCode As System.Web.UI.WebControls.Label
    Protected WithEvents lblExeDayID As System.Web.UI.WebControls.Label
    Protected WithEvents lblExecuteDay As System.Web.UI.WebControls.Label
    Protected WithEvents lblHTownName As System.Web.UI.WebControls.Label
    Protected WithEvents txtPollsCode As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtBookNum As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtPageNum As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtLineNum As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtGenderCode As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtExeDayID As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtExecuteDay As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblTownName As System.Web.UI.WebControls.Label
    Protected WithEvents tblNumberField As System.Web.UI.HtmlControls.HtmlTable
    Protected WithEvents lblHPollsName As System.Web.UI.WebControls.Label
    Protected WithEvents lblPollsName As System.Web.UI.WebControls.Label
    Protected WithEvents lblHCountingName As System.Web.UI.WebControls.Label
    Protected WithEvents lblCountingName As System.Web.UI.WebControls.Label
    Protected WithEvents lblHNameKana As System.Web.UI.WebControls.Label
    Protected WithEvents txtNameKana As System.Web.UI.WebControls.TextBox
    Protected WithEvents btnSearch As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lblHNameKanji As System.Web.UI.WebControls.Label
    Protected WithEvents txtNameKanji As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblNameKanji As System.Web.UI.WebControls.Label
    Protected WithEvents tdNameKanji As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents lblHBirthday As System.Web.UI.WebControls.Label
    Protected WithEvents txtBirthday As System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' A HiddenField posts its value back with the form, so it can carry a date across requests
    ''' when instance fields cannot.
    ''' </summary>
    Protected WithEvents txtHideDate As System.Web.UI.WebControls.HiddenField
    Protected WithEvents lblHAge As System.Web.UI.WebControls.Label
    Protected WithEvents lblAge As System.Web.UI.WebControls.Label
    Protected WithEvents lblHGender As System.Web.UI.WebControls.Label
    Protected WithEvents txtGender As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblGender As System.Web.UI.WebControls.Label
    Protected WithEvents lblHAddress As System.Web.UI.WebControls.Label
    Protected WithEvents lblAddress1 As System.Web.UI.WebControls.Label
    Protected WithEvents lblAddress2 As System.Web.UI.WebControls.Label
    Protected WithEvents lblAttribute As System.Web.UI.WebControls.Label
    Protected WithEvents btnFamily As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lblTicketState As System.Web.UI.WebControls.Label
    Protected WithEvents lblChangeState As System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Two GridViews, the first for elections and the second for votes; the second sits inside
    ''' pnlVoteList.
    ''' </summary>
    Protected WithEvents grdElectionList As System.Web.UI.WebControls.GridView
    Protected WithEvents grdVoteList As System.Web.UI.WebControls.GridView
    Protected WithEvents pnlVoteList As System.Web.UI.WebControls.Panel
    Protected WithEvents txtAcceptDay As System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' Each of the three radio buttons has a matching HtmlGenericControl label declared right after
    ''' it.
    ''' </summary>
    Protected WithEvents rdoWay1 As System.Web.UI.WebControls.RadioButton
    Protected WithEvents lblWay1 As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents rdoWay2 As System.Web.UI.WebControls.RadioButton
    Protected WithEvents lblWay2 As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents rdoWay3 As System.Web.UI.WebControls.RadioButton
    Protected WithEvents lblWay3 As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents pnlWay As System.Web.UI.WebControls.Panel
    Protected WithEvents imgAccept As System.Web.UI.WebControls.Image
    ''' <summary>
    ''' The key counter and first key-up time fields above exist to gate clicks on this button.
    ''' </summary>
    Protected WithEvents btnAccept As System.Web.UI.WebControls.LinkButton
    Protected WithEvents pnlAccept As System.Web.UI.WebControls.Panel
    ''' <summary>
    ''' Twelve LinkButtons declared in numeric order, btn1 through btn12.
    ''' </summary>
    Protected WithEvents btn1 As System.Web.UI.WebControls.LinkButton
    Protected WithEvents btn2 As System.Web.UI.WebControls.LinkButton
    Protected WithEvents btn3 As System.Web.UI.WebControls.LinkButton
    Protected WithEvents btn4 As System.Web.UI.WebControls.LinkButton
    Protected WithEvents btn5 As System.Web.UI.WebControls.LinkButton
    Protected WithEvents btn6 As System.Web.UI.WebControls.LinkButton
    Protected WithEvents btn7 As System.Web.UI.WebControls.LinkButton
    Protected WithEvents btn8 As System.Web.UI.WebControls.LinkButton
    Protected WithEvents btn9 As System.Web.UI.WebControls.LinkButton
    Protected WithEvents btn10 As System.Web.UI.WebControls.LinkButton
    Protected WithEvents btn11 As System.Web.UI.WebControls.LinkButton
    Protected WithEvents btn12 As System.Web.UI.WebControls.LinkButton
    Protected WithEvents udpnlVoteList As System.Web.UI.UpdatePanel
    ''' <summary>
    ''' Five groups of time, name and state labels, numbered 0 through 4; keep the suffixes in step
    ''' when adding a group.
    ''' </summary>
    Protected WithEvents lblBasisTime0 As System.Web.UI.WebControls.Label
    Protected WithEvents lblBasisName0 As System.Web.UI.WebControls.Label
    Protected WithEvents lblBasisState0 As System.Web.UI.WebControls.Label
    Protected WithEvents lblBasisTime1 As System.Web.UI.WebControls.Label
    Protected WithEvents lblBasisName1 As System.Web.UI.WebControls.Label
    Protected WithEvents lblBasisState1 As System.Web.UI.WebControls.Label
    Protected WithEvents lblBasisTime2 As System.Web.UI.WebControls.Label
    Protected WithEvents lblBasisName2 As System.Web.UI.WebControls.Label
    Protected WithEvents lblBasisState2 As System.Web.UI.WebControls.Label
    Protected WithEvents lblBasisTime3 As System.Web.UI.WebControls.Label
    Protected WithEvents lblBasisName3 As System.Web.UI.WebControls.Label
    Protected WithEvents lblBasisState3 As System.Web.UI.WebControls.Label
    Protected WithEvents lblBasisTime4 As System.Web.UI.WebControls.Label
    Protected WithEvents lblBasisName4 As System.Web.UI.WebControls.Label
    Protected WithEvents lblBasisState4 As System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Journal entries appear in this Table, which sits inside divJournal.
    ''' </summary>
    Protected WithEvents tblJournal As System.Web.UI.WebControls.Table
    Protected WithEvents divJournal As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents pnlRight As System.Web.UI.UpdatePanel
    ''' <summary>
    ''' The page's single server-side form; every postback control above must sit inside it.
    ''' </summary>
    Protected WithEvents form1 As System.Web.UI.HtmlControls.HtmlForm

#End Region

End Class
