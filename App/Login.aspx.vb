Imports System.Web
Imports System.Web.UI

Partial Public Class Login
    Inherits FormBasis
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Outcome of startConnect and DummyRead: 正常 on success, エラー接続 when the dummy read's exception
    ''' names an unreachable server, エラーその他 for other failures or missing database settings.
    ''' </summary>
    Private Enum ConnectResult
        正常
        エラー接続
        エラーその他
    End Enum

    ' ログイン試行回数
    Private Const LOGIN_ERROR_RETRY_MAX As Integer = 3
    ' アカウント設定画面表示
    Private Const SET_ACCOUNT_ID As String = "goma"

    ' フォーム初期化済フラグ
    Private mInitialized As Boolean = False
    ' ログイン試行回数
    Private mLoginErrorCount As Integer = 0
    ' ログインID
    Private mLoginID As String = String.Empty
    ' ログインパスワード
    Private mLoginPSWD As String = String.Empty
    ' 表示専用フラグ
    Private mReadOnlyFlg As Boolean = False

    ' 処理状況チェック用
    Private Const KEY_PROCESS As String = "ProcessCheck"
    ' 親機IPアドレス用
    Private Const KEY_OYAIP As String = "OyaIPAddress"

    ''' <summary>
    ''' True only when the ProcessCheck app setting parses to True; Page_Load reads it together with
    ''' AppGlobal.System.SystemBefore.
    ''' </summary>
    Private mProcessCheck As Boolean = False    
    ''' <summary>
    ''' Filled from the OyaIPAddress app setting only when ProcessCheck is on; otherwise it stays
    ''' empty.
    ''' </summary>
    Private mOyaIPAddress As String = String.Empty

    ' ログインモード
    Private mLoginMode As Boolean = False


    ' ログイン時イベント設定定数
    Private Const LOGIN_BUTTON_CLICK As String = "<script type='text/JavaScript'>document.getElementById('btnLogin').click();</script>"

    ''' <summary>
    ''' 初期化（仮処理）
    ''' </summary>
    ''' <param name="sender">イベントの発生源</param>
    ''' <param name="e"></param>
    ''' <remarks>
    ''' データベース接続のため</remarks>
    Protected Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init

        ' データベースチェック
        If AppGlobal.DB Is Nothing Then
            ' Each shared AppGlobal object is created only when it is still Nothing, so an
            ' instance already held by AppGlobal is kept rather than replaced.
            AppGlobal.DB = New Database()
        End If

        ' フォーマット情報クラス生成チェック
        If AppGlobal.Format Is Nothing Then
            AppGlobal.Format = New FormatValue()
        End If

        ' システム設定情報クラスチェック
        If AppGlobal.System Is Nothing Then
            AppGlobal.System = New SystemSetting()
        End If

        ' 端末設定情報クラスチェック
        If AppGlobal.Terminal Is Nothing Then
            AppGlobal.Terminal = New TerminalSetting()
        End If
        ' ログインユーザー管理
        If AppGlobal.User Is Nothing Then
            AppGlobal.User = New UserAccount()
        End If

        ' 選挙情報クラスチェック
        If AppGlobal.Election Is Nothing Then
            AppGlobal.Election = New ElectionInformation()
        End If

        '端末設定情報クラスのシステム名種別設定(web.configに記載したパラメータから設定する)
        AppGlobal.Terminal.SystemNameKind = TerminalSetting.SystemNameKindConfig

        ' 処理状況チェック
        Dim lprocess As String = System.Configuration.ConfigurationManager.AppSettings(KEY_PROCESS)

        ' A missing ProcessCheck key leaves the flag False.
        If lprocess <> "" Then
            ' The VB CType conversion accepts "True"/"False" text or numbers, and throws
            ' InvalidCastException for other text, which would fail page init.
            Dim procFlg As Boolean = CType(lprocess, Boolean)
            If procFlg Then
                mProcessCheck = procFlg

                Me.mOyaIPAddress = System.Configuration.ConfigurationManager.AppSettings(KEY_OYAIP)
            End If
            
        End If

        ' ユーザーコントロール、文字非表示
        txtLoginID.Visible = False
        ' All login inputs start hidden; startConnect or the fallback branch in Page_Load shows
        ' them only once it is known whether a connection exists.
        txtPassword.Visible = False
        lblLoginID.Visible = False
        lblPassword.Visible = False
        ' ログインボタンを消す
        Me.btnLogin.Visible = False
        Me.btnEnd.Visible = False
        ' 初期読込中表示
        Me.lblLoading.Visible = True

        ' ログインモード？
        If Not Session("LoginMode") Is Nothing Then
            ' DirectCast requires a Boolean in the session slot. Removing it makes the flag
            ' one-shot: btnLogin_Click sets it before each redirect, and the next Init here
            ' consumes it.
            mLoginMode = DirectCast(Session("LoginMode"), Boolean)
            Session.Remove("LoginMode")
        End If
        ' ログイン試行回数？
        If Not Session("LoginErrorCount") Is Nothing Then
            ' The failure count lives in the session so it survives page instances; btnLogin_Click
            ' clears it on a successful login.
            mLoginErrorCount = DirectCast(Session("LoginErrorCount"), Integer)
        End If

    End Sub

    ''' <summary>
    ''' ページのロード処理
    ''' </summary>
    ''' <param name="sender">イベントの発生源</param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Dim successFlg As Boolean

        ' Postbacks such as the login button click skip this setup, because the click handler does
        ' the work.
        If Page.IsPostBack Then
            Return
        End If

        successFlg = False

        '画面終了フラグ
        If Not Me.mCloseFlg Then

            If mProcessCheck And Not AppGlobal.System.SystemBefore Then
                If AppGlobal.DB.GetSettingDatabaseKind <> DatabaseKind.None Then

                End If

            End If

            ' With an established connection, the current user is logged out and only the end
            ' button is offered.
            If mInitialized Then

                ' ログアウト処理
                AppGlobal.User.Logout()

                ' シングルサインオン
                If AppGlobal.System.SingleSignOn Then
                    txtLoginID.Enabled = True
                    txtPassword.Enabled = True
                End If

                ' 初期読込中非表示
                Me.lblLoading.Visible = False
                ' 終了ボタン表示
                Me.btnEnd.Visible = True
                Return

                ' データベース接続設定
            Else
                If AppGlobal.DB.IsSetting Then
                    ' Argument 0 is passed through to CreatConnection; the fallback retry below
                    ' uses -1, which is also the default.
                    Select Case startConnect(0)

                        Case ConnectResult.正常
                            ' ログインに必要な情報取得
                            successFlg = True

                        Case Else
                            ' 接続失敗
                            successFlg = False

                    End Select

                End If

                ' 初期読込中非表示
                Me.lblLoading.Visible = False
                ' 終了ボタン表示
                Me.btnEnd.Visible = True

                ' When the first attempt did not succeed, what happens next depends on the
                ' terminal's CheckSetting value.
                If successFlg = False Then

                    Dim UsedTerminal As CheckSettingKind

                    UsedTerminal = AppGlobal.Terminal.CheckSetting

                    Select Case UsedTerminal

                        Case CheckSettingKind.NEVER
                            ' In the NEVER case an error is shown only when database settings
                            ' exist, and the page becomes display-only via mReadOnlyFlg.
                            If AppGlobal.DB.IsSetting Then
                                mReadOnlyFlg = True
                                ShowErrorBox(Nothing, "データベース接続の設定が行われていません。")

                                ScriptManager.RegisterStartupScript(Me, Me.GetType(), "keyConnectEx", SetJsFunction(AppGlobal.Msg.mMsgScript), True)

                            End If

                        Case CheckSettingKind.ALWAYS
                            If Not AppGlobal.DB.IsSetting Then

                            Else
                                ' For ALWAYS, a second attempt uses -1, and the flow is marked
                                ' successful once the case completes.
                                Select Case startConnect(-1)
                                    Case ConnectResult.正常

                                    Case Else
                                        ' 接続失敗
                                        Exit Select

                                End Select
                            End If
                            successFlg = True

                        Case Else
                            ' In any other case the ID and password inputs are shown and enabled
                            ' so the user can type credentials. The login button stays hidden but
                            ' enabled.
                            txtLoginID.Visible = True
                            txtPassword.Visible = True
                            lblLoginID.Visible = True
                            lblPassword.Visible = True
                            txtLoginID.Enabled = True
                            txtPassword.Enabled = True
                            ' ログインボタンを消す
                            Me.btnLogin.Visible = False
                            Me.btnLogin.Enabled = True

                            txtLoginID.Focus()
                    End Select

                End If

                If successFlg Then

                End If
                ' When a remembered login ID is held, it and any remembered password are refilled
                ' and the button is shown.
                If mLoginID <> String.Empty Then

                    ' 前回のログインnoを覚えて表示
                    txtLoginID.Text = mLoginID

                    If mLoginPSWD <> String.Empty Then
                        txtPassword.Text = mLoginPSWD
                    End If

                    Me.btnLogin.Visible = True
                    Me.btnLogin.Enabled = True

                    '' ログインモードではない場合
                    If mLoginMode = False Then
                        ' Enter Keyで使えるログインボタン
                        Me.txtLoginID.Enabled = False
                        Me.txtPassword.Enabled = False
                        ' The script auto-clicks btnLogin on load, so a refilled ID posts back
                        ' without user input. The last argument is False because
                        ' LOGIN_BUTTON_CLICK already carries its own script tags.
                        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "Login", LOGIN_BUTTON_CLICK, False)
                    End If
                End If

            End If

        End If

        ' ime-mode is a CSS property that switches off the input method editor, which keeps ID and
        ' password entry in plain single-byte characters.
        txtLoginID.Style.Add("ime-mode", "disabled")
        txtPassword.Style.Add("ime-mode", "disabled")

        txtLoginID.Focus()
        ' The default button is set on every GET, including paths where btnLogin is hidden.
        Page.Form.DefaultButton = Me.btnLogin.UniqueID

        ' Key code 13 is Enter. Returning false cancels it unless focus is on a submit button or
        ' textarea, so Enter in a text box does not submit the form by itself.
        form1.Attributes("onkeydown") = "if(event.keyCode==13){if(window.event.srcElement.type!='submit' && window.event.srcElement.type!='textarea'){return false;}}"



    End Sub

    ''' <summary>
    ''' 表示状態変更処理
    ''' </summary>
    ''' <param name="sender">イベントの発生源</param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub Page_VisibleChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.InitComplete

        '非表示はスキップ
        If Not Visible Then Return

        ' 初期表示状態
        If AppGlobal.System.SingleSignOn Then
            ' This handler is wired to InitComplete, so it runs on every request, postbacks
            ' included, after Page_Init. Single sign-on re-enables the inputs that an auto-login
            ' disabled.
            txtLoginID.Enabled = True
            txtPassword.Enabled = True
        End If

        If Not AppGlobal.System.LoginPasswordOmit Then
            ' The password box is cleared on each request unless the system allows the password to
            ' be omitted.
            txtPassword.Text = String.Empty
        End If

        Me.InitializeErrorBox(Me, AppGlobal.System)

    End Sub

    ''' <summary>
    ''' ログインクリックイベント
    ''' </summary>
    ''' <param name="sender">イベントの発生源</param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Sub btnLogin_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnLogin.Click
        ' ログインid
        Dim lLoginID As String
        ' パスワード
        Dim lPassword As String
        ' エラー
        Dim lErr As MessageDialogErrorException

        ' 画面からログインIDの取り出し
        lLoginID = Server.HtmlEncode(txtLoginID.Text.Trim())

        ' The ID is trimmed and HTML-encoded before checks, so a whitespace-only entry becomes
        ' empty here, and the SET_ACCOUNT_ID comparison is made on the encoded text.
        If lLoginID.Length < 1 Then
            ShowErrorBox(Nothing, "ログインＩＤを入力してください。")
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "keyLoginID", SetJsFunction(AppGlobal.Msg.mMsgScript), True)
            Exit Sub

        End If

        ' アカウント設定画面へ
        If lLoginID.Equals(SET_ACCOUNT_ID) Then
            ' LoginMode is set before leaving so that the next Init of this page reads it.
            ' Redirect with False ends the response without aborting the thread, and Exit Sub
            ' stops the handler.
            Session("LoginMode") = True
            Response.Redirect("SettingUserAccount.aspx", False)
            Exit Sub
        End If

        ' 画面からパスワードの取り出し
        lPassword = Server.HtmlEncode(Me.txtPassword.Text.Trim())

        lErr = Nothing        
        Try
            ' ログインチェック(とユーザー情報取得)
            mDic = AppGlobal.User.Login(lLoginID, lPassword, AppGlobal.DB, AppGlobal.System.LoginPasswordOmit)

        Catch exLogin As MessageDialogErrorException
            ' A MessageDialogErrorException is kept as is; any other exception is wrapped in
            ' ExceptionCommon so both reach ShowErrorBox the same way.
            lErr = exLogin

        Catch ex As System.Exception
            lErr = New ExceptionCommon(ex.Message, ex)

        End Try

        If lErr IsNot Nothing Then

            ' Each failure is counted in both the field and the session. With a maximum of 3,
            ' failures 1, 2 and 3 show the error and allow a retry, and failure 4 takes the
            ' closing branch.
            mLoginErrorCount = mLoginErrorCount + 1
            Session("LoginErrorCount") = mLoginErrorCount

            ' ログイン試行回数を超えた？
            If mLoginErrorCount <= LOGIN_ERROR_RETRY_MAX Then
                ShowErrorBox(Nothing, lErr)
                ScriptManager.RegisterStartupScript(Me, Me.GetType(), "keyLoginCount1", SetJsFunction(AppGlobal.Msg.mMsgScript), True)
                ' シングルサインオン
                txtLoginID.Enabled = True
                txtPassword.Enabled = True

            Else
                ' The final message appends a line break and the page title to the error text.
                ShowErrorBox(Nothing, lErr.Message & "<br>" & Me.Page.Title & " を終了します。")

                Dim lScript As String = AppGlobal.Msg.mMsgScript

                ' Every "});" in the message script gets a callback that replaces the window with
                ' about:blank and closes it once the dialog is dismissed.
                lScript = lScript.Replace("});", "},function(r){window.open('about:blank', '_self').close();});")

                ScriptManager.RegisterStartupScript(Me, Me.GetType(), "keyLoginCount2", lScript, True)

            End If
        Else

            ' For LOGONUSER terminals the terminal settings are reloaded after login. A failure
            ' stops the handler before the counter reset and the redirect.
            If AppGlobal.Terminal.SystemNameKind = SystemNameKindKind.LOGONUSER Then
                Try
                    AppGlobal.Terminal.GetSetting(AppGlobal.DB)

                Catch ex As Exception
                    ShowErrorBox(AppGlobal.User, "端末設定の取得に失敗しました。", ex)  'サニタイズ対象外
                    ScriptManager.RegisterStartupScript(Me, Me.GetType(), "keyLoginTerminal", SetJsFunction(AppGlobal.Msg.mMsgScript), True)
                    Return

                End Try
                
            End If

            If Not AppGlobal.System.SystemBefore Then

                ' When the system is not in SystemBefore mode, a False result from setOutPutPath
                ' stops the handler before any redirect.
                If Not setOutPutPath(AppGlobal.DB.Kind) Then
                    Exit Sub
                End If

            End If

            ' The failure counter is reset only after all post-login steps have passed.
            mLoginErrorCount = 0
            Session.Remove("LoginErrorCount")

            '二重化の場合のデータ
            If mDic IsNot Nothing Then
                ' Only the user keys that Login returned are copied into the session; absent keys
                ' leave any earlier session values unchanged.
                SetUserInfo("UserPlaceCode")
                SetUserInfo("UserPlaceName")
                SetUserInfo("UserAreaCode")
                SetUserInfo("UserAreaName")

                SetUserInfo("UserVotePlaceCode")
                SetUserInfo("UserVotePlaceName")

            End If


            ' 操作画面へ
            Session("LoginMode") = True
            ' Same redirect pattern as the account-settings case, but to the operation screen.
            Response.Redirect("Accept.aspx", False)

        End If
    End Sub

    ''' <summary>
    ''' DB接続
    ''' </summary>
    ''' <returns>接続結果</returns>
    ''' <remarks></remarks>
    Private Function startConnect(Optional ByVal intMainSub As Integer = -1) As ConnectResult
        Dim wkConnect As ConnectResult
        Dim wkException As System.Exception

        wkException = Nothing

        ' 接続済み？
        If mInitialized Then
            ' Once initialized, the page reports success without reconnecting or touching any
            ' controls.
            Return ConnectResult.正常

        ElseIf Not AppGlobal.DB.IsSetting Then
            ' Without database settings, the result is an error, and no message or control change
            ' happens here.
            Return ConnectResult.エラーその他

        Else

            wkConnect = ConnectResult.正常

            Dim result As Boolean = True

            Try
                ' Steps run in a fixed order: connect, verify with a dummy read, then load the
                ' system, terminal, format and election data. The UI code below reads
                ' AppGlobal.System, so it depends on this load.
                AppGlobal.DB.CreatConnection(intMainSub)

                ' 動作確認 ※Select Topは意味がない
                wkConnect = DummyRead(wkException)

                If wkConnect = ConnectResult.正常 Then ' OK

                    ' システム設定情報取得
                    AppGlobal.System.GetSetting(AppGlobal.DB)

                    ' 端末設定情報取得
                    AppGlobal.Terminal.GetSetting(AppGlobal.DB)

                    ' フォーマット情報取得
                    AppGlobal.Format.GetFormatData(AppGlobal.DB)

                    AppGlobal.Election.GetData(AppGlobal.DB)

                Else ' NG
                    ' A failed dummy read shows the exception captured by DummyRead.
                    Me.ShowErrorBox(AppGlobal.User, Nothing, wkException)
                    ScriptManager.RegisterStartupScript(Me, Me.GetType(), "keyConnectErr", SetJsFunction(AppGlobal.Msg.mMsgScript), True)

                    result = False


                End If

            Catch ex As System.Exception
                ' Any exception from connecting or loading settings is shown directly and reported
                ' as エラーその他.
                ShowErrorBox(Nothing, ex) 'サニタイズ対象外
                ScriptManager.RegisterStartupScript(Me, Me.GetType(), "keyConnectEx", SetJsFunction(AppGlobal.Msg.mMsgScript), True)
                result = False

                wkConnect = ConnectResult.エラーその他

            End Try

            Me.lblLoading.Visible = False

            If result Then
                ' Only a fully successful attempt marks the page initialized and reveals the
                ' inputs.
                mInitialized = True

                InitializeErrorBox(Me, AppGlobal.System)

                lblLoginID.Visible = True
                txtLoginID.Visible = True

                ' The password box is shown only when the system requires a password.
                If AppGlobal.System.LoginPasswordOmit Then
                    lblPassword.Visible = False
                    txtPassword.Visible = False
                Else
                    lblPassword.Visible = True
                    txtPassword.Visible = True
                End If

                ' With single sign-on, the configured ID is prefilled. Unless LoginMode came from
                ' the session, both inputs are locked and the auto-click script submits it.
                If AppGlobal.System.SingleSignOn Then
                    txtLoginID.Text = AppGlobal.System.SingleSignOnID
                    Me.btnLogin.Visible = True
                    Me.btnLogin.Enabled = True

                    If mLoginMode = False Then
                        ' Enter Keyで使えるログインボタン

                        txtLoginID.Enabled = False
                        txtPassword.Enabled = False
                        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "Login", LOGIN_BUTTON_CLICK, False)

                    End If

                ElseIf AppGlobal.System.SystemNameKind = SystemNameKindKind.LOGONUSER Then
                    
                    txtLoginID.Enabled = True
                    txtPassword.Enabled = True

                    ' Environment.UserName is the account the server-side thread runs as, not a
                    ' value typed by the user.
                    txtLoginID.Text = Environment.UserName
                    Me.btnLogin.Visible = True
                    Me.btnLogin.Enabled = True

                    If mLoginMode = False Then
                        ' Enter Keyで使えるログインボタン

                        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "Login", LOGIN_BUTTON_CLICK, False)

                    End If

                Else
                    ' 入力可能に
                    txtLoginID.Enabled = True
                    ' Otherwise the user types both values, and focus goes to the ID box.
                    txtPassword.Enabled = True

                    Me.btnLogin.Visible = True
                    Me.btnLogin.Enabled = True

                    txtLoginID.Focus()

                End If

                ' Both paths return wkConnect, which holds 正常, the dummy read's result, or エラーその他
                ' from the catch.
                Return wkConnect
            Else
                Return wkConnect

            End If
        End If


    End Function

    Private Function setOutPutPath(ByRef dbKind As DatabaseKind) As Boolean

        Dim tmpPath As String
        Dim result As Boolean
        
        result = True

        Select Case dbKind
            Case DatabaseKind.None
                ' MapPath("") gives the physical folder of the current request. For example, if
                ' the page lives in folder D:\site\App, the error log directory becomes
                ' D:\site\App\log.
                tmpPath = HttpContext.Current.Server.MapPath("")

                AppGlobal.System.ErrorLogDirPath = tmpPath & "\log"

        End Select

        ' RefreshSetting runs for every database kind, not only for None.
        AppGlobal.System.RefreshSetting()

        Return result

    End Function

    ''' <summary>
    ''' DB接続チェック用ダミーSELECT発行
    ''' </summary>
    ''' <returns>エラー判定</returns>
    ''' <remarks></remarks>
    Private Function DummyRead(ByRef pEx As System.Exception) As ConnectResult

        ' SQL文
        Dim lSQL As String = "SELECT TOP 1 * FROM SENCOM;"                         'SQL文(Access)Accessの場合'TOP N' となる


        ' レコードセット
        Dim wkDt As DataTable = Nothing

        Dim wkConnect As ConnectResult

        ' 取得結果
        wkConnect = ConnectResult.正常

        Try
            ' The query only confirms that the SENCOM table can be read; the rows themselves are
            ' discarded.
            wkDt = AppGlobal.DB.GetDataTable(lSQL)


        Catch ex As System.Exception
            ' pEx is filled for every exception so that startConnect can display it.
            pEx = ex
            ' The kind of failure is chosen by matching text in the exception message.
            ' Unreachable-server text maps to エラー接続, and a message matching neither listed text
            ' maps to エラーその他.
            If ex.Message.Contains("サーバーが見つからないかアクセスできません。") Then
                wkConnect = ConnectResult.エラー接続

            ElseIf ex.Message.Contains("データベースに障害が発生しました。↓速やかにシステムを終了してください。") Then

            Else
                wkConnect = ConnectResult.エラーその他

            End If

        Finally

            ' レコードセット解放
            If wkDt IsNot Nothing Then
                ' The DataTable is disposed whether or not the read succeeded.
                wkDt.Dispose()
                wkDt = Nothing
            End If
        End Try

        Return wkConnect


    End Function

    ''' <summary>
    ''' DB値を文字列に変換
    ''' </summary>
    ''' <param name="objValue"></param>
    ''' <returns>String</returns>
    ''' <remarks></remarks>
    Private Function getDBString(ByRef objValue As Object) As String
        
        If IsDBNull(objValue) = True Then
            Return String.Empty
        Else
            ' DirectCast needs a String value, so a non-null value of another type throws
            ' InvalidCastException. Text is HTML-encoded before it is returned.
            Return Server.HtmlEncode(DirectCast(objValue, String))
        End If
    End Function

    Private Function SetJsFunction(ByVal pScript As String) As String

        Dim lScript As String
        lScript = pScript

        ' Requires "});" in the script; without it, IndexOf gives -1 and Substring throws. For
        ' example, "show('msg',{});" becomes "show('msg',{" before the callback is appended.
        lScript = lScript.Substring(0, lScript.IndexOf("});"))

        ' If the message mentions the password, closing the dialog returns focus to the password
        ' box; otherwise it returns focus to the ID box.
        If lScript.IndexOf("パスワード") > -1 Then
            lScript = lScript & "}, function(r) { $('#txtPassword').focus();});"
        Else
            lScript = lScript & "}, function(r) { $('#txtLoginID').focus();});"
        End If

        ' After the dialog call, the script plays the notification sound and focuses the dialog's
        ' OK button.
        lScript = lScript & "audioInfo.play();"

        lScript = lScript & "$('#popup_ok').focus();"

        Return lScript

    End Function

    ''' <summary>
    ''' ユーザー情報
    ''' </summary>
    ''' <remarks></remarks>
    Private mDic As New Dictionary(Of String, Object)

    ''' <summary>
    ''' ユーザー情報設定
    ''' </summary>
    ''' <param name="pUserKey">キー</param>
    ''' <remarks></remarks>
    Private Sub SetUserInfo(ByVal pUserKey As String)

        Dim lUserKey As String = pUserKey

        ' A key is copied only when present, so calling this with a key that Login did not return
        ' does nothing.
        If mDic.ContainsKey(lUserKey) Then
            Session(lUserKey) = mDic(lUserKey)
        End If

    End Sub

    ''' <summary>
    ''' 画面終了フラグ
    ''' </summary>
    ''' <remarks></remarks>
    Public mCloseFlg As Boolean = False


End Class
