' Turns an exception into browser script for an error dialog and, for real errors, appends a
' structured entry to a daily log file. ActionFormat comes first: it resets the message fields,
' classifies the exception and decides whether logging and the source view are on, so the text,
' source and command must be assigned after it. Show then calls Output, which builds an
' ErrorLogText and hands it to writeLogText; that method prepares the directory and file and
' appends. Entries that fail to write stay in the per-instance pending list and are flushed ahead
' of the next successful write.
Imports System.IO
Imports System.Text

''' <summary>メッセージダイアログのエラー向け処理</summary>
Partial Public Class MessageDialogError
    Inherits MessageDialog

    '===================================================================================
    Public Sub New()
        MyBase.New()
        ' The pending list must exist before Output runs, since a failed write adds to it and
        ' writeLogText reads its Count.
        mUnWriteLog = New System.Collections.ArrayList()
    End Sub
    Public Sub New(ByVal mFrmOwner As System.Web.UI.Control)
        MyBase.New()
        mUnWriteLog = New System.Collections.ArrayList()
        ' When an owner control is given, its page title becomes the dialog and log title; without
        ' one a fixed system name is used.
        Me.gFrmOwner = mFrmOwner
    End Sub
    '===================================================================================

    ' ログディレクトリが存在しない時は作る
    Public Shared Function ReadyLogDirectory(ByRef strDirectoryPath As String) As String
        ' Works on a local copy, so the caller's argument is left unchanged even though it is
        ' passed ByRef. Returns the path when the directory exists or was created, and Nothing on
        ' any failure; a null or empty path reaches the DirectoryInfo constructor as an empty
        ' string, which throws, so it also yields Nothing.
        Dim strLogDirectoryPath As String = strDirectoryPath
        If strLogDirectoryPath Is Nothing Then
            strLogDirectoryPath = String.Empty
        End If
        Dim dirClass As System.IO.DirectoryInfo = Nothing
        Try
            dirClass = New DirectoryInfo(strLogDirectoryPath)
            If Not dirClass.Exists Then
                dirClass.Create()
            End If
        Catch ex As Exception
            ' Nothing is the failure signal that writeLogText_ReadyDirectory passes up, making
            ' writeLogText return False.
            strLogDirectoryPath = Nothing
        Finally
            dirClass = Nothing
        End Try
        Return strLogDirectoryPath
    End Function

#Region "定数"
    ''' <summary>ログ発生場所：ヘッダー(受付機画面の頭文字)</summary>
    Private Const LOG_HEADER_COMMON As String = "comm"
    ''' <summary>ログ発生場所：ヘッダー(受付機画面の頭文字)</summary>
    Private Const LOG_HEADER_ACCEPT As String = "acpt"
    ''' <summary>ログ発生場所：ヘッダー(ホストデータ操作系の頭文字)</summary>
    Private Const LOG_HEADER_HOST As String = "host"
    ''' <summary>ログ発生場所：ヘッダー(印刷系の頭文字)</summary>
    Private Const LOG_HEADER_PRINT As String = "comm"
    ''' <summary>ログ発生場所：一般</summary>
    Private Const LOG_SENDER_COMMON As String = "一般"
    ''' <summary>ログ発生場所：受付機</summary>
    Private Const LOG_SENDER_ACCEPT As String = "受付画面"
    ''' <summary>ログ発生場所：ホストデータ操作系</summary>
    Private Const LOG_SENDER_HOST As String = "ホストデータ操作"
    ''' <summary>ログ発生場所：印刷</summary>
    Private Const LOG_SENDER_PRINT As String = "帳票印刷"
    ''' <summary>ログ操作内容：一般的な操作</summary>
    Private Const LOG_ACTION_COMMON As String = "(一般不正)"
    ''' <summary>ログ操作内容：データベースへの接続時のエラー</summary>
    Private Const LOG_ACTION_DB_CONNECT As String = "(データベース接続時エラー)"
    ''' <summary>ログ操作内容：データの選択中</summary>
    Private Const LOG_ACTION_DB_SELECT As String = "(データ取得時エラー)"
    ''' <summary>ログ操作内容：データの更新中</summary>
    Private Const LOG_ACTION_DB_UPDATE As String = "(データ更新時エラー)"
    ''' <summary>ログ操作内容：その他のエラー</summary>
    Private Const LOG_ACTION_EXECUTE As String = "(その他のエラー)"

    ''' <summary>概要ログへの記録の区切り</summary>
    Private Const MESSAGE_TRACE_PAUSE As String = "----------"
    ''' <summary>ログ操作者変数：未設定時</summary>
    Private Const LOG_USERID_EMPTY As String = "(未設定)"
