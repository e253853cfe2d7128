' Keeps each system setting as a small array of slots and manages all of those arrays together
' through three private routines. propertyValuesInitialize gives every array two slots, index 0
' and 1. propertyValuesCopy overwrites one slot with the other for every setting in one pass.
' propertyValuesRelease drops every array reference. The calls go initialize, then any number of
' copies, then release; a copy after release throws because the arrays are Nothing. The three
' routines name the same fields one by one, so a new setting has to be added to all three.
Partial Public Class SystemSetting
    Inherits SettingBasis

    '都道府県コード
    '都道府県名称
    '自治体コード
    '自治体名称
    '会長名称
    '主管者名称
    '投票区内定数
    '届出者印字用語（投票者）
    '届出者印字用語（調書番号）
    '届出者印字用語（ページ番号）
    '届出者印字用語（行番号）
    '届出者印字用語（性別）
    '届出者印字用語（選挙区）
    '公的帳簿印字用語（投票区名称）
    'フォント名
    '文字数（属町字コード）
    '文字数（その他の数字１）
    '文字数（その他の数字２）
    '文字数（その他の数字３）
    '文字数（関係コード）
    '文字数（世帯コード）
    '文字数（投票所コード）
    '表示コードの桁数（受付番号）
    '表示コードの桁数（選挙区）
    '表示コードの桁数（開票区）
    '文字数（世帯番号）
    '文字数（世帯番号１）
    '文字数（世帯番号２）
    'システムデータ管理区分
    '失権要理由（印字呼称）
    '事項の抹消処理を行う
    '代理投票記載０の投票区分記号
    '選挙ID使用設定
    '宣誓書修飾　先頭文字
    '宣誓書修飾　末尾文字
    '選挙年月を「H28.4執行　参院選」の形式で使う
    '受付票印刷
    '帳票の印刷日時　出力形式
    '帳票の印刷日時　出力形式（時刻）
    '普通異動を行う
    'システム管理情報コード
    'ホストコード
    '不受理事由を表示する
    '未選挙
    '海外在住者参院選可
    'パスワードZIP設定
    'バーコード入数制御
    '名簿検索設定
    '普通異動事由表示名
    'クリア設定（受付票印刷）
    '検索で表示する件数
    'かな入力方式
    '選挙人証に代理投票記載を印字する
    '選挙人証に立会人欄を印字する
    '検索パネルに表示する履歴の数
    'サウンド
    'サウンドファイルパス
    'シングルサインオンをするタイミング
    'シングルサインオンする場合のID
    '日付経過警告エラー日数
    '日付経過却下エラー日数
    '自動で投票証明書印刷ダイアログを表示しない
    '投票・取消完了画面でクリアボタンを押した時に表示する確認メッセージ
    '受理画面にメッセージを表示する
    '１日１回表示される日付の注意書きを表示する
    '投票証明書を発行できない場合のメッセージ
    '文字ボタンを大きくして表示
    'トランザクション処理中に表示するメッセージ
    'トランザクション処理を行ったタイミング
    '背景色を変更する
    '閲覧画面並びに確認画面で、権限を無視して入力出来る
    'Tabキーによるフォーカス移動を可能にする
    'Enterキーによるフォーカス移動を可能にする
    '受理画面に投票所を表示する
    '受理画面に一覧時の投票区町名を表示する
    '投票証明書を発行するタイミング
    '新エクセル帳票を使用する
    '一時ファイル保存形式を標準の「.xls」とする
    '世帯管理番号を使用する
    '操作端末制限を行う
    '代理投票記載をバーコードに設定しておく投票区区分記号
    '届出人条件指定条件簡条書き　漢字名
    '単位でアクションを行う
    '選挙人宛先ラベルを印刷する
    '選挙人住所ラベルを印刷する
    '世帯別選挙人証を印刷する
    '滞在先バーコード印刷する
    '施設入所者バーコード送付状を印刷する
    '郵便投票等宣誓書兼請求書を印刷する
    '都道府県選挙
    '国民審査
    '区分１名称
    '区分２名称
    '即時投票の事由指定区分入力
    'カウンタを使用する（期日後・不在者投票）
    '宣誓書印刷設定（期日前投票）
    '宣誓書印刷設定（不在者投票）
    '不在者投票の年齢到達日を期日前年齢到達日と同じにする
    '期日前投票の年齢到達日を不在者投票日と同じにする
    '投票日指定の場合は入力済みの方も期日前投票の対象には含める
    '施設送付を受付けても施設の共通投票としない
    '選挙人証明書記載内容印字位置調整値
    'EToSとの連携
    'バーコードリーダにより読込を行う
    '届出内容の確認一覧を簡略な表示
    '宛名シールを印刷する
    '共通投票の対象とせず、各施設の普通投票名簿から対象者を取り出す
    '施設選挙管理員送付金陣を印刷する場合誕生日を空欄で印刷する
    'カウンタを使用する
    '世帯を期日前投票者一覧表の加算条件とする
    '世帯を不在者投票者一覧表の加算条件とする
    '決定ボタンをデフォルトのボタンにする
    '日付（投票日）の初期表示を行わない(テキストボックス）
    '投票数を確認する
    '投票数・投票率表示
    'ZIP形式で圧縮を行う
    '独自コード
    '独自コードを使用する
    '宣誓書宛名ラベルに世帯管理番号のバーコードを印字する
    '自治体は複数区、投票区のため、１区１投票区を前提とした事務を行う
    '抹消済の方は投票することは出来ないため、統合処理を行わない
    '区域内転送分を加算する
    '期日前投票記載カウンタに加算する
    '不在者投票記載カウンタに加算する
    '優先順位（区域内転送者数）
    '選挙執行日入力設定
    '執行日初期設定日数
    '印字用語　執行日
    'ログインパスワードを省略する
    'エラーログ出力場所
    '再発行票作成被請求人投票
    '被請求人投票属性
    '選挙名称区分
    '執行完了データは以降の処理を行わない
    '不判明分を引く
    '事由別件数集計を含める
    '振分用紙を集計に含める
    '選挙人証持参投票者数を集計に含める
    '前ブロック不在者投票は移動分を減らす
    '投票率表示
    '耳が聞こえない等という事由一覧を個別入力ではなく、固定項目とする
    '耳が聞こえない等という事由一覧を個別入力ではなく、固定項目とする
    '再活性化を許可する
    '仮投票件数を一覧に表示する
    '異動数を一覧に表示する
    'バーコードラベル帳票名

    Private Sub propertyValuesCopy(ByRef intCopy As Integer, ByRef intPaste As Integer)
        '各プロパティをコピー
        mPrefectureCode(intPaste) = mPrefectureCode(intCopy)
        ' intCopy names the source slot and intPaste the target. Both are ByRef but only read
        ' here, so the caller's variables never change. With arrays from propertyValuesInitialize,
        ' each index must be 0 or 1. A value such as 2 or -1 throws IndexOutOfRangeException on
        ' the very first assignment, before any slot has changed, because every array has the same
        ' bounds.
        mPrefectureName(intPaste) = mPrefectureName(intCopy)
        mLocalCode(intPaste) = mLocalCode(intCopy)
        mLocalName(intPaste) = mLocalName(intCopy)
        ' Each line moves exactly one setting and reads nothing another line writes, so their
        ' order doesn't affect the result; what matters is that every field appears once.
        mChairpersonName(intPaste) = mChairpersonName(intCopy)
        mChiefName(intPaste) = mChiefName(intCopy)
        mPlacePersonNumber(intPaste) = mPlacePersonNumber(intCopy)
        mAcceptTextVote(intPaste) = mAcceptTextVote(intCopy)
        mAcceptTextBook(intPaste) = mAcceptTextBook(intCopy)
        ' When intCopy equals intPaste, for example propertyValuesCopy(i, i), each line assigns a
        ' slot to itself and both slots end as they began.
        mAcceptTextPage(intPaste) = mAcceptTextPage(intCopy)
        mAcceptTextLine(intPaste) = mAcceptTextLine(intCopy)
        mAcceptTextSex(intPaste) = mAcceptTextSex(intCopy)
        mAcceptTextElect(intPaste) = mAcceptTextElect(intCopy)
        mPaperTextName(intPaste) = mPaperTextName(intCopy)
        ' Worked example: propertyValuesCopy(0, 1) sets mFontName(1) to the value in mFontName(0)
        ' and leaves mFontName(0) as it was, so slot 1's earlier font name is lost.
        mFontName(intPaste) = mFontName(intCopy)
        mPlaceAddCodeTown(intPaste) = mPlaceAddCodeTown(intCopy)
        mPlaceAddCodeNum1(intPaste) = mPlaceAddCodeNum1(intCopy)
        mPlaceAddCodeNum2(intPaste) = mPlaceAddCodeNum2(intCopy)
        mPlaceAddCodeNum3(intPaste) = mPlaceAddCodeNum3(intCopy)
        mPlaceRelationCode(intPaste) = mPlaceRelationCode(intCopy)
        mPlaceFamilyCode(intPaste) = mPlaceFamilyCode(intCopy)
        mPlacePollsCode(intPaste) = mPlacePollsCode(intCopy)
        mCodeLenAccept(intPaste) = mCodeLenAccept(intCopy)
        mCodeLenConstituency(intPaste) = mCodeLenConstituency(intCopy)
        mCodeLenCounting(intPaste) = mCodeLenCounting(intCopy)
        mPlaceHomeCode(intPaste) = mPlaceHomeCode(intCopy)
        ' The copy only goes one way, and with just two slots there is no spare slot to swap
        ' through: copying 0 to 1 and then 1 to 0 leaves both slots holding what slot 0 held at
        ' the start.
        mPlaceHomeCode1(intPaste) = mPlaceHomeCode1(intCopy)
        mPlaceHomeCode2(intPaste) = mPlaceHomeCode2(intCopy)
        mSystemData(intPaste) = mSystemData(intCopy)
        mReplacePenaltyText(intPaste) = mReplacePenaltyText(intCopy)
        mReplacePenalty(intPaste) = mReplacePenalty(intCopy)
        mDefaultVoteCode(intPaste) = mDefaultVoteCode(intCopy)
        mBarcodeUseElectionID(intPaste) = mBarcodeUseElectionID(intCopy)
        mBarcodeCharBefore(intPaste) = mBarcodeCharBefore(intCopy)
        mBarcodeCharAfter(intPaste) = mBarcodeCharAfter(intCopy)
        mForMnthErsn(intPaste) = mForMnthErsn(intCopy)
        mAcceptTicket(intPaste) = mAcceptTicket(intCopy)
        mPrtDateFormat(intPaste) = mPrtDateFormat(intCopy)
        mPrtDateFormatS(intPaste) = mPrtDateFormatS(intCopy)
        mRevision(intPaste) = mRevision(intCopy)
        mRelationSystemCode(intPaste) = mRelationSystemCode(intCopy)
        mRelationHostCode(intPaste) = mRelationHostCode(intCopy)
        mInvalidProcess(intPaste) = mInvalidProcess(intCopy)
        mWayOfNoElection(intPaste) = mWayOfNoElection(intCopy)
        mAcceptOversea(intPaste) = mAcceptOversea(intCopy)
        mUsePasswordZip(intPaste) = mUsePasswordZip(intCopy)
        ' The routine is a straight sequence with no checks and no early exit, so a call touches
        ' every setting listed, whether or not the two slots already differ.
        mBarcodeCount(intPaste) = mBarcodeCount(intCopy)
        mSearchElectorList(intPaste) = mSearchElectorList(intCopy)
        mRevisionPath(intPaste) = mRevisionPath(intCopy)
        mAcceptClear(intPaste) = mAcceptClear(intCopy)
        mAcceptSearchMax(intPaste) = mAcceptSearchMax(intCopy)
        mAcceptKanaText(intPaste) = mAcceptKanaText(intCopy)
        mAcceptNeedDeputy(intPaste) = mAcceptNeedDeputy(intCopy)
        mAcceptNeedWitness(intPaste) = mAcceptNeedWitness(intCopy)
        mAcceptHistoryCount(intPaste) = mAcceptHistoryCount(intCopy)
        mAcceptSoundKind(intPaste) = mAcceptSoundKind(intCopy)        'サウンド
        mAcceptSoundPath(intPaste) = mAcceptSoundPath(intCopy)        'サウンドファイルパス
        mAcceptLevelDayChange(intPaste) = mAcceptLevelDayChange(intCopy)
        mAcceptLevelDoReject(intPaste) = mAcceptLevelDoReject(intCopy)
        mAcceptAutoPrintTicket(intPaste) = mAcceptAutoPrintTicket(intCopy)
        mAcceptClearAttention(intPaste) = mAcceptClearAttention(intCopy)
        mAcceptShowMessage(intPaste) = mAcceptShowMessage(intCopy)
        mAcceptShowDayAttention(intPaste) = mAcceptShowDayAttention(intCopy)
        mAcceptVotePrintEnabled(intPaste) = mAcceptVotePrintEnabled(intCopy)
        mAcceptWideButtonEnabled(intPaste) = mAcceptWideButtonEnabled(intCopy)
        mAcceptTransMessage(intPaste) = mAcceptTransMessage(intCopy)
        mAcceptTransDate(intPaste) = mAcceptTransDate(intCopy)
        mAcceptUseBackground(intPaste) = mAcceptUseBackground(intCopy)
        mAcceptChangeViewIgnoreLevel(intPaste) = mAcceptChangeViewIgnoreLevel(intCopy)
        mAcceptUseTabFocus(intPaste) = mAcceptUseTabFocus(intCopy)
        mAcceptUseEnterFocus(intPaste) = mAcceptUseEnterFocus(intCopy)
        mAcceptShowPollingPlace(intPaste) = mAcceptShowPollingPlace(intCopy)
        mAcceptShowTownName(intPaste) = mAcceptShowTownName(intCopy)
        mAcceptAfterMsg(intPaste) = mAcceptAfterMsg(intCopy)
        mUseExcelReport(intPaste) = mUseExcelReport(intCopy)
        mXLSPrevToSave(intPaste) = mXLSPrevToSave(intCopy)
        mUseFamilyBarcode(intPaste) = mUseFamilyBarcode(intCopy)
        mUseTerminalRestriction(intPaste) = mUseTerminalRestriction(intCopy)
        mDefaultReturnCode(intPaste) = mDefaultReturnCode(intCopy)
        ' Here mSingleSignOn and mSingleSignOnID come after mDefaultReturnCode, while
        ' propertyValuesInitialize and propertyValuesRelease place them after mAcceptSoundPath.
        ' Because the lines are independent this changes nothing, but when checking that the three
        ' lists match, compare them by name rather than by position.
        mSingleSignOn(intPaste) = mSingleSignOn(intCopy)        'シングルサインオン
        mSingleSignOnID(intPaste) = mSingleSignOnID(intCopy)    'シングルサインオンID
        mAcceptUseConditionKanjisimei(intPaste) = mAcceptUseConditionKanjisimei(intCopy)
        mAcceptUnitAction(intPaste) = mAcceptUnitAction(intCopy)
        mAcceptPrintSendLabel(intPaste) = mAcceptPrintSendLabel(intCopy)
        mAcceptPrintAddressLabel(intPaste) = mAcceptPrintAddressLabel(intCopy)
        mAcceptPrintCertificateHome(intPaste) = mAcceptPrintCertificateHome(intCopy)
        mAcceptPrintSendStay(intPaste) = mAcceptPrintSendStay(intCopy)
        mAcceptPrintSendInstitution(intPaste) = mAcceptPrintSendInstitution(intCopy)
        mAcceptPrintSendPost(intPaste) = mAcceptPrintSendPost(intCopy)
        mDivideDefaultAll(intPaste) = mDivideDefaultAll(intCopy)
        mDivideDefaultDouble(intPaste) = mDivideDefaultDouble(intCopy)
        mDivideDefaultName1(intPaste) = mDivideDefaultName1(intCopy)
        mDivideDefaultName2(intPaste) = mDivideDefaultName2(intCopy)
        mAcceptReasonEnterAction(intPaste) = mAcceptReasonEnterAction(intCopy)
        mAcceptUseCountPrint(intPaste) = mAcceptUseCountPrint(intCopy)
        mPrintOathButtonBefore(intPaste) = mPrintOathButtonBefore(intCopy)
        ' If an exception were raised partway through, for instance by an array that is Nothing,
        ' the settings above that line would already be in the target slot and those below would
        ' not, so the target would hold a mix of both slots.
        mPrintOathButtonAbsent(intPaste) = mPrintOathButtonAbsent(intCopy)
        mAcceptBefAgeBefore(intPaste) = mAcceptBefAgeBefore(intCopy)
        mAcceptAftAgeAbsent(intPaste) = mAcceptAftAgeAbsent(intCopy)
        mShowPersonNumberBefore(intPaste) = mShowPersonNumberBefore(intCopy)
        mEnforceInstiTrans(intPaste) = mEnforceInstiTrans(intCopy)
        mDivRequestVersion(intPaste) = mDivRequestVersion(intCopy)
        mEtosCooperation(intPaste) = mEtosCooperation(intCopy)
        mAcceptHomeReadBarcode(intPaste) = mAcceptHomeReadBarcode(intCopy)
        mAbridListTitle(intPaste) = mAbridListTitle(intCopy)
        mAcceptPrintEnvelope(intPaste) = mAcceptPrintEnvelope(intCopy)
        mFacilitiesVoteList(intPaste) = mFacilitiesVoteList(intCopy)
        mSendInstitutionBDay(intPaste) = mSendInstitutionBDay(intCopy)
        mPrintCounter(intPaste) = mPrintCounter(intCopy)
        mSumVoterAddBefore(intPaste) = mSumVoterAddBefore(intCopy)
        mSumVoterAddAbsent(intPaste) = mSumVoterAddAbsent(intCopy)
        mAcceptExecuteUseDefault(intPaste) = mAcceptExecuteUseDefault(intCopy)
        mAcceptDateNoCheck(intPaste) = mAcceptDateNoCheck(intCopy)
        mAcceptUseVoteSum(intPaste) = mAcceptUseVoteSum(intCopy)
        mVoteNumRate(intPaste) = mVoteNumRate(intCopy)
        mZipCompress(intPaste) = mZipCompress(intCopy)
        mCustomCode(intPaste) = mCustomCode(intCopy)
        mCustomCodeUse(intPaste) = mCustomCodeUse(intCopy)
        mAcceptFamlyCodeUse(intPaste) = mAcceptFamlyCodeUse(intCopy)
        mPluralWard(intPaste) = mPluralWard(intCopy)
        mErasedCanVote(intPaste) = mErasedCanVote(intCopy)
        mTransAddVoter(intPaste) = mTransAddVoter(intCopy)
        mCounterUseBefore(intPaste) = mCounterUseBefore(intCopy)
        mCounterUseAbsent(intPaste) = mCounterUseAbsent(intCopy)
        mTransPrefAddVoter(intPaste) = mTransPrefAddVoter(intCopy)
        mAcceptExecuteDay(intPaste) = mAcceptExecuteDay(intCopy)
        mAcceptPlaceExecuteDay(intPaste) = mAcceptPlaceExecuteDay(intCopy)
        mAcceptTextExecuteDay(intPaste) = mAcceptTextExecuteDay(intCopy)
        mLoginPasswordOmit(intPaste) = mLoginPasswordOmit(intCopy)
        mErrorLogDirPath(intPaste) = mErrorLogDirPath(intCopy)
        mAcceptReissueAndVote(intPaste) = mAcceptReissueAndVote(intCopy)
        mAcceptAbsentDifferentAttr(intPaste) = mAcceptAbsentDifferentAttr(intCopy)
        mSystemNameKind(intPaste) = mSystemNameKind(intCopy)
        mDisregardAfterExecution(intPaste) = mDisregardAfterExecution(intCopy)
        mSubtractCountRetuen(intPaste) = mSubtractCountRetuen(intCopy)
        mUseReportReasonTotal(intPaste) = mUseReportReasonTotal(intCopy)
        mUseAnotherPaperRptVote(intPaste) = mUseAnotherPaperRptVote(intCopy)
        mUseQualifiedRptVote(intPaste) = mUseQualifiedRptVote(intCopy)
        mBeforeShiftAbsence(intPaste) = mBeforeShiftAbsence(intCopy)
        mRateShow(intPaste) = mRateShow(intCopy)
        mReplaceRetuenText(intPaste) = mReplaceRetuenText(intCopy)
        mReplaceRetuen(intPaste) = mReplaceRetuen(intCopy)
        mReactivationCount(intPaste) = mReactivationCount(intCopy)
        mUseReportTempVote(intPaste) = mUseReportTempVote(intCopy)
        mUseReportRevised(intPaste) = mUseReportRevised(intCopy)
        ' Last setting copied. Nothing here walks the fields automatically, so a setting added to
        ' the class gets no copy unless it has its own line in this list.
        mBarLabelRptName(intPaste) = mBarLabelRptName(intCopy)
    End Sub

    ''' <summary>
    ''' Allocates a fresh array for every setting with ReDim and no Preserve, so any array a field
    ''' held before is discarded and each slot starts at its element type's default value. Calling
    ''' it again therefore resets both slots of every setting, not just one. It has to run before
    ''' propertyValuesCopy, which indexes these arrays without checking them. It is the only routine
    ''' here that makes them usable again after propertyValuesRelease.
    ''' </summary>
    Private Sub propertyValuesInitialize()
        '各プロパティを初期化
        ReDim mPrefectureCode(1)
        ' The 1 is the upper bound, not the length: ReDim x(1) creates two elements, indices 0 and
        ' 1, which is why propertyValuesCopy accepts only those two indices.
        ReDim mPrefectureName(1)
        ReDim mLocalCode(1)
        ReDim mLocalName(1)
        ReDim mChairpersonName(1)
        ReDim mChiefName(1)
        ' Each ReDim creates a new array object. A reference to the old array held elsewhere keeps
        ' the old values and no longer sees writes made through the field.
        ReDim mPlacePersonNumber(1)
        ReDim mAcceptTextVote(1)
        ReDim mAcceptTextBook(1)
        ReDim mAcceptTextPage(1)
        ReDim mAcceptTextLine(1)
        ReDim mAcceptTextSex(1)
        ReDim mAcceptTextElect(1)
        ReDim mPaperTextName(1)
        ReDim mFontName(1)
        ReDim mPlaceAddCodeTown(1)
        ReDim mPlaceAddCodeNum1(1)
        ReDim mPlaceAddCodeNum2(1)
        ReDim mPlaceAddCodeNum3(1)
        ReDim mPlaceRelationCode(1)
        ReDim mPlaceFamilyCode(1)
        ReDim mPlacePollsCode(1)
        ReDim mCodeLenAccept(1)
        ReDim mCodeLenConstituency(1)
        ReDim mCodeLenCounting(1)
        ReDim mPlaceHomeCode(1)
        ' Every line uses the same bound, and propertyValuesCopy relies on that, since it indexes
        ' all arrays with the same two numbers. To allow more slots, raise the bound on every line
        ' here.
        ReDim mPlaceHomeCode1(1)
        ReDim mPlaceHomeCode2(1)
        ReDim mSystemData(1)
        ReDim mReplacePenaltyText(1)
        ReDim mReplacePenalty(1)
        ReDim mDefaultVoteCode(1)
        ReDim mBarcodeUseElectionID(1)
        ReDim mBarcodeCharBefore(1)
        ReDim mBarcodeCharAfter(1)
        ReDim mForMnthErsn(1)
        ReDim mAcceptTicket(1)
        ReDim mPrtDateFormat(1)
        ReDim mPrtDateFormatS(1)
        ReDim mRevision(1)
        ReDim mRelationSystemCode(1)
        ReDim mRelationHostCode(1)
        ReDim mInvalidProcess(1)
        ReDim mWayOfNoElection(1)
        ReDim mAcceptOversea(1)
        ReDim mUsePasswordZip(1)
        ReDim mBarcodeCount(1)
        ReDim mSearchElectorList(1)
        ReDim mRevisionPath(1)
        ReDim mAcceptClear(1)
        ReDim mAcceptSearchMax(1)
        ReDim mAcceptKanaText(1)
        ReDim mAcceptNeedDeputy(1)
        ReDim mAcceptNeedWitness(1)
        ReDim mAcceptHistoryCount(1)
        ReDim mAcceptSoundKind(1)
        ReDim mAcceptSoundPath(1)
        ' mSingleSignOn and mSingleSignOnID sit here after mAcceptSoundPath, the same place as in
        ' propertyValuesRelease; only propertyValuesCopy lists them elsewhere.
        ReDim mSingleSignOn(1)
        ReDim mSingleSignOnID(1)
        ReDim mAcceptLevelDayChange(1)
        ReDim mAcceptLevelDoReject(1)
        ReDim mAcceptAutoPrintTicket(1)
        ReDim mAcceptClearAttention(1)
        ReDim mAcceptShowMessage(1)
        ReDim mAcceptShowDayAttention(1)
        ReDim mAcceptVotePrintEnabled(1)
        ReDim mAcceptWideButtonEnabled(1)
        ReDim mAcceptTransMessage(1)
        ReDim mAcceptTransDate(1)
        ReDim mAcceptUseBackground(1)
        ReDim mAcceptChangeViewIgnoreLevel(1)
        ReDim mAcceptUseTabFocus(1)
        ReDim mAcceptUseEnterFocus(1)
        ReDim mAcceptShowPollingPlace(1)
        ReDim mAcceptShowTownName(1)
        ReDim mAcceptAfterMsg(1)
        ReDim mUseExcelReport(1)
        ReDim mXLSPrevToSave(1)
        ReDim mUseFamilyBarcode(1)
        ReDim mUseTerminalRestriction(1)
        ReDim mDefaultReturnCode(1)
        ReDim mAcceptUseConditionKanjisimei(1)
        ReDim mAcceptUnitAction(1)
        ReDim mAcceptPrintSendLabel(1)
        ReDim mAcceptPrintAddressLabel(1)
        ReDim mAcceptPrintCertificateHome(1)
        ReDim mAcceptPrintSendStay(1)
        ReDim mAcceptPrintSendInstitution(1)
        ReDim mAcceptPrintSendPost(1)
        ReDim mDivideDefaultAll(1)
        ReDim mDivideDefaultDouble(1)
        ReDim mDivideDefaultName1(1)
        ReDim mDivideDefaultName2(1)
        ReDim mAcceptReasonEnterAction(1)
        ReDim mAcceptUseCountPrint(1)
        ReDim mPrintOathButtonBefore(1)
        ' No element is assigned here. Right after this call every slot holds only its type's
        ' default value, such as Nothing, 0 or False, depending on the field's declared type.
        ReDim mPrintOathButtonAbsent(1)
        ReDim mAcceptBefAgeBefore(1)
        ReDim mAcceptAftAgeAbsent(1)
        ReDim mShowPersonNumberBefore(1)
        ReDim mEnforceInstiTrans(1)
        ReDim mDivRequestVersion(1)
        ReDim mEtosCooperation(1)
        ReDim mAcceptHomeReadBarcode(1)
        ReDim mAbridListTitle(1)
        ReDim mAcceptPrintEnvelope(1)
        ReDim mFacilitiesVoteList(1)
        ReDim mSendInstitutionBDay(1)
        ReDim mPrintCounter(1)
        ReDim mSumVoterAddBefore(1)
        ReDim mSumVoterAddAbsent(1)
        ReDim mAcceptExecuteUseDefault(1)
        ReDim mAcceptDateNoCheck(1)
        ReDim mAcceptUseVoteSum(1)
        ReDim mVoteNumRate(1)
        ReDim mZipCompress(1)
        ReDim mCustomCode(1)
        ReDim mCustomCodeUse(1)
        ReDim mAcceptFamlyCodeUse(1)
        ReDim mPluralWard(1)
        ReDim mErasedCanVote(1)
        ReDim mTransAddVoter(1)
        ReDim mCounterUseBefore(1)
        ReDim mCounterUseAbsent(1)
        ReDim mTransPrefAddVoter(1)
        ReDim mAcceptExecuteDay(1)
        ReDim mAcceptPlaceExecuteDay(1)
        ReDim mAcceptTextExecuteDay(1)
        ReDim mLoginPasswordOmit(1)
        ReDim mErrorLogDirPath(1)
        ReDim mAcceptReissueAndVote(1)
        ReDim mAcceptAbsentDifferentAttr(1)
        ReDim mSystemNameKind(1)
        ReDim mDisregardAfterExecution(1)
        ReDim mSubtractCountRetuen(1)
        ReDim mUseReportReasonTotal(1)
        ReDim mUseAnotherPaperRptVote(1)
        ReDim mUseQualifiedRptVote(1)
        ReDim mBeforeShiftAbsence(1)
        ReDim mRateShow(1)
        ReDim mReplaceRetuenText(1)
        ReDim mReplaceRetuen(1)
        ReDim mReactivationCount(1)
        ReDim mUseReportTempVote(1)
        ReDim mUseReportRevised(1)
        ' Last allocation. A setting left out of this list keeps whatever array it had, or stays
        ' Nothing, so propertyValuesCopy would meet it with an old size and old values or fail on
        ' it.
        ReDim mBarLabelRptName(1)
    End Sub

    ''' <summary>
    ''' Sets every setting field to Nothing, so this object no longer holds the arrays; they become
    ''' eligible for garbage collection once no other reference to them remains. After it,
    ''' propertyValuesCopy throws NullReferenceException on its first line until
    ''' propertyValuesInitialize runs again. Calling it twice does nothing more the second time.
    ''' </summary>
    Private Sub propertyValuesRelease()
        '各プロパティを削除
        mPrefectureCode = Nothing
        ' Only the field reference is cleared, not the elements; code that kept a reference to one
        ' of these arrays still sees its old values.
        mPrefectureName = Nothing
        mLocalCode = Nothing
        mLocalName = Nothing
        mChairpersonName = Nothing
        mChiefName = Nothing
        mPlacePersonNumber = Nothing
        mAcceptTextVote = Nothing
        mAcceptTextBook = Nothing
        mAcceptTextPage = Nothing
        mAcceptTextLine = Nothing
        mAcceptTextSex = Nothing
        mAcceptTextElect = Nothing
        mPaperTextName = Nothing
        mFontName = Nothing
        mPlaceAddCodeTown = Nothing
        mPlaceAddCodeNum1 = Nothing
        mPlaceAddCodeNum2 = Nothing
        mPlaceAddCodeNum3 = Nothing
        mPlaceRelationCode = Nothing
        mPlaceFamilyCode = Nothing
        mPlacePollsCode = Nothing
        mCodeLenAccept = Nothing
        mCodeLenConstituency = Nothing
        mCodeLenCounting = Nothing
        mPlaceHomeCode = Nothing
        ' Each line is a plain assignment that cannot fail, so the routine reaches every field
        ' listed, whatever state the arrays were in.
        mPlaceHomeCode1 = Nothing
        mPlaceHomeCode2 = Nothing
        mSystemData = Nothing
        mReplacePenaltyText = Nothing
        mReplacePenalty = Nothing
        mDefaultVoteCode = Nothing
        mBarcodeUseElectionID = Nothing
        mBarcodeCharBefore = Nothing
        mBarcodeCharAfter = Nothing
        mForMnthErsn = Nothing
        mAcceptTicket = Nothing
        mPrtDateFormat = Nothing
        mPrtDateFormatS = Nothing
        mRevision = Nothing
        mRelationSystemCode = Nothing
        mRelationHostCode = Nothing
        mInvalidProcess = Nothing
        mWayOfNoElection = Nothing
        mAcceptOversea = Nothing
        mUsePasswordZip = Nothing
        mBarcodeCount = Nothing
        mSearchElectorList = Nothing
        mRevisionPath = Nothing
        mAcceptClear = Nothing
        mAcceptSearchMax = Nothing
        mAcceptKanaText = Nothing
        mAcceptNeedDeputy = Nothing
        mAcceptNeedWitness = Nothing
        mAcceptHistoryCount = Nothing
        mAcceptSoundKind = Nothing
        mAcceptSoundPath = Nothing
        mSingleSignOn = Nothing
        mSingleSignOnID = Nothing
        mAcceptLevelDayChange = Nothing
        mAcceptLevelDoReject = Nothing
        mAcceptAutoPrintTicket = Nothing
        mAcceptClearAttention = Nothing
        mAcceptShowMessage = Nothing
        mAcceptShowDayAttention = Nothing
        mAcceptVotePrintEnabled = Nothing
        mAcceptWideButtonEnabled = Nothing
        mAcceptTransMessage = Nothing
        mAcceptTransDate = Nothing
        mAcceptUseBackground = Nothing
        mAcceptChangeViewIgnoreLevel = Nothing
        mAcceptUseTabFocus = Nothing
        mAcceptUseEnterFocus = Nothing
        mAcceptShowPollingPlace = Nothing
        mAcceptShowTownName = Nothing
        mAcceptAfterMsg = Nothing
        mUseExcelReport = Nothing
        mXLSPrevToSave = Nothing
        mUseFamilyBarcode = Nothing
        mUseTerminalRestriction = Nothing
        mDefaultReturnCode = Nothing
        mAcceptUseConditionKanjisimei = Nothing
        mAcceptUnitAction = Nothing
        mAcceptPrintSendLabel = Nothing
        mAcceptPrintAddressLabel = Nothing
        mAcceptPrintCertificateHome = Nothing
        ' Order is irrelevant here as well; what matters is that this list names the same fields
        ' as propertyValuesInitialize.
        mAcceptPrintSendStay = Nothing
        mAcceptPrintSendInstitution = Nothing
        mAcceptPrintSendPost = Nothing
        mDivideDefaultAll = Nothing
        mDivideDefaultDouble = Nothing
        mDivideDefaultName1 = Nothing
        mDivideDefaultName2 = Nothing
        mAcceptReasonEnterAction = Nothing
        mAcceptUseCountPrint = Nothing
        mPrintOathButtonBefore = Nothing
        mPrintOathButtonAbsent = Nothing
        mAcceptBefAgeBefore = Nothing
        mAcceptAftAgeAbsent = Nothing
        mShowPersonNumberBefore = Nothing
        mEnforceInstiTrans = Nothing
        mDivRequestVersion = Nothing
        mEtosCooperation = Nothing
        mAcceptHomeReadBarcode = Nothing
        mAbridListTitle = Nothing
        mAcceptPrintEnvelope = Nothing
        mFacilitiesVoteList = Nothing
        mSendInstitutionBDay = Nothing
        mPrintCounter = Nothing
        mSumVoterAddBefore = Nothing
        mSumVoterAddAbsent = Nothing
        mAcceptExecuteUseDefault = Nothing
        mAcceptDateNoCheck = Nothing
        mAcceptUseVoteSum = Nothing
        mVoteNumRate = Nothing
        mZipCompress = Nothing
        mCustomCode = Nothing
        mCustomCodeUse = Nothing
        mAcceptFamlyCodeUse = Nothing
        mPluralWard = Nothing
        mErasedCanVote = Nothing
        mTransAddVoter = Nothing
        mCounterUseBefore = Nothing
        mCounterUseAbsent = Nothing
        mTransPrefAddVoter = Nothing
        mAcceptExecuteDay = Nothing
        mAcceptPlaceExecuteDay = Nothing
        mAcceptTextExecuteDay = Nothing
        mLoginPasswordOmit = Nothing
        mErrorLogDirPath = Nothing
        mAcceptReissueAndVote = Nothing
        mAcceptAbsentDifferentAttr = Nothing
        mSystemNameKind = Nothing
        mDisregardAfterExecution = Nothing
        mSubtractCountRetuen = Nothing
        mUseReportReasonTotal = Nothing
        mUseAnotherPaperRptVote = Nothing
        mUseQualifiedRptVote = Nothing
        mBeforeShiftAbsence = Nothing
        mRateShow = Nothing
        mReplaceRetuenText = Nothing
        mReplaceRetuen = Nothing
        mReactivationCount = Nothing
        mUseReportTempVote = Nothing
        mUseReportRevised = Nothing
        ' Last release. A setting left out of this list would keep its array and values after the
        ' release.
        mBarLabelRptName = Nothing
    End Sub

End Class
