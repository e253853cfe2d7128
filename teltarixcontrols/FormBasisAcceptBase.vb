' Loads the code masters, finds one voter and decides, per election and accept date, whether that
' voter can be accepted, along with the text and colours to show. GetMasterData fills the Mst
' arrays and the default witnesses, and it reads FORM_ACCEPT_KIND, so derived pages must set that
' field first. SearchVoterAction queries the voter and loads the change, ticket and vote rows. It
' builds an InfoVoterState from the changes and one InfoElectionState per election, then passes
' everything to the overridable SearchVoterDataShow. GetElectionEnabled combines both states for
' one date, and the text and colour helpers render its verdict. Dates are yyyyMMdd integers;
' Integer.MinValue and Integer.MaxValue mark open or unset bounds.
#Region "using～名前空間の参照"
Imports System.Drawing
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.Configuration
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Text
Imports System.Resources
#End Region

''' <summary>
''' Derived screens shape behaviour through the protected fields below rather than by overriding the
''' search: the accept kind, the VOTE_ENABLED_ switches, and the attribute and method limits. These
''' fields are read while GetMasterData and SearchVoterAction run, so they must hold their final
''' values before those calls.
''' </summary>
Public Class FormBasisAcceptBase
    Inherits FormBasisContents

#Region "メンバー"

#Region "変数"

#Region "マスター"

    ''' <summary>現在日付です。</summary>
    Public NowDateTime As Date

    ''' <summary>選挙区マスターです。</summary>
    Public MstConstituency As Constituency

    ''' <summary>性別マスターです。</summary>
    ''' <remarks>
    ''' Code(Integer)= 性別コード
    ''' Text(String)= 性別名称
    ''' </remarks>
    Public Mst性別() As CodeItemInteger

    ''' <summary>投票方法マスターです。</summary>
    ''' <remarks>
    ''' Code(String)= 投票方法コード
    ''' Text(String)= 投票方法名称
    ''' </remarks>
    Public Mst投票方法コード() As CodeItemString

    ''' <summary>投票事由マスターです。</summary>
    ''' <remarks>
    ''' Code(String)= 投票事由コード
    ''' Text(String)= 投票事由名称
    ''' </remarks>
    Public Mst投票事由コード() As CodeItemString

    ''' <summary>請求区分マスターです。</summary>
    ''' <remarks>
    ''' Code(String)= 請求区分コード
    ''' Text(String)= 請求区分名称
    ''' </remarks>
    Public Mst請求区分コード() As CodeItemString

    ''' <summary>投票状態マスターです。</summary>
    ''' <remarks>
    ''' Code(String)= 投票状態コード
    ''' Text(String)= 投票状態名称
    ''' </remarks>
    Public Mst投票状態コード() As CodeItemString

    ''' <summary>入場券返送理由マスターです。</summary>
    ''' <remarks>
    ''' Code(String)= 入場券返送理由コード
    ''' Text(String)= 入場券返送理由名称
    ''' </remarks>
    Public Mst入場券返送理由コード() As CodeItemString

    ''' <summary>入場券再発行理由マスターです。</summary>
    ''' <remarks>
    ''' Code(String)= 入場券再発行理由コード
    ''' Text(String)= 入場券再発行理由名称
    ''' </remarks>
    Public Mst入場券再発行理由コード() As CodeItemString

    ''' <summary>不在受理結果マスターです。</summary>
    ''' <remarks>
    ''' Code(String)= 不在受理結果コード
    ''' Text(String)= 不在受理結果名称
    ''' </remarks>
    Public Mst不在受理結果コード() As CodeItemString

    ''' <summary>代理事由マスターです。</summary>
    ''' <remarks>
    ''' Code(String)= 代理事由コード
    ''' Text(String)= 代理事由名称
    ''' </remarks>
    Public Mst代理事由コード() As CodeItemString

    ''' <summary>続柄マスターです。</summary>
    ''' <remarks>
    ''' Code(String)= ソート用コード
    ''' Text(String)= 続柄名称
    ''' </remarks>
    Public Mst続柄コード() As CodeItemString

    ''' <summary>町丁目マスターです。</summary>
    ''' <remarks>
    ''' Code(String)= ソート用コード
    ''' Text(String)= 町丁目名称
    ''' </remarks>
    Public Mst町丁目コード() As CodeItemString

    ''' <summary>返票事由マスターです。</summary>
    ''' <remarks>
    ''' Code(String)= 返票事由コード
    ''' Text(String)= 返票事由名称
    ''' </remarks>
    Public Mst返票事由コード() As CodeItemString

    ''' <summary>拒否理由マスターです。</summary>
    ''' <remarks>
    ''' Code(String)= 拒否理由コード
    ''' Text(String)= 拒否理由名称
    ''' </remarks>
    Public Mst拒否理由コード() As CodeItemString

    ''' <summary>不在請求者区分マスターです。</summary>
    ''' <remarks>
    ''' Code(String)= 不在請求者区分コード
    ''' Text(String)= 不在請求者区分名称
    ''' </remarks>
    Public Mst不在請求者区分コード() As CodeItemString

    ''' <summary>不在交付方法マスターです。</summary>
    ''' <remarks>
    ''' Code(String)= 不在交付方法コード
    ''' Text(String)= 不在交付方法名称
    ''' </remarks>
    Public Mst不在交付方法コード() As CodeItemString

    ''' <summary>不在受理方法マスターです。</summary>
    ''' <remarks>
    ''' Code(String)= 不在受理方法コード
    ''' Text(String)= 不在受理方法名称
    ''' </remarks>
    Public Mst不在受理方法コード() As CodeItemString

    ''' <summary>受付区分マスターです。</summary>
    ''' <remarks>
    ''' Code(String)= 受付区分コード
    ''' Text(String)= 受付区分名称
    ''' </remarks>
    Public Mst受付区分コード() As CodeItemString

    ''' <summary>施設マスターです。</summary>
    ''' <remarks>
    ''' Code(String)= 施設コード
    ''' Text(String)= 施設名称
    ''' </remarks>
    Public Mst施設コード() As CodeItemString

    ''''''''''''''''''抽出テーブル

    ''' <summary>非実施選挙マスターの選挙IDのデータです。</summary>
    Public Mst非実施選挙ID() As Integer

    ''' <summary>非実施選挙マスターの開票区コードのデータです。</summary>
    Public Mst非実施選挙開票区() As String

    ''' <summary>立会人マスターの名前です。</summary>
    Public Mst立会人氏名() As String

    ''' <summary>立会人マスターの執行日です。</summary>
    Public Mst立会人対象執行日() As Date

    ''' <summary>立会人マスターの投票日です。</summary>
    Public Mst立会人対象投票日() As Date

    ''' <summary>既定の立会人氏名です。</summary>
    Public Def立会人氏名() As String

    ''' <summary>既定の立会人氏名を取得した受付日付です。</summary>
    Public Def立会人氏名取得受付日 As Date

#End Region

    ''' <summary>入力画面の状態を示します。</summary>
    Protected FormState As FormAcceptStateKind

    ''' <summary>既定の受付担当者要素群を保存した時刻です。</summary>
    Protected SaveSystemTime As Date

#End Region

#Region "定数"

#Region "テーブル識別コードと名称の組み合わせ"

    ''' <summary>受付区分コード(01=期日前投票所)</summary>
    Protected Const CODE_受付区分_期日前 As String = "01"

    ''' <summary>受付区分コード(02=当日投票所)</summary>
    Protected Const CODE_受付区分_当日 As String = "02"

    ''' <summary>受付区分コード(11=不在者名簿登録地)</summary>
    Protected Const CODE_受付区分_名簿登録地 As String = "11"

    ''' <summary>受付区分コード(12=不在者施設)</summary>
    Protected Const CODE_受付区分_施設 As String = "12"

    ''' <summary>受付区分コード(13=不在者滞在地)</summary>
    Protected Const CODE_受付区分_滞在地 As String = "13"

    ''' <summary>受付区分コード(14=不在者在宅郵便)</summary>
    Protected Const CODE_受付区分_在宅郵便 As String = "14"

    ''' <summary>受付区分コード(15=不在者国外)</summary>
    Protected Const CODE_受付区分_国外 As String = "15"

    ''' <summary>受付区分コード(16=不在者南極)</summary>
    Protected Const CODE_受付区分_南極 As String = "16"

    ''' <summary>受付区分コード(51=船員投票船舶内_名簿登録地)</summary>
    Protected Const CODE_受付区分_船員_船舶内_名簿登録地 As String = "51"

    ''' <summary>受付区分コード(52=船員投票船舶内_指定港)</summary>
    Protected Const CODE_受付区分_船員_船舶内_指定港 As String = "52"

    ''' <summary>受付区分コード(53=船員投票船舶外)</summary>
    Protected Const CODE_受付区分_船員_指定港 As String = "53"

    ''' <summary>受付区分コード(54=船員投票洋上)</summary>
    Protected Const CODE_受付区分_船員_洋上 As String = "54"


    ''' <summary>投票状態コードと対応するテキスト(投票状態(期日前)=期日前)</summary>
    Protected Const ENABLED_TEXT_期日前投票済 As String = "期日前"

    ''' <summary>投票状態コードと対応するテキスト(投票状態(当日)=投票済)</summary>
    Protected Const ENABLED_TEXT_当日投票済 As String = "投票済"

    ''' <summary>投票状態コードと対応するテキスト(投票状態(不在交付)=交付)</summary>
    Protected Const ENABLED_TEXT_不在交付済 As String = "交付"

    ''' <summary>投票状態コードと対応するテキスト(投票状態(不在受理)=受理)</summary>
    Protected Const ENABLED_TEXT_不在受理済 As String = "受理"

    ''' <summary>投票状態コードと対応するテキスト(投票状態(交付無効)=交付無効)</summary>
    Protected Const ENABLED_TEXT_不在交付無効 As String = "交付無効"

    ''' <summary>投票状態コードと対応するテキスト(投票状態(受理無効)=受理無効)</summary>
    Protected Const ENABLED_TEXT_不在受理無効 As String = "受理無効"

    ''' <summary>投票状態コードと対応するテキスト(投票状態(返票)=返票)</summary>
    ''' <remarks>利用する場合は、投票状態を上書きしてくだい。</remarks>
    Protected Const ENABLED_TEXT_返票済 As String = "返票"

    ''' <summary>投票状態コードと対応するテキスト(投票状態(拒否)=拒否)</summary>
    Protected Const ENABLED_TEXT_拒否済 As String = "拒否"

    ''' <summary>投票状態コードと対応するテキスト(投票状態(保留)=保留)</summary>
    Protected Const ENABLED_TEXT_保留中 As String = "保留"

    ''' <summary>投票できない場合のテキスト(転出)</summary>
    Protected Const ENABLED_TEXT_転出 As String = "不可"

    ''' <summary>投票できないが受付可能な場合のテキスト</summary>
    Protected Const ENABLED_TEXT_受付日外 As String = "受付日外"

    ''' <summary>投票できないが受付可能な場合のテキスト</summary>
    Protected Const ENABLED_TEXT_受付可 As String = "可"

    ''' <summary>投票できないが受付可能な場合のテキスト</summary>
    Protected Const ENABLED_TEXT_受付不可 As String = "不可"

    ''' <summary>受付不可限定の際に使用するテキスト選挙区外で限定の場合等使用</summary>
    Protected Const ENABLER_TEXT_受付不可制限 As String = ""


#End Region

#Region "マスター(性別)"

    ''' <summary>性別コード(男性)</summary>
    Protected Const SEX_CODE_M As Integer = 1
    ''' <summary>性別コード(女性)</summary>
    Protected Const SEX_CODE_F As Integer = 2

    ''' <summary>
    ''' These display names pair with the two sex codes. GetMasterData builds Mst性別 from these pairs
    ''' instead of reading a table, so the sex master exists even when no query succeeds, and
    ''' IsInputValid accepts either the name or the number.
    ''' </summary>
    Protected Const SEX_NAME_M As String = "男"
    Protected Const SEX_NAME_F As String = "女"

#End Region

#Region "テーブル表示％"
#Region "和暦化"
    ''' <summary>日付表示フォーマット</summary>
    Protected Const FORMAT_DAY_TABLE As String = "gyy/MM/dd"
    ''' <summary>日付表示四桁フォーマット</summary>
    Protected Const FORMAT_DAY_TABLE_KIND As EraNameTextKind = EraNameTextKind.UPPER

    ''' <summary>時刻表示フォーマット</summary>
    ''' <remarks>24時間ではない形式です。</remarks>
    Protected Const FORMAT_TIME_TABLE As String = "hh:mm"

    ''' <summary>時刻表示フォーマット(24時間用)</summary>
    Protected Const FORMAT_TIME_TABLE_24 As String = "HH:mm"

    ''' <summary>日付表示フォーマット</summary>
    Protected Const FORMAT_DAY_LIST As String = "gyy.MM.dd"
    ''' <summary>日付表示四桁フォーマット</summary>
    Protected Const FORMAT_DAY_LIST_KIND As EraNameTextKind = EraNameTextKind.UPPER
#End Region
#End Region

#Region "TBLセキュリティ"
    ''' <summary>選挙人属性が在宅</summary>
    Protected Const ATTRIBUTE_在宅 As String = "3"

    ''' <summary>選挙人属性が在宅代理</summary>
    Protected Const ATTRIBUTE_在宅代理 As String = "4"

    ''' <summary>選挙人属性が船員</summary>
    Protected Const ATTRIBUTE_船員 As String = "2"

    ''' <summary>選挙人属性が南極</summary>
    Protected Const ATTRIBUTE_南極 As String = "5"
#End Region

#End Region

#Region "定数"
    ''' <summary>住所の移転を含む異動事由の種別</summary>
    ''' <remarks>この種別で移転を含まない異動事由があります。</remarks>
    Protected CHANGE_KIND_SHOW_MOVEADDRESS() As Integer = New Integer() {0, 0, 0, 1}
    ''' <summary>住所の移転を含む異動事由の予約コード</summary>
    ''' <remarks>投票区の変更ではないが、移転を含む異動事由があります。</remarks>
    Protected CHANGE_CODE_SHOW_MOVEADDRESS() As Integer = New Integer() {11, 12, 13, 61}

    ''' <summary>選挙人情報のボーダー色</summary>
    Protected PERSONAL_BORDER_COLOR As Color
    ''' <summary>選挙人情報のボーダー色(男)</summary>
    Protected PERSONAL_BORDER_COLOR_M As Color = Color.FromArgb(&HFF00B7EF)
    ''' <summary>選挙人情報のボーダー色(女)</summary>
    Protected PERSONAL_BORDER_COLOR_F As Color = Color.FromArgb(&HFFE51D9B)
    ''' <summary>選挙人情報のボーダー幅</summary>
    Protected PERSONAL_BORDER_WIDTH As Integer
    ''' <summary>選挙人情報のボーダー幅(選挙区別)</summary>
    Protected PERSONAL_BORDER_WIDTH_S As Integer = 5

    ''' <summary>
    ''' This is the colour pair for an election the voter can be accepted for.
    ''' GetCanAcceptElectionColor starts from this pair and replaces it only when the election is
    ''' not enabled.
    ''' </summary>
    Protected VOTE_ENABLED_COLOR_BACK As Color = Color.White
    Protected VOTE_ENABLED_COLOR_FORE As Color = Color.Black
    ''' <summary>有権者が投票した場合の背景色</summary>
    Protected VOTE_VOTED_COLOR_BACK As Color = Color.FromArgb(51, 204, 153)
    ''' <summary>有権者が投票した場合の前景色</summary>
    Protected VOTE_VOTED_COLOR_FORE As Color = Color.Black

    ''' <summary>有権者が不在交付済の場合の背景色</summary>
    Protected VOTE_DELIVERED_COLOR_BACK As Color = Color.FromArgb(51, 204, 153)
    ''' <summary>有権者が不在交付済の場合の前景色</summary>
    Protected VOTE_DELIVERED_COLOR_FORE As Color = Color.Black

    ''' <summary>有権者が投票できない場合の背景色</summary>
    Protected VOTE_DISENABLED_COLOR_BACK As Color = Color.FromArgb(255, 153, 153)
    ''' <summary>有権者が投票できない場合の前景色</summary>
    Protected VOTE_DISENABLED_COLOR_FORE As Color = Color.Black

    ''' <summary>受付可能限定線の場合の色</summary>
    ''' <remarks></remarks>
    Protected VOTE_DISENABLED_RESTRICT_COLOR_BACK As Color = Color.FromArgb(188, 226, 232)
    ''' <summary>
    ''' This foreground pairs with the restrict background. It is used for the three 受付可能…外 reasons,
    ''' and for any other reason when the caller reports a restricted acceptance.
    ''' </summary>
    Protected VOTE_DISENABLED_RESTRICT_COLOR_FORE As Color = Color.Black

    ''' <summary>有権者が返票済の場合のテキスト</summary>
    Protected USE_ENABLED_TEXT_返票済 As String = ENABLED_TEXT_返票済
#End Region

#Region "受付設定"
    ''' <summary>画面の受付区分</summary>
    Protected FORM_ACCEPT_KIND As FormBasisAcceptBase.AcceptKind = AcceptKind.NONE

    ''' <summary>受付可能な選挙人属性1(空の場合は制限なし)</summary>
    Protected VOTE_ENABLED_選挙人属性1 As String = String.Empty
    ''' <summary>受付可能な選挙人属性2(空の場合は制限なし)</summary>
    Protected VOTE_ENABLED_選挙人属性2 As String = String.Empty
    ''' <summary>受付可能な投票方法(空の場合は制限なし)</summary>
    Protected VOTE_ENABLED_投票方法 As String = String.Empty
    ''' <summary>受付可能な受付区分(Nothingの場合は制限なし)</summary>
    Protected VOTE_ENABLED_受付区分() As String = Nothing

    ''' <summary>投票状態ごとの受付可否</summary>
    Protected VOTE_ENABLED_期日前 As Boolean = False
    ''' <summary>
    ''' These per-vote-state switches are read by getVoterElectionState, which closes an election
    ''' whose current vote state has its switch False, using the matching PeriodKind as the reason.
    ''' By default 返票, 保留, 拒否, 名簿対照 and the no-state case are allowed and all the others are
    ''' blocked, so a derived screen flips only the switches its operation needs.
    ''' </summary>
    Protected VOTE_ENABLED_当日 As Boolean = False
    Protected VOTE_ENABLED_交付 As Boolean = False
    Protected VOTE_ENABLED_受理 As Boolean = False
    Protected VOTE_ENABLED_返票 As Boolean = True
    Protected VOTE_ENABLED_保留 As Boolean = True
    Protected VOTE_ENABLED_拒否 As Boolean = True
    Protected VOTE_ENABLED_交付無効 As Boolean = False
    Protected VOTE_ENABLED_受理無効 As Boolean = False
    Protected VOTE_ENABLED_名簿対照 As Boolean = True
    ''' <summary>
    ''' This switch governs elections whose vote row has no state. When it is False, the reason used
    ''' is 不在未交付 if 交付 is allowed, otherwise 名簿未対照 if 名簿対照 is allowed, otherwise その他.
    ''' </summary>
    Protected VOTE_ENABLED_NONE As Boolean = True

    ''' <summary>ラベル印刷の設定</summary>
    Protected PrintLabelForm As Boolean
    Protected PrintLabel As Boolean
    Protected PrintOathLabel As OathLabelKind
    Protected LabelLayoutName As String

    Private Const IS_CAN_FUTURE_MOVE As Boolean = True
    Private Const IS_CAN_ACC_TODAY_MOVE As Boolean = True
#End Region

#Region "テーマ色"
    ''' <summary>
    ''' These are the backing fields for the theme colours. The sub and text-focus colours are
    ''' exposed by the properties further down, whose setters store the value and then raise the
    ''' matching overridable OnChange hook.
    ''' </summary>
    Private mThemaColor As Color = Color.DimGray
    Private mThemaForeColor As Color = Color.White
    Private mThemaForeStrongColor As Color = Color.Empty
    Private mThemaFocusColor As Color = Color.Yellow
    Private mThemaSubBackColor As Color = Color.LightGray
    Private mThemaSubForeColor As Color = Color.Black
    Private mThemaSubFocusColor As Color = Color.Red
    Private mTextFocusForeColor As Color = Color.Black
    Private mTextFocusBackColor As Color = Color.White
#End Region

#Region "受付区分"
    ''' <summary>受付区分</summary>
    Protected Enum AcceptKind
        'ゼロ始まりは使わないで・・
        NONE = 0
        ''' <summary>期日前受付</summary>
        期日前 = 1
        ''' <summary>期日前入場券再発行</summary>
        期日前再発行 = 2
        ''' <summary>期日前返票</summary>
        期日前返票 = 3
        ''' <summary>期日前入場券返戻</summary>
        期日前入場券返戻 = 4
        ''' <summary>当日受付</summary>
        当日 = 5
        ''' <summary>当日入場券再発行</summary>
        当日再発行 = 6
        ''' <summary>当日返票</summary>
        当日返票 = 7
        ''' <summary>当日入場券返戻</summary>
        当日入場券返戻 = 8
        ''' <summary>不在受付</summary>
        不在 = 9
        ''' <summary>不在交付受付</summary>
        不在交付 = 10
        ''' <summary>不在受理受付</summary>
        不在受理 = 11
        ''' <summary>不在返票受付</summary>
        不在返票 = 12
    End Enum
#End Region

