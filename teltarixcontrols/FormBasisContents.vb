'********************************************************************************
' フォームの基本クラス（データ用）
'********************************************************************************
Imports System.Data.Common
Imports System.Drawing
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Public Class FormBasisContents
    Inherits FormBasis

    'バーコード出力機能導入時追加（ここから）
    Public BARCODE_ELECTION_ID_FORMAT As String = String.Empty
    'バーコード出力機能導入時追加（ここまで）

#Region "■定数定義領域"

    ''' <summary>カナ氏名検索で並び順を付加するか</summary>
    Private Const IS_SEARCH_KANA_ORDER_BY_NUMBER As Boolean = True
    ''' <summary>画面番号（メッセージ使用範囲）</summary>
    Private INDEXメッセージ設定使用範囲() As Integer = New Integer() {100, 500}
    ''' <summary>画面番号（メッセージ使用番号）</summary>
    Private INDEXメッセージ設定使用番号() As Integer = New Integer() {800}

#End Region

#Region "■変数定義領域"

    ''' <summary>表示中の選挙人台帳データ参照</summary>
    Public VoterDataRow As DataRow = Nothing

    ''' <summary>APの画面番号</summary>
    Private mIndex As Integer = Integer.MinValue

    '<summary>バーコードは不規則か</summary>
    Public IrregularBarcode As Boolean

    '<summary>バーコードのケタ数</summary>
    Public DigitNumBarcode As Integer

    '<summary>バーコード項目</summary>
    Public Mstバーコード項目() As BarcodeItemKind
    '<summary>バーコード書式</summary>
    Public Mstバーコード書式() As String
    '<summary>入力チェックを行うか</summary>
    Public Mstバーコード項目使用可否() As Boolean
    '<summary>バーコード設計マスタの名簿区分</summary>
    Public Mstバーコード名簿区分() As CodeItemInteger

    ''' <summary>メッセージ設定済みか</summary>
    Private mIsMessageCreated As Boolean = False
    '<summary>メッセージ使用終了時に破棄するか</summary>
    Private mIsMessageDispose As Boolean = True

#End Region

#Region "■定数定義領域"

    ''' <summary>
    ''' Kept two below Integer.MaxValue so GetSearchPersonSql can add one to any limit returned by
    ''' GetSearchPersonMax without overflowing Integer.
    ''' </summary>
    Private SEARCH_MAX_LIMIT As Integer = Integer.MaxValue - 2

