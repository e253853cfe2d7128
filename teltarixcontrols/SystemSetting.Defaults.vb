' Sets the SystemSetting defaults and maps several settings to and from rows of a settings table.
' Each setting is held in a two-slot array. propertyValuesSetDefault fills slot 0 with fixed
' defaults and then calls propertyValuesCopy(0, 1). Slot 1 is the value that the get and set pairs
' exchange with the table. Each get method filters a DataTable by c_id, and sometimes by c_key and
' c_skey, and overwrites slot 1 only when a row matches; each set method rebuilds that row's
' column values from slot 1 and passes an update text and an insert text built from them to
' ExecuteSql.
Option Strict Off
Imports System.Web
Imports System.Data.Common
Imports System.Runtime.InteropServices
Imports Lanmelio.PCCommon
Imports Lanmelio.PCCommon.Common


Partial Public Class SystemSetting
    Inherits SettingBasis


    '=============================================================================
    '   Common setting
    '=============================================================================
#Region "Common setting.[Do not modify]"

    ''' <summary>
    ''' Assigns only slot 0 of each array. Three of the defaults branch on mSystemBefore, so
    ''' whatever that flag holds when this runs decides them. propertyValuesCopy(0, 1) is the last
    ''' call, so every slot-0 value assigned above is already in place when it runs.
    ''' </summary>
    Private Sub propertyValuesSetDefault()
        '初期化
        mPrefectureCode(0) = String.Empty
        mPrefectureName(0) = String.Empty
        mLocalCode(0) = String.Empty
        mLocalName(0) = String.Empty
        mChairpersonName(0) = String.Empty
        mChiefName(0) = String.Empty
        mPlacePersonNumber(0) = 10
        mAcceptTextVote(0) = "投票区"
        mAcceptTextBook(0) = "簿冊"
        mAcceptTextPage(0) = "ページ"
        mAcceptTextLine(0) = "行"
        mAcceptTextSex(0) = "性別"
        mAcceptTextElect(0) = "執行ID"
        mPaperTextName(0) = String.Empty
        mFontName(0) = "ＭＳ Ｐ明朝"
        mPlaceAddCodeTown(0) = 4 ' 町名コード桁数
        mPlaceAddCodeNum1(0) = 2 ' 地番１コード桁数
        mPlaceAddCodeNum2(0) = 2 ' 地番２コード桁数
        mPlaceAddCodeNum3(0) = 0 ' 地番３コード桁数
        mPlaceRelationCode(0) = 2 ' 世帯－異動コード桁数
        mPlaceFamilyCode(0) = 11 ' 世帯－異動コード桁数
        mPlacePollsCode(0) = 3 ' 選挙人－投票区コード桁数
        mCodeLenAccept(0) = 2 '受付コード桁数
        mCodeLenConstituency(0) = 2 '選挙区コード桁数
        mCodeLenCounting(0) = 2 ' 開票区コード桁数
        mPlaceHomeCode(0) = 5 ' 住基コード
        mPlaceHomeCode1(0) = 2 ' 住基コード１
        mPlaceHomeCode2(0) = 3 ' 住基コード２
        mSystemData(0) = SystemDataKind.一般
        mReplacePenaltyText(0) = String.Empty
        mReplacePenalty(0) = False
        mDefaultVoteCode(0) = Nothing
        mBarcodeUseElectionID(0) = UseIDKind.ABSENCEUSE
        mBarcodeCharBefore(0) = String.Empty
        mBarcodeCharAfter(0) = String.Empty
        mForMnthErsn(0) = True
        mAcceptTicket(0) = False
        ' In .NET format strings, "g" is the era specifier and "yy" is the year within that era,
        ' so the printed text depends on the calendar of the culture used when formatting; the
        ' short form below keeps only month and day.
        mPrtDateFormat(0) = "gyy.MM.dd"
        mPrtDateFormatS(0) = "MM.dd"
        mForMnthErsn(0) = True
        mAcceptTicket(0) = False
        mRevision(0) = False
        mRelationSystemCode(0) = 2 ' 代理人
        mRelationHostCode(0) = 2 ' 投票立会人
        mInvalidProcess(0) = True
        mWayOfNoElection(0) = WayOfNoElectionKind.NONE
        mAcceptOversea(0) = AcceptOverseaKind.国政 ' 再在住者
        mUsePasswordZip(0) = False
        mBarcodeCount(0) = False
        mSearchElectorList(0) = True
        mRevisionPath(0) = ""
        mAcceptClear(0) = AcceptClearKind.KANA
        mAcceptSearchMax(0) = 100 '簿冊を検索する時の最大行数
        mAcceptKanaText(0) = AcceptKanaTextKind.KANAHALF
        mAcceptNeedDeputy(0) = False
        mAcceptNeedWitness(0) = False '臨時投票立会人有りオプション
        mAcceptHistoryCount(0) = 5
        mAcceptSoundKind(0) = SoundKind.NONE
        mAcceptSoundPath(0) = String.Empty
        ' Worked case: with mSystemBefore = False this default is 90, and further down
        ' mAcceptShowDayAttention(0) becomes False; with mSystemBefore = True they are 0 and True.
        If mSystemBefore Then
            mAcceptLevelDayChange(0) = 0 '基本：当日に残っている場合
        Else
            mAcceptLevelDayChange(0) = 90 '後日：要注意にする猶予期間（日）
        End If
        mAcceptLevelDoReject(0) = 0 '点灯時の制御
        mAcceptAutoPrintTicket(0) = False
        mAcceptClearAttention(0) = True
        ' Both branches assign True, so this default currently does not depend on mSystemBefore.
        If mSystemBefore Then
            mAcceptShowMessage(0) = True
        Else
            mAcceptShowMessage(0) = True
        End If

        ' This is the second setting whose default differs with mSystemBefore: True when the flag
        ' is set, False otherwise.
        If mSystemBefore Then
            mAcceptShowDayAttention(0) = True
        Else
            mAcceptShowDayAttention(0) = False
        End If
        mAcceptVotePrintEnabled(0) = VotePrintEnableKind.只今の開始時刻から90分後で印刷可のみ
        mAcceptWideButtonEnabled(0) = True
        mAcceptTransMessage(0) = True
        ' A DateTime cannot hold a null reference, and in VB assigning Nothing to a DateTime gives
        ' this same MinValue, so MinValue is the empty state for this field.
        mAcceptTransDate(0) = DateTime.MinValue
        mAcceptUseBackground(0) = True
        mAcceptChangeViewIgnoreLevel(0) = True
        mAcceptUseTabFocus(0) = False
        mAcceptUseEnterFocus(0) = True
        mAcceptShowPollingPlace(0) = True
        mAcceptShowTownName(0) = True
        mAcceptAfterMsg(0) = True
        mSingleSignOn(0) = False
        mSingleSignOnID(0) = String.Empty
        mUseExcelReport(0) = False
        mXLSPrevToSave(0) = True
        mUseFamilyBarcode(0) = False
        mUseTerminalRestriction(0) = False
        mDefaultReturnCode(0) = Nothing
        mAcceptUseConditionKanjisimei(0) = False
        mAcceptUnitAction(0) = False   '単一の選挙人を処理しないオプション

        mAcceptPrintSendLabel(0) = True
        mAcceptPrintAddressLabel(0) = True
        mAcceptPrintCertificateHome(0) = True
        mAcceptPrintSendStay(0) = True
        mAcceptPrintSendInstitution(0) = False
        mAcceptPrintSendPost(0) = True


        ''分割搬送オプション
        mDivideDefaultAll(0) = False    '分割全オプション
        mDivideDefaultDouble(0) = False '二重投票オプション
        mDivideDefaultName1(0) = "当日"  '当日セレクト
        mDivideDefaultName2(0) = "当日サブ"  '当日サブセレクト


        mAcceptReasonEnterAction(0) = False   '区分決定せずに選挙人名簿抹消を行う


        mAcceptUseCountPrint(0) = False '人数印刷

        mPrintOathButtonBefore(0) = True
        mPrintOathButtonAbsent(0) = True

        mAcceptBefAgeBefore(0) = False
        mAcceptAftAgeAbsent(0) = False

        mShowPersonNumberBefore(0) = False
        mEnforceInstiTrans(0) = False

        mDivRequestVersion(0) = "V6"

        mEtosCooperation(0) = False

        mAcceptHomeReadBarcode(0) = False

        mAbridListTitle(0) = False

        mAcceptPrintEnvelope(0) = False

        mFacilitiesVoteList(0) = True

        mSendInstitutionBDay(0) = False

        mPrintCounter(0) = False

        mSumVoterAddBefore(0) = False
        mSumVoterAddAbsent(0) = False

        mAcceptExecuteUseDefault(0) = True
        mAcceptDateNoCheck(0) = False

        mAcceptUseVoteSum(0) = True
        mVoteNumRate(0) = VoteViewKind.投票率

        mZipCompress(0) = True

        ' ▼ V5対応，(2012/07/11)再移入 ------------------------------------------------------
        mCustomCode(0) = String.Empty
        mCustomCodeUse(0) = False
        mAcceptFamlyCodeUse(0) = False
        mPluralWard(0) = False
        ' ▲ -------------------------------------------------------------------------------------
        mErasedCanVote(0) = False
        mTransAddVoter(0) = False

        ' 閲覧者カウンタ区分追加 2016/02/05
        mCounterUseBefore(0) = False    '期日前
        mCounterUseAbsent(0) = False    '不在者

        ' 閲覧者項目追加 2016/02/25
        mTransPrefAddVoter(0) = TransPrefAddVoterKind.VOTED_ADD

        mAcceptExecuteDay(0) = AcceptExecuteDayKind.NONE

        mAcceptPlaceExecuteDay(0) = 0

        mAcceptTextExecuteDay(0) = Nothing

        mLoginPasswordOmit(0) = False

        mErrorLogDirPath(0) = "log"

        mAcceptReissueAndVote(0) = False

        mAcceptAbsentDifferentAttr(0) = False

        ' Unlike the literal defaults around it, this default is read from TerminalSetting at call
        ' time, so it follows that value rather than a constant.
        mSystemNameKind(0) = TerminalSetting.SystemNameKindConfig

        mDisregardAfterExecution(0) = False

        mSubtractCountRetuen(0) = 1  ' 台帳消込減算数

        mUseReportReasonTotal(0) = False

        mUseAnotherPaperRptVote(0) = UseAnotherPaperRptVoteKind.AP_USE_1_2_3  ' 別紙様式５

        mUseQualifiedRptVote(0) = False

        mBeforeShiftAbsence(0) = True

        mRateShow(0) = RateShowKind.NONE

        mReplaceRetuenText(0) = "受付可"

        mReplaceRetuen(0) = False

        ' This default also comes from TerminalSetting, from its ReactivationCountKind enumeration
        ' rather than from an enum of this class.
        mReactivationCount(0) = TerminalSetting.ReactivationCountKind.NO_lIMIT  ' 復活可能回数

        mUseReportTempVote(0) = True
        mUseReportRevised(0) = False


        mBarLabelRptName(0) = "rpt_label70"  ' バーコードラベル帳票

        ' Must stay last. Any slot-0 default assigned after this call would not be in place when
        ' propertyValuesCopy(0, 1) runs.
        Me.propertyValuesCopy(0, 1)

    End Sub

#End Region

    '=============================================================================
    '   Public common setting
    '=============================================================================
#Region "Public common setting.[Do not modify]"


#End Region


    '=============================================================================
    '   Table data setting
    '=============================================================================
#Region "Table data setting."

#Region "Funciton for setting class data."

    ''' <summary>
    ''' Reads both prefecture values from one c_id '17' row: the code from c_wk and the name from
    ''' c_data, each trimmed. Only the first row that Select returns is used, so any other rows with
    ''' that c_id are ignored. With no match, slot 1 keeps its value; that value is also passed to
    ''' GetString as its second argument.
    ''' </summary>
    Private Sub getPrefecture(ByRef tblSencom As DataTable)
        Dim rowsColumn() As DataRow
        Dim whereColumn As String = "[c_id]='17'"
        rowsColumn = tblSencom.Select(whereColumn)
        If (rowsColumn.Length > 0) Then
            mPrefectureCode(1) = GetString(rowsColumn(0)("c_wk"), mPrefectureCode(1)).Trim
            mPrefectureName(1) = GetString(rowsColumn(0)("c_data"), mPrefectureName(1)).Trim
        End If
        rowsColumn = Nothing
    End Sub

    ''' <summary>
    ''' Writes slot 1 back as a row with c_id '17', c_key '1' and c_skey '0', with the name in
    ''' c_data and the code in c_wk, which are the columns getPrefecture reads. The update text is
    ''' scoped by c_id alone, the same filter the getter uses. The commands and retry count go to
    ''' ExecuteSql unchanged, and its Boolean is returned as is.
    ''' </summary>
    Private Function setPrefecture(ByRef strComputerName As String, ByRef dbCommand() As System.Data.Common.DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim result As Boolean
        Dim whereColumn As String = "[c_id]='17'"
        Dim col() As String = New String() {"c_id", "c_key", "c_skey", "c_data", "c_wk"}
        ' val pairs by index with col, so both arrays must keep the same length and order. Key
        ' values are written as ready-quoted SQL literals, and stored values go through
        ' GetSqlStringValue.
        Dim val() As String = New String() {"'17'", "'1'", "'0'", GetSqlStringValue(mPrefectureName(1)), GetSqlStringValue(mPrefectureCode(1))}
        result = ExecuteSql(dbCommand, intRetryCount, _
                          GetSqlTextForUpdateS(col, val, whereColumn), _
                          GetSqlTextForInsertS(col, val), _
                          Nothing)
        col = Nothing
        val = Nothing
        Return result
    End Function

    ''' <summary>
    ''' Same layout as getPrefecture, using c_id '18': the code comes from c_wk and the name from
    ''' c_data, both trimmed, and only the first matching row is used.
    ''' </summary>
    Private Sub getLocal(ByRef tblSencom As DataTable)
        Dim rowsColumn() As DataRow
        Dim whereColumn As String = "[c_id]='18'"
        rowsColumn = tblSencom.Select(whereColumn)
        If (rowsColumn.Length > 0) Then
            mLocalCode(1) = GetString(rowsColumn(0)("c_wk"), mLocalCode(1)).Trim
            mLocalName(1) = GetString(rowsColumn(0)("c_data"), mLocalName(1)).Trim
        End If
        rowsColumn = Nothing
    End Sub

    ''' <summary>
    ''' Mirror of setPrefecture for c_id '18'. The name goes to c_data and the code to c_wk, so
    ''' getLocal reads the pair back from the same columns.
    ''' </summary>
    Private Function setLocal(ByRef strComputerName As String, ByRef dbCommand() As System.Data.Common.DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim result As Boolean
        Dim whereColumn As String = "[c_id]='18'"
        Dim col() As String = New String() {"c_id", "c_key", "c_skey", "c_data", "c_wk"}
        Dim val() As String = New String() {"'18'", "'1'", "'0'", GetSqlStringValue(mLocalName(1)), GetSqlStringValue(mLocalCode(1))}
        result = ExecuteSql(dbCommand, intRetryCount, _
                          GetSqlTextForUpdateS(col, val, whereColumn), _
                          GetSqlTextForInsertS(col, val), _
                          Nothing)
        col = Nothing
        val = Nothing
        Return result
    End Function

    ''' <summary>
    ''' Uses a narrower filter than the prefecture and local getters, requiring c_key '1' and c_skey
    ''' '1'. Only c_data is read, and it is trimmed. With no match, slot 1 is left unchanged.
    ''' </summary>
    Private Sub getChairpersonName(ByRef tblSencom As DataTable)
        Dim rowsColumn() As DataRow
        Dim whereColumn As String = "[c_id]='19' AND [c_key]='1' AND [c_skey]='1'"
        rowsColumn = tblSencom.Select(whereColumn)
        If (rowsColumn.Length > 0) Then
            mChairpersonName(1) = GetString(rowsColumn(0)("c_data"), mChairpersonName(1)).Trim
        End If
        rowsColumn = Nothing
    End Sub

    ''' <summary>
    ''' Writes c_key '1' and c_skey '1', the same keys getChairpersonName filters on, so a row saved
    ''' here is found again by that getter. There is no c_wk column in this row.
    ''' </summary>
    Private Function setChairpersonName(ByRef strComputerName As String, ByRef dbCommand() As System.Data.Common.DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim result As Boolean
        Dim whereColumn As String = "[c_id]='19' AND [c_key]='1' AND [c_skey]='1'"
        Dim col() As String = New String() {"c_id", "c_key", "c_skey", "c_data"}
        Dim val() As String = New String() {"'19'", "'1'", "'1'", GetSqlStringValue(mChairpersonName(1))}
        result = ExecuteSql(dbCommand, intRetryCount, _
                          GetSqlTextForUpdateS(col, val, whereColumn), _
                          GetSqlTextForInsertS(col, val), _
                          Nothing)
        col = Nothing
        val = Nothing
        Return result
    End Function

    ''' <summary>
    ''' Same scheme as getChairpersonName, but with c_id '20'.
    ''' </summary>
    Private Sub getChiefName(ByRef tblSencom As DataTable)
        Dim rowsColumn() As DataRow
        Dim whereColumn As String = "[c_id]='20' AND [c_key]='1' AND [c_skey]='1'"
        rowsColumn = tblSencom.Select(whereColumn)
        If (rowsColumn.Length > 0) Then
            mChiefName(1) = GetString(rowsColumn(0)("c_data"), mChiefName(1)).Trim
        End If
        rowsColumn = Nothing
    End Sub

    ''' <summary>
    ''' Same scheme as setChairpersonName, with c_id '20' and the same '1'/'1' keys that
    ''' getChairpersonName also filters on.
    ''' </summary>
    Private Function setChiefName(ByRef strComputerName As String, ByRef dbCommand() As System.Data.Common.DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim result As Boolean
        Dim whereColumn As String = "[c_id]='20' AND [c_key]='1' AND [c_skey]='1'"
        Dim col() As String = New String() {"c_id", "c_key", "c_skey", "c_data"}
        Dim val() As String = New String() {"'20'", "'1'", "'1'", GetSqlStringValue(mChiefName(1))}
        result = ExecuteSql(dbCommand, intRetryCount, _
                          GetSqlTextForUpdateS(col, val, whereColumn), _
                          GetSqlTextForInsertS(col, val), _
                          Nothing)
        col = Nothing
        val = Nothing
        Return result
    End Function

    '項目サイズの追加文言を更新
    '投票区のKEY 0 は標準テキストの追加文言を表す
    Private Sub getAcceptTextVote(ByRef tblSencom As DataTable)
        Dim rowsColumn() As DataRow
        Dim whereColumn As String = "[c_id]='80' AND [c_key]='4'"
        rowsColumn = tblSencom.Select(whereColumn)
        ' Unlike the name getters, this one does not Trim, and the comparison with "0" is exact,
        ' so " 0" stays as text. Round trip: setAcceptTextVote stores '0' when slot 1 is Nothing
        ' or "", and this getter turns that back into Nothing, so an empty string saved there is
        ' read back as Nothing.
        If (rowsColumn.Length > 0) Then
            mAcceptTextVote(1) = GetString(rowsColumn(0)("c_data"), mAcceptTextVote(1))
            If (mAcceptTextVote(1) IsNot Nothing) Then
                If (mAcceptTextVote(1).Equals("0")) Then
                    mAcceptTextVote(1) = Nothing '追加文言なし
                End If
            End If

        End If
        rowsColumn = Nothing
    End Sub

    ''' <summary>
    ''' c_data starts as the literal '0' and is replaced only when slot 1 has text. val.Length - 1
    ''' is the c_data position because c_data is last in col. Example: Nothing or "" is stored as
    ''' '0', while "abc" is stored as GetSqlStringValue("abc"). c_skey is always '0', and the filter
    ''' does not test it.
    ''' </summary>
    Private Function setAcceptTextVote(ByRef strComputerName As String, ByRef dbCommand() As System.Data.Common.DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim result As Boolean
        Dim whereColumn As String = "[c_id]='80' AND [c_key]='4'"
        Dim col() As String = New String() {"c_id", "c_key", "c_skey", "c_data"}
        Dim val() As String = New String() {"'80'", "'4'", "'0'", "'0'"}
        If (Not String.IsNullOrEmpty(mAcceptTextVote(1))) Then
            val(val.Length - 1) = GetSqlStringValue(mAcceptTextVote(1))
        End If
        result = ExecuteSql(dbCommand, intRetryCount, _
                          GetSqlTextForUpdateS(col, val, whereColumn), _
                          GetSqlTextForInsertS(col, val), _
                          Nothing)
        col = Nothing
        val = Nothing
        Return result
    End Function

    '項目サイズの追加文言を更新
    '簿冊のKEY 0 は標準テキストの追加文言を表す
    Private Sub getAcceptTextBook(ByRef tblSencom As DataTable)
        Dim rowsColumn() As DataRow
        Dim whereColumn As String = "[c_id]='80' AND [c_key]='5'"
        rowsColumn = tblSencom.Select(whereColumn)
        ' Same "0"-means-Nothing scheme as the vote text, but under c_key '5'. The value is not
        ' trimmed.
        If (rowsColumn.Length > 0) Then
            mAcceptTextBook(1) = GetString(rowsColumn(0)("c_data"), mAcceptTextBook(1))
            If (mAcceptTextBook(1) IsNot Nothing) Then
                If (mAcceptTextBook(1).Equals("0")) Then
                    mAcceptTextBook(1) = Nothing '追加文言なし
                End If
            End If

        End If
        rowsColumn = Nothing
    End Sub

    ''' <summary>
    ''' Same as setAcceptTextVote, but with c_key '5': an empty or missing book text is stored as
    ''' '0', which getAcceptTextBook reads back as Nothing.
    ''' </summary>
    Private Function setAcceptTextBook(ByRef strComputerName As String, ByRef dbCommand() As System.Data.Common.DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim result As Boolean
        Dim whereColumn As String = "[c_id]='80' AND [c_key]='5'"
        Dim col() As String = New String() {"c_id", "c_key", "c_skey", "c_data"}
        Dim val() As String = New String() {"'80'", "'5'", "'0'", "'0'"}
        If (Not String.IsNullOrEmpty(mAcceptTextBook(1))) Then
            val(val.Length - 1) = GetSqlStringValue(mAcceptTextBook(1))
        End If
        result = ExecuteSql(dbCommand, intRetryCount, _
                          GetSqlTextForUpdateS(col, val, whereColumn), _
                          GetSqlTextForInsertS(col, val), _
                          Nothing)
        col = Nothing
        val = Nothing
        Return result
    End Function

    '項目サイズの追加文言を更新
    '頁のKEY 0 は標準テキストの追加文言を表す
    Private Sub getAcceptTextPage(ByRef tblSencom As DataTable)
        Dim rowsColumn() As DataRow
        Dim whereColumn As String = "[c_id]='80' AND [c_key]='6'"
        rowsColumn = tblSencom.Select(whereColumn)
        ' Same scheme under c_key '6'. Only an exact "0" is cleared to Nothing.
        If (rowsColumn.Length > 0) Then
            mAcceptTextPage(1) = GetString(rowsColumn(0)("c_data"), mAcceptTextPage(1))
            If (mAcceptTextPage(1) IsNot Nothing) Then
                If (mAcceptTextPage(1).Equals("0")) Then
                    mAcceptTextPage(1) = Nothing '追加文言なし
                End If
            End If

        End If
        rowsColumn = Nothing
    End Sub

    ''' <summary>
    ''' Writes c_key '6'. The c_data default of '0' stands when mAcceptTextPage(1) is Nothing or
    ''' empty.
    ''' </summary>
    Private Function setAcceptTextPage(ByRef strComputerName As String, ByRef dbCommand() As System.Data.Common.DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim result As Boolean
        Dim whereColumn As String = "[c_id]='80' AND [c_key]='6'"
        Dim col() As String = New String() {"c_id", "c_key", "c_skey", "c_data"}
        Dim val() As String = New String() {"'80'", "'6'", "'0'", "'0'"}
        If (Not String.IsNullOrEmpty(mAcceptTextPage(1))) Then
            val(val.Length - 1) = GetSqlStringValue(mAcceptTextPage(1))
        End If
        result = ExecuteSql(dbCommand, intRetryCount, _
                          GetSqlTextForUpdateS(col, val, whereColumn), _
                          GetSqlTextForInsertS(col, val), _
                          Nothing)
        col = Nothing
        val = Nothing
        Return result
    End Function

    '項目サイズの追加文言を更新
    '行のKEY 0 は標準テキストの追加文言を表す
    Private Sub getAcceptTextLine(ByRef tblSencom As DataTable)
        Dim rowsColumn() As DataRow
        Dim whereColumn As String = "[c_id]='80' AND [c_key]='7'"
        rowsColumn = tblSencom.Select(whereColumn)
        ' Same scheme under c_key '7'. The value is not trimmed.
        If (rowsColumn.Length > 0) Then
            mAcceptTextLine(1) = GetString(rowsColumn(0)("c_data"), mAcceptTextLine(1))
            If (mAcceptTextLine(1) IsNot Nothing) Then
                If (mAcceptTextLine(1).Equals("0")) Then
                    mAcceptTextLine(1) = Nothing '追加文言なし
                End If
            End If

        End If
        rowsColumn = Nothing
    End Sub

    ''' <summary>
    ''' Writes c_key '7', storing '0' when mAcceptTextLine(1) is Nothing or empty so that the getter
    ''' reads it back as Nothing.
    ''' </summary>
    Private Function setAcceptTextLine(ByRef strComputerName As String, ByRef dbCommand() As System.Data.Common.DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim result As Boolean
        Dim whereColumn As String = "[c_id]='80' AND [c_key]='7'"
        Dim col() As String = New String() {"c_id", "c_key", "c_skey", "c_data"}
        Dim val() As String = New String() {"'80'", "'7'", "'0'", "'0'"}
        If (Not String.IsNullOrEmpty(mAcceptTextLine(1))) Then
            val(val.Length - 1) = GetSqlStringValue(mAcceptTextLine(1))
        End If
        result = ExecuteSql(dbCommand, intRetryCount, _
                          GetSqlTextForUpdateS(col, val, whereColumn), _
                          GetSqlTextForInsertS(col, val), _
                          Nothing)
        col = Nothing
        val = Nothing
        Return result
    End Function

    '項目サイズの追加文言を更新
    '性別のKEY 0 は標準テキストの追加文言を表す
    Private Sub getAcceptTextSex(ByRef tblSencom As DataTable)
        Dim rowsColumn() As DataRow
        Dim whereColumn As String = "[c_id]='80' AND [c_key]='8'"
        rowsColumn = tblSencom.Select(whereColumn)
        ' Same scheme under c_key '8'. Only an exact "0" is cleared to Nothing.
        If (rowsColumn.Length > 0) Then
            mAcceptTextSex(1) = GetString(rowsColumn(0)("c_data"), mAcceptTextSex(1))
            If (mAcceptTextSex(1) IsNot Nothing) Then
                If (mAcceptTextSex(1).Equals("0")) Then
                    mAcceptTextSex(1) = Nothing '追加文言なし
                End If
            End If

        End If
        rowsColumn = Nothing
    End Sub

    ''' <summary>
    ''' Writes c_key '8', with c_data falling back to '0' when mAcceptTextSex(1) has no text.
    ''' </summary>
    Private Function setAcceptTextSex(ByRef strComputerName As String, ByRef dbCommand() As System.Data.Common.DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim result As Boolean
        Dim whereColumn As String = "[c_id]='80' AND [c_key]='8'"
        Dim col() As String = New String() {"c_id", "c_key", "c_skey", "c_data"}
        Dim val() As String = New String() {"'80'", "'8'", "'0'", "'0'"}
        If (Not String.IsNullOrEmpty(mAcceptTextSex(1))) Then
            val(val.Length - 1) = GetSqlStringValue(mAcceptTextSex(1))
        End If
        result = ExecuteSql(dbCommand, intRetryCount, _
                          GetSqlTextForUpdateS(col, val, whereColumn), _
                          GetSqlTextForInsertS(col, val), _
                          Nothing)
        col = Nothing
        val = Nothing
        Return result
    End Function

    '項目サイズの追加文言を更新
    '執行IDのKEY 0 は標準テキストの追加文言を表す
    Private Sub getAcceptTextElect(ByRef tblSencom As DataTable)
        Dim rowsColumn() As DataRow
        Dim whereColumn As String = "[c_id]='80' AND [c_key]='9'"
        rowsColumn = tblSencom.Select(whereColumn)
        ' Same scheme under c_key '9', the last of the text keys handled here. The value is not
        ' trimmed.
        If (rowsColumn.Length > 0) Then
            mAcceptTextElect(1) = GetString(rowsColumn(0)("c_data"), mAcceptTextElect(1))
            If (mAcceptTextElect(1) IsNot Nothing) Then
                If (mAcceptTextElect(1).Equals("0")) Then
                    mAcceptTextElect(1) = Nothing '追加文言なし
                End If
            End If

        End If
        rowsColumn = Nothing
    End Sub

    ''' <summary>
    ''' Writes c_key '9'. An empty or missing mAcceptTextElect(1) is stored as '0', and
    ''' getAcceptTextElect turns it back into Nothing.
    ''' </summary>
    Private Function setAcceptTextElect(ByRef strComputerName As String, ByRef dbCommand() As System.Data.Common.DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim result As Boolean
        Dim whereColumn As String = "[c_id]='80' AND [c_key]='9'"
        Dim col() As String = New String() {"c_id", "c_key", "c_skey", "c_data"}
        Dim val() As String = New String() {"'80'", "'9'", "'0'", "'0'"}
        If (Not String.IsNullOrEmpty(mAcceptTextElect(1))) Then
            val(val.Length - 1) = GetSqlStringValue(mAcceptTextElect(1))
        End If
        result = ExecuteSql(dbCommand, intRetryCount, _
                          GetSqlTextForUpdateS(col, val, whereColumn), _
                          GetSqlTextForInsertS(col, val), _
                          Nothing)
        col = Nothing
        val = Nothing
        Return result
    End Function

    ''' <summary>
    ''' Filters on c_id '94' alone and takes c_data from the first matching row without trimming it,
    ''' so any surrounding spaces are kept. With no match, slot 1 is unchanged.
    ''' </summary>
    Private Sub getPaperTextName(ByRef tblSencom As DataTable)
        Dim rowsColumn() As DataRow
        Dim whereColumn As String = "[c_id]='94'"
        rowsColumn = tblSencom.Select(whereColumn)
        If (rowsColumn.Length > 0) Then
            mPaperTextName(1) = GetString(rowsColumn(0)("c_data"), mPaperTextName(1))
        End If
        rowsColumn = Nothing
    End Sub

    ''' <summary>
    ''' Writes c_key as the two-character '01', unlike the '1' used by the other rows. The filter
    ''' ignores c_key, so getPaperTextName still finds this row, and the update text covers every
    ''' row with c_id '94'.
    ''' </summary>
    Private Function setPaperTextName(ByRef strComputerName As String, ByRef dbCommand() As System.Data.Common.DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim result As Boolean
        Dim whereColumn As String = "[c_id]='94'"
        Dim col() As String = New String() {"c_id", "c_key", "c_skey", "c_data"}
        Dim val() As String = New String() {"'94'", "'01'", "'0'", GetSqlStringValue(mPaperTextName(1))}
        result = ExecuteSql(dbCommand, intRetryCount, _
                          GetSqlTextForUpdateS(col, val, whereColumn), _
                          GetSqlTextForInsertS(col, val), _
                          Nothing)
        col = Nothing
        val = Nothing
        Return result
    End Function

    ''' <summary>
    ''' Requires both c_id '9B' and c_key '03', and reads c_data from the first matching row without
    ''' trimming. If no row matches, mFontName(1) keeps its current value.
    ''' </summary>
    Private Sub getFontName(ByRef tblSencom As DataTable)
        Dim rowsColumn() As DataRow
        Dim whereColumn As String = "[c_id]='9B' AND [c_key]='03'"
        rowsColumn = tblSencom.Select(whereColumn)
        If (rowsColumn.Length > 0) Then
            mFontName(1) = GetString(rowsColumn(0)("c_data"), mFontName(1))
        End If
        rowsColumn = Nothing
    End Sub

#End Region

#End Region


End Class