#Region "無効理由"
    ''' <summary>投票区におおける無効の理由と無効期間の状態を示します。</summary>
    ''' <remarks>
    ''' 不在者投票関係の期間は受付ではなくなった時点の異動日になります。
    ''' 年齢・転入通知は執行日をベースに計算します。
    ''' </remarks>
    Protected Enum PeriodKind
        ''' <summary>期間の指定がない状態を示します。</summary>
        NONE = 0
        ''' <summary>無効:執行日に選挙人に年齢が満たない場合を示します。</summary>
        ''' <remarks>
        ''' 終了日のみ指定します。
        ''' </remarks>
        執行日満年齢 = 1
        ''' <summary>無効:選挙人が県外転出をした場合を示します。</summary>
        ''' <remarks>
        ''' 異動情報から県外転出の異動日を基準に期間を指定します。
        ''' 終了日のみ指定します。
        ''' </remarks>
        県外転出 = 2
        ''' <summary>無効:選挙人が県内転出をした場合を示します。</summary>
        ''' <remarks>
        ''' 異動情報から県内転出の異動日を基準に期間を指定します。
        ''' 終了日のみ指定します。
        ''' </remarks>
        県内転出 = 3
        ''' <summary>無効:選挙人が国外転出をした場合を示します。</summary>
        ''' <remarks>
        ''' 異動情報から国外転出の異動日を基準に期間を指定します。
        ''' 終了日のみ指定します。
        ''' </remarks>
        国外転出 = 4
        ''' <summary>無効:選挙人が失権をした場合を示します。</summary>
        ''' <remarks>選挙人異動情報の異動事由コードが失権項目の場合に使用します。</remarks>
        失権 = 5
        ''' <summary>無効:選挙人が職権消除をした場合を示します。</summary>
        ''' <remarks>選挙人異動情報の異動事由コードが職権消除項目の場合に使用します。</remarks>
        職権消除 = 6
        ''' <summary>無効:選挙区へ投票対象にならない属性の場合を示します。</summary>
        属性不一致 = 7
        ''' <summary>無効:選挙区へ投票対象にならない投票方法の場合を示します。</summary>
        投票方法不一致 = 8
        ''' <summary>無効:選挙人が期日前投票済の場合を示します。</summary>
        ''' <remarks>
        ''' 投票情報から期日前投票の処理日を基準に期間を指定します。
        ''' 終了日のみ指定します。
        ''' </remarks>
        期日前投票済 = 9
        ''' <summary>無効:選挙人が当日投票済の場合を示します。</summary>
        ''' <remarks>
        ''' 投票情報から当日投票の処理日を基準に期間を指定します。
        ''' 終了時のみ指定します。
        ''' </remarks>
        当日投票済 = 10
        ''' <summary>無効:選挙人が不在交付済の場合を示します。</summary>
        ''' <remarks>
        ''' 投票情報から不在交付の処理日を基準に期間を指定します。
        ''' 終了日のみ指定します。
        ''' </remarks>
        不在交付済 = 11
        ''' <summary>無効:選挙人が不在受理済の場合を示します。</summary>
        ''' <remarks>
        ''' 投票情報から不在交付の処理日を基準に期間を指定します。
        ''' 終了日のみ指定します。
        ''' </remarks>
        不在受理済 = 12
        ''' <summary>無効:選挙人が不在返票済の場合を示します。</summary>
        ''' <remarks>
        ''' 投票情報から不在交付の処理日を基準に期間を指定します。
        ''' 終了日のみ指定します。
        ''' </remarks>
        返票済 = 13
        保留中 = 14
        ''' <summary>無効:選挙人が不在拒否済の場合を示します。</summary>
        ''' <remarks>
        ''' 投票情報から不在交付の処理日を基準に期間を指定します。
        ''' 終了日のみ指定します。
        ''' </remarks>
        拒否済 = 15
        ''' <summary>無効:投票に供された場合</summary>
        交付無効 = 16
        ''' <summary>無効:投票に供された場合</summary>
        受理無効 = 17
        ''' <summary>無効:選挙人が不在名簿対照済の場合を示します。</summary>
        ''' <remarks>
        ''' 投票情報から不在交付の処理日を基準に期間を指定します。
        ''' 終了日のみ指定します。
        ''' </remarks>
        名簿対照済 = 18
        ''' <summary>無効:選挙人が不在未交付の場合を示します。</summary>
        ''' <remarks>
        ''' 不在交付を行っていない場合に使用します。
        ''' 無効期間は終了日のみ指定します。
        ''' </remarks>
        不在未交付 = 19
        ''' <summary>無効:選挙人が不在名簿未対照の場合を示します。</summary>
        ''' <remarks>
        ''' 不在交付を行っていない場合に使用します。
        ''' 無効期間は終了日のみ指定します。
        ''' </remarks>
        名簿未対照 = 20
        ''' <summary>無効:受付方法毎の選挙の制限を表します。</summary>
        受付区分非該当 = 21
        ''' <summary>選挙人が再転入回復日指定の場合を示します。</summary>
        ''' <remarks>
        ''' 再転入回復日指定がある場合は有効期間が再転入回復日から始まります。
        ''' </remarks>
        再転入回復日指定 = 22
        ''' <summary>選挙人が受付不可能開票区外の場合を示します。</summary>
        ''' <remarks>
        ''' </remarks>
        受付可能開票区外 = 23

        受付可能選挙外 = 24

        ''' <summary>選挙人が受付不可能端末行政区外の場合を示します。</summary>
        ''' <remarks>
        ''' 開票区外と端末行政区が異なる場合、受付できるのが
        ''' 行政区外か、開票区外になるかで無効となる要素が変ります。
        '''  ケース１：行政区外のみ
        '''  ケース２：開票区外のみ
        '''  ケース３：行政区が開票区を含む場合
        '''            行政区外のみ
        '''  ケース４：行政区が開票区を含まない場合
        '''            行政区外であり、開票区外は無効
        ''' ||具体例|||||||||||||||||||||||||||||||||||||||||||||||||||||||||||||||
        ''' ケース１：行政区外のみ
        '''        [開票区１]          [開票区２]              [開票区３]
        '''                ||---------端末行政区外---------||
        ''' ケース２：開票区外のみ
        '''        [-------- 開票区１ ----------][開票区２]  [開票区３]
        '''                             |---端末行政区---｜
        ''' ケース３：行政区が開票区を含む場合
        '''                             ||---行政区外----||
        '''        [-------- 開票区１ ----------][開票区２]  [開票区３]
        '''                             |---端末行政区---｜
        ''' ケース４：行政区が開票区を含まない場合
        '''        [----- 開票区１ ------]             [開票区４]
        '''        ||------------------行政区外-----------------||
        '''                ｜----行政区----|
        ''' ||記憶||||||||||||||||||||||||||||||||||||||||||||||||||||||||||||||||||
        ''' </remarks>
        受付可能端末行政区外 = 25

        ''' <summary>選挙人が受付不可能端末開票区外の場合を示します。</summary>
        ''' <remarks>
        ''' </remarks>
        受付可能端末開票区外 = 26

        ''' <summary>その他（無効）</summary>
        ''' <remarks>
        ''' その他の理由です。
        ''' </remarks>
        その他 = 27
    End Enum
#End Region

