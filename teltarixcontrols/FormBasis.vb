' Base page class for the forms. It wraps a shared MessageDialogError to log errors and build
' dialog scripts, turns DataRow and DBNull values into typed values with fallback sentinels,
' builds SQL literals and LIKE patterns according to AppGlobal.DB.Kind, formats yyyyMMdd integers
' as dates and ages, and appends operation logs to daily files. InitializeErrorBox must run with a
' non-null setting before any ShowErrorBox or OnlyOutputError overload, because those read MsgErr
' without a null check. Dialog scripts are either returned as strings or stored in
' AppGlobal.Msg.mMsgScript, where each new script replaces the one stored before it. Most helpers
' depend on AppGlobal.Format, AppGlobal.DB and AppGlobal.System being set up; only GetInteger and
' GetLong fall back when Format is Nothing.
Option Explicit On 
Option Strict On

Imports System
Imports System.Data
Imports System.Data.Common
Imports System.Drawing
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Globalization
Imports System.IO
Imports System.Text

''' <summary>
''' フォーム画面 基底クラス
''' </summary>
Public Class FormBasis : Inherits Page

    ''' <summary>システム名</summary>
    Public Const SYSTEM_NAME As String = "当日投票システム"

    ''' <summary>
    ''' 検索結果行数
    ''' </summary>
    Public Const NAME_RESULT_DATATABLE As String = "ResultDataTable"

    ''' <summary>
    ''' 参考表示投票者一覧
    ''' </summary>
    Public Const NAME_VOTERLIST_SETTING As String = "VoterListSetting"

    ''' <summary>
    ''' 選挙名選択
    ''' </summary>
    Public Const NAME_VOTELIST As String = "SenkyoMei"

    ''' <summary>
    ''' 出力種別(人数処理)
    ''' </summary>
    Public Const NAME_OUTPUTKIND As String = "OutputKind"

    ''' <summary>
    ''' 投票者データ
    ''' </summary>
    Public Const NAME_VOTERDATA As String = "VoterData"

    ''' <summary>
    ''' 選挙の検索時データ(SearchCondition_dw.aspxからはなさない) 構成変更
    ''' </summary>
    Public Const NAME_SELECT_RESULT As String = "SelectResult"

    ''' <summary>
    ''' 選挙の検索時データ(SearchCondition_dw.aspxからはなさない)
    ''' </summary>
    Public Const NAME_SEARCH_RESULT_DATA As String = "SearchResultData"

    ''' <summary>
    ''' 検索データ(投票編集系、出力系)
    ''' </summary>
    Public Const NAME_SEARCHDATA As String = "SearchData"
    ''' <summary>
    ''' ジャーナルデータ(投票編集系、出力系)
    ''' </summary>
    Public Const NAME_JOURNALDATA As String = "JournalData"

    ''' <summary>
    ''' 選挙項目選択(Session)
    ''' </summary>
    Public Const NAME_ENABLED_ELECTION As String = "EnableElection"

    ''' <summary>
    ''' ログインモード
    ''' </summary>
    Public Const NAME_LOGIN_MODE As String = "LoginMode"

    ''' <summary>同意済み判別名（プロパティ要検討）</summary>
    Public Const NAME_ISACCEPT As String = "IsAccept"

    ''' <summary>ログイン失敗連続数</summary>
    Public Const NAME_LOGIN_ERROR_COUNT As String = "LoginErrorCount"

    ''' <summary>
    ''' 検索実施の連続数(パフォーマンス計算用)
    ''' </summary>
    Public Const NAME_SEARCH_COUNT As String = "SearchCount"

    ''' <summary>
    ''' 検索結果文字列(検索後の後のｻｰﾁ用)
    ''' </summary>
    Public Const NAME_SEARCH_WHERE As String = "SearchWhere"

    ''' <summary>
    ''' 選択状態を示すテキストボックスのID格納用
    ''' </summary>
    Public Const SELECT_TEXTBOX_ID As String = "SELECT_TEXTBOX_ID"

    ''' <summary>
    ''' 選択状態を示すテキストボックス格納ラベル名
    ''' </summary>
    Public Const SELECT_TEXTBOX As String = "SELECT_TEXTBOX"

    ''' <summary>
    ''' 画像格納ディレクトリ
    ''' </summary>
    Private Const IMAGE_DIRECTORY As String = "Image"

    ''' <summary>
    ''' 画像格納ディレクトリ
    ''' </summary>
    Private Const IMAGE_DIRECTORY_SUB As String = ""
    ''' <summary>
    ''' 画像ファイル名
    ''' </summary>
    Private Const IMAGE_FILE_NAME As String = "Mirenia.ico"

    ''' <summary>
    ''' 閉じるボタンの使用制限
    ''' </summary>
    Private Const CS_NOCLOSE As Integer = &H200

    ''' <summary>
    ''' エラー表示ボックス
    ''' </summary>
    Protected MsgErr As MessageDialogError = Nothing

    Private mText As String = String.Empty
    Private mCloseBoxEnabled As Boolean = True

    Private mSizeDeffX As Integer
    Private mSizeDeffY As Integer

