' Holds one terminal's settings, read from and written to the 汎用マスタ table and, for three modes, to
' the application's appSettings. Every setting field is a two-element array: slot 0 holds the
' committed value that the public getters return, and slot 1 holds the pending value that the
' public setters and the private get* loaders write. GetSetting copies slot 0 into slot 1, loads
' the matching rows into slot 1, and copies slot 1 back into slot 0 only on success. SaveSetting
' writes slot 1 through a list of set* delegates and commits it to slot 0 only on success.
' mSystemBefore, fixed at construction, decides which master IDs are read and which setters run.
Option Explicit On
Option Strict On

Imports System.Data
Imports System.Configuration
Imports System.Web

Public Class TerminalSetting
    Inherits SettingBasis

#Region "enum定数定義"

    ''' <summary>
    ''' Fallback used by SystemNameKindConfig when the SystemNameKind app setting is missing, empty
    ''' or not one of the four recognised words.
    ''' </summary>
    Public Const DEFAULT_NAME_KIND As SystemNameKindKind = SystemNameKindKind.COMPUTER

    ''' <summary>復活可能回数</summary>
    Public Enum ReactivationCountKind
        NO_lIMIT
    End Enum

#End Region

#Region "定数定義"

    'キー定数
    Private Const KEY_CHECK As String = "CheckSetting"                      '入力方法 キー
    ''' <summary>
    ''' appSettings key for the operating mode; getTerminalModeKind reads it and
    ''' saveTerminalModeKind rewrites it.
    ''' </summary>
    Private Const KEY_MODE As String = "TerminalMode"                       '動作モード キー
    ''' <summary>
    ''' appSettings key read by the shared SystemNameKindConfig getter and rewritten by its setter.
    ''' </summary>
    Private Const KEY_NAME_KIND As String = "SystemNameKind"                '端末識別方法 キー

    '値定数
    Private Const KEY_CHECK_ALWAYS As String = "ALWAYS"                     '常時チェック キー
    ''' <summary>
    ''' Value words are compared against the setting after ToUpper, so a stored "never" matches this
    ''' constant as well.
    ''' </summary>
    Private Const KEY_CHECK_NEVER As String = "NEVER"                       '常時チェックしない キー
    Private Const KEY_CHECK_FORCE As String = "FORCE"                       'チェック必須 キー
    Private Const KEY_MODE_SERVER As String = "SERVER"                      'サーバ設定 にて動作 キー
    Private Const KEY_MODE_SPECIFIC As String = "SPECIFIC"                  '端末個別設定 にて動作 キー
    ''' <summary>
    ''' Stored and matched in upper case; the setter always writes these exact constants.
    ''' </summary>
    Private Const KEY_NAME_KIND_COMPUTER As String = "COMPUTER"             '識別キー：コンピュータ名 キー
    Private Const KEY_NAME_KIND_LOGONUSER As String = "LOGONUSER"           '識別キー：ログインユーザー名 キー
    Private Const KEY_NAME_KIND_LOGONDOMAIN As String = "LOGONDOMAIN"       '識別キー：ドメイン名 キー
    Private Const KEY_NAME_KIND_SYSTEMID As String = "SYSTEMID"             '識別キー：システムID キー

#End Region

#Region "列挙定数定義"

#End Region

#Region "変数定義"

    '初期化済みフラグ
    Private mInitialzed As Boolean

    '設定端末名
    Private mComputerName As String

    '受付場所コード
    Private mAcceptPlaceCode() As String

    'プリンタ名称
    Private mPrinterName() As String

    '端末複数班運用
    Private mUseTerminalPluralWard() As Boolean

    'BA000-707N連携
    Private mBA7NCooperation() As Boolean

    '署名等なし時　(システム値:なし＝"WKU11", 100, control:checkbox, 
    'DataI　0:未チェック 1:チェック ※DataS設定なし
    'メモ：未使用だった時点の区分であるため。
    Private mPrintLabelAbsent() As Boolean

    '署名等なし時　(システム値:なし＝"WKU11", 101, control:radio, 
    'DataI　0:未指定 1:１件づつ印刷 2:代表で印刷, 
    'DataS　代表文字（先頭100文字）
    'メモ：未使用だった時点の区分であるため。
    Private mPrintOathLabelAbsent() As OathLabelKind
    ''' <summary>
    ''' DataS of the same CodeI 101 row that fills mPrintOathLabelAbsent; both are loaded and saved
    ''' together.
    ''' </summary>
    Private mPrintOathLabelRepresentName() As String

    '署名等なし時　(システム値:なし＝"WKU11", 102, control:checkbox, 
    'DataI　0:未チェック 1:チェック ※DataS設定なし
    'メモ：未使用だった時点の区分であるため。
    Private mPrintLabelAbsentS() As Boolean

    '署名等なし時　(システム値:なし＝"WKU11", 103, control:radio, 
    'DataI　0:未指定 1:１件づつ印刷 2:代表で印刷, 
    'DataS　代表文字（先頭100文字）
    'メモ：未使用だった時点の区分であるため。
    Private mPrintOathLabelAbsentS() As OathLabelKind
    ''' <summary>
    ''' DataS of the same CodeI 103 row that fills mPrintOathLabelAbsentS; loaded and saved
    ''' together.
    ''' </summary>
    Private mPrintOathLabelRepresentNameS() As String

    '署名等なし時ラベルレイアウト(システム値:なし＝"WKU11", 104, control:radio, 
    'DataS　
    'メモ：未使用だった時点の区分であるため。
    Private mLabelLayoutAbsent() As String

    'ここから未使用の区分

    '受付制限チェック(システム値:以前＝"WKU11", 110, control:radio, 
    'DataI　0:なし 1:あり, 
    'DataS　1:チェックリストチェック 2:受付制限チェック
    Private mCheckListBefore() As Boolean
    ''' <summary>
    ''' Filled from the DataS of the CodeI 110 row together with mCheckListBefore; the saver packs
    ''' both flags back into that one DataS value.
    ''' </summary>
    Private mAcceptVoteBefore() As Boolean
    ''' <summary>
    ''' DataI of the CodeI 110 row; Integer.MinValue means no value and is written to the database
    ''' as NULL.
    ''' </summary>
    Private mAcceptRestrictBefore() As Integer

    '宣誓書ラベル印刷(システム値:以前＝"WKU11", 111, control:radio, 
    'DataI　0:印刷しない 1:１件づつ印刷 2:代表者で印刷, 
    'DataS　代表文字（先頭100文字）
    Private mPrintOathLabelBefore() As OathLabelKind
    ''' <summary>
    ''' DataS of the CodeI 111 row, paired with mPrintOathLabelBefore.
    ''' </summary>
    Private mPrintOathLabelRepresentBefore() As String

    '宣誓書ラベル印刷(システム値:以前＝"WKU11", 112, control:radio, 
    'DataI　0:印刷しない 1:印刷, 
    'DataS　レイアウトコード
    Private mPrintLabelBefore() As Boolean
    ''' <summary>
    ''' DataS of the CodeI 112 row, paired with mPrintLabelBefore.
    ''' </summary>
    Private mLabelLayoutBefore() As String

    '宣誓書ラベル印刷(システム値:以前＝"WKU11", 113, control:comboBox, 
    'DataS　プリンタ名（空の時に印刷しない）
    Private mLabelPrinterName() As String

    'ここから古い構造
    '世論調査(システム値:以降＝"WKU21", 100, control:comboBox, 
    'CodeS　世論調査コード ※ＮＵＬＬの時プルダウンマスタ該当なし
    Private mPollsCode() As String

    ''' <summary>
    ''' Copied once from AppGlobal.SystemModeBefore in the constructor; it picks the WKU11/WKZ11 or
    ''' WKU21/WKZ21 IDs, the set of save delegates, and the fallback modes when appSettings has
    ''' none.
    ''' </summary>
    Private mSystemBefore As Boolean

    ''' <summary>
    ''' Decides how SystemName builds the default terminal name; it is set before the defaults are
    ''' written because propertyValuesSetDefault reads SystemName.
    ''' </summary>
    Private mSystemNameKind As SystemNameKindKind

#End Region