#Region "人クラス"
    ''' <summary>有権者の一時的な状態を保持します。</summary>
    Protected Class InfoVoterState

#Region "宣言"
        ''' <summary>選挙人が有効である場合の情報を管理します。</summary>
        Public Const INDEX_NORMAL As Integer = 0
        ''' <summary>選挙人が追加で保持する有効を管理します。</summary>
        Public Const INDEX_ADD As Integer = 1
        ''' <summary>
        ''' This is the number of rows in the period arrays. Row INDEX_NORMAL holds the ordinary
        ''' eligibility window for each work kind; row INDEX_ADD holds an extra window, such as the
        ''' one getVoterState opens from a re-entry restoration date.
        ''' </summary>
        Private Const INDEX_COUNT As Integer = 2

        ''' <summary>選挙人到達レベルを示します。</summary>
        ''' <remarks>
        ''' この値がNONE以外のとき、すべての選挙は選挙区に関わりなく受付利用不可能になります。
        ''' </remarks>
        Private mRestrictAccept As FormBasisAcceptBase.PeriodKind

        ''' <summary>各行政に対する受付制限を持っています。</summary>
        ''' <remarks>
        ''' 添え字の一つ目はINDEX_NORMAL,INDEX_ADDを利用。
        ''' 添え字の二つ目は国政用の　ElectionWorkKind(国・県・市）を仕様。
        ''' 使用の際に、ElectionWorkKindを整数配列の値に変換して利用します。
        ''' </remarks>
        Private mPeriodStart(,) As Integer

        ''' <summary>各行政に対する受付制限を持っています。</summary>
        ''' <remarks>
        ''' 添え字の一つ目はINDEX_NORMAL,INDEX_ADDを利用。
        ''' 添え字の二つ目は国政用の　ElectionWorkKind(国・県・市）を仕様。
        ''' 使用の際に、ElectionWorkKindを整数配列の値に変換して利用します。
        ''' </remarks>
        Private mPeriodEnd(,) As Integer

        ''' <summary>理由の配列を保持しています。</summary>
        ''' <remarks>
        ''' 添え字の一つ目はINDEX_NORMAL,INDEX_ADDを利用。
        ''' 添え字の二つ目は国政用の　ElectionWorkKind(国・県・市）を仕様。
        ''' 使用の際に、ElectionWorkKindを整数配列の値に変換して利用します。
        ''' </remarks>
        Private mKindStart(,) As PeriodKind

        ''' <summary>理由の配列を保持しています。</summary>
        ''' <remarks>
        ''' 添え字の一つ目はINDEX_NORMAL,INDEX_ADDを利用。
        ''' 添え字の二つ目は国政用の　ElectionWorkKind(国・県・市）を仕様。
        ''' 使用の際に、ElectionWorkKindを整数配列の値に変換して利用します。
        ''' </remarks>
        Private mKindEnd(,) As PeriodKind

        ''' <summary>
        ''' This holds the name of the change reason that disabled the voter. SetDisenabled records
        ''' it only while the voter still had an open period, so the first disabling change keeps
        ''' its name.
        ''' </summary>
        Private mKindName As String

        ''' <summary>複選挙区開始日付を保持しています。</summary>
        ''' <remarks>
        ''' 添え字はINDEX_NORMAL,INDEX_ADDを利用。
        ''' </remarks>
        Private mDoubleStart() As Integer

        ''' <summary>
        ''' This is the column count of the period arrays, set in the constructor. There is one
        ''' column per ElectionWorkKind value that getIndex maps.
        ''' </summary>
        Private mLength As Integer

        ''' <summary>
        ''' These are parallel lists filled by SetMoved: entry i of mCodeMoved is a change code and
        ''' entry i of mDateMoved is its move date. Duplicates are kept, and GetMoveDate picks the
        ''' earliest date for a code.
        ''' </summary>
        Private mCodeMoved As ArrayList
        Private mDateMoved As ArrayList

        ''' <summary>
        ''' This is the per-row date from which the voter counts as double, read by IsDoubleDate.
        ''' Integer.MaxValue means unset.
        ''' </summary>
        Private mDoubleDate() As Integer

        ''' <summary>
        ''' getVoterState sets this when the voter's polling district is not among the districts
        ''' assigned to the user in the session.
        ''' </summary>
        Private mUserRestrictAccept As Boolean

        ''' <summary>選挙人の属性を示します。</summary>
        Public CodeAttribute As String = String.Empty

        ''' <summary>選挙人の再転入回復日を取得と設定します。</summary>
        ''' <remarks>
        ''' 将来転入の選挙人の再転入者の場合に自動的に対象にします。
        ''' </remarks>
        Public Restore As Integer = Integer.MinValue

        ''' <summary>選挙人の投票区コードを保持します。</summary>
        Public CodePolls As String = String.Empty
#End Region

#Region "プロパティ等"
        ''' <summary>受付制限の事由が設定されているかを取得します。</summary>
        Public ReadOnly Property HasRestrictAccept() As Boolean
            Get
                ' NONE is the only value that means no restriction. Any other PeriodKind makes
                ' GetElectionEnabled refuse every election and report retRestrictAccept, whatever
                ' the windows say.
                Return Not (Me.mRestrictAccept = PeriodKind.NONE)
            End Get
        End Property

        ''' <summary>選挙人が無効である場合にセットされる事由を示します。</summary>
        ''' <remarks>
        ''' 選挙人の残りが有効な場合になくなることはありません。
        ''' </remarks>
        Public Property RestrictAccept() As PeriodKind
            Get
                Return Me.mRestrictAccept
            End Get
            Set(ByVal value As PeriodKind)
                Me.mRestrictAccept = value
            End Set
        End Property

        ''' <summary>有権者がユーザーの担当投票区外である場合に有効にする。</summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property UserIDRestrictAccept() As Boolean
            Get
                Return Me.mUserRestrictAccept
            End Get
            Set(ByVal value As Boolean)
                Me.mUserRestrictAccept = value
            End Set
        End Property


        ''' <summary>投票区において選挙人失権でない状態を返します。</summary>
        ''' <remarks>有効な期間が一つもない場合Falseを返します。</remarks>
        Public ReadOnly Property IsVoterEnabled() As Boolean
            Get
                ' The loop scans both rows and every work-kind column, and a single open period in
                ' any cell makes the voter enabled. After SetDisenabled has closed every column of
                ' the normal row, the voter stays enabled only through an opened INDEX_ADD window.
                Dim i As Integer
                Dim j As Integer
                For i = 0 To 1
                    For j = 0 To Me.mLength - 1
                        If Me.getPeriodEnabled(i, j) = True Then
                            Return True
                        End If
                    Next
                Next
                Return False
            End Get
        End Property
        ''' <summary>不在者投票関係を除く投票区での異動があったかどうかを取得します。</summary>
        ''' <remarks>返票を処理する際に必要な情報です。</remarks>
        Public ReadOnly Property IsMoved() As Boolean
            Get
                ' This is True once SetMoved has recorded any change. getVoterState records
                ' overseas, out-of-prefecture and in-prefecture moves that survived cancellation,
                ' and later uses this flag to decide whether a restoration date may open the
                ' INDEX_ADD window.
                Return (Me.mCodeMoved.Count > 0)
            End Get
        End Property
#End Region

#Region "公開メソッド"
        ''' <summary>引数の異動事由の異動日を取得します。</summary>
        ''' <param name="intChange">確認する異動事由</param>
        ''' <returns>該当する最も早い異動日を返します。該当がない場合はInteger.MinValueを返します。</returns>
        ''' <remarks></remarks>
        Public Function GetMoveDate(ByRef intChange As ChangeCodeKind00) As Integer
            ' The search starts at Integer.MaxValue and keeps the smallest date among entries with
            ' the given code; isContains separates "no entry" from a real date. For entries (国外転出,
            ' 20240301) and (国外転出, 20240115) the result is 20240115. With no matching entry the
            ' result is Integer.MinValue, not Integer.MaxValue.
            Dim isContains As Boolean = False

            Dim intDate As Integer = Integer.MaxValue
            Dim i As Integer
            For i = 0 To Me.mCodeMoved.Count - 1
                If CType(Me.mCodeMoved.Item(i), ChangeCodeKind00) = intChange Then
                    isContains = True
                    If intDate > CType(Me.mDateMoved.Item(i), Integer) Then
                        intDate = CType(Me.mDateMoved.Item(i), Integer)
                    End If
                End If
            Next
            If isContains Then
                Return intDate
            Else
                Return Integer.MinValue
            End If
        End Function

        ''' <summary>無効理由の一種であると調べます。</summary>
        ''' <param name="intKind">無効理由を指定します。</param>
        ''' <returns>該当する場合にTrueを返します。</returns>
        Public Function HasKind(ByRef intKind As PeriodKind) As Boolean
            ' Both the start and the end reason of every cell in both rows are checked. A reason
            ' therefore counts even if it was stored only as the end bound of a single work kind.
            Dim i As Integer
            Dim j As Integer
            For i = 0 To 1
                For j = 0 To Me.mLength - 1
                    If Me.mKindStart(i, j) = intKind Then
                        Return True
                    End If
                    If Me.mKindEnd(i, j) = intKind Then
                        Return True
                    End If
                Next
            Next
            Return False
        End Function

        ''' <summary>引数の異動事由はあったかを取得します。</summary>
        ''' <param name="intChange">確認する異動事由</param>
        ''' <returns>異動があった場合にTrueを返します。</returns>
        ''' <remarks></remarks>
        Public Function HasMoved(ByRef intChange As ChangeCodeKind00) As Boolean
            ' This is a linear scan of the codes recorded by SetMoved; the dates play no part in
            ' the answer.
            Dim i As Integer
            For i = 0 To Me.mCodeMoved.Count - 1
                If CType(Me.mCodeMoved.Item(i), ChangeCodeKind00) = intChange Then
                    Return True
                End If
            Next
            Return False
        End Function

        ''' <summary>指定日から複選挙区になるかを返します。</summary>
        ''' <param name="intDate">基準を取得します。</param>
        ''' <returns>複選挙区である場合にTrueを返します。</returns>
        ''' <remarks></remarks>
        Public Function IsDoubleDate(ByRef intDate As Integer) As Boolean
            ' A row counts only when its double date is set (below Integer.MaxValue) and falls on
            ' or before intDate. With mDoubleDate(0) = 20240301, a query for 20240401 returns True
            ' and one for 20240201 returns False. An Integer.MaxValue query always returns False.
            Dim i As Integer

            For i = 0 To 1
                If intDate < Integer.MaxValue AndAlso _
                        Me.mDoubleDate(i) < Integer.MaxValue AndAlso _
                        Me.mDoubleDate(i) <= intDate Then
                    Return True
                End If
            Next
            Return False

        End Function


        ''' <summary>選挙区において参加可能であることを表します。</summary>
        ''' <param name="intWorkKind">選挙区が属する行政の種類を示します。</param>
        ''' <param name="intDate">選挙区の状態を取得します。</param>
        ''' <returns>参加可能で有る場合にTrueを返します。</returns>
        ''' <remarks></remarks>
        Public Function IsDateEnabled(ByVal intWorkKind As ElectionWorkKind, ByRef intDate As Integer) As Boolean
            ' This short overload passes throwaway values for the double flag and the reason, and
            ' Integer.MinValue as the form index. Only the enabled flag reaches the caller.
            Dim isEnabled As Boolean = False
            Me.getDateEnabledInfo(Me.getIndex(intWorkKind), intDate, isEnabled, False, PeriodKind.NONE, Integer.MinValue)
            Return isEnabled
        End Function

        ''' <summary>選挙区において参加可能であることを表します。</summary>
        ''' <param name="intWorkKind">選挙区が属する行政の種類を示します。</param>
        ''' <param name="intDate">選挙区の状態を取得します。</param>
        ''' <param name="retIsDouble">複選挙区の場合TrueをFalseを返します。</param>
        ''' <param name="retDisEnabledKind">選挙区が無効である場合、理由を返します。</param>
        ''' <returns>Trueの場合選挙人は期間中有効です。</returns>
        ''' <remarks></remarks>
        Public Function IsDateEnabled(ByVal intWorkKind As ElectionWorkKind, ByRef intDate As Integer, ByRef retIsDouble As Boolean, ByRef retDisEnabledKind As PeriodKind, ByRef frmIndex As Integer) As Boolean
            ' getIndex maps the work kind to a column. An unknown kind leaves the outputs at
            ' False, False and NONE, because getDateEnabledInfo resets them before it exits on an
            ' invalid index.
            Dim isEnabled As Boolean = False
            Me.getDateEnabledInfo(Me.getIndex(intWorkKind), intDate, isEnabled, retIsDouble, retDisEnabledKind, frmIndex)
            Return isEnabled
        End Function
        ''' <summary>選挙区において参加範囲であることを表します。</summary>
        ''' <param name="intWorkKind">選挙区が属する行政の種類を示します。</param>
        ''' <returns>選挙区範囲の場合Trueを返します。</returns>
        ''' <remarks></remarks>
        Public Function IsKindEnabled(ByVal intWorkKind As ElectionWorkKind) As Boolean
            ' No date is involved here: the result is True when either row has any open period for
            ' this work kind.
            Dim i As Integer
            For i = 0 To 1
                If Me.getPeriodEnabled(i, Me.getIndex(intWorkKind)) Then
                    Return True
                End If
            Next i
            Return False
        End Function

        ''' <summary>複選挙区開始が予定される日を追加します。</summary>
        ''' <param name="intIndex">配列に格納するインデックスを指定します。</param>
        ''' <param name="intDate">基準となる日を取得します。</param>
        ''' <remarks></remarks>
        Public Sub SetDoubleStart(ByRef intIndex As Integer, ByRef intDate As Integer)
            ' Without the flag, the keep-the-later-date rule of the full overload applies.
            SetDoubleStart(intIndex, intDate, False)
        End Sub

        ''' <summary>複選挙区開始が予定される日を追加します。</summary>
        ''' <param name="intIndex">配列に格納するインデックスを指定します。</param>
        ''' <param name="intDate">基準となる日を取得します。</param>
        ''' <param name="isOverwrite">強制的に上書きする場合にTrueを指定します。</param>
        ''' <remarks></remarks>
        Public Sub SetDoubleStart(ByRef intIndex As Integer, ByRef intDate As Integer, ByRef isOverwrite As Boolean)
            ' Without overwrite, a date that is already set is replaced only by a later one. With
            ' 20240301 stored, 20240201 is ignored and 20240401 replaces it. Integer.MaxValue
            ' counts as unset, so the first call always stores. Passing Integer.MaxValue with
            ' overwrite True clears the date, as getVoterState does for a new-address entry.
            If Not isOverwrite Then
                If Not Me.mDoubleStart(intIndex) = Integer.MaxValue AndAlso Me.mDoubleStart(intIndex) >= intDate Then
                    Exit Sub
                End If
            End If
            Me.mDoubleStart(intIndex) = intDate
        End Sub

        ''' <summary>複選挙区日付けされる日を追加します。</summary>
        ''' <param name="intIndex">配列に格納するインデックスを指定します。</param>
        ''' <param name="intDate">基準となる日を取得します。</param>
        ''' <remarks></remarks>
        Public Sub SetDoubleDate(ByRef intIndex As Integer, ByRef intDate As Integer)
            SetDoubleDate(intIndex, intDate, False)
        End Sub

        ''' <summary>複選挙区日付けされる日を追加します。</summary>
        ''' <param name="intIndex">配列に格納するインデックスを指定します。</param>
        ''' <param name="intDate">基準となる日を取得します。</param>
        ''' <param name="isOverwrite">強制的に上書きする場合にTrueを指定します。</param>
        ''' <remarks></remarks>
        Public Sub SetDoubleDate(ByRef intIndex As Integer, ByRef intDate As Integer, ByRef isOverwrite As Boolean)
            ' This follows the same rule as SetDoubleStart: keep the later date unless the stored
            ' value is the unset Integer.MaxValue or overwrite is True.
            If Not isOverwrite Then
                If Not Me.mDoubleDate(intIndex) = Integer.MaxValue AndAlso _
                    Me.mDoubleDate(intIndex) >= intDate Then
                    Exit Sub
                End If
            End If
            Me.mDoubleDate(intIndex) = intDate
        End Sub

        ''' <summary>選挙区において参加不能であることを表します。</summary>
        ''' <param name="intIndex">配列の位置を指定します。</param>
        ''' <param name="intKind">参加が無効である理由を取得します。</param>
        ''' <param name="strText">無効である理由の名称を取得します。</param>
        ''' <remarks></remarks>
        Public Sub SetDisenabled(ByRef intIndex As Integer, ByRef intKind As PeriodKind, ByRef strText As String)
            ' The reason name is stored only while the voter still had an open period, so the
            ' first disabling change keeps its name. Reasons are written only into columns that
            ' were still open, which keeps an earlier reason elsewhere. Every column is then
            ' closed (start Integer.MaxValue, end Integer.MinValue), which getPeriodEnabled treats
            ' as empty.
            If Me.IsVoterEnabled Then
                Me.mKindName = strText
            End If
            Dim i As Integer
            For i = 0 To Me.mLength - 1
                If Me.getPeriodEnabled(intIndex, i) Then
                    Me.mKindStart(intIndex, i) = intKind
                    Me.mKindEnd(intIndex, i) = intKind
                End If
                Me.mPeriodStart(intIndex, i) = Integer.MaxValue
                Me.mPeriodEnd(intIndex, i) = Integer.MinValue
            Next i
        End Sub

        ''' <summary>選挙区において参加不能であることを表します。</summary>
        ''' <param name="intIndex">配列の位置を指定します。</param>
        ''' <param name="intWorkKind">選挙区が属する行政の種類を示します。</param>
        ''' <param name="intKind">参加が無効である理由を取得します。</param>
        ''' <remarks></remarks>
        Public Sub SetDisenabled(ByRef intIndex As Integer, ByVal intWorkKind As ElectionWorkKind, ByRef intKind As PeriodKind)
            ' This applies the same closing rule as the other overload, limited to the column for
            ' intWorkKind. An unknown work kind leaves the state untouched, and unlike the other
            ' overload no reason name is recorded.
            Dim intIndexWorkKind As Integer = getIndex(intWorkKind)
            If intIndexWorkKind <> Integer.MinValue Then
                If Me.getPeriodEnabled(intIndex, intIndexWorkKind) Then
                    Me.mKindStart(intIndex, intIndexWorkKind) = intKind
                    Me.mKindEnd(intIndex, intIndexWorkKind) = intKind
                End If
                Me.mPeriodStart(intIndex, intIndexWorkKind) = Integer.MaxValue
                Me.mPeriodEnd(intIndex, intIndexWorkKind) = Integer.MinValue
            End If
        End Sub

        ''' <summary>投票区において異動があったことを表します。</summary>
        ''' <param name="intChange">異動事由を取得します。</param>
        ''' <param name="intDate">異動日を取得します。</param>
        ''' <remarks></remarks>
        Public Sub SetMoved(ByRef intChange As ChangeCodeKind00, ByRef intDate As Integer)
            ' Entries are appended without de-duplication. The two lists stay aligned because both
            ' grow together here and nowhere else.
            Me.mCodeMoved.Add(intChange)
            Me.mDateMoved.Add(intDate)
        End Sub

        ''' <summary>選挙区において終了予定であることを表します。</summary>
        ''' <param name="intIndex">配列の位置を指定します。</param>
        ''' <param name="intPeriod">選挙区が属する行政の種類を示します。</param>
        ''' <param name="intKind">選挙人が選挙区に対して参加可能である範囲を指定します。</param>
        ''' <remarks></remarks>
        Public Sub SetPeriodEnd(ByRef intIndex As Integer, ByRef intPeriod As Integer, ByRef intKind As PeriodKind)
            SetPeriodEnd(intIndex, intPeriod, intKind, False)
        End Sub

        ''' <summary>選挙区において終了予定であることを表します。</summary>
        ''' <param name="intIndex">配列の位置を指定します。</param>
        ''' <param name="intPeriod">選挙区が属する行政の種類を示します。</param>
        ''' <param name="intKind">選挙人が選挙区に対して参加可能である範囲を指定します。</param>
        ''' <param name="isOverwrite">強制的に上書きする場合にTrueを指定します。</param>
        ''' <remarks></remarks>
        Public Sub SetPeriodEnd(ByRef intIndex As Integer, ByRef intPeriod As Integer, ByRef intKind As PeriodKind, ByRef isOverwrite As Boolean)
            ' This applies to every work-kind column of the row. Without overwrite it only pulls
            ' an end earlier: from Integer.MaxValue, a call with 20240630 sets every end to
            ' 20240630, and a later call with 20240731 changes nothing. The reason moves together
            ' with the date, so each column keeps the reason of its earliest end.
            Dim i As Integer
            For i = 0 To Me.mLength - 1
                If isOverwrite OrElse Me.mPeriodEnd(intIndex, i) > intPeriod Then
                    Me.mPeriodEnd(intIndex, i) = intPeriod
                    Me.mKindEnd(intIndex, i) = intKind
                End If
            Next
        End Sub

        ''' <summary>選挙区において終了予定であることを表します。</summary>
        ''' <param name="intIndex">配列の位置を指定します。</param>
        ''' <param name="intWorkKind">選挙区が属する行政の種類を示します。</param>
        ''' <param name="intPeriod">選挙区が属する行政の種類を示します。</param>
        ''' <param name="intKind">選挙人が選挙区に対して参加可能である範囲を指定します。</param>
        ''' <remarks></remarks>
        Public Sub SetPeriodEnd(ByRef intIndex As Integer, ByVal intWorkKind As ElectionWorkKind, ByRef intPeriod As Integer, ByRef intKind As PeriodKind)
            Me.SetPeriodEnd(intIndex, intWorkKind, intPeriod, intKind, False)
        End Sub

        ''' <summary>選挙区において終了予定であることを表します。</summary>
        ''' <param name="intIndex">配列の位置を指定します。</param>
        ''' <param name="intWorkKind">選挙区が属する行政の種類を示します。</param>
        ''' <param name="intPeriod">選挙区が属する行政の種類を示します。</param>
        ''' <param name="intKind">選挙人が選挙区に対して参加可能である範囲を指定します。</param>
        ''' <param name="isOverwrite">強制的に上書きする場合にTrueを指定します。</param>
        ''' <remarks></remarks>
        Public Sub SetPeriodEnd(ByRef intIndex As Integer, ByVal intWorkKind As ElectionWorkKind, ByRef intPeriod As Integer, ByRef intKind As PeriodKind, ByRef isOverwrite As Boolean)
            ' This is the same earliest-end rule for a single column. When getIndex returns
            ' Integer.MinValue the work kind has no column and the call does nothing.
            ' getVoterState uses this overload to end city and prefecture elections at the move
            ' date while other levels keep a later end.
            Dim i As Integer = getIndex(intWorkKind)
            If i = Integer.MinValue Then Exit Sub

            If isOverwrite OrElse Me.mPeriodEnd(intIndex, i) > intPeriod Then
                Me.mPeriodEnd(intIndex, i) = intPeriod
                Me.mKindEnd(intIndex, i) = intKind
            End If
        End Sub

        ''' <summary>選挙区において開始予定であることを表します。</summary>
        ''' <param name="intIndex">配列の位置を指定します。</param>
        ''' <param name="intPeriod">選挙区が属する行政の種類を示します。</param>
        ''' <param name="intKind">選挙人が選挙区に対して参加可能である範囲を指定します。</param>
        ''' <remarks></remarks>
        Public Sub SetPeriodStart(ByRef intIndex As Integer, ByRef intPeriod As Integer, ByRef intKind As PeriodKind)
            SetPeriodStart(intIndex, intPeriod, intKind, False)
        End Sub


        ''' <summary>選挙区において開始予定であることを表します。</summary>
        ''' <param name="intIndex">配列の位置を指定します。</param>
        ''' <param name="intPeriod">選挙区が属する行政の種類を示します。</param>
        ''' <param name="intKind">選挙人が選挙区に対して参加可能である範囲を指定します。</param>
        ''' <param name="isOverwrite">強制的に上書きする場合にTrueを指定します。</param>
        ''' <remarks></remarks>
        Public Sub SetPeriodStart(ByRef intIndex As Integer, ByRef intPeriod As Integer, ByRef intKind As PeriodKind, ByRef isOverwrite As Boolean)
            ' This mirrors SetPeriodEnd: without overwrite a start only moves later, so the latest
            ' start and its reason win. From Integer.MinValue, 20240401 is taken and a later call
            ' with 20240301 is ignored. On the INDEX_ADD row the start is Integer.MaxValue, so
            ' nothing can be later; that is why getVoterState passes overwrite True there.
            Dim i As Integer
            For i = 0 To Me.mLength - 1
                If isOverwrite OrElse Me.mPeriodStart(intIndex, i) < intPeriod Then
                    Me.mPeriodStart(intIndex, i) = intPeriod
                    Me.mKindStart(intIndex, i) = intKind
                End If
            Next
        End Sub

        ''' <summary>選挙区において開始予定であることを表します。</summary>
        ''' <param name="intIndex">配列の位置を指定します。</param>
        ''' <param name="intWorkKind">選挙区が属する行政の種類を示します。</param>
        ''' <param name="intPeriod">選挙区が属する行政の種類を示します。</param>
        ''' <param name="intKind">選挙人が選挙区に対して参加可能である範囲を指定します。</param>
        ''' <remarks></remarks>
        Public Sub SetPeriodStart(ByRef intIndex As Integer, ByVal intWorkKind As ElectionWorkKind, ByRef intPeriod As Integer, ByRef intKind As PeriodKind)
            SetPeriodStart(intIndex, intWorkKind, intPeriod, intKind, False)
        End Sub

        ''' <summary>選挙区において開始予定であることを表します。</summary>
        ''' <param name="intIndex">配列の位置を指定します。</param>
        ''' <param name="intWorkKind">選挙区が属する行政の種類を示します。</param>
        ''' <param name="intPeriod">選挙区が属する行政の種類を示します。</param>
        ''' <param name="intKind">選挙人が選挙区に対して参加可能である範囲を指定します。</param>
        ''' <param name="isOverwrite">強制的に上書きする場合にTrueを指定します。</param>
        ''' <remarks></remarks>
        Public Sub SetPeriodStart(ByRef intIndex As Integer, ByVal intWorkKind As ElectionWorkKind, ByRef intPeriod As Integer, ByRef intKind As PeriodKind, ByRef isOverwrite As Boolean)
            ' This is the same latest-start rule for a single column, and an unmapped work kind is
            ' ignored.
            Dim i As Integer = getIndex(intWorkKind)
            If i = Integer.MinValue Then Exit Sub

            If isOverwrite OrElse Me.mPeriodStart(intIndex, i) < intPeriod Then
                Me.mPeriodStart(intIndex, i) = intPeriod
                Me.mKindStart(intIndex, i) = intKind
            End If
        End Sub
        ''' <summary>クラスを初期化します。</summary>
        Public Sub New()
            ' There is one column fewer than ElectionWorkKind has values, which matches getIndex:
            ' it rejects value 0 and maps value k to column k - 1.
            Me.mLength = [Enum].GetValues(GetType(ElectionWorkKind)).Length - 1

            Me.mPeriodStart = New Integer(1, Me.mLength - 1) {}
            Me.mPeriodEnd = New Integer(1, Me.mLength - 1) {}
            Me.mKindStart = New PeriodKind(1, Me.mLength - 1) {}
            Me.mKindEnd = New PeriodKind(1, Me.mLength - 1) {}
            Me.mDoubleStart = New Integer(1) {}
            Me.mDoubleDate = New Integer(1) {}

            Dim i As Integer
            For i = 0 To 1
                For j As Integer = 0 To Me.mLength - 1
                    ' The normal row starts fully open (Integer.MinValue to Integer.MaxValue), so
                    ' a voter with no changes is eligible for every work kind. The additional row
                    ' starts empty (Integer.MaxValue to Integer.MinValue) and is opened only by
                    ' explicit overwrites.
                    Select Case i
                        Case INDEX_NORMAL
                            Me.mPeriodStart(i, j) = Integer.MinValue
                            Me.mPeriodEnd(i, j) = Integer.MaxValue
                        Case Else
                            Me.mPeriodStart(i, j) = Integer.MaxValue
                            Me.mPeriodEnd(i, j) = Integer.MinValue
                    End Select
                    Me.mKindStart(i, j) = PeriodKind.NONE
                    Me.mKindEnd(i, j) = PeriodKind.NONE
                Next
                ' Integer.MaxValue marks both double-constituency dates as unset, which is the
                ' value SetDoubleStart, SetDoubleDate, IsDoubleDate and getDateEnabledInfo test
                ' for.
                Me.mDoubleStart(i) = Integer.MaxValue
                Me.mDoubleDate(i) = Integer.MaxValue
            Next
            Me.mCodeMoved = New ArrayList
            Me.mDateMoved = New ArrayList
            Me.mKindName = String.Empty
            Me.mRestrictAccept = PeriodKind.NONE
        End Sub

        ''' <summary>選挙人が設定日に投票を行える場合にTrueを返します。</summary>
        ''' <param name="intWorkKindIndex">添え字を取得します。</param>
        ''' <param name="intDate">基準とする日付を取得します。</param>
        ''' <param name="retEnabled">投票できる場合にTrueを返します。</param>
        ''' <param name="retIsDouble">投票する選挙が複数ある場合にTrueを返します。</param>
        ''' <param name="retDisEnabledKind">条件を満たさない場合にその理由を返します。</param>
        ''' <param name="frmIndex">現在の操作を取得します。</param>
        ''' <remarks></remarks>
        Private Sub getDateEnabledInfo(ByRef intWorkKindIndex As Integer, ByRef intDate As Integer, ByRef retEnabled As Boolean, ByRef retIsDouble As Boolean, ByRef retDisEnabledKind As PeriodKind, ByRef frmIndex As Integer)
            ' Every output is reset first, so each early exit reports not enabled, not double and
            ' no reason.
            retEnabled = False
            retIsDouble = False
            retDisEnabledKind = PeriodKind.NONE

            ' A work-kind index outside 0..mLength-1, including getIndex's Integer.MinValue
            ' marker, ends the check here with the reset outputs.
            If intWorkKindIndex = Integer.MinValue OrElse _
                    intWorkKindIndex < 0 OrElse _
                    intWorkKindIndex >= Me.mLength Then Exit Sub
            ' An unset accept date (Integer.MinValue or Integer.MaxValue) is rejected unless
            ' FormIndexOperate reports the form index as a proxy-vote registration form.
            If (intDate = Integer.MinValue Or intDate = Integer.MaxValue) And Not FormIndexOperate.Is代理投票登録(frmIndex) Then Exit Sub

            Dim i As Integer
            ' The normal row is checked before the additional row, and the first row whose period
            ' contains the date ends the loop as enabled. If neither row does, the reason comes
            ' from the last failing row that had one, because the second iteration overwrites the
            ' first one's reason.
            For i = 0 To 1

                Dim pKindStart As PeriodKind = Me.mKindStart(i, intWorkKindIndex)
                Dim pKindEnd As PeriodKind = Me.mKindEnd(i, intWorkKindIndex)

                ' A closed period reports its start reason, falling back to its end reason. A date
                ' before the start reports only the start reason, and a date after the end reports
                ' only the end reason, so an open bound with NONE leaves the reason unchanged.
                If Not Me.getPeriodEnabled(i, intWorkKindIndex) Then
                    '期間内に1件以上無効な期間がある
                    If pKindStart <> PeriodKind.NONE Then
                        retDisEnabledKind = pKindStart
                    ElseIf pKindEnd <> PeriodKind.NONE Then
                        retDisEnabledKind = pKindEnd
                    End If
                ElseIf intDate < Me.mPeriodStart(i, intWorkKindIndex) Then
                    If pKindStart <> PeriodKind.NONE Then
                        retDisEnabledKind = pKindStart
                    End If
                ElseIf intDate > Me.mPeriodEnd(i, intWorkKindIndex) Then
                    If pKindEnd <> PeriodKind.NONE Then
                        retDisEnabledKind = pKindEnd
                    End If
                Else
                    retEnabled = True
                    ' Double status is judged by this row's double start. With mDoubleStart(0) =
                    ' 20240501, an accept date of 20240515 gives True; while the start is still
                    ' the unset Integer.MaxValue, the result is always False.
                    retIsDouble = intDate >= Me.mDoubleStart(i)
                    Exit For
                End If
            Next
        End Sub

        ''' <summary>行政区分から配列の添え字を求めます。</summary>
        ''' <param name="intWorkKind">行政区分を指定します。</param>
        ''' <returns>添え字を返します。該当しない場合はInteger.MinValueを返します。</returns>
        ''' <remarks>行政レベルの添え字はElectionWorkKind - １で表されます。</remarks>
        Private Function getIndex(ByRef intWorkKind As ElectionWorkKind) As Integer
            ' Work kind values act as 1-based column numbers, so value 1 maps to column 0. Value 0
            ' and anything outside the array yield Integer.MinValue, which callers test before
            ' indexing.
            If intWorkKind <> 0 Then
                Dim i As Integer = CType(intWorkKind, Integer) - 1
                If i >= 0 And i < Me.mPeriodStart.Length Then
                    Return i
                End If
            End If
            Return Integer.MinValue
        End Function

        ''' <summary>選挙区に有効期間があるかを調べます。</summary>
        ''' <param name="intIndex">選挙人異動の相対位置を指定します。</param>
        ''' <param name="intIndexWorkKind">選挙が行われる行政範囲を指定します。</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function getPeriodEnabled(ByRef intIndex As Integer, ByRef intIndexWorkKind As Integer) As Boolean
            ' The sentinel tests come before the comparison so that a closed marker always wins.
            ' Integer.MaxValue as start or Integer.MinValue as end means empty; after that, an
            ' Integer.MinValue start or an Integer.MaxValue end means open on that side. Only two
            ' real dates are compared: 20240401..20240331 is empty, while 20240401..20240401
            ' covers one day.
            Dim pStart As Integer = Me.mPeriodStart(intIndex, intIndexWorkKind)
            Dim pEnd As Integer = Me.mPeriodEnd(intIndex, intIndexWorkKind)

            If pStart = Integer.MaxValue Then Return False
            If pEnd = Integer.MinValue Then Return False
            If pStart = Integer.MinValue Then Return True
            If pEnd = Integer.MaxValue Then Return True

            Return (pStart <= pEnd)
        End Function
#End Region

    End Class
#End Region

#Region "選挙区クラス"
    ''' <summary>選挙区における選挙人の状態を保持します。</summary>
    Protected Class InfoElectionState

#Region "宣言"
        ''' <summary>選挙情報を表します。</summary>
        Public Election As ElectionData
        ''' <summary>選挙区Voter.CodeElectionに対する投票状態を表すVoteState.Codeと一致します。</summary>
        Public VoteState As VoteStateKind
        ''' <summary>選挙区Voter.CodeElectionに対する受付区分を表すAcceptKind.Codeと一致します。</summary>
        Public AcceptKind As String = String.Empty
        ''' <summary>選挙区Voter.CodeElectionに対する投票方法を表すVoteWay.Codeと一致します。</summary>
        Public AcceptWay As String = String.Empty

        ''' <summary>選挙も反映された有権者の参加可能状態を表します。</summary>
        Public ShowEnabledState As Boolean = True

        ''' <summary>
        ''' These fields hold the election's own window and reasons, using the same sentinel
        ''' conventions as InfoVoterState. The window starts open on both sides with no reason.
        ''' </summary>
        Private mPeriodStart As Integer = Integer.MinValue
        Private mPeriodEnd As Integer = Integer.MaxValue

        Private mKindStart As PeriodKind = PeriodKind.NONE
        Private mKindEnd As PeriodKind = PeriodKind.NONE

        ''' <summary>
        ''' This is the first date on which the voter reaches the voting age for this election, set
        ''' by getVoterElectionState. Integer.MinValue means no limit applies.
        ''' </summary>
        Private mReachAgeStart As Integer = Integer.MinValue

#End Region

#Region "プロパティ"

        ''' <summary>選挙の投票期間が有るかを取得します。</summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property IsElectionEnabled() As Boolean
            Get
                ' The sentinel tests run in the same order as InfoVoterState.getPeriodEnabled. The
                ' extra case keeps a reversed window enabled when its start reason is 執行日満年齢 and
                ' it has no end reason. For example, with start 20240410 (age) and end 20240409
                ' (NONE), the election still counts as enabled, yet every date fails
                ' IsDateEnabled, with the age reason before 20240410.
                If Me.mPeriodStart = Integer.MaxValue Then Return False
                If Me.mPeriodEnd = Integer.MinValue Then Return False
                If Me.mPeriodStart = Integer.MinValue Then Return True
                If Me.mPeriodEnd = Integer.MaxValue Then Return True

                If Me.mPeriodStart <= Me.mPeriodEnd Then Return True
                If Me.mKindStart = PeriodKind.執行日満年齢 And Me.mKindEnd = PeriodKind.NONE Then Return True

                Return False
            End Get
        End Property
#End Region

#Region "公開メソッド"
        ''' <summary>選挙区において投票可能であることを表します。</summary>
        ''' <param name="intDate">選挙区の状態を取得します。</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function IsDateEnabled(ByRef intDate As Integer) As Boolean
            ' This convenience overload discards the reason and passes Integer.MinValue as the
            ' form index.
            Return Me.IsDateEnabled(intDate, PeriodKind.NONE, Integer.MinValue)
        End Function

        ''' <summary>選挙区において参加可能であることを表します。</summary>
        ''' <param name="intDate">選挙区の状態を取得します。</param>
        ''' <param name="retDisEnabledKind">選挙区が無効である場合、理由を返します。</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function IsDateEnabled(ByRef intDate As Integer, ByRef retDisEnabledKind As PeriodKind, ByRef frmIndex As Integer) As Boolean

            Dim isEnabled As Boolean = False

            retDisEnabledKind = PeriodKind.NONE

            ' An unset accept date fails at once unless the form index is a proxy-vote
            ' registration form; in that case it continues to the window checks. Reasons are
            ' chosen as in InfoVoterState.getDateEnabledInfo.
            If (intDate = Integer.MinValue Or intDate = Integer.MaxValue) And Not FormIndexOperate.Is代理投票登録(frmIndex) Then Return False

            If Not Me.IsElectionEnabled Then
                'この選挙自体が無効
                If Me.mKindStart <> PeriodKind.NONE Then
                    retDisEnabledKind = Me.mKindStart
                ElseIf Me.mKindEnd <> PeriodKind.NONE Then
                    retDisEnabledKind = Me.mKindEnd
                End If
            ElseIf intDate < Me.mPeriodStart Then
                'この選挙のこの日付は無効
                If Me.mKindStart <> PeriodKind.NONE Then
                    retDisEnabledKind = Me.mKindStart
                End If
            ElseIf intDate > Me.mPeriodEnd Then
                'この選挙のこの日付は無効
                If Me.mKindEnd <> PeriodKind.NONE Then
                    retDisEnabledKind = Me.mKindEnd
                End If
            Else
                '有効
                isEnabled = True
            End If

            Return isEnabled

        End Function

        ''' <summary>選挙区において指定日付に、満年齢に達するかを求めます。</summary>
        ''' <param name="intDate">選挙区を取得します。</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function IsDateReachAge(ByRef intDate As Integer) As Boolean
            ' Integer.MinValue means no age limit and Integer.MaxValue means the age is never
            ' reached. Otherwise the voter counts as of age from the stored date on: with 20240401
            ' stored, 20240401 gives True and 20240331 gives False.
            Select Case Me.mReachAgeStart
                Case Integer.MinValue
                    Return True
                Case Integer.MaxValue
                    Return False
            End Select

            Return Me.mReachAgeStart <= intDate
        End Function

        ''' <summary>選挙区において投票できないことを表します。</summary>
        ''' <param name="intKind">投票が無効である理由を取得します。</param>
        ''' <remarks></remarks>
        Public Sub SetDisenabled(ByRef intKind As PeriodKind)
            ' Only an enabled election is closed, so the first reason sticks. Once 受付可能選挙外 is set,
            ' a later age or vote-state check cannot replace it.
            If Me.IsElectionEnabled Then
                Me.mPeriodStart = Integer.MaxValue
                Me.mPeriodEnd = Integer.MinValue

                Me.mKindStart = intKind
                Me.mKindEnd = intKind
            End If
        End Sub

        ''' <summary>選挙区において終了予定であることを表します。</summary>
        ''' <param name="intPeriod">選挙区を指定します。</param>
        ''' <param name="intKind">選挙人が選挙区に対して参加可能である範囲を指定します。</param>
        ''' <remarks></remarks>
        Public Sub SetPeriodEnd(ByRef intPeriod As Integer, ByRef intKind As PeriodKind)
            SetPeriodEnd(intPeriod, intKind, False)
        End Sub

        ''' <summary>選挙区において終了予定であることを表します。</summary>
        ''' <param name="intPeriod">選挙区を指定します。</param>
        ''' <param name="intKind">選挙人が選挙区に対して参加可能である範囲を指定します。</param>
        ''' <param name="isOverwrite">強制的に上書きする場合にTrueを指定します。</param>
        ''' <remarks></remarks>
        Public Sub SetPeriodEnd(ByRef intPeriod As Integer, ByRef intKind As PeriodKind, ByRef isOverwrite As Boolean)
            ' The earliest end wins unless overwrite is True, and the reason moves with the date.
            If isOverwrite OrElse Me.mPeriodEnd > intPeriod Then
                Me.mPeriodEnd = intPeriod
                Me.mKindEnd = intKind
            End If
        End Sub

        ''' <summary>選挙区において開始予定であることを表します。</summary>
        ''' <param name="intPeriod">選挙区を指定します。</param>
        ''' <param name="intKind">選挙人が選挙区に対して参加可能である範囲を指定します。</param>
        ''' <remarks></remarks>
        Public Sub SetPeriodStart(ByRef intPeriod As Integer, ByRef intKind As PeriodKind)
            SetPeriodStart(intPeriod, intKind, False)
        End Sub

        ''' <summary>選挙区において開始予定であることを表します。</summary>
        ''' <param name="intPeriod">選挙区を指定します。</param>
        ''' <param name="intKind">選挙人が選挙区に対して参加可能である範囲を指定します。</param>
        ''' <param name="isOverwrite">強制的に上書きする場合にTrueを指定します。</param>
        ''' <remarks></remarks>
        Public Sub SetPeriodStart(ByRef intPeriod As Integer, ByRef intKind As PeriodKind, ByRef isOverwrite As Boolean)
            ' The latest start wins unless overwrite is True, and the reason moves with the date.
            If isOverwrite OrElse Me.mPeriodStart < intPeriod Then
                Me.mPeriodStart = intPeriod
                Me.mKindStart = intKind
            End If
        End Sub

        ''' <summary>選挙区において年齢到達する日付を指定します。</summary>
        ''' <param name="intPeriod">選挙区を指定します。</param>
        Public Sub SetReachAgeStart(ByRef intPeriod As Integer)
            ' This is a plain assignment with no comparison, so the last call decides the value.
            Me.mReachAgeStart = intPeriod
        End Sub

#End Region

    End Class
#End Region

#End Region

#Region "プロパティ"
    ''' <summary>強調項目の背景色を取得・設定します。</summary>
    Public Property ThemaSubBackColor() As Color
        Get
            Return Me.mThemaSubBackColor
        End Get
        Set(ByVal value As Color)
            ' The value is stored first and then handed to the overridable hook, so a derived page
            ' can restyle its controls; the base hooks do nothing.
            Me.mThemaSubBackColor = value
            Me.OnChangeThemaSubBackColor(value)
        End Set
    End Property

    ''' <summary>強調項目の文字色を取得・設定します。</summary>
    Public Property ThemaSubForeColor() As Color
        Get
            Return Me.mThemaSubForeColor
        End Get
        Set(ByVal value As Color)
            Me.mThemaSubForeColor = value
            Me.OnChangeThemaSubForeColor(value)
        End Set
    End Property

    ''' <summary>強調項目のフォーカスの際の色を取得・設定します。</summary>
    Public Property ThemaSubFocusColor() As Color
        Get
            Return Me.mThemaSubFocusColor
        End Get
        Set(ByVal value As Color)
            Me.mThemaSubFocusColor = value
            Me.OnChangeThemaSubFocusColor(value)
        End Set
    End Property

    ''' <summary>テキストのフォーカスの際の背景色を取得・設定します。</summary>
    Public Property TextFocusBackColor() As Color
        Get
            Return Me.mTextFocusBackColor
        End Get
        Set(ByVal value As Color)
            Me.mTextFocusBackColor = value
            Me.OnChangeTextFocusBackColor(value)
        End Set
    End Property

    ''' <summary>テキストのフォーカスの際の文字色を取得・設定します。</summary>
    Public Property TextFocusForeColor() As Color
        Get
            Return Me.mTextFocusForeColor
        End Get
        Set(ByVal value As Color)
            Me.mTextFocusForeColor = value
            Me.OnChangeTextFocusForeColor(value)
        End Set
    End Property
#End Region

#Region "プロテクトメソッド"
    ''' <summary>入力された受付日を取得します。</summary>
    ''' <param name="txtAcceptDayInput">受付日の入力欄を取得します。</param>
    ''' <param name="strName">メッセージに表示する項目名を取得します。</param>
    ''' <param name="bolAskDeffer">本日以外の受付日の場合に確認する場合Trueを指定します。</param>
    ''' <returns>受付日を返します。取得できない場合はDate.MinValueを返します。</returns>
    Protected Function AcceptGetDay(ByRef txtAcceptDayInput As TextBox, ByRef strName As String, ByRef bolAskDeffer As Boolean) As Date
        ' The caller's label replaces the default 受付日 only when it is non-empty, and that label is
        ' used in every message below.
        Dim strItemName As String = "受付日"
        If strName IsNot Nothing AndAlso strName.Length > 0 Then
            strItemName = strName
        End If

        ' Each failure shows a message and returns Date.MinValue, so callers only need to test for
        ' that one value.
        If txtAcceptDayInput Is Nothing Then
            AppGlobal.Msg.Show(Me, MessageID.ACCEPTINF受付日未指定, strItemName)
            Return Date.MinValue
        End If

        Dim strDay As String = txtAcceptDayInput.Text.Trim
        If strDay.Length < 1 Then
            AppGlobal.Msg.Show(Me, MessageID.ACCEPTINF項目未入力, strItemName)
            Return Date.MinValue
        End If

        Dim datDay As Date = Date.MinValue
        ' Accepted input forms are whatever AppGlobal.Format.TryParseDate accepts.
        If Not AppGlobal.Format.TryParseDate(strDay, datDay) Then
            AppGlobal.Msg.Show(Me, MessageID.ACCEPTINF日付入力不正, strItemName)
            Return Date.MinValue
        End If

        ' The other-day confirmation is asked only when the caller requests it and the system
        ' setting is on. Today is NowDateTime with the time dropped, which is the server time when
        ' GetMasterData could read it. Declining the question also returns Date.MinValue.
        If bolAskDeffer And AppGlobal.System.AcceptShowDayAttention Then
            Dim datToday As New Date(Me.NowDateTime.Year, Me.NowDateTime.Month, Me.NowDateTime.Day)
            If datDay <> datToday Then
                If Not AppGlobal.Msg.Show(Me, MessageID.ACCEPTQUS本日外受付, strItemName) Then
                    Return Date.MinValue
                End If
            End If
        End If

        Return datDay
    End Function

    ''' <summary>選挙人が無効であっても受付できる特別な場合かを調べます。</summary>
    ''' <param name="intDisenabledKind">無効の理由を取得します。</param>
    ''' <returns>受付できる場合にTrueを返します。</returns>
    Protected Function IsVoterEnabledSpecialCase(ByRef intDisenabledKind As PeriodKind) As Boolean
        ' Only the absentee return form (不在返票) may accept a voter who moved away, lost suffrage or
        ' was removed ex officio. Every other form or reason returns False, and GetElectionEnabled
        ' then keeps the voter disabled.
        Select Case Me.FORM_ACCEPT_KIND
            Case AcceptKind.不在返票
                Select Case intDisenabledKind
                    Case PeriodKind.県外転出, PeriodKind.県内転出, PeriodKind.国外転出, PeriodKind.失権, PeriodKind.職権消除
                        Return True
                End Select
        End Select
        Return False
    End Function

    ''' <summary>テキストのフォーカスの際の背景色が変更された際に呼ばれます。</summary>
    Protected Overridable Sub OnChangeTextFocusBackColor(ByRef colFocus As Color)
    End Sub
    ''' <summary>テキストのフォーカスの際の文字色が変更された際に呼ばれます。</summary>
    Protected Overridable Sub OnChangeTextFocusForeColor(ByRef colFocus As Color)
    End Sub

    ''' <summary>画面から操作されるボタンやタイトルの背景色を設定できる。</summary>
    Protected Overridable Sub OnChangeThemaColor(ByRef colThema As Color)
    End Sub
    ''' <summary>画面から操作されるボタンやタイトルの文字色を設定できる。</summary>
    Protected Overridable Sub OnChangeThemaForeColor(ByRef colThema As Color)
    End Sub
    ''' <summary>画面から操作されるボタンやタイトルのフォーカスの際の色を設定できる。</summary>
    Protected Overridable Sub OnChangeThemaFocusColor(ByRef colThema As Color)
    End Sub
    ''' <summary>画面から操作されるボタンやタイトルの文字色を元より濃くする。</summary>
    Protected Overridable Sub OnChangeThemaForeStrongColor(ByRef colThema As Color)
    End Sub
    ''' <summary>画面から操作される強調項目の背景色を設定できる。</summary>
    Protected Overridable Sub OnChangeThemaSubBackColor(ByRef colThema As Color)
    End Sub
    ''' <summary>画面から操作される強調項目のフォーカスの際の色を設定できる。</summary>
    Protected Overridable Sub OnChangeThemaSubFocusColor(ByRef colThema As Color)
    End Sub
    ''' <summary>画面から操作される強調項目の文字色を設定できる。</summary>
    Protected Overridable Sub OnChangeThemaSubForeColor(ByRef colThema As Color)
    End Sub

#End Region

#Region "プライベートメソッド"

    ''' <summary>基準の日付より指定した月数後の日付を表す<see cref="Integer">Integer</see>型の数値を返します。</summary>
    ''' <param name="intBaseDate">基準日付の数値を取得します。</param>
    ''' <param name="intMonth">月数を取得します。</param>
    ''' <returns>計算した結果の数値を返します。</returns>
    ''' <remarks></remarks>
    Protected Function CalcAfterMonth(ByRef intBaseDate As Integer, ByRef intMonth As Integer) As Integer
        ' The unset markers pass through unchanged, so they keep meaning open or unset to callers
        ' such as getVoterState_GetEraceDate.
        If intBaseDate = Integer.MinValue Or intBaseDate = Integer.MaxValue Then Return intBaseDate

        ' The yyyyMMdd integer is split into its parts: 20240131 gives year 2024, month 1 and day
        ' 31.
        Dim intY As Integer = intBaseDate \ 10000
        Dim intM As Integer = intBaseDate \ 100 Mod 100
        Dim intD As Integer = intBaseDate Mod 100

        ' The parts are joined with the configured date separator and parsed, which validates the
        ' date before any calendar arithmetic is done.
        Dim strSep As String = AppGlobal.Format.FormatGG.DateSeparator
        Dim strDate As String = intY.ToString & strSep & intM.ToString & strSep & intD.ToString

        Dim datDate As Date = Date.MinValue
        If AppGlobal.Format.TryParseDate(strDate, datDate) Then
            ' For a month end, adding a day, then the months, then taking the day back maps it onto
            ' the target month's end. For 20240131 plus one month the steps are 2024-02-01, 2024-03-01
            ' and back to 2024-02-29, giving 20240229. Any other date just moves by whole
            ' months: 20240115 plus 3 gives 20240415.
            If datDate.Day = Date.DaysInMonth(datDate.Year, datDate.Month) Then
                datDate = datDate.AddDays(1)
                datDate = datDate.AddMonths(intMonth)
                datDate = datDate.AddDays(-1)
            Else
                datDate = datDate.AddMonths(intMonth)
            End If
            Return Me.DateToInteger(datDate)
        End If

        ' This is the fallback for a date that did not parse: months are added arithmetically and
        ' carried into the year, and the day is kept as is. For 20241131 plus 3, the month becomes
        ' 14, the carry is (14-1)\12 = 1 and the month is (14-1) Mod 12 + 1 = 2, giving 20250231.
        intM += intMonth
        Dim intYY As Integer = (intM - 1) \ 12
        intM = (intM - 1) Mod 12 + 1

        Return (intY + intYY) * 10000 + intM * 100 + intD
    End Function

    ''' <summary>Date をInteger へ変換します。</summary>
    ''' <param name="datDate">変換対象の<see cref="Date">Date</see>構造体</param>
    ''' <returns>
    ''' 変換成功時：変換後の<see cref="Integer">Integer</see>型の値
    ''' 変換失敗時：<see cref="Integer.MinValue">Integer.MinValue</see>
    ''' </returns>
    Protected Function DateToInteger(ByRef datDate As Date) As Integer
        ' Date.MinValue and Date.MaxValue map to the integer sentinels, so open bounds survive the
        ' conversion. Any other date is formatted with the yyyyMMdd pattern through
        ' AppGlobal.Format.ToGG and parsed back into the integer form that CalcAfterMonth splits.
        ' A parse failure also yields Integer.MinValue.
        If datDate = Date.MinValue Then Return [Integer].MinValue
        If datDate = Date.MaxValue Then Return [Integer].MaxValue
        Dim intRet As Integer = [Integer].MinValue
        If Not AppGlobal.Format.TryParseInteger(AppGlobal.Format.ToGG(datDate, "yyyyMMdd"), intRet) Then
            Return [Integer].MinValue
        End If
        Return intRet
    End Function

    ''' <summary>確認されている条件のとき、設定された選挙が受付可能な選挙であれば表示用の色が返されます。</summary>
    ''' <param name="isEnabled">受付時の表示においては、StateGet.ShowEnabledState</param>
    ''' <param name="intDisenabledKind">無効の理由を取得します。</param>
    ''' <param name="isRestrictAccept"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Function GetCanAcceptElectionColor(ByRef isEnabled As Boolean, ByRef intDisenabledKind As PeriodKind, ByRef isRestrictAccept As Boolean) As Color()

        ' The result starts from the enabled colours, and an enabled election keeps them whatever
        ' reason is passed.
        Dim colBack As Color = Me.VOTE_ENABLED_COLOR_BACK
        Dim colFore As Color = Me.VOTE_ENABLED_COLOR_FORE
        If Not isEnabled Then
            ' Voted and absentee-accepted states share the voted colours, and absentee delivery
            ' has its own pair. The three out-of-range reasons always use the restrict colours.
            ' Any other reason uses the restrict colours only when the caller reports restricted
            ' acceptance, otherwise the disabled colours.
            Select Case intDisenabledKind
                Case PeriodKind.期日前投票済, PeriodKind.当日投票済, PeriodKind.不在受理済
                    colBack = Me.VOTE_VOTED_COLOR_BACK
                    colFore = Me.VOTE_VOTED_COLOR_FORE
                Case PeriodKind.不在交付済
                    colBack = Me.VOTE_DELIVERED_COLOR_BACK
                    colFore = Me.VOTE_DELIVERED_COLOR_FORE
                Case PeriodKind.受付可能開票区外 _
                    , PeriodKind.受付可能端末行政区外 _
                    , PeriodKind.受付可能端末開票区外
                    colBack = Me.VOTE_DISENABLED_RESTRICT_COLOR_BACK ' 188 226 232
                    colFore = Me.VOTE_DISENABLED_RESTRICT_COLOR_FORE
                Case Else
                    If isRestrictAccept Then
                        colBack = Me.VOTE_DISENABLED_RESTRICT_COLOR_BACK ' 188 226 232
                        colFore = Me.VOTE_DISENABLED_RESTRICT_COLOR_FORE
                    Else
                        colBack = Me.VOTE_DISENABLED_COLOR_BACK
                        colFore = Me.VOTE_DISENABLED_COLOR_FORE
                    End If
            End Select
        End If

        ' Index 0 is the background colour and index 1 the foreground colour.
        Dim colRet(1) As Color
        colRet(0) = colBack
        colRet(1) = colFore
        Return colRet
    End Function

    ''' <summary>確認されている条件のとき、設定された選挙が受付可能な選挙であれば表示用のテキストが返されます。</summary>
    ''' <param name="isEnabled">受付時の表示においては、StateGet.ShowEnabledState</param>
    ''' <param name="intDisenabledKind">無効の理由を取得します。</param>
    ''' <param name="isRestrictAccept"></param>
    ''' <param name="intVoteState"></param>
    ''' <param name="isVoterEnabled"></param>
    ''' <param name="isElectionEnabled"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Function GetCanAcceptElectionText(ByRef isEnabled As Boolean, ByRef intDisenabledKind As PeriodKind, ByRef isRestrictAccept As Boolean, ByRef intVoteState As VoteStateKind, ByRef isVoterEnabled As Boolean, ByRef isElectionEnabled As Boolean) As String
        ' A recorded vote state decides the text before anything else, even for an enabled
        ' election. 返票 reads USE_ENABLED_TEXT_返票済, so a derived screen can change that label.
        Dim strText As String = String.Empty
        Select Case intVoteState
            Case VoteStateKind.期日前
                strText = ENABLED_TEXT_期日前投票済
            Case VoteStateKind.当日
                strText = ENABLED_TEXT_当日投票済
            Case VoteStateKind.交付
                strText = ENABLED_TEXT_不在交付済
            Case VoteStateKind.受理
                strText = ENABLED_TEXT_不在受理済
            Case VoteStateKind.交付無効
                strText = ENABLED_TEXT_不在交付無効
            Case VoteStateKind.受理無効
                strText = ENABLED_TEXT_不在受理無効
            Case VoteStateKind.返票
                strText = Me.USE_ENABLED_TEXT_返票済
            Case VoteStateKind.拒否
                strText = ENABLED_TEXT_拒否済
            Case VoteStateKind.保留
                strText = ENABLED_TEXT_保留中
            Case Else
                ' With no recorded state, an enabled election reads 可. A disabled one is labelled
                ' by its reason, and the out-of-range reasons give the empty restrict text.
                If isEnabled Then		'ステータスが空の時に利用できる場合
                    strText = "可"
                Else
                    Select Case intDisenabledKind
                        Case PeriodKind.期日前投票済
                            strText = ENABLED_TEXT_期日前投票済
                        Case PeriodKind.当日投票済
                            strText = ENABLED_TEXT_当日投票済
                        Case PeriodKind.不在交付済
                            strText = ENABLED_TEXT_不在交付済
                        Case PeriodKind.不在受理済
                            strText = ENABLED_TEXT_不在受理済
                        Case PeriodKind.交付無効
                            strText = ENABLED_TEXT_不在交付無効
                        Case PeriodKind.受理無効
                            strText = ENABLED_TEXT_不在受理無効
                        Case PeriodKind.返票済
                            strText = Me.USE_ENABLED_TEXT_返票済
                        Case PeriodKind.拒否済
                            strText = ENABLED_TEXT_拒否済
                        Case PeriodKind.保留中
                            strText = ENABLED_TEXT_保留中
                        Case PeriodKind.県外転出 _
                            , PeriodKind.県内転出 _
                            , PeriodKind.国外転出
                            strText = ENABLED_TEXT_転出
                        Case PeriodKind.受付可能開票区外 _
                            , PeriodKind.受付可能端末行政区外 _
                            , PeriodKind.受付可能端末開票区外
                            strText = ENABLER_TEXT_受付不可制限
                        Case Else
                            '　限定で使う場合の受付不可テキスト。。
                            If isRestrictAccept Then
                                strText = ENABLER_TEXT_受付不可制限
                            Else
                                ' For any remaining reason the text is chosen as follows.
                                ' Restricted acceptance gives the empty restrict text. If both the
                                ' voter and the election still have some period, only the date is
                                ' outside it, which gives 受付日外. Otherwise the text is 不可.
                                If isVoterEnabled And isElectionEnabled Then
                                    strText = ENABLED_TEXT_受付日外
                                Else
                                    strText = ENABLED_TEXT_受付不可
                                End If
                            End If
                    End Select
                End If
        End Select
        Return strText
    End Function


#Region "マスターデータの読み込み"
    ''' <summary>システムマスタのデータを読み込みます。</summary>
    Protected Sub GetMasterData()

        ' Without a database object nothing is loaded and FormState is left as it was.
        If AppGlobal.DB Is Nothing Then Exit Sub

        Dim ex As MessageDialogErrorException = Nothing

        ' 性別マスタの取得
        ReDim Me.Mst性別(2 - 1)
        ' The sex master is built from the constants, so no query is needed for it.
        Me.Mst性別(0) = New CodeItemInteger(SEX_NAME_M, SEX_CODE_M)
        Me.Mst性別(1) = New CodeItemInteger(SEX_NAME_F, SEX_CODE_F)

        ' The local clock is used first. For SQL Server it is replaced below by the server clock,
        ' and SaveSystemTime then marks the local moment at which the server time was read.
        Me.SaveSystemTime = DateTime.Now
        Me.NowDateTime = Me.SaveSystemTime

        Dim strSql As String = String.Empty
        Dim objDt As DataTable = Nothing
        Dim objR As DataRow
        If AppGlobal.DB.Kind = DatabaseKind.SqlServer Then

            ' The current time is read through a single-row select, with GetServerNowSql supplying
            ' the expression.
            strSql = "SELECT TOP 1 " & AppGlobal.DB.GetServerNowSql() & " AS [現在日時] FROM SENCOM;"
            Try
                objDt = AppGlobal.DB.GetDataTable(strSql)
                If objDt.Rows.Count > 0 Then
                    objR = objDt.Rows(0)
                    Me.NowDateTime = Me.GetDate(objR.Item("現在日時"))
                    Me.SaveSystemTime = Date.Now
                End If
                ' strSql is cleared after each successful query, so on a failure it still holds
                ' the failing statement, which ShowErrorBox then receives.
                strSql = String.Empty
            Catch ex3 As MessageDialogErrorException
                ex = ex3
            Catch ex4 As Exception
                ex = New ExceptionDbSelect(ex4.Message, ex4)
            Finally
                If Not objDt Is Nothing Then
                    objDt.Dispose()
                    objDt = Nothing
                End If
            End Try
        End If

        ' Each later step runs only while ex is Nothing, so the first failure stops the chain and
        ' is the one reported.
        If ex Is Nothing Then
            Try
                ' A new Constituency is created on every load. A dialog exception from GetData is
                ' kept as is; any other exception is wrapped in ExceptionCommon.
                Me.MstConstituency = New Constituency
                Me.MstConstituency.GetData(AppGlobal.DB)
            Catch ex5 As MessageDialogErrorException
                ex = ex5
            Catch ex6 As Exception
                ex = New ExceptionCommon(ex6.Message, ex6)
            End Try
        End If

        ' Every master is read as Code/Text pairs ordered by the given column. 続柄 is ordered by
        ' c_skey, and 施設 uses c_skey both as its code and as its order.
        If ex Is Nothing Then ex = Me.getMasterDataCodeItemString("投票方法マスタ", "c_key", "c_data", "c_key", Me.Mst投票方法コード, strSql)

        If ex Is Nothing Then ex = Me.getMasterDataCodeItemString("投票事由マスタ", "c_key", "c_data", "c_key", Me.Mst投票事由コード, strSql)
        ' 投票事由 entries with blank names are dropped here. regMasterCodeItem returns Nothing rather
        ' than an empty array when no entry has a name.
        If ex Is Nothing Then Me.Mst投票事由コード = Me.regMasterCodeItem(Me.Mst投票事由コード)

        If ex Is Nothing Then ex = Me.getMasterDataCodeItemString("請求区分マスタ", "c_key", "c_data", "c_key", Me.Mst請求区分コード, strSql)

        If ex Is Nothing Then ex = Me.getMasterDataCodeItemString("投票状態マスタ", "c_key", "c_data", "c_key", Me.Mst投票状態コード, strSql)

        If ex Is Nothing Then ex = Me.getMasterDataCodeItemString("入場券返送理由マスタ", "c_key", "c_data", "c_key", Me.Mst入場券返送理由コード, strSql)

        If ex Is Nothing Then ex = Me.getMasterDataCodeItemString("入場券再発行理由マスタ", "c_key", "c_data", "c_key", Me.Mst入場券再発行理由コード, strSql)

        If ex Is Nothing Then ex = Me.getMasterDataCodeItemString("不在受理結果マスタ", "c_key", "c_data", "c_key", Me.Mst不在受理結果コード, strSql)

        If ex Is Nothing Then ex = Me.getMasterDataCodeItemString("代理事由マスタ", "c_key", "c_data", "c_key", Me.Mst代理事由コード, strSql)

        If ex Is Nothing Then ex = Me.getMasterDataCodeItemString("続柄コードマスタ", "c_key", "c_data", "c_skey", Me.Mst続柄コード, strSql)

        If ex Is Nothing Then ex = Me.getMasterDataCodeItemString("町丁目マスタ", "c_key", "c_data", "c_key", Me.Mst町丁目コード, strSql)

        If ex Is Nothing Then ex = Me.getMasterDataCodeItemString("返票事由マスタ", "c_key", "c_data", "c_key", Me.Mst返票事由コード, strSql)

        If ex Is Nothing Then ex = Me.getMasterDataCodeItemString("拒否理由マスタ", "c_key", "c_data", "c_key", Me.Mst拒否理由コード, strSql)

        If ex Is Nothing Then ex = Me.getMasterDataCodeItemString("不在請求者区分マスタ", "c_key", "c_data", "c_key", Me.Mst不在請求者区分コード, strSql)

        If ex Is Nothing Then ex = Me.getMasterDataCodeItemString("不在交付方法マスタ", "c_key", "c_data", "c_key", Me.Mst不在交付方法コード, strSql)

        If ex Is Nothing Then ex = Me.getMasterDataCodeItemString("不在受理方法マスタ", "c_key", "c_data", "c_key", Me.Mst不在受理方法コード, strSql)

        If ex Is Nothing Then ex = Me.getMasterDataCodeItemString("受付区分マスタ", "c_key", "c_data", "c_key", Me.Mst受付区分コード, strSql)

        If ex Is Nothing Then ex = Me.getMasterDataCodeItemString("施設マスタ", "c_skey", "c_data", "c_skey", Me.Mst施設コード, strSql)

        ' The non-implemented election arrays start empty and are filled only when
        ' AppGlobal.System.PluralWard is on, so otherwise getVoterElectionState finds no
        ' exclusions. Entry i of the ID array pairs with entry i of the counting-district array.
        If ex Is Nothing Then
            ReDim Me.Mst非実施選挙ID(-1)
            ReDim Me.Mst非実施選挙開票区(-1)
            If AppGlobal.System.PluralWard = True Then
                strSql = "SELECT [CodeI]AS[選挙ID],[CodeS]AS[開票区コード] FROM [不可能選挙マスタ] ORDER BY [CodeI]ASC,[CodeS]ASC;"
                Try
                    objDt = AppGlobal.DB.GetDataTable(strSql)
                    If objDt.Rows.Count > 0 Then
                        ReDim Me.Mst非実施選挙ID(objDt.Rows.Count - 1)
                        ReDim Me.Mst非実施選挙開票区(objDt.Rows.Count - 1)
                        For i As Integer = 0 To objDt.Rows.Count - 1
                            objR = objDt.Rows(i)
                            Me.Mst非実施選挙ID(i) = Me.GetInteger(objR.Item("選挙ID"))
                            Me.Mst非実施選挙開票区(i) = Me.GetString(objR.Item("開票区コード"))
                        Next
                    End If
                    strSql = String.Empty
                Catch ex21 As MessageDialogErrorException
                    ex = ex21
                Catch ex22 As Exception
                    ex = New ExceptionDbSelect(ex22.Message, ex22)
                Finally
                    If Not objDt Is Nothing Then
                        objDt.Dispose()
                        objDt = Nothing
                    End If
                End Try
            End If
        End If

        ' Barcode and witness loading run only after the masters succeeded. When either returns
        ' False, ex is still Nothing, so this method shows no further message;
        ' getMasterDataWitnessName shows its own.
        Dim isLoaded As Boolean = (ex Is Nothing)
        If isLoaded Then isLoaded = Me.GetMasterDataBarcode()

        If isLoaded Then isLoaded = Me.getMasterDataWitnessName()
        ' On any failure the screen is marked INITIALIZE_ERROR and the master arrays are replaced
        ' by zero-length ones, so later code sees empty lists instead of partial data.
        ' AppGlobal.Elector is disposed as well.
        If Not isLoaded Then
            ' The error box needs both an exception and a created database connection.
            If Not ex Is Nothing AndAlso AppGlobal.DB.IsCreated Then
                Me.ShowErrorBox(AppGlobal.User, "マスターデータの取得中にエラーが発生しました。", ex, strSql)
            End If
            Me.FormState = FormAcceptStateKind.INITIALIZE_ERROR
            ReDim Me.Mst性別(-1)
            ReDim Me.Mst投票方法コード(-1)
            ReDim Me.Mst投票事由コード(-1)
            ReDim Me.Mst請求区分コード(-1)
            ReDim Me.Mst投票状態コード(-1)
            ReDim Me.Mst入場券返送理由コード(-1)
            ReDim Me.Mst入場券再発行理由コード(-1)
            ReDim Me.Mst不在受理結果コード(-1)
            ReDim Me.Mst代理事由コード(-1)
            ReDim Me.Mst続柄コード(-1)
            ReDim Me.Mst町丁目コード(-1)
            ReDim Me.Mst返票事由コード(-1)
            ReDim Me.Mst拒否理由コード(-1)
            ReDim Me.Mst不在請求者区分コード(-1)
            ReDim Me.Mst不在交付方法コード(-1)
            ReDim Me.Mst不在受理方法コード(-1)
            ReDim Me.Mst受付区分コード(-1)
            ReDim Me.Mst施設コード(-1)
            ReDim Me.Mst非実施選挙ID(-1)
            ReDim Me.Mst非実施選挙開票区(-1)
            ReDim Me.Mst立会人氏名(-1)
            ReDim Me.Mst立会人対象執行日(-1)
            ReDim Me.Mst立会人対象投票日(-1)
            AppGlobal.Elector.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' The statement is built as SELECT [code] AS [Code], [name] AS [Text] FROM view ORDER BY
    ''' [order] ASC. itmItem is ByRef, so ReDim replaces the caller's field, and an empty result
    ''' gives a zero-length array. strSql is ByRef so GetMasterData keeps the last statement. The
    ''' result is Nothing on success, a dialog exception as is, or any other exception wrapped in
    ''' ExceptionDbSelect.
    ''' </summary>
    Private Function getMasterDataCodeItemString(ByRef strViewName As String, ByRef strCodeField As String, ByRef strNameField As String, ByRef strOrderField As String, ByRef itmItem() As CodeItemString, ByRef strSql As String) As MessageDialogErrorException
        Dim ex As MessageDialogErrorException = Nothing
        strSql = "SELECT [" & strCodeField & "]AS[Code],[" & strNameField & "]AS[Text] FROM " & strViewName & " ORDER BY [" & strOrderField & "] ASC;"
        Dim objDt As DataTable = Nothing
        Try
            objDt = AppGlobal.DB.GetDataTable(strSql)
            If objDt.Rows.Count > 0 Then
                ReDim itmItem(objDt.Rows.Count - 1)
                Dim objR As DataRow
                For i As Integer = 0 To objDt.Rows.Count - 1
                    itmItem(i) = New CodeItemString
                    objR = objDt.Rows(i)
                    itmItem(i).Code = Me.GetString(objR.Item("Code"))
                    objR = objDt.Rows(i)
                    itmItem(i).Text = Me.GetString(objR.Item("Text"))
                Next
            Else
                ReDim itmItem(-1)
            End If
            strSql = String.Empty
        Catch ex1 As MessageDialogErrorException
            ex = ex1
        Catch ex2 As Exception
            ex = New ExceptionDbSelect(ex2.Message, ex2)
        Finally
            If Not objDt Is Nothing Then
                objDt.Dispose()
                objDt = Nothing
            End If
        End Try
        Return ex
    End Function

    ''' <summary>立会人情報のデータを読み込みます。</summary>
    Private Function getMasterDataWitnessName() As Boolean
        ' The default names are reset to two empty slots and the lookup day to Date.MinValue,
        ' which makes getDefaultDataWitnessName use the current day.
        Me.Def立会人氏名 = New String(1) {}
        Me.Def立会人氏名取得受付日 = Date.MinValue
        If Not Me.getDefaultDataWitnessName(Date.MinValue) Then Return False

        ' This reads every distinct execution day, witness name and vote day from the witness
        ' table joined to its election, ordered by day and then by name. The three Mst立会人 arrays
        ' are filled in parallel, with entry i taken from row i.
        Dim strSql As String = "SELECT DISTINCT e.[執行日],w.[立会人名],w.[投票日] FROM [投票立会人情報] w INNER JOIN [選挙情報] e ON w.[選挙ID]=e.[ID] ORDER BY e.[執行日]ASC,w.[立会人名]ASC;"
        Dim objDt As DataTable = Nothing
        Dim ex As MessageDialogErrorException = Nothing
        Try
            objDt = AppGlobal.DB.GetDataTable(strSql)
            If objDt.Rows.Count > 0 Then
                ReDim Me.Mst立会人氏名(objDt.Rows.Count - 1)
                ReDim Me.Mst立会人対象執行日(objDt.Rows.Count - 1)
                ReDim Me.Mst立会人対象投票日(objDt.Rows.Count - 1)
                Dim objR As DataRow
                For i As Integer = 0 To objDt.Rows.Count - 1
                    objR = objDt.Rows(i)
                    Me.Mst立会人氏名(i) = Me.GetString(objR.Item("立会人名"))
                    objR = objDt.Rows(i)
                    Me.Mst立会人対象執行日(i) = Me.GetDate(objR.Item("執行日"))
                    objR = objDt.Rows(i)
                    Me.Mst立会人対象投票日(i) = Me.GetDate(objR.Item("投票日"))
                Next
            Else
                ReDim Me.Mst立会人氏名(-1)
                ReDim Me.Mst立会人対象執行日(-1)
                ReDim Me.Mst立会人対象投票日(-1)
            End If
            strSql = String.Empty
        Catch ex1 As MessageDialogErrorException
            ex = ex1
        Catch ex2 As Exception
            ex = New ExceptionDbSelect(ex2.Message, ex2)
        Finally
            If Not objDt Is Nothing Then
                objDt.Dispose()
                objDt = Nothing
            End If
        End Try
        ' A failure is shown here and returned as False, which GetMasterData treats as a load
        ' failure.
        If Not ex Is Nothing Then
            Me.ShowErrorBox(AppGlobal.User, "マスターデータの取得中にエラーが発生しました。", ex, strSql)
        End If
        Return (ex Is Nothing)
    End Function

    ''' <summary>
    ''' This looks up the witness names already used on the target day at this terminal's place and
    ''' keeps them as defaults.
    ''' </summary>
    Private Function getDefaultDataWitnessName(ByRef datAcceptDate As Date) As Boolean

        ' The re-issue, return, ticket-return, absentee delivery and absentee return forms use no
        ' default witnesses and succeed without a query. Only 期日前, 当日, 不在 and 不在受理 go on to the
        ' lookup.
        Select Case FORM_ACCEPT_KIND
            '立会人の初期値を取得しない
            Case AcceptKind.NONE, AcceptKind.期日前再発行, AcceptKind.期日前返票, AcceptKind.期日前入場券返戻, AcceptKind.当日再発行, AcceptKind.当日返票, AcceptKind.当日入場券返戻, AcceptKind.不在交付, AcceptKind.不在返票
                Return True
            Case Else
        End Select

        Dim isLoaded As Boolean = True

        'IN 日付け
        Dim datTarget As Date = datAcceptDate
        ' Date.MinValue means no day was given. In that case the date part of NowDateTime is used,
        ' or today's local date when NowDateTime is unset too.
        If datTarget = Date.MinValue Then
            If Me.NowDateTime <> Date.MinValue Then
                datTarget = Me.NowDateTime.Date
            Else
                datTarget = Date.Today
            End If
        End If

        'モード別　抽出対象の日付・場所
        Dim strColumnDay As String = Nothing
        Dim strSearchPlace As String = Nothing
        Dim strSearchPlaceValue As String = Nothing
        Dim strSearchTime As String = Nothing
        ' Early voting and absentee acceptance match the terminal's accept place code, while
        ' election-day acceptance matches its polling district code. The early and election-day
        ' forms use the vote day and vote time columns; the absentee forms use the absentee
        ' acceptance columns.
        Select Case Me.FORM_ACCEPT_KIND
            Case AcceptKind.期日前
                strColumnDay = "[投票日]"
                strSearchPlace = "[投票場所]"
                strSearchPlaceValue = AppGlobal.Terminal.AcceptPlaceCode
                strSearchTime = "[投票処理日時]"
            Case AcceptKind.当日
                strColumnDay = "[投票日]"
                strSearchPlace = "[投票場所]"
                strSearchPlaceValue = AppGlobal.Terminal.PollsCode
                strSearchTime = "[投票処理日時]"
            Case AcceptKind.不在, AcceptKind.不在受理
                strColumnDay = "[不在受理日]"
                strSearchPlace = "[不在受理場所]"
                strSearchPlaceValue = AppGlobal.Terminal.AcceptPlaceCode
                strSearchTime = "[不在受理処理日時]"
        End Select

        ' Only non-cancelled records are considered, with at least one witness filled, on the
        ' target day and at the target place. They are ordered earliest processing time first, and
        ' TOP 1 keeps a single record.
        Dim strSql As String = "SELECT TOP 1 [投票立会人１],[投票立会人２] FROM 投票情報 WHERE [取消日時] IS NULL"
        '立会人がオールブランクはNG
        strSql += " AND NOT(([投票立会人１] IS NULL OR [投票立会人１]='')AND([投票立会人２] IS NULL OR [投票立会人２]=''))"
        ' GetSqlDayValue and GetSqlStringValue turn the day and the place code into SQL literals.
        strSql += " AND " & strColumnDay & "=" & (Me.GetSqlDayValue(datTarget))
        strSql += " AND " & strSearchPlace & "=" & (Me.GetSqlStringValue(strSearchPlaceValue))
        strSql += " ORDER BY " & strSearchTime & " ASC,[UpdateTime]ASC;"

        Dim strWitness1 As String = String.Empty
        Dim strWitness2 As String = String.Empty

        Dim ex As MessageDialogErrorException = Nothing
        Dim objDt As DataTable = Nothing

        Try

            objDt = AppGlobal.DB.GetDataTable(strSql)
            ' The loop stops at the first row that has a name. An empty result leaves both names
            ' empty, which is still a successful load.
            For i As Integer = 0 To objDt.Rows.Count - 1
                strWitness1 = Me.GetString(objDt.Rows(i).Item("投票立会人１")).Trim
                strWitness2 = Me.GetString(objDt.Rows(i).Item("投票立会人２")).Trim
                If strWitness1.Length > 0 Or strWitness2.Length > 0 Then Exit For
            Next

        Catch ex11 As MessageDialogErrorException
            ex = ex11
            isLoaded = False
        Catch ex12 As Exception
            ex = New ExceptionDbSelect(ex12.Message, ex12)
            isLoaded = False
        Finally
            If Not objDt Is Nothing Then
                objDt.Dispose()
                objDt = Nothing
            End If
        End Try
        '終了確認
        If Not isLoaded Then
            Me.ShowErrorBox(AppGlobal.User, "立会人の情報取得中にエラーが発生しました。", ex, strSql)
        End If

        ' Blank names are stored as Nothing, so callers test for Nothing rather than an empty
        ' string. Def立会人氏名取得受付日 records which day the defaults were read for.
        If isLoaded Then
            If Me.Def立会人氏名 Is Nothing Then
                ReDim Me.Def立会人氏名(1)
            End If
            Me.Def立会人氏名(0) = strWitness1
            Me.Def立会人氏名(1) = strWitness2
            Me.Def立会人氏名取得受付日 = datTarget

            For i As Integer = 0 To Me.Def立会人氏名.Length - 1
                If Me.Def立会人氏名(i).Length < 1 Then Me.Def立会人氏名(i) = Nothing
            Next

        End If

        Return isLoaded

    End Function
#End Region

    ''' <summary>選挙区が受付可能かどうかを調べます。</summary>
    ''' <param name="intDate">受付日を取得します。</param>
    ''' <param name="isUseDate">受付できることが確定している場合にTrueを指定します。</param>
    ''' <param name="staVoter">選挙人の状態を取得します。</param>
    ''' <param name="staElection">選挙区の状態を取得します。</param>
    ''' <param name="retIsDouble">選挙に対する入力が複選挙区である場合にTrueを返します。</param>
    ''' <param name="retDisenabledKind">受付できない場合に理由を返します。</param>
    ''' <param name="retRestrictAccept">受付制限により受付できない場合にTrueを返します。</param>
    ''' <returns>受付可能な場合にTrueを返します。</returns>
    ''' <remarks>実行すると<see cref="FormBasisAcceptBase.InfoElectionState.ShowEnabledState">選挙可能状態</see>が再設定されます。</remarks>
    Protected Function GetElectionEnabled(ByRef intDate As Integer, ByRef isUseDate As Boolean, ByRef staVoter As InfoVoterState, ByRef staElection As InfoElectionState, ByRef retIsDouble As Boolean, ByRef retDisenabledKind As PeriodKind, ByRef retRestrictAccept As Boolean) As Boolean

        ' The outputs are reset first, and ShowEnabledState is always overwritten with the final
        ' answer, so a later call for another date replaces the earlier display state.
        retIsDouble = False
        retDisenabledKind = PeriodKind.NONE
        retRestrictAccept = False

        ' The voter's own windows are checked first, for the election's work kind on the accept
        ' date, with Me.Index as the form index. This call also sets retIsDouble.
        Dim isEnabledVoter As Boolean = staVoter.IsDateEnabled(staElection.Election.WorkKindCode, intDate, retIsDouble, retDisenabledKind, Me.Index)

        ' A disabled voter can still pass when IsVoterEnabledSpecialCase allows the reason, which
        ' is the absentee return of a moved or removed voter.
        If Not isEnabledVoter Then
            isEnabledVoter = Me.IsVoterEnabledSpecialCase(retDisenabledKind)
        End If

        ' The election window is checked only for a voter who passed. Its reason replaces the
        ' voter's, because staElection.IsDateEnabled resets the reason to NONE first.
        If isEnabledVoter Then
            isEnabledVoter = staElection.IsDateEnabled(intDate, retDisenabledKind, Me.Index)
        End If

        ' When isUseDate is False the answer is forced to False, but whatever reason was found
        ' above is kept.
        If Not isUseDate Then
            isEnabledVoter = False
        End If

        ' A restriction marker on the voter refuses an otherwise acceptable election and sets
        ' retRestrictAccept. For example, with both windows open and RestrictAccept = 受付可能開票区外,
        ' the result is False with retRestrictAccept True and reason NONE, which the text and
        ' colour helpers show as the restrict case.
        If isEnabledVoter Then
            isEnabledVoter = Not staVoter.HasRestrictAccept
            If Not isEnabledVoter Then
                retRestrictAccept = True
            End If
        End If

        staElection.ShowEnabledState = isEnabledVoter

        Return isEnabledVoter

    End Function

    ''' <summary>有権者を検索します。</summary>
    ''' <param name="strSqlWhere">検索するselect文のwhere分を取得します。</param>
    ''' <param name="strSqlOrder">select文のorder by句にあたる文字列を取得します。</param>
    ''' <param name="isShowMessageBox">検索した結果表示をしない場合Falseを指定します。</param>
    ''' <param name="bolUseLimit">検索条件のlimit行数を指定した大きさに制限する場合Trueを指定します。</param>
    ''' <param name="intDefaultID">ロードされた結果の対象有権者を指定します。</param>
    ''' <param name="isOnlyBarcode">バーコードの場合Trueを指定します。</param>
    ''' <param name="isOnlyFamilyCode">バーコードが世帯のものである場合Trueを指定します。</param>
    ''' <param name="lngCurrentFamilyPerson">バーコードのfamilycodeが検索結果である場合、個人番号を代入します。</param>
    ''' <returns>True:成功、False:失敗</returns>
    ''' <remarks>検索処理とエラー時にダイアログを表示する処理及び例外は外部で処理してください。</remarks>
    Protected Function SearchVoterAction(ByRef strSqlWhere As String, ByRef strSqlOrder As String, ByRef isShowMessageBox As Boolean, ByRef bolUseLimit As Boolean, ByRef intDefaultID As Integer, ByRef isOnlyBarcode As Boolean, ByRef isOnlyFamilyCode As Boolean, ByRef isOnlyFamilyBarCode As Boolean, ByRef lngCurrentFamilyPerson As Long) As Boolean

        ' This runs the full overload with throwaway output variables and disposes the copied
        ' tables afterwards, for callers that need only the success flag and the display done by
        ' SearchVoterDataShow.
        Dim strSaveSqlWhere As String = String.Empty
        Dim strSaveSqlOrder As String = String.Empty
        Dim lngSavePersonNumber As Long = Long.MinValue
        Dim strSaveListKindCode As String = String.Empty
        Dim datSaveExecuteDay As Date = Date.MinValue
        Dim rowSaveVoter As DataRow = Nothing
        Dim lngSaveFamilyCode As Long = Long.MinValue
        Dim tblSaveChanges As DataTable = Nothing
        Dim tblSaveTicket As DataTable = Nothing
        Dim tblSaveVoteInfo As DataTable = Nothing
        Dim staSaveVoter As InfoVoterState = Nothing
        Dim staSaveElections() As InfoElectionState = Nothing
        Dim bolResult As Boolean = Me.SearchVoterAction(strSqlWhere, strSqlOrder, isShowMessageBox, bolUseLimit, intDefaultID, isOnlyBarcode, isOnlyFamilyCode, isOnlyFamilyBarCode, lngCurrentFamilyPerson, strSaveSqlWhere, strSaveSqlOrder, lngSavePersonNumber, strSaveListKindCode, datSaveExecuteDay, rowSaveVoter, lngSaveFamilyCode, tblSaveChanges, tblSaveTicket, tblSaveVoteInfo, staSaveVoter, staSaveElections)

        If Not tblSaveChanges Is Nothing Then
            tblSaveChanges.Dispose()
            tblSaveChanges = Nothing
        End If
        If Not tblSaveTicket Is Nothing Then
            tblSaveTicket.Dispose()
            tblSaveTicket = Nothing
        End If
        If Not tblSaveVoteInfo Is Nothing Then
            tblSaveVoteInfo.Dispose()
            tblSaveVoteInfo = Nothing
        End If
        staSaveVoter = Nothing
        staSaveElections = Nothing

        Return bolResult
    End Function

    ''' <summary>有権者を検索します。</summary>
    ''' <param name="strSqlWhere">検索するselect文のwhere分を取得します。</param>
    ''' <param name="strSqlOrder">select文のorder by句にあたる文字列を取得します。</param>
    ''' <param name="isShowMessageBox">検索した結果表示をしない場合Falseを指定します。</param>
    ''' <param name="bolUseLimit">検索条件のlimit行数を指定した大きさに制限する場合Trueを指定します。</param>
    ''' <param name="intDefaultID">ロードされた結果の対象有権者を指定します。</param>
    ''' <param name="isOnlyBarcode">バーコードの場合Trueを指定します。</param>
    ''' <param name="isOnlyFamilyCode">バーコードが世帯のものである場合Trueを指定します。</param>
    ''' <param name="lngCurrentFamilyPerson">バーコードのfamilycodeが検索結果である場合、個人番号を代入します。</param>
    ''' <param name="strSaveSqlWhere">検索するselect文のwhere分を取得します。</param>
    ''' <param name="strSaveSqlOrder">select文のorder by句にあたる文字列を取得します。</param>
    ''' <param name="lngSavePersonNumber">ロードされた結果の個人番号を返します。</param>
    ''' <param name="strSaveListKindCode">ロードされた結果の名簿種別を返します。</param>
    ''' <param name="datSaveExecuteDay">ロードされた結果の執行日を返します。</param>
    ''' <param name="rowSaveVoter">ロードされた〜選挙人のDataRowを返します。</param>
    ''' <param name="lngSaveFamilyCode">ロードされた結果の世帯コードを返します。</param>
    ''' <param name="tblSaveChanges">ロードされた結果の異動データ<see cref="DataTable">DataTable</see>を返します。</param>
    ''' <param name="tblSaveTicket">ロードされた結果の返送・再発行情報<see cref="DataTable">DataTable</see>を返します。</param>
    ''' <param name="tblSaveVoteInfo">ロードされた結果の投票情報<see cref="DataTable">DataTable</see>を返します。</param>
    ''' <param name="staSaveVoter">ロードされた結果の選挙人状態情報<see cref="FormBasisAcceptBase.InfoVoterState">選挙人状態クラス</see>を返します。</param>
    ''' <param name="staSaveElections">ロードされた結果の選挙状態<see cref="FormBasisAcceptBase.InfoElectionState">選挙状態クラス</see>配列を返します。</param>
    ''' <returns>True:成功、False:失敗</returns>
    Protected Function SearchVoterAction(ByRef strSqlWhere As String, ByRef strSqlOrder As String, ByRef isShowMessageBox As Boolean, ByRef bolUseLimit As Boolean, ByRef intDefaultID As Integer, ByRef isOnlyBarcode As Boolean, ByRef isOnlyFamilyCode As Boolean, ByRef isOnlyFamilyBarCode As Boolean, ByRef lngCurrentFamilyPerson As Long, ByRef strSaveSqlWhere As String, ByRef strSaveSqlOrder As String, ByRef lngSavePersonNumber As Long, ByRef strSaveListKindCode As String, ByRef datSaveExecuteDay As Date, ByRef rowSaveVoter As DataRow, ByRef lngSaveFamilyCode As Long, ByRef tblSaveChanges As DataTable, ByRef tblSaveTicket As DataTable, ByRef tblSaveVoteInfo As DataTable, ByRef staSaveVoter As InfoVoterState, ByRef staSaveElections() As InfoElectionState) As Boolean

        ' The search stops with a message when the database object is missing or its connection is
        ' not created. And binds tighter than OrElse, so the test reads (DB exists AndAlso not
        ' created) OrElse DB missing.
        If Not AppGlobal.DB Is Nothing AndAlso AppGlobal.DB.IsCreated = False OrElse AppGlobal.DB Is Nothing Then
            Me.ShowErrorBox(AppGlobal.User, "データベース接続が行われていません。")
            Return False
        End If


        If Not AppGlobal.System.SystemBefore Then
            If AppGlobal.DB.GetSettingDatabaseKind <> DatabaseKind.SqlServer Then
            End If
        End If

        Dim bolResult As Boolean = True

        Dim lngPersonNumber As Long = Long.MinValue
        Dim strListKindCode As String = String.Empty
        Dim datExecuteDay As Date = Date.MinValue
        Dim lngFamilyCode As Long = Long.MinValue

        '最大抽出件数の抽出
        Dim intMax As Integer
        Dim tblVoter As DataTable

        ' 抽出データ取得SQLの取得
        intMax = Me.GetSearchPersonMax(bolUseLimit)
        Dim strSql As String = Me.GetSearchPersonSql(intMax, strSqlWhere, strSqlOrder)

        tblVoter = Nothing
        Try

            tblVoter = AppGlobal.DB.GetDataTable(strSql)

            ' 抽出データの取得
            Select Case tblVoter.Rows.Count
                Case Is > intMax
                    AppGlobal.Msg.Show(Me, MessageID.SEARCHINF抽出件数過多, intMax.ToString)
                    bolResult = False
                Case Is < 1
                    If isOnlyBarcode Then
                        AppGlobal.Msg.Show(Me, MessageID.SEARCHINF抽出なしバーコード)
                    Else
                        AppGlobal.Msg.Show(Me, MessageID.SEARCHINF抽出なし)
                    End If
                    bolResult = False
                Case 1
                    ' A single-row family lookup is refused with the single-person household
                    ' message when that row is the person in lngCurrentFamilyPerson. A value of
                    ' Long.MinValue skips this check.
                    If (isOnlyFamilyCode Or isOnlyFamilyBarCode) And lngCurrentFamilyPerson <> Long.MinValue Then
                        If Me.GetLong(tblVoter.Rows(0).Item("個人番号")) = lngCurrentFamilyPerson Then
                            AppGlobal.Msg.Show(Me, MessageID.SEARCHINF抽出なし単身世帯)
                            bolResult = False
                        End If
                    End If
            End Select
        Catch ex3 As MessageDialogErrorException
            Me.ShowErrorBox(AppGlobal.User, "有権者の検索中にエラーが発生しました。", ex3, strSql)
            bolResult = False
        Catch ex4 As Exception
            Me.ShowErrorBox(AppGlobal.User, "検索中にエラーが発生しました。", ex4, strSql)
            bolResult = False
        End Try

        Dim rowVoter As DataRow = Nothing
        If bolResult Then
            strSaveSqlWhere = strSqlWhere
            strSaveSqlOrder = strSqlOrder

            ' With several matches, the rows and the objects the selection list needs go into the
            ' session in a fixed order: rows, constituency, sex master, page, then the two family
            ' flags. The WHERE and ORDER BY are stored too unless this is a family-code search.
            ' Redirect is called with endResponse False, so this method keeps running and takes
            ' the voter from VoterDataRow, failing when that is Nothing.
            If tblVoter.Rows.Count > 1 Then
                Dim lstResult As New ArrayList
                lstResult.Add(tblVoter.Rows)
                lstResult.Add(Me.MstConstituency)
                lstResult.Add(Me.Mst性別)
                lstResult.Add(Me)
                lstResult.Add(isOnlyFamilyCode)
                lstResult.Add(isOnlyFamilyBarCode)
                Me.Session.Item(NAME_SEARCH_RESULT_DATA) = lstResult

                If Not isOnlyFamilyCode Then
                    Dim lstWhere As New ArrayList
                    lstWhere.Add(strSaveSqlWhere)
                    lstWhere.Add(strSaveSqlOrder)
                    Me.Session.Item(NAME_SEARCH_WHERE) = lstWhere
                    Me.Session.Item(NAME_SEARCH_COUNT) = False
                End If

                Me.Response.Redirect("AcceptSelectList.aspx", False)

                If Me.VoterDataRow Is Nothing Then
                    bolResult = False
                Else
                    rowVoter = Me.VoterDataRow
                End If
            Else
                rowVoter = tblVoter.Rows(0)
                ' A single match is used directly, and NAME_SEARCH_COUNT is set to True here,
                ' while the multi-row path sets it to False.
                Me.Session.Item(NAME_SEARCH_COUNT) = True
            End If
        End If


        Dim strSqlWhereKey As String = Nothing
        'Load 選挙人データのロード
        If bolResult Then
            ' 選挙人のキー取得
            lngPersonNumber = Me.GetLong(rowVoter.Item("個人番号"))
            strListKindCode = Me.GetString(rowVoter.Item("名簿区分"))
            datExecuteDay = Me.GetDate(rowVoter.Item("執行日"))
            lngFamilyCode = Me.GetLong(rowVoter.Item("世帯コード"))
            ' 異動データの取得SQLの取得
            strSqlWhereKey = "d.[個人番号]=" & lngPersonNumber.ToString
            strSqlWhereKey += " AND d.[名簿区分]='" & strListKindCode.Replace("'", "''") & "'"
            strSqlWhereKey += " AND d.[執行日]=" & Me.GetSqlDayValue(datExecuteDay)
        End If

        ' Each load runs only if the previous one succeeded. Every loader shows its own error and
        ' returns Nothing, which turns bolResult False.
        Dim tblChanges As DataTable = Nothing
        If bolResult Then
            tblChanges = Me.getVoterChangeInfo(strSqlWhereKey)
            bolResult = Not (tblChanges Is Nothing)
        End If

        Dim tblTicket As DataTable = Nothing
        If bolResult Then
            tblTicket = Me.getVoterTicketInfo(strSqlWhereKey)
            bolResult = Not (tblTicket Is Nothing)
        End If

        Dim tblVoteInfo As DataTable = Nothing
        If bolResult Then
            tblVoteInfo = Me.getVoterVoteInfo(strSqlWhereKey)
            bolResult = Not (tblVoteInfo Is Nothing)
        End If


        Dim staVoter As InfoVoterState = Nothing
        If bolResult Then
            ' The election states depend on the voter state built from the change history, so the
            ' voter state must be built first.
            staVoter = Me.getVoterState(rowVoter, tblChanges)
            bolResult = Not (staVoter Is Nothing)
        End If

        Dim staElection() As InfoElectionState = Nothing
        If bolResult Then
            staElection = Me.getVoterElectionState(rowVoter, tblVoteInfo, staVoter)
            bolResult = Not (staElection Is Nothing)
        End If

        If bolResult Then
            ' Display is delegated to the derived page. The base implementation returns False, so
            ' a page that does not override it never gets a successful search.
            bolResult = Me.SearchVoterDataShow(True, rowVoter, tblChanges, tblVoteInfo, tblTicket, staVoter, staElection, intDefaultID)
        End If

        ' 派生クラスの初期データを設定
        If bolResult Then
            ' 基準データを退避
            lngSavePersonNumber = lngPersonNumber
            strSaveListKindCode = strListKindCode
            datSaveExecuteDay = datExecuteDay
            rowSaveVoter = rowVoter
            lngSaveFamilyCode = lngFamilyCode
            tblSaveChanges = tblChanges.Clone
            For i As Integer = 0 To tblChanges.Rows.Count - 1
                tblSaveChanges.ImportRow(tblChanges.Rows(i))
            Next
            tblSaveTicket = tblTicket.Clone
            For i As Integer = 0 To tblTicket.Rows.Count - 1
                tblSaveTicket.ImportRow(tblTicket.Rows(i))
            Next
            tblSaveVoteInfo = tblVoteInfo.Clone
            For i As Integer = 0 To tblVoteInfo.Rows.Count - 1
                tblSaveVoteInfo.ImportRow(tblVoteInfo.Rows(i))
            Next
            staSaveVoter = staVoter
            staSaveElections = staElection
        End If

        ' 取得した情報有権者データのクリア
        If Not tblVoter Is Nothing Then
            tblVoter.Dispose()
            tblVoter = Nothing
        End If

        If Not tblChanges Is Nothing Then
            tblChanges.Dispose()
            tblChanges = Nothing
        End If

        If Not tblTicket Is Nothing Then
            tblTicket.Dispose()
            tblTicket = Nothing
        End If

        If Not tblVoteInfo Is Nothing Then
            tblVoteInfo.Dispose()
            tblVoteInfo = Nothing
        End If

        ' VoterDataRow is cleared after use, so the next multi-row search relies on a fresh
        ' selection.
        Me.VoterDataRow = Nothing

        Return bolResult

    End Function

    ''' <summary>受付日に設定する初期値を取得します。</summary>
    ''' <returns>受付日の初期値を返します。</returns>
    ''' <remarks></remarks>
    Protected Function GetDefaultAcceptDay() As DateTime

        ' The default is today taken from NowDateTime. When the system is set to default to the
        ' execution day and AppGlobal.Election.OnlyExecuteDay is not Date.MinValue, that day is
        ' used instead.
        Dim datDefAcceptDay As DateTime = Me.NowDateTime.Date
        If AppGlobal.System.AcceptExecuteUseDefault = True AndAlso Not AppGlobal.Election.OnlyExecuteDay = Date.MinValue Then
            datDefAcceptDay = AppGlobal.Election.OnlyExecuteDay
        End If

        Return datDefAcceptDay

    End Function

    ''' <summary>受付日の入力欄に初期値を設定します。</summary>
    ''' <param name="txtDay">受付日の入力欄を取得します。</param>
    ''' <remarks></remarks>
    Protected Sub SetDefaultAcceptDay(ByRef txtDay As TextBox)
        ' The default day is shown in the form produced by AppGlobal.Format.ToJP.
        txtDay.Text = AppGlobal.Format.ToJP(Me.GetDefaultAcceptDay)
    End Sub

    ''' <summary>選挙人の投票情報にコードの名称列を追加します。</summary>
    ''' <param name="datVoteInfo">投票情報<see cref="DataTable">Datatable</see>を返します。</param>
    ''' <param name="bolAllwaysAdd">投票所名が存在しても列を追加する場合Trueを指定します。</param>
    Protected Sub GetVoterVoteInfoSetNameColumns(ByRef datVoteInfo As DataTable, ByRef bolAllwaysAdd As Boolean)
        ' The full polling-place list is loaded once before the loop and serves as the fallback
        ' when the constituency master has no name for a code.
        Dim [consT] As New ConstituencyUser
        Dim exCommon As ExceptionCommon = Nothing
        [consT].GetAllPollsInfo(True, exCommon)
        ' There are nineteen passes, one per name column. Each pass picks the source column, the
        ' name column and the lookup kind: a code master array, accept places (isPlace) or polling
        ' districts (isPoll).
        For i As Integer = 0 To 18
            Dim strNameViewKey As String = Nothing
            Dim strNameColumn As String = Nothing
            Dim mstCodeList() As CodeItemString = Nothing
            Dim isPoll As Boolean = False
            Dim isPlace As Boolean = False

            ' This suffix is appended to every generated name column.
            Const PREFIX As String = "T"

            Select Case i
                Case 0
                    strNameViewKey = "受付区分"
                    mstCodeList = Me.Mst受付区分コード
                Case 1
                    strNameViewKey = "投票状態"
                    mstCodeList = Me.Mst投票状態コード
                Case 2
                    strNameViewKey = "投票事由"
                    mstCodeList = Me.Mst投票事由コード
                Case 3
                    strNameViewKey = "投票方法"
                    mstCodeList = Me.Mst投票方法コード
                Case 4
                    strNameViewKey = "投票場所"
                    strNameColumn = "投票投票所"
                    isPoll = True
                Case 5
                    strNameViewKey = "投票場所"
                    strNameColumn = "投票受付場所"
                    isPlace = True
                Case 6
                    strNameViewKey = "不在請求方法"
                    mstCodeList = Me.Mst請求区分コード
                Case 7
                    strNameViewKey = "不在請求者区分"
                    mstCodeList = Me.Mst不在請求者区分コード
                Case 8
                    strNameViewKey = "不在交付方法"
                    mstCodeList = Me.Mst不在交付方法コード
                Case 9
                    strNameViewKey = "不在交付場所"
                    isPlace = True
                Case 10
                    strNameViewKey = "不在受理方法"
                    mstCodeList = Me.Mst不在受理方法コード
                Case 11
                    strNameViewKey = "不在受理結果"
                    mstCodeList = Me.Mst不在受理結果コード
                Case 12
                    strNameViewKey = "不在受理場所"
                    isPlace = True
                Case 13
                    strNameViewKey = "返票事由"
                    mstCodeList = Me.Mst返票事由コード
                Case 14
                    strNameViewKey = "拒否理由"
                    mstCodeList = Me.Mst拒否理由コード
                Case 15
                    strNameViewKey = "不在施設番号"
                    mstCodeList = Me.Mst施設コード
                Case 16
                    strNameViewKey = "投票結果"
                    mstCodeList = Me.Mst不在受理結果コード
                Case 17
                    strNameViewKey = "返票受付場所"
                    strNameColumn = "返票投票所"
                    isPoll = True
                Case 18
                    strNameViewKey = "返票受付場所"
                    strNameColumn = "返票受付場所"
                    isPlace = True
            End Select
            ' The name column is the source column, or the explicit name, plus T: 受付区分 becomes
            ' 受付区分T, and pass 4 writes 投票投票所T from 投票場所. Passes 4 and 5, and passes 17 and 18,
            ' read the same code into two columns, once as a polling district and once as an
            ' accept place.
            If strNameColumn Is Nothing Then
                strNameColumn = strNameViewKey & PREFIX
            Else
                strNameColumn &= PREFIX
            End If

            ' With bolAllwaysAdd False, an existing column of that name is reused. With True, the
            ' column is always added, which expects a table that does not have it yet.
            Dim bolAddColumn As Boolean = True
            If Not bolAllwaysAdd Then
                For j As Integer = 0 To datVoteInfo.Columns.Count - 1
                    If datVoteInfo.Columns(j).ColumnName.Equals(strNameColumn) Then
                        bolAddColumn = False
                    End If
                Next
            End If
            If bolAddColumn Then
                datVoteInfo.Columns.Add(strNameColumn, Type.GetType("System.String"))
            End If

            ' Every row's name is reset to DBNull first, so a code with no match, or an empty
            ' code, ends as DBNull instead of keeping an older name.
            For j As Integer = 0 To datVoteInfo.Rows.Count - 1
                datVoteInfo.Rows(j).Item(strNameColumn) = DBNull.Value
                Dim strSelectCode As String = Me.GetString(datVoteInfo.Rows(j).Item(strNameViewKey))
                If strSelectCode.Length > 0 Then
                    If isPlace Then
                        Dim strAcceptPlace As String = Me.MstConstituency.GetAcceptName(strSelectCode).Trim
                        If strAcceptPlace.Length > 0 Then
                            datVoteInfo.Rows(j).Item(strNameColumn) = strAcceptPlace
                        Else
                            '全投票所の一覧からコードに一致する名称を探します。
                            If Array.IndexOf([consT].ArrAllPollsCode, strSelectCode) > -1 Then
                                datVoteInfo.Rows(j).Item(strNameColumn) = [consT].ArrAllPollsName(Array.IndexOf([consT].ArrAllPollsCode, strSelectCode))
                            End If
                        End If
                    ElseIf isPoll Then
                        Dim strPollsPlace As String = Me.MstConstituency.GetPollsName(strSelectCode).Trim
                        If strPollsPlace.Length > 0 Then
                            datVoteInfo.Rows(j).Item(strNameColumn) = strPollsPlace
                        Else
                            '全投票所の一覧からコードに一致する名称を探します。
                            If Array.IndexOf([consT].ArrAllPollsCode, strSelectCode) > -1 Then
                                datVoteInfo.Rows(j).Item(strNameColumn) = [consT].ArrAllPollsName(Array.IndexOf([consT].ArrAllPollsCode, strSelectCode))
                            End If
                        End If
                    ElseIf Not mstCodeList Is Nothing Then
                        ' The first exact code match wins. Pass 16 reuses the 不在受理結果 master for
                        ' the 投票結果 column.
                        For k As Integer = 0 To mstCodeList.Length - 1
                            If mstCodeList(k).Code.Equals(strSelectCode) Then
                                datVoteInfo.Rows(j).Item(strNameColumn) = mstCodeList(k).Text
                                Exit For
                            End If
                        Next
                    End If
                End If
            Next
            mstCodeList = Nothing
        Next

        ' When enabled, the 返票 label inside 投票状態T is replaced with the configured text, after all
        ' names are filled.
        If AppGlobal.System.ReplaceRetuen Then
            For j As Integer = 0 To datVoteInfo.Rows.Count - 1
                Dim strChangeVote As String = Me.GetString(datVoteInfo.Rows(j).Item("投票状態T"))
                If strChangeVote.IndexOf(ENABLED_TEXT_返票済) >= 0 Then
                    datVoteInfo.Rows(j).Item("投票状態T") = strChangeVote.Replace(ENABLED_TEXT_返票済, AppGlobal.System.ReplaceRetuenText)
                End If
            Next
        End If

    End Sub
    ''' <summary>
    ''' This hook lets a derived page show the loaded voter. The base returns False, which makes
    ''' SearchVoterAction report failure.
    ''' </summary>
    Protected Overridable Function SearchVoterDataShow(ByRef isDisposeSearch As Boolean, _
                                                       ByRef datVoter As DataRow, _
                                                       ByRef datChanges As DataTable, _
                                                       ByRef datVoterInfo As DataTable, _
                                                       ByRef datTicket As DataTable, _
                                                       ByRef staVoter As InfoVoterState, _
                                                       ByRef staElections() As InfoElectionState, _
                                                       ByRef intDefaultID As Integer) As Boolean
        Return False
    End Function

#Region "データ取得メソッド"
    ''' <summary>選挙人に対する異動情報を検索して、返します。</summary>
    ''' <param name="strSqlWhereKey">選挙人を検索するキー部分のWHERE文を指定します。</param>
    ''' <returns>該当するレコードを格納したDataTableを返します。</returns>
    ''' <remarks></remarks>
    Private Function getVoterChangeInfo(ByRef strSqlWhereKey As String) As DataTable
        ' This loads the change rows with the reason name from the master, newest change first;
        ' getVoterState_GetChangesList walks them backwards to get oldest first. The left join
        ' keeps a change whose reason is missing from the master, with null names.
        Dim strSql As String = "SELECT d.*,m.[名称],m.[短縮名],m.[抄本表記]"
        strSql += " FROM [選挙人異動情報] d LEFT OUTER JOIN [異動事由コードマスタ] m"
        strSql += " ON d.[名簿区分]=m.[名簿区分] AND d.[異動事由種別]=m.[異動事由種別] AND d.[異動事由コード]=m.[異動事由コード]"
        strSql += " WHERE " & strSqlWhereKey & " ORDER BY d.[異動日]DESC,d.[異動届出日]DESC,d.[異動処理日]DESC,m.[優先順位]ASC;"

        Dim tblChanges As DataTable = Nothing

        Dim bolResult As Boolean = True
        Try
            tblChanges = AppGlobal.DB.GetDataTable(strSql)
            ' When enabled, the article reference in the reason name is replaced with the
            ' configured text. The half-width, full-width and kanji spellings are tried in that
            ' order, and only the first one found is replaced.
            If AppGlobal.System.ReplacePenalty Then
                For i As Integer = 0 To tblChanges.Rows.Count - 1
                    Dim strPenalty As String = Me.GetString(tblChanges.Rows(i).Item("名称"))
                    If strPenalty.IndexOf("11条") >= 0 Then
                        tblChanges.Rows(i).Item("名称") = strPenalty.Replace("11条", AppGlobal.System.ReplacePenaltyText)
                    ElseIf strPenalty.IndexOf("１１条") >= 0 Then
                        tblChanges.Rows(i).Item("名称") = strPenalty.Replace("１１条", AppGlobal.System.ReplacePenaltyText)
                    ElseIf strPenalty.IndexOf("十一条") >= 0 Then
                        tblChanges.Rows(i).Item("名称") = strPenalty.Replace("十一条", AppGlobal.System.ReplacePenaltyText)
                    End If
                Next
            End If
        Catch ex3 As MessageDialogErrorException
            Me.ShowErrorBox(AppGlobal.User, "情報の検索中にエラーが発生しました。", ex3, strSql)
            bolResult = False
        Catch ex4 As Exception
            Me.ShowErrorBox(AppGlobal.User, "検索中にエラーが発生しました。", ex4, strSql)
            bolResult = False
        Finally
            ' データベース検索に失敗した場合、検索データのクリア
            If bolResult = False Then
                If Not tblChanges Is Nothing Then
                    tblChanges.Dispose()
                    tblChanges = Nothing
                End If
            End If
        End Try
        Return tblChanges
    End Function
    ''' <summary>選挙人に対する返送・再発行情報を検索して、返します。</summary>
    ''' <param name="strSqlWhereKey">選挙人を検索するキー部分のWHERE文を指定します。</param>
    ''' <returns>該当するレコードを格納したDataTableを返します。</returns>
    ''' <remarks></remarks>
    Private Function getVoterTicketInfo(ByRef strSqlWhereKey As String) As DataTable

        ' This loads the returned and reissued ticket rows with both reason names attached through
        ' left joins, oldest return first.
        Dim strSql As String = "SELECT d.*,m0.[c_data]AS[入場券返送理由T],m1.[c_data]AS[入場券再発行理由T]"
        strSql += " FROM ([入場券返送情報] d LEFT OUTER JOIN [入場券返送理由マスタ] m0 ON d.[入場券返送理由]=m0.[c_key]"
        strSql += ")LEFT OUTER JOIN [入場券再発行理由マスタ] m1 ON d.[入場券再発行理由]=m1.[c_key]"
        strSql += " WHERE " & strSqlWhereKey & " ORDER BY d.[入場券返送日]ASC,d.[問い合わせ日]ASC;"

        Dim tblTicket As DataTable = Nothing

        Dim bolResult As Boolean = True

        Try
            tblTicket = AppGlobal.DB.GetDataTable(strSql)
        Catch ex5 As MessageDialogErrorException
            Me.ShowErrorBox(AppGlobal.User, "情報の検索中にエラーが発生しました。", ex5, strSql)
            bolResult = False
        Catch ex6 As Exception
            Me.ShowErrorBox(AppGlobal.User, "検索中にエラーが発生しました。", ex6, strSql)
            bolResult = False
        Finally
            ' データベース検索に失敗した場合、検索データのクリア
            If bolResult = False Then
                If Not tblTicket Is Nothing Then
                    tblTicket.Dispose()
                    tblTicket = Nothing
                End If
            End If
        End Try
        Return tblTicket

    End Function
    ''' <summary>選挙人に対する投票情報を検索して、返します。</summary>
    ''' <param name="strSqlWhereKey">選挙人を検索するキー部分のWHERE文を指定します。</param>
    ''' <returns>該当するレコードを格納したDataTableを返します。</returns>
    ''' <remarks></remarks>
    Private Function getVoterVoteInfo(ByRef strSqlWhereKey As String) As DataTable

        ' This loads the vote rows ordered by election, latest processing ID first within an
        ' election. The name columns are then added in place with bolAllwaysAdd True.
        Dim strSql As String = "SELECT d.* FROM [投票情報] d WHERE " & strSqlWhereKey & " ORDER BY d.[選挙ID]ASC,d.[処理ID]DESC;"

        Dim tblVoteInfo As DataTable = Nothing

        Dim bolResult As Boolean = True

        Try
            tblVoteInfo = AppGlobal.DB.GetDataTable(strSql)

            Me.GetVoterVoteInfoSetNameColumns(tblVoteInfo, True)

        Catch ex6 As MessageDialogErrorException
            Me.ShowErrorBox(AppGlobal.User, "情報の検索中にエラーが発生しました。", ex6, strSql)
            bolResult = False
        Catch ex7 As Exception
            Me.ShowErrorBox(AppGlobal.User, "検索中にエラーが発生しました。", ex7, strSql)
            bolResult = False
        Finally
            ' データベース検索に失敗した場合、検索データのクリア
            If bolResult = False Then
                If Not tblVoteInfo Is Nothing Then
                    tblVoteInfo.Dispose()
                    tblVoteInfo = Nothing
                End If
            End If
        End Try
        Return tblVoteInfo
    End Function
    ''' <summary>各場合に展開できる選挙の状態を検索して、返します。</summary>
    ''' <param name="datVoter">選挙人<see cref="DataRow">DataRow</see>を取得します。</param>
    ''' <param name="datVoteInfo">投票<see cref="DataTable">DataTable</see>を取得します。</param>
    ''' <param name="staVoter">有権者クラスのインスタンスを取得します</param>
    ''' <returns>選挙クラスの<see cref="InfoElectionState">InfoElectionState</see>配列を返します。</returns>
    ''' <remarks></remarks>
    Private Function getVoterElectionState(ByRef datVoter As DataRow, ByRef datVoteInfo As DataTable, ByRef staVoter As InfoVoterState) As InfoElectionState()

        ' This builds one InfoElectionState per election of the voter's execution day and list
        ' kind. Checks run in a fixed order, each only while the election is still enabled, so the
        ' first failing check's reason is kept: non-implementation, age on the execution day, the
        ' form's default window, the age bounds, an overseas move, the accept kind and method,
        ' then the vote state.
        Dim bolresult As Boolean = True

        Dim objElectionList() As ElectionData = Nothing
        Dim returnArray() As FormBasisAcceptBase.InfoElectionState = Nothing

        Try

            Dim intTargetDay As Integer
            Dim intTargetAge As Integer
            Dim intAgeDate As Integer

            ' 選挙の状態処理を実行を始めます。
            Dim datExecuteDay As Date = Me.GetDate(datVoter.Item("執行日"))
            ' The counting district is derived from the voter's polling district so it can be
            ' matched against the non-implemented election list.
            Dim lstKind As ElectionListKind = Me.GetListKind(datVoter.Item("名簿区分"))
            objElectionList = AppGlobal.Election.GetElectionDataArray(datExecuteDay, lstKind)
            Dim strCountingCode As String = Me.MstConstituency.GetCountingCodeFromPolls(Me.GetString(datVoter.Item("投票区コード")))
            intTargetAge = Me.GetInteger(datVoter.Item("生年月日"))

            ' 正式な選挙
            Dim i As Integer
            Dim j As Integer

            ' No elections give an empty array, not Nothing, because Nothing is reserved for an
            ' error.
            If objElectionList.Length > 0 Then
                ReDim returnArray(objElectionList.Length - 1)
            Else
                ReDim returnArray(-1)
            End If

            For j = 0 To returnArray.Length - 1
                returnArray(j) = New FormBasisAcceptBase.InfoElectionState
                returnArray(j).Election = objElectionList(j)

                ' 非実施選挙の処理
                For i = 0 To Me.Mst非実施選挙ID.Length - 1
                    If objElectionList(j).ID = Me.Mst非実施選挙ID(i) _
                        AndAlso strCountingCode.Equals(Me.Mst非実施選挙開票区(i)) Then
                        returnArray(j).SetDisenabled(PeriodKind.受付可能選挙外)
                        Exit For
                    End If
                Next

                If returnArray(j).IsElectionEnabled Then
                    ' 年齢処理(生年月日による要素)
                    intAgeDate = Me.GetAge(intTargetAge, datExecuteDay.AddDays(1))
                    If intAgeDate < objElectionList(j).VotingAge Then
                        returnArray(j).SetDisenabled(PeriodKind.執行日満年齢)
                    End If
                End If

                If returnArray(j).IsElectionEnabled Then
                    getVoterElectionState_SetDefultPeriod(returnArray(j))
                End If

                If returnArray(j).IsElectionEnabled Then
                    ' 年齢処理(生年月日による要素)
                    intTargetDay = intTargetAge + objElectionList(j).VotingAge * 10000 - 1
                    '年齢到達日が執行日の翌日までの場合は執行日で計算する
                    Dim intTempDay As Integer = Me.DateToInteger(objElectionList(j).ExecuteDay)
                    If intTargetDay > intTempDay Then
                        If intTargetDay <= Me.DateToInteger(objElectionList(j).ExecuteDay.AddDays(1)) Then
                            intTargetDay = intTempDay
                        End If
                    End If
                    returnArray(j).SetReachAgeStart(intTargetDay)

                    ' Early-voting forms start the window on that day unless AcceptBefAgeBefore is
                    ' set. For form index 400 the window ends at that integer minus one unless
                    ' AcceptAftAgeAbsent is set.
                    If FormIndexOperate.Is期日前投票実施(Me.Index) AndAlso Not AppGlobal.System.AcceptBefAgeBefore Then
                        returnArray(j).SetPeriodStart(intTargetDay, PeriodKind.執行日満年齢)
                    End If
                    If Me.Index = 400 AndAlso Not AppGlobal.System.AcceptAftAgeAbsent Then
                        returnArray(j).SetPeriodEnd(intTargetDay - 1, PeriodKind.執行日満年齢)
                    End If
                End If

                ' 投票対象者を取得するときに処理の必要あり
                If returnArray(j).IsElectionEnabled Then
                    ' For a voter who moved overseas, the window ends at the earliest overseas
                    ' move date unless AcceptOversea has the bit for this election type. The 国審
                    ' bit is checked only outside form index 416, and the 国政 bit applies to
                    ' national elections. All other elections always get the end.
                    If staVoter.HasMoved(ChangeCodeKind00.国外転出) Then
                        Dim isNoProccess As Boolean = False
                        If returnArray(j).Election.KindCode = ElectionKind.国審 Then
                            If Me.Index <> 416 Then
                                isNoProccess = (AppGlobal.System.AcceptOversea And AcceptOverseaKind.国審) = AcceptOverseaKind.国審
                            End If
                        Else
                            If returnArray(j).Election.WorkKindCode = ElectionWorkKind.国政 Then
                                isNoProccess = (AppGlobal.System.AcceptOversea And AcceptOverseaKind.国政) = AcceptOverseaKind.国政
                            End If
                        End If
                        If Not isNoProccess Then
                            returnArray(j).SetPeriodEnd(staVoter.GetMoveDate(ChangeCodeKind00.国外転出), PeriodKind.国外転出)
                        End If
                    End If
                End If

                ' Only non-cancelled vote rows for this election count, and the first match
                ' supplies the state, the accept kind and the method.
                Dim datRows() As DataRow = datVoteInfo.Select("[選挙ID]=" & objElectionList(j).ID.ToString & " AND [取消日時] IS NULL")
                If datRows.Length > 0 Then
                    ' GetVoteStateKind converts the stored state code. AcceptKind and AcceptWay
                    ' keep the raw codes so they can be compared with the screen's limits below.
                    returnArray(j).VoteState = Me.GetVoteStateKind(datRows(0).Item("投票状態"))
                    returnArray(j).AcceptKind = Me.GetString(datRows(0).Item("受付区分"))
                    returnArray(j).AcceptWay = Me.GetString(datRows(0).Item("投票方法"))

                    ' The accept-kind and method limits apply only when a vote row exists, so an
                    ' election with no row escapes them. A Nothing VOTE_ENABLED_受付区分 or an empty
                    ' VOTE_ENABLED_投票方法 means no limit.
                    If returnArray(j).IsElectionEnabled AndAlso Not VOTE_ENABLED_受付区分 Is Nothing Then
                        Dim bolContains As Boolean = False
                        For k As Integer = 0 To Me.VOTE_ENABLED_受付区分.Length - 1
                            If returnArray(j).AcceptKind.Equals(Me.VOTE_ENABLED_受付区分(k)) Then
                                bolContains = True
                                Exit For
                            End If
                        Next
                        If Not bolContains Then
                            returnArray(j).SetDisenabled(PeriodKind.受付区分非該当)
                        End If
                    End If
                    If returnArray(j).IsElectionEnabled AndAlso Not String.IsNullOrEmpty(Me.VOTE_ENABLED_投票方法) Then
                        If Not returnArray(j).AcceptWay.Equals(Me.VOTE_ENABLED_投票方法) Then
                            returnArray(j).SetDisenabled(PeriodKind.投票方法不一致)
                        End If
                    End If
                End If

                ' 投票状態による処理
                If returnArray(j).IsElectionEnabled Then
                    ' Each listed state closes the election with its matching reason unless the
                    ' screen's switch for that state is True.
                    Select Case returnArray(j).VoteState
                        Case VoteStateKind.交付
                            '使用許可に含まれていない場合無効
                            If Not VOTE_ENABLED_交付 Then
                                returnArray(j).SetDisenabled(PeriodKind.不在交付済)
                            End If
                        Case VoteStateKind.受理
                            '使用許可に含まれていない場合無効
                            If Not VOTE_ENABLED_受理 Then
                                returnArray(j).SetDisenabled(PeriodKind.不在受理済)
                            End If
                        Case VoteStateKind.返票
                            '使用許可に含まれていない場合無効
                            If Not VOTE_ENABLED_返票 Then
                                returnArray(j).SetDisenabled(PeriodKind.返票済)
                            End If
                        Case VoteStateKind.保留
                            '使用許可に含まれていない場合無効
                            If Not VOTE_ENABLED_保留 Then
                                returnArray(j).SetDisenabled(PeriodKind.保留中)
                            End If
                        Case VoteStateKind.拒否
                            '使用許可に含まれていない場合無効
                            If Not VOTE_ENABLED_拒否 Then
                                returnArray(j).SetDisenabled(PeriodKind.拒否済)
                            End If
                        Case VoteStateKind.期日前
                            '使用許可に含まれていない場合無効
                            If Not VOTE_ENABLED_期日前 Then
                                returnArray(j).SetDisenabled(PeriodKind.期日前投票済)
                            End If
                        Case VoteStateKind.当日
                            '使用許可に含まれていない場合無効
                            If Not VOTE_ENABLED_当日 Then
                                returnArray(j).SetDisenabled(PeriodKind.当日投票済)
                            End If
                        Case VoteStateKind.交付無効
                            '使用許可に含まれていない場合無効
                            If Not VOTE_ENABLED_交付無効 Then
                                returnArray(j).SetDisenabled(PeriodKind.交付無効)
                            End If
                        Case VoteStateKind.受理無効
                            '使用許可に含まれていない場合無効
                            If Not VOTE_ENABLED_受理無効 Then
                                returnArray(j).SetDisenabled(PeriodKind.受理無効)
                            End If
                        Case VoteStateKind.名簿対照
                            '使用許可に含まれていない場合無効
                            If Not VOTE_ENABLED_名簿対照 Then
                                returnArray(j).SetDisenabled(PeriodKind.名簿対照済)
                            End If
                        Case VoteStateKind.NONE
                            If Not VOTE_ENABLED_NONE Then
                                If VOTE_ENABLED_交付 Then
                                    returnArray(j).SetDisenabled(PeriodKind.不在未交付)
                                ElseIf VOTE_ENABLED_名簿対照 Then
                                    returnArray(j).SetDisenabled(PeriodKind.名簿未対照)
                                Else
                                    returnArray(j).SetDisenabled(PeriodKind.その他)
                                End If
                            End If
                    End Select
                End If


            Next

        Catch ex8 As Exception
            ' Any exception is shown and the whole result becomes Nothing, which makes
            ' SearchVoterAction fail.
            Me.ShowErrorBox(AppGlobal.User, "検索中にエラーが発生しました。", ex8)
            bolresult = False
        End Try
        ' 取得した選挙人リストデータのクリア
        If Not objElectionList Is Nothing Then
            objElectionList = Nothing
        End If
        If Not bolresult Then
            returnArray = Nothing
        End If

        Return returnArray
    End Function
#Region "各場合に依存する選挙区処理"
    ''' <summary>基本的な選挙区処理が処理し終わったあと呼ばれます。</summary>
    ''' <param name="infState">選挙区クラスの<see cref="InfoElectionState">InfoElectionState.</see></param>
    Private Sub getVoterElectionState_SetDefultPeriod(ByRef infState As InfoElectionState)
        ' This narrows the election window by form type. The setters only move a start later or an
        ' end earlier, so these defaults never widen an earlier age or move limit. A Date compared
        ' with Nothing is compared with Date.MinValue, so an unset election date skips its bound.
        If FormIndexOperate.Is期日前(Me.Index) Then
            ' Early voting runs from the vote start to the day before the execution day, and no
            ' default window is set when the accept kind is NONE.
            If Me.FORM_ACCEPT_KIND <> AcceptKind.NONE Then
                If infState.Election.VoteStart <> Nothing Then
                    infState.SetPeriodStart(DateToInteger(infState.Election.VoteStart), PeriodKind.NONE)
                End If

                If infState.Election.ExecuteDay <> Nothing Then
                    infState.SetPeriodEnd(DateToInteger(infState.Election.ExecuteDay.AddDays(-1)), PeriodKind.NONE)
                End If
            End If
        ElseIf FormIndexOperate.Is当日(Me.Index) Then
            ' Election day starts on the execution day and has no end, except for the election-day
            ' return form, which also ends on that day.
            If Me.FORM_ACCEPT_KIND <> AcceptKind.NONE Then
                If infState.Election.ExecuteDay <> Nothing Then
                    infState.SetPeriodStart(DateToInteger(infState.Election.ExecuteDay), PeriodKind.NONE)
                End If

                If Me.FORM_ACCEPT_KIND = AcceptKind.当日返票 Then
                    If infState.Election.ExecuteDay <> Nothing Then
                        infState.SetPeriodEnd(DateToInteger(infState.Election.ExecuteDay), PeriodKind.NONE)
                    End If
                End If
            End If
        ElseIf Me.Index = 400 Then
            ' For form index 400 the window starts at the earlier of vote start and accept start,
            ' moved later to the delivery start if that is later, and ends the day before the
            ' execution day. With vote start 20240410, accept start 20240405 and delivery start
            ' 20240408, the start is 20240408.
            Dim startDate1 As Date = Date.MinValue
            If infState.Election.VoteStart <> Nothing And infState.Election.AcceptStart <> Nothing Then
                If infState.Election.VoteStart < infState.Election.AcceptStart Then
                    startDate1 = infState.Election.VoteStart
                Else
                    startDate1 = infState.Election.AcceptStart
                End If
            ElseIf infState.Election.VoteStart <> Nothing Then
                startDate1 = infState.Election.VoteStart
            ElseIf infState.Election.AcceptStart <> Nothing Then
                startDate1 = infState.Election.AcceptStart
            End If
            If startDate1 <> Nothing And infState.Election.DeliverStart <> Nothing Then
                If startDate1 < infState.Election.DeliverStart Then
                    startDate1 = infState.Election.DeliverStart
                End If
            End If
            If startDate1 <> Nothing Then
                infState.SetPeriodStart(DateToInteger(startDate1), PeriodKind.NONE)
            End If
            If infState.Election.ExecuteDay <> Nothing Then
                infState.SetPeriodEnd(DateToInteger(infState.Election.ExecuteDay.AddDays(-1)), PeriodKind.NONE)
            End If
        ElseIf FormIndexOperate.Is不在交付(Me.Index) Then
            ' Absentee delivery runs from the delivery start to the delivery end.
            If infState.Election.DeliverStart <> Nothing Then
                infState.SetPeriodStart(DateToInteger(infState.Election.DeliverStart), PeriodKind.NONE)
            End If
            If infState.Election.DeliverEnd <> Nothing Then
                infState.SetPeriodEnd(DateToInteger(infState.Election.DeliverEnd), PeriodKind.NONE)
            End If
        ElseIf FormIndexOperate.Is不在受理(Me.Index) Then
            ' Absentee acceptance runs from the accept start through the execution day.
            If infState.Election.AcceptStart <> Nothing Then
                infState.SetPeriodStart(DateToInteger(infState.Election.AcceptStart), PeriodKind.NONE)
            End If
            If infState.Election.ExecuteDay <> Nothing Then
                infState.SetPeriodEnd(DateToInteger(infState.Election.ExecuteDay), PeriodKind.NONE)
            End If
        ElseIf Me.Index = 430 Then
            ' Form index 430 runs from the delivery start through the execution day.
            If infState.Election.DeliverStart <> Nothing Then
                infState.SetPeriodStart(DateToInteger(infState.Election.DeliverStart), PeriodKind.NONE)
            End If
            If infState.Election.ExecuteDay <> Nothing Then
                infState.SetPeriodEnd(DateToInteger(infState.Election.ExecuteDay), PeriodKind.NONE)
            End If
        End If

    End Sub
#End Region
    ''' <summary>有権者の異動状態を検索して、返します。</summary>
    ''' <param name="datVoter">選挙人<see cref="DataRow">DataRow</see>を取得します。</param>
    ''' <param name="datChanges">異動情報<see cref="DataTable">Datatable</see>を取得します。</param>
    ''' <returns>選挙人の状態クラス<see cref="InfoVoterState">InfoVoterState</see>を返します。</returns>
    Private Function getVoterState(ByRef datVoter As DataRow, ByRef datChanges As DataTable) As InfoVoterState
        ' This builds the voter's eligibility windows from the change history, then applies the
        ' restoration and attribute rules.
        Dim bolResult As Boolean = True
        Dim datChangeList As ArrayList

        Dim strVotePollsArray() As String
        Dim returnVoter As New InfoVoterState()

        returnVoter.CodeAttribute = Me.GetString(datVoter.Item("選挙人属性"))
        returnVoter.CodePolls = Me.GetString(datVoter.Item("投票区コード"))
        strVotePollsArray = CType(Session.Item("UserVotePlaceCode"), String())
        ' A voter whose polling district is missing from the user's session list is flagged, and
        ' one inside the list is explicitly cleared.
        If Not strVotePollsArray.Contains(returnVoter.CodePolls) Then
            returnVoter.UserIDRestrictAccept = True
        Else
            returnVoter.UserIDRestrictAccept = False
        End If
        datChangeList = Me.getVoterState_GetChangesList(datChanges)
        bolResult = Not (datChangeList Is Nothing)
        ' 到達する異動項目をリストでとれるようにし、処理
        If bolResult Then

            Try
                Dim dr As DataRow
                ' Changes are applied oldest first, in the order given by
                ' getVoterState_GetChangesList. A change that ends suffrage stops the loop with
                ' Exit For, so later changes are not applied.
                For i As Integer = 0 To datChangeList.Count - 1
                    dr = CType(datChangeList.Item(i), DataRow)
                    Dim intKind As Integer = Me.GetInteger(dr.Item("異動事由種別"))
                    Dim strName As String = Me.GetString(dr.Item("名称"))
                    '異動事由種別が基本異動の場合
                    If intKind = 0 Then
                        Dim code As ChangeCodeKind00 = ChangeCode.GetChangeKind00(dr.Item("異動事由コード"))
                        Select Case code
                            ' Death, loss of nationality and declared disappearance close every
                            ' column of the normal row with 失権.
                            Case ChangeCodeKind00.死亡, ChangeCodeKind00.国籍喪失, ChangeCodeKind00.失踪宣告
                                returnVoter.SetDisenabled(InfoVoterState.INDEX_NORMAL, PeriodKind.失権, strName)
                                Exit For
                            ' An overseas move is always recorded, so HasMoved, GetMoveDate and
                            ' IsMoved see it. With overseas acceptance configured, the double
                            ' start is three months after the move and the double date is the move
                            ' date. Every level then ends at the erase date, and city and
                            ' prefecture elections end at the move date itself. Without that
                            ' setting, every level ends at the move date.
                            Case ChangeCodeKind00.国外転出
                                returnVoter.SetMoved(code, Me.GetInteger(dr.Item("異動日")))
                                If AppGlobal.System.AcceptOversea > 0 Then
                                    returnVoter.SetDoubleStart(InfoVoterState.INDEX_NORMAL, Me.getVoterState_GetDoubleDate(dr))
                                    returnVoter.SetDoubleDate(InfoVoterState.INDEX_NORMAL, Me.getVoterState_GetDateDouble(dr))
                                    Dim enumPeriodKind As PeriodKind = PeriodKind.国外転出
                                    Dim intEraceDate As Integer = Me.getVoterState_GetEraceDate(dr)
                                    ' For a move on 20240115 with ForMnthErsn off, the erase date
                                    ' is 20240515 - 1 = 20240514. Other levels end there, while
                                    ' city and prefecture elections end on 20240115.
                                    returnVoter.SetPeriodEnd(InfoVoterState.INDEX_NORMAL, intEraceDate, enumPeriodKind)

                                    Dim intChangeDate As Integer = Me.getVoterState_GetChangeDate(dr)
                                    returnVoter.SetPeriodEnd(InfoVoterState.INDEX_NORMAL, ElectionWorkKind.市政, intChangeDate, enumPeriodKind)
                                    ' The prefecture end is applied only when the move date is not
                                    ' Integer.MinValue.
                                    If Me.GetInteger(dr.Item("異動日")) <> Integer.MinValue Then
                                        returnVoter.SetPeriodEnd(InfoVoterState.INDEX_NORMAL, ElectionWorkKind.県政, intChangeDate, enumPeriodKind)
                                    End If
                                Else
                                    Dim intChangeDate As Integer = Me.getVoterState_GetChangeDate(dr)
                                    returnVoter.SetPeriodEnd(InfoVoterState.INDEX_NORMAL, intChangeDate, PeriodKind.国外転出)
                                End If
                            ' A move out of or within the prefecture is handled like the overseas
                            ' case with acceptance configured, except that only a move out of the
                            ' prefecture also ends prefecture elections.
                            Case ChangeCodeKind00.県外転出, ChangeCodeKind00.県内転出
                                returnVoter.SetMoved(code, Me.GetInteger(dr.Item("異動日")))
                                returnVoter.SetDoubleStart(InfoVoterState.INDEX_NORMAL, Me.getVoterState_GetDoubleDate(dr))
                                returnVoter.SetDoubleDate(InfoVoterState.INDEX_NORMAL, Me.getVoterState_GetDateDouble(dr))

                                Dim enumPeriodKind As PeriodKind
                                If code = ChangeCodeKind00.県外転出 Then
                                    enumPeriodKind = PeriodKind.県外転出
                                Else
                                    enumPeriodKind = PeriodKind.県内転出
                                End If
                                Dim intEraceDate As Integer = Me.getVoterState_GetEraceDate(dr)
                                returnVoter.SetPeriodEnd(InfoVoterState.INDEX_NORMAL, intEraceDate, enumPeriodKind)

                                Dim intChangeDate As Integer = Me.getVoterState_GetChangeDate(dr)
                                returnVoter.SetPeriodEnd(InfoVoterState.INDEX_NORMAL, ElectionWorkKind.市政, intChangeDate, enumPeriodKind)
                                If code = ChangeCodeKind00.県外転出 Then returnVoter.SetPeriodEnd(InfoVoterState.INDEX_NORMAL, ElectionWorkKind.県政, intChangeDate, enumPeriodKind)
                            ' Ex officio removal closes every level unless the system lets removed
                            ' voters vote. In that case only the prefecture and city columns are
                            ' closed and processing continues.
                            Case ChangeCodeKind00.職権消除
                                If Not AppGlobal.System.ErasedCanVote Then
                                    returnVoter.SetDisenabled(InfoVoterState.INDEX_NORMAL, PeriodKind.職権消除, strName)
                                    Exit For
                                Else
                                    returnVoter.SetDisenabled(InfoVoterState.INDEX_NORMAL, ElectionWorkKind.県政, PeriodKind.職権消除)
                                    returnVoter.SetDisenabled(InfoVoterState.INDEX_NORMAL, ElectionWorkKind.市政, PeriodKind.職権消除)
                                End If
                        End Select
                    End If

                    ' 異動事由種別が名簿処理の場合
                    If intKind = 1 Then
                        Select Case Me.GetListKind(dr.Item("名簿区分"))
                            Case ElectionListKind.通常
                                Dim code As ChangeCodeKind01 = ChangeCode.GetChangeKind01(dr.Item("異動事由コード"))
                                If code = ChangeCodeKind01.新住所地 Then
                                    ' A new-address entry clears any double start recorded earlier
                                    ' by forcing it back to Integer.MaxValue.
                                    returnVoter.SetDoubleStart(InfoVoterState.INDEX_NORMAL, Integer.MaxValue, True)
                                End If
                                ' A code without suffrage closes the normal row with 失権 and stops
                                ' processing.
                                If Not ChangeCode.HasSuffrage01(code) Then
                                    returnVoter.SetDisenabled(InfoVoterState.INDEX_NORMAL, PeriodKind.失権, strName)
                                    Exit For
                                End If
                            Case ElectionListKind.農業委員会
                            Case ElectionListKind.海区
                            Case ElectionListKind.財産区
                            Case ElectionListKind.土地改良区
                            Case ElectionListKind.国民投票
                                Dim code As ChangeCodeKind91 = ChangeCode.GetChangeKind91(dr.Item("異動事由コード"))
                                If code = ChangeCodeKind91.他市登録 Then
                                    returnVoter.SetDoubleStart(InfoVoterState.INDEX_NORMAL, Integer.MaxValue, True)
                                End If
                                If Not ChangeCode.HasSuffrage91(code) Then
                                    returnVoter.SetDisenabled(InfoVoterState.INDEX_NORMAL, PeriodKind.失権, strName)
                                    Exit For
                                End If
                        End Select
                    End If
                Next

                ' A re-entry restoration date opens the additional row from that date with no end,
                ' but only for a voter who is still enabled and has a recorded move. For
                ' restoration 20240601 the voter is eligible again from 20240601, even if the
                ' normal row ended earlier.
                If returnVoter.IsVoterEnabled Then
                    Dim intRestore As Integer = Me.GetInteger(datVoter.Item("再転入回復日"), Integer.MinValue)
                    If Not intRestore = Integer.MinValue And returnVoter.IsMoved Then
                        returnVoter.Restore = intRestore
                        returnVoter.SetPeriodStart(InfoVoterState.INDEX_ADD, intRestore, PeriodKind.再転入回復日指定, True)
                        returnVoter.SetPeriodEnd(InfoVoterState.INDEX_ADD, Integer.MaxValue, PeriodKind.再転入回復日指定, True)
                    End If
                End If

                If returnVoter.IsVoterEnabled Then

                    ' An empty first limit lets any attribute pass, and the second limit is
                    ' consulted only when the first is set and does not match. With limits 3 and
                    ' 4, attribute 4 passes, while attribute 2 closes the normal row with 属性不一致.
                    Dim isAttribute As Boolean = True
                    If Not String.IsNullOrEmpty(VOTE_ENABLED_選挙人属性1) Then
                        isAttribute = returnVoter.CodeAttribute.Equals(VOTE_ENABLED_選挙人属性1)
                    End If
                    If Not isAttribute And Not String.IsNullOrEmpty(VOTE_ENABLED_選挙人属性2) Then
                        isAttribute = returnVoter.CodeAttribute.Equals(VOTE_ENABLED_選挙人属性2)
                    End If
                    If Not isAttribute Then
                        returnVoter.SetDisenabled(InfoVoterState.INDEX_NORMAL, PeriodKind.属性不一致, "受付不能な選挙人属性")
                    End If
                End If

            Catch ex3 As Exception
                Me.ShowErrorBox(AppGlobal.User, "情報の確認中にエラーが発生しました。", ex3)
                bolResult = False
            End Try
        End If
        If datChangeList IsNot Nothing Then
            datChangeList.Clear()
            datChangeList = Nothing
        End If
        ' Nothing signals failure to SearchVoterAction, which then stops the search.
        If Not bolResult Then
            returnVoter = Nothing
        End If
        Return returnVoter

    End Function
#Region "有権者の引数用メソッド"
    ''' <summary>異動の適応日を取得します。</summary>
    ''' <param name="datChange">適応する異動<see cref="DataRow">DataRow</see>を取得します。</param>
    ''' <returns>異動日を返します。</returns>
    ''' <remarks></remarks>
    Private Function getVoterState_GetChangeDate(ByRef datChange As DataRow) As Integer
        Return Me.GetInteger(datChange.Item("異動日"))
    End Function
    ''' <summary>取消の異動を反映した異動情報の一覧を返します。</summary>
    ''' <param name="datChanges">異動<see cref="DataTable">Datatable</see>を取得します。</param>
    ''' <returns>処理順に並べた異動データ行の一覧を返します。</returns>
    Private Function getVoterState_GetChangesList(ByRef datChanges As DataTable) As ArrayList
        ' The newest-first table is walked backwards so the list comes out oldest first. A move
        ' cancellation removes every move already in the list and is not itself added, and an ex
        ' officio restoration likewise removes earlier removals. For example, 県外転出, 転出取消, 国外転出
        ' (oldest first) leaves only 国外転出.
        Dim lstChanges As New ArrayList
        Dim j As Integer
        Dim isHit As Boolean
        Dim drMoved As DataRow
        Dim k As Integer
        Dim isRest As Boolean
        Dim drRest As DataRow

        Try
            ' 異動項目の処理順に追加していく
            For i As Integer = datChanges.Rows.Count - 1 To 0 Step -1
                ' Only basic changes (kind 0) can cancel anything; list processing rows are always
                ' added.
                If Me.GetInteger(datChanges.Rows(i).Item("異動事由種別")) = 0 Then
                    Dim id As ChangeCodeKind00 = ChangeCode.GetChangeKind00(datChanges.Rows(i).Item("異動事由コード"))
                    If id = ChangeCodeKind00.転出取消 Then
                        '転出を取り消す処理の場合
                        '転出があった場合削除して追加しない
                        j = 0
                        ' The index advances only when nothing was removed, because RemoveAt
                        ' shifts the following entries down.
                        While j < lstChanges.Count
                            isHit = False
                            drMoved = CType(lstChanges(j), DataRow)
                            If Me.GetInteger(drMoved.Item("異動事由種別")) = 0 Then
                                Select Case ChangeCode.GetChangeKind00(drMoved.Item("異動事由コード"))
                                    Case ChangeCodeKind00.国外転出, ChangeCodeKind00.県外転出, ChangeCodeKind00.県内転出
                                        isHit = True
                                End Select
                            End If
                            If isHit Then
                                lstChanges.RemoveAt(j)
                            Else
                                j += 1
                            End If
                        End While
                    ElseIf id = ChangeCodeKind00.職権回復 Then
                        '職権消除を取り消され復活する処理の場合
                        '有れば解除
                        k = 0
                        While k < lstChanges.Count
                            isRest = False
                            drRest = CType(lstChanges(k), DataRow)
                            If Me.GetInteger(drRest.Item("異動事由種別")) = 0 Then
                                isRest = ChangeCode.GetChangeKind00(drRest.Item("異動事由コード")) = ChangeCodeKind00.職権消除
                            End If
                            If isRest Then
                                lstChanges.RemoveAt(k)
                            Else
                                k += 1
                            End If
                        End While
                    Else
                        lstChanges.Add(datChanges.Rows(i))
                    End If
                Else
                    lstChanges.Add(datChanges.Rows(i))
                End If
            Next
        Catch ex As Exception
            ' On any error the list becomes Nothing, which getVoterState treats as failure.
            Me.ShowErrorBox(AppGlobal.User, "異動情報の処理中にエラーが発生しました。", ex)
            lstChanges.Clear()
            lstChanges = Nothing
        End Try
        Return lstChanges
    End Function
    ''' <summary>複選挙区となる日付を取得します。</summary>
    ''' <param name="datChange">適応する異動<see cref="DataRow">DataRow</see>を取得します。</param>
    ''' <returns>複選挙区となる日付を返します。</returns>
    ''' <remarks></remarks>
    Private Function getVoterState_GetDoubleDate(ByRef datChange As DataRow) As Integer
        ' The double start is three months after the move: 20240115 gives 20240415, and a
        ' month-end move such as 20231130 gives 20240229.
        Return Me.CalcAfterMonth(Me.GetInteger(datChange.Item("異動日")), 3)
    End Function
    ''' <summary>複選挙区を解除する日付を取得します。</summary>
    ''' <param name="datChange">適応する異動<see cref="DataRow">DataRow</see>を取得します。</param>
    ''' <returns>複選挙区解除予定日付を返します。</returns>
    ''' <remarks></remarks>
    Private Function getVoterState_GetDateDouble(ByRef datChange As DataRow) As Integer
        Return Me.GetInteger(datChange.Item("異動日"))
    End Function
    ''' <summary>転出者が名簿から抹消される日付を取得します。</summary>
    ''' <param name="datChange">適応する異動<see cref="DataRow">DataRow</see>を取得します。</param>
    ''' <returns>抹消される日付けを返します。</returns>
    ''' <remarks></remarks>
    Private Function getVoterState_GetEraceDate(ByRef datChange As DataRow) As Integer
        ' The erase date is four months after the move, and one day earlier unless ForMnthErsn is
        ' set; the subtraction is done on the integer. For example, 20240115 gives 20240515 and
        ' then 20240514.
        Dim retInteger As Integer = CalcAfterMonth(Me.GetInteger(datChange.Item("異動日")), 4)
        If Not AppGlobal.System.ForMnthErsn AndAlso Not retInteger = Integer.MinValue Then
            retInteger -= 1
        End If

        Return retInteger
    End Function

#End Region

#End Region

#End Region

#Region "プライベートメソッド"

    ''' <summary>名称が空白の項目を除いた配列を返します。</summary>
    ''' <param name="MasterCodeItem">選択肢をセットする「CodeItemの配列（非表示も含む）」</param>
    Private Function regMasterCodeItem(ByVal MasterCodeItem() As CodeItemString) As CodeItemString()
        ' Entries whose trimmed name is not empty are copied in order, and the array grows one
        ' slot at a time. With no such entry the result is Nothing, not an empty array.
        Dim listDropDownList As CodeItemString() = Nothing
        Dim cntListIndex As Integer = 0
        For i As Integer = 0 To MasterCodeItem.Length - 1
            '空白の項目は除きます
            Select Case Trim(MasterCodeItem(i).Text)
                Case ""
                    Continue For
                Case Else
                    ReDim Preserve listDropDownList(cntListIndex)
                    listDropDownList(cntListIndex) = MasterCodeItem(i)
                    cntListIndex += 1
            End Select
        Next
        Return listDropDownList
    End Function

#End Region

#Region "パブリックメソッド<派生クラス利用>"

    ''' <summary>入力された性別が有効かどうかを調べます。</summary>
    ''' <param name="strCode">確認し得られた値、外部から初期値を取得できます。</param>
    ''' <param name="strName">確認する性別を取得します。</param>
    ''' <returns>確認の結果が有効な場合Trueを返します。</returns>
    Public Function IsInputValid(ByRef strCode As String, ByVal strName As String) As Boolean
        ' Empty or Nothing input is valid and leaves strCode as passed in. Otherwise the trimmed
        ' input must equal a code's digits or its name: 2 or 女 both set strCode to 2, and anything
        ' else returns False without touching strCode. After a failed master load Mst性別 is empty,
        ' so only empty input passes.
        Dim intResult As Integer = [Integer].MinValue
        Dim isResult As Boolean = False
        Dim Value As String = strName

        If Value Is Nothing Then Value = String.Empty
        Value = Value.Trim

        If Value.Length < 1 Then
            isResult = True
        Else
            For Each item As CodeItemInteger In Me.Mst性別
                With item
                    ' Codes are compared as strings, so 1 matches code 1 but 01 does not.
                    If Value = .Code.ToString OrElse Value = .Text Then
                        strCode = .Code.ToString
                        isResult = True
                        Exit For
                    End If
                End With
            Next
        End If

        Return isResult

    End Function

#End Region

End Class