#Region " SQL 封印文字変換定数 "

    ''' <summary>
    ''' SQL内部でのエスケープ用に変換する文字
    ''' </summary>
    Private CHAR_ESCAPE_SQL As Char = vbTab.Chars(0)

#End Region

#Region " エラー表示ボタン制御 "

    ''' <summary>
    ''' エラー表示ボックスを初期化する
    ''' </summary>
    ''' <param name="frmOwner">エラー表示ボタンを使用するウィンドウ</param>
    ''' <param name="setSystem">システム設定情報</param>
    Protected Overridable Sub InitializeErrorBox(ByVal frmOwner As Control, _
            ByRef setSystem As SystemSetting)

        '設定がない場合は終了
        If setSystem Is Nothing Then Exit Sub

        '生成
        If Me.MsgErr Is Nothing Then
            ' The dialog is created only once per page object, so later calls keep the same dialog
            ' and only refresh its log directory. When setSystem is Nothing, the method returns
            ' before this point and MsgErr stays as it was.
            Me.MsgErr = New MessageDialogError
        End If

        '初期化
        Me.MsgErr.LogDirectoryPath = setSystem.ErrorLogDirFullPath
    End Sub
   
    ''' <summary>
    ''' エラーを出力する
    ''' </summary>
    ''' <param name="usrAccount">ユーザー情報</param>
    ''' <param name="strMessage">[入]ユーザー向けのエラーメッセージ</param>
    ''' <param name="expError">[入]エラー内容</param>
    Protected Overridable Sub OnlyOutputError(ByRef usrAccount As UserAccount, ByRef strMessage As String, ByRef expError As MessageDialogErrorException, ByRef strSql As String)
        ' The cast to Exception makes overload resolution pick the Exception version below,
        ' instead of calling this method again.
        Me.OnlyOutputError(usrAccount, strMessage, CType(expError, Exception), strSql)
    End Sub
    Protected Overridable Sub OnlyOutputError(ByRef usrAccount As UserAccount, ByRef strMessage As String, ByRef expError As Exception, ByRef strSql As String)
        ' The exception is passed to ActionFormat first, before the message fields are filled for
        ' the log entry.
        Dim strAction As String = Me.MsgErr.ActionFormat(expError)  'エラー対応方法
        'エラーログを出力
        Me.MsgErr.MessageText = strMessage          '例外メッセージ設定
        Me.MsgErr.MessageCommand = Nothing        '最後に実行していたコマンド(管理外)
        ' Unlike the display path, this path attaches the SQL text, so the SQL reaches the log
        ' that Output writes.
        Me.MsgErr.MessageSource = strSql          'SQL文
        Me.MsgErr.Output(usrAccount)                'ファイル出力
        ' ClearMessage runs after Output, and the display call below sets MessageSource to Nothing
        ' itself, so the SQL appears only in the log output.
        Me.MsgErr.ClearMessage()                    'クリア
        ' When the message is Nothing or empty, the error is only logged and no display script is
        ' produced.
        If Not strMessage Is Nothing AndAlso strMessage.Length > 0 Then
            Me.ShowErrorBox(usrAccount, strMessage) 'もともとShowのエラーメッセージがある場合該当のエラーをクリック時に出力

        End If
    End Sub
    Protected Sub ShowErrorBox(ByRef usrAccount As UserAccount, ByRef strMessage As String)
        ' The Nothing literal fits both three-argument overloads. VB picks the one that takes
        ' MessageDialogErrorException, because that type converts to Exception. That overload
        ' forwards to the Exception version, so the message is shown with no exception attached.
        Me.ShowErrorBox(usrAccount, strMessage, Nothing)
    End Sub
    Protected Sub ShowErrorBox(ByRef usrAccount As UserAccount, ByRef expError As MessageDialogErrorException)
        ' The cast to Exception sends the call to the next overload instead of back into this one.
        Me.ShowErrorBox(usrAccount, CType(expError, Exception))
    End Sub
    Protected Sub ShowErrorBox(ByRef usrAccount As UserAccount, ByRef expError As Exception)
        ' Nothing is passed as the message, so MessageText ends up Nothing and only the exception
        ' reaches the dialog, through ActionFormat.
        Me.ShowErrorBox(usrAccount, Nothing, expError)
    End Sub
    Protected Overridable Sub ShowErrorBox(ByRef usrAccount As UserAccount, ByRef strMessage As String, ByRef expError As MessageDialogErrorException)
        ' Forwards to the Sub that stores the script in AppGlobal.Msg.mMsgScript.
        Me.ShowErrorBox(usrAccount, strMessage, CType(expError, Exception))
    End Sub
    Protected Overridable Sub ShowErrorBox(ByRef usrAccount As UserAccount, ByRef strMessage As String, ByRef expError As MessageDialogErrorException, ByRef dbcCommand As DbCommand)
        ' Forwards to the function overload that attaches the command. This Sub drops the script
        ' string that the function returns.
        Me.ShowErrorBox(usrAccount, strMessage, CType(expError, Exception), dbcCommand)
    End Sub
    Protected Overridable Sub ShowErrorBox(ByRef usrAccount As UserAccount, ByRef strMessage As String, ByRef expError As MessageDialogErrorException, ByRef strSql As String)
        ' Forwards to the function overload that attaches the SQL. This Sub drops the script
        ' string that the function returns.
        Me.ShowErrorBox(usrAccount, strMessage, CType(expError, Exception), strSql)
    End Sub
    Protected Overridable Sub ShowErrorBox(ByRef usrAccount As UserAccount, ByRef strMessage As String, ByRef expError As Exception)
        ' All the forwarding overloads above end up in this display path. It resets the command
        ' and the SQL to Nothing, replacing any values an earlier call left on the shared MsgErr.
        Me.MsgErr.ActionFormat(expError)  'エラー対応方法
        Me.MsgErr.MessageText = strMessage              '例外メッセージ設定
        Me.MsgErr.MessageCommand = Nothing        '最後に実行していたコマンド(管理外)
        Me.MsgErr.MessageSource = Nothing               'SQL文
        ' The script is stored in the shared AppGlobal.Msg.mMsgScript instead of being returned,
        ' and it overwrites any script stored there earlier.
        AppGlobal.Msg.mMsgScript = Me.MsgErr.Show(usrAccount)           'メッセージ表示

    End Sub
    ''' <summary>
    ''' Returns the display script to the caller instead of storing it. The command is attached as
    ''' MessageCommand, and MessageSource is reset.
    ''' </summary>
    Protected Overridable Function ShowErrorBox(ByRef usrAccount As UserAccount, ByRef strMessage As String, ByRef expError As Exception, ByRef dbcCommand As DbCommand) As String
        Me.MsgErr.ActionFormat(expError)  'エラー対応方法
        Me.MsgErr.MessageText = strMessage              '例外メッセージ設定
        Me.MsgErr.MessageCommand = dbcCommand           '最後に実行していたコマンド
        Me.MsgErr.MessageSource = Nothing               'SQL文
        Return Me.MsgErr.Show(usrAccount)           'メッセージ表示

    End Function
    ''' <summary>
    ''' Works like the command version, but the SQL text goes in as MessageSource and MessageCommand
    ''' is reset.
    ''' </summary>
    Protected Overridable Function ShowErrorBox(ByRef usrAccount As UserAccount, ByRef strMessage As String, ByRef expError As Exception, ByRef strSql As String) As String
        Me.MsgErr.ActionFormat(expError)  'エラー対応方法

        Me.MsgErr.MessageText = strMessage              '例外メッセージ設定
        Me.MsgErr.MessageCommand = Nothing        '最後に実行していたコマンド(管理外)
        Me.MsgErr.MessageSource = strSql                'SQL文
        Return Me.MsgErr.Show(usrAccount)           'メッセージ表示

    End Function
#End Region