#Region "プロパティ定義"

    ''' <summary>端末識別文字列の決定方法【static】［r/w］　※App.configより値を取得</summary>
    Public Shared Property SystemNameKindConfig() As SystemNameKindKind
        Get
            ' Read from appSettings on every access; the value is never cached.
            Dim strKind As String
            strKind = ConfigurationManager.AppSettings(KEY_NAME_KIND)
            If Not String.IsNullOrEmpty(strKind) Then
                ' Matching is case-insensitive; for example "logonUser" becomes "LOGONUSER" and
                ' maps to SystemNameKindKind.LOGONUSER.
                Select Case strKind.ToUpper
                    Case KEY_NAME_KIND_COMPUTER
                        Return SystemNameKindKind.COMPUTER
                    Case KEY_NAME_KIND_LOGONUSER
                        Return SystemNameKindKind.LOGONUSER
                    Case KEY_NAME_KIND_LOGONDOMAIN
                        Return SystemNameKindKind.LOGONDOMAIN
                    Case KEY_NAME_KIND_SYSTEMID
                        Return SystemNameKindKind.SYSTEMID
                End Select
            End If
            ' Reached for a missing, empty or unrecognised setting, so the getter always returns
            ' one of the four kinds.
            Return DEFAULT_NAME_KIND
        End Get
        Set(ByVal value As SystemNameKindKind)
            ' A value outside the four known kinds leaves strKind empty, and that empty string is
            ' written; the getter then reads it back as DEFAULT_NAME_KIND.
            Dim strKind As String = String.Empty
            Select Case value
                Case SystemNameKindKind.COMPUTER
                    strKind = KEY_NAME_KIND_COMPUTER
                Case SystemNameKindKind.LOGONUSER
                    strKind = KEY_NAME_KIND_LOGONUSER
                Case SystemNameKindKind.LOGONDOMAIN
                    strKind = KEY_NAME_KIND_LOGONDOMAIN
                Case SystemNameKindKind.SYSTEMID
                    strKind = KEY_NAME_KIND_SYSTEMID
            End Select

            Dim objConfig As Configuration = Nothing
            ' If the exe configuration cannot be opened, the setter returns without saving and
            ' without raising, unlike saveCheckSettingKind and saveTerminalModeKind, which throw.
            Try
                objConfig = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None)
            Catch ex As Exception
                Return
            End Try
            ' The old entry is removed first, so Add writes a single fresh value for the key
            ' instead of meeting an existing entry.
            objConfig.AppSettings.Settings.Remove(KEY_NAME_KIND)
            objConfig.AppSettings.Settings.Add(KEY_NAME_KIND, strKind)
            objConfig.Save(ConfigurationSaveMode.Modified)
            ' Drops the cached appSettings section, so the next ConfigurationManager.AppSettings
            ' read returns the value just saved; instances already built keep their own
            ' mSystemNameKind.
            ConfigurationManager.RefreshSection("appSettings")
        End Set
    End Property

    ''' <summary>コンストラクタ（App.configの端末識別方法にて）</summary>
    Public Sub New()
        ' Reads the configured kind at construction time; later changes to the setting do not
        ' affect this instance.
        Me.New(SystemNameKindConfig)
    End Sub

    ''' <summary>コンストラクタ</summary>
    ''' <param name="intSystemName">端末識別文字列の決定方法</param>
    Public Sub New(ByVal intSystemName As SystemNameKindKind)
        ' Must be assigned before propertyValuesSetDefault, which evaluates SystemName to seed
        ' mComputerName.
        mSystemNameKind = intSystemName
        mSystemBefore = AppGlobal.SystemModeBefore
        ' Creates the two-slot arrays; propertyValuesSetDefault indexes them, so this call has to
        ' come first.
        Me.propertyValuesInitialize()
        ' Stays False until GetSetting finds at least one row.
        mInitialzed = False
        ' Writes defaults into slot 0 and mirrors them into slot 1, so both slots start out equal.
        Me.propertyValuesSetDefault()
    End Sub

    ''' <summary>設定時の、システムID文字列</summary>
    Public ReadOnly Property SystemName() As String
        Get
            ' Evaluated on every access, so the result can change between calls, for example when
            ' the logged-in user changes under SYSTEMID.
            Select Case mSystemNameKind
                Case SystemNameKindKind.LOGONUSER
                    Return Environment.UserName
                Case SystemNameKindKind.LOGONDOMAIN
                    Return Environment.UserDomainName
                Case SystemNameKindKind.SYSTEMID
                    ' With no logged-in user the name is an empty string, and the default
                    ' GetSetting and SaveSetting overloads then use that empty name.
                    If AppGlobal.User IsNot Nothing Then
                        Return AppGlobal.User.UserID
                    Else
                        Return String.Empty
                    End If
                Case Else
                    ' Covers COMPUTER and any other kind; it returns the REMOTE_ADDR of the
                    ' current HTTP request, so it needs an active HttpContext.Current, also during
                    ' construction.
                    Return HttpContext.Current.Request.ServerVariables("REMOTE_ADDR")
            End Select
        End Get
    End Property

    ''' <summary>端末識別文字列の決定方法</summary>
    ''' <remarks></remarks>
    Public Property SystemNameKind() As SystemNameKindKind
        Get
            Return mSystemNameKind
        End Get
        Set(ByVal value As SystemNameKindKind)
            ' Changing the kind does not update mComputerName; only later calls to the default
            ' GetSetting and SaveSetting overloads pick up the new SystemName.
            mSystemNameKind = value
        End Set
    End Property

    ''' <summary>設定端末名</summary>
    Public ReadOnly Property ComputerName() As String
        Get
            ' Set to SystemName at construction and replaced with the name passed to the last
            ' GetSetting that did not fail.
            Return mComputerName
        End Get
    End Property

    ''' <summary>入力方法の設定</summary>
    Public Property CheckSetting() As CheckSettingKind
        Get
            ' Reads appSettings on every access; there is no per-instance copy and nothing is
            ' stored in the database.
            Return getCheckSettingKind()
        End Get
        Set(ByVal value As CheckSettingKind)
            ' Written straight to the exe configuration file, outside the slot 0/slot 1 commit
            ' cycle used by the database-backed properties.
            saveCheckSettingKind(value)
        End Set
    End Property

    ''' <summary>動作モードの設定</summary>
    Public Property ModeKind() As TerminalModeKind
        Get
            ' Like CheckSetting, read from appSettings on every access, with a fallback that
            ' depends on mSystemBefore.
            Return getTerminalModeKind()
        End Get
        Set(ByVal value As TerminalModeKind)
            saveTerminalModeKind(value)
        End Set
    End Property

    ''' <summary>初期化済みフラグ</summary>
    Public ReadOnly Property Initialzed() As Boolean
        Get
            ' After a successful GetSetting this is True whenever the query returned any row,
            ' including rows that only belong to the shared terminal entry.
            Return mInitialzed
        End Get
    End Property

    ''' <summary>受付場所コード[r/w](System:以前/汎用マスタ:WKU01,0/CodeS)</summary>
    Public Property [AcceptPlaceCode]() As String
        Get
            ' Returns the committed slot 0; a value just assigned is not visible here until
            ' GetSetting, SaveSetting or RefreshSetting copies slot 1 into slot 0.
            Return mAcceptPlaceCode(0)
        End Get
        Set(ByVal value As String)
            ' Writes only the pending slot 1; ResetSaveSetting discards it and SaveSetting
            ' persists it.
            mAcceptPlaceCode(1) = value
        End Set
    End Property

    ''' <summary>プリンタ名称[r/w](System:以前/汎用マスタ:WKU01,1/DataS)</summary>
    Public Property [PrinterName]() As String
        Get
            ' Committed value loaded from the DataS of the WKUn1 CodeI 1 row.
            Return mPrinterName(0)
        End Get
        Set(ByVal value As String)
            ' Pending value; setPrinterName writes it to DataS.
            mPrinterName(1) = value
        End Set
    End Property

    ''' <summary>端末複数班運用[r/w](System:以前/汎用マスタ:WKU01,2/DataI)</summary>
    Public Property [UseTerminalPluralWard]() As Boolean
        Get
            ' True only when the stored DataI of the WKUn1 CodeI 2 row is exactly 1.
            Return mUseTerminalPluralWard(0)
        End Get
        Set(ByVal value As Boolean)
            ' Saved as DataI "1" for True and "0" for False.
            mUseTerminalPluralWard(1) = value
        End Set
    End Property

    ''' <summary>BA000-707N連携[r/w](System:以前/汎用マスタ:WKU01,3/DataI)</summary>
    Public Property [BA7NCooperation]() As Boolean
        Get
            ' True only when the stored DataI of the WKUn1 CodeI 3 row is exactly 1.
            Return mBA7NCooperation(0)
        End Get
        Set(ByVal value As Boolean)
            mBA7NCooperation(1) = value
        End Set
    End Property

    ''' <summary>署名等なし時　(System:なし/汎用マスタ:WKU11,100/DataI)</summary>
    Public Property PrintLabelAbsent() As Boolean
        Get
            ' Loaded only when mSystemBefore is True, because the WKU11 rows are fetched only
            ' then; otherwise it keeps its default of False.
            Return mPrintLabelAbsent(0)
        End Get
        Set(ByVal value As Boolean)
            Me.mPrintLabelAbsent(1) = value
        End Set
    End Property
    ''' <summary>署名等なし時　(System:なし/汎用マスタ:WKU11,101/DataI)</summary>
    Public Property PrintOathLabelAbsent() As OathLabelKind
        Get
            ' DataI 1 maps to ONE_BY_ONE, 2 to REPRESENT, and every other value to NONE.
            Return Me.mPrintOathLabelAbsent(0)
        End Get
        Set(ByVal value As OathLabelKind)
            ' Saved together with PrintOathLabelRepresentName in one row, so both pending values
            ' are written at the same time.
            Me.mPrintOathLabelAbsent(1) = value
        End Set
    End Property
    ''' <summary>署名等なし時　(System:なし/汎用マスタ:WKU11,101/DataS)</summary>
    Public Property PrintOathLabelRepresentName() As String
        Get
            Return mPrintOathLabelRepresentName(0)
        End Get
        Set(ByVal value As String)
            Me.mPrintOathLabelRepresentName(1) = value
        End Set
    End Property

    ''' <summary>署名等なし時　(System:なし/汎用マスタ:WKU11,102/DataI)</summary>
    Public Property PrintLabelAbsentS() As Boolean
        Get
            ' Same encoding as PrintLabelAbsent but on the CodeI 102 row.
            Return Me.mPrintLabelAbsentS(0)
        End Get
        Set(ByVal value As Boolean)
            Me.mPrintLabelAbsentS(1) = value
        End Set
    End Property
    ''' <summary>署名等なし時　(System:なし/汎用マスタ:WKU11,103/DataI)</summary>
    Public Property PrintOathLabelAbsentS() As OathLabelKind
        Get
            ' Same mapping as PrintOathLabelAbsent but on the CodeI 103 row.
            Return Me.mPrintOathLabelAbsentS(0)
        End Get
        Set(ByVal value As OathLabelKind)
            Me.mPrintOathLabelAbsentS(1) = value
        End Set
    End Property
    ''' <summary>署名等なし時　(System:なし/汎用マスタ:WKU11,103/DataS)</summary>
    Public Property PrintOathLabelRepresentNameS() As String
        Get
            Return mPrintOathLabelRepresentNameS(0)
        End Get
        Set(ByVal value As String)
            Me.mPrintOathLabelRepresentNameS(1) = value
        End Set
    End Property

    ''' <summary>署名等なし時ラベルレイアウト(System:なし/汎用マスタ:WKU11,104/DataS)</summary>
    Public Property LabelLayoutAbsent() As String
        Get
            ' Loaded from and saved to the DataS of the WKU11 CodeI 104 row, only when
            ' mSystemBefore is True.
            Return Me.mLabelLayoutAbsent(0)
        End Get
        Set(ByVal value As String)
            Me.mLabelLayoutAbsent(1) = value
        End Set
    End Property

    ''' <summary>チェックリストチェック(System:以前/汎用マスタ:WKU11,110/DataS)</summary>
    Public Property CheckListBefore() As Boolean
        Get
            ' Derived from the DataS of the CodeI 110 row: it is False only when that DataS parses
            ' to 1, otherwise True.
            Return Me.mCheckListBefore(0)
        End Get
        Set(ByVal value As Boolean)
            ' No setter of its own writes this value; setAcceptRestrictBefore packs it into DataS
            ' together with AcceptVoteBefore.
            Me.mCheckListBefore(1) = value
        End Set
    End Property
    ''' <summary>受付制限チェック(System:以前/汎用マスタ:WKU11,110/DataS)</summary>
    Public Property AcceptVoteBefore() As Boolean
        Get
            ' False only when the CodeI 110 DataS parses to 2; its default is True.
            Return Me.mAcceptVoteBefore(0)
        End Get
        Set(ByVal value As Boolean)
            Me.mAcceptVoteBefore(1) = value
        End Set
    End Property
    ''' <summary>受付制限チェック(System:以前/汎用マスタ:WKU11,110/DataI)</summary>
    Public Property AcceptRestrictBefore() As Integer
        Get
            ' Integer.MinValue, the default, means no value and is written as NULL.
            Return Me.mAcceptRestrictBefore(0)
        End Get
        Set(ByVal value As Integer)
            Me.mAcceptRestrictBefore(1) = value
        End Set
    End Property

    ''' <summary>宣誓書ラベル印刷(System:以前/汎用マスタ:WKU11,112/DataI)</summary>
    Public Property PrintLabelBefore() As Boolean
        Get
            ' True only when the DataI of the WKU11 CodeI 112 row is exactly 1.
            Return Me.mPrintLabelBefore(0)
        End Get
        Set(ByVal value As Boolean)
            Me.mPrintLabelBefore(1) = value
        End Set
    End Property
    ''' <summary>
    ''' Loaded from the DataI of the WKU11 CodeI 111 row with the 1/2/other mapping to ONE_BY_ONE,
    ''' REPRESENT and NONE.
    ''' </summary>
    Public Property PrintOathLabelBefore() As OathLabelKind
        Get
            Return Me.mPrintOathLabelBefore(0)
        End Get
        Set(ByVal value As OathLabelKind)
            Me.mPrintOathLabelBefore(1) = value
        End Set
    End Property
    ''' <summary>
    ''' DataS of the WKU11 CodeI 111 row, saved together with PrintOathLabelBefore.
    ''' </summary>
    Public Property PrintOathLabelRepresentBefore() As String
        Get
            Return Me.mPrintOathLabelRepresentBefore(0)
        End Get
        Set(ByVal value As String)
            Me.mPrintOathLabelRepresentBefore(1) = value
        End Set
    End Property
    ''' <summary>
    ''' DataS of the WKU11 CodeI 112 row, saved together with PrintLabelBefore.
    ''' </summary>
    Public Property LabelLayoutBefore() As String
        Get
            Return Me.mLabelLayoutBefore(0)
        End Get
        Set(ByVal value As String)
            Me.mLabelLayoutBefore(1) = value
        End Set
    End Property

    ''' <summary>宣誓書ラベル印刷(System:以前/汎用マスタ:WKU11,113/DataS)</summary>
    Public Property LabelPrinterName() As String
        Get
            ' DataS of the WKU11 CodeI 113 row.
            Return Me.mLabelPrinterName(0)
        End Get
        Set(ByVal value As String)
            Me.mLabelPrinterName(1) = value
        End Set
    End Property

    ''' <summary>世論調査コード(System:以降/汎用マスタ:WKU21,100/CodeS)</summary>
    Public Property PollsCode() As String
        Get
            ' Loaded from the CodeS of the WKU21 CodeI 100 row; that ID is fetched only when
            ' mSystemBefore is False.
            Return mPollsCode(0)
        End Get
        Set(ByVal value As String)
            ' Pending value; SaveSetting writes it only when mSystemBefore is False.
            mPollsCode(1) = value
        End Set
    End Property