#End Region

#Region "変数"
    ''' <summary>
    ''' Fixed en-US culture so the yyyyMMdd part of the log file name does not depend on the
    ''' thread's current culture.
    ''' </summary>
    Private ReadOnly LOG_DATEFORMAT As New System.Globalization.CultureInfo("en-US", False)
    Private mMessageText As String = Nothing
    Private mMessageException As System.Exception = Nothing
    Private mMessageSource As String = Nothing
    Private mMessageDbCommand As System.Data.Common.DbCommand = Nothing
    ''' <summary>
    ''' Optional owner; when set, Output and Show read its Page.Title, so it must be attached to a
    ''' page by then.
    ''' </summary>
    Private gFrmOwner As System.Web.UI.Control
#End Region

#Region "プロパティ"
    Private mLogDirectoryPath As String = Nothing
    Public Property LogDirectoryPath() As String
        Get
            Return Me.mLogDirectoryPath
        End Get
        Set(ByVal strLogDirectoryPath As String)
            Me.mLogDirectoryPath = strLogDirectoryPath
        End Set
    End Property

    ''' <summary>
    ''' Decides whether Output writes anything; ActionFormat overwrites it on each call, so a value
    ''' set before ActionFormat is lost.
    ''' </summary>
    Private mLogOutput As Boolean = False
    Public Property LogOutput() As Boolean
        Get
            Return Me.mLogOutput
        End Get
        Set(ByVal blnLogOutput As Boolean)
            Me.mLogOutput = blnLogOutput
        End Set
    End Property

    ''' <summary>
    ''' The sender selects both the log file prefix and the first half of the logged error kind; the
    ''' action is normally set from the exception by ActionFormat.
    ''' </summary>
    Private mLogErrorSender As ErrorSenderKind = ErrorSenderKind.COMMON '←エラーの投げ元
    Private mLogErrorAction As ErrorActionKind = ErrorActionKind.COMMON '←エラーの内容-作業内容

    Public Property LogErrorSender() As ErrorSenderKind
        Get
            Return mLogErrorSender
        End Get
        Set(ByVal enmLogErrorSender As ErrorSenderKind)
            mLogErrorSender = enmLogErrorSender
        End Set
    End Property

    Public Property LogErrorAction() As ErrorActionKind
        Get
            Return mLogErrorAction
        End Get
        Set(ByVal enmLogErrorAction As ErrorActionKind)
            mLogErrorAction = enmLogErrorAction
        End Set
    End Property

    Private mUserID As String = String.Empty
    ''' <summary> ログファイルに記録 </summary>
    Public Property MessageCommand() As System.Data.Common.DbCommand
        Get
            Return Me.mMessageDbCommand
        End Get
        Set(ByVal expCmd As System.Data.Common.DbCommand)
            ' The dialog takes ownership: ClearMessage disposes whatever command is held here, so
            ' assign it after ActionFormat and do not reuse it afterwards.
            mMessageDbCommand = expCmd
        End Set
    End Property

    ''' <summary> ログファイルに記録 </summary>
    Public Property MessageException() As System.Exception
        Get
            Return Me.mMessageException
        End Get
        Set(ByVal expErr As System.Exception)
            mMessageException = expErr
        End Set
    End Property

    ''' <summary> ログファイルに記録 </summary>
    Public Property MessageSource() As String
        Get
            Return Me.mMessageSource
        End Get
        Set(ByVal strSource As String)
            mMessageSource = strSource
        End Set
    End Property

    ''' <summary> ログファイルに記録 </summary>
    Public Property MessageText() As String
        Get
            Return mMessageText
        End Get
        Set(ByVal strMessageText As String)
            mMessageText = strMessageText
        End Set
    End Property