#Region " 情報表示制御 "

    ''' <summary>
    ''' 情報表示ボックスを表示する
    ''' </summary>
    ''' <param name="frmOwner">情報表示ボックスを使用するフォーム</param>
    ''' <param name="strMessage">[入]表示するメッセージ</param>
    Protected Overridable Sub ShowInformationBox(ByVal frmOwner As Control, ByRef strMessage As String)
        ' A new MessageDialog is made for each call. The script it produces replaces whatever
        ' AppGlobal.Msg.mMsgScript held, including an error script stored earlier.
        Dim dlgMessage As New MessageDialog()   '表示ボックス

        'メッセージを表示して終了
        AppGlobal.Msg.mMsgScript = dlgMessage.ShowInformation(frmOwner, strMessage)
        dlgMessage = Nothing
    End Sub

#End Region

#Region " 確認表示制御 "

    ''' <summary>
    ''' 確認表示ボックスを表示する
    ''' </summary>
    ''' <param name="frmOwner">確認表示ボックスを使用するフォーム</param>
    ''' <param name="strMessage">[入]表示するメッセージ</param>
    ''' <param name="bolFocusOK">[入]初期フォーカス位置(True:「OK」 False:「キャンセル」)</param>
    ''' <returns>クリックされたボタン(True:「OK」 False:「キャンセル」)</returns>
    Protected Overridable Function ShowQuestionBox(ByVal frmOwner As Control, ByRef strMessage As String, ByRef bolFocusOK As Boolean) As String
        ' The string from ShowQuestion is returned unchanged, and the caller interprets it.
        Dim dlgMessage As New MessageDialog()   '表示ボックス

        '「問い合わせ」ボタンを表示
        Dim strResult As String = dlgMessage.ShowQuestion(frmOwner, strMessage, bolFocusOK)
        dlgMessage = Nothing
        Return strResult
    End Function

#End Region

#Region " フォントを取得する "

    ''' <summary>
    ''' ユーザーが使用可能なフォントファミリーを取得する
    ''' </summary>
    ''' <returns>ユーザーが使用可能なフォントファミリー</returns>
    Protected Function GetFontFamilyForPersonal() As FontFamily
        ' Returns Nothing in three cases: no font name is configured, no installed family matches
        ' it, or enumerating the families throws.
        Dim objFontFamily As FontFamily = Nothing
        '規定値の取得
        If AppGlobal.System Is Nothing _
                OrElse AppGlobal.System.FontName Is Nothing _
                OrElse AppGlobal.System.FontName.Length <= 0 Then
            objFontFamily = Nothing
            GoTo p_exit
        End If

        '初期化
        Try
            For inti As Integer = 0 To FontFamily.Families.Length - 1
                ' Compares the family name for language 0 (the neutral language) with the
                ' configured name by exact, case-sensitive equality. The first match wins.
                If FontFamily.Families(inti).GetName(0).Equals(AppGlobal.System.FontName) Then
                    objFontFamily = FontFamily.Families(inti)
                    Exit For
                End If
            Next inti
        Catch expError As Exception
            objFontFamily = Nothing
        End Try

p_exit:
        Return objFontFamily
    End Function

#End Region