#End Region

#Region "ユーザーコントロールのクリックイベントハンドラー／イベント"

#End Region

#Region "公開メソッド"

    ''' <summary>
    ''' 設定値取得
    ''' </summary>
    ''' <param name="dbOperate">データベースオペレータ</param>
    ''' <remarks>カレントの端末名称にて</remarks>
    Public Sub GetSetting(ByRef dbOperate As Database)
        ' SystemName is evaluated at call time, so the terminal name follows the current
        ' SystemNameKind.
        Me.GetSetting(dbOperate, SystemName)
    End Sub

    ''' <summary>
    ''' 設定値取得
    ''' </summary>
    ''' <param name="dbOperate">データベースオペレータ</param>
    ''' <param name="strComputerName">設定端末名</param>
    ''' <remarks></remarks>
    Public Sub GetSetting(ByRef dbOperate As Database, ByRef strComputerName As String)
        ' Both checks run before any slot is touched, so these two errors leave the settings
        ' unchanged.
        If dbOperate Is Nothing Then
            Throw New ExceptionCommon("データベース接続用クラスが準備されていません。")
        End If
        If Not dbOperate.IsCreated Then
            Throw New ExceptionCommon("データベース接続が行われていません。")
        End If

        ' The name is trimmed and upper-cased for matching; for example " pc01 " is compared as
        ' "PC01".
        Dim strCompare As String = strComputerName.Trim.ToUpper
        Dim bolInitialzed As Boolean = False

        Dim appExcep As MessageDialogErrorException = Nothing

        ' Slot 1 starts from the committed values, so any pending edits are discarded and each
        ' field without a matching row keeps its committed value.
        Me.propertyValuesCopy(0, 1)

        ' Selects the rows for this terminal, compared case-insensitively through GetUpperSql,
        ' plus the shared rows whose 設定端末 is NULL or empty. For example, with mSystemBefore True
        ' the ID list is 'WKU01','WKZ01','WKU11','WKZ11'.
        Dim strSql As String = "SELECT * FROM 汎用マスタ" & _
            " WHERE (" & dbOperate.GetUpperSql("[設定端末]") & "=" & GetSqlStringValue(strCompare) & _
            " OR [設定端末]IS NULL OR [設定端末]='')" & _
            " AND [ID]IN('WKU01','WKZ01'," & WKUn1 & "," & WKZn1 & ")" & _
            " ORDER BY [ID] ASC,[CodeI] ASC,[CodeS] ASC, [設定端末]DESC;"
        Dim tblGeneral As DataTable = Nothing
        Try
            tblGeneral = dbOperate.GetDataTable(strSql)
            ' With no rows at all, a request for another terminal fails, while a request for the
            ' current SystemName continues uninitialised with its current values. SystemName is
            ' only upper-cased here, not trimmed.
            If tblGeneral.Rows.Count < 1 Then
                If Not strCompare.Equals(SystemName.ToUpper) Then
                    Throw New ExceptionCommon("指定された端末名に該当する情報が登録されていません。")
                End If
            Else
                ' Any row counts, including shared rows, even though getIndex later skips rows
                ' without a terminal name.
                bolInitialzed = True
            End If

            ' Each loader writes only its own slot 1 fields, so the order is free. Loaders for IDs
            ' that were not fetched find nothing and leave their values unchanged.
            If bolInitialzed Then
                Me.getAcceptPlaceCode(tblGeneral)
                Me.getPrinterName(tblGeneral)
                Me.getUseTerminalPluralWard(tblGeneral)
                Me.getBA7NCooperation(tblGeneral)

                Me.getPrintLabelAbsent(tblGeneral)
                Me.getPrintOathLabelAbsent(tblGeneral)
                Me.getPrintLabelAbsentS(tblGeneral)
                Me.getPrintOathLabelAbsentS(tblGeneral)
                Me.getLabelLayoutAbsent(tblGeneral)

                Me.getAcceptRestrictBefore(tblGeneral)
                Me.getPrintOathLabelBefore(tblGeneral)
                Me.getPrintLabelBefore(tblGeneral)
                Me.getLabelPrinterName(tblGeneral)

                Me.getPollsCode(tblGeneral)


            End If

        Catch exAppExcep As MessageDialogErrorException
            ' The not-found ExceptionCommon raised above is caught by one of these two handlers as
            ' well, so it also reaches the rollback below.
            appExcep = exAppExcep
        Catch ex As Exception
            ' Any other failure, such as a SQL error, is wrapped as an ExceptionDbSelect that
            ' keeps the original as its inner exception.
            appExcep = New ExceptionDbSelect(ex.Message, ex)
        End Try

        ' The table is released on both the success path and the failure path before any rethrow.
        If tblGeneral IsNot Nothing Then
            tblGeneral.Dispose()
            tblGeneral = Nothing
        End If

        If appExcep IsNot Nothing Then
            ' Discards partial loads from slot 1; mInitialzed, mComputerName and slot 0 keep their
            ' previous values.
            Me.propertyValuesCopy(0, 1)
            Throw appExcep
        End If

        ' Commits only after a read without error: the flag and name are updated, then slot 1
        ' becomes the values the getters return.
        mInitialzed = bolInitialzed
        mComputerName = strComputerName
        Me.propertyValuesCopy(1, 0)
    End Sub

    Public Sub RefreshSetting()
        ' Adopts the pending values as committed without touching the database.
        Me.propertyValuesCopy(1, 0)
    End Sub

    Public Sub ResetSaveSetting()
        ' Throws away the pending edits by restoring slot 1 from the committed slot 0.
        Me.propertyValuesCopy(0, 1)
    End Sub

    Public Sub SaveSetting(ByRef dbOperate As Database, ByRef userLogin As UserAccount)
        ' SystemName is evaluated now, so the rows are written under the current terminal name.
        Me.SaveSetting(dbOperate, SystemName, userLogin)
    End Sub

    Public Sub SaveSetting(ByRef dbOperate As Database, ByRef strComputerName As String, ByRef userLogin As UserAccount)

        Dim appExcep As MessageDialogErrorException = Nothing

        ' Each delegate writes one setting from slot 1; they are queued in this order and handed
        ' to ActionSavePropaty together.
        Dim actSavePropaties As New ArrayList
        ' The WKUn1 CodeI 0–3 setters are queued in both system modes.
        actSavePropaties.Add(New SetPropatyCall(AddressOf Me.setAcceptPlaceCode))
        actSavePropaties.Add(New SetPropatyCall(AddressOf Me.setPrinterName))
        actSavePropaties.Add(New SetPropatyCall(AddressOf Me.setUseTerminalPluralWard))
        actSavePropaties.Add(New SetPropatyCall(AddressOf Me.setBA7NCooperation))
        ' Under mSystemBefore the WKU11 setters are queued; CheckListBefore and AcceptVoteBefore
        ' are covered by setAcceptRestrictBefore.
        If mSystemBefore Then
            actSavePropaties.Add(New SetPropatyCall(AddressOf Me.setPrintLabelAbsent))
            actSavePropaties.Add(New SetPropatyCall(AddressOf Me.setPrintOathLabelAbsent))
            actSavePropaties.Add(New SetPropatyCall(AddressOf Me.setPrintLabelAbsentS))
            actSavePropaties.Add(New SetPropatyCall(AddressOf Me.setPrintOathLabelAbsentS))
            actSavePropaties.Add(New SetPropatyCall(AddressOf Me.setLabelLayoutAbsent))
            actSavePropaties.Add(New SetPropatyCall(AddressOf Me.setAcceptRestrictBefore))
            actSavePropaties.Add(New SetPropatyCall(AddressOf Me.setPrintOathLabelBefore))
            actSavePropaties.Add(New SetPropatyCall(AddressOf Me.setPrintLabelBefore))
            actSavePropaties.Add(New SetPropatyCall(AddressOf Me.setLabelPrinterName))
        End If
        ' The WKU21 polls code is saved only outside mSystemBefore, matching the IDs GetSetting
        ' reads in that mode.
        If Not mSystemBefore Then
            actSavePropaties.Add(New SetPropatyCall(AddressOf Me.setPollsCode))
        End If

        ' ActionSavePropaty receives the database, the name and the delegate list, and returns an
        ' exception, or Nothing on success.
        appExcep = Me.ActionSavePropaty(dbOperate, strComputerName, actSavePropaties)
        If appExcep Is Nothing Then
            ' Only a save without error commits; after a failure slot 1 keeps the pending values,
            ' so the caller can retry or call ResetSaveSetting.
            Me.propertyValuesCopy(1, 0)
        End If

        actSavePropaties.Clear()
        actSavePropaties = Nothing

        If appExcep IsNot Nothing Then
            Throw appExcep
        End If

    End Sub

#End Region

#Region "共有プロパティ"

    ''' <summary>
    ''' Returns the ID with its single quotes, ready to be concatenated into SQL text or a
    ''' DataTable.Select filter.
    ''' </summary>
    Private ReadOnly Property WKUn1() As String
        Get
            If mSystemBefore Then
                Return "'WKU11'"
            Else
                Return "'WKU21'"
            End If
        End Get
    End Property

    ''' <summary>
    ''' Used only in GetSetting's ID list; no loader or setter in this class reads the WKZ rows.
    ''' </summary>
    Private ReadOnly Property WKZn1() As String
        Get
            If mSystemBefore Then
                Return "'WKZ11'"
            Else
                Return "'WKZ21'"
            End If
        End Get
    End Property