#End Region

    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        ' BarcodeCount sets how wide the election-ID segment is: "00" means two characters and "0"
        ' means one. Barcode code below uses only this string's Length and its role as a number
        ' format. GetMasterDataBarcode adds that Length to DigitNumBarcode when IDs are always
        ' present, so the value set here must be in place before the master is loaded.
        If AppGlobal.System.BarcodeCount Then
            BARCODE_ELECTION_ID_FORMAT = "00"
        Else
            BARCODE_ELECTION_ID_FORMAT = "0"
        End If
    End Sub

    ''' <summary>
    ''' APの画面番号
    ''' </summary>
    ''' <value>APの画面番号</value>
    ''' <returns>APの画面番号</returns>
    ''' <remarks></remarks>
    Public Property Index() As Integer
        Get
            Return mIndex
        End Get
        Set(ByVal value As Integer)
            ' Must be set before OnLoad runs, since OnLoad reads mIndex to decide on message data;
            ' the default Integer.MinValue matches no range or listed number.
            mIndex = value
        End Set
    End Property

    ''' <summary>メッセージ設定済みか</summary>
    ''' <remarks></remarks>
    Public ReadOnly Property IsMessageCreated() As Boolean
        Get
            ' Only OnLoad sets this, so it stays False until a page loads with a qualifying Index.
            Return mIsMessageCreated
        End Get
    End Property

    ''' <summary>メッセージ使用終了時に破棄するか</summary>
    ''' <remarks></remarks>
    Public WriteOnly Property IsMessageDispose() As Boolean
        Set(ByVal value As Boolean)
            mIsMessageDispose = value
        End Set
    End Property

    ''' <summary>
    ''' 　フォームロード後イベント
    ''' </summary>
    ''' <param name="e">The <see cref="EventArgs" /> instance containing the event data.</param>
    ''' <history>
    ''' 　2011/01/19 メッセージロジック追加対応
    ''' </history>
    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)

        ' The range is half-open. With {100, 500}, Index 100 and 499 qualify and 500 does not.
        ' When the range fails, the explicit list is searched, so Index 800 also qualifies.
        Dim isMsgDef As Boolean = (mIndex >= INDEXメッセージ設定使用範囲(0)) And (mIndex < INDEXメッセージ設定使用範囲(1))
        If isMsgDef = False Then
            For index As Integer = 0 To INDEXメッセージ設定使用番号.Length - 1
                If mIndex = INDEXメッセージ設定使用番号(index) Then
                    isMsgDef = True
                    Exit For
                End If
            Next
        End If
        ' AppGlobal.Msg.CreateData runs once per load for qualifying screens, and the flag records
        ' that it ran.
        If isMsgDef = True Then
            AppGlobal.Msg.CreateData()
            mIsMessageCreated = True
        End If
    End Sub

    ''' <summary>
    ''' SQL作成（重複を省く）
    ''' </summary>
    ''' <param name="strNowOrder">現在のORDER文字列</param>
    ''' <param name="strAddOrder">追加するのORDER文字列</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Function AddSqlOrderString(ByRef strNowOrder As String, ByRef strAddOrder As String) As String
        ' An empty addition returns the current order unchanged, and an empty current order
        ' returns the addition as given, so neither case produces a stray comma.
        If String.IsNullOrEmpty(strAddOrder) = True Then
            Return strNowOrder
        End If
        If String.IsNullOrEmpty(strNowOrder) = True Then
            Return strAddOrder
        End If

        Dim strFrontOrder As String = strNowOrder
        '([口]ASC)と[口]ASCのときを考慮する
        Dim strOrderBkAdd() As String = strAddOrder.Split(CChar(","))
        ' This is a second split of the addition, not of strNowOrder. It holds normalized column
        ' names for matching, while strOrderBkAdd keeps the original text that is appended.
        Dim strOrderBkNow() As String = strAddOrder.Split(CChar(","))
        For intCntSql As Integer = 0 To strOrderBkAdd.Length - 1
            ' Normalization upper-cases each piece and strips ASC/DESC, whether written straight
            ' after "]" or after a space. So "d.[名簿区分]ASC" and "d.[名簿区分] DESC" both become
            ' "D.[名簿区分]".
            strOrderBkNow(intCntSql) = strOrderBkNow(intCntSql).ToUpper()
            strOrderBkNow(intCntSql) = strOrderBkNow(intCntSql).Replace("]ASC", "]")
            strOrderBkNow(intCntSql) = strOrderBkNow(intCntSql).Replace(" ASC", String.Empty)
            strOrderBkNow(intCntSql) = strOrderBkNow(intCntSql).Replace("]DESC", "]")
            strOrderBkNow(intCntSql) = strOrderBkNow(intCntSql).Replace(" DESC", String.Empty)
            strOrderBkNow(intCntSql) = strOrderBkNow(intCntSql).Trim
        Next
        Dim pStrFront As String = strFrontOrder.ToUpper()
        Dim intCntNow As Integer
        Dim strNowAdd As String = String.Empty
        For intCntAdd As Integer = 0 To strOrderBkAdd.Length - 1
            ' Presence is a plain substring test on the upper-cased current order, so a column
            ' already there counts whatever its direction. Example: current
            ' "d.[投票区コード]ASC,d.[個人番号]ASC" plus "d.[個人番号]ASC,d.[名簿区分]ASC" gives
            ' "d.[投票区コード]ASC,d.[個人番号]ASC,d.[名簿区分]ASC".
            intCntNow = pStrFront.IndexOf(strOrderBkNow(intCntAdd))
            If intCntNow < 0 Then
                If strNowAdd.Length > 0 Then
                    ' Missing columns are joined in the addition's order, keeping their original
                    ' spelling and direction.
                    strNowAdd += "," + strOrderBkAdd(intCntAdd)
                Else
                    strNowAdd = strOrderBkAdd(intCntAdd)
                End If
            End If
        Next

        If strNowAdd.Length > 0 Then
            Return strNowOrder & "," & strNowAdd
        Else
            Return strNowOrder
        End If
    End Function

    ''' <summary>
    ''' バーコードによる検索判定処理（投票区コード、名簿区分不使用）
    ''' </summary>
    ''' <param name="txtBarcode">バーコード入力項目</param>
    ''' <param name="strSqlWhere">検索条件</param>
    ''' <param name="strSqlOrder">並び順</param>
    ''' <returns>チェック結果－OK:True NG:False</returns>
    ''' <remarks>要素を省略可能にする(オーバーロード)MSDN記事ID 1015242より</remarks>
    Protected Function CheckBarcodeSearch(ByRef txtBarcode As TextBox, _
                                          ByRef strSqlWhere As String, _
                                          ByRef strSqlOrder As String) As Boolean
        ' Fills the election-ID slot with Integer.MinValue. The full overload overwrites it, but
        ' callers of this overload never see the result.
        Return CheckBarcodeSearch(txtBarcode, strSqlWhere, strSqlOrder, Integer.MinValue)
    End Function

    Protected Function CheckBarcodeSearch(ByRef txtBarcode As TextBox, _
                                          ByRef strSqlWhere As String, _
                                          ByRef strSqlOrder As String, _
                                          ByRef intElectionID As Integer) As Boolean
        ' With bolAbsence False, the ABSENCEUSE setting never reads an election ID, so only the
        ' ALWAYS setting yields one through this overload.
        Return CheckBarcodeSearch(txtBarcode, False, strSqlWhere, strSqlOrder, intElectionID)
    End Function

    ''' <summary>
    ''' バーコードによる検索判定処理
    ''' </summary>
    ''' <param name="txtBarcode">バーコード入力項目</param>
    ''' <param name="bolAbsence">期日前投票所モードか</param>
    ''' <param name="strSqlWhere">検索条件</param>
    ''' <param name="strSqlOrder">並び順</param>
    ''' <param name="intElectionID">選挙主キー</param>
    ''' <returns>チェック結果－OK:True NG:False</returns>
    ''' <remarks></remarks>
    Protected Function CheckBarcodeSearch(ByRef txtBarcode As TextBox, _
                                          ByRef bolAbsence As Boolean, _
                                          ByRef strSqlWhere As String, _
                                          ByRef strSqlOrder As String, _
                                          ByRef intElectionID As Integer) As Boolean
        ' On a False result, strSqlWhere and strSqlOrder keep what the caller passed.
        ' intElectionID is reset to Integer.MinValue only once the barcode passes the length
        ' check.
        Dim strBarcode As String = txtBarcode.Text.Trim()

        'バーコード出力機能導入時追加（ここから）
        If (AppGlobal.System.BarcodeCharBefore.Length > 0) Or (AppGlobal.System.BarcodeCharAfter.Length > 0) Then
            Dim pBarcodeCharBefore As String = AppGlobal.System.BarcodeCharBefore
            Dim pBarcodeCharAfter As String = AppGlobal.System.BarcodeCharAfter
            Dim pLenBarcodeCharBefore As Integer = pBarcodeCharBefore.Length
            Dim pLenBarcodeCharAfter As Integer = pBarcodeCharAfter.Length
            ' Input shorter than both markers together skips stripping, which also keeps the
            ' Substring calls within range.
            If strBarcode.Length >= (pLenBarcodeCharBefore + pLenBarcodeCharAfter) Then
                If (pLenBarcodeCharBefore > 0) And (pLenBarcodeCharAfter > 0) Then
                    If strBarcode.Substring(0, pLenBarcodeCharBefore).Equals(pBarcodeCharBefore) AndAlso _
                       strBarcode.Substring(strBarcode.Length - pLenBarcodeCharAfter, pLenBarcodeCharAfter).Equals(pBarcodeCharAfter) Then
                        strBarcode = strBarcode.Substring(pLenBarcodeCharBefore, strBarcode.Length - (pLenBarcodeCharBefore + pLenBarcodeCharAfter))
                    End If
                End If
                If (pLenBarcodeCharBefore > 0) And (pLenBarcodeCharAfter <= 0) Then
                    If strBarcode.Substring(0, pLenBarcodeCharBefore).Equals(pBarcodeCharBefore) Then
                        strBarcode = strBarcode.Substring(pLenBarcodeCharBefore, strBarcode.Length - pLenBarcodeCharBefore)
                    End If
                End If
                If (pLenBarcodeCharBefore <= 0) And (pLenBarcodeCharAfter > 0) Then
                    If strBarcode.Substring(strBarcode.Length - pLenBarcodeCharAfter, pLenBarcodeCharAfter).Equals(pBarcodeCharAfter) Then
                        strBarcode = strBarcode.Substring(0, strBarcode.Length - pLenBarcodeCharAfter)
                    End If
                End If
            End If
        End If
        'バーコード出力機能導入時追加（ここまで）

        Dim intBarcodeDigitNum As Integer = DigitNumBarcode
        ' DigitNumBarcode comes from GetMasterDataBarcode and already includes the election-ID
        ' width under ALWAYS. Shorter input fails before any SQL is built.
        If strBarcode.Length < intBarcodeDigitNum Then
            Return False
        End If

        Dim bolHasElectionID As Boolean = False

        ' ALWAYS means every barcode ends in an election ID. ABSENCEUSE reads an ID only in
        ' absence mode, and only when the barcode holds at least DigitNumBarcode plus the ID
        ' width. Any other setting never reads an ID.
        Select Case AppGlobal.System.BarcodeUseElectionID
            Case UseIDKind.ALWAYS
                bolHasElectionID = True
            Case UseIDKind.ABSENCEUSE
                If bolAbsence = True Then
                    If strBarcode.Length >= intBarcodeDigitNum + BARCODE_ELECTION_ID_FORMAT.Length Then
                        bolHasElectionID = bolAbsence
                    End If
                End If
        End Select

        ' Extra trailing characters are dropped. Example: DigitNumBarcode 11, width 2, ABSENCEUSE
        ' in absence mode, 15 characters in: the first 13 are kept. Without an ID, the first 11
        ' are kept.
        If strBarcode.Length > intBarcodeDigitNum Then
            If AppGlobal.System.BarcodeUseElectionID = UseIDKind.ABSENCEUSE And bolHasElectionID Then
                strBarcode = strBarcode.Substring(0, intBarcodeDigitNum + BARCODE_ELECTION_ID_FORMAT.Length)
            Else
                strBarcode = strBarcode.Substring(0, intBarcodeDigitNum)
            End If
        End If

        Dim bolResult As Boolean

        bolResult = False
        Dim pstrElectionID As String = String.Empty

        If bolHasElectionID = True Then
            ' The ID is the last BARCODE_ELECTION_ID_FORMAT.Length characters. Cutting it off
            ' leaves the item digits, which the segment loop reads from the left.
            pstrElectionID = strBarcode.Substring(strBarcode.Length - Me.BARCODE_ELECTION_ID_FORMAT.Length, Me.BARCODE_ELECTION_ID_FORMAT.Length)
            strBarcode = strBarcode.Substring(0, strBarcode.Length - Me.BARCODE_ELECTION_ID_FORMAT.Length)
        End If

        Dim pstrSearchKana As String = String.Empty

        ' An irregular barcode is matched as a whole string against d.[バーコード]. That condition is
        ' held apart in pstrSearchKana and later ORed with the segment conditions rather than
        ' ANDed.
        If Me.IrregularBarcode = True Then
            bolResult = GetNumberSearchSql(BarcodeItemKind.IRREGULAR, strBarcode, pstrSearchKana)
        End If

        Dim strSearchSqlBase As String = String.Empty
        Dim bolIsKbn As Boolean = False
        Dim intStartLen As Integer = 0
        ' Each used, non-irregular master item takes the next run of characters, as wide as its
        ' format string, in the master order set by GetMasterDataBarcode. Conditions build up in
        ' strSearchSqlBase joined by AND. The first item that fails validation stops the loop with
        ' bolResult False. Unused items consume no characters.
        For intCnt As Integer = 0 To Mstバーコード項目.Length - 1
            If Mstバーコード項目使用可否(intCnt) = True Then
                If Mstバーコード項目(intCnt) <> BarcodeItemKind.IRREGULAR Then
                    Dim pstrNumber As String = strBarcode.Substring(intStartLen, Mstバーコード書式(intCnt).Length)

                    ' The segment is compared with each entry's Text (a padded code or a host
                    ' code) and replaced by the internal Code. Example: Text "09" for Code 9 turns
                    ' segment "09" into "9". A segment that matches no entry is passed on as read.
                    If Mstバーコード項目(intCnt) = BarcodeItemKind.名簿区分 Then
                        For intCntKbn As Integer = 0 To Mstバーコード名簿区分.Length - 1
                            If pstrNumber.Equals(Mstバーコード名簿区分(intCntKbn).Text) = True Then
                                pstrNumber = Mstバーコード名簿区分(intCntKbn).Code.ToString
                                Exit For
                            End If
                        Next
                        bolIsKbn = True
                    End If

                    ' This overwrites the irregular result, so when segment items exist the
                    ' outcome follows the last segment processed.
                    bolResult = GetNumberSearchSql(Mstバーコード項目(intCnt), pstrNumber, strSearchSqlBase)

                    If bolResult = False Then
                        Exit For
                    Else
                        intStartLen += Mstバーコード書式(intCnt).Length
                    End If

                End If
            End If
        Next

        ' Defaults to Integer.MinValue, and is replaced only when an ID was read and parses as an
        ' integer.
        intElectionID = Integer.MinValue
        If bolResult = True Then
            If bolHasElectionID = True Then
                If AppGlobal.Format.TryParseInteger(pstrElectionID, intElectionID) = False Then
                    intElectionID = Integer.MinValue
                End If
            End If
        End If

        '選挙IDによる名簿区分の差替
        If bolResult = True Then
            If bolHasElectionID = True Then
                ' When the barcode carried no 名簿区分 segment, the election record supplies one. Its
                ' ListCode is formatted with the ID width and added as another AND condition. An
                ' unknown election adds nothing and leaves the result True.
                If bolIsKbn = False Then
                    Dim oElectionData As ElectionData = AppGlobal.Election.GetElectionData(intElectionID)
                    If oElectionData IsNot Nothing Then
                        bolResult = GetNumberSearchSql(BarcodeItemKind.名簿区分, AppGlobal.Format.ToStringNumber(CInt(oElectionData.ListCode), BARCODE_ELECTION_ID_FORMAT), strSearchSqlBase)
                        oElectionData = Nothing

                    End If
                End If
            End If
        End If

        If bolResult = True Then

            ' If both parts exist the result is "((segments)OR(irregular))". If only the irregular
            ' part exists it stands alone; otherwise the segment conditions are used. The order is
            ' always reset to poll code, book, page and line.
            If pstrSearchKana.Length > 0 Then
                If strSearchSqlBase.Length > 0 Then
                    strSqlWhere = "((" + strSearchSqlBase + ")OR(" + pstrSearchKana + "))"
                Else
                    strSqlWhere = pstrSearchKana
                End If
            Else
                strSqlWhere = strSearchSqlBase
            End If

            strSqlOrder = "d.[投票区コード]ASC,d.[簿冊番号]ASC,d.[頁番号]ASC,d.[行番号]ASC"
        End If

        Return bolResult

    End Function

    ''' <summary>
    ''' フリガナによる検索判定処理
    ''' </summary>
    ''' <param name="frmOwner">親フォーム</param>
    ''' <param name="txtNameKana">フリガナ入力項目</param>
    ''' <param name="txtBirthday">生年月日入力項目</param>
    ''' <param name="txtNameKanji">漢字氏名 入力項目</param>
    ''' <param name="txtGender">名簿番号 入力項目</param>
    ''' <param name="strSqlWhere">検索条件</param>
    ''' <param name="strSqlOrder">並び順</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ''' 
    Protected Function CheckKanaSearch(ByRef frmOwner As FormBasisAcceptBase, _
                                       ByRef txtNameKana As TextBox, _
                                       ByRef txtBirthday As TextBox, _
                                       ByRef txtNameKanji As TextBox, _
                                       ByRef txtGender As TextBox, _
                                       ByRef strSqlWhere As String, _
                                       ByRef strSqlOrder As String) As Boolean

        Dim strSearchKana As String
        Dim strMsg As String
        Dim intSearchKana As Integer
        Dim dayBirthday As Date
        Dim strTermDate As String

        Dim strNameKanji As String
        Dim intSearchKanji As Integer

        Dim pstrSqlWhere As String
        Dim pstrSqlOrder As String

        ' The method works on copies, so the caller's strings change only on the final success
        ' path. Both early False returns leave them untouched.
        pstrSqlWhere = strSqlWhere
        pstrSqlOrder = strSqlOrder

        'カナのみの検索
        '文字列を半角カナ化し、タブを消す
        strSearchKana = StrConv(txtNameKana.Text, VbStrConv.Narrow Or VbStrConv.Katakana, 0).Replace(vbTab, String.Empty).Trim
        ' intSearchKana records where "?" markers were: -1 for both ends, 1 for a leading "?", and
        ' 0 for a trailing "?" or none. The markers are stripped and the mode goes to
        ' GetSqlOutWild.
        intSearchKana = 0
        If strSearchKana.Length > 0 Then
            If strSearchKana.Chars(0) = "?"c And strSearchKana.Chars(strSearchKana.Length - 1) = "?"c Then
                ' A lone "?" or "??" has no name text, so the kana condition is dropped entirely
                ' instead of searching an empty pattern.
                If strSearchKana.Length > 2 Then
                    intSearchKana = -1
                    strSearchKana = strSearchKana.Substring(1, strSearchKana.Length - 2)
                Else
                    strSearchKana = String.Empty
                End If
            ElseIf strSearchKana.Chars(0) = "?"c Then
                If strSearchKana.Length > 1 Then
                    intSearchKana = 1
                    strSearchKana = strSearchKana.Substring(1, strSearchKana.Length - 1)
                Else
                    strSearchKana = String.Empty
                End If
            ElseIf strSearchKana.Chars(strSearchKana.Length - 1) = "?"c Then
                If strSearchKana.Length > 1 Then
                    intSearchKana = 0
                    strSearchKana = strSearchKana.Substring(0, strSearchKana.Length - 1)
                Else
                    strSearchKana = String.Empty
                End If
            End If
        End If

        strNameKanji = String.Empty
        intSearchKanji = 0
        ' The kanji box is optional; passing Nothing builds no kanji condition. Its "?" handling
        ' mirrors the kana rules, but without width or katakana conversion.
        If txtNameKanji IsNot Nothing Then
            strNameKanji = txtNameKanji.Text.Replace(vbTab, String.Empty).Trim()
            If strNameKanji.Length > 0 Then
                If strNameKanji.Chars(0) = "?"c And strNameKanji.Chars(strNameKanji.Length - 1) = "?"c Then
                    If strNameKanji.Length > 2 Then
                        intSearchKanji = -1
                        strNameKanji = strNameKanji.Substring(1, strNameKanji.Length - 2)
                    Else
                        strNameKanji = String.Empty
                    End If
                ElseIf strNameKanji.Chars(0) = "?"c Then
                    If strNameKanji.Length > 1 Then
                        intSearchKanji = 1
                        strNameKanji = strNameKanji.Substring(1, strNameKanji.Length - 1)
                    Else
                        strNameKanji = String.Empty
                    End If
                ElseIf strNameKanji.Chars(strNameKanji.Length - 1) = "?"c Then
                    If strNameKanji.Length > 1 Then
                        intSearchKanji = 0
                        strNameKanji = strNameKanji.Substring(0, strNameKanji.Length - 1)
                    Else
                        strNameKanji = String.Empty
                    End If
                End If
            End If
        End If

        'フリガナ・生年月日確認
        '文字列取得
        strTermDate = txtBirthday.Text.Trim

        ' When all three inputs are empty, the method returns True with the caller's strings
        ' unchanged. The gender box alone does not trigger any condition.
        If strSearchKana.Length < 1 And strTermDate.Length < 1 And strNameKanji.Length < 1 Then
            'フリガナ・生年月日未入力（表示しない）
            Return True
        Else
            '日付チェック
            dayBirthday = Date.MinValue
            ' The birthday must parse only when something was typed. An empty box leaves
            ' dayBirthday at Date.MinValue, which later means no birthday condition.
            If strTermDate.Length > 0 AndAlso _
               AppGlobal.Format.TryParseDate(strTermDate, dayBirthday) = False Then
                '生年月日入力不正
                AppGlobal.Msg.Show((frmOwner), MessageID.SEARCHINF日付不正, "生年月日")
                ' Queues client script that puts focus on the birthday box after the alert.
                AppGlobal.Msg.mMsgScript = AppGlobal.Msg.SetAcceptAlertScript(String.Empty, AppGlobal.Msg.mMsgScript, "$('#txtBirthday').focus();")
                Return False
            End If

            ''氏名での検索条件追加
            Dim strFieldWhere As String = String.Empty
            '名簿番号チェック
            If txtGender IsNot Nothing Then
                ' IsInputValid fills strFieldWhere by reference. A non-empty result later becomes
                ' the d.[性別] condition.
                If frmOwner.IsInputValid(strFieldWhere, txtGender.Text.Trim) = False Then
                    '名簿番号入力不正
                    AppGlobal.Msg.Show(frmOwner, MessageID.SEARCHINF名簿番号入力不正)
                    AppGlobal.Msg.mMsgScript = AppGlobal.Msg.SetAcceptAlertScript(String.Empty, AppGlobal.Msg.mMsgScript, "$('#txtGender').focus();")
                    Return False
                End If
            End If

            If strSearchKana.Length > 0 Then
                ' The constant is True, so a kana condition is always built when kana text exists.
                If IS_SEARCH_KANA_ORDER_BY_NUMBER = True Then
                    ' WHERE and ORDER grow together: once WHERE has content, ORDER has some too.
                    ' So a comma goes on ORDER each time AND goes on WHERE.
                    If pstrSqlWhere.Length > 0 Then
                        pstrSqlWhere += " AND "
                        pstrSqlOrder += ","
                    End If
                    pstrSqlWhere += "d.[カナ氏名] LIKE " & GetSqlOutWild(strSearchKana, intSearchKana)
                    ' The first name condition seeds ORDER with the register position columns. The
                    ' seed ends in a comma so the name column follows directly.
                    If pstrSqlOrder.Length = 0 Then
                        pstrSqlOrder += "d.[投票区コード]ASC,d.[簿冊番号]ASC,d.[頁番号]ASC,d.[行番号]ASC,"
                    End If
                    pstrSqlOrder += "d.[カナ氏名]ASC"
                End If
            End If

            If strNameKanji.Length > 0 Then
                If pstrSqlWhere.Length > 0 Then
                    pstrSqlWhere += " AND "
                    pstrSqlOrder += ","
                End If
                pstrSqlWhere += "d.[漢字氏名] LIKE " & GetSqlOutWild(strNameKanji, intSearchKanji)
                If pstrSqlOrder.Length = 0 Then
                    pstrSqlOrder += "d.[投票区コード]ASC,d.[簿冊番号]ASC,d.[頁番号]ASC,d.[行番号]ASC,"
                End If
                pstrSqlOrder += "d.[漢字氏名]ASC"
            End If

            ' Date.MinValue stands for no birthday. GetSqlBirthdayWild receives both the parsed
            ' date and the raw text. When birthday is the only condition, ORDER starts with
            ' d.[生年月日], without position columns.
            If dayBirthday <> Date.MinValue Then
                If pstrSqlWhere.Length > 0 Then
                    pstrSqlWhere += " AND "
                    pstrSqlOrder += ","
                End If
                pstrSqlWhere += GetSqlBirthdayWild("d.[生年月日]", dayBirthday, strTermDate)
                '生年月日フィールドをORDER BY句に追加
                pstrSqlOrder += "d.[生年月日]ASC"
            End If

            If strFieldWhere.Length > 0 Then
                If pstrSqlWhere.Length > 0 Then
                    pstrSqlWhere += " AND "
                    pstrSqlOrder += ","
                End If
                pstrSqlWhere += "d.[性別]=" + strFieldWhere
                '性別フィールドをORDER BY句に追加
                pstrSqlOrder += "d.[性別]ASC"
            End If

            ' Example: kana "ﾀﾅｶ?" with the other inputs empty gives WHERE "d.[カナ氏名] LIKE " plus
            ' GetSqlOutWild's pattern. ORDER becomes the four position columns followed by
            ' d.[カナ氏名]ASC.
            strSqlWhere = pstrSqlWhere
            strSqlOrder = pstrSqlOrder

            Return True

        End If
    End Function

    ''' <summary>
    ''' バーコード設計マスタを破棄
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub DisposeMasterDataBarcode()
        Dim intCntItem As Integer
        Dim intCntFormat As Integer
        Dim intCntKbn As Integer

        ' Clears the item, format and 名簿区分 arrays but leaves the usage-flag array in place.
        ' CheckBarcodeSearch indexes these arrays, so it must not run again until
        ' GetMasterDataBarcode has refilled them.
        If Mstバーコード項目 IsNot Nothing Then
            For intCntItem = 0 To Mstバーコード項目.Length - 1
                Mstバーコード項目(intCntItem) = BarcodeItemKind.投票区コード
            Next
            Mstバーコード項目 = Nothing
        End If

        If Mstバーコード書式 IsNot Nothing Then
            For intCntFormat = 0 To Mstバーコード書式.Length - 1
                Mstバーコード書式(intCntFormat) = Nothing
            Next
            Mstバーコード書式 = Nothing
        End If

        If Mstバーコード名簿区分 IsNot Nothing Then
            For intCntKbn = 0 To Mstバーコード名簿区分.Length - 1
                Mstバーコード名簿区分(intCntKbn) = Nothing
            Next
            Mstバーコード名簿区分 = Nothing
        End If
    End Sub

    Protected Function GetSearchPersonMax() As Integer
        Return GetSearchPersonMax(True)
    End Function
    Protected Function GetSearchPersonMax(ByRef bolUseLimit As Boolean) As Integer
        ' False skips the configured limit and returns the hard ceiling.
        If bolUseLimit = False Then
            Return SEARCH_MAX_LIMIT
        Else
            Dim intRet As Integer = AppGlobal.System.AcceptSearchMax
            ' Negative or too-large settings fall back to SEARCH_MAX_LIMIT, so the result lies
            ' between 0 and Integer.MaxValue - 2. Example: AcceptSearchMax -1 gives the ceiling;
            ' 200 gives 200.
            If intRet < 0 Or intRet > SEARCH_MAX_LIMIT Then
                Return SEARCH_MAX_LIMIT
            Else
                Return intRet
            End If
        End If
    End Function

    Protected Function GetSearchPersonSql(ByRef intMax As Integer, ByRef strSqlWhere As String, ByRef strSqlOrder As String) As String
        ' TOP asks for one row more than intMax, so a caller can tell that more than intMax rows
        ' matched.
        Dim strSql As String = "SELECT TOP " & (intMax + 1).ToString & " d.*"
        ' Lookup columns come from left joins, so voters whose codes are missing from a master
        ' still appear, with Null names.
        strSql += ",m0.[CodeI]AS[執行日ID],m1.[c_data]AS[国籍区分T],m2.[c_data]AS[町丁目T],m3.[c_data]AS[続柄T]"
        strSql += ",m4.[c_data]AS[選挙人属性T],m5.[c_data]AS[修正理由T],m6.[c_data]AS[名簿区分T]"
        If AppGlobal.System.AcceptShowTownName Then
            strSql += ",m7.[項目１],m7.[項目２],m7.[項目３],m7.[項目４],m7.[項目５],m7.[項目６],m7.[項目７],m7.[項目８],m7.[項目９],m7.[項目１０]"
        End If
        strSql += " FROM"
        ' Every join but the outermost is wrapped in parentheses, the nested form Jet requires.
        ' Six openers close after m0 through m5, and the optional extra opener closes before the
        ' m7 join, so the count stays balanced.
        If AppGlobal.System.AcceptShowTownName Then
            strSql += " ("
        End If
        strSql += "(((((([選挙人台帳] d LEFT OUTER JOIN [執行日IDマスタ] m0 ON d.[執行日]=m0.[DataD]"
        strSql += ")LEFT OUTER JOIN [国籍区分マスタ] m1 ON d.[国籍区分]=m1.[c_key]"
        ' The town master key is the first PlaceAddCodeTown characters of the address code.
        strSql += ")LEFT OUTER JOIN [町丁目マスタ] m2 ON LEFT(d.[住所コード]," & AppGlobal.System.PlaceAddCodeTown.ToString & ")=m2.[c_key]"
        strSql += ")LEFT OUTER JOIN [続柄コードマスタ] m3 ON d.[続柄コード]=m3.[c_key]"
        strSql += ")LEFT OUTER JOIN [選挙人属性マスタ] m4 ON d.[選挙人属性]=m4.[c_key]"
        strSql += ")LEFT OUTER JOIN [修正理由マスタ] m5 ON d.[修正理由]=m5.[c_key]"
        strSql += ")LEFT OUTER JOIN [名簿区分マスタ] m6 ON d.[名簿区分]=m6.[c_key]"
        If AppGlobal.System.AcceptShowTownName Then
            ' Supplementary rows are matched on person, list kind and election date together.
            strSql += ")LEFT OUTER JOIN [選挙人台帳付帯情報] m7 ON d.[個人番号]=m7.[個人番号] AND d.[名簿区分]=m7.[名簿区分] AND d.[執行日]=m7.[執行日]"
        End If
        ' The list-kind restriction always comes first. strSqlWhere is then appended after AND, so
        ' the caller must supply a non-empty condition.
        strSql += " WHERE " & GetSearchPersonSqlListRestrict()
        If AppGlobal.Terminal.ModeKind = TerminalModeKind.SPECIFIC Then
            strSql += " AND d.[投票区コード]=" & GetSqlStringValue(AppGlobal.Terminal.PollsCode)
        End If
        strSql += " AND " & strSqlWhere & " ORDER BY "
        ' Person, list kind and date are appended as tie-breakers unless the caller's order
        ' already names them.
        strSql += Me.AddSqlOrderString(strSqlOrder, "d.[個人番号]ASC,d.[名簿区分]ASC,d.[執行日]ASC")
        strSql += ";"
        Return strSql
    End Function

    Private Function GetSearchPersonSqlListRestrict() As String
        Return GetSearchSqlListRestrict("d.[名簿区分]")
    End Function

    ''' <summary>
    ''' Example: for 一般 with "d.[名簿区分]" the result is "(d.[名簿区分] IN('0','9'))", and 農業委員会 gives
    ''' "(d.[名簿区分]='1')". These are the same codes GetMasterDataBarcode assigns for each system
    ''' kind.
    ''' </summary>
    Protected Function GetSearchSqlListRestrict(ByRef strField As String) As String
        Dim strSql As String = "("
        If strField IsNot Nothing Then
            strSql += strField
        End If
        Select Case AppGlobal.System.SystemData
            Case SystemDataKind.一般
                strSql += " IN('" & 0 & "','" & 9 & "')"
            Case SystemDataKind.農業委員会
                strSql += "='" & 1 & "'"
            Case SystemDataKind.海区
                strSql += "='" & 2 & "'"
            Case SystemDataKind.財産区
                strSql += "='" & 3 & "'"
            Case SystemDataKind.土地改良区
                strSql += "='" & 4 & "'"
        End Select
        strSql += ")"
        Return strSql
    End Function

    ''' <summary>
    ''' バーコード設計マスタを取得
    ''' </summary>
    ''' <returns>取得成否－成功:True 失敗:False</returns>
    ''' <remarks></remarks>
    Protected Function GetMasterDataBarcode() As Boolean
        ' Without a database object nothing is loaded, and the barcode arrays keep their previous
        ' contents.
        If AppGlobal.DB Is Nothing Then
            Return False
        End If

        Dim errExceptionDialog As MessageDialogErrorException = Nothing
        Dim strSql As String = String.Empty

        Dim oDtST As DataTable = Nothing

        Dim intCnt As Integer
        Dim intCntKbnH As Integer
        Dim intCntKbnI As Integer
        Dim intPadLen As Integer
        Dim intKbnH As Integer

        If errExceptionDialog Is Nothing Then

            'バーコード設計マスタ取得
            strSql = "SELECT [CodeI]AS[項目],[DataS]AS[書式],[DataI]AS[設定順] FROM [バーコード設計マスタ] ORDER BY [DataI]ASC,[CodeI]ASC;"

            ' Rows arrive in 設定順 order, which fixes the left-to-right segment order used by
            ' CheckBarcodeSearch. A Null 設定順 marks an item as unused, and IrregularBarcode follows
            ' the usage flag of the IRREGULAR row.
            Try
                'データセットの取得
                oDtST = AppGlobal.DB.GetDataTable(strSql)

                '不規則バーコードの存在するかをチェックする
                IrregularBarcode = False

                '空の場合
                If oDtST.Rows.Count > 0 Then

                    'ターゲットデータ数分ループ
                    ReDim Mstバーコード項目(oDtST.Rows.Count - 1)
                    ReDim Mstバーコード書式(oDtST.Rows.Count - 1)
                    ReDim Mstバーコード項目使用可否(oDtST.Rows.Count - 1)
                    For intCnt = 0 To oDtST.Rows.Count - 1
                        Try
                            'バーコード項目をセットする
                            Mstバーコード項目(intCnt) = CType(GetInteger(oDtST.Rows(intCnt)("項目")), BarcodeItemKind)
                            Mstバーコード書式(intCnt) = GetString(oDtST.Rows(intCnt)("書式"))
                            'バーコード書式を設定するか
                            Mstバーコード項目使用可否(intCnt) = Not IsDBNull(oDtST.Rows(intCnt)("設定順"))
                        Catch ex As Exception
                            ' A row that fails conversion keeps its slot as NONE and unused, so
                            ' the three arrays stay index-aligned.
                            Mstバーコード項目(intCnt) = BarcodeItemKind.NONE
                            Mstバーコード書式(intCnt) = String.Empty
                            Mstバーコード項目使用可否(intCnt) = False
                        End Try
                        ' If several rows are IRREGULAR, the last one read decides.
                        If Mstバーコード項目(intCnt) = BarcodeItemKind.IRREGULAR Then
                            IrregularBarcode = Mstバーコード項目使用可否(intCnt)
                        End If
                    Next
                Else

                    '取得データ０件の場合
                    ReDim Mstバーコード項目(-1)
                    ReDim Mstバーコード書式(-1)
                    ReDim Mstバーコード項目使用可否(-1)

                End If
                strSql = String.Empty

            Catch exWarning As MessageDialogErrorException
                '警告
                errExceptionDialog = exWarning
            Catch ex As Exception
                ' Any other failure is wrapped as ExceptionDbSelect. Later steps check
                ' errExceptionDialog and are skipped when it is set.
                errExceptionDialog = New ExceptionDbSelect(ex.Message, ex)
            Finally
                If oDtST IsNot Nothing Then
                    oDtST.Dispose()
                    oDtST = Nothing
                End If
            End Try

        End If

        If errExceptionDialog Is Nothing Then
            '名簿区分の範囲を設定する

            intPadLen = 1
            ' The 名簿区分 item's format length sets the padding width, or 1 when there is no such
            ' item. Example: format "00" gives Code 9 the Text "09".
            For intCnt = 0 To Mstバーコード項目.Length - 1
                If Mstバーコード項目(intCnt) = BarcodeItemKind.名簿区分 Then
                    intPadLen = Mstバーコード書式(intCnt).Length
                    Exit For
                End If
            Next

            ' The system kind decides which list codes exist: a single code for the special kinds,
            ' and 0 and 9 otherwise. This matches GetSearchSqlListRestrict.
            Select Case AppGlobal.System.SystemData
                Case SystemDataKind.農業委員会
                    ReDim Mstバーコード名簿区分(0)
                    Mstバーコード名簿区分(0) = New CodeItemInteger
                    Mstバーコード名簿区分(0).Code = 1
                Case SystemDataKind.海区
                    ReDim Mstバーコード名簿区分(0)
                    Mstバーコード名簿区分(0) = New CodeItemInteger
                    Mstバーコード名簿区分(0).Code = 2
                Case SystemDataKind.財産区
                    ReDim Mstバーコード名簿区分(0)
                    Mstバーコード名簿区分(0) = New CodeItemInteger
                    Mstバーコード名簿区分(0).Code = 3
                Case SystemDataKind.土地改良区
                    ReDim Mstバーコード名簿区分(0)
                    Mstバーコード名簿区分(0) = New CodeItemInteger
                    Mstバーコード名簿区分(0).Code = 4
                Case Else
                    ReDim Mstバーコード名簿区分(1)
                    Mstバーコード名簿区分(0) = New CodeItemInteger
                    Mstバーコード名簿区分(0).Code = 0
                    Mstバーコード名簿区分(1) = New CodeItemInteger
                    Mstバーコード名簿区分(1).Code = 9
            End Select
            For intCnt = 0 To Mstバーコード名簿区分.Length - 1
                Mstバーコード名簿区分(intCnt).Text = Mstバーコード名簿区分(intCnt).Code.ToString.PadLeft(intPadLen, "0"c)
            Next

            'ホスト変換名簿区分マスタ取得
            strSql = "SELECT [CodeS]AS[内部コード],[DataS]AS[ホストコード] FROM [ホスト変換名簿区分マスタ] WHERE "
            ' Limits the host conversion query to the internal codes just set, for example
            ' "[CodeS] IN ('0','9')".
            If Mstバーコード名簿区分.Length > 0 Then
                strSql += "[CodeS] IN ("
                For intCnt = 0 To Mstバーコード名簿区分.Length - 1
                    If intCnt > 0 Then
                        strSql += ",'" & Mstバーコード名簿区分(intCnt).Code & "'"
                    Else
                        strSql += "'" & Mstバーコード名簿区分(intCnt).Code & "'"
                    End If
                Next
                strSql += ")"
            Else
                strSql += "[CodeS]='" & Mstバーコード名簿区分(0).Code & "'"
            End If
            strSql += " ORDER BY [CodeS]ASC;"

            Try
                'データセットの取得
                oDtST = AppGlobal.DB.GetDataTable(strSql)

                '空でない場合
                If oDtST.Rows.Count > 0 Then

                    ' A host code replaces the default padded Text of its internal code, so
                    ' barcodes printed with host codes map back to internal codes in
                    ' CheckBarcodeSearch. Rows for other codes are ignored.
                    For intCnt = 0 To oDtST.Rows.Count - 1
                        intKbnH = GetInteger(oDtST.Rows(intCnt)("内部コード"))
                        For intCntKbnI = 0 To Mstバーコード名簿区分.Length - 1
                            If intKbnH = Mstバーコード名簿区分(intCntKbnI).Code Then
                                Mstバーコード名簿区分(intCntKbnI).Text = GetString(oDtST.Rows(intCnt)("ホストコード")).Trim.PadLeft(intPadLen, "0"c)
                                Exit For
                            End If
                        Next
                    Next
                End If
                strSql = String.Empty

            Catch exWarning As MessageDialogErrorException
                '警告
                errExceptionDialog = exWarning
            Catch ex As Exception
                errExceptionDialog = New ExceptionDbSelect(ex.Message, ex)
            Finally
                If oDtST IsNot Nothing Then
                    oDtST.Dispose()
                    oDtST = Nothing
                End If
            End Try

        End If

        'ケタ数の設定
        DigitNumBarcode = 11
        ' Width is 11 when loading failed or the master is empty. Otherwise it is the sum of used
        ' items' format lengths, except that a used IRREGULAR item sets it to its own format
        ' length and stops the sum. Example: used formats "000", "0000", "0000" give 11.
        If errExceptionDialog Is Nothing Then
            If Mstバーコード項目.Length > 0 Then
                Dim bolNotUseAllNum As Boolean = False
                DigitNumBarcode = 0
                For intCnt = 0 To Mstバーコード書式.Length - 1
                    If Mstバーコード項目使用可否(intCnt) = True Then
                        Select Case Mstバーコード項目(intCnt)
                            Case BarcodeItemKind.NONE
                                Continue For
                            Case BarcodeItemKind.IRREGULAR
                                bolNotUseAllNum = True
                                DigitNumBarcode = Mstバーコード書式(intCnt).Length
                                Exit For
                            Case Else
                                DigitNumBarcode += Mstバーコード書式(intCnt).Length
                        End Select
                    End If
                Next
            End If
        End If
        ' The election-ID width is added under ALWAYS even after a failed load.
        If AppGlobal.System.BarcodeUseElectionID = UseIDKind.ALWAYS Then
            DigitNumBarcode += BARCODE_ELECTION_ID_FORMAT.Length
        End If

        ' The error box appears only while the database connection exists. In either case the item
        ' arrays are emptied, so barcode searches find no segments, and False is returned.
        If errExceptionDialog IsNot Nothing Then
            If AppGlobal.DB.IsCreated = True Then
                ShowErrorBox(AppGlobal.User, "マスターデータの取得中にエラーが発生しました。", errExceptionDialog, strSql)
            End If
            ReDim Mstバーコード項目(-1)
            ReDim Mstバーコード書式(-1)
            ReDim Mstバーコード項目使用可否(-1)
            IrregularBarcode = False
            Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' Appends one condition to strSql with AND. On validation failure, strSql is left unchanged
    ''' and False is returned, so earlier conditions survive. A Nothing strSql counts as empty.
    ''' </summary>
    Protected Function GetNumberSearchSql(ByRef enmKind As BarcodeItemKind, ByRef strCode As String, ByRef strSql As String) As Boolean

        Dim bolResult As Boolean = True
        Dim strSqlWhere As String = strSql
        Dim strEquals As String

        If strSqlWhere Is Nothing Then strSqlWhere = String.Empty
        If strSqlWhere.Length > 0 Then
            strSqlWhere += " AND "
        End If

        Dim pStrCode As String
        Dim pStrMonth As String
        Dim pStrGengo As String
        Dim pIntNumber As Long

        Select Case enmKind
            Case BarcodeItemKind.IRREGULAR
                ' Single quotes are doubled inside the quoted value.
                strSqlWhere += "d.[バーコード]='" + strCode.Replace("'", "''") + "'"
            Case BarcodeItemKind.投票区コード
                pStrCode = strCode
                ' Short poll codes are zero-padded to PlacePollsCode. Example: "12" with width 3
                ' becomes "012". Longer codes pass as read.
                If pStrCode.Length < AppGlobal.System.PlacePollsCode Then
                    pStrCode = pStrCode.PadLeft(AppGlobal.System.PlacePollsCode, "0"c)
                End If
                strSqlWhere += "d.[投票区コード]='" + pStrCode.Replace("'", "''") + "'"
            Case BarcodeItemKind.執行日西暦
                ' Date items succeed only when getDaySearchSql returns a non-empty condition.
                pStrMonth = getDaySearchSql(True, strCode, "d.[執行日]")
                bolResult = String.IsNullOrEmpty(pStrMonth) = False
                If bolResult = True Then
                    strSqlWhere += pStrMonth
                End If
            Case BarcodeItemKind.執行日和暦
                pStrGengo = getDaySearchSql(False, strCode, "d.[執行日]")
                bolResult = String.IsNullOrEmpty(pStrGengo) = False
                If bolResult = True Then
                    strSqlWhere += pStrGengo
                End If
            Case Else
                pIntNumber = Long.MinValue
                ' All remaining kinds must parse as Long, so text such as "12A" fails the whole
                ' barcode. Parsing drops leading zeros, so "0007" yields "d.[頁番号]=7".
                bolResult = AppGlobal.Format.TryParseLong(strCode, pIntNumber)
                If bolResult = True Then
                    Select Case enmKind
                        Case BarcodeItemKind.簿冊番号
                            strSqlWhere += "d.[簿冊番号]=" + pIntNumber.ToString
                        Case BarcodeItemKind.頁番号
                            strSqlWhere += "d.[頁番号]=" + pIntNumber.ToString
                        Case BarcodeItemKind.行番号
                            strSqlWhere += "d.[行番号]=" + pIntNumber.ToString
                        Case BarcodeItemKind.性別コード
                            strSqlWhere += "d.[性別]=" + pIntNumber.ToString
                        Case BarcodeItemKind.執行日ID
                            ' Compares against the m0 alias, so this condition relies on the m0
                            ' join in GetSearchPersonSql.
                            strSqlWhere += "m0.[CodeI]=" + pIntNumber.ToString
                        Case BarcodeItemKind.個人番号
                            strSqlWhere += "d.[個人番号]=" + pIntNumber.ToString
                        Case BarcodeItemKind.名簿区分
                            ' 名簿区分 is compared as text after the numeric round trip, so "09"
                            ' becomes '9'.
                            strSqlWhere += "d.[名簿区分]='" + pIntNumber.ToString + "'"
                        Case Else
                    End Select
                End If
        End Select

        If bolResult = True Then
            strSql = strSqlWhere
        End If

        Return bolResult

    End Function

    Protected Function SetFontForPersonal(ByRef ctlNameKanji As Control, _
                                          ByRef ctlAddress1 As Control, _
                                          ByRef ctlAddress2 As Control) As Boolean

        ' When no personal font family is available, returns False without touching any control.
        Dim fontSetting As FontFamily = GetFontFamilyForPersonal()

        If fontSetting Is Nothing Then Return False

        ' Only TextBox and Label controls are changed; other types and Nothing are skipped. Only
        ' the name changes, and the other attributes are written back from the control's own
        ' FontInfo.
        If ctlNameKanji IsNot Nothing Then
            If TypeOf ctlNameKanji Is TextBox Then
                Dim tb As TextBox = CType(ctlNameKanji, TextBox)
                Dim tmp As FontInfo = tb.Font
                tb.Font.Name = fontSetting.Name
                tb.Font.Size = tmp.Size
                tb.Font.Bold = tmp.Bold
                tb.Font.Italic = tmp.Italic
                tb.Font.Strikeout = tmp.Strikeout
                tb.Font.Underline = tmp.Underline

            ElseIf TypeOf ctlNameKanji Is Label Then
                Dim lb As Label = CType(ctlNameKanji, Label)
                Dim tmp As FontInfo = lb.Font
                lb.Font.Name = fontSetting.Name
                lb.Font.Size = tmp.Size
                lb.Font.Bold = tmp.Bold
                lb.Font.Italic = tmp.Italic
                lb.Font.Strikeout = tmp.Strikeout
                lb.Font.Underline = tmp.Underline
            End If
        End If

        If ctlAddress1 IsNot Nothing Then
            If TypeOf ctlAddress1 Is TextBox Then
                Dim tb As TextBox = CType(ctlAddress1, TextBox)
                Dim tmp As FontInfo = tb.Font

                tb.Font.Name = fontSetting.Name
                tb.Font.Size = tmp.Size
                tb.Font.Bold = tmp.Bold
                tb.Font.Italic = tmp.Italic
                tb.Font.Strikeout = tmp.Strikeout
                tb.Font.Underline = tmp.Underline

            ElseIf TypeOf ctlAddress1 Is Label Then

                Dim lb As Label = CType(ctlAddress1, Label)
                Dim tmp As FontInfo = lb.Font


                lb.Font.Name = fontSetting.Name
                lb.Font.Size = tmp.Size
                lb.Font.Bold = tmp.Bold
                lb.Font.Italic = tmp.Italic
                lb.Font.Strikeout = tmp.Strikeout
                lb.Font.Underline = tmp.Underline
            End If
        End If

        If ctlAddress2 IsNot Nothing Then
            If TypeOf ctlAddress2 Is TextBox Then
                Dim tb As TextBox = CType(ctlAddress2, TextBox)
                Dim tmp As FontInfo = tb.Font

                tb.Font.Name = fontSetting.Name
                tb.Font.Size = tmp.Size
                tb.Font.Bold = tmp.Bold
                tb.Font.Italic = tmp.Italic
                tb.Font.Strikeout = tmp.Strikeout
                tb.Font.Underline = tmp.Underline

            ElseIf TypeOf ctlAddress2 Is Label Then
                Dim lb As Label = CType(ctlAddress2, Label)
                Dim tmp As FontInfo = lb.Font

                lb.Font.Name = fontSetting.Name
                lb.Font.Size = tmp.Size
                lb.Font.Bold = tmp.Bold
                lb.Font.Italic = tmp.Italic
                lb.Font.Strikeout = tmp.Strikeout
                lb.Font.Underline = tmp.Underline
            End If
        End If
        ' True means a font family was found, whether or not any control was changed.
        Return True
    End Function

    ''' <summary>
    ''' 日付部分の検索
    ''' </summary>
    ''' <param name="isGG">西暦の場合はTrue</param>
    ''' <param name="strValue">検索する文字列</param>
    ''' <param name="strField">検索するフィールド名</param>
    ''' <returns>作成した検索文字列。バリデーションの失敗でNullを返す。</returns>
    ''' <remarks></remarks>
    Private Function getDaySearchSql(ByRef isGG As Boolean, _
                                     ByRef strValue As String, _
                                     ByRef strField As String) As String

        ' Returning Nothing here makes GetNumberSearchSql reject the barcode.
        If String.IsNullOrEmpty(strValue) Then
            Return Nothing
        End If

        ' A full date is 8 digits in the western (yyyyMMdd) case and 7 otherwise. Longer input is
        ' cut to that width.
        Dim intDateDigit As Integer
        If isGG Then
            intDateDigit = 8
        Else
            intDateDigit = 7
        End If

        Dim strInput As String
        Dim intInputLen As Integer = strValue.Length
        If intInputLen > intDateDigit Then
            strInput = strValue.Substring(0, intDateDigit)
        Else
            strInput = strValue
        End If

        '桁数が足りていたら完全一致クエリーに切り替える
        '足りない場合も、フォーマット検証が必要（テキトな文字でヒットしてしまう）
        If intInputLen >= intDateDigit Then
            '年号の変換 
            Dim strResult As String = AppGlobal.Format.ActionDateControlLostFocus(strInput)
            ' Full-width input becomes an exact date match, but only after
            ' ActionDateControlLostFocus converts it and TryParseDate accepts the result. A date
            ' that fails to parse returns Nothing.
            Dim dayResult As Date = Date.MinValue
            If AppGlobal.Format.TryParseDate(strResult, dayResult) = True Then
                Return strField + "=" + GetSqlDayValue(dayResult)
            Else
                Return Nothing
            End If
        End If

        '先の数字を検索する場合の処理
        Dim intResult As Integer = Integer.MinValue
        ' Partial input must be numeric before it is placed inside quotes in the SQL.
        If AppGlobal.Format.TryParseInteger(strInput, intResult) = False Then
            Return Nothing
        End If

        ' Western partial input, or any input of up to 4 digits, matches the trailing digits of
        ' the stored yyyyMMdd text. Example: "0315" on SQL Server gives
        ' RIGHT(CONVERT(VARCHAR,d.[執行日],112),4)='0315', matching 15 March of any year.
        If isGG = True OrElse intInputLen <= 4 Then

            Select Case AppGlobal.DB.Kind
                Case DatabaseKind.SqlServer
                    Return "RIGHT(CONVERT(VARCHAR," & strField & ",112)," & intInputLen.ToString & ")='" & strInput & "'"
                Case DatabaseKind.MdbJet, DatabaseKind.MdbJetDouble
                    Return "Right(Format(" & strField & ",'yyyyMMdd')," & intInputLen.ToString & ")='" & strInput & "'"
                Case Else
                    ' Database kinds other than SQL Server and Jet get no condition, so the
                    ' barcode is rejected.
                    Return Nothing
            End Select

        Else
            '年号かもしれない8文字から検索する場合

            '大正場合の日付変換
            Dim strCaseTaisyou As String
            Dim intFor As Integer
            Dim intRange() As Integer
            Dim strArr(9) As String

            Select Case AppGlobal.DB.Kind
                Case DatabaseKind.SqlServer
                    strCaseTaisyou = "(CASE"
                    ' Builds one CASE with a WHEN for each FormatDataJPI entry, latest entry
                    ' first, so the highest matching lower bound wins. Each branch subtracts
                    ' (intRange(1) \ 10000 - 1) × 10000 from the yyyyMMdd integer. Example:
                    ' intRange(1) 20190501 subtracts 20180000, turning 20200315 into "20315".
                    For intFor = AppGlobal.Format.FormatDataJPI.Count - 1 To 0 Step -1
                        intRange = CType(AppGlobal.Format.FormatDataJPI(intFor), Integer())

                        strArr(0) = strCaseTaisyou
                        strArr(1) = " WHEN " & strField & ">='" & AppGlobal.Format.IntDateSprit(intRange(1)) & "'"
                        strArr(2) = " THEN CONVERT(VARCHAR,CONVERT(int,CONVERT(VARCHAR," & strField & ",112))-"
                        strArr(3) = ((intRange(1) \ 10000 - 1) * 10000).ToString
                        strArr(4) = ")"
                        strCaseTaisyou = String.Concat(strArr)
                        strCaseTaisyou += ""
                    Next

                    strCaseTaisyou += "" & " ELSE CONVERT(VARCHAR," & strField & ",112)"
                    strCaseTaisyou += " END)"
                    ' The converted text is compared on its rightmost intInputLen characters, as
                    ' in the western branch.
                    strArr(0) = "RIGHT(" & strCaseTaisyou & "," & intInputLen.ToString & ")"
                    strArr(1) = "='" & strInput & "'"
                    Return String.Concat(strArr(0), strArr(1))
                Case DatabaseKind.MdbJet, DatabaseKind.MdbJetDouble
                    ' Jet formats the field with the 'eeMMdd' pattern instead of building a CASE,
                    ' then compares its rightmost characters.
                    strArr(0) = "Right(Format(" & strField & ",'eeMMdd')," & intInputLen.ToString & ")"
                    strArr(1) = "='" & strInput & "'"
                    Return String.Concat(strArr(0), strArr(1))
                Case Else
                    Return Nothing
            End Select
        End If
    End Function

End Class