#Region " 値を取得する "

    ''' <summary>
    ''' 指定されたフィールドの値の入った行データのインデクスを取得する
    ''' </summary>
    ''' <param name="rowData">[入]行データ</param>
    ''' <param name="strField">[入]検索フィールド名</param>
    ''' <returns>rowData内のインデクス(見つかった場合) -1(見つからなかった場合)</returns>
    Protected Function GetIndex(ByRef rowData As DataRow(), ByRef strField As String) As Integer
        ' Passes True, so a field that holds only whitespace counts as empty.
        Return Me.GetIndex(rowData, strField, True)
    End Function

    ''' <summary>
    ''' 指定されたフィールドの値の入った行データのインデクスを取得する
    ''' </summary>
    ''' <param name="rowData">[入]行データ</param>
    ''' <param name="strField">[入]検索フィールド名</param>
    ''' <param name="bolEmptyIsNull">[入]行が存在し空のみの場合nullとして扱う場合 True</param>
    ''' <returns>rowData内のインデクス(見つかった場合) -1(見つからなかった場合)</returns>
    Protected Function GetIndex(ByRef rowData As DataRow(), ByRef strField As String, ByRef bolEmptyIsNull As Boolean) As Integer
        ' The result stays -1 when rowData is Nothing, when it is empty, or when every row is null
        ' or blank in that field.
        Dim intResult As Integer = -1

        'rowDataの内容を1件ずつ調べる
        If rowData Is Nothing Then GoTo p_exit
        For inti As Integer = 0 To rowData.Length - 1
            ' Item throws when strField is not a column of the row's table, and this method does
            ' not handle that exception.
            Dim bolIsNull As Boolean = IsDBNull(rowData(inti).Item(strField))

            'オプション
            If Not bolIsNull And bolEmptyIsNull Then
                Dim strTest As String = Me.GetString(rowData(inti)(strField))
                ' Example: for the values DBNull, "  " and "A", the result is index 2 with
                ' bolEmptyIsNull True and index 1 with False.
                bolIsNull = strTest.Trim().Length < 1
            End If
            If Not bolIsNull Then intResult = inti : Exit For
        Next inti

p_exit:
        '終了
        Return intResult
    End Function

    ''' <summary>
    ''' 数値を取得する
    ''' </summary>
    ''' <param name="objValue">[入]参照する値</param>
    ''' <param name="intErrorValue">[入]エラー値</param>
    ''' <returns>数値(正常に取得できた場合) intErrorValue(正常に取得できなかった場合)</returns>
    Protected Function GetInteger(ByRef objValue As Object, ByRef intErrorValue As Integer) As Integer
        ' Nothing and DBNull go straight to the error value without any parsing.
        If objValue Is Nothing Then Return intErrorValue
        If IsDBNull(objValue) Then Return intErrorValue

        '文字列を数値化して取得
        Dim intResult As Integer = intErrorValue
        If AppGlobal.Format Is Nothing Then
            ' Plain Integer.TryParse is used only when AppGlobal.Format is Nothing. It writes 0
            ' into intResult on failure, so the error value is restored explicitly. With the
            ' default styles, "12" gives 12, while "3.5" or "abc" give intErrorValue.
            If Not Integer.TryParse(objValue.ToString(), intResult) Then
                intResult = intErrorValue
            End If
        ElseIf Not AppGlobal.Format.TryParseInteger(objValue.ToString(), intResult) Then
            ' When the shared parser reports failure, its result is likewise overwritten with the
            ' error value.
            intResult = intErrorValue
        End If

        '終了
        Return intResult
    End Function

    ''' <summary>
    ''' テキストボックス内に記載されている書式化されていない(yyyy/MM/dd)の日付文字列を取り出す
    ''' </summary>
    ''' <param name="ctlTxtDate">[入]テキストボックス</param>
    ''' <returns>日付(正常に取得できた場合) DateTime.MinValue(正常に取得できなかった場合)</returns>
    Protected Function GetInputDate(ByRef ctlTxtDate As TextBox) As Date
        Dim datResult As Date = DateTime.MinValue

        'テキストボックスの内容を日付変換、その他はDateTime.MinValue
        If Not ctlTxtDate Is Nothing Then
            ' A Nothing control, or text that is blank or only whitespace, yields
            ' DateTime.MinValue without calling the parser.
            Dim sDate As String = ctlTxtDate.Text.Trim()
            If sDate.Length > 0 Then
                ' Unlike GetInteger, this method has no fallback, so AppGlobal.Format must be set
                ' before it is called with non-blank text.
                If Not AppGlobal.Format.TryParseDate(sDate, datResult) Then
                    datResult = DateTime.MinValue
                End If
            End If
        End If

        '終了
        Return datResult
    End Function

    ''' <summary>
    ''' 数値を取得する
    ''' </summary>
    ''' <param name="objValue">[入]参照する値</param>
    ''' <returns>数値(正常に取得できた場合) Integer.MinValue(正常に取得できなかった場合)</returns>
    Protected Function GetInteger(ByRef objValue As Object) As Integer
        ' Integer.MinValue is the "no value" sentinel that GetDateIntJP and GetDateIntAge test
        ' for.
        Return Me.GetInteger(objValue, Integer.MinValue)
    End Function

    ''' <summary>
    ''' 数値を取得する
    ''' </summary>
    ''' <param name="objValue">[入]参照する値</param>
    ''' <param name="intErrorValue">[入]エラー値</param>
    ''' <returns>数値(正常に取得できた場合) intErrorValue(正常に取得できなかった場合)</returns>
    Protected Function GetLong(ByRef objValue As Object, ByRef intErrorValue As Long) As Long
        If objValue Is Nothing Then Return intErrorValue
        If IsDBNull(objValue) Then Return intErrorValue

        '文字列を数値化して取得
        Dim intResult As Long = intErrorValue
        If AppGlobal.Format Is Nothing Then
            ' Follows the same rule as GetInteger: Long.TryParse leaves 0 on failure, so the error
            ' value is restored.
            If Not Long.TryParse(objValue.ToString(), intResult) Then
                intResult = intErrorValue
            End If
        ElseIf Not AppGlobal.Format.TryParseLong(objValue.ToString(), intResult) Then
            intResult = intErrorValue
        End If

        '終了
        Return intResult
    End Function

    ''' <summary>
    ''' 数値を取得する
    ''' </summary>
    ''' <param name="objValue">[入]参照する値</param>
    ''' <returns>数値(正常に取得できた場合) Long.MinValue(正常に取得できなかった場合)</returns>
    Protected Function GetLong(ByRef objValue As Object) As Long
        ' Long.MinValue marks "no value", mirroring GetInteger.
        Return Me.GetLong(objValue, Long.MinValue)
    End Function

    ''' <summary>
    ''' 選挙区分を取得する
    ''' </summary>
    ''' <param name="objValue">[入]参照する値</param>
    ''' <returns>選挙区分(正常に取得できた場合) ElectionListKind.NONE(正常に取得できなかった場合)</returns>
    Protected Function GetListKind(ByRef objValue As Object) As ElectionListKind
        Dim enmKindNone As ElectionListKind = ElectionListKind.NONE
        ' DBNull returns NONE without parsing. Any other value goes through GetInteger, which
        ' turns an unparsable value into Integer.MinValue before the cast.
        If IsDBNull(objValue) Then Return enmKindNone
        '数値化してノーマルに取得
        Try
            Return CType(Me.GetInteger(objValue), ElectionListKind)
        Catch expError As Exception
            Return enmKindNone
        End Try
    End Function

    ''' <summary>
    ''' DATETIME列検索条件を取得する
    ''' </summary>
    ''' <param name="datDate">検索する日付</param>
    ''' <returns>SQL文</returns>
    Protected Function GetSqlDateTimeValue(ByRef datDate As DateTime) As String
        ' Date literal formatting is delegated entirely to AppGlobal.DB, and this wrapper adds
        ' nothing to it.
        Return AppGlobal.DB.GetSqlDateTimeValue(datDate)
    End Function

    ''' <summary>
    ''' TIME列検索条件を取得する
    ''' </summary>
    ''' <param name="datDate">検索する日付</param>
    ''' <returns>SQL文</returns>
    Protected Function GetSqlTimeValue(ByRef datDate As DateTime) As String
        Return AppGlobal.DB.GetSqlTimeValue(datDate)
    End Function

    ''' <summary>
    ''' ユーザー入力された文字列からDATETIME列検索条件を組み立てる
    ''' </summary>
    ''' <param name="datDate">検索する日付</param>
    ''' <returns>SQL文(日付が"="で扱える場合) String.Empty(検索できない場合)</returns>
    Protected Function GetSqlDayValue(ByRef datDate As DateTime) As String
        ' Passes True for bolMinValueNull, so an unset date (MinValue) is requested in its NULL
        ' form.
        Return Me.GetSqlDayValue(datDate, True)
    End Function

    ''' <summary>
    ''' ユーザー入力された文字列からDATETIME列検索条件を組み立てる
    ''' </summary>
    ''' <param name="datDate">検索する日付</param>
    ''' <param name="bolMinValueNull">未入力状態(MinValue)をNULL指定で返す場合True</param>
    ''' <returns>SQL文(日付が"="で扱える場合) String.Empty(検索できない場合)</returns>
    Protected Function GetSqlDayValue(ByRef datDate As DateTime, ByRef bolMinValueNull As Boolean) As String
        Return AppGlobal.DB.GetSqlDayValue(datDate, bolMinValueNull)
    End Function
    ''' <summary>
    ''' 文字列をSQL文向け'で囲われた文字列に変換する
    ''' </summary>
    ''' <param name="strWord">[入]変換する単語</param>
    ''' <returns>SQL文</returns>
    ''' <remarks>入力文字列内の'は2重に'''へと変換</remarks>
    Protected Function GetSqlStringValue(ByVal strWord As String) As String

        ' Nothing becomes the bare keyword NULL rather than a quoted string, while an empty string
        ' becomes ''.
        If strWord Is Nothing Then Return "NULL"

        '「'」がある場合「''」に変換
        If strWord.IndexOf("'"c) >= 0 Then
            ' Doubling the quotes keeps the value inside a single SQL literal. For example, it's
            ' becomes 'it''s' after the wrapping below.
            strWord = strWord.Replace("'", "''")
        End If

        'SQL文へ
        Return "'" & strWord & "'"
    End Function

    ''' <summary>
    ''' ユーザー入力された生年月日文字列をDATETIME列検索条件へ変換する
    ''' </summary>
    ''' <param name="strField">カラム名</param>
    ''' <param name="datInput">入力された日付</param>
    ''' <param name="strInput">入力された文字列</param>
    ''' <returns>SQL文</returns>
    Protected Function GetSqlBirthdayWild(ByRef strField As String, ByRef datInput As DateTime, ByRef strInput As String) As String
        ' An unset date gives an empty condition. Otherwise strInput must be non-empty, because
        ' its last character is read below.
        If datInput = Date.MinValue Then Return String.Empty
        Dim strFormat As String

        '検索パターンにより文字列を作成
        Select Case strInput.Chars(strInput.Length - 1)
            Case "年"c
                strFormat = "yyyyMMdd".Substring(0, 4)
                ' The bounds are exclusive and padded with zeros. If ToGG renders 1980 for "yyyy",
                ' the condition is F>19800000 AND F<19810000, which covers 19800101 through
                ' 19801231.
                Return strField & ">" & AppGlobal.Format.ToGG(datInput, strFormat) & "0000 AND " &
                       strField & "<" & AppGlobal.Format.ToGG(datInput.AddYears(1), strFormat) & "0000"

            Case "月"c
                strFormat = "yyyyMMdd".Substring(0, 6)
                ' For December, AddMonths(1) rolls into the next year: 198012 gives F>19801200 AND
                ' F<19810100.
                Return strField & ">" & AppGlobal.Format.ToGG(datInput, strFormat) & "00 AND " &
                       strField & "<" & AppGlobal.Format.ToGG(datInput.AddMonths(1), strFormat) & "00"
            Case Else
                Return strField & "=" & AppGlobal.Format.ToGG(datInput, "yyyyMMdd")
        End Select
    End Function

    ''' <summary>
    '''  文字列をSQL文向け形式へ変換する
    ''' </summary>
    ''' <param name="strWord">[入]変換する単語</param>
    ''' <param name="intKind">[入]0 前方一致 正の値 後方一致 負の値 中間一致</param>
    ''' <returns>SQL文</returns>
    ''' <remarks>入力文字列内の'は2重に'''へと変換</remarks>
    Protected Function GetSqlOutWild(ByVal strWord As String, ByRef intKind As Integer) As String

        ' Nothing is treated as an empty word, so a pattern is still built, for example '%' for a
        ' prefix match. Quotes are doubled before any wildcard handling.
        If strWord Is Nothing Then
            strWord = String.Empty
        ElseIf strWord.IndexOf("'"c) >= 0 Then
            strWord = strWord.Replace("'", "''")
        End If

        'SQL文に変換
        Select Case AppGlobal.DB.Kind
            Case DatabaseKind.SqlServer
                'ワイルドカード変換
                Dim blnEscape As Boolean = False
                ' Each LIKE special character gets the tab escape character in front of it, and
                ' the ESCAPE clause is added only if at least one such character was found.
                ' Example: 50% with intKind 0 becomes '50<tab>%%' ESCAPE '<tab>'; the first % is
                ' literal and the second is the wildcard.
                If strWord.IndexOf("%"c) >= 0 Then strWord = strWord.Replace("%", CHAR_ESCAPE_SQL & "%") : blnEscape = True
                If strWord.IndexOf("["c) >= 0 Then strWord = strWord.Replace("[", CHAR_ESCAPE_SQL & "[") : blnEscape = True
                If strWord.IndexOf("]"c) >= 0 Then strWord = strWord.Replace("]", CHAR_ESCAPE_SQL & "]") : blnEscape = True
                If strWord.IndexOf("_"c) >= 0 Then strWord = strWord.Replace("_", CHAR_ESCAPE_SQL & "_") : blnEscape = True

                ' An intKind of 0 appends % (prefix match), a positive value prepends it (suffix
                ' match), and a negative value does both (contains match).
                If intKind = 0 Then
                    '前方一致の場合
                    strWord = strWord & "%"
                ElseIf intKind > 0 Then
                    '後方一致の場合
                    strWord = "%" & strWord
                Else
                    '中間一致の場合
                    strWord = "%" & strWord & "%"
                End If

                'エスケープ文字追加
                If blnEscape Then
                    ' The ESCAPE clause follows the closing quote, so it applies to this LIKE
                    ' pattern.
                    strWord = "'" & strWord & "' ESCAPE '" & CHAR_ESCAPE_SQL & "'"
                Else
                    'SQL文へ
                    strWord = "'" & strWord & "'"
                End If

            Case DatabaseKind.MdbJet, DatabaseKind.MdbJetDouble

                '特殊文字前後の置換用文字列
                Dim strPerBefore As String = ControlChars.Tab   '特殊文字の前につける文字
                Dim strPerAfter As String = ControlChars.Tab & ControlChars.Tab '特殊文字の後につける文字

                Dim blnEscape As Boolean = False    'エスケープする場合True
                If strWord.IndexOf("%"c) >= 0 Then strWord = strWord.Replace("%", strPerBefore & "%" & strPerAfter) : blnEscape = True
                If strWord.IndexOf("_"c) >= 0 Then strWord = strWord.Replace("_", strPerBefore & "_" & strPerAfter) : blnEscape = True
                If strWord.IndexOf("["c) >= 0 Then strWord = strWord.Replace("[", strPerBefore & "[" & strPerAfter) : blnEscape = True
                If strWord.IndexOf("]"c) >= 0 Then strWord = strWord.Replace("]", strPerBefore & "]" & strPerAfter) : blnEscape = True
                If strWord.IndexOf("!"c) >= 0 Then strWord = strWord.Replace("!", strPerBefore & "!" & strPerAfter) : blnEscape = True
                If strWord.IndexOf("-"c) >= 0 Then strWord = strWord.Replace("-", strPerBefore & "-" & strPerAfter) : blnEscape = True
                If strWord.IndexOf("#"c) >= 0 Then strWord = strWord.Replace("#", strPerBefore & "#" & strPerAfter) : blnEscape = True

                If blnEscape Then
                    ' The double-tab placeholder must be replaced before the single tab, or
                    ' replacing the single tab would split it apart. Example: a_b becomes
                    ' a<tab>_<tab><tab>b, then a<tab>_]b, then a[_]b, and with a negative intKind
                    ' the result is '%a[_]b%'.
                    strWord = strWord.Replace(strPerAfter, "]")
                    strWord = strWord.Replace(strPerBefore, "[")
                End If

                If intKind = 0 Then
                    '前方一致の場合
                    strWord = "'" & strWord & "%'"
                ElseIf intKind > 0 Then
                    '後方一致の場合
                    strWord = "'%" & strWord & "'"
                Else
                    '中間一致の場合
                    strWord = "'%" & strWord & "%'"
                End If

            ' Other database kinds get a plain quoted literal with no wildcards added, so intKind
            ' has no effect for them.
            Case Else
                'そのまま使用
                'SQL文へ
                strWord = "'" & strWord & "'"
        End Select

        Return strWord
    End Function

    ''' <summary>
    '''  文字列を取得する
    ''' </summary>
    ''' <param name="objValue">[入]参照する値</param>
    ''' <param name="strNullValue">[入]値が存在しない場合の値</param>
    ''' <returns>数値(正常に取得できた場合) ""(nullの場合)</returns>
    Protected Function GetString(ByRef objValue As Object, ByRef strNullValue As String) As String
        ' Nothing and DBNull return the caller's fallback value, which the one-argument overload
        ' sets to an empty string.
        If objValue Is Nothing Then Return strNullValue
        If IsDBNull(objValue) Then Return strNullValue
        Try
            ' DirectCast succeeds only for actual strings. Any other type throws
            ' InvalidCastException and falls back to ToString, so the Integer 5 gives "5".
            Return DirectCast(objValue, String)
        Catch expError As Exception
            Return objValue.ToString
        End Try
    End Function

    ''' <summary>
    ''' 文字列を取得する
    ''' </summary>
    ''' <param name="objValue">[入]参照する値</param>
    ''' <returns>数値(正常に取得できた場合) ""(nullの場合)</returns>
    Protected Function GetString(ByRef objValue As Object) As String
        Return Me.GetString(objValue, String.Empty)
    End Function

    ''' <summary>
    ''' 投票状態区分を取得する
    ''' </summary>
    ''' <param name="objValue">[入]参照する値</param>
    ''' <returns>整理区分(正常に取得できた場合) VoteStateKind.NONE(正常に取得できなかった場合)</returns>
    Protected Function GetVoteStateKind(ByVal objValue As Object) As VoteStateKind
        Dim enmKindNone As VoteStateKind = VoteStateKind.NONE
        Try
            ' No DBNull test is needed here, because GetInteger already maps Nothing and DBNull to
            ' Integer.MinValue before the cast.
            Return CType(Me.GetInteger(objValue), VoteStateKind)
        Catch expError As Exception
            Return enmKindNone
        End Try
    End Function