#End Region

#Region "[機能] エラー内容(ログ出力・表示)"

    ''' <summary> エラー内容をログファイルに記録して使い捨て </summary>
    Private mUnWriteLog As ArrayList = Nothing
    ''' <summary> エラー内容を表示用に変換する </summary>
    Public Function ActionFormat(ByVal expError As Exception) As String

        '-------------------------------------------------------------------
        'エラー種別判定
        ClearMessage()
        ' Clearing first means each error starts from empty text, source and command; the action
        ' kind then drives every branch below.
        Me.mLogErrorAction = GetErrorActionKind(expError)
        mMessageException = expError

        '-------------------------------------------------------------------
        'エラーの種類から
        Dim strReturn As String = String.Empty
        Dim strSoundStart As String, strSoundAction As String, strSoundExec As String

        Dim strScript As String = String.Empty
        Dim strAlertMessage As String = String.Empty

        Dim lngJqueryBackgroundColor As Integer = Nothing
        Dim strPageTitle As String = String.Empty

        '---------------------------------
        '音を出します
        strSoundStart = String.Empty
        ' Returns only script that creates an audio element and plays the asterisk sound; no alert
        ' text is included here.
        Dim strAudio As String = "var audioAlert = document.createElement('audio');"
        strAudio &= "audioAlert.setAttribute('src', 'sound/asterisk.mp3');"
        strSoundAction = "audioAlert.play();"

        ' The four real error kinds (connect, select, update, other execution errors) turn logging
        ' and the source view on; any other kind, such as COMMON from a null exception, turns both
        ' off and only renames the audio variable.
        Select Case (mLogErrorAction)
            Case ErrorActionKind.DB_CONNECT
                Me.LogOutput = True
                Me.MessageSourceVisible = True

            Case ErrorActionKind.DB_SELECT
                Me.LogOutput = True
                Me.MessageSourceVisible = True

            Case ErrorActionKind.DB_UPDATE
                Me.LogOutput = True
                Me.MessageSourceVisible = True

            Case ErrorActionKind.EXECUTE
                Me.LogOutput = True
                Me.MessageSourceVisible = True

            Case Else
                strAudio = "var audioInfo = document.createElement('audio');"
                strAudio &= "audioInfo.setAttribute('src', 'sound/asterisk.mp3');"
                strSoundAction = "audioInfo.play();"

                Me.LogOutput = False
                Me.MessageSourceVisible = False

        End Select
        ' For example, a DB_SELECT error returns the audioAlert variant and a COMMON one the
        ' audioInfo variant, both playing the same file.
        strSoundExec = strAudio & strSoundAction

        strReturn = strSoundExec

        Return strReturn
    End Function

    ''' <summary> プロパティ値を初期化 </summary>
    Public Sub ClearMessage()
        mMessageText = Nothing
        mMessageException = Nothing
        mMessageSource = Nothing
        ' Disposes the held command because the dialog owns it once assigned; setting the field to
        ' Nothing afterwards stops a second dispose and keeps Output from reading a disposed
        ' command.
        If (mMessageDbCommand) IsNot Nothing Then
            mMessageDbCommand.Dispose()
        End If
        mMessageDbCommand = Nothing
    End Sub

    ''' <summary> エラー操作区分を取得 </summary>
    Public Function GetErrorActionKind(ByVal expError As Exception) As ErrorActionKind

        ' Mapping: no exception gives COMMON, a MessageDialogErrorException carries its own kind,
        ' and any other exception counts as EXECUTE, so unexpected exceptions are logged after
        ' ActionFormat.
        Dim enmActionKind As ErrorActionKind = ErrorActionKind.COMMON
        If expError IsNot Nothing Then
            If TypeOf expError Is MessageDialogErrorException Then
                enmActionKind = CType(expError, MessageDialogErrorException).ActionKind
            Else
                enmActionKind = ErrorActionKind.EXECUTE
            End If
        End If

        Return enmActionKind
    End Function

    ''' <summary> ログ出力：メインログ、サブログ </summary>
    Public Function Output(ByRef usrAccount As UserAccount) As Boolean

        ' Returning True here lets callers treat nothing to log like a successful write; nothing
        ' is queued in this case.
        If mLogOutput = False Then
            '　エラーログ出力不要ならすぐ戻る
            Return True
        End If

        'メインログにエラー概要をひと続きで出力
        Dim objLogText As ErrorLogText = New ErrorLogText()
        objLogText.OccurTime = System.DateTime.Now.ToString("yyyy/MM/dd HH:mm:ss")
        ' Placeholder operator ID kept when no account is passed or its UserID is empty.
        objLogText.OperateID = LOG_USERID_EMPTY
        If usrAccount IsNot Nothing AndAlso usrAccount.UserID.Length > 0 Then
            objLogText.OperateID = usrAccount.UserID
        End If

        Dim blnWriteLog As Boolean
        Dim strOwnerTitle As String = String.Empty
        If (Me.gFrmOwner) IsNot Nothing Then
            strOwnerTitle = gFrmOwner.Page.Title
        Else
            strOwnerTitle = "当日投票システム"
        End If

        ' Combined label, e.g. sender ACCEPT with action DB_SELECT gives 受付画面(データ取得時エラー).
        objLogText.ErrorKind = getLogErrorName(Me.mLogErrorSender, Me.mLogErrorAction)
        objLogText.MessageTitle = strOwnerTitle
        objLogText.MessageText = mMessageText

        If mMessageException IsNot Nothing Then
            objLogText.ExMessage = mMessageException.Message
            objLogText.ExStackTrace = mMessageException.StackTrace
        End If

        If mMessageDbCommand IsNot Nothing Then
            objLogText.SqlCmdText = mMessageDbCommand.CommandText
            If mMessageDbCommand.Parameters.Count > 0 Then
                ' ReDim takes the upper bound, so Count - 1 sizes the arrays to exactly Count
                ' slots; three parameters give indices 0 to 2, and names and values stay paired by
                ' index.
                ReDim objLogText.SqlCmdParameterName(mMessageDbCommand.Parameters.Count - 1)
                ReDim objLogText.SqlCmdParameterValue(mMessageDbCommand.Parameters.Count - 1)
                Dim cntP As Integer = 0
                For cntP = 0 To mMessageDbCommand.Parameters.Count - 1
                    objLogText.SqlCmdParameterName(cntP) = mMessageDbCommand.Parameters(cntP).ParameterName
                    ' Convert.ToString turns a null value into an empty string instead of
                    ' throwing, so parameters without a value still log.
                    objLogText.SqlCmdParameterValue(cntP) = Convert.ToString(mMessageDbCommand.Parameters(cntP).Value)
                Next
            End If
        End If
        objLogText.MessageSource = mMessageSource
        ' A failed write keeps the entry in the pending list, and the next successful writeLogText
        ' call on this instance writes it before its own entry.
        blnWriteLog = writeLogText(objLogText)
        If blnWriteLog = False Then
            mUnWriteLog.Add(objLogText)
        End If

        Return blnWriteLog
    End Function

    ''' <summary> ログ出力後、エラー内容を表示するスクリプトを作成 </summary>
    Public Function Show(ByRef usrAccount As UserAccount) As String
        ' The logging result is ignored, so the dialog script is built even when the log write
        ' failed.
        Output(usrAccount)

        Dim strMessage As String = mMessageText
        If strMessage Is Nothing Then
            strMessage = String.Empty
        End If
        ' Text and exception message are joined with an HTML line break, e.g. 'Save failed' and
        ' 'Timeout' become 'Save failed<br>Timeout'; either part alone is used without the
        ' separator.
        If mMessageException IsNot Nothing AndAlso mMessageException.Message.Length > 0 Then
            If strMessage.Length > 0 Then
                strMessage &= "<br>"
            End If
            strMessage &= mMessageException.Message
        End If

        Dim strReturn As String = String.Empty
        Dim strScript As String, strSoundAction As String, strAudio As String
        Dim strAlertMessage As String = String.Empty
        Dim strPageTitle As String = String.Empty

        Dim lngJqueryBackgroundColor As Integer = Nothing
        strScript = String.Empty
        strAudio = String.Empty
        strSoundAction = String.Empty

        ' A lost server connection replaces the whole message with a fixed restart notice, so the
        ' original text appears only in the log.
        If AppGlobal.DB.IsDisconnected(mMessageException) Then
            strAlertMessage = "指定のサーバーが見つかりません。"
            strAlertMessage &= "<br>"
            strAlertMessage &= "<br>"
            strAlertMessage &= "　システムを再起動して　やり直して下さい。"
        Else
            strAlertMessage = strMessage
        End If

        If (Me.gFrmOwner) IsNot Nothing Then
            strPageTitle = gFrmOwner.Page.Title
        Else
            strPageTitle = "当日投票システム"
        End If

        ' Both arguments go through JavaScriptStringEncode so quotes, backslashes and line breaks
        ' in the message cannot end the single-quoted literals; the <br> still reaches jAlert as
        ' the same characters once the string is parsed.
        strScript = "jAlert('" & System.Web.HttpUtility.JavaScriptStringEncode(strAlertMessage) & "', '" & System.Web.HttpUtility.JavaScriptStringEncode(strPageTitle) & "'"
        ' The colour variable is never assigned, so Integer Nothing becomes 0 and both options
        ' render as '#0'.
        strScript &= ",{background: '#" & lngJqueryBackgroundColor & "'"
        strScript &= ",btnbackground:'#" & lngJqueryBackgroundColor & "'});"

        '---------------------------------
        '音を出します
        strAudio = "var audioInfo = document.createElement('audio');"
        strAudio &= "audioInfo.setAttribute('src', 'sound/asterisk.mp3');"
        strSoundAction = "audioInfo.play();"

        ' The audio element is created before the alert call and played after it, so the sound
        ' starts once jAlert has been invoked.
        strReturn = strAudio & strScript & strSoundAction

        Return strReturn
    End Function
