' Loads, holds and saves the system settings for this partial class, keeping each setting in a
' two-slot array field where slot 0 is the committed value returned by the property getter and
' slot 1 is the pending value written by the setter. GetSetting fills the pending slots from two
' queries, the SENCOM table and then 汎用マスタ, and commits them only when both reads succeed; the
' second read is skipped when no prefecture or local name is stored. The Save methods queue setter
' delegates in a list and hand them to ActionSavePropaty in one call, then commit on success.
' RefreshSetting and ResetSaveSetting commit or discard pending edits without touching the
' database.
Option Explicit On

Imports DBOperate.Database
Imports Concerto.Utility
Imports Concerto.Barcode
Imports Concerto.Terminal.Button

Partial Public Class SystemSetting
    Inherits SettingBasis

    '+++++++++++++++++++++++++++++++++++++++++++++
    '端末毎の業務使用を制限するか
    '+++++++++++++++++++++++++++++++++++++++++++++
    Public Property UseTerminalRestriction() As Boolean
        Get
            ' Reads slot 0 while the setter writes slot 1, so after UseTerminalRestriction = True
            ' a read still returns the old committed value until RefreshSetting, GetSetting or a
            ' successful SaveSettingAccept copies slot 1 into slot 0.
            Return mUseTerminalRestriction(0)
        End Get
        Set(ByVal value As Boolean)
            ' Persisted only through setUseTerminalRestriction, which SaveSettingAccept queues for
            ' every user role.
            mUseTerminalRestriction(1) = value
        End Set
    End Property

    '+++++++++++++++++++++++++++++++++++++++++++++
    '規定値(戻り先選挙名簿抄本番号)
    '+++++++++++++++++++++++++++++++++++++++++++++
    Public Property DefaultReturnCode() As String
        Get
            Return mDefaultReturnCode(0)
        End Get
        Set(ByVal value As String)
            ' Loaded by getDefaultReturnCode from the 汎用マスタ query in GetSetting and written back
            ' by setDefaultReturnCode in SaveSetting, with no role or mSystemBefore condition on
            ' either side.
            mDefaultReturnCode(1) = value
        End Set
    End Property

    '+++++++++++++++++++++++++++++++++++++++++++++
    '漢字氏名による検索の条件外候補を処理できるか
    '+++++++++++++++++++++++++++++++++++++++++++++
    Public Property AcceptUseConditionKanjisimei() As Boolean
        Get
            Return mAcceptUseConditionKanjisimei(0)
        End Get
        Set(ByVal value As Boolean)
            ' Saved by SaveSettingAccept for every role; the pending value stays in slot 1 and is
            ' not seen by readers until a commit.
            mAcceptUseConditionKanjisimei(1) = value
        End Set
    End Property

    '+++++++++++++++++++++++++++++++++++++++++++++
    'パスワード付き圧縮
    '+++++++++++++++++++++++++++++++++++++++++++++
    Public Property UsePasswordZip() As Boolean
        Get
            Return mUsePasswordZip(0)
        End Get
        Set(ByVal value As Boolean)
            ' Written by setUsePasswordZip in SaveSetting regardless of role or mSystemBefore.
            mUsePasswordZip(1) = value
        End Set
    End Property

    '+++++++++++++++++++++++++++++++++++++++++++++
    '開票カウンタ　選挙人バーコード
    '+++++++++++++++++++++++++++++++++++++++++++++
    Public Property BarcodeCount() As Boolean
        Get
            Return mBarcodeCount(0)
        End Get
        Set(ByVal value As Boolean)
            ' Saved through setBarcodeCount in SaveSetting; loaded from the 汎用マスタ rows by
            ' getBarcodeCount.
            mBarcodeCount(1) = value
        End Set
    End Property

    '+++++++++++++++++++++++++++++++++++++++++++++
    '選挙人名簿検索メニューを表示する
    '+++++++++++++++++++++++++++++++++++++++++++++
    Public Property SearchElectorList() As Boolean
        Get
            Return mSearchElectorList(0)
        End Get
        Set(ByVal value As Boolean)
            ' Saved through setSearchElectorList in SaveSetting for every role.
            mSearchElectorList(1) = value
        End Set
    End Property

    '+++++++++++++++++++++++++++++++++++++++++++++
    '修正用DLL作成先フォルダ
    '+++++++++++++++++++++++++++++++++++++++++++++
    Public Property RevisionPath() As String
        Get
            Return mRevisionPath(0)
        End Get
        Set(ByVal value As String)
            ' Holds a folder path as a string; saved by setRevisionPath in SaveSetting and loaded
            ' by getRevisionPath from the 汎用マスタ rows.
            mRevisionPath(1) = value
        End Set
    End Property

    '+++++++++++++++++++++++++++++++++++++++++++++
    '処理する期日前の区分
    '+++++++++++++++++++++++++++++++++++++++++++++
    Public Property AcceptOversea() As AcceptOverseaKind
        Get
            Return mAcceptOversea(0)
        End Get
        Set(ByVal value As AcceptOverseaKind)
            ' Typed by the AcceptOverseaKind enumeration in both slots; getAcceptOversea loads it
            ' and setAcceptOversea in SaveSetting writes it back.
            mAcceptOversea(1) = value
        End Set
    End Property

    '+++++++++++++++++++++++++++++++++++++++++++++
    '得票数を入力する
    '+++++++++++++++++++++++++++++++++++++++++++++
    Public Property UseVoteSum() As Boolean
        Get
            ' The backing field is mAcceptUseVoteSum, not mUseVoteSum, so a search by the property
            ' name will not find it.
            Return mAcceptUseVoteSum(0)
        End Get
        Set(ByVal value As Boolean)
            ' Written to the database only when mSystemBefore is False, because SaveSettingAccept
            ' queues setAcceptUseVoteSum only in that branch; otherwise the pending value is still
            ' committed in memory by propertyValuesCopy(1, 0).
            mAcceptUseVoteSum(1) = value
        End Set
    End Property

    '+++++++++++++++++++++++++++++++++++++++++++++
    '得票数＋得票率の入力・表示
    '+++++++++++++++++++++++++++++++++++++++++++++
    Public Property VoteNumRate() As VoteViewKind
        Get
            Return mVoteNumRate(0)
        End Get
        Set(ByVal value As VoteViewKind)
            ' Like UseVoteSum, setVoteNumRate is queued only when mSystemBefore is False, in
            ' SaveSettingAccept.
            mVoteNumRate(1) = value
        End Set
    End Property

    '+++++++++++++++++++++++++++++++++++++++++++++
    'zipファイル圧縮
    '+++++++++++++++++++++++++++++++++++++++++++++
    Public Property ZipCompress() As Boolean
        Get
            Return mZipCompress(0)
        End Get
        Set(ByVal value As Boolean)
            ' setZipCompress is queued by SaveSetting only when mSystemBefore is False.
            mZipCompress(1) = value
        End Set
    End Property

    '+++++++++++++++++++++++++++++++++++++++++++++
    '設定値読取処理
    '
    '+++++++++++++++++++++++++++++++++++++++++++++
    Public Sub GetSetting(ByRef dbOperate As Database)

        ' データベース接続状態チェック
        If (dbOperate Is Nothing) Then
            ' Both connection checks run before any slot is touched, so a missing or unopened
            ' Database leaves committed and pending values unchanged.
            Throw New ExceptionCommon("データベース接続用クラスが準備されていません。")
        ElseIf (dbOperate.IsCreated = False) Then
            Throw New ExceptionCommon("データベース接続が行われていません。")
        End If

        ' Stays False unless the SENCOM rows carry both a prefecture and a local name; it decides
        ' whether the second query runs and what mInitialzed becomes.
        Dim startSencom As Boolean = False
        ' Errors are collected here instead of thrown at once so the DataTable can be disposed
        ' before the exception leaves the method.
        Dim objDlgException As MessageDialogErrorException = Nothing

        ' Resets every pending slot to its committed value, so leftover unsaved edits cannot leak
        ' into the values this load commits.
        propertyValuesCopy(0, 1)

        ' SENCOMテーブル情報取得SQL発行
        Dim strSql As String = getSelectSqlFromSENCOM()
        Dim datSencom As DataTable = Nothing
        Try
            ' A single SENCOM result set is shared by all the readers below; the filter and sort
            ' order come from getSelectSqlFromSENCOM.
            datSencom = dbOperate.GetDataTable(strSql)

            ' 自治体及び単語登録可否設定取得処理
            getPrefecture(datSencom)

            ' 地方公共団体名取得処理
            getLocal(datSencom)

            ' Tests the pending slots the two readers just filled. And does not short-circuit, so
            ' both Length calls run; if either slot holds Nothing the NullReferenceException is
            ' caught below and wrapped as ExceptionDbSelect. Example: "北海道" and "" gives False.
            startSencom = If(mPrefectureName(1).Length > 0 And mLocalName(1).Length > 0, True, False)

            ' Without both names the SENCOM-based settings are not read at all, and the later exit
            ' keeps them at their committed values.
            If startSencom Then
                ' (選管入力)選挙長又は職名
                getChairpersonName(datSencom)

                ' (選管入力)事務長又は職名
                getChiefName(datSencom)

                ' 投票区を入力したか否か
                getAcceptTextVote(datSencom)

                ' 抄本番号を入力したか否か
                getAcceptTextBook(datSencom)

                ' 頁番号を入力したか否か
                getAcceptTextPage(datSencom)

                ' 行番号を入力したか否か
                getAcceptTextLine(datSencom)

                ' 性別を入力したか否か
                getAcceptTextSex(datSencom)

                ' 選挙区を入力したか否か
                getAcceptTextElect(datSencom)

                ' (抄本用)用紙タイトル
                getPaperTextName(datSencom)

                ' (抄本用)フォント名
                getFontName(datSencom)

                ' 地域番号系取得処理
                getPlaceNumber(datSencom)
            End If
        Catch expErr As MessageDialogErrorException
            ' Dialog exceptions raised by a reader are kept as they are so their message reaches
            ' the user unchanged.
            objDlgException = expErr
        Catch exp As System.Exception
            ' Any other failure, such as a database error or a conversion in a reader, is wrapped
            ' with its original exception as the inner exception.
            objDlgException = New ExceptionDbSelect(exp.Message, exp)
        End Try

        ' Runs on both success and failure, so the table is released before any rethrow.
        If Not IsNothing(datSencom) Then
            datSencom.Dispose()
            datSencom = Nothing
        End If


        ' エラーの場合は例外を上げる
        If Not IsNothing(objDlgException) Then
            ' Discards whatever the readers had already written to pending slots before the
            ' failure, leaving only the committed values visible.
            propertyValuesCopy(0, 1)
            Throw objDlgException
        End If

        ' Reached only when the SENCOM read succeeded but a name was empty; 汎用マスタ is not queried
        ' in that case.
        If startSencom = False Then
            propertyValuesCopy(0, 1)
            ' Clears the initialized flag so RetryGetSettingPlaceNumber does nothing until a later
            ' GetSetting finds both names.
            mInitialzed = startSencom
            Exit Sub
        End If

        ' 汎用マスタ取得SQL発行
        strSql = "SELECT * FROM 汎用マスタ WHERE [ID]IN('WKU00','WKZ00'," & WKUn0() & "," & WKZn0() & ",'PLY00') " & _
                 "ORDER BY [ID] ASC,[CodeI] ASC,[CodeS] ASC;"
        ' Reuses the variable for the second table; the first table was already disposed above.
        datSencom = Nothing
        Try
            ' The query text depends on mSystemBefore through WKUn0 and WKZn0, so the fetched rows
            ' differ between the two modes.
            datSencom = dbOperate.GetDataTable(strSql)

            ' 郵便をはがきとするか
            getBarLabelRptName(datSencom)

            ' OSの適正値
            getSystemData(datSencom)

            ' 選挙人名簿の読取　代理投票制度を利用しているか
            getReplacePenalty(datSencom)

            ' 投票区を結合しておく投票区コード
            getDefaultVoteCode(datSencom)

            '選挙IDを、バーコードを読み取って設定するか
            getBarcodeUseElectionID(datSencom)

            '前半の選挙IDの長さ
            getBarcodeCharBefore(datSencom)

            '後半の選挙IDの長さ
            getBarcodeCharAfter(datSencom)

            ' 作成期限月末設定
            getForMnthErsn(datSencom)

            ' 事務打出し(補充候補すべて表示か、有権者のみかのフラグ)
            getAcceptTicket(datSencom)

            ' 抄本出力時の日付（・・・・年・・月・・日）を表示する
            getPrtDateFormat(datSencom)

            ' 抄本出力時の日付（・・・・年・・月・・日）を表示する(S版)
            getPrtDateFormatS(datSencom)

            ' 改正公職選挙法に対応する
            getRevision(datSencom)

            ' 続柄リストの並び順
            getRelationCode(datSencom)
            ' 異動資格処理
            getInvalidProcess(datSencom)

            ' 無投票処理の仕方
            getWayOfNoElection(datSencom)

            ' 処理する期日前の区分
            getAcceptOversea(datSencom)

            ' パスワード付圧縮
            getUsePasswordZip(datSencom)

            ' 開票カウンタ　選挙人バーコード１？
            getBarcodeCount(datSencom)

            ' 執行時に処分日が自動入力されるか
            getAcceptExecuteDay(datSencom)

            ' 選挙人名簿検索メニューを表示する
            getSearchElectorList(datSencom)

            ' 修正用ＤＬＬ作成先ディレクトリ
            getRevisionPath(datSencom)

            ' クリア機能
            getAcceptClear(datSencom)

            ' 最大検索件数
            getAcceptSearchMax(datSencom)

            ' 読み仮名による検索文字列を入力可
            getAcceptKanaText(datSencom)
            ' 代理投票を行う場合には必ず保佐人の入力を行う
            getAcceptNeedDeputy(datSencom)

            ' 履歴検索の表示件数
            getAcceptHistoryCount(datSencom)

            ' サウンドを使用するか
            getAcceptSound(datSencom)

            ' シングルサインオンを行うか
            getSingleSignOn(datSencom)

            '日付跨り設定
            getAcceptLevelDayChange(datSencom)

            '不受理設定
            getAcceptLevelDoReject(datSencom)

            ' 立会人プロンプト
            getAcceptNeedWitness(datSencom)

            '事務打出し後、自動的に印刷を行うか(false=自動印刷する)
            getAcceptAutoPrintTicket(datSencom)

            ' 全クリアプロンプトを表示するか
            getAcceptClearAttention(datSencom)

            ' メッセージを表示するか
            getAcceptShowMessage(datSencom)

            ' 投票済表示をプリンタ印刷するか
            getAcceptVotePrintEnabled(datSencom)

            ' 投開票速報を拡大表示するか
            getAcceptWideButtonEnabled(datSencom)

            ' ボタンテキストをメッセージ表示するか(2分音符メッセージ)
            getAcceptTransMessage(datSencom)

            ' 背景に登録を表示するか
            getAcceptUseBackground(datSencom)

            ' 年齢を表示するか（表示レベルを無視するか）
            getAcceptChangeViewIgnoreLevel(datSencom)

            ' キーフォーカス機能を使用するか
            getAcceptUseKeyFocus(datSencom)

            ' 「抄本開票別表示」を表示するか(開票管理)
            getAcceptShowPollingPlace(datSencom)

            ' 名称ボタンに町名表示を行うか(開票管理)
            getAcceptShowTownName(datSencom)

            '選挙事務補足作業終了メッセージ
            getAcceptAfterMsg(datSencom)

            'アウトライン（ラベル帳票）を利用する。
            getUseExcelReport(datSencom)
            ' Read right after getUseExcelReport, matching the order in which SaveSetting queues
            ' setUseExcelReport and setXLSPrevToSave.
            getXLSPrevToSave(datSencom)

            '世帯リストを出力する
            getUseFamilyBarcode(datSencom)

            '端末毎の業務利用制限を行うか
            getUseTerminalRestriction(datSencom)
            ' 規定値
            getDefaultReturnCode(datSencom)

            '漢字氏名による検索の条件外候補を処理できるか(1=可)
            getAcceptUseConditionKanjisimei(datSencom)

            '単位再考
            getAcceptUnitAction(datSencom)

            'ラべル帳票の出力可否
            getAcceptPrintLabel(datSencom)
            'ラべル帳票の出力可否
            getAcceptPrintCertificateHome(datSencom)

            '不在事由入力可否
            getAcceptReasonEnterAction(datSencom)

            ' Its writer setAcceptUseCountPrint is queued in SaveSetting only when mSystemBefore
            ' is True, although the value is read in both modes.
            getAcceptUseCountPrint(datSencom)
            '投票所:宣誓書類出力済ボタンテキスト 前回
            getPrintOathButtonBefore(datSencom)
            '投票所:宣誓書類出力済ボタンテキスト 不在
            getPrintOathButtonAbsent(datSencom)

            '分割EXを選挙人名簿で行う
            getDivideDefault(datSencom)
            '分割EX用選挙人名簿読込煩雑化(1)
            getDivideDefaultName1(datSencom)
            '分割EX用選挙人名簿読込煩雑化(2)
            getDivideDefaultName2(datSencom)

            '年齢加算年齢変換
            getAcceptBefAgeBefore(datSencom)
            '年齢加算年齢変換
            getAcceptAftAgeAbsent(datSencom)

            '送信伝票を印刷する際に、一時滞在者を表示するか。
            getAcceptPrintSendStay(datSencom)
            '送信伝票を印刷する際に、施設入所者を表示するか。
            getAcceptPrintSendInstitution(datSencom)
            '送信伝票を印刷する際に、外国人住民を表示するか。
            getAcceptPrintSendPost(datSencom)
            '投票所：第3者提供に対する選挙人名簿抜粋生成時、政令番号を印字する
            getShowPersonNumberBefore(datSencom)

            '広域転送時に施設入所者を同時に送る
            getEnforceInstiTrans(datSencom)
            '分会要求に対するVersion
            getDivRequestVersion(datSencom)
            'ETOS協力
            getEtosCooperation(datSencom)
            '自宅から読込ボタン設定
            getAcceptHomeReadBarcode(datSencom)
            '選挙人名簿(抜粋版)出力-タイトル
            getAbridListTitle(datSencom)
            '第二宣誓書類出力要否
            getAcceptPrintEnvelope(datSencom)
            '施設投票者名簿について
            getFacilitiesVoteList(datSencom)
            '送信伝票を印刷する際に、施設入所者を生年月日順にて表示。
            getSendInstitutionBDay(datSencom)
            'カウンタ機能
            getPrintCounter(datSencom)

            '合算投票区選択時追加投票区表示
            getSumVoterAdd(datSencom)
            '開票速報で規定値使用
            getAcceptExecuteUseDefault(datSencom)

            '開票速報で日付チェックなし
            getAcceptDateNoCheck(datSencom)

            ' 得票数を入力する。
            getAcceptUseVoteSum(datSencom)

            ' 得票数＋得票率の入力・表示
            getVoteNumRate(datSencom)

            ' zipファイル圧縮
            getZipCompress(datSencom)

            ' 団体内統一コード(印刷用)
            getCustomCode(datSencom)

            '世帯コード使用フラグ
            getAcceptFamlyCodeUse(datSencom)

            ' 複数開票区区分 (1:分割EXをON)
            getPluralWard(datSencom)

            ' 長期不在者等への対応
            getErasedCanVote(datSencom)

            ' 転送時に期日前者を送付するかどうか
            getTransAddVoter(datSencom)

            ' カウンタ機能を使用するか
            getCounterUse(datSencom)

            ' 他県からの転入者を期日前情報送付にも追加するか
            getTransPrefAddVoter(datSencom)

            ' ログインパスワード省略処理
            getLoginPasswordOmit(datSencom)
            'エラーログ出力フォルダ
            getErrorLogDirPath(datSencom)


            ' 情報公開に伴う再交付申請の廃止に対応する
            getAcceptReissueAndVote(datSencom)
            ' 異動時に期日前複数回目かどうか
            getAcceptAbsentDifferentAttr(datSencom)

            ' システム区分
            getSystemNameKind(datSencom)

            ' 執行後を無視する
            getDisregardAfterExecution(datSencom)

            ' １行不在事由　除外票　表示
            getSubtractCountRetuen(datSencom)

            ' 転居時事由入力
            getUseReportReasonTotal(datSencom)

            ' 別紙レポート　得票
            getUseAnotherPaperRptVote(datSencom)

            ' 有資格処置
            getUseQualifiedRptVote(datSencom)

            ' 転居時分会分類を異動事由（文言）に変換
            getBeforeShiftAbsence(datSencom)

            ' Saved through setRateShow only when mSystemBefore is False and the user is an
            ' administrator.
            getRateShow(datSencom)

            ' Paired with getRateShow; setReplaceRetuen is saved under the same mode and role
            ' condition.
            getReplaceRetuen(datSencom)

            ' 再転入抹消
            getReactivationCount(datSencom)

            ' 中間処理作成メニュー（一時的）を表示するか
            getUseReportTempVote(datSencom)

            ' 中間処理の設定(続行の可/否)
            getUseReportRevised(datSencom)

        Catch expErr As MessageDialogErrorException
            ' Same handling as the first query: dialog exceptions are kept, everything else is
            ' wrapped.
            objDlgException = expErr
        Catch exp As System.Exception
            objDlgException = New ExceptionDbSelect(exp.Message, exp)
        End Try


        ' Datasetの破棄
        If Not IsNothing(datSencom) Then
            ' Disposes the 汎用マスタ table before the error check, so it is released even when a
            ' reader threw.
            datSencom.Dispose()
            datSencom = Nothing
        End If

        ' エラーの場合は例外を上げる
        If Not IsNothing(objDlgException) Then
            ' Rolls back the pending slots filled by both queries, so a failure in the second
            ' query also discards the SENCOM values just read.
            propertyValuesCopy(0, 1)
            Throw objDlgException
        End If

        ' Always True here, because the False case returned earlier.
        mInitialzed = startSencom

        ' Commits every pending slot at once; this is the only point where loaded values become
        ' visible through the getters.
        propertyValuesCopy(1, 0)


        ' 端末情報に取得データをセットする
        If Not AppGlobal.Terminal Is Nothing Then
            ' The terminal object may not exist yet at this point, so only TerminalSetting is
            ' updated unconditionally.
            AppGlobal.Terminal.SystemNameKind = SystemNameKind
        End If
        ' Keeps the terminal configuration in step with the just-committed SystemNameKind after
        ' every successful load.
        TerminalSetting.SystemNameKindConfig = SystemNameKind
    End Sub

    '+++++++++++++++++++++++++++++++++++++++++++++
    '設定値を確定する
    '+++++++++++++++++++++++++++++++++++++++++++++
    Public Sub RefreshSetting()
        ' Copies pending slot 1 into committed slot 0 for every setting without writing to the
        ' database.
        propertyValuesCopy(1, 0)
    End Sub

    '+++++++++++++++++++++++++++++++++++++++++++++
    '変更中の設定値を元に戻す
    '+++++++++++++++++++++++++++++++++++++++++++++
    Public Sub ResetSaveSetting()
        ' Copies committed slot 0 back over pending slot 1, discarding all unsaved edits.
        propertyValuesCopy(0, 1)
    End Sub

    '+++++++++++++++++++++++++++++++++++++++++++++
    '設定値読取処理
    '
    '+++++++++++++++++++++++++++++++++++++++++++++
    Public Sub RetryGetSettingPlaceNumber(ByRef dbOperate As Database)

        ' Does nothing until a GetSetting has completed with both names present; no exception is
        ' raised in that case.
        If mInitialzed = False Then
            Exit Sub
        End If

        ' データベース接続状態チェック
        If (dbOperate Is Nothing) Then
            Throw New ExceptionCommon("データベース接続用クラスが準備されていません。")
        ElseIf (dbOperate.IsCreated = False) Then
            Throw New ExceptionCommon("データベース接続が行われていません。")
        End If

        Dim objDlgException As MessageDialogErrorException = Nothing

        ' Discards unsaved edits to every setting, not only the place-number ones, because the
        ' commit below copies all pending slots.
        propertyValuesCopy(0, 1)

        ' SENCOMテーブル情報取得SQL発行
        Dim strSql As String = getSelectSqlFromSENCOM()
        Dim datSencom As DataTable = Nothing
        Try
            ' Re-reads the whole SENCOM selection, but only getPlaceNumber consumes it; the other
            ' SENCOM-based settings are not reloaded.
            datSencom = dbOperate.GetDataTable(strSql)

            ' 地域番号系取得処理をユニットにしたもの
            getPlaceNumber(datSencom)

        Catch expErr As MessageDialogErrorException
            objDlgException = expErr
        Catch exp As System.Exception
            objDlgException = New ExceptionDbSelect(exp.Message, exp)
        End Try


        ' Datasetの破棄
        If Not IsNothing(datSencom) Then
            datSencom.Dispose()
            datSencom = Nothing
        End If

        ' エラーの場合は例外を上げる
        If Not IsNothing(objDlgException) Then
            ' On failure the pending slots return to their committed values and the exception is
            ' rethrown after disposal.
            propertyValuesCopy(0, 1)
            Throw objDlgException
        End If

        ' Commits the reloaded place-number values together with every other pending slot, which
        ' now equal their committed values.
        propertyValuesCopy(1, 0)

    End Sub

    '+++++++++++++++++++++++++++++++++++++++++++++
    '設定値更新
    '選管種別以外の設定値
    '+++++++++++++++++++++++++++++++++++++++++++++
    Public Sub SaveSystemData(ByRef dbOperate As Database)

        Dim objDlgException As MessageDialogErrorException = Nothing
        ' Holds SetPropatyCall delegates that ActionSavePropaty runs against the database in list
        ' order.
        Dim procCall As New ArrayList

        procCall.Add(New SetPropatyCall(AddressOf setSystemData))

        ' ActionSavePropaty returns the error instead of throwing, so the list can be released
        ' before rethrowing.
        objDlgException = ActionSavePropaty(dbOperate, procCall)

        If objDlgException Is Nothing Then

            ' Commits only mSystemData; other pending edits stay in slot 1 and are not saved.
            mSystemData(0) = mSystemData(1)

        End If

        ' Cleared on both paths, because the rethrow comes after this step.
        procCall.Clear()
        procCall = Nothing

        If Not objDlgException Is Nothing Then
            Throw objDlgException
        End If

    End Sub


    '+++++++++++++++++++++++++++++++++++++++++++++
    '設定値更新
    '分割ＥＸ設定値
    '+++++++++++++++++++++++++++++++++++++++++++++
    Public Sub SaveDivideDefault(ByRef dbOperate As Database)

        Dim objDlgException As MessageDialogErrorException = Nothing
        Dim procCall As New ArrayList


        ' The three writers run in this order within one ActionSavePropaty call.
        procCall.Add(New SetPropatyCall(AddressOf setDivideDefault))
        procCall.Add(New SetPropatyCall(AddressOf setDivideDefaultName1))
        procCall.Add(New SetPropatyCall(AddressOf setDivideDefaultName2))

        objDlgException = ActionSavePropaty(dbOperate, procCall)

        ' Rethrows at once, so on failure none of the four fields below is committed.
        If Not objDlgException Is Nothing Then
            Throw objDlgException
        End If

        procCall.Clear()
        procCall = Nothing

        If objDlgException Is Nothing Then

            ' Commits four fields although three writers were queued; mDivideDefaultAll and
            ' mDivideDefaultDouble both move to slot 0 here.
            mDivideDefaultAll(0) = mDivideDefaultAll(1)
            mDivideDefaultDouble(0) = mDivideDefaultDouble(1)
            mDivideDefaultName1(0) = mDivideDefaultName1(1)
            mDivideDefaultName2(0) = mDivideDefaultName2(1)

        End If

        If Not objDlgException Is Nothing Then
            Throw objDlgException
        End If

    End Sub

    '+++++++++++++++++++++++++++++++++++++++++++++
    '設定値更新
    '選管種別以外の設定値
    '+++++++++++++++++++++++++++++++++++++++++++++
    Public Sub SaveSetting(ByRef dbOperate As Database)

        Dim objDlgException As MessageDialogErrorException = Nothing
        ' Writers are added according to user role and mSystemBefore, so the set of settings
        ' written differs between users and modes.
        Dim procCall As New ArrayList

        ' Only master users write the prefecture and local values, which GetSetting requires for
        ' its second query.
        If AppGlobal.User.IsMaster Then
            ' 自治体及び単語登録可否設定取得処理
            procCall.Add(New SetPropatyCall(AddressOf setPrefecture))

            ' 地方公共団体番号の設定
            procCall.Add(New SetPropatyCall(AddressOf setLocal))
        End If

        ' 選挙長
        procCall.Add(New SetPropatyCall(AddressOf setChairpersonName))

        ' 事務長
        procCall.Add(New SetPropatyCall(AddressOf setChiefName))

        ' 選管職員数
        procCall.Add(New SetPropatyCall(AddressOf setPlacePersonNumber))
        ' setSystemData is queued here and again under the mouse-restriction comment below, so it
        ' runs twice in the same save.
        procCall.Add(New SetPropatyCall(AddressOf setSystemData))

        ' 用紙タイトル
        procCall.Add(New SetPropatyCall(AddressOf setPaperTextName))

        ' フォント
        procCall.Add(New SetPropatyCall(AddressOf setFontName))

        procCall.Add(New SetPropatyCall(AddressOf setPlaceAddCode))

        ' 続柄コード長
        procCall.Add(New SetPropatyCall(AddressOf setPlaceRelationCode))

        ' 世帯員コード長
        procCall.Add(New SetPropatyCall(AddressOf setPlaceFamilyCode))

        procCall.Add(New SetPropatyCall(AddressOf setPlacePollsCode))

        procCall.Add(New SetPropatyCall(AddressOf setCodeLenAccept))

        procCall.Add(New SetPropatyCall(AddressOf setCodeLenConstituency))

        procCall.Add(New SetPropatyCall(AddressOf setCodeLenCounting))

        ' setPlaceHomeCode is also limited to master users, although getPlaceHomeCode reads it for
        ' everyone.
        If AppGlobal.User.IsMaster Then
            procCall.Add(New SetPropatyCall(AddressOf setPlaceHomeCode))
        End If
        ' マウス制限
        procCall.Add(New SetPropatyCall(AddressOf setSystemData))

        ' 選挙人名簿の読取　代理投票制度を利用しているか
        procCall.Add(New SetPropatyCall(AddressOf setReplacePenalty))

        ' 投票区コード(規定)
        procCall.Add(New SetPropatyCall(AddressOf setDefaultVoteCode))
        '選挙IDを、バーコードを読み取って設定するか
        procCall.Add(New SetPropatyCall(AddressOf setBarcodeUseElectionID))

        '前半の選挙IDの長さ 
        procCall.Add(New SetPropatyCall(AddressOf setBarcodeCharBefore))

        '後半の選挙IDの長さ
        procCall.Add(New SetPropatyCall(AddressOf setBarcodeCharAfter))

        ' 作成期限月末設定
        procCall.Add(New SetPropatyCall(AddressOf setForMnthErsn))


        ' 抄本出力時の日付（・・・・年・・月・・日）を表示する
        procCall.Add(New SetPropatyCall(AddressOf setPrtDateFormat))

        ' 抄本出力時の日付（・・・・年・・月・・日）を表示する(S版)
        procCall.Add(New SetPropatyCall(AddressOf setPrtDateFormatS))

        ' 改正公職選挙法に対応する
        procCall.Add(New SetPropatyCall(AddressOf setRevision))
        ' 続柄リストの並び順
        procCall.Add(New SetPropatyCall(AddressOf setRelationCode))

        ' 異動資格処理
        procCall.Add(New SetPropatyCall(AddressOf setInvalidProcess))

        ' 処理する期日前選挙人の区分
        procCall.Add(New SetPropatyCall(AddressOf setAcceptOversea))

        ' 無投票処理の仕方
        procCall.Add(New SetPropatyCall(AddressOf setWayOfNoElection))

        ' パスワード付圧縮
        procCall.Add(New SetPropatyCall(AddressOf setUsePasswordZip))

        ' 開票カウンタ　選挙人バーコード１？
        procCall.Add(New SetPropatyCall(AddressOf setBarcodeCount))

        ' 選挙人名簿検索メニューを表示する
        procCall.Add(New SetPropatyCall(AddressOf setSearchElectorList))

        ' 修正用ＤＬＬ作成先ディレクトリ
        procCall.Add(New SetPropatyCall(AddressOf setRevisionPath))


        ' シングルサインオンを行うか
        procCall.Add(New SetPropatyCall(AddressOf setSingleSignOn))

        '不受理設定
        procCall.Add(New SetPropatyCall(AddressOf setAcceptLevelDoReject))

        '事務打出し後、自動的に印刷を行うか(false=自動印刷する)
        procCall.Add(New SetPropatyCall(AddressOf setAcceptAutoPrintTicket))


        ' 団体内統一コード(印刷用)
        procCall.Add(New SetPropatyCall(AddressOf setCustomCode))

        ' 複数開票区区分
        procCall.Add(New SetPropatyCall(AddressOf setPluralWard))
        ' 長期不在者等への対応
        procCall.Add(New SetPropatyCall(AddressOf setErasedCanVote))

        ' 転送時に期日前者を送付するかどうか
        procCall.Add(New SetPropatyCall(AddressOf setTransAddVoter))

        ' カウンタ機能を使用するか
        procCall.Add(New SetPropatyCall(AddressOf setCounterUse))

        ' 他県からの転入者を期日前情報送付にも追加するか
        procCall.Add(New SetPropatyCall(AddressOf setTransPrefAddVoter))

        ' アウトライン（ラベル帳票）を利用する。
        procCall.Add(New SetPropatyCall(AddressOf setUseExcelReport))
        procCall.Add(New SetPropatyCall(AddressOf setXLSPrevToSave))

        ' 規定値
        procCall.Add(New SetPropatyCall(AddressOf setDefaultReturnCode))

        ' The login, error-log, reissue, absent-attribute and system-kind writers are queued only
        ' for administrators.
        If AppGlobal.User.IsAdministrator Then
            ' ログインパスワード省略処理
            procCall.Add(New SetPropatyCall(AddressOf setLoginPasswordOmit))
            'エラーログ出力フォルダ
            procCall.Add(New SetPropatyCall(AddressOf setErrorLogDirPath))
            ' 情報公開に伴う再交付申請の廃止に対応する
            procCall.Add(New SetPropatyCall(AddressOf setAcceptReissueAndVote))
            ' 異動時に期日前複数回目かどうか
            procCall.Add(New SetPropatyCall(AddressOf setAcceptAbsentDifferentAttr))
            ' システム区分
            procCall.Add(New SetPropatyCall(AddressOf setSystemNameKind))
        End If

        '-- 前回用
        If mSystemBefore = True Then

            ' ラべル帳票の出力可否
            procCall.Add(New SetPropatyCall(AddressOf setAcceptPrintLabel))
            ' ラべル帳票の出力可否
            procCall.Add(New SetPropatyCall(AddressOf setAcceptPrintCertificateHome))

            '送信伝票を印刷する際に、一時滞在者を表示するか。
            procCall.Add(New SetPropatyCall(AddressOf setAcceptPrintSendStay))
            '送信伝票を印刷する際に、施設入所者を表示するか。
            procCall.Add(New SetPropatyCall(AddressOf setAcceptPrintSendInstitution))
            '送信伝票を印刷する際に、外国人住民を表示するか。
            procCall.Add(New SetPropatyCall(AddressOf setAcceptPrintSendPost))

            ' 不在事由入力可否
            procCall.Add(New SetPropatyCall(AddressOf setAcceptReasonEnterAction))

            procCall.Add(New SetPropatyCall(AddressOf setAcceptUseCountPrint))

            '分割EXを選挙人名簿で行う
            procCall.Add(New SetPropatyCall(AddressOf setDivideDefault))
            'EX用選挙人名簿読込煩雑化(1)
            procCall.Add(New SetPropatyCall(AddressOf setDivideDefaultName1))
            'EX用選挙人名簿読込煩雑化(2)
            procCall.Add(New SetPropatyCall(AddressOf setDivideDefaultName2))

            '投票所:第3者提供に対する選挙人名簿抜粋生成時、政令番号を印字する
            procCall.Add(New SetPropatyCall(AddressOf setShowPersonNumberBefore))

            '広域転送時に施設入所者を同時に送る
            procCall.Add(New SetPropatyCall(AddressOf setEnforceInstiTrans))

            '分会要求に対するVersion
            procCall.Add(New SetPropatyCall(AddressOf setDivRequestVersion))

            'ETOS協力
            procCall.Add(New SetPropatyCall(AddressOf setEtosCooperation))

            '自宅から読込ボタン設定
            procCall.Add(New SetPropatyCall(AddressOf setAcceptHomeReadBarcode))

            '選挙人名簿(抜粋版)出力-タイトル
            procCall.Add(New SetPropatyCall(AddressOf setAbridListTitle))

            '第二宣誓書類出力要否
            procCall.Add(New SetPropatyCall(AddressOf setAcceptPrintEnvelope))

            '施設投票者名簿について
            procCall.Add(New SetPropatyCall(AddressOf setFacilitiesVoteList))

            '送信伝票を印刷する際に、施設入所者を生年月日順にて表示。
            procCall.Add(New SetPropatyCall(AddressOf setSendInstitutionBDay))

            'カウンタ機能
            procCall.Add(New SetPropatyCall(AddressOf setPrintCounter))

        End If

        ' And evaluates both operands, so IsAdministrator() is called even when mSystemBefore is
        ' False.
        If mSystemBefore And AppGlobal.User.IsAdministrator() Then
            ' 執行後を無視する
            procCall.Add(New SetPropatyCall(AddressOf setDisregardAfterExecution))

            ' １行不在事由　除外票　表示
            procCall.Add(New SetPropatyCall(AddressOf setSubtractCountRetuen))

            ' 転居時事由入力
            procCall.Add(New SetPropatyCall(AddressOf setUseReportReasonTotal))

            ' 別紙レポート　得票
            procCall.Add(New SetPropatyCall(AddressOf setUseAnotherPaperRptVote))

            ' 有資格処置
            procCall.Add(New SetPropatyCall(AddressOf setUseQualifiedRptVote))

        End If

        '-- 今回用
        If mSystemBefore = False Then

            ' 合算投票区選択時追加投票区表示
            procCall.Add(New SetPropatyCall(AddressOf setSumVoterAdd))

            ' Zip圧縮有無
            procCall.Add(New SetPropatyCall(AddressOf setZipCompress))

        End If

        ' Administrator-only writers for the mode where mSystemBefore is False; the matching
        ' readers run in GetSetting regardless of mode or role.
        If mSystemBefore = False And AppGlobal.User.IsAdministrator() Then

            procCall.Add(New SetPropatyCall(AddressOf setRateShow))

            procCall.Add(New SetPropatyCall(AddressOf setReplaceRetuen))

            '再転入抹消
            procCall.Add(New SetPropatyCall(AddressOf setReactivationCount))

            '中間処理作成メニュー（一時的）を表示するか
            procCall.Add(New SetPropatyCall(AddressOf setUseReportTempVote))
            '中間処理の設定(続行の可/否)
            procCall.Add(New SetPropatyCall(AddressOf setUseReportRevised))

        End If

        ' All queued writers go through one call, and a single error is returned for the whole
        ' list.
        objDlgException = ActionSavePropaty(dbOperate, procCall)

        If objDlgException Is Nothing Then

            ' Commits every pending slot, including settings whose writer was not queued for this
            ' role or mode, so such edits become visible in memory without being saved.
            propertyValuesCopy(1, 0)

        End If

        procCall.Clear()
        procCall = Nothing

        ' Thrown after the list is released; the terminal update below is then skipped.
        If Not objDlgException Is Nothing Then
            Throw objDlgException
        End If

        ' 端末情報に取得データをセットする
        If Not AppGlobal.Terminal Is Nothing Then
            ' Applies the saved SystemNameKind to the running terminal, mirroring the end of
            ' GetSetting.
            AppGlobal.Terminal.SystemNameKind = SystemNameKind
        End If
        TerminalSetting.SystemNameKindConfig = SystemNameKind
    End Sub

    '+++++++++++++++++++++++++++++++++++++++++++++
    '設定値更新選管的設定パス
    '+++++++++++++++++++++++++++++++++++++++++++++
    Public Sub SaveSettingAccept(ByRef dbOperate As Database)

        Dim objDlgException As MessageDialogErrorException = Nothing
        Dim procCall As New ArrayList

        ' Input-permission writers for vote district, book, page, line, sex and election district
        ' are limited to administrators.
        If AppGlobal.User.IsAdministrator Then

            ' 投票区入力の可否
            procCall.Add(New SetPropatyCall(AddressOf setAcceptTextVote))

            ' 抄本番号入力の可否
            procCall.Add(New SetPropatyCall(AddressOf setAcceptTextBook))

            ' 頁番号入力の可否
            procCall.Add(New SetPropatyCall(AddressOf setAcceptTextPage))

            ' 行番号入力の可否
            procCall.Add(New SetPropatyCall(AddressOf setAcceptTextLine))

            ' 性別入力の可否
            procCall.Add(New SetPropatyCall(AddressOf setAcceptTextSex))

            ' 選挙区入力の可否
            procCall.Add(New SetPropatyCall(AddressOf setAcceptTextElect))

        End If

        ' クリア機能
        procCall.Add(New SetPropatyCall(AddressOf setAcceptClear))
        ' 最大検索件数
        procCall.Add(New SetPropatyCall(AddressOf setAcceptSearchMax))

        ' 読み仮名による検索文字列を入力可
        procCall.Add(New SetPropatyCall(AddressOf setAcceptKanaText))

        ' 代理投票を行う場合には必ず保佐人の入力を行う
        procCall.Add(New SetPropatyCall(AddressOf setAcceptNeedDeputy))


        ' 選挙人名簿履歴表示レコード件数
        procCall.Add(New SetPropatyCall(AddressOf setAcceptHistoryCount))

        ' サウンドを使用するか
        procCall.Add(New SetPropatyCall(AddressOf setAcceptSound))

        '日付跨り設定
        procCall.Add(New SetPropatyCall(AddressOf setAcceptLevelDayChange))
        '立会人プロンプト
        procCall.Add(New SetPropatyCall(AddressOf setAcceptNeedWitness))

        '全クリアプロンプトを表示するか
        procCall.Add(New SetPropatyCall(AddressOf setAcceptClearAttention))

        'メッセージを表示するか
        procCall.Add(New SetPropatyCall(AddressOf setAcceptShowMessage))

        '投票済表示をプリンタ印刷するか
        procCall.Add(New SetPropatyCall(AddressOf setAcceptVotePrintEnabled))

        '投開票速報を拡大表示するか
        procCall.Add(New SetPropatyCall(AddressOf setAcceptWideButtonEnabled))

        'ボタンテキストをメッセージ表示するか(2分音符メッセージ)
        procCall.Add(New SetPropatyCall(AddressOf setAcceptTransMessage))

        '背景に登録を表示するか
        procCall.Add(New SetPropatyCall(AddressOf setAcceptUseBackground))

        '年齢を表示するか（表示レベルを無視するか）
        procCall.Add(New SetPropatyCall(AddressOf setAcceptChangeViewIgnoreLevel))

        'キーフォーカス機能を使用するか
        procCall.Add(New SetPropatyCall(AddressOf setAcceptUseKeyFocus))

        '「抄本開票別表示」を表示するか(開票管理)
        procCall.Add(New SetPropatyCall(AddressOf setAcceptShowPollingPlace))

        '名称ボタンに町名表示を行うか(開票管理)
        procCall.Add(New SetPropatyCall(AddressOf setAcceptShowTownName))

        '選挙事務補足作業終了メッセージ
        procCall.Add(New SetPropatyCall(AddressOf setAcceptAfterMsg))

        '世帯リストを出力する
        procCall.Add(New SetPropatyCall(AddressOf setUseFamilyBarcode))

        '端末毎の業務利用制限を行うか
        procCall.Add(New SetPropatyCall(AddressOf setUseTerminalRestriction))


        '漢字氏名による検索の条件外候補を処理できるか(1=可)
        procCall.Add(New SetPropatyCall(AddressOf setAcceptUseConditionKanjisimei))

        ' The family-code and execution-day writers are also limited to administrators.
        If AppGlobal.User.IsAdministrator Then

            '世帯コード使用フラグ
            procCall.Add(New SetPropatyCall(AddressOf setAcceptFamlyCodeUse))

            '処分日設定
            procCall.Add(New SetPropatyCall(AddressOf setAcceptExecuteDay))

        End If

        '事務打出し(補充候補すべて表示か、有権者のみかのフラグ)
        procCall.Add(New SetPropatyCall(AddressOf setAcceptTicket))

        '-- 前回用
        If mSystemBefore = True Then
            '単位再考
            procCall.Add(New SetPropatyCall(AddressOf setAcceptUnitAction))
            '投票所:宣誓書類出力済ボタンテキスト 前回
            procCall.Add(New SetPropatyCall(AddressOf setPrintOathButtonBefore))
            '投票所:宣誓書類出力済ボタンテキスト 不在
            procCall.Add(New SetPropatyCall(AddressOf setPrintOathButtonAbsent))
            '年齢加算年齢変換
            procCall.Add(New SetPropatyCall(AddressOf setAcceptBefAgeBefore))
            '年齢加算年齢変換
            procCall.Add(New SetPropatyCall(AddressOf setAcceptAftAgeAbsent))
            '投票所:第3者提供に対する選挙人名簿抜粋生成時、政令番号を印字する
            procCall.Add(New SetPropatyCall(AddressOf setShowPersonNumberBefore))

            '転居時分会分類を異動事由（文言）に変換(1:する, =0 変換しない)
            procCall.Add(New SetPropatyCall(AddressOf setBeforeShiftAbsence))
        End If

        '-- 今回用
        If mSystemBefore = False Then
            '得票数を入力する
            procCall.Add(New SetPropatyCall(AddressOf setAcceptUseVoteSum))
            '得票数＋得票率の入力・表示
            procCall.Add(New SetPropatyCall(AddressOf setVoteNumRate))

        End If

        '開票速報で規定値使用
        procCall.Add(New SetPropatyCall(AddressOf setAcceptExecuteUseDefault))

        '開票速報で日付チェックなし
        procCall.Add(New SetPropatyCall(AddressOf setAcceptDateNoCheck))

        ' The nine settings below have no field, default or reader in this part of the program, so
        ' there is no value to save and their writers stay out.
        '投開票速報：投票箱移動時に、投票所の受領者印とメモを消去する
        'procCall.Add(New SetPropatyCall(AddressOf setMoveVoteBoxEnable))

        ' The writers from here down are added for every role and for both values of
        ' mSystemBefore.
        'procCall.Add(New SetPropatyCall(AddressOf setAcceptAfterExcept))             ' 最新時点に変わっても除外したものは、そのままとする
        'procCall.Add(New SetPropatyCall(AddressOf setAcceptHomeInsUseRegistrant))    ' 在外投票人名簿を自治体統合後も継続使用するか
        'procCall.Add(New SetPropatyCall(AddressOf setAcceptFromPersonalInfo))        ' 最新人口情報を取込む
        'procCall.Add(New SetPropatyCall(AddressOf setAcceptEraTimeRegister))         ' 異動時に登録時点の資格と表記する
        'procCall.Add(New SetPropatyCall(AddressOf setAcceptFamlyName))               ' 世帯主氏名欄を変更保存する
        'procCall.Add(New SetPropatyCall(AddressOf setAccuDataAddEraDay))             ' 最新データ取込時に抹消年月日を自動登録する
        'procCall.Add(New SetPropatyCall(AddressOf setAccuDataOutputLabel))           ' 最新データ後にラベル出力
        'procCall.Add(New SetPropatyCall(AddressOf setAbsentChecker))                 ' 期日前投票者照合ツールの起動ボタン表示設定


        objDlgException = ActionSavePropaty(dbOperate, procCall)

        If objDlgException Is Nothing Then

            ' Commits all pending slots, as SaveSetting does, once every queued writer has
            ' succeeded.
            propertyValuesCopy(1, 0)

        End If

        procCall.Clear()
        procCall = Nothing

        ' On failure no slot is committed; pending values remain in slot 1 until ResetSaveSetting
        ' or another load.
        If Not objDlgException Is Nothing Then
            Throw objDlgException
        End If

    End Sub


    '+++++++++++++++++++++++++++++++++++++++++++++
    '設定値更新
    'テーブルデータ保存処理:汎用マスタ
    '+++++++++++++++++++++++++++++++++++++++++++++
    Public Sub SaveTableDataGeneral(ByRef dbOperate As Database, _
            ByRef datUpdate As DataTable, _
            ByRef datBefore As DataTable)

        ' Binds the 汎用マスタ updater; ActionSaveTable receives both the edited and the original
        ' table.
        Dim updatecall As New UpdateTableCall(AddressOf UpdateTableG)

        ' Table saves do not touch the property slots, so committed property values stay as they
        ' were.
        Dim objDlgException As MessageDialogErrorException = ActionSaveTable(dbOperate, updatecall, datUpdate, datBefore)

        If Not objDlgException Is Nothing Then
            Throw objDlgException
        End If

    End Sub

    '+++++++++++++++++++++++++++++++++++++++++++++
    '設定値更新
    'テーブルデータ保存処理:SENCOMテーブル
    '+++++++++++++++++++++++++++++++++++++++++++++
    Public Sub SaveTableDataSencom(ByRef dbOperate As Database, _
            ByRef datUpdate As DataTable, _
            ByRef datBefore As DataTable)

        ' Same flow as SaveTableDataGeneral, with the SENCOM updater bound instead.
        Dim updatecall As New UpdateTableCall(AddressOf UpdateTableS)

        Dim objDlgException As MessageDialogErrorException = ActionSaveTable(dbOperate, updatecall, datUpdate, datBefore)

        If Not objDlgException Is Nothing Then
            Throw objDlgException
        End If

    End Sub

    '+++++++++++++++++++++++++++++++++++++++++++++
    '設定値更新
    '無投票設定値
    '+++++++++++++++++++++++++++++++++++++++++++++
    Public Sub SaveWayOfSetNoElection(ByRef dbOperate As Database)

        Dim objDlgException As MessageDialogErrorException = Nothing
        Dim procCall As New ArrayList

        ' Saves only the no-election handling setting.
        procCall.Add(New SetPropatyCall(AddressOf setWayOfNoElection))

        objDlgException = ActionSavePropaty(dbOperate, procCall)

        If objDlgException Is Nothing Then

            ' Commits only mWayOfNoElection; other pending edits are left as they are.
            mWayOfNoElection(0) = mWayOfNoElection(1)

        End If

        procCall.Clear()
        procCall = Nothing

        If Not objDlgException Is Nothing Then
            Throw objDlgException
        End If

    End Sub


    '+++++++++++++++++++++++++++++++++++++++++++++
    'WKUn0を返す
    '+++++++++++++++++++++++++++++++++++++++++++++
    Private ReadOnly Property WKUn0() As String
        Get
            Dim strQuotedID As String
            ' Returns the ID already in quotes for direct use in the IN list; with mSystemBefore
            ' True the list becomes IN('WKU00','WKZ00','WKU10','WKZ10','PLY00').
            If mSystemBefore = True Then
                strQuotedID = "'WKU10'"
            Else
                strQuotedID = "'WKU20'"
            End If
            Return strQuotedID
        End Get
    End Property

    '+++++++++++++++++++++++++++++++++++++++++++++
    'WKZn0を返す
    '+++++++++++++++++++++++++++++++++++++++++++++
    Private ReadOnly Property WKZn0() As String
        Get
            Dim strQuotedID As String
            ' Mirrors WKUn0: 'WKZ10' when mSystemBefore is True, otherwise 'WKZ20', quoted for the
            ' IN list.
            If mSystemBefore = True Then
                strQuotedID = "'WKZ10'"
            Else
                strQuotedID = "'WKZ20'"
            End If
            Return strQuotedID
        End Get
    End Property


    '+++++++++++++++++++++++++++++++++++++++++++++
    '地域番号系定数取得処理
    '汎用マスタをここから除外し、SENCOM取得をこの中で行うようにした。
    '+++++++++++++++++++++++++++++++++++++++++++++
    Private Sub getPlaceNumber(ByRef datSencom As DataTable)

        Dim objDlgException As MessageDialogErrorException = Nothing

        ' Shared by GetSetting and RetryGetSettingPlaceNumber, so both load the place-number
        ' settings from the same SENCOM rows in the same order.
        Try
            ' プロパティ用専用メソッドに従ってコーディング
            ' （要素数については、専用メソッドで処理）

            ' 選管人数
            getPlacePersonNumber(datSencom)

            ' 団体内統一コード数
            getPlaceAddCode(datSencom)
            ' 続柄コード
            getPlaceRelationCode(datSencom)
            ' 世帯員コード
            getPlaceFamilyCode(datSencom)

            ' 投票所コード
            getPlacePollsCode(datSencom)

            getCodeLenAccept(datSencom) ' R3nayoseの受付団体識別コード接続用

            ' 編成区の桁数
            getCodeLenConstituency(datSencom)

            ' 開票区の桁数
            getCodeLenCounting(datSencom)

            ' Read for every user, but its writer is queued in SaveSetting only for master users.
            getPlaceHomeCode(datSencom)

            ' ↑Selectまわりからのエラーをキャッチする
        Catch expErr As MessageDialogErrorException
            ' Dialog exceptions pass through unchanged; other exceptions are wrapped as
            ' ExceptionDbSelect with the original as the inner exception.
            objDlgException = expErr
        Catch exp As System.Exception
            objDlgException = New ExceptionDbSelect(exp.Message, exp)
        End Try

        ' Rethrown to the caller, whose own catch then records the error, disposes the table and
        ' rolls back the pending slots.
        If Not objDlgException Is Nothing Then
            Throw objDlgException
        End If

    End Sub


    '+++++++++++++++++++++++++++++++++++++++++++++
    'SELECT文を返す
    '+++++++++++++++++++++++++++++++++++++++++++++
    Private Function getSelectSqlFromSENCOM() As String
        ' The fixed c_id list limits the rows fetched, and sorting by c_id, c_key and c_skey gives
        ' every reader the same row order.
        Return "SELECT * FROM SENCOM WHERE [c_id]IN('00','17','18','19','20','35','80','94','9B','9C') " & _
               "ORDER BY [c_id] ASC,[c_key] ASC,[c_skey] ASC;"
    End Function

End Class