#End Region

#Region " Formatを取得する "

    ''' <summary>
    ''' 指定の和暦形式にフォーマットを取得する(-一定数字)
    ''' </summary>
    ''' <param name="objValue">対象のデータ</param>
    ''' <returns>文字列</returns>
    Protected Function GetDateIntJP(ByRef objValue As Object) As String
        ' Uses the default pattern gy年M月d日 with the NORMAL era text kind.
        Return Me.GetDateIntJP(objValue, "gy年M月d日", EraNameTextKind.NORMAL)
    End Function
    ''' <summary>
    ''' 指定の和暦形式にフォーマットを取得する(-一定数字)
    ''' </summary>
    ''' <param name="objValue">対象のデータ</param>
    ''' <param name="strFormat">IFormat</param>
    ''' <param name="enmKind">年号の種別</param>
    ''' <returns>文字列</returns>
    Protected Function GetDateIntJP(ByRef objValue As Object, ByRef strFormat As String, ByRef enmKind As EraNameTextKind) As String
        ' The value is read as a yyyyMMdd integer. DBNull, unparsable values and negative values
        ' all give an empty string.
        If IsDBNull(objValue) Then Return String.Empty
        Dim intResult As Integer = Me.GetInteger(objValue)
        If intResult = Integer.MinValue Then Return String.Empty
        'マイナスは初期化
        If intResult < 0 Then Return String.Empty
        'IIntを入れてフォーマット
        Dim strResultIDx As String
        Dim strDateSprit As String = AppGlobal.Format.IntDateSprit(intResult)
        Dim strResultJP As String = AppGlobal.Format.ToJP(strDateSprit, strFormat, enmKind)
        ' When ToJP returns its input unchanged, the date is built by hand. The runs of g/y, M and
        ' d in the format are replaced by the year, month and day digits, in that order.
        If strResultJP.Equals(strDateSprit) Then

            strResultIDx = strFormat
            '年の処理
            '年号の初期位置
            Dim inti As Integer
            Dim intIndexS, intIndexE As Integer
            intIndexS = strResultIDx.IndexOf("g"c)
            ' The year run starts at the first g, or at the first y when there is no g, and
            ' extends over the y characters that follow. With gy年M月d日 it covers positions 0 to 1.
            If intIndexS < 0 Then intIndexS = strResultIDx.IndexOf("y"c)
            If intIndexS >= 0 Then
                'フォーマット設定年
                intIndexE = strResultIDx.Length - 1
                For inti = intIndexS + 1 To strResultIDx.Length - 1
                    If Not strResultIDx.Chars(inti) = "y"c Then intIndexE = inti - 1 : Exit For
                Next
                ' Example with 19800315 and the default format: 19800315 \ 10000 = 1980 replaces
                ' positions 0 to 1, giving 1980年M月d日.
                strResultIDx = replaceForGetDateIntJP(intResult \ 10000, strResultIDx, intIndexS, intIndexE)
            End If
            '月の処理
            '月の初期位置
            intIndexS = strResultIDx.IndexOf("M"c)
            ' The search runs on the partly filled string. The inserted digits contain no M or d,
            ' so they are never taken for placeholders.
            If intIndexS >= 0 Then
                'フォーマット設定
                intIndexE = strResultIDx.Length - 1
                For inti = intIndexS + 1 To strResultIDx.Length - 1

                    If Not strResultIDx.Chars(inti) = "M"c Then intIndexE = inti - 1 : Exit For
                Next
                ' \ binds tighter than Mod, so 19800315 \ 100 Mod 100 is 198003 Mod 100 = 3,
                ' giving 1980年3月d日.
                strResultIDx = replaceForGetDateIntJP(intResult \ 100 Mod 100, strResultIDx, intIndexS, intIndexE)
            End If

            '日の処理
            '日の初期位置
            intIndexS = strResultIDx.IndexOf("d"c)
            If intIndexS >= 0 Then
                'フォーマット設定
                intIndexE = strResultIDx.Length - 1
                For inti = intIndexS + 1 To strResultIDx.Length - 1
                    If Not strResultIDx.Chars(inti) = "d"c Then intIndexE = inti - 1 : Exit For
                Next
                ' 19800315 Mod 100 = 15 fills the d run, giving 1980年3月15日.
                strResultIDx = replaceForGetDateIntJP(intResult Mod 100, strResultIDx, intIndexS, intIndexE)
            End If

            ' A format with no g, y, M or d stays unchanged, and in that case the method returns
            ' an empty string.
            If strResultIDx.Equals(strFormat) Then
                strResultIDx = String.Empty
            End If

        Else
            ' When ToJP produced a different string, that result is used as it is.
            strResultIDx = strResultJP
        End If
        Return strResultIDx
    End Function
    ''' <summary>
    ''' 日の部分を挿入する
    ''' </summary>
    ''' <param name="intValue">整数</param>
    ''' <param name="strFormat">フォーマット</param>
    ''' <param name="intIndexS">初期位置</param>
    ''' <param name="intIndexE">最終位置</param>
    ''' <returns>後処理の文字列</returns>
    Private Function replaceForGetDateIntJP(ByRef intValue As Integer, ByRef strFormat As String, ByRef intIndexS As Integer, ByRef intIndexE As Integer) As String
        ' A negative start index leaves the format unchanged.
        If intIndexS < 0 Then Return strFormat
        Dim strValue As String = intValue.ToString
        Dim intValueLength As Integer
        ' The run width sets the minimum number of digits. Month 3 in an MM run becomes 03, but a
        ' longer value is not truncated: year 1980 in a two-character gy run stays 1980.
        intValueLength = intIndexE - intIndexS + 1
        '文字列が短いので0詰
        If intValueLength > 0 Then strValue = strValue.PadLeft(intValueLength, "0"c)
        If intIndexS > 0 Then
            'フォーマットの最初に文字列が存在する場合
            strValue = strFormat.Substring(0, intIndexS) & strValue
        End If

        ' The text before and after the run is kept, so only the characters from intIndexS to
        ' intIndexE are replaced.
        If intIndexE < strFormat.Length - 1 Then
            'フォーマットの後ろに文字列が存在する場合
            strValue = strValue & strFormat.Substring(intIndexE + 1, strFormat.Length - 1 - intIndexE)
        End If
        Return strValue
    End Function
    ''' <summary>
    ''' 指定の和暦形式にフォーマットを取得する(-一定数字)
    ''' </summary>
    ''' <param name="objBirthday">対象のデータ</param>
    ''' <param name="datBasis">基準の日付</param>
    ''' <returns>年齢</returns>
    Protected Function GetDateIntAge(ByRef objBirthday As Object, ByRef datBasis As DateTime) As Integer
        ' DBNull, unparsable and negative birthdays return Integer.MinValue. Any other value is
        ' taken as a yyyyMMdd integer.
        If IsDBNull(objBirthday) Then Return Integer.MinValue
        Dim intResult As Integer = Me.GetInteger(objBirthday)
        If intResult = Integer.MinValue Then Return Integer.MinValue
        'マイナスは初期化
        If intResult < 0 Then Return Integer.MinValue
        'IIntを入れてフォーマット
        Return GetAge(intResult, datBasis)
    End Function

    ''' <summary>
    ''' 年齢の取得
    ''' </summary>
    ''' <param name="intBirthday">Int型の誕生日</param>
    ''' <param name="datBasis">基準の日付</param>
    ''' <returns>年齢</returns>
    Protected Function GetAge(ByRef intBirthday As Integer, ByRef datBasis As DateTime) As Integer
        ' Subtracting one yyyyMMdd number from another and dividing by 10000 counts completed
        ' years, because the month-day part stays below 10000. Born 19800315: on 20000314 the
        ' difference is 199999, which gives 19; on 20000315 it is 200000, which gives 20.
        Dim intResult As Integer
        '無指定の場合
        If intBirthday = Integer.MinValue Then Return Integer.MinValue

        '年齢計算
        intResult = (AppGlobal.Format.ParseInteger(AppGlobal.Format.ToGG(datBasis, "yyyyMMdd")) - intBirthday) \ 10000

        'マイナスは初期化
        If intResult < 0 Then Return Integer.MinValue

        Return intResult
    End Function
    Protected Function GetAge(ByRef datBirthday As DateTime, ByRef datBasis As DateTime) As Integer
        Dim intBirthday As Integer
        Dim intBasis As Integer
        Dim intResult As Integer
        ' Uses the same yyyyMMdd arithmetic as the Integer overload, with both dates rendered
        ' through ToGG and parsed. A birthday after the basis date gives Integer.MinValue.
        intBirthday = AppGlobal.Format.ParseInteger(AppGlobal.Format.ToGG(datBirthday, "yyyyMMdd"))

        intBasis = AppGlobal.Format.ParseInteger(AppGlobal.Format.ToGG(datBasis, "yyyyMMdd"))

        intResult = (intBasis - intBirthday) \ 10000

        If intResult < 0 Then
            Return Integer.MinValue
        Else
            Return intResult
        End If

    End Function

    ''' <summary>
    ''' 指定の形式にフォーマットを取得する
    ''' </summary>
    ''' <param name="objValue">対象のデータ</param>
    ''' <returns>フォーマットされたデータ</returns>
    Protected Function GetDate(ByRef objValue As Object) As DateTime
        ' DateTime.MinValue also serves as the "no value" result.
        Return Me.GetDate(objValue, DateTime.MinValue)
    End Function

    ''' <summary>
    ''' 指定の形式にフォーマットを取得する
    ''' </summary>
    ''' <param name="objValue">対象のデータ</param>
    ''' <param name="datErrorValue">エラー処理があったときの値</param>
    ''' <returns>フォーマットされたデータ</returns>
    Protected Function GetDate(ByRef objValue As Object, ByRef datErrorValue As DateTime) As DateTime

        '値がない場合
        If objValue Is Nothing Then Return datErrorValue
        If IsDBNull(objValue) Then Return datErrorValue

        Try
            ' CType from Object goes through the VB runtime conversion, which also accepts date
            ' strings. Anything it cannot convert is caught, and datErrorValue is returned.
            Return CType(objValue, DateTime)
        Catch expError As Exception
            Return datErrorValue
        End Try

    End Function

#End Region

#Region " ログ出力 "

    ''' <summary>ログ出力 書き込みに失敗したログの保持先</summary>
    Private mLogOperateSave As ArrayList

    ''' <summary>ログ出力 ファイル名作成用の日付書式</summary>
    Private mLogOperateDateFormat As CultureInfo

    ''' <summary>
    ''' 画面遷移ログを出力する
    ''' </summary>
    ''' <param name="usrAccount">[入]ログイン情報(ファイルの名前に含まれる)</param>
    ''' <param name="strTitle">[入]操作名(操作内容の名称)</param>
    Protected Sub OutputFormActionLog(ByRef usrAccount As UserAccount, ByRef strTitle As String, ByRef strOperate As String)
        ' The action prefix names the files for the screen transition log.
        Me.logOperateOutput("action", usrAccount, strTitle, strOperate)
    End Sub

    ''' <summary>
    ''' ユーザーの具体的な操作内容をログに出力する
    ''' </summary>
    ''' <param name="strTitle">[入]操作名(操作内容の名称)</param>
    Protected Sub OutputOperateLog(ByRef usrAccount As UserAccount, ByRef strTitle As String, ByRef strOperate As String)
        ' The oprate prefix is used as spelled here, and it keeps these entries in files separate
        ' from the action ones.
        Me.logOperateOutput("oprate", usrAccount, strTitle, strOperate)

    End Sub

    ''' <summary>
    ''' ログ出力
    ''' </summary>
    ''' <param name="strHeader">[入]先頭文字(ファイルの先頭文字列)</param>
    ''' <param name="usrAccount">[入]ログイン情報(ファイルの名前に含まれる)</param>
    ''' <param name="strTitle">[入]操作名(操作内容の名称)</param>
    Private Overloads Sub logOperateOutput(ByRef strHeader As String, _
            ByRef usrAccount As UserAccount, ByRef strTitle As String, ByRef strOperate As String)

        '基本情報取得
        Dim strFileName As String = Nothing
        Dim strUserID As String = Nothing     'ユーザーID
        Dim strLogData As String            '書き込みログ文字列

        '1日は1ファイルに保存
        'ファイル名取得
        Dim datLog As DateTime = DateTime.Now                        'ログ書き込み時間
        ' Each prefix, day and user gets one file, named from the prefix, the yyyyMMdd digits, the
        ' user ID and .log. Without an account, the ID part is empty. When mLogOperateDateFormat
        ' is Nothing, ToString uses the current culture.
        strFileName = strHeader & datLog.ToString("yyyyMMdd", Me.mLogOperateDateFormat) & If(usrAccount Is Nothing, String.Empty, usrAccount.UserID) & ".log"

        'ユーザーID取得
        strUserID = Nothing
        If Not usrAccount Is Nothing Then
            strUserID = usrAccount.UserID
        End If
        'ユーザーID不明の場合
        If String.IsNullOrEmpty(strUserID) Then
            ' This placeholder goes only into the entry text. The file name above uses an empty
            ' ID, so all entries without a user share one file per day and prefix.
            strUserID = "(未設定)"
        End If

        '共通項目まで設定
        strLogData = "----------------------------------------" _
                   & ControlChars.NewLine & "操作種別" & ControlChars.Tab & strTitle _
                   & ControlChars.NewLine & "操作日時" & ControlChars.Tab & datLog.ToString("yyyy/MM/dd HH:mm:ss") _
                   & ControlChars.NewLine & "操作ユーザー" & ControlChars.Tab & strUserID

        '操作時の場合
        If Not String.IsNullOrEmpty(strOperate) Then
            ' The operation detail follows a blank line after the common header lines, and empty
            ' detail adds nothing.
            strLogData &= ControlChars.NewLine & ControlChars.NewLine & strOperate
        End If

        'データ書き込み失敗の場合
        If Not Me.logOperateWriteText(strFileName, strLogData) Then
            ' Entries that could not be written are kept in mLogOperateSave as file name and text
            ' pairs.
            Me.logOperateSaveText(strFileName, strLogData)
        End If
    End Sub

    ''' <summary>
    ''' ログデータをメモリ上に記録する
    ''' </summary>
    ''' <param name="strFileName">[入]ログファイル名</param>
    ''' <param name="strLogData">[入]書き込むデータ</param>
    Private Sub logOperateSaveText(ByRef strFileName As String, ByRef strLogData As String)
        '箱作成
        If Me.mLogOperateSave Is Nothing Then Me.mLogOperateSave = New ArrayList

        'データ追加
        Me.mLogOperateSave.Add(New String() {strFileName, strLogData})
    End Sub

    ''' <summary>
    ''' ログデータをファイルに書き込む
    ''' </summary>
    ''' <param name="strFileName">[入]ログファイル名</param>
    ''' <param name="strLogData">[入]書き込むデータ</param>
    ''' <returns>True:書き込み成功/False:書き込み失敗</returns>
    Private Function logOperateWriteText(ByRef strFileName As String, ByRef strLogData As String) As Boolean

        'データなしの場合
        If String.IsNullOrEmpty(strFileName) Or String.IsNullOrEmpty(strLogData) Then Return True
        'ディレクトリ無指定の場合
        If AppGlobal.System Is Nothing Then Return False
        'ディレクトリ作成
        Dim strFolder As String = MessageDialogError.ReadyLogDirectory(AppGlobal.System.ErrorLogDirFullPath)
        'ディレクトリ無し
        If strFolder Is Nothing Then Return False

        '存在するかチェックしてファイル作成
        Dim strLogFile As String = Path.Combine(strFolder, strFileName)
        ' Operation logs are written into the error log directory, and the file is created first
        ' when it is missing.
        Dim infLogFile As FileInfo = New FileInfo(strLogFile)
        Dim fs As FileStream = Nothing
        Try
            If Not infLogFile.Exists Then
                ' The FileStream returned by Create is disposed in Finally, so its handle does not
                ' block the StreamWriter that opens the same file below.
                fs = infLogFile.Create()
            End If
        Catch expError As Exception
            'ファイル作成失敗の場合
            strLogFile = Nothing
        Finally
            If fs IsNot Nothing Then fs.Dispose()
            fs = Nothing
            infLogFile = Nothing
        End Try

        'ファイル書き込み
        Dim blnResult As Boolean = True
        Dim spWrite As StreamWriter = Nothing
        Try
            ' The file is opened in append mode with UTF-8. If creation failed above, strLogFile
            ' is Nothing, so the constructor throws and the result becomes False.
            spWrite = New StreamWriter(strLogFile, True, Encoding.UTF8)
            spWrite.WriteLine(strLogData)
        Catch expError As Exception
            blnResult = False
        Finally
            ' Close runs in Finally, so the file is released even when WriteLine fails.
            If Not spWrite Is Nothing Then spWrite.Close() : spWrite = Nothing
        End Try

        Return blnResult
    End Function

#End Region

End Class