#End Region

#Region "非公開メソッド"

    ''' <summary>入力方法の取得</summary>
    Private Function getCheckSettingKind() As CheckSettingKind
        ' Only Nothing skips the match; an empty or unknown value falls through the Select Case to
        ' the mode default.
        Dim strKind As String = ConfigurationManager.AppSettings(KEY_CHECK)
        If strKind IsNot Nothing Then
            Select Case strKind.ToUpper
                Case KEY_CHECK_NEVER
                    Return CheckSettingKind.NEVER
                Case KEY_CHECK_FORCE
                    Return CheckSettingKind.FORCE
                Case KEY_CHECK_ALWAYS
                    Return CheckSettingKind.ALWAYS
            End Select
        End If
        ' Without a usable setting, the old system defaults to ALWAYS and the new one to FORCE.
        If mSystemBefore Then
            Return CheckSettingKind.ALWAYS
        Else
            Return CheckSettingKind.FORCE
        End If
    End Function

    ''' <summary>動作モードの取得</summary>
    Private Function getTerminalModeKind() As TerminalModeKind
        Dim strKind As String = ConfigurationManager.AppSettings(KEY_MODE)
        If strKind IsNot Nothing Then
            Select Case strKind.ToUpper
                Case KEY_MODE_SERVER
                    Return TerminalModeKind.SERVER
                Case KEY_MODE_SPECIFIC
                    Return TerminalModeKind.SPECIFIC
            End Select
        End If
        ' Without a usable setting, the old system works from the SERVER settings and the new one
        ' from SPECIFIC settings.
        If mSystemBefore Then
            Return TerminalModeKind.SERVER
        Else
            Return TerminalModeKind.SPECIFIC
        End If
    End Function

    ''' <summary>指定されたデータの位置を返す</summary>
    ''' <param name="rowData">判断する汎用マスタデータ一覧</param>
    ''' <returns>データが存在しない時、－1を返す</returns>
    ''' <remarks>同一の場合のみ処理を行うため</remarks>
    Private Function getIndex(ByRef rowData() As DataRow) As Integer
        ' Returns the position of the first row whose 設定端末 is non-blank after trimming, or −1 when
        ' the array is Nothing, empty, or has only shared rows. For example, rows [NULL, "",
        ' "PC01"] give 2.
        Dim intIndex As Integer = -1
        If rowData IsNot Nothing Then
            Dim i As Integer
            For i = 0 To rowData.Length - 1
                If Not IsDBNull(rowData(i)("設定端末")) Then
                    Dim strWork As String = GetString(rowData(i)("設定端末"))
                    If strWork.Trim.Length > 0 Then
                        intIndex = i
                        Exit For
                    End If
                End If
            Next
        End If
        Return intIndex
    End Function

#Region "保持変数制御"

    ''' <summary>
    ''' Copies every two-slot field from one index to the other; callers pass only 0 and 1.
    ''' mComputerName is not copied.
    ''' </summary>
    Private Sub propertyValuesCopy(ByRef intCopy As Integer, ByRef intPaste As Integer)
        mAcceptPlaceCode(intPaste) = mAcceptPlaceCode(intCopy)
        mPrinterName(intPaste) = mPrinterName(intCopy)
        mUseTerminalPluralWard(intPaste) = mUseTerminalPluralWard(intCopy)
        mBA7NCooperation(intPaste) = mBA7NCooperation(intCopy)
        mPrintLabelAbsent(intPaste) = mPrintLabelAbsent(intCopy)
        mPrintOathLabelAbsent(intPaste) = mPrintOathLabelAbsent(intCopy)
        mPrintOathLabelRepresentName(intPaste) = mPrintOathLabelRepresentName(intCopy)
        mPrintLabelAbsentS(intPaste) = mPrintLabelAbsentS(intCopy)
        mPrintOathLabelAbsentS(intPaste) = mPrintOathLabelAbsentS(intCopy)
        mPrintOathLabelRepresentNameS(intPaste) = mPrintOathLabelRepresentNameS(intCopy)
        mLabelLayoutAbsent(intPaste) = mLabelLayoutAbsent(intCopy)
        mCheckListBefore(intPaste) = mCheckListBefore(intCopy)
        mAcceptVoteBefore(intPaste) = mAcceptVoteBefore(intCopy)
        mAcceptRestrictBefore(intPaste) = mAcceptRestrictBefore(intCopy)
        mPrintLabelBefore(intPaste) = mPrintLabelBefore(intCopy)
        mPrintOathLabelBefore(intPaste) = mPrintOathLabelBefore(intCopy)
        mPrintOathLabelRepresentBefore(intPaste) = mPrintOathLabelRepresentBefore(intCopy)
        mLabelLayoutBefore(intPaste) = mLabelLayoutBefore(intCopy)
        mLabelPrinterName(intPaste) = mLabelPrinterName(intCopy)
        mPollsCode(intPaste) = mPollsCode(intCopy)
    End Sub

    Private Sub propertyValuesInitialize()
        ' ReDim x(1) gives indices 0 and 1, the committed and pending slots.
        ReDim mAcceptPlaceCode(1)
        ReDim mPrinterName(1)
        ReDim mUseTerminalPluralWard(1)
        ReDim mBA7NCooperation(1)
        ReDim mPrintLabelAbsent(1)
        ReDim mPrintOathLabelAbsent(1)
        ReDim mPrintOathLabelRepresentName(1)
        ReDim mPrintLabelAbsentS(1)
        ReDim mPrintOathLabelAbsentS(1)
        ReDim mPrintOathLabelRepresentNameS(1)
        ReDim mLabelLayoutAbsent(1)
        ReDim mCheckListBefore(1)
        ReDim mAcceptVoteBefore(1)
        ReDim mAcceptRestrictBefore(1)
        ReDim mPrintLabelBefore(1)
        ReDim mPrintOathLabelBefore(1)
        ReDim mPrintOathLabelRepresentBefore(1)
        ReDim mLabelLayoutBefore(1)
        ReDim mLabelPrinterName(1)
        ReDim mPollsCode(1)
    End Sub

    ''' <summary>
    ''' After this call every two-slot accessor and propertyValuesCopy would meet Nothing until
    ''' propertyValuesInitialize runs again.
    ''' </summary>
    Private Sub propertyValuesRelease()
        mComputerName = Nothing
        mAcceptPlaceCode = Nothing
        mPrinterName = Nothing
        mUseTerminalPluralWard = Nothing
        mBA7NCooperation = Nothing
        mPrintLabelAbsent = Nothing
        mPrintOathLabelAbsent = Nothing
        mPrintOathLabelRepresentName = Nothing
        mPrintLabelAbsentS = Nothing
        mPrintOathLabelAbsentS = Nothing
        mPrintOathLabelRepresentNameS = Nothing
        mLabelLayoutAbsent = Nothing
        mCheckListBefore = Nothing
        mAcceptVoteBefore = Nothing
        mAcceptRestrictBefore = Nothing
        mPrintLabelBefore = Nothing
        mPrintOathLabelBefore = Nothing
        mPrintOathLabelRepresentBefore = Nothing
        mLabelLayoutBefore = Nothing
        mLabelPrinterName = Nothing
        mPollsCode = Nothing
    End Sub

    ''' <summary>
    ''' mComputerName is set from SystemName here, which is why the constructor assigns
    ''' mSystemNameKind first.
    ''' </summary>
    Private Sub propertyValuesSetDefault()
        mComputerName = Me.SystemName
        mAcceptPlaceCode(0) = String.Empty
        mPrinterName(0) = String.Empty
        mUseTerminalPluralWard(0) = False
        mBA7NCooperation(0) = False
        mPrintLabelAbsent(0) = False
        mPrintOathLabelAbsent(0) = OathLabelKind.NONE
        mPrintOathLabelRepresentName(0) = String.Empty
        mPrintLabelAbsentS(0) = False
        mPrintOathLabelAbsentS(0) = OathLabelKind.NONE
        mPrintOathLabelRepresentNameS(0) = String.Empty
        mLabelLayoutAbsent(0) = String.Empty
        ' Both flags default to True, which is the state that setAcceptRestrictBefore encodes as
        ' DataS '0'.
        mCheckListBefore(0) = True
        mAcceptVoteBefore(0) = True
        ' Sentinel for no value; setAcceptRestrictBefore turns it into SQL NULL.
        mAcceptRestrictBefore(0) = Integer.MinValue
        mPrintLabelBefore(0) = False
        mPrintOathLabelBefore(0) = OathLabelKind.NONE
        mPrintOathLabelRepresentBefore(0) = String.Empty
        mLabelLayoutBefore(0) = String.Empty
        mLabelPrinterName(0) = String.Empty
        mPollsCode(0) = String.Empty

        ' Mirrors the defaults so that slot 1 matches slot 0 before any edit.
        Me.propertyValuesCopy(0, 1)

    End Sub