#End Region

#Region "エラーログ書き込み"

    ''' <summary>
    ''' Builds the logged error kind as sender label followed by action label; any sender not
    ''' listed, including COMMON, maps to 一般, and any unlisted action to (一般不正).
    ''' </summary>
    Private Function getLogErrorName(ByRef enmSender As ErrorSenderKind, ByRef enmAction As ErrorActionKind) As String

        Dim strSender As String = String.Empty
        Select Case (enmSender)
            Case ErrorSenderKind.ACCEPT
                strSender = LOG_SENDER_ACCEPT
            Case ErrorSenderKind.HOST
                strSender = LOG_SENDER_HOST
            Case ErrorSenderKind.PRINT
                strSender = LOG_SENDER_PRINT
            Case Else
                strSender = LOG_SENDER_COMMON
        End Select

        Dim strAction As String = String.Empty
        Select Case (enmAction)
            Case ErrorActionKind.DB_CONNECT
                strAction = LOG_ACTION_DB_CONNECT
            Case ErrorActionKind.DB_SELECT
                strAction = LOG_ACTION_DB_SELECT
            Case ErrorActionKind.DB_UPDATE
                strAction = LOG_ACTION_DB_UPDATE
            Case ErrorActionKind.EXECUTE
                strAction = LOG_ACTION_EXECUTE
            Case Else
                strAction = LOG_ACTION_COMMON
        End Select

        Dim strErrorKind As String = String.Empty
        strErrorKind = strSender & strAction

        Return strErrorKind
    End Function

    ''' <summary>
    ''' Selects the log file name prefix; PRINT has no case here and falls to comm, as do COMMON and
    ''' any other sender.
    ''' </summary>
    Private Function getLogHeader(ByRef enmSender As ErrorSenderKind) As String
        Dim strLog As String = String.Empty
        Select Case (enmSender)
            Case ErrorSenderKind.HOST
                Return LOG_HEADER_HOST
            Case ErrorSenderKind.ACCEPT
                Return LOG_HEADER_ACCEPT
            Case Else
                Return LOG_HEADER_COMMON
        End Select
    End Function

    ''' <summary>エラーログを出力します</summary>
    Private Function writeLogText(ByRef logText As ErrorLogText) As Boolean
        ' Nothing is done only when there is neither a new entry nor anything pending.
        If logText Is Nothing AndAlso mUnWriteLog.Count < 1 Then
            Return True
        End If

        Dim strDirPath As String
        ' Directory or file preparation failing returns False before the pending list is touched,
        ' so queued entries survive for the next attempt.
        strDirPath = writeLogText_ReadyDirectory()
        If strDirPath Is Nothing Then
            Return False
        End If

        Dim strPath As String
        strPath = writeLogText_ReadyFile(strDirPath)
        If strPath Is Nothing Then
            Return False
        End If

        '書き込み処理
        Dim blnWrite As Boolean = True
        Dim writer As IO.StreamWriter = Nothing
        Try
            ' Opens in append mode with UTF-8, so earlier lines in the day's file are kept.
            writer = New IO.StreamWriter(strPath, True, Encoding.UTF8)
            ' Each pending entry is removed only after its line is written, so if writing fails
            ' midway the unwritten ones stay queued in their original order.
            While mUnWriteLog.Count > 0
                writer.WriteLine(DirectCast(mUnWriteLog(0), ErrorLogText).ToLogText())
                mUnWriteLog.RemoveAt(0)
            End While

            ' The current entry goes last, keeping earlier pending entries ahead of it in the
            ' file.
            writer.WriteLine(logText.ToLogText())
        Catch ex As Exception
            ' Any open or write error becomes False; Output then queues the current entry.
            blnWrite = False
        Finally
            If Not writer Is Nothing Then
                ' Closing in Finally releases the file even on failure, so a later call can open
                ' it again.
                writer.Close()
                writer = Nothing
            End If
        End Try
        Return blnWrite
    End Function

    Private Function writeLogText_ReadyDirectory() As String
        ' VB string comparison treats an empty string as equal to Nothing, so both cases store
        ' String.Empty; ReadyLogDirectory then fails on the empty path.
        If mLogDirectoryPath = Nothing Then
            mLogDirectoryPath = String.Empty
        End If

        Dim strDirPath As String
        strDirPath = ReadyLogDirectory(mLogDirectoryPath)

        Return strDirPath
    End Function

    Private Function writeLogText_ReadyFile(ByRef strDirPath As String) As String
        'ログファイルのパスを求める
        Dim strComputerName As String = AppGlobal.Terminal.ComputerName.Trim().ToUpper
        Dim strLogFileName As String
        Dim strLogFilePath As String
        ' The file name is sender prefix, date, then the trimmed upper-case computer name, e.g.
        ' sender HOST on computer ' pc01' gives host, eight date digits and PC01.log, so each
        ' sender, day and computer get their own file.
        strLogFileName = getLogHeader(Me.mLogErrorSender) & DateTime.Now.ToString("yyyyMMdd", LOG_DATEFORMAT) & strComputerName & ".log"
        strLogFilePath = IO.Path.Combine(strDirPath, strLogFileName)

        Dim fCtlFileInfo As IO.FileInfo = New FileInfo(strLogFilePath)
        Dim fs As IO.FileStream = Nothing
        Try
            If Not fCtlFileInfo.Exists Then
                ' Creates an empty file when missing and disposes the stream in Finally so the
                ' StreamWriter can open the file afterwards; any failure returns Nothing.
                fs = fCtlFileInfo.Create
            End If
        Catch ex As Exception
            strLogFilePath = Nothing
        Finally
            If Not fs Is Nothing Then
                fs.Dispose()
            End If
            fs = Nothing
            fCtlFileInfo = Nothing
        End Try
        Return strLogFilePath
    End Function
#End Region
End Class