#End Region

#Region "保存ActionSub"

    ''' <summary>入力方法の決定法を保存</summary>
    Private Sub saveCheckSettingKind(ByRef enmKind As CheckSettingKind)

        Dim strKey As String = Nothing
        ' Every kind other than NEVER or FORCE is stored as ALWAYS.
        Select Case enmKind
            Case CheckSettingKind.NEVER
                strKey = KEY_CHECK_NEVER
            Case CheckSettingKind.FORCE
                strKey = KEY_CHECK_FORCE
            Case Else
                strKey = KEY_CHECK_ALWAYS
        End Select
        Dim objConfig As Configuration = Nothing
        Try
            objConfig = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None)
        Catch ex As Exception
            ' The original exception is rethrown unchanged, so the configuration file stays
            ' untouched.
            Throw
        End Try
        ' Removing first makes Add write one fresh value; RefreshSection then lets the next
        ' AppSettings read see it.
        objConfig.AppSettings.Settings.Remove(KEY_CHECK)
        objConfig.AppSettings.Settings.Add(KEY_CHECK, strKey)
        objConfig.Save(ConfigurationSaveMode.Modified)
        ConfigurationManager.RefreshSection("appSettings")

    End Sub

    ''' <summary>
    ''' 設定保存のSQL実行
    ''' </summary>
    ''' <param name="strSqlUpdate">UPDATE用SQL文</param>
    ''' <param name="strSqlInsert">INSERT用SQL文</param>
    ''' <param name="dbTransaction">トランザクション配列</param>
    ''' <param name="dbCommand">コマンド配列</param>
    ''' <remarks></remarks>
    Private Sub saveSettingAction(ByRef strSqlUpdate As String, ByRef strSqlInsert As String, _
                                  ByRef dbTransaction() As System.Data.Common.DbTransaction, _
                                  ByRef dbCommand() As System.Data.Common.DbCommand)

        Dim appExcep As MessageDialogErrorException = Nothing

        Dim i As Integer
        ' The loop runs over the length of dbTransaction but indexes dbCommand, so dbCommand must
        ' have at least as many elements; the transactions themselves are not used in the loop.
        For i = 0 To dbTransaction.Length - 1
            Try
                Dim intReturn As Integer

                dbCommand(i).CommandText = strSqlUpdate
                intReturn = dbCommand(i).ExecuteNonQuery

                ' Zero rows updated means there is no row yet, so the INSERT text is run on the
                ' same command.
                If intReturn < 1 Then
                    'INSERT自動作成関連の共通処理にて、"INSERT,UPDATE,INSERT"型にて呼び出されるため
                    dbCommand(i).CommandText = strSqlInsert
                    intReturn = dbCommand(i).ExecuteNonQuery
                End If

                '実行でエラー
                If intReturn <> 1 Then
                    Dim strError As String = "端末設定を更新できませんでした。" & vbCrLf & vbCrLf & _
                        strSqlUpdate & vbCrLf & strSqlInsert

                    appExcep = New ExceptionDbUpdate(strError)
                    Exit For
                End If
            Catch ex As Exception
                ' For a thrown error the message includes the SQL text that was last assigned to
                ' the command, which is the UPDATE or the INSERT depending on where it failed.
                Dim strError As String = "端末設定を更新できませんでした。" & vbCrLf & ex.Message & vbCrLf & vbCrLf & _
                    dbCommand(i).CommandText

                appExcep = New ExceptionDbUpdate(strError, ex)
                Exit For
            End Try
        Next

        ' The error is raised after the loop, so commands after the failing index are not run.
        If appExcep IsNot Nothing Then
            Throw appExcep
        End If

    End Sub

    ''' <summary>
    ''' 設定保存のSQL文の作成
    ''' </summary>
    ''' <param name="bolUpdate">更新処理を行うか否か</param>
    ''' <param name="strComputerName">設定端末名</param>
    ''' <param name="strMstID">マスタID</param>
    ''' <param name="intCodeI">コードNo.</param>
    ''' <param name="dbOperate">データベースオペレータ</param>
    ''' <param name="userLogin">ログインユーザー情報</param>
    ''' <param name="strSqlValues">メイン処理にて作成されたUPDATE用 SET値配列</param>
    ''' <returns>作成されたINSERT-UPDATE共用SQL文</returns>
    ''' <remarks></remarks>
    Private Function saveSettingGetSql(ByRef bolUpdate As Boolean, _
                                       ByRef strComputerName As String, _
                                       ByRef strMstID As String, _
                                       ByRef intCodeI As Integer, _
                                       ByRef dbOperate As Database, _
                                       ByRef userLogin As UserAccount, _
                                       ByRef strSqlValues() As String) As String
        Dim strCodeI As String
        Dim strCurrent As String
        Dim strUserID As String
        Dim strSqlMstID As String
        Dim strSqlComputerName As String

        ' Fixed column order; strSqlValues must give SQL literals in the same order (CodeS, DataI,
        ' DataS, DataD) with at least four entries.
        Dim strValues() As String = {"[CodeS]", "[DataI]", "[DataS]", "[DataD]"}
        Dim strSql As String
        Dim i As Integer

        strSqlMstID = GetSqlStringValue(strMstID)
        strSqlComputerName = GetSqlStringValue(strComputerName)
        strCodeI = intCodeI.ToString
        ' The timestamp is a server-side SQL expression from dbOperate, not a client clock value.
        strCurrent = dbOperate.GetServerNowSql
        strUserID = GetSqlStringValue(userLogin.UserID)

        If bolUpdate Then
            strSql = "UPDATE [汎用マスタ] SET "

            For i = 0 To strValues.Length - 1
                If i > 0 Then
                    strSql += "," & strValues(i) & "=" & strSqlValues(i)
                Else
                    strSql += strValues(i) & "=" & strSqlValues(i)
                End If
            Next

            strSql += ",[UpdateTime]=" & strCurrent
            strSql += ",[UpdateUser]=" & strUserID
            ' A NULL or empty name literal targets the shared rows; any other name is compared in
            ' upper case, for example 'pc01' becomes 'PC01' against UPPER([設定端末]).
            If strSqlComputerName.Equals("NULL") Or strSqlComputerName.Equals("''") Then
                strSql += " WHERE [ID]=" & strSqlMstID & " AND ([設定端末]IS NULL OR [設定端末]='') AND [CodeI]=" & strCodeI & ";"
            Else
                strSql += " WHERE [ID]=" & strSqlMstID & " AND " & dbOperate.GetUpperSql("[設定端末]") & "=" & strSqlComputerName.ToUpper & " AND [CodeI]=" & strCodeI & ";"
            End If
        Else
            ' The INSERT writes the name literal as given, without upper-casing, unlike the UPDATE
            ' comparison.
            strSql = "INSERT INTO [汎用マスタ]([ID],[設定端末],[CodeI]"
            For i = 0 To strValues.Length - 1
                strSql += "," & strValues(i)
            Next
            strSql += ",[UpdateTime],[UpdateUser])VALUES(" & strSqlMstID & "," & strSqlComputerName & "," & strCodeI
            For i = 0 To strValues.Length - 1
                strSql += "," & strSqlValues(i)
            Next
            strSql += "," & strCurrent & "," & strUserID & ");"
        End If

        Erase strValues
        Return strSql
    End Function

    ''' <summary>動作モードを保存</summary>
    Private Sub saveTerminalModeKind(ByRef enmKind As TerminalModeKind)

        Dim strKey As String = Nothing
        Select Case enmKind
            Case TerminalModeKind.SERVER
                strKey = KEY_MODE_SERVER
            Case TerminalModeKind.SPECIFIC
                strKey = KEY_MODE_SPECIFIC
            ' Any other kind is stored as the mode default: SERVER under mSystemBefore, SPECIFIC
            ' otherwise.
            Case Else
                If mSystemBefore Then
                    strKey = KEY_MODE_SERVER
                Else
                    strKey = KEY_MODE_SPECIFIC
                End If
        End Select
        Dim objConfig As Configuration = Nothing
        Try
            objConfig = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None)
        Catch ex As Exception
            ' Configuration errors are rethrown wrapped in ExceptionCommon, keeping the original
            ' as the inner exception.
            Throw New ExceptionCommon(ex.Message, ex)
        End Try
        objConfig.AppSettings.Settings.Remove(KEY_MODE)
        objConfig.AppSettings.Settings.Add(KEY_MODE, strKey)
        objConfig.Save(ConfigurationSaveMode.Modified)
        ConfigurationManager.RefreshSection("appSettings")
    End Sub

#End Region

    ''' <summary>
    ''' 汎用マスタレコードから読込データの設定
    ''' </summary>
    ''' <param name="tblGeneral">汎用マスタ一覧データ</param>
    ''' <remarks></remarks>
    Private Sub getAcceptPlaceCode(ByRef tblGeneral As DataTable)

        Dim intIndex As Integer

        Dim rowData As DataRow()
        ' Filters the rows GetSetting already fetched; CodeI 0 under the current WKUn1 ID.
        rowData = tblGeneral.Select("[ID]=" & WKUn1 & " AND [CodeI]=0")

        intIndex = getIndex(rowData)
        If intIndex >= 0 Then
            ' Writes only the pending slot; GetSetting commits it after all loaders succeed.
            mAcceptPlaceCode(1) = GetString(rowData(intIndex)("CodeS"))
        End If

    End Sub

    Private Function setAcceptPlaceCode(ByRef strComputerName As String, ByRef dbCommand() As System.Data.Common.DbCommand, ByRef intRetryCount As Integer) As Boolean
        ' The save WHERE clause compares 設定端末 exactly as given, while GetSetting matches
        ' case-insensitively, so the name's casing affects which row is updated.
        Dim strWhere As String = "[ID]=" & WKUn1 & _
                    " AND [設定端末]=" & GetSqlStringValue(strComputerName) & " AND [CodeI]=0"

        Dim strValues() As String = {"ID", "設定端末", "CodeI", "CodeS"}
        ' The values are SQL literals that match strValues by position; the ID is already quoted
        ' by WKUn1, and CodeI is a bare number.
        Dim strDatas() As String = {WKUn1, GetSqlStringValue(strComputerName), "0", GetSqlStringValue(mAcceptPlaceCode(1))}

        ' ExecuteSql receives an UPDATE and an INSERT built from the same columns and values, plus
        ' the retry count, and its Boolean result is returned unchanged.
        Dim bolReturn As Boolean = ExecuteSql(dbCommand, intRetryCount, _
                                              GetSqlTextForUpdateG(strValues, strDatas, strWhere), _
                                              GetSqlTextForInsertG(strValues, strDatas), _
                                              Nothing)
        Erase strValues
        Erase strDatas

        Return bolReturn
    End Function

    Private Sub getPrinterName(ByRef tblGeneral As DataTable)

        Dim intIndex As Integer

        Dim rowData As DataRow()
        rowData = tblGeneral.Select("[ID]=" & WKUn1 & " AND [CodeI]=1")

        intIndex = getIndex(rowData)
        If intIndex >= 0 Then
            ' DataS of the CodeI 1 row.
            mPrinterName(1) = GetString(rowData(intIndex)("DataS"))
        End If

    End Sub

    Private Function setPrinterName(ByRef strComputerName As String, ByRef dbCommand() As System.Data.Common.DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim strWhere As String = "[ID]=" & WKUn1 & _
                    " AND [設定端末]=" & GetSqlStringValue(strComputerName) & " AND [CodeI]=1"

        Dim strValues() As String = {"ID", "設定端末", "CodeI", "DataS"}
        ' The printer name goes to DataS of CodeI 1 under the terminal's own name.
        Dim strDatas() As String = {WKUn1, GetSqlStringValue(strComputerName), "1", GetSqlStringValue(mPrinterName(1))}

        Dim bolReturn As Boolean = ExecuteSql(dbCommand, intRetryCount, _
                                              GetSqlTextForUpdateG(strValues, strDatas, strWhere), _
                                              GetSqlTextForInsertG(strValues, strDatas), _
                                              Nothing)
        Erase strValues
        Erase strDatas

        Return bolReturn
    End Function

    Private Sub getUseTerminalPluralWard(ByRef tblGeneral As DataTable)

        Dim intIndex As Integer

        Dim rowData As DataRow()
        rowData = tblGeneral.Select("[ID]=" & WKUn1 & " AND [CodeI]=2")

        intIndex = getIndex(rowData)
        If intIndex >= 0 Then
            ' Only DataI 1 means True; 0, 2 and any other value give False.
            mUseTerminalPluralWard(1) = (GetInteger(rowData(intIndex)("DataI")) = 1)
        End If

    End Sub

    Private Function setUseTerminalPluralWard(ByRef strComputerName As String, ByRef dbCommand() As System.Data.Common.DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim strWhere As String = "[ID]=" & WKUn1 & _
                    " AND [設定端末]=" & GetSqlStringValue(strComputerName) & " AND [CodeI]=2"

        Dim strValues() As String = {"ID", "設定端末", "CodeI", "DataI"}
        ' IIf returns an Object, so CStr is needed under Option Strict to get the "1" or "0"
        ' literal.
        Dim strDatas() As String = {WKUn1, GetSqlStringValue(strComputerName), "2", CStr(IIf(mUseTerminalPluralWard(1), "1", "0"))}

        Dim bolReturn As Boolean = ExecuteSql(dbCommand, intRetryCount, _
                                              GetSqlTextForUpdateG(strValues, strDatas, strWhere), _
                                              GetSqlTextForInsertG(strValues, strDatas), _
                                              Nothing)
        Erase strValues
        Erase strDatas

        Return bolReturn
    End Function

    Private Sub getBA7NCooperation(ByRef tblGeneral As DataTable)

        Dim intIndex As Integer

        Dim rowData As DataRow()
        rowData = tblGeneral.Select("[ID]=" & WKUn1 & " AND [CodeI]=3")

        intIndex = getIndex(rowData)
        If intIndex >= 0 Then
            ' Same 1-means-True rule as getUseTerminalPluralWard, on CodeI 3.
            mBA7NCooperation(1) = (GetInteger(rowData(intIndex)("DataI")) = 1)
        End If

    End Sub

    Private Function setBA7NCooperation(ByRef strComputerName As String, ByRef dbCommand() As System.Data.Common.DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim strWhere As String = "[ID]=" & WKUn1 & _
                    " AND [設定端末]=" & GetSqlStringValue(strComputerName) & " AND [CodeI]=3"

        Dim strValues() As String = {"ID", "設定端末", "CodeI", "DataI"}
        ' Encoded as "1" or "0" in DataI of CodeI 3.
        Dim strDatas() As String = {WKUn1, GetSqlStringValue(strComputerName), "3", CStr(IIf(mBA7NCooperation(1), "1", "0"))}

        Dim bolReturn As Boolean = ExecuteSql(dbCommand, intRetryCount, _
                                              GetSqlTextForUpdateG(strValues, strDatas, strWhere), _
                                              GetSqlTextForInsertG(strValues, strDatas), _
                                              Nothing)
        Erase strValues
        Erase strDatas

        Return bolReturn
    End Function

#Region "署名なし　旧システムの時"

    ''' <summary>
    ''' 署名等なし時　(システム値:なし＝"WKU11", 100, control:checkbox, 
    ''' DataI　0:未チェック 1:チェック ※DataS設定なし
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub getPrintLabelAbsent(ByRef tblGeneral As DataTable)
        Dim intIndex As Integer

        Dim rowData As DataRow()
        ' The ID is fixed to WKU11 rather than WKUn1, so outside mSystemBefore no such row is
        ' fetched and the value stays as it was.
        rowData = tblGeneral.Select("[ID]='WKU11' AND [CodeI]=100")

        intIndex = getIndex(rowData)
        If intIndex >= 0 Then
            mPrintLabelAbsent(1) = (GetInteger(rowData(intIndex)("DataI")) = 1)
        End If
    End Sub

    Private Function setPrintLabelAbsent(ByRef strComputerName As String, ByRef dbCommand() As System.Data.Common.DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim strWhere As String = "[ID]='WKU11' AND [設定端末]=" & GetSqlStringValue(strComputerName) & " AND [CodeI]=100"

        Dim strValues() As String = {"ID", "設定端末", "CodeI", "DataI"}
        ' Boolean saved as DataI "1" or "0"; DataS is not written for CodeI 100.
        Dim strDatas() As String = {"'WKU11'", GetSqlStringValue(strComputerName), "100", CStr(IIf(mPrintLabelAbsent(1), "1", "0"))}

        Dim bolReturn As Boolean = ExecuteSql(dbCommand, intRetryCount, _
                                              GetSqlTextForUpdateG(strValues, strDatas, strWhere), _
                                              GetSqlTextForInsertG(strValues, strDatas), _
                                              Nothing)
        Erase strValues
        Erase strDatas

        Return bolReturn
    End Function

    ''' <summary>
    ''' 署名等なし時　(システム値:なし＝"WKU11", 101, control:radio, 
    ''' DataI　0:未指定 1:１件づつ印刷 2:代表で印刷, 
    ''' DataS　代表文字（先頭100文字）
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub getPrintOathLabelAbsent(ByRef tblGeneral As DataTable)
        Dim intIndex As Integer

        Dim rowData As DataRow()
        rowData = tblGeneral.Select("[ID]='WKU11' AND [CodeI]=101")

        intIndex = getIndex(rowData)
        If intIndex >= 0 Then
            ' DataI 1 means ONE_BY_ONE and 2 means REPRESENT; 0 or any other value falls back to
            ' NONE.
            Select Case GetInteger(rowData(intIndex)("DataI"))
                Case 1
                    mPrintOathLabelAbsent(1) = OathLabelKind.ONE_BY_ONE
                Case 2
                    mPrintOathLabelAbsent(1) = OathLabelKind.REPRESENT
                Case Else
                    mPrintOathLabelAbsent(1) = OathLabelKind.NONE
            End Select
            ' The representative name is taken from the same row even when the kind is NONE.
            mPrintOathLabelRepresentName(1) = GetString(rowData(intIndex)("DataS"))
        End If
    End Sub

    Private Function setPrintOathLabelAbsent(ByRef strComputerName As String, ByRef dbCommand() As System.Data.Common.DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim intVal As Integer
        ' Reverse of the loader's mapping; for example REPRESENT is saved as 2, and NONE or any
        ' other value as 0.
        Select Case mPrintOathLabelAbsent(1)
            Case OathLabelKind.ONE_BY_ONE
                intVal = 1
            Case OathLabelKind.REPRESENT
                intVal = 2
            Case Else
                intVal = 0
        End Select
        Dim strWhere As String = _
                    "[ID]='WKU11' AND [設定端末]=" & GetSqlStringValue(strComputerName) & " AND [CodeI]=101"

        Dim strValues() As String = {"ID", "設定端末", "CodeI", "DataI", "DataS"}
        ' DataI and DataS are written together, so the kind and the representative name in this
        ' row always come from the same save.
        Dim strDatas() As String = {"'WKU11'", _
                    GetSqlStringValue(strComputerName), _
                    "101", _
                    intVal.ToString, _
                    GetSqlStringValue(mPrintOathLabelRepresentName(1))}

        Dim bolReturn As Boolean = ExecuteSql(dbCommand, intRetryCount, _
                                              GetSqlTextForUpdateG(strValues, strDatas, strWhere), _
                                              GetSqlTextForInsertG(strValues, strDatas), _
                                              Nothing)
        Erase strValues
        Erase strDatas

        Return bolReturn
    End Function

    ''' <summary>
    ''' 署名等なし時　(システム値:なし＝"WKU11", 102, control:checkbox, 
    ''' DataI　0:未チェック 1:チェック ※DataS設定なし
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub getPrintLabelAbsentS(ByRef tblGeneral As DataTable)
        Dim intIndex As Integer

        Dim rowData As DataRow()
        rowData = tblGeneral.Select("[ID]='WKU11' AND [CodeI]=102")

        intIndex = getIndex(rowData)
        If intIndex >= 0 Then
            ' Same 1-means-True rule on the CodeI 102 row.
            mPrintLabelAbsentS(1) = (GetInteger(rowData(intIndex)("DataI")) = 1)
        End If
    End Sub

    Private Function setPrintLabelAbsentS(ByRef strComputerName As String, ByRef dbCommand() As System.Data.Common.DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim strWhere As String = "[ID]='WKU11' AND [設定端末]=" & GetSqlStringValue(strComputerName) & " AND [CodeI]=102"

        Dim strValues() As String = {"ID", "設定端末", "CodeI", "DataI"}
        Dim strDatas() As String = {"'WKU11'", GetSqlStringValue(strComputerName), "102", CStr(IIf(mPrintLabelAbsentS(1), "1", "0"))}

        Dim bolReturn As Boolean = ExecuteSql(dbCommand, intRetryCount, _
                                              GetSqlTextForUpdateG(strValues, strDatas, strWhere), _
                                              GetSqlTextForInsertG(strValues, strDatas), _
                                              Nothing)
        Erase strValues
        Erase strDatas

        Return bolReturn
    End Function

    ''' <summary>
    ''' 署名等なし時　(システム値:なし＝"WKU11", 103, control:radio, 
    ''' DataI　0:未指定 1:１件づつ印刷 2:代表で印刷, 
    ''' DataS　代表文字（先頭100文字）
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub getPrintOathLabelAbsentS(ByRef tblGeneral As DataTable)
        Dim intIndex As Integer

        Dim rowData As DataRow()
        rowData = tblGeneral.Select("[ID]='WKU11' AND [CodeI]=103")

        intIndex = getIndex(rowData)
        If intIndex >= 0 Then
            ' Same 1/2/other mapping as CodeI 101, applied to the CodeI 103 row.
            Select Case GetInteger(rowData(intIndex)("DataI"))
                Case 1
                    mPrintOathLabelAbsentS(1) = OathLabelKind.ONE_BY_ONE
                Case 2
                    mPrintOathLabelAbsentS(1) = OathLabelKind.REPRESENT
                Case Else
                    mPrintOathLabelAbsentS(1) = OathLabelKind.NONE
            End Select
            mPrintOathLabelRepresentNameS(1) = GetString(rowData(intIndex)("DataS"))
        End If
    End Sub

    Private Function setPrintOathLabelAbsentS(ByRef strComputerName As String, ByRef dbCommand() As System.Data.Common.DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim intVal As Integer
        ' NONE and any value other than the two named kinds are saved as 0.
        Select Case mPrintOathLabelAbsentS(1)
            Case OathLabelKind.ONE_BY_ONE
                intVal = 1
            Case OathLabelKind.REPRESENT
                intVal = 2
            Case Else
                intVal = 0
        End Select
        Dim strWhere As String = _
                    "[ID]='WKU11' AND [設定端末]=" & GetSqlStringValue(strComputerName) & " AND [CodeI]=103"

        Dim strValues() As String = {"ID", "設定端末", "CodeI", "DataI", "DataS"}
        Dim strDatas() As String = {"'WKU11'", _
                    GetSqlStringValue(strComputerName), _
                    "103", _
                    intVal.ToString, _
                    GetSqlStringValue(mPrintOathLabelRepresentNameS(1))}

        Dim bolReturn As Boolean = ExecuteSql(dbCommand, intRetryCount, _
                                              GetSqlTextForUpdateG(strValues, strDatas, strWhere), _
                                              GetSqlTextForInsertG(strValues, strDatas), _
                                              Nothing)
        Erase strValues
        Erase strDatas

        Return bolReturn
    End Function

    ''' <summary>
    ''' 署名等なし時　(システム値:なし＝"WKU11", 104, control:radio, 
    ''' DataS　
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub getLabelLayoutAbsent(ByRef tblGeneral As DataTable)
        Dim intIndex As Integer

        Dim rowData As DataRow()
        rowData = tblGeneral.Select("[ID]='WKU11' AND [CodeI]=104")

        intIndex = getIndex(rowData)
        If intIndex >= 0 Then
            ' Only DataS is read for CodeI 104.
            mLabelLayoutAbsent(1) = GetString(rowData(intIndex)("DataS"))
        End If
    End Sub

    Private Function setLabelLayoutAbsent(ByRef strComputerName As String, ByRef dbCommand() As System.Data.Common.DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim strWhere As String = "[ID]='WKU11' AND [設定端末]=" & GetSqlStringValue(strComputerName) & " AND [CodeI]=104"

        Dim strValues() As String = {"ID", "設定端末", "CodeI", "DataS"}
        ' The layout goes to DataS only; DataI of this row is not written.
        Dim strDatas() As String = {"'WKU11'", GetSqlStringValue(strComputerName), "104", GetSqlStringValue(mLabelLayoutAbsent(1))}

        Dim bolReturn As Boolean = ExecuteSql(dbCommand, intRetryCount, _
                                              GetSqlTextForUpdateG(strValues, strDatas, strWhere), _
                                              GetSqlTextForInsertG(strValues, strDatas), _
                                              Nothing)
        Erase strValues
        Erase strDatas

        Return bolReturn
    End Function

#End Region

#Region "旧システムの時のデータ　<90712新システムに読み替え>"

    '新システムにない時に動作している。
    '旧システムのデータがないものがあります。
    '受付制限チェック(システム値:以前＝"WKU11", 110, control:radio, 
    'DataI　0:なし 1:あり, 
    'DataS　1:チェックリストチェック 2:受付制限チェック
    Private Sub getAcceptRestrictBefore(ByRef tblGeneral As DataTable)
        Dim intIndex As Integer

        Dim rowData As DataRow()
        rowData = tblGeneral.Select("[ID]='WKU11' AND [CodeI]=110")

        intIndex = getIndex(rowData)
        If intIndex >= 0 Then
            ' DataI is stored as read; setAcceptRestrictBefore writes it back, or NULL when it is
            ' Integer.MinValue.
            mAcceptRestrictBefore(1) = GetInteger(rowData(intIndex)("DataI"))
            ' Both flags are reset to True before DataS is read, so a DataS that is empty or not a
            ' number leaves both on.
            mCheckListBefore(1) = True
            mAcceptVoteBefore(1) = True
            Dim strValue As String = GetString(rowData(intIndex)("DataS"))
            '取り出した番号で分岐
            Dim intRadio As Integer = Integer.MinValue
            ' DataS "1" turns off only the checklist flag and "2" turns off only the vote flag;
            ' any other number leaves both True.
            If Integer.TryParse(strValue, intRadio) Then
                Select Case intRadio
                    Case 1
                        mCheckListBefore(1) = False
                    Case 2
                        mAcceptVoteBefore(1) = False
                End Select
            End If
        End If
    End Sub

    Private Function setAcceptRestrictBefore(ByRef strComputerName As String, ByRef dbCommand() As System.Data.Common.DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim strWKU11_110_DataI As String
        ' The Integer.MinValue sentinel becomes the unquoted SQL NULL literal; any other value is
        ' written as its digits.
        If mAcceptRestrictBefore(1) = Integer.MinValue Then
            strWKU11_110_DataI = "NULL"
        Else
            strWKU11_110_DataI = mAcceptRestrictBefore(1).ToString
        End If

        Dim strWKU11_110_DataS As String
        ' Not binds before And here. Checklist off with vote on gives '1', checklist on with vote
        ' off gives '2', and both on or both off give '0'; read back, '0' sets both flags to True.
        If Not mCheckListBefore(1) And mAcceptVoteBefore(1) Then
            strWKU11_110_DataS = "'1'"
        ElseIf mCheckListBefore(1) And Not mAcceptVoteBefore(1) Then
            strWKU11_110_DataS = "'2'"
        Else
            strWKU11_110_DataS = "'0'"
        End If

        Dim strWhere As String = "[ID]='WKU11' AND [設定端末]=" & GetSqlStringValue(strComputerName) & " AND [CodeI]=110"

        Dim strValues() As String = {"ID", "設定端末", "CodeI", "DataI", "DataS"}
        ' DataI and DataS are passed as ready-made SQL literals, not through GetSqlStringValue.
        Dim strDatas() As String = {"'WKU11'", GetSqlStringValue(strComputerName), "110", strWKU11_110_DataI, strWKU11_110_DataS}

        Dim bolReturn As Boolean = ExecuteSql(dbCommand, intRetryCount, _
                                              GetSqlTextForUpdateG(strValues, strDatas, strWhere), _
                                              GetSqlTextForInsertG(strValues, strDatas), _
                                              Nothing)
        Erase strValues
        Erase strDatas

        Return bolReturn
    End Function

    ''' <summary>
    ''' 宣誓書ラベル印刷(システム値:以前＝"WKU11", 111, control:radio, 
    ''' DataI　0:印刷しない 1:１件づつ印刷 2:代表者で印刷, 
    ''' DataS　代表文字（先頭100文字）
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub getPrintOathLabelBefore(ByRef tblGeneral As DataTable)
        Dim intIndex As Integer

        Dim rowData As DataRow()
        rowData = tblGeneral.Select("[ID]='WKU11' AND [CodeI]=111")

        intIndex = getIndex(rowData)
        If intIndex >= 0 Then
            ' Same 1/2/other mapping to ONE_BY_ONE, REPRESENT and NONE, for the CodeI 111 row.
            Select Case GetInteger(rowData(intIndex)("DataI"))
                Case 1
                    mPrintOathLabelBefore(1) = OathLabelKind.ONE_BY_ONE
                Case 2
                    mPrintOathLabelBefore(1) = OathLabelKind.REPRESENT
                Case Else
                    mPrintOathLabelBefore(1) = OathLabelKind.NONE
            End Select
            ' The representative name is read from the same row.
            mPrintOathLabelRepresentBefore(1) = GetString(rowData(intIndex)("DataS"))
        End If

    End Sub

    Private Function setPrintOathLabelBefore(ByRef strComputerName As String, ByRef dbCommand() As System.Data.Common.DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim intVal As Integer
        ' Reverse mapping for saving: ONE_BY_ONE becomes 1, REPRESENT 2, and everything else 0.
        Select Case mPrintOathLabelBefore(1)
            Case OathLabelKind.ONE_BY_ONE
                intVal = 1
            Case OathLabelKind.REPRESENT
                intVal = 2
            Case Else
                intVal = 0
        End Select
        Dim strWhere As String = _
                    "[ID]='WKU11' AND [設定端末]=" & GetSqlStringValue(strComputerName) & " AND [CodeI]=111"

        Dim strValues() As String = {"ID", "設定端末", "CodeI", "DataI", "DataS"}
        Dim strDatas() As String = {"'WKU11'", _
                    GetSqlStringValue(strComputerName), _
                    "111", _
                    intVal.ToString, _
                    GetSqlStringValue(mPrintOathLabelRepresentBefore(1))}

        Dim bolReturn As Boolean = ExecuteSql(dbCommand, intRetryCount, _
                                              GetSqlTextForUpdateG(strValues, strDatas, strWhere), _
                                              GetSqlTextForInsertG(strValues, strDatas), _
                                              Nothing)
        Erase strValues
        Erase strDatas

        Return bolReturn
    End Function

    ''' <summary>
    ''' 宣誓書ラベル印刷(システム値:以前＝"WKU11", 112, control:radio, 
    ''' DataI　0:印刷しない 1:印刷, 
    ''' DataS　レイアウトコード
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub getPrintLabelBefore(ByRef tblGeneral As DataTable)
        Dim intIndex As Integer

        Dim rowData As DataRow()
        rowData = tblGeneral.Select("[ID]='WKU11' AND [CodeI]=112")

        intIndex = getIndex(rowData)
        If intIndex >= 0 Then
            ' One CodeI 112 row supplies both the print flag from DataI and the layout code from
            ' DataS.
            mPrintLabelBefore(1) = (GetInteger(rowData(intIndex)("DataI")) = 1)
            mLabelLayoutBefore(1) = GetString(rowData(intIndex)("DataS"))
        End If
    End Sub

    Private Function setPrintLabelBefore(ByRef strComputerName As String, ByRef dbCommand() As System.Data.Common.DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim strWhere As String = "[ID]='WKU11' AND [設定端末]=" & GetSqlStringValue(strComputerName) & " AND [CodeI]=112"

        Dim strValues() As String = {"ID", "設定端末", "CodeI", "DataI", "DataS"}
        ' The flag and the layout are written to the same row, matching how getPrintLabelBefore
        ' reads them.
        Dim strDatas() As String = {"'WKU11'", GetSqlStringValue(strComputerName), "112", _
                                    CStr(IIf(mPrintLabelBefore(1), "1", "0")), _
                                    GetSqlStringValue(mLabelLayoutBefore(1))}

        Dim bolReturn As Boolean = ExecuteSql(dbCommand, intRetryCount, _
                                              GetSqlTextForUpdateG(strValues, strDatas, strWhere), _
                                              GetSqlTextForInsertG(strValues, strDatas), _
                                              Nothing)
        Erase strValues
        Erase strDatas

        Return bolReturn
    End Function

    ''' <summary>
    ''' 宣誓書ラベル印刷(システム値:以前＝"WKU11", 113, control:comboBox, 
    ''' DataS　プリンタ名（空の時に印刷しない）
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub getLabelPrinterName(ByRef tblGeneral As DataTable)
        Dim intIndex As Integer

        Dim rowData As DataRow()
        rowData = tblGeneral.Select("[ID]='WKU11' AND [CodeI]=113")

        intIndex = getIndex(rowData)
        If intIndex >= 0 Then
            ' The printer name is taken from DataS of CodeI 113.
            mLabelPrinterName(1) = GetString(rowData(intIndex)("DataS"))
        End If
    End Sub

    Private Function setLabelPrinterName(ByRef strComputerName As String, ByRef dbCommand() As System.Data.Common.DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim strWhere As String = "[ID]='WKU11' AND [設定端末]=" & GetSqlStringValue(strComputerName) & " AND [CodeI]=113"

        Dim strValues() As String = {"ID", "設定端末", "CodeI", "DataS"}
        Dim strDatas() As String = {"'WKU11'", GetSqlStringValue(strComputerName), "113", GetSqlStringValue(mLabelPrinterName(1))}

        Dim bolReturn As Boolean = ExecuteSql(dbCommand, intRetryCount, _
                                              GetSqlTextForUpdateG(strValues, strDatas, strWhere), _
                                              GetSqlTextForInsertG(strValues, strDatas), _
                                              Nothing)
        Erase strValues
        Erase strDatas

        Return bolReturn
    End Function

#End Region

    ''' <summary>
    ''' 世論調査(システム値:以降＝"WKU21", 100, control:comboBox, 
    ''' CodeS　世論調査コード ※ＮＵＬＬの時プルダウンマスタ該当なし
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub getPollsCode(ByRef tblGeneral As DataTable)
        Dim intIndex As Integer

        Dim rowData As DataRow()
        ' The ID is fixed to WKU21, which GetSetting fetches only when mSystemBefore is False.
        rowData = tblGeneral.Select("[ID]='WKU21' AND [CodeI]=100")

        intIndex = getIndex(rowData)
        If intIndex >= 0 Then
            ' Taken from CodeS, not DataS, for this row.
            mPollsCode(1) = GetString(rowData(intIndex)("CodeS"))
        End If
    End Sub

    Private Function setPollsCode(ByRef strComputerName As String, ByRef dbCommand() As System.Data.Common.DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim strWhere As String = "[ID]='WKU21' AND [設定端末]=" & GetSqlStringValue(strComputerName) & " AND [CodeI]=100"

        Dim strValues() As String = {"ID", "設定端末", "CodeI", "CodeS"}
        ' The polls code is written to CodeS of the WKU21 CodeI 100 row under the given terminal
        ' name.
        Dim strDatas() As String = {"'WKU21'", GetSqlStringValue(strComputerName), "100", GetSqlStringValue(mPollsCode(1))}

        Dim bolReturn As Boolean = ExecuteSql(dbCommand, intRetryCount, _
                                              GetSqlTextForUpdateG(strValues, strDatas, strWhere), _
                                              GetSqlTextForInsertG(strValues, strDatas), _
                                              Nothing)
        Erase strValues
        Erase strDatas

        Return bolReturn
    End Function

#End Region

End Class
