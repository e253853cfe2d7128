' Builds and serves a catalogue of user-facing messages for an ASP.NET web UI, keyed by the
' MessageID enum. CreateData must run first. It works out the two KEYFIX substitutions from system
' settings and the database, then creates one MessageValue per enum value from the built-in getter
' tables below, and lets each entry read its customisation from the message master table. Show and
' its overloads look an entry up and fill its placeholders with caller values. They then turn it
' into client-side JavaScript (sound, background flicker, dialog call) left in mMsgScript, or
' write it into labels for status-bar messages. DoEffectOnly returns the same filled text as one
' line of plain text and builds no script.
Imports System.Drawing
Imports System.Web
Imports System.Web.UI

''' <summary>
''' All state is per instance: the entry list, the text stack, the two substitution values and the
''' last script. Each instance therefore needs its own CreateData call before Show or DoEffectOnly
''' return anything.
''' </summary>
Public Class MessageSetting
    ''' <summary>
    ''' The KEYFIX keys are bare text without brackets. CreateData replaces them once, at load time,
    ''' in every place they occur in the default text, and only for the IDs that getReplaceFixKey
    ''' lists.
    ''' </summary>
    Public Const KEYFIX新住所地 As String = "新住所地"
    Public Const KEYFIX県 As String = "県"
    ''' <summary>
    ''' Bracketed placeholders are filled on each call by getMessageText, in the order getReplaceKey
    ''' lists them for the ID, using the caller's values. A placeholder with no matching value stays
    ''' in the text as written.
    ''' </summary>
    Public Const KEY受付場所 As String = "[受付場所]"
    Public Const KEY受付可能場所 As String = "[受付可能場所]"
    Public Const KEY再転入回復日 As String = "[再転入回復日]"
    Public Const KEY項目名 As String = "[項目名]"
    Public Const KEY表示件数 As String = "[表示件数]"
    Public Const KEY処理名 As String = "[処理]"
    Public Const KEY処理日名 As String = "[処理日]"
    Public Const KEY統計時刻 As String = "[統計時刻]"
    Public Const KEYF3クリア As String = "[F3クリア]"
    Public Const KEYF4クリア As String = "[F4クリア]"
    ''' <summary>
    ''' Each message category owns a block of 1000 IDs: PERSON 0–999, SEARCH 1000–1999, ACCEPT
    ''' 2000–2999, PRINT 3000–3999 and OTHER 4000–4999 (ID_MIN_OTHER + ID_STEP). Every getter checks
    ''' the block before its Select, so an enum value that falls outside its name's block gets that
    ''' getter's default.
    ''' </summary>
    Private Const ID_MIN_PERSON As Short = 0 * 1000
    Private Const ID_MIN_SEARCH As Short = 1 * 1000
    Private Const ID_MIN_ACCEPT As Short = 2 * 1000
    Private Const ID_MIN_PRINT As Short = 3 * 1000
    Private Const ID_MIN_OTHER As Short = 4 * 1000
    Private Const ID_STEP As Short = 1 * 1000
    ''' <summary>
    ''' Used as the edit level for entries that GetEditList should withhold. Its filter needs
    ''' User.Level &gt;= EditLevel, which with Integer.MaxValue only holds for a user whose level is
    ''' Integer.MaxValue itself. It is also the final fallback of getEditableLevel.
    ''' </summary>
    Private Const EDIT_LOCK_LEVEL As Integer = Integer.MaxValue
    ''' <summary>
    ''' Last database error and last SQL text, written by setSystemSetting and by CreateData.
    ''' CreateData resets both on entry, so after a load they describe that load only.
    ''' </summary>
    Public DbEX As Exception = Nothing
    Public DbSql As String = Nothing
    ''' <summary>
    ''' After CreateData this holds one entry per value returned by Enum.GetValues, in that order.
    ''' getFromID searches it linearly.
    ''' </summary>
    Private mMessages As ArrayList = Nothing
    ''' <summary>
    ''' Texts that showMessage puts in front of the message when asked to use the stack. It starts
    ''' as Nothing, and StackClear only empties an existing list; it never creates one.
    ''' </summary>
    Private mTextStack As ArrayList = Nothing
    ''' <summary>
    ''' Substitution values for the two KEYFIX keys, filled by setSystemSetting. Each falls back to
    ''' its own key text, and then the load-time Replace maps the key onto itself and leaves the
    ''' text unchanged.
    ''' </summary>
    Private mVALUEFIX県 As String
    Private mVALUEFIX新住所地 As String
    ''' <summary>
    ''' Output of the last showMessage call that produced text: the JavaScript built for the client.
    ''' Calls that produce no text do not clear it, so an older script stays here until a later one
    ''' overwrites it.
    ''' </summary>
    Public mMsgScript As String = String.Empty

    ''' <summary>
    ''' Starts with an empty list and no stack. No entries exist until CreateData runs, so Show
    ''' returns True with no script and DoEffectOnly returns an empty string.
    ''' </summary>
    Public Sub New()
        mMessages = New ArrayList()
        mVALUEFIX県 = String.Empty
        mVALUEFIX新住所地 = String.Empty
        mTextStack = Nothing
        mMsgScript = String.Empty
    End Sub
    ''' <summary>
    ''' Rebuilds the whole catalogue. setSystemSetting runs first because it can set DbEX, and the
    ''' master table is queried only while DbEX is still Nothing. A failed lookup there therefore
    ''' also skips every stored customisation, and all entries keep their built-in defaults. The
    ''' table is read once and shared by all entries, and each MessageValue picks out its own data
    ''' through GetValue.
    ''' </summary>
    Public Sub CreateData()
        Dim tmpDb As DataTable = Nothing
        DbSql = Nothing
        DbEX = Nothing
        ' This also writes DbSql and possibly DbEX, and both feed the condition on the next line.
        setSystemSetting()
        ' All three tests are needed. Without a created database, or after an earlier error, tmpDb
        ' stays Nothing and only defaults are built.
        If AppGlobal.DB IsNot Nothing AndAlso AppGlobal.DB.IsCreated AndAlso DbEX Is Nothing Then
            Try
                ' Rows are ordered by ID, then by screen type. DbSql is set to this query only
                ' after it succeeds, so after a failure it still names the setSystemSetting query.
                Dim strSQL As String = "SELECT * FROM [メッセージマスタ] ORDER BY [ID]ASC,[画面種別]ASC;"
                tmpDb = AppGlobal.DB.GetDataTable(strSQL)
                DbSql = strSQL
            Catch ex As Exception
                ' A query failure is kept in DbEX instead of being thrown. tmpDb stays Nothing, so
                ' the loop below builds every entry from the defaults alone.
                DbEX = ex

            End Try
        End If

        ' Recreates the list after Dispose has set it to Nothing, so CreateData can reload a
        ' disposed instance.
        If mMessages Is Nothing Then
            mMessages = New ArrayList()
        End If
        ' Clearing before the loop makes a repeated CreateData replace the catalogue instead of
        ' adding a second copy of every ID.
        mMessages.Clear()
        Dim id As MessageID
        ' One entry per enum value. Example: for PERSONINF書類呈示引続居住証明 with a prefecture value of 都,
        ' every 県 in the default text becomes 都. So 県内転出者 reads 都内転出者, and each of the two 県政選挙
        ' reads 都政選挙.
        For Each id In [Enum].GetValues(GetType(MessageID))
            Dim msg As String = getDefaultText(id)
            ' Only the KEYFIX keys are handled here. Bracketed placeholders stay in the stored
            ' text until a Show or DoEffectOnly call fills them.
            Dim ary() As String = getReplaceFixKey(id)
            Dim i As Integer
            For i = 0 To ary.Length - 1
                ' Replace changes every occurrence, so one pass per key covers texts that use the
                ' key several times. When the value equals the key, the text is unchanged.
                If ary(i).Equals(KEYFIX県) Then
                    msg = msg.Replace(KEYFIX県, mVALUEFIX県)
                End If
                If ary(i).Equals(KEYFIX新住所地) Then
                    msg = msg.Replace(KEYFIX新住所地, mVALUEFIX新住所地)
                End If
            Next
            ary = Nothing
            ' Every attribute comes from the getter tables in this class, and the two literal True
            ' values are the same for all entries. The KEYFIX replacement above runs on the
            ' built-in text before GetValue reads the table.
            Dim objMessage As MessageValue = New MessageValue(id, _
                                                              MessageTypeCustomKind.GENERAL, _
                                                              getName(id), _
                                                              msg, _
                                                              getDefaultShowKind(id), _
                                                              getExplanation(id), _
                                                              getEditableLevel(id), _
                                                              getEditShowKind(id), _
                                                              getEditText(id), _
                                                              getEditIcon(id), _
                                                              True, _
                                                              True, _
                                                              getEditBox(id), _
                                                              getIsAlert(id))
            ' An exception while one entry reads the table is swallowed, so one bad row cannot
            ' stop the remaining IDs from loading. The entry is still added below.
            If tmpDb IsNot Nothing Then
                Try
                    objMessage.GetValue(tmpDb)
                Catch ex As Exception
                End Try
            End If
            ' Entries are added whether or not the table load or GetValue succeeded, so the list
            ' always has as many entries as Enum.GetValues returned.
            mMessages.Add(objMessage)
        Next
        ' The shared table is released only after every entry has read from it.
        If tmpDb IsNot Nothing Then
            tmpDb.Dispose()
            tmpDb = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Drops both lists. Afterwards getFromID finds nothing, so Show returns True without a script
    ''' and DoEffectOnly returns an empty string until CreateData runs again.
    ''' </summary>
    Public Sub Dispose()
        If mTextStack IsNot Nothing Then mTextStack.Clear()
        mTextStack = Nothing
        If mMessages IsNot Nothing Then
            mMessages.Clear()
        End If
        mMessages = Nothing
    End Sub
    ''' <summary>
    ''' These overloads only supply String.Empty for the parts they do not take and forward to the
    ''' full DoEffectOnly. A lone add text is passed in the leading add position.
    ''' </summary>
    Public Function DoEffectOnly(ByRef intID As MessageID) As String
        Return DoEffectOnly(String.Empty, intID, String.Empty, String.Empty)
    End Function
    Public Function DoEffectOnly(ByRef intID As MessageID, ByRef strValue As String) As String
        Return DoEffectOnly(String.Empty, intID, strValue, String.Empty)
    End Function
    Public Function DoEffectOnly(ByRef intID As MessageID, ByRef strValue1 As String, ByRef strValue2 As String) As String
        Return DoEffectOnly(String.Empty, intID, strValue1, strValue2)
    End Function
    Public Function DoEffectOnly(ByRef strMessageAdd As String, ByRef intID As MessageID) As String
        Return DoEffectOnly(strMessageAdd, intID, String.Empty, String.Empty)
    End Function

    ''' <summary>
    ''' Returns the filled message as one line of plain text. It builds no script and leaves
    ''' mMsgScript untouched. The result is empty when the ID is not loaded or its show kind is
    ''' NONE. strMessageAdd goes into the trailing add position of getMessageText, so it is
    ''' appended, not prepended: text A with add B gives AB.
    ''' </summary>
    Public Function DoEffectOnly(ByRef strMessageAdd As String, ByRef intID As MessageID, ByRef strValue1 As String, ByRef strValue2 As String) As String
        Dim objMessage As MessageValue
        Dim strMsg As String
        ' Clears any stacked text even though this path never reads the stack, the same as every
        ' exit of showMessage.
        StackClear()
        objMessage = getFromID(intID)
        ' A Nothing entry means the ID was never loaded, for example before CreateData or after
        ' Dispose.
        If objMessage Is Nothing Then Return String.Empty
        If objMessage.ShowKind = MessageShowKind.NONE Then
            objMessage = Nothing
            Return String.Empty
        End If
        ' Only two values are passed, so a third placeholder in the ID's key list, as for
        ' SEARCHINF受付場所受付不可開票区, stays in the text literally.
        strMsg = getMessageText(objMessage, New String() {strValue1, strValue2}, String.Empty, strMessageAdd)
        ' The ↓ marker and every CR/LF form become single spaces. CRLF is replaced before lone CR
        ' and LF so that a pair yields one space, not two.
        strMsg = strMsg.Replace("↓", Space(1))
        strMsg = strMsg.Replace(Chr(13) & Chr(10), Space(1))
        strMsg = strMsg.Replace(Chr(13), Space(1))
        strMsg = strMsg.Replace(Chr(10), Space(1))
        Return strMsg
    End Function
    ''' <summary>
    ''' Builds a new list of the entries the current user may edit, in catalogue order.
    ''' AppGlobal.User must be set whenever entries exist. An empty or disposed catalogue gives an
    ''' empty list.
    ''' </summary>
    Public Function GetEditList() As ArrayList
        Dim result As New ArrayList()
        If mMessages Is Nothing Then Return result
        Dim i As Integer
        For i = 0 To mMessages.Count() - 1
            Dim objValue As MessageValue = CType(mMessages(i), MessageValue)
            ' An entry whose EditLevel is EDIT_LOCK_LEVEL passes only for a user level equal to
            ' Integer.MaxValue. An entry at LEVEL_MASTER passes for any level at or above that
            ' value.
            If AppGlobal.User.Level >= objValue.EditLevel Then
                result.Add(objValue)
            End If
        Next
        Return result
    End Function
    ''' <summary>
    ''' Accepts 0 through &amp;HFFFFFF (16777215), a plain RGB value with no alpha byte. Any
    ''' negative value fails, including Int32.MinValue, which showMessage treats as an unset colour.
    ''' </summary>
    Public Function IsColor(ByRef intRRGGBB As Integer) As Boolean
        Return (intRRGGBB >= 0) And (intRRGGBB <= &HFFFFFF)
    End Function
    ''' <summary>
    ''' The Show overloads differ only in which arguments they supply. Missing texts become
    ''' String.Empty, bolNoFocus defaults to False, and every one ends in showMessage with the stack
    ''' turned off.
    ''' </summary>
    Public Function Show(ByRef frmOwner As Control, ByRef intID As MessageID) As Boolean
        Return Show(frmOwner, String.Empty, String.Empty, intID, String.Empty, String.Empty, False)
    End Function
    ''' <summary>
    ''' A single add text here goes into the second add position, which getMessageText appends after
    ''' the message. The same holds for the overload with two values and an add.
    ''' </summary>
    Public Function Show(ByRef frmOwner As Control, ByRef strMessageAdd As String, ByRef intID As MessageID) As Boolean
        Return Show(frmOwner, String.Empty, strMessageAdd, intID, String.Empty, String.Empty, False)
    End Function
    Public Function Show(ByRef frmOwner As Control, ByRef intID As MessageID, ByRef strValue As String) As Boolean
        Return Show(frmOwner, String.Empty, String.Empty, intID, strValue, String.Empty, False)
    End Function
    Public Function Show(ByRef frmOwner As Control, ByRef intID As MessageID, ByRef strValue1 As String, ByRef strValue2 As String) As Boolean
        Return Show(frmOwner, String.Empty, String.Empty, intID, strValue1, strValue2, False)
    End Function
    ''' <summary>
    ''' The only short overload that passes a third value. Messages whose key list has three
    ''' placeholders need it to fill all of them.
    ''' </summary>
    Public Function Show(ByRef frmOwner As Control, ByRef intID As MessageID, ByRef strValue1 As String, ByRef strValue2 As String, ByRef strValue3 As String) As Boolean
        Return Show(frmOwner, String.Empty, String.Empty, intID, strValue1, strValue2, strValue3, False)
    End Function
    Public Function Show(ByRef frmOwner As Control, ByRef strMessageAdd As String, ByRef intID As MessageID, ByRef strValue1 As String, ByRef strValue2 As String) As Boolean
        Return Show(frmOwner, String.Empty, strMessageAdd, intID, strValue1, strValue2, False)
    End Function
    ''' <summary>
    ''' Overload resolution tells this form apart from the two-value form by the Boolean type of the
    ''' last argument.
    ''' </summary>
    Public Function Show(ByRef frmOwner As Control, ByRef intID As MessageID, ByRef strValue As String, ByRef bolNoFocus As Boolean) As Boolean
        Return Show(frmOwner, String.Empty, String.Empty, intID, strValue, String.Empty, bolNoFocus)
    End Function
    Public Function Show(ByRef frmOwner As Control, ByRef intID As MessageID, ByRef strValue1 As String, ByRef strValue2 As String, ByRef bolNoFocus As Boolean) As Boolean
        Return Show(frmOwner, String.Empty, String.Empty, intID, strValue1, strValue2, bolNoFocus)
    End Function
    Public Function Show(ByRef frmOwner As Control, ByRef strMessageAdd1 As String, ByRef strMessageAdd2 As String, ByRef intID As MessageID, ByRef strValue1 As String, ByRef strValue2 As String, ByRef bolNoFocus As Boolean) As Boolean
        Return Show(frmOwner, strMessageAdd1, strMessageAdd2, intID, strValue1, strValue2, String.Empty, bolNoFocus)
    End Function
    ''' <summary>
    ''' The returned Boolean does not come from the user. It is decided in showMessage before any
    ''' dialog exists, and the dialog itself runs later on the client from mMsgScript.
    ''' </summary>
    Public Function Show(ByRef frmOwner As Control, ByRef strMessageAdd1 As String, ByRef strMessageAdd2 As String, ByRef intID As MessageID, ByRef strValue1 As String, ByRef strValue2 As String, ByRef strValue3 As String, ByRef bolNoFocus As Boolean) As Boolean
        Return showMessage(frmOwner, intID, New String() {strValue1, strValue2, strValue3}, bolNoFocus, strMessageAdd1, strMessageAdd2, False)
    End Function
    ''' <summary>
    ''' Empties the stack if it exists. A Nothing stack stays Nothing.
    ''' </summary>
    Public Sub StackClear()
        If mTextStack IsNot Nothing Then mTextStack.Clear()
    End Sub
    ''' <summary>
    ''' Chains two dialog scripts of the form showMessage builds, so that the pScriptCallBack dialog
    ''' opens from pScript's dialog callback, and closes the chain with a focus call. The session
    ''' value SELECT_TEXTBOX_ID must be set, or ToString throws. When pScriptCallBack is used, it
    ''' must contain ); or Substring receives -1 and throws.
    ''' </summary>
    Public Function SetAcceptAlertScript(ByVal pScript As String, _
                                         ByVal pScriptCallBack As String, _
                                         Optional ByVal pSetFocus As String = "") As String
        Dim strScript As String = pScript
        Dim strCallBack As String = pScriptCallBack
        Dim workStr As String = String.Empty
        ' This session-based focus statement is used first to strip a focus callback of exactly
        ' this form from pScript. Focus then moves only at the end of the new chain.
        Dim strfocus As String = "$('#" + HttpContext.Current.Session("SELECT_TEXTBOX_ID").ToString() + "').focus();"
        strScript = strScript.Replace(",function(r){" + strfocus + "}", String.Empty)
        ' An empty callback left by showMessage is dropped from either script so that the chained
        ' dialog or the focus call takes its place.
        strScript = strScript.Replace(", function(r) {});", ");")
        ' Both scripts are cleaned in the same way, so the callback script's own empty callback
        ' cannot end up nested inside the chain.
        strCallBack = strCallBack.Replace(", function(r) {});", ");")

        ' The override is applied after the removal above. Removal always searches for the
        ' session-based form, and only the focus call appended below uses pSetFocus.
        If Not String.IsNullOrEmpty(pSetFocus) Then
            strfocus = pSetFocus
        End If
        ' A callback still present (an index above 0; a match at position 0 is ignored) means
        ' pScript already chains dialogs, and the new dialog goes into the callback of the last
        ' dialog call. Example: jConfirm(A,function(r){jAlert(B);}); with callback jWarn(C);
        ' becomes jConfirm(A,function(r){jAlert(B,function(r){jWarn(C,function(r){focus});});});.
        If strScript.LastIndexOf(",function(r){") > 0 Then
            ' Cutting at the final }); and then at the last ); before it opens the innermost call.
            ' workStr is a prefix of strScript, so its index is also valid in strScript. The two
            ' extra }); then close both callbacks that were opened.
            workStr = strScript.Substring(0, strScript.LastIndexOf("});"))
            workStr = strScript.Substring(0, workStr.LastIndexOf(");"))
            workStr += ",function(r){"
            workStr += strCallBack.Substring(0, strCallBack.LastIndexOf(");"))
            workStr = workStr & ",function(r){" & strfocus & "});"
            workStr += "});"
            workStr += "});"
        ElseIf strScript.LastIndexOf(");") > 0 Then
            workStr = strScript.Substring(0, strScript.LastIndexOf(");"))
            workStr += ",function(r){"
            workStr += strCallBack.Substring(0, strCallBack.LastIndexOf(");"))
            workStr = workStr & ",function(r){" & strfocus & "});"
            workStr += "});"
        ElseIf strScript.Equals(String.Empty) AndAlso strCallBack.Length > 0 Then
            workStr = strCallBack.Substring(0, strCallBack.LastIndexOf(");"))
            workStr = workStr & ",function(r){" & strfocus & "});"
        End If

        Return workStr
    End Function

    ''' <summary>
    ''' Built-in display kind per ID. It is passed to the constructor, and showMessage consults it
    ''' again for its return value. IDs in a block that no Case names, and IDs outside every block,
    ''' get NONE.
    ''' </summary>
    Private Function getDefaultShowKind(ByRef intID As MessageID) As MessageShowKind
        If (intID >= ID_MIN_PERSON) And (intID < ID_MIN_SEARCH) Then
            Select Case intID
                Case MessageID.PERSONINFメモ : Return MessageShowKind.BOX_OK
                Case MessageID.PERSONINF受付済 : Return MessageShowKind.BOX_OK
                Case MessageID.PERSONINF新住所地未登録 : Return MessageShowKind.BOX_OK
                ' STATUSBAR entries are written into labels by showMessage instead of a dialog
                ' box, with &nbsp; in place of line breaks.
                Case MessageID.PERSONINF再転入回復日あり : Return MessageShowKind.STATUSBAR
                Case MessageID.PERSONINF書類呈示引続居住証明 : Return MessageShowKind.BOX_OK
                Case MessageID.PERSONINF書類呈示船員南極 : Return MessageShowKind.BOX_OK
                Case MessageID.PERSONINF書類呈示船員南極不在一括 : Return MessageShowKind.BOX_OK
                Case MessageID.PERSONINF属性不一致交付 : Return MessageShowKind.BOX_OK
                Case MessageID.PERSONINF属性不一致受理一般 : Return MessageShowKind.BOX_OK
                Case MessageID.PERSONINF属性不一致受理船員 : Return MessageShowKind.BOX_OK
                Case MessageID.PERSONINF属性不一致受理南極 : Return MessageShowKind.BOX_OK
            End Select
        End If
        If (intID >= ID_MIN_SEARCH) And (intID < ID_MIN_ACCEPT) Then
            Select Case intID
                Case MessageID.SEARCHINF条件未設定 : Return MessageShowKind.BOX_OK
                Case MessageID.SEARCHINF再検索未設定 : Return MessageShowKind.BOX_OK
                Case MessageID.SEARCHINF日付不正 : Return MessageShowKind.BOX_OK
                Case MessageID.SEARCHINF検索不可画面属性 : Return MessageShowKind.BOX_OK
                Case MessageID.SEARCHINF検索不可画面バーコード : Return MessageShowKind.BOX_OK
                Case MessageID.SEARCHINF世帯検索不能 : Return MessageShowKind.BOX_OK
                Case MessageID.SEARCHINF世帯検索対象未表示 : Return MessageShowKind.BOX_OK
                Case MessageID.SEARCHINF名簿番号入力不正 : Return MessageShowKind.BOX_OK
                Case MessageID.SEARCHINF名簿番号入力抜け : Return MessageShowKind.BOX_OK
                Case MessageID.SEARCHINF入力不可項目入力済み : Return MessageShowKind.BOX_OK
                Case MessageID.SEARCHINF抽出件数過多 : Return MessageShowKind.BOX_OK
                Case MessageID.SEARCHINF抽出なし : Return MessageShowKind.BOX_OK
                Case MessageID.SEARCHINF抽出なしバーコード : Return MessageShowKind.BOX_OK
                Case MessageID.SEARCHINF抽出なし単身世帯 : Return MessageShowKind.BOX_OK
                Case MessageID.SEARCHINF受付可能選挙なし : Return MessageShowKind.BOX_OK
                Case MessageID.SEARCHINF受付可能選挙なし交付 : Return MessageShowKind.BOX_OK
                Case MessageID.SEARCHINF受付可能選挙なし受理 : Return MessageShowKind.BOX_OK
                Case MessageID.SEARCHINF受付可能選挙なし受理南極 : Return MessageShowKind.BOX_OK
                Case MessageID.SEARCHINF受付可能選挙なし受理船員 : Return MessageShowKind.BOX_OK
                Case MessageID.SEARCHINF受付可能選挙なし返票 : Return MessageShowKind.BOX_OK
                Case MessageID.SEARCHINF受付場所受付不可開票区 : Return MessageShowKind.BOX_OK
                Case MessageID.SEARCHINF端末受付不可管轄区 : Return MessageShowKind.BOX_OK
                Case MessageID.SEARCHINF端末受付不可エリア : Return MessageShowKind.BOX_OK
                Case MessageID.SEARCHINF期日前対象者 : Return MessageShowKind.BOX_OK
                ' The Y or N suffix marks the default answer. For Show's return value only the N
                ' form matters: BOX_YESNO_N gives False, while BOX_YESNO_Y and BOX_OK give True.
                Case MessageID.SEARCHQUS期日前対象者 : Return MessageShowKind.BOX_YESNO_Y
                Case MessageID.SEARCHINF不在者対象者 : Return MessageShowKind.BOX_OK
                Case MessageID.SEARCHQUS不在者対象者 : Return MessageShowKind.BOX_YESNO_Y
                Case MessageID.SEARCHINFコード桁数不正 : Return MessageShowKind.BOX_OK
            End Select
        End If
        If (intID >= ID_MIN_ACCEPT) And (intID < ID_MIN_PRINT) Then
            Select Case intID
                Case MessageID.ACCEPTINF受付完了期日前 : Return MessageShowKind.BOX_OK
                Case MessageID.ACCEPTINF受付完了期日前返票 : Return MessageShowKind.BOX_OK
                Case MessageID.ACCEPTINF受付完了当日 : Return MessageShowKind.BOX_OK
                Case MessageID.ACCEPTINF受付完了当日返票 : Return MessageShowKind.BOX_OK
                Case MessageID.ACCEPTINF受付完了不在直接 : Return MessageShowKind.BOX_OK
                Case MessageID.ACCEPTINF受付完了交付 : Return MessageShowKind.BOX_OK
                Case MessageID.ACCEPTINF受付完了一括交付 : Return MessageShowKind.BOX_OK
                Case MessageID.ACCEPTINF受付完了受理 : Return MessageShowKind.BOX_OK
                Case MessageID.ACCEPTINF受付完了一括受理 : Return MessageShowKind.BOX_OK
                Case MessageID.ACCEPTINF受付完了不在返票 : Return MessageShowKind.BOX_OK
                Case MessageID.ACCEPTINF受付完了返戻 : Return MessageShowKind.BOX_OK
                Case MessageID.ACCEPTINF受付完了代理 : Return MessageShowKind.BOX_OK
                Case MessageID.ACCEPTINF受付完了代理更新 : Return MessageShowKind.BOX_OK
                Case MessageID.ACCEPTINF受付完了再発行 : Return MessageShowKind.BOX_OK
                Case MessageID.ACCEPTINF取消完了 : Return MessageShowKind.BOX_OK
                Case MessageID.ACCEPTINF取消完了再発行 : Return MessageShowKind.BOX_OK
                Case MessageID.ACCEPTINF取消完了返戻 : Return MessageShowKind.BOX_OK
                Case MessageID.ACCEPTINF取消完了交付 : Return MessageShowKind.BOX_OK
                Case MessageID.ACCEPTINF取消完了受理 : Return MessageShowKind.BOX_OK
                Case MessageID.ACCEPTINF取消完了返票 : Return MessageShowKind.BOX_OK
                Case MessageID.ACCEPTQUS受付実施 : Return MessageShowKind.BOX_YESNO_Y
                ' The bulk-issue and bulk-acceptance prompts are BOX_YESNO_N, so Show returns
                ' False for them, unlike the single prompt above it.
                Case MessageID.ACCEPTQUS受付実施一括交付 : Return MessageShowKind.BOX_YESNO_N
                Case MessageID.ACCEPTQUS受付実施一括受理 : Return MessageShowKind.BOX_YESNO_N
                Case MessageID.ACCEPTQUS受付実施返戻世帯 : Return MessageShowKind.STATUSBAR
                Case MessageID.ACCEPTQUS拒否実施 : Return MessageShowKind.BOX_YESNO_N
                Case MessageID.ACCEPTQUS拒否実施代理 : Return MessageShowKind.BOX_YESNO_N
                Case MessageID.ACCEPTQUS取消実施 : Return MessageShowKind.BOX_YESNO_N
                Case MessageID.ACCEPTQUS取消実施再発行 : Return MessageShowKind.BOX_YESNO_N
                Case MessageID.ACCEPTQUS取消実施返戻 : Return MessageShowKind.BOX_YESNO_Y
                Case MessageID.ACCEPTQUS取消実施返戻世帯 : Return MessageShowKind.STATUSBAR
                Case MessageID.ACCEPTQUS取消実施交付 : Return MessageShowKind.BOX_YESNO_N
                Case MessageID.ACCEPTQUS取消実施受理 : Return MessageShowKind.BOX_YESNO_N
                Case MessageID.ACCEPTQUS取消実施返票 : Return MessageShowKind.BOX_YESNO_N
                Case MessageID.ACCEPTINF不在対象者 : Return MessageShowKind.BOX_OK
                Case MessageID.ACCEPTQUS不在対象者 : Return MessageShowKind.BOX_YESNO_Y
                Case MessageID.ACCEPTINF不在対象選挙 : Return MessageShowKind.BOX_OK
                Case MessageID.ACCEPTQUS不在対象選挙 : Return MessageShowKind.BOX_YESNO_N
                Case MessageID.ACCEPTQUS不在対象期日前実施 : Return MessageShowKind.BOX_YESNO_N
                Case MessageID.ACCEPTINF期日前対象者 : Return MessageShowKind.BOX_OK
                Case MessageID.ACCEPTQUS期日前対象者 : Return MessageShowKind.BOX_YESNO_Y
                Case MessageID.ACCEPTINF期日前対象選挙 : Return MessageShowKind.BOX_OK
                Case MessageID.ACCEPTQUS期日前対象選挙 : Return MessageShowKind.BOX_YESNO_N
                Case MessageID.ACCEPTQUS期日前対象不在実施 : Return MessageShowKind.BOX_YESNO_N
                Case MessageID.ACCEPTINF再発行不可 : Return MessageShowKind.BOX_OK
                Case MessageID.ACCEPTINF再発行不可処理日 : Return MessageShowKind.BOX_OK
                Case MessageID.ACCEPTQUS本日外受付 : Return MessageShowKind.BOX_YESNO_N
                Case MessageID.ACCEPTINF本日外受付当日 : Return MessageShowKind.BOX_OK
                Case MessageID.ACCEPTQUS立会人未設定受付 : Return MessageShowKind.BOX_YESNO_N
                Case MessageID.ACCEPTQUS代理補助者登録 : Return MessageShowKind.BOX_YESNO_Y
                Case MessageID.ACCEPTINF選挙未選択 : Return MessageShowKind.BOX_OK
                Case MessageID.ACCEPTINF不可選挙選択 : Return MessageShowKind.BOX_OK
                Case MessageID.ACCEPTINF不可選挙選択取消 : Return MessageShowKind.BOX_OK
                Case MessageID.ACCEPTINF受付日未指定 : Return MessageShowKind.BOX_OK
                Case MessageID.ACCEPTINF日付入力不正 : Return MessageShowKind.BOX_OK
                Case MessageID.ACCEPTINF項目未入力 : Return MessageShowKind.BOX_OK
                Case MessageID.ACCEPTINF項目未指定 : Return MessageShowKind.BOX_OK
                Case MessageID.ACCEPTINF項目未選択 : Return MessageShowKind.BOX_OK
                Case MessageID.ACCEPTINF期日前不可端末 : Return MessageShowKind.BOX_OK
                Case MessageID.ACCEPTINF期日前拒否不可端末 : Return MessageShowKind.BOX_OK
                Case MessageID.ACCEPTINF当日不可端末 : Return MessageShowKind.BOX_OK
                Case MessageID.ACCEPTINF当日拒否不可端末 : Return MessageShowKind.BOX_OK
                Case MessageID.ACCEPTINF当日不可選挙選択 : Return MessageShowKind.BOX_OK
                Case MessageID.ACCEPTINF拒否不可画面 : Return MessageShowKind.BOX_OK
                Case MessageID.ACCEPTINF代理登録不可画面 : Return MessageShowKind.BOX_OK
                Case MessageID.ACCEPTINF代理投票未実行 : Return MessageShowKind.BOX_OK
                Case MessageID.ACCEPTINF代理投票済未選択 : Return MessageShowKind.BOX_OK
                Case MessageID.ACCEPTINF代理済投票以外選択 : Return MessageShowKind.BOX_OK
                Case MessageID.ACCEPTINF返戻理由変更不可 : Return MessageShowKind.BOX_OK
                Case MessageID.ACCEPTINF返戻日変更不可 : Return MessageShowKind.BOX_OK
                Case MessageID.ACCEPTINF世帯一括件数過多 : Return MessageShowKind.BOX_OK
                Case MessageID.ACCEPTINF世帯一括該当なし : Return MessageShowKind.BOX_OK
                Case MessageID.ACCEPTINF送付先内容確認 : Return MessageShowKind.BOX_OK
                Case MessageID.ACCEPTINF送付先内容確認未入力 : Return MessageShowKind.BOX_OK
                Case MessageID.ACCEPTINF取消不可画面 : Return MessageShowKind.BOX_OK
                Case MessageID.ACCEPTINF取消投票未実行 : Return MessageShowKind.BOX_OK
                Case MessageID.ACCEPTINF取消返戻未実行 : Return MessageShowKind.BOX_OK
                Case MessageID.ACCEPTINF取消返戻未実行世帯 : Return MessageShowKind.BOX_OK
                Case MessageID.ACCEPTINF取消返戻再発行済世帯 : Return MessageShowKind.BOX_OK
                Case MessageID.ACCEPTINF取消交付以外 : Return MessageShowKind.BOX_OK
                Case MessageID.ACCEPTINF取消受理以外 : Return MessageShowKind.BOX_OK
                Case MessageID.ACCEPTINF取消返票以外 : Return MessageShowKind.BOX_OK
                Case MessageID.ACCEPTINF取消当日以外 : Return MessageShowKind.BOX_OK
            End Select
        End If
        If (intID >= ID_MIN_PRINT) And (intID < ID_MIN_OTHER) Then
            Select Case intID
                Case MessageID.PRINTQUSラベル実行バーコード : Return MessageShowKind.BOX_YESNO_Y
                Case MessageID.PRINTQUSラベル実行宛名施設 : Return MessageShowKind.BOX_YESNO_Y
                Case MessageID.PRINTQUSラベル実行宛名個人 : Return MessageShowKind.BOX_YESNO_Y
                Case MessageID.PRINTQUSラベル実行宛名送付先 : Return MessageShowKind.BOX_YESNO_Y
                Case MessageID.PRINTQUSラベル実行宛名異動先 : Return MessageShowKind.BOX_YESNO_N
                Case MessageID.PRINTQUS実行入場券 : Return MessageShowKind.BOX_YESNO_Y
                Case MessageID.PRINTQUS転用登録再発行日処理日 : Return MessageShowKind.BOX_YESNO_Y
                Case MessageID.PRINTQUS転用登録再発行日返戻日 : Return MessageShowKind.BOX_YESNO_Y
                Case MessageID.PRINTINFラベル実行不可画面 : Return MessageShowKind.BOX_OK
                Case MessageID.PRINTINF宛名施設該当なし : Return MessageShowKind.BOX_OK
                Case MessageID.PRINTINF宛名送付先情報なし : Return MessageShowKind.BOX_OK
                Case MessageID.PRINTINFバーコード対象未指定 : Return MessageShowKind.BOX_OK
                Case MessageID.PRINTINF宣誓書対象未指定 : Return MessageShowKind.BOX_OK
                Case MessageID.PRINTINF不在対象未指定 : Return MessageShowKind.BOX_OK
                Case MessageID.PRINTINF項目未指定 : Return MessageShowKind.BOX_OK
                Case MessageID.PRINTINF返戻受付なし : Return MessageShowKind.BOX_OK
                Case MessageID.PRINTINF再発行受付なし : Return MessageShowKind.BOX_OK
            End Select
        End If
        ' The OTHER block has no following minimum constant, so its upper bound is ID_MIN_OTHER +
        ' ID_STEP, which gives 4000 to 4999.
        If (intID >= ID_MIN_OTHER) And (intID < (ID_MIN_OTHER + ID_STEP)) Then
            Select Case intID
                Case MessageID.OTHERQUS画面消去確認F3 : Return MessageShowKind.BOX_YESNO_Y
                Case MessageID.OTHERQUS画面消去確認F4 : Return MessageShowKind.BOX_YESNO_Y
                Case MessageID.OTHERQUS画面消去確認ESC : Return MessageShowKind.BOX_YESNO_Y
                Case MessageID.OTHERQUS編集破棄 : Return MessageShowKind.BOX_YESNO_N
                Case MessageID.OTHERQUS編集破棄施設選択実施 : Return MessageShowKind.BOX_YESNO_N
                Case MessageID.OTHERQUS編集破棄画面終了 : Return MessageShowKind.BOX_YESNO_Y
                Case MessageID.OTHERINFバーコード読取受付 : Return MessageShowKind.BOX_OK
                Case MessageID.OTHERQUSバーコード検索による破棄確認 : Return MessageShowKind.BOX_YESNO_Y
                Case MessageID.OTHERQUS選挙人指定追加 : Return MessageShowKind.BOX_YESNO_N
                Case MessageID.OTHERQUS選挙人指定解除 : Return MessageShowKind.BOX_YESNO_N
                Case MessageID.OTHERINF選挙人交付済なし : Return MessageShowKind.BOX_OK
                Case MessageID.OTHERQUS当日投票数更新確認 : Return MessageShowKind.BOX_YESNO_Y
                Case MessageID.OTHERQUS当日投票数更新完了 : Return MessageShowKind.BOX_OK
                Case MessageID.OTHERINF当日投票数システム日付不正 : Return MessageShowKind.BOX_OK
                Case MessageID.OTHERINF当日投票数該当情報なし : Return MessageShowKind.BOX_OK
                Case MessageID.OTHERINF世帯情報使用不可端末 : Return MessageShowKind.BOX_OK
                Case MessageID.OTHERINF施設番号不正 : Return MessageShowKind.BOX_OK
                Case MessageID.OTHERINF施設番号未登録 : Return MessageShowKind.BOX_OK
                Case MessageID.OTHERINF選挙人指定重複 : Return MessageShowKind.BOX_OK
                Case MessageID.OTHERINF項目未入力 : Return MessageShowKind.BOX_OK
                Case MessageID.OTHERINF項目未選択 : Return MessageShowKind.BOX_OK
                Case MessageID.OTHERINF項目入力値不正 : Return MessageShowKind.BOX_OK
                Case MessageID.OTHERINF項目選択不能 : Return MessageShowKind.BOX_OK
            End Select
        End If
        ' Also reached for IDs inside a block that no Case names.
        Return MessageShowKind.NONE
    End Function
    ''' <summary>
    ''' Built-in Japanese text per ID. ↓ marks a line break and becomes &lt;br&gt;, &amp;nbsp; or a
    ''' space depending on where the text ends up. Bracketed constants are filled on each call,
    ''' KEYFIX constants at load time. Unlisted IDs get an empty text, which leads showMessage to
    ''' build no script unless an add text is given.
    ''' </summary>
    Private Function getDefaultText(ByRef intID As MessageID) As String
        If (intID >= ID_MIN_PERSON) And (intID < ID_MIN_SEARCH) Then
            Select Case intID
                ' The memo entry has no text of its own. getMessageText replaces its whole text
                ' with the first caller value, so the memo content is supplied when it is shown.
                Case MessageID.PERSONINFメモ : Return String.Empty
                Case MessageID.PERSONINF受付済 : Return "該当の有権者は、既に以下の受付が済んでいます。"
                ' The bare KEYFIX key in this text is replaced by CreateData with the name from
                ' the reason master, or stays as written when none is found.
                Case MessageID.PERSONINF新住所地未登録 : Return _
                    "該当の有権者は「" & KEYFIX新住所地 & "」の可能性があります。"
                Case MessageID.PERSONINF再転入回復日あり : Return _
                    "再転入のため、" & KEY再転入回復日 & "から投票できます。"
                ' 県 occurs three times, and the single load-time Replace changes all of them to
                ' the same prefecture suffix.
                Case MessageID.PERSONINF書類呈示引続居住証明 : Return _
                    "この方は" & KEYFIX県 & _
                    "内転出者です。今回、" & KEYFIX県 & _
                    "政選挙が含まれますので↓" & KEYFIX県 & _
                    "政選挙では、引続き証明の提示が必要です。"
                Case MessageID.PERSONINF書類呈示船員南極 : Return _
                    "該当の有権者の受付において、以下の書類の提示・確認が必要です。↓↓" & _
                    "・選挙人名簿登録証明書"
                Case MessageID.PERSONINF書類呈示船員南極不在一括 : Return _
                    "以下の書類の提示・確認が必要となる選挙人が含まれています。↓↓" & _
                    "・選挙人名簿登録証明書"
                Case MessageID.PERSONINF属性不一致交付 : Return _
                    "選挙人の属性が異なります。↓" & _
                    "設定されている選挙人属性に適した画面で交付を行って下さい。↓"
                Case MessageID.PERSONINF属性不一致受理一般 : Return _
                    "選挙人の属性が異なります。↓" & _
                    "設定されている選挙人属性に適した画面で受理を行って下さい。↓"
                Case MessageID.PERSONINF属性不一致受理船員 : Return _
                    "選挙人の属性が異なります。↓" & _
                    "設定されている選挙人属性に適した画面で受理を行って下さい。↓"
                Case MessageID.PERSONINF属性不一致受理南極 : Return _
                    "選挙人の属性が異なります。↓" & _
                    "設定されている選挙人属性に適した画面で受理を行って下さい。↓"
            End Select
        End If
        If (intID >= ID_MIN_SEARCH) And (intID < ID_MIN_ACCEPT) Then
            Select Case intID
                Case MessageID.SEARCHINF条件未設定 : Return "検索条件を入力してください。"
                Case MessageID.SEARCHINF再検索未設定 : Return "前回の検索がありません。"
                Case MessageID.SEARCHINF日付不正 : Return KEY項目名 & "に日付として使用できない値が入力されています。"
                Case MessageID.SEARCHINF検索不可画面属性 : Return "この画面では選挙人属性による検索を行うことはできません。"
                Case MessageID.SEARCHINF検索不可画面バーコード : Return "この画面では、バーコードによる検索を行うことはできません。"
                Case MessageID.SEARCHINF世帯検索不能 : Return "世帯情報による検索を実行できません。↓表示中の情報に世帯の情報が含まれません。"
                Case MessageID.SEARCHINF世帯検索対象未表示 : Return "世帯情報による検索を実行できません。↓人物の検索を行ってください。"
                Case MessageID.SEARCHINF名簿番号入力不正 : Return "使用できない値が入力されています。"
                Case MessageID.SEARCHINF名簿番号入力抜け : Return "検索条件を入力してください。"
                Case MessageID.SEARCHINF入力不可項目入力済み : Return KEY項目名 & "を入力した状態での検索は実行できません。"
                ' Example: with [表示件数] filled by 500, the text reads 検索結果が 500 件を超えています。 followed
                ' by a line break and the second sentence.
                Case MessageID.SEARCHINF抽出件数過多 : Return _
                    "検索結果が " & KEY表示件数 & " 件を超えています。↓" & _
                    "条件を変更して検索をやりなおしてください。"
                Case MessageID.SEARCHINF抽出なし : Return "指定された条件に一致する有権者は登録されていません。"
                Case MessageID.SEARCHINF抽出なしバーコード : Return "指定された条件に一致する有権者は登録されていません。"
                Case MessageID.SEARCHINF抽出なし単身世帯 : Return "世帯情報による検索を実行できません。↓同じ世帯の他の有権者が登録されていません。"
                Case MessageID.SEARCHINF受付可能選挙なし : Return "受付できる選挙がありません。"
                Case MessageID.SEARCHINF受付可能選挙なし交付 : Return "交付できる選挙がありません。"
                Case MessageID.SEARCHINF受付可能選挙なし受理 : Return "受理できる選挙がありません。"
                Case MessageID.SEARCHINF受付可能選挙なし受理南極 : Return "受理できる選挙がありません。"
                Case MessageID.SEARCHINF受付可能選挙なし受理船員 : Return "受理できる選挙がありません。"
                Case MessageID.SEARCHINF受付可能選挙なし返票 : Return "返票できる選挙がありません。"
                ' This text has three placeholders, so only the three-value Show overload fills
                ' them all. In the next two texts [処理] appears twice, and Replace fills both
                ' places with the same value.
                Case MessageID.SEARCHINF受付場所受付不可開票区 : Return _
                    "該当の有権者は、↓" & _
                    KEY受付場所 & " で" & _
                    KEY処理名 & "を行うことはできません。↓" & _
                    KEY受付可能場所 & " で処理を行ってください。"
                Case MessageID.SEARCHINF端末受付不可管轄区 : Return _
                    "該当の有権者は、↓この端末で" & _
                    KEY処理名 & "を行うことはできません。↓" & _
                    KEY受付可能場所 & " で" & KEY処理名 & "を行ってください。"
                Case MessageID.SEARCHINF端末受付不可エリア : Return _
                    "該当の有権者は、↓この端末で" & _
                    KEY処理名 & "を行うことはできません。↓" & _
                    KEY受付可能場所 & " で" & KEY処理名 & "を行ってください。"
                Case MessageID.SEARCHINF期日前対象者 : Return "該当の有権者は、↓期日前投票対象者です。"
                Case MessageID.SEARCHQUS期日前対象者 : Return "該当の有権者は、↓期日前投票対象者です。↓期日前投票を実行しますか？"
                Case MessageID.SEARCHINF不在者対象者 : Return "該当の有権者は、↓不在者投票対象者です。"
                Case MessageID.SEARCHQUS不在者対象者 : Return "該当の有権者は、↓不在者投票対象者です。↓不在者投票を実行しますか？"
                Case MessageID.SEARCHINFコード桁数不正 : Return "コードの入力桁数が不正です。"
            End Select
        End If
        If (intID >= ID_MIN_ACCEPT) And (intID < ID_MIN_PRINT) Then
            Select Case intID
                Case MessageID.ACCEPTINF受付完了期日前 : Return "期日前投票を受付しました。"
                Case MessageID.ACCEPTINF受付完了期日前返票 : Return "期日前投票の返票を受付しました。"
                Case MessageID.ACCEPTINF受付完了当日 : Return "投票を受付しました。"
                Case MessageID.ACCEPTINF受付完了当日返票 : Return "投票の返票を受付しました。"
                Case MessageID.ACCEPTINF受付完了不在直接 : Return "不在者投票を受付しました。"
                Case MessageID.ACCEPTINF受付完了交付 : Return "不在者投票の交付を受付しました。"
                Case MessageID.ACCEPTINF受付完了一括交付 : Return "一括交付を受付しました。"
                Case MessageID.ACCEPTINF受付完了受理 : Return "不在者投票の受理を受付しました。"
                Case MessageID.ACCEPTINF受付完了一括受理 : Return "一括受理を受付しました。"
                Case MessageID.ACCEPTINF受付完了不在返票 : Return "不在者投票の返票を受付しました。"
                Case MessageID.ACCEPTINF受付完了返戻 : Return "入場券返戻を受付しました。"
                Case MessageID.ACCEPTINF受付完了代理 : Return "代理投票の情報を登録しました。"
                Case MessageID.ACCEPTINF受付完了代理更新 : Return "代理投票の情報を更新しました。"
                Case MessageID.ACCEPTINF受付完了再発行 : Return "入場券再発行を受付しました。"
                Case MessageID.ACCEPTINF取消完了 : Return "投票状態を取消しました。"
                Case MessageID.ACCEPTINF取消完了再発行 : Return "入場券の再発行を取り消しました。"
                Case MessageID.ACCEPTINF取消完了返戻 : Return "入場券の返戻を取り消しました。"
                Case MessageID.ACCEPTINF取消完了交付 : Return "交付を取消しました。"
                Case MessageID.ACCEPTINF取消完了受理 : Return "受理を取消しました。"
                Case MessageID.ACCEPTINF取消完了返票 : Return "返票を取消しました。"
                Case MessageID.ACCEPTQUS受付実施 : Return KEY処理名 & "を行いますか？"
                Case MessageID.ACCEPTQUS受付実施一括交付 : Return "一括交付を行います。よろしいですか？"
                Case MessageID.ACCEPTQUS受付実施一括受理 : Return "一括受理を行います。よろしいですか？"
                Case MessageID.ACCEPTQUS受付実施返戻世帯 : Return "同一世帯の全ての有権者に同じ返戻情報を設定します。処理を実行しますか？"
                Case MessageID.ACCEPTQUS拒否実施 : Return "投票拒否を登録します。↓処理を実行しますか？"
                Case MessageID.ACCEPTQUS拒否実施代理 : Return "保存されている代理投票の情報を初期化します。↓処理を実行しますか？"
                Case MessageID.ACCEPTQUS取消実施 : Return "指定された選挙の投票を取消します。↓処理を実行しますか？"
                Case MessageID.ACCEPTQUS取消実施再発行 : Return "入場券の再発行を取り消します。↓処理を実行しますか？"
                Case MessageID.ACCEPTQUS取消実施返戻 : Return "入場券の返戻を取り消します。↓処理を実行しますか？"
                Case MessageID.ACCEPTQUS取消実施返戻世帯 : Return "同一世帯の全ての有権者の返戻情報を初期化します。この処理は取り消せません。処理を実行しますか？"
                Case MessageID.ACCEPTQUS取消実施交付 : Return "指定された選挙の交付を取消します。↓処理を実行しますか？"
                Case MessageID.ACCEPTQUS取消実施受理 : Return "指定された選挙の受理を取消します。↓処理を実行しますか？"
                Case MessageID.ACCEPTQUS取消実施返票 : Return "指定された選挙の返票を取消します。↓処理を実行しますか？"
                Case MessageID.ACCEPTINF不在対象者 : Return _
                    "該当の有権者は、↓" & _
                    "指定された" & KEY処理日名 & "↓" & _
                    "指定された選挙において、不在者投票対象者です。↓" & _
                    "不在者投票を行ってください。"
                Case MessageID.ACCEPTQUS不在対象者 : Return _
                    "該当の有権者は、↓" & _
                    "指定された" & KEY処理日名 & "↓" & _
                    "指定された選挙において、不在者投票対象者です。↓" & _
                    "不在者投票を行いますか？"
                Case MessageID.ACCEPTINF不在対象選挙 : Return _
                    "指定された" & KEY処理日名 & "↓" & _
                    "指定された選挙において、期日前投票を行うことができません。↓" & _
                    "不在者投票を行ってください。"
                Case MessageID.ACCEPTQUS不在対象選挙 : Return _
                    "該当の有権者は、↓" & _
                    "指定された" & KEY処理日名 & "↓" & _
                    "指定された選挙において、不在者投票対象者です。↓" & _
                    "期日前投票を行いますか？"
                Case MessageID.ACCEPTQUS不在対象期日前実施 : Return "期日前投票を実行しますか？"
                Case MessageID.ACCEPTINF期日前対象者 : Return _
                    "該当の有権者は、↓" & _
                    "指定された" & KEY処理日名 & "↓" & _
                    "指定された選挙において、期日前投票対象者です。↓" & _
                    "期日前投票を行ってください。"
                Case MessageID.ACCEPTQUS期日前対象者 : Return _
                    "該当の有権者は、↓" & _
                    "指定された" & KEY処理日名 & "↓" & _
                    "指定された選挙において、期日前投票対象者です。↓" & _
                    "期日前投票を行いますか？"
                Case MessageID.ACCEPTINF期日前対象選挙 : Return _
                    "該当の有権者は、↓" & _
                    "指定された" & KEY処理日名 & "↓" & _
                    "指定された選挙において、不在者投票を行うことができません。↓" & _
                    "期日前投票を行ってください。"
                Case MessageID.ACCEPTQUS期日前対象選挙 : Return _
                    "該当の有権者は、↓" & _
                    "指定された" & KEY処理日名 & "↓" & _
                    "指定された選挙において、期日前投票対象者です。↓" & _
                    "不在者投票を行いますか？"
                Case MessageID.ACCEPTQUS期日前対象不在実施 : Return "不在者投票を行いますか？"
                Case MessageID.ACCEPTINF再発行不可 : Return "入場券再発行を行うことができません。"
                Case MessageID.ACCEPTINF再発行不可処理日 : Return _
                    "指定された" & KEY処理日名 & "では入場券再発行を行うことができません。"
                Case MessageID.ACCEPTQUS本日外受付 : Return KEY処理日名 & "が本日の日付ではありません。↓処理を続けますか？"
                Case MessageID.ACCEPTINF本日外受付当日 : Return "システム日付が執行日以外の日付となっております。確認して下さい。"
                Case MessageID.ACCEPTQUS立会人未設定受付 : Return "投票立会人が設定されていません。↓このまま処理を続行しますか？"
                Case MessageID.ACCEPTQUS代理補助者登録 : Return "代理補助者の登録を行いますか？"
                Case MessageID.ACCEPTINF選挙未選択 : Return "選挙を選択してください。"
                ' The placeholder is written as a literal here instead of KEY処理名. The strings are
                ' equal and getReplaceKey lists KEY処理名 for this ID, so it is still filled.
                Case MessageID.ACCEPTINF不可選挙選択 : Return "[処理]を行うことができない選挙が選択されています。"
                Case MessageID.ACCEPTINF不可選挙選択取消 : Return "処理できない選挙が選択されています。"
                Case MessageID.ACCEPTINF受付日未指定 : Return KEY処理日名 & "入力欄が指定されていません。"
                Case MessageID.ACCEPTINF日付入力不正 : Return KEY項目名 & "に日付として使用できない値が入力されています。"
                Case MessageID.ACCEPTINF項目未入力 : Return KEY項目名 & "を入力してください。"
                Case MessageID.ACCEPTINF項目未指定 : Return KEY項目名 & "を指定してください。"
                Case MessageID.ACCEPTINF項目未選択 : Return KEY項目名 & "を選択してください。"
                Case MessageID.ACCEPTINF期日前不可端末 : Return "この端末では、期日前投票の受付は行えません。"
                Case MessageID.ACCEPTINF期日前拒否不可端末 : Return "この端末では、期日前投票の投票拒否の受付は行えません。"
                Case MessageID.ACCEPTINF当日不可端末 : Return "この端末では、投票の受付は行えません。"
                Case MessageID.ACCEPTINF当日拒否不可端末 : Return "この端末では、投票拒否の受付は行えません。"
                Case MessageID.ACCEPTINF当日不可選挙選択 : Return "指定された選挙では投票を行うことができません。"
                Case MessageID.ACCEPTINF拒否不可画面 : Return "この画面では投票拒否の登録を行うことはできません。"
                Case MessageID.ACCEPTINF代理登録不可画面 : Return "この画面で代理情報の登録を行うことはできません。"
                Case MessageID.ACCEPTINF代理投票未実行 : Return "代理投票済みの選挙がありません。"
                Case MessageID.ACCEPTINF代理投票済未選択 : Return "代理投票済みの選挙を選択してください。"
                Case MessageID.ACCEPTINF代理済投票以外選択 : Return "代理投票済でない選挙が含まれています。↓指定した選挙を確認してください。"
                Case MessageID.ACCEPTINF返戻理由変更不可 : Return "入場券返戻理由を変更する事はできません。"
                Case MessageID.ACCEPTINF返戻日変更不可 : Return "入場券返戻日を変更する事はできません。"
                Case MessageID.ACCEPTINF世帯一括件数過多 : Return _
                    "該当する世帯情報が " & KEY表示件数 & " 件を超えています。↓" & _
                    "この画面では処理を行えません。"
                Case MessageID.ACCEPTINF世帯一括該当なし : Return "指定された条件に一致する世帯情報は登録されていません。"
                Case MessageID.ACCEPTINF送付先内容確認 : Return "送付先住所は次のように登録されました。"
                Case MessageID.ACCEPTINF送付先内容確認未入力 : Return "送付先住所が未入力です。"
                Case MessageID.ACCEPTINF取消不可画面 : Return "この画面では取り消し処理を行うことはできません。"
                Case MessageID.ACCEPTINF取消投票未実行 : Return "処理を行う投票情報がありません。"
                Case MessageID.ACCEPTINF取消返戻未実行 : Return "処理を行う入場券の情報がありません。"
                Case MessageID.ACCEPTINF取消返戻未実行世帯 : Return "処理を行う入場券の情報がない投票人が含まれています。↓この画面では処理を行うことはできません。"
                Case MessageID.ACCEPTINF取消返戻再発行済世帯 : Return "入場券の再発行が行われている投票人が含まれています。↓この画面では処理を行うことはできません。"
                Case MessageID.ACCEPTINF取消交付以外 : Return "投票状態が交付以外の方は取消処理を行う事ができません。"
                Case MessageID.ACCEPTINF取消受理以外 : Return "投票状態が受理以外の方は取消処理を行う事ができません。"
                Case MessageID.ACCEPTINF取消返票以外 : Return "投票状態が棄権以外の方は取消処理を行う事ができません。"
                Case MessageID.ACCEPTINF取消当日以外 : Return "投票状態が当日・交付・返票以外の方は取消処理を行う事ができません。"
            End Select
        End If
        If (intID >= ID_MIN_PRINT) And (intID < ID_MIN_OTHER) Then
            Select Case intID
                Case MessageID.PRINTQUSラベル実行バーコード : Return "ラベル印刷を実行しますか？"
                Case MessageID.PRINTQUSラベル実行宛名施設 : Return "宛名ラベルの印刷を実行しますか？"
                Case MessageID.PRINTQUSラベル実行宛名個人 : Return "宛名ラベルの印刷を実行しますか？"
                Case MessageID.PRINTQUSラベル実行宛名送付先 : Return "宛名ラベルの印刷を実行しますか？"
                Case MessageID.PRINTQUSラベル実行宛名異動先 : Return "宛先として異動先の住所を使用します。↓宛名ラベルの印刷を実行しますか？"
                Case MessageID.PRINTQUS実行入場券 : Return "入場券印刷を実行しますか？"
                Case MessageID.PRINTQUS転用登録再発行日処理日 : Return "入場券再発行日が登録されていません。↓入場券再発行日として本日の日付を登録しますか？"
                Case MessageID.PRINTQUS転用登録再発行日返戻日 : Return "入場券再発行日として返戻日と同じ値を登録しますか？"
                Case MessageID.PRINTINFラベル実行不可画面 : Return "この画面ではラベルの印刷を行えません。"
                Case MessageID.PRINTINF宛名施設該当なし : Return "指定された施設は登録されていません。"
                Case MessageID.PRINTINF宛名送付先情報なし : Return "印刷対象となる情報がありません。"
                Case MessageID.PRINTINFバーコード対象未指定 : Return "印刷対象となる情報がありません。"
                Case MessageID.PRINTINF宣誓書対象未指定 : Return "印刷対象となる情報がありません。"
                Case MessageID.PRINTINF不在対象未指定 : Return "対象となる情報がありません。"
                Case MessageID.PRINTINF項目未指定 : Return "[項目名]を指定してください。"
                Case MessageID.PRINTINF返戻受付なし : Return "入場券の返戻受付を行ってください。"
                Case MessageID.PRINTINF再発行受付なし : Return "入場券の再発行の受付を行ってください。"
            End Select
        End If
        If (intID >= ID_MIN_OTHER) And (intID < (ID_MIN_OTHER + ID_STEP)) Then
            Select Case intID
                ' The F3 and F4 texts carry a second placeholder for the key label, filled by the
                ' second value passed to Show.
                Case MessageID.OTHERQUS画面消去確認F3 : Return KEY処理名 & "を行っていません。↓" & _
                    KEYF3クリア & "を実行しますか？"
                Case MessageID.OTHERQUS画面消去確認F4 : Return KEY処理名 & "を行っていません。↓" & _
                    KEYF4クリア & "を実行しますか？"
                Case MessageID.OTHERQUS画面消去確認ESC : Return KEY処理名 & "を行っていません。↓画面クリアを実行しますか？"
                Case MessageID.OTHERQUS編集破棄 : Return "編集中の画面を終了しますか？"
                Case MessageID.OTHERQUS編集破棄施設選択実施 : Return "編集中の画面を終了して、次の施設を検索しますか？"
                Case MessageID.OTHERQUS編集破棄画面終了 : Return "編集中の情報を保存せずに画面を閉じますか？"
                Case MessageID.OTHERINFバーコード読取受付 : Return KEY処理名 & "が正常に行われませんでした。↓もう一度" & KEY処理名 & "ボタンをクリックしてください。"
                Case MessageID.OTHERQUSバーコード検索による破棄確認 : Return KEY処理名 & "を行っていません。↓検索を実行しますか？"
                Case MessageID.OTHERQUS選挙人指定追加 : Return "検索した選挙人を表に追加しますか？"
                Case MessageID.OTHERQUS選挙人指定解除 : Return "選択した選挙人を表から削除しますか？"
                Case MessageID.OTHERINF選挙人交付済なし : Return "交付済みの選挙人がおりません。"
                ' [統計時刻] is filled per call by the caller's first value. The related completion
                ' text and the no-data text use the same key.
                Case MessageID.OTHERQUS当日投票数更新確認 : Return KEY統計時刻 & "の時間別報告状況を更新します。↓更新して宜しいですか？"
                Case MessageID.OTHERQUS当日投票数更新完了 : Return KEY統計時刻 & "の時間別報告状況を更新しました。"
                Case MessageID.OTHERINF当日投票数システム日付不正 : Return "システム日付が執行日以外の日付となっております。確認して下さい。"
                Case MessageID.OTHERINF当日投票数該当情報なし : Return KEY統計時刻 & "より前の時刻で当日投票を行った人が存在しません。"
                Case MessageID.OTHERINF世帯情報使用不可端末 : Return "この端末では、世帯の情報を利用した一括処理を行うことはできません。"
                Case MessageID.OTHERINF施設番号不正 : Return "施設番号が間違っています。"
                Case MessageID.OTHERINF施設番号未登録 : Return "入力された施設番号に対応する施設の情報が登録されていません。"
                Case MessageID.OTHERINF選挙人指定重複 : Return "すでに選ばれています。"
                Case MessageID.OTHERINF項目未入力 : Return KEY項目名 & "を入力してください。"
                Case MessageID.OTHERINF項目未選択 : Return KEY項目名 & "を選択してください。"
                Case MessageID.OTHERINF項目入力値不正 : Return KEY項目名 & "に使用できない値が設定されています。"
                Case MessageID.OTHERINF項目選択不能 : Return KEY項目名 & "の選択ができませんでした。"
            End Select
        End If
        Return String.Empty
    End Function
    ''' <summary>
    ''' Minimum user level at which GetEditList offers the entry for editing. A Case with no
    ''' statement ends the Select without returning, so those IDs reach the final EDIT_LOCK_LEVEL.
    ''' For example, PERSONINF新住所地未登録 is locked, while PERSONINF再転入回復日あり on the next line gets
    ''' LEVEL_MASTER.
    ''' </summary>
    Private Function getEditableLevel(ByRef intID As MessageID) As Integer
        If (intID >= ID_MIN_PERSON) And (intID < ID_MIN_SEARCH) Then
            Select Case intID
                Case MessageID.PERSONINFメモ : Return UserAccount.LEVEL_MASTER
                Case MessageID.PERSONINF受付済 : Return UserAccount.LEVEL_MASTER
                ' VB does not fall from one Case into the next, so this empty Case does not share
                ' the LEVEL_MASTER of the following line.
                Case MessageID.PERSONINF新住所地未登録
                Case MessageID.PERSONINF再転入回復日あり : Return UserAccount.LEVEL_MASTER
                Case MessageID.PERSONINF書類呈示引続居住証明 : Return UserAccount.LEVEL_MASTER
                Case MessageID.PERSONINF書類呈示船員南極 : Return UserAccount.LEVEL_MASTER
                Case MessageID.PERSONINF書類呈示船員南極不在一括 : Return UserAccount.LEVEL_MASTER
                Case MessageID.PERSONINF属性不一致交付
                Case MessageID.PERSONINF属性不一致受理一般
                Case MessageID.PERSONINF属性不一致受理船員 : Return UserAccount.LEVEL_MASTER
                Case MessageID.PERSONINF属性不一致受理南極 : Return UserAccount.LEVEL_MASTER
            End Select
        End If
        If (intID >= ID_MIN_SEARCH) And (intID < ID_MIN_ACCEPT) Then
            Select Case intID
                Case MessageID.SEARCHINFコード桁数不正 : Return EDIT_LOCK_LEVEL
                Case MessageID.SEARCHINF条件未設定 : Return EDIT_LOCK_LEVEL
                Case MessageID.SEARCHINF再検索未設定 : Return EDIT_LOCK_LEVEL
                Case MessageID.SEARCHINF日付不正 : Return EDIT_LOCK_LEVEL
                Case MessageID.SEARCHINF検索不可画面属性 : Return EDIT_LOCK_LEVEL
                Case MessageID.SEARCHINF検索不可画面バーコード : Return EDIT_LOCK_LEVEL
                Case MessageID.SEARCHINF世帯検索不能 : Return EDIT_LOCK_LEVEL
                Case MessageID.SEARCHINF世帯検索対象未表示 : Return EDIT_LOCK_LEVEL
                Case MessageID.SEARCHINF名簿番号入力不正 : Return EDIT_LOCK_LEVEL
                Case MessageID.SEARCHINF名簿番号入力抜け : Return EDIT_LOCK_LEVEL
                Case MessageID.SEARCHINF入力不可項目入力済み : Return EDIT_LOCK_LEVEL
                Case MessageID.SEARCHINF抽出件数過多 : Return EDIT_LOCK_LEVEL
                ' Among SEARCH IDs, only the no-result, no-election, location-restriction and
                ' target-person cases are editable at master level.
                Case MessageID.SEARCHINF抽出なし : Return UserAccount.LEVEL_MASTER
                Case MessageID.SEARCHINF抽出なしバーコード : Return UserAccount.LEVEL_MASTER
                Case MessageID.SEARCHINF抽出なし単身世帯 : Return EDIT_LOCK_LEVEL
                Case MessageID.SEARCHINF受付可能選挙なし : Return UserAccount.LEVEL_MASTER
                Case MessageID.SEARCHINF受付可能選挙なし交付 : Return EDIT_LOCK_LEVEL
                Case MessageID.SEARCHINF受付可能選挙なし受理 : Return EDIT_LOCK_LEVEL
                Case MessageID.SEARCHINF受付可能選挙なし受理南極 : Return EDIT_LOCK_LEVEL
                Case MessageID.SEARCHINF受付可能選挙なし受理船員 : Return EDIT_LOCK_LEVEL
                Case MessageID.SEARCHINF受付可能選挙なし返票 : Return EDIT_LOCK_LEVEL
                Case MessageID.SEARCHINF受付場所受付不可開票区 : Return UserAccount.LEVEL_MASTER
                Case MessageID.SEARCHINF端末受付不可管轄区 : Return UserAccount.LEVEL_MASTER
                Case MessageID.SEARCHINF端末受付不可エリア : Return UserAccount.LEVEL_MASTER
                Case MessageID.SEARCHINF期日前対象者 : Return EDIT_LOCK_LEVEL
                Case MessageID.SEARCHQUS期日前対象者 : Return UserAccount.LEVEL_MASTER
                Case MessageID.SEARCHINF不在者対象者 : Return UserAccount.LEVEL_MASTER
                Case MessageID.SEARCHQUS不在者対象者 : Return UserAccount.LEVEL_MASTER
            End Select
        End If
        If (intID >= ID_MIN_ACCEPT) And (intID < ID_MIN_PRINT) Then
            Select Case intID
                Case MessageID.ACCEPTINF受付完了期日前 : Return UserAccount.LEVEL_MASTER
                Case MessageID.ACCEPTINF受付完了期日前返票 : Return EDIT_LOCK_LEVEL
                Case MessageID.ACCEPTINF受付完了当日 : Return UserAccount.LEVEL_MASTER
                Case MessageID.ACCEPTINF受付完了当日返票 : Return EDIT_LOCK_LEVEL
                Case MessageID.ACCEPTINF受付完了不在直接 : Return EDIT_LOCK_LEVEL
                Case MessageID.ACCEPTINF受付完了交付 : Return EDIT_LOCK_LEVEL
                Case MessageID.ACCEPTINF受付完了一括交付 : Return EDIT_LOCK_LEVEL
                Case MessageID.ACCEPTINF受付完了受理 : Return EDIT_LOCK_LEVEL
                Case MessageID.ACCEPTINF受付完了一括受理 : Return EDIT_LOCK_LEVEL
                Case MessageID.ACCEPTINF受付完了不在返票 : Return EDIT_LOCK_LEVEL
                Case MessageID.ACCEPTINF受付完了返戻 : Return EDIT_LOCK_LEVEL
                Case MessageID.ACCEPTINF受付完了代理 : Return EDIT_LOCK_LEVEL
                Case MessageID.ACCEPTINF受付完了代理更新 : Return EDIT_LOCK_LEVEL
                Case MessageID.ACCEPTINF受付完了再発行 : Return EDIT_LOCK_LEVEL
                Case MessageID.ACCEPTINF取消完了 : Return EDIT_LOCK_LEVEL
                Case MessageID.ACCEPTINF取消完了再発行 : Return EDIT_LOCK_LEVEL
                Case MessageID.ACCEPTINF取消完了返戻 : Return EDIT_LOCK_LEVEL
                Case MessageID.ACCEPTINF取消完了交付 : Return EDIT_LOCK_LEVEL
                Case MessageID.ACCEPTINF取消完了受理 : Return EDIT_LOCK_LEVEL
                Case MessageID.ACCEPTINF取消完了返票 : Return EDIT_LOCK_LEVEL
                Case MessageID.ACCEPTQUS受付実施 : Return EDIT_LOCK_LEVEL
                Case MessageID.ACCEPTQUS受付実施一括交付 : Return EDIT_LOCK_LEVEL
                Case MessageID.ACCEPTQUS受付実施一括受理 : Return EDIT_LOCK_LEVEL
                Case MessageID.ACCEPTQUS受付実施返戻世帯 : Return EDIT_LOCK_LEVEL
                Case MessageID.ACCEPTQUS拒否実施 : Return EDIT_LOCK_LEVEL
                Case MessageID.ACCEPTQUS拒否実施代理 : Return EDIT_LOCK_LEVEL
                Case MessageID.ACCEPTQUS取消実施 : Return EDIT_LOCK_LEVEL
                Case MessageID.ACCEPTQUS取消実施再発行 : Return EDIT_LOCK_LEVEL
                Case MessageID.ACCEPTQUS取消実施返戻 : Return EDIT_LOCK_LEVEL
                Case MessageID.ACCEPTQUS取消実施返戻世帯 : Return EDIT_LOCK_LEVEL
                Case MessageID.ACCEPTQUS取消実施交付 : Return EDIT_LOCK_LEVEL
                Case MessageID.ACCEPTQUS取消実施受理 : Return EDIT_LOCK_LEVEL
                Case MessageID.ACCEPTQUS取消実施返票 : Return EDIT_LOCK_LEVEL
                Case MessageID.ACCEPTINF不在対象者 : Return EDIT_LOCK_LEVEL
                Case MessageID.ACCEPTQUS不在対象者 : Return EDIT_LOCK_LEVEL
                Case MessageID.ACCEPTINF不在対象選挙 : Return EDIT_LOCK_LEVEL
                Case MessageID.ACCEPTQUS不在対象選挙 : Return EDIT_LOCK_LEVEL
                Case MessageID.ACCEPTQUS不在対象期日前実施 : Return EDIT_LOCK_LEVEL
                Case MessageID.ACCEPTINF期日前対象者 : Return EDIT_LOCK_LEVEL
                Case MessageID.ACCEPTQUS期日前対象者 : Return EDIT_LOCK_LEVEL
                Case MessageID.ACCEPTINF期日前対象選挙 : Return EDIT_LOCK_LEVEL
                Case MessageID.ACCEPTQUS期日前対象選挙 : Return EDIT_LOCK_LEVEL
                Case MessageID.ACCEPTQUS期日前対象不在実施 : Return EDIT_LOCK_LEVEL
                Case MessageID.ACCEPTINF再発行不可 : Return EDIT_LOCK_LEVEL
                Case MessageID.ACCEPTINF再発行不可処理日 : Return EDIT_LOCK_LEVEL
                Case MessageID.ACCEPTQUS本日外受付 : Return EDIT_LOCK_LEVEL
                Case MessageID.ACCEPTINF本日外受付当日 : Return EDIT_LOCK_LEVEL
                Case MessageID.ACCEPTQUS立会人未設定受付 : Return EDIT_LOCK_LEVEL
                Case MessageID.ACCEPTQUS代理補助者登録 : Return EDIT_LOCK_LEVEL
                Case MessageID.ACCEPTINF選挙未選択 : Return EDIT_LOCK_LEVEL
                Case MessageID.ACCEPTINF不可選挙選択 : Return EDIT_LOCK_LEVEL
                Case MessageID.ACCEPTINF不可選挙選択取消 : Return EDIT_LOCK_LEVEL
                Case MessageID.ACCEPTINF受付日未指定 : Return EDIT_LOCK_LEVEL
                Case MessageID.ACCEPTINF日付入力不正 : Return EDIT_LOCK_LEVEL
                Case MessageID.ACCEPTINF項目未入力 : Return EDIT_LOCK_LEVEL
                Case MessageID.ACCEPTINF項目未指定 : Return EDIT_LOCK_LEVEL
                Case MessageID.ACCEPTINF項目未選択 : Return EDIT_LOCK_LEVEL
                Case MessageID.ACCEPTINF期日前不可端末 : Return EDIT_LOCK_LEVEL
                Case MessageID.ACCEPTINF期日前拒否不可端末 : Return EDIT_LOCK_LEVEL
                Case MessageID.ACCEPTINF当日不可端末 : Return EDIT_LOCK_LEVEL
                Case MessageID.ACCEPTINF当日拒否不可端末 : Return EDIT_LOCK_LEVEL
                Case MessageID.ACCEPTINF当日不可選挙選択 : Return EDIT_LOCK_LEVEL
                Case MessageID.ACCEPTINF拒否不可画面 : Return EDIT_LOCK_LEVEL
                Case MessageID.ACCEPTINF代理登録不可画面 : Return EDIT_LOCK_LEVEL
                Case MessageID.ACCEPTINF代理投票未実行 : Return EDIT_LOCK_LEVEL
                Case MessageID.ACCEPTINF代理投票済未選択 : Return EDIT_LOCK_LEVEL
                Case MessageID.ACCEPTINF代理済投票以外選択 : Return EDIT_LOCK_LEVEL
                Case MessageID.ACCEPTINF返戻理由変更不可 : Return EDIT_LOCK_LEVEL
                Case MessageID.ACCEPTINF返戻日変更不可 : Return EDIT_LOCK_LEVEL
                Case MessageID.ACCEPTINF世帯一括件数過多 : Return EDIT_LOCK_LEVEL
                Case MessageID.ACCEPTINF世帯一括該当なし : Return EDIT_LOCK_LEVEL
                Case MessageID.ACCEPTINF送付先内容確認 : Return EDIT_LOCK_LEVEL
                Case MessageID.ACCEPTINF送付先内容確認未入力 : Return EDIT_LOCK_LEVEL
                Case MessageID.ACCEPTINF取消不可画面 : Return EDIT_LOCK_LEVEL
                Case MessageID.ACCEPTINF取消投票未実行 : Return EDIT_LOCK_LEVEL
                Case MessageID.ACCEPTINF取消返戻未実行 : Return EDIT_LOCK_LEVEL
                Case MessageID.ACCEPTINF取消返戻未実行世帯 : Return EDIT_LOCK_LEVEL
                Case MessageID.ACCEPTINF取消返戻再発行済世帯 : Return EDIT_LOCK_LEVEL
                Case MessageID.ACCEPTINF取消交付以外 : Return EDIT_LOCK_LEVEL
                Case MessageID.ACCEPTINF取消受理以外 : Return EDIT_LOCK_LEVEL
                Case MessageID.ACCEPTINF取消返票以外
                Case MessageID.ACCEPTINF取消当日以外
            End Select
        End If
        ' No Case in this block returns a value, so every PRINT ID is locked.
        If (intID >= ID_MIN_PRINT) And (intID < ID_MIN_OTHER) Then
            Select Case intID
                Case MessageID.PRINTQUSラベル実行バーコード
                Case MessageID.PRINTQUSラベル実行宛名施設
                Case MessageID.PRINTQUSラベル実行宛名個人
                Case MessageID.PRINTQUSラベル実行宛名送付先
                Case MessageID.PRINTQUSラベル実行宛名異動先
                Case MessageID.PRINTQUS実行入場券
                Case MessageID.PRINTQUS転用登録再発行日処理日
                Case MessageID.PRINTQUS転用登録再発行日返戻日
                Case MessageID.PRINTINFラベル実行不可画面
                Case MessageID.PRINTINF宛名施設該当なし
                Case MessageID.PRINTINF宛名送付先情報なし
                Case MessageID.PRINTINFバーコード対象未指定
                Case MessageID.PRINTINF宣誓書対象未指定
                Case MessageID.PRINTINF不在対象未指定
                Case MessageID.PRINTINF項目未指定
                Case MessageID.PRINTINF返戻受付なし
                Case MessageID.PRINTINF再発行受付なし
            End Select
        End If
        ' In the OTHER block, only the three clear prompts and the two barcode entries return
        ' LEVEL_MASTER.
        If (intID >= ID_MIN_OTHER) And (intID < (ID_MIN_OTHER + ID_STEP)) Then
            Select Case intID
                Case MessageID.OTHERQUS画面消去確認F3 : Return UserAccount.LEVEL_MASTER
                Case MessageID.OTHERQUS画面消去確認F4 : Return UserAccount.LEVEL_MASTER
                Case MessageID.OTHERQUS画面消去確認ESC : Return UserAccount.LEVEL_MASTER
                Case MessageID.OTHERQUS編集破棄
                Case MessageID.OTHERQUS編集破棄施設選択実施
                Case MessageID.OTHERQUS編集破棄画面終了
                Case MessageID.OTHERINFバーコード読取受付 : Return UserAccount.LEVEL_MASTER
                Case MessageID.OTHERQUSバーコード検索による破棄確認 : Return UserAccount.LEVEL_MASTER
                Case MessageID.OTHERQUS選挙人指定追加
                Case MessageID.OTHERQUS選挙人指定解除
                Case MessageID.OTHERINF選挙人交付済なし
                Case MessageID.OTHERQUS当日投票数更新確認
                Case MessageID.OTHERQUS当日投票数更新完了
                Case MessageID.OTHERINF当日投票数システム日付不正
                Case MessageID.OTHERINF当日投票数該当情報なし
                Case MessageID.OTHERINF世帯情報使用不可端末
                Case MessageID.OTHERINF施設番号不正
                Case MessageID.OTHERINF施設番号未登録
                Case MessageID.OTHERINF選挙人指定重複
                Case MessageID.OTHERINF項目未入力
                Case MessageID.OTHERINF項目未選択
                Case MessageID.OTHERINF項目入力値不正
                Case MessageID.OTHERINF項目選択不能
            End Select
        End If
        ' The lock level is also the result for IDs outside every block.
        Return EDIT_LOCK_LEVEL
    End Function

    ''' <summary>
    ''' Returns False only for the two household-wide return entries, which are also the two
    ''' STATUSBAR entries of the ACCEPT block. The flag goes straight into the MessageValue
    ''' constructor, and every other ID gets True.
    ''' </summary>
    Private Function getEditShowKind(ByRef intID As MessageID) As Boolean
        If (intID >= ID_MIN_ACCEPT) And (intID < ID_MIN_PRINT) Then
            Select Case intID
                Case MessageID.ACCEPTQUS受付実施返戻世帯 : Return False
                Case MessageID.ACCEPTQUS取消実施返戻世帯 : Return False
            End Select
        End If
        Return True
    End Function
    ''' <summary>
    ''' Only the memo entry returns False. All other IDs, including unknown ones, return True.
    ''' </summary>
    Private Function getEditText(ByRef intID As MessageID) As Boolean
        If (intID >= ID_MIN_PERSON) And (intID < ID_MIN_SEARCH) Then
            Select Case intID
                Case MessageID.PERSONINFメモ : Return False
            End Select
        End If
        Return True
    End Function
    ''' <summary>
    ''' False for the memo entry and for the same two ACCEPT entries as getEditShowKind; True for
    ''' everything else.
    ''' </summary>
    Private Function getEditIcon(ByRef intID As MessageID) As Boolean
        If (intID >= ID_MIN_PERSON) And (intID < ID_MIN_SEARCH) Then
            Select Case intID
                Case MessageID.PERSONINFメモ : Return False
            End Select
        End If
        If (intID >= ID_MIN_ACCEPT) And (intID < ID_MIN_PRINT) Then
            Select Case intID
                Case MessageID.ACCEPTQUS受付実施返戻世帯 : Return False
                Case MessageID.ACCEPTQUS取消実施返戻世帯 : Return False
            End Select
        End If
        Return True
    End Function
    ''' <summary>
    ''' Same ID set as getEditIcon: the memo entry and the two household-wide ACCEPT entries return
    ''' False.
    ''' </summary>
    Private Function getEditBox(ByRef intID As MessageID) As Boolean
        If (intID >= ID_MIN_PERSON) And (intID < ID_MIN_SEARCH) Then
            Select Case intID
                Case MessageID.PERSONINFメモ : Return False
            End Select
        End If
        If (intID >= ID_MIN_ACCEPT) And (intID < ID_MIN_PRINT) Then
            Select Case intID
                Case MessageID.ACCEPTQUS受付実施返戻世帯 : Return False
                Case MessageID.ACCEPTQUS取消実施返戻世帯 : Return False
            End Select
        End If
        Return True
    End Function
    ''' <summary>
    ''' Explanatory text per ID, passed to the constructor along with getName. Cases without a
    ''' statement and unlisted IDs, such as PERSONINF属性不一致受理一般, return an empty string. The
    ''' placeholder constants here only describe themselves and are never replaced, because
    ''' getMessageText works on the entry's Text alone.
    ''' </summary>
    Private Function getExplanation(ByRef intID As MessageID) As String
        If (intID >= ID_MIN_PERSON) And (intID < ID_MIN_SEARCH) Then
            Select Case intID
                ' The memo explanation says that only the display state, flashing and sound matter
                ' for this entry. This agrees with getMessageText discarding the stored text for
                ' the memo.
                Case MessageID.PERSONINFメモ : Return "選挙人に対するメモ情報の、検索時の表示状態を指定します。表示状態と背景画像の点滅・音声再生以外の情報は設定しても無視されます。"
                Case MessageID.PERSONINF受付済 : Return "検索された選挙人が、既に何らかの受付処理を行っている場合に表示されます。実施済みの処理の詳細が続いて表示されます。"
                Case MessageID.PERSONINF新住所地未登録 : Return _
                    "検索された選挙人が県内転出から３か月以上経過して執行日を迎える状態になっており、" & _
                    "なおかつ新住所地とはなっていない場合に表示されます。"
                Case MessageID.PERSONINF再転入回復日あり : Return _
                    "検索された選挙人が再転入回復日を過ぎれば受付可能となる場合に表示されます。" & _
                    KEY再転入回復日 & "の部分は実際の該当する日付に置き換えられます。"
                Case MessageID.PERSONINF書類呈示引続居住証明 : Return "引続居住証明の呈示が必要な場合に表示されます。"
                Case MessageID.PERSONINF書類呈示船員南極 : Return "受付画面で検索された選挙人の属性が船員・南極となる場合に表示されます。"
                Case MessageID.PERSONINF書類呈示船員南極不在一括 : Return "不在者投票の一括交付画面で属性が船員・南極となる選挙人が含まれる場合に表示されます。"
                Case MessageID.PERSONINF属性不一致交付 : Return "船員投票の交付画面で検索された選挙人の属性が船員とは異なっており、基本設定で属性の異なる選挙人の受付を禁止している場合に表示されます。"
                Case MessageID.PERSONINF属性不一致受理南極 : Return "南極投票の受理画面で検索された選挙人の属性が南極とは異なっており、基本設定で属性の異なる選挙人の受付を禁止している場合に表示されます。"
                Case MessageID.PERSONINF属性不一致受理船員 : Return "船員投票の受理画面で検索された選挙人の属性が船員とは異なっており、基本設定で属性の異なる選挙人の受付を禁止している場合に表示されます。"
            End Select
        End If
        If (intID >= ID_MIN_SEARCH) And (intID < ID_MIN_ACCEPT) Then
            Select Case intID
                ' Empty Cases in this block leave most SEARCH IDs with an empty explanation.
                Case MessageID.SEARCHINFコード桁数不正
                Case MessageID.SEARCHINF条件未設定
                Case MessageID.SEARCHINF再検索未設定
                Case MessageID.SEARCHINF日付不正
                Case MessageID.SEARCHINF検索不可画面属性
                Case MessageID.SEARCHINF検索不可画面バーコード
                Case MessageID.SEARCHINF世帯検索不能
                Case MessageID.SEARCHINF世帯検索対象未表示
                Case MessageID.SEARCHINF名簿番号入力不正
                Case MessageID.SEARCHINF名簿番号入力抜け
                Case MessageID.SEARCHINF入力不可項目入力済み
                Case MessageID.SEARCHINF抽出件数過多
                Case MessageID.SEARCHINF抽出なし : Return "入力された検索条件に一致する選挙人が登録されていなかった場合に表示されます。"
                Case MessageID.SEARCHINF抽出なしバーコード : Return "入力されたバーコードに該当する選挙人が登録されていなかった場合に表示されます。"
                Case MessageID.SEARCHINF抽出なし単身世帯
                Case MessageID.SEARCHINF受付可能選挙なし : Return "検索された選挙人が、受付できる選挙がなかった場合に表示されます。"
                Case MessageID.SEARCHINF受付可能選挙なし交付
                Case MessageID.SEARCHINF受付可能選挙なし受理
                Case MessageID.SEARCHINF受付可能選挙なし受理南極
                Case MessageID.SEARCHINF受付可能選挙なし受理船員
                Case MessageID.SEARCHINF受付可能選挙なし返票
                Case MessageID.SEARCHINF受付場所受付不可開票区 : Return _
                    "検索された選挙人が、端末に設定された受付場所では受付できない開票区に" & _
                    "所属していた場合に表示されます。" & _
                    KEY受付場所 & "には端末が設定されている受付場所の名前が、" & _
                    KEY受付可能場所 & "には受付可能な受付場所名が表示され、" & _
                    KEY処理名 & "には検索を行った画面の処理の名前が表示されます(「受付」等)。"
                Case MessageID.SEARCHINF端末受付不可管轄区 : Return _
                    "検索された選挙人が、端末の設定とは異なる行政区または開票区に所属していた場合に表示されます。" & _
                    KEY受付可能場所 & "には受付可能な行政区または開票区が表示され、" & _
                    KEY処理名 & "には検索を行った画面の処理の名前が表示されます(「受付」等)。"
                Case MessageID.SEARCHINF端末受付不可エリア : Return _
                    "検索された選挙人が、端末に設定された受付場所エリアでは受付できない場所IDに" & _
                    "所属していた場合に表示されます。" & _
                    KEY受付場所 & "には端末が設定されている受付場所の名前が、" & _
                    KEY受付可能場所 & "には受付可能な受付場所名が表示され、" & _
                    KEY処理名 & "には検索を行った画面の処理の名前が表示されます(「受付」等)。"
                Case MessageID.SEARCHINF期日前対象者 : Return _
                    "不在者投票の投票所受付画面で、検索された選挙人が期日前投票可能・かつ" & _
                    "期日前投票受付画面を自動表示しない場合に表示されます。"
                Case MessageID.SEARCHQUS期日前対象者 : Return _
                    "不在者投票の投票所受付画面で、検索された選挙人が期日前投票可能・かつ" & _
                    "期日前投票受付画面を自動表示する場合に表示されます。"
                Case MessageID.SEARCHINF不在者対象者 : Return _
                    "期日前投票の受付画面で、検索された選挙人が不在者投票しかできない場合・かつ" & _
                    "不在者投票の投票所受付画面を自動表示しない場合に表示されます。"
                Case MessageID.SEARCHQUS不在者対象者 : Return _
                    "期日前投票の受付画面で、検索された選挙人が不在者投票しかできない場合・かつ" & _
                    "不在者投票の投票所受付画面を自動表示する場合に表示されます。"
            End Select
        End If
        If (intID >= ID_MIN_ACCEPT) And (intID < ID_MIN_PRINT) Then
            Select Case intID
                Case MessageID.ACCEPTINF受付完了期日前 : Return "期日前投票の受付を完了した場合に表示されます。"
                Case MessageID.ACCEPTINF受付完了期日前返票
                Case MessageID.ACCEPTINF受付完了当日 : Return "当日投票の受付を完了した場合に表示されます。"
                Case MessageID.ACCEPTINF受付完了当日返票
                Case MessageID.ACCEPTINF受付完了不在直接
                Case MessageID.ACCEPTINF受付完了交付
                Case MessageID.ACCEPTINF受付完了一括交付
                Case MessageID.ACCEPTINF受付完了受理
                Case MessageID.ACCEPTINF受付完了一括受理
                Case MessageID.ACCEPTINF受付完了不在返票
                Case MessageID.ACCEPTINF受付完了返戻
                Case MessageID.ACCEPTINF受付完了代理
                Case MessageID.ACCEPTINF受付完了代理更新
                Case MessageID.ACCEPTINF受付完了再発行
                Case MessageID.ACCEPTINF取消完了
                Case MessageID.ACCEPTINF取消完了再発行
                Case MessageID.ACCEPTINF取消完了返戻
                Case MessageID.ACCEPTINF取消完了交付
                Case MessageID.ACCEPTINF取消完了受理
                Case MessageID.ACCEPTINF取消完了返票
                Case MessageID.ACCEPTQUS受付実施
                Case MessageID.ACCEPTQUS受付実施一括交付
                Case MessageID.ACCEPTQUS受付実施一括受理
                Case MessageID.ACCEPTQUS受付実施返戻世帯
                Case MessageID.ACCEPTQUS拒否実施
                Case MessageID.ACCEPTQUS拒否実施代理
                Case MessageID.ACCEPTQUS取消実施
                Case MessageID.ACCEPTQUS取消実施再発行
                Case MessageID.ACCEPTQUS取消実施返戻
                Case MessageID.ACCEPTQUS取消実施返戻世帯
                Case MessageID.ACCEPTQUS取消実施交付
                Case MessageID.ACCEPTQUS取消実施受理
                Case MessageID.ACCEPTQUS取消実施返票
                Case MessageID.ACCEPTINF不在対象者
                Case MessageID.ACCEPTQUS不在対象者
                Case MessageID.ACCEPTINF不在対象選挙
                Case MessageID.ACCEPTQUS不在対象選挙
                Case MessageID.ACCEPTQUS不在対象期日前実施
                Case MessageID.ACCEPTINF期日前対象者
                Case MessageID.ACCEPTQUS期日前対象者
                Case MessageID.ACCEPTINF期日前対象選挙
                Case MessageID.ACCEPTQUS期日前対象選挙
                Case MessageID.ACCEPTQUS期日前対象不在実施
                Case MessageID.ACCEPTINF再発行不可
                Case MessageID.ACCEPTINF再発行不可処理日
                Case MessageID.ACCEPTQUS本日外受付
                Case MessageID.ACCEPTINF本日外受付当日
                Case MessageID.ACCEPTQUS立会人未設定受付
                Case MessageID.ACCEPTQUS代理補助者登録
                Case MessageID.ACCEPTINF選挙未選択
                Case MessageID.ACCEPTINF不可選挙選択
                Case MessageID.ACCEPTINF不可選挙選択取消
                Case MessageID.ACCEPTINF受付日未指定
                Case MessageID.ACCEPTINF日付入力不正
                Case MessageID.ACCEPTINF項目未入力
                Case MessageID.ACCEPTINF項目未指定
                Case MessageID.ACCEPTINF項目未選択
                Case MessageID.ACCEPTINF期日前不可端末
                Case MessageID.ACCEPTINF期日前拒否不可端末
                Case MessageID.ACCEPTINF当日不可端末
                Case MessageID.ACCEPTINF当日拒否不可端末
                Case MessageID.ACCEPTINF当日不可選挙選択
                Case MessageID.ACCEPTINF拒否不可画面
                Case MessageID.ACCEPTINF代理登録不可画面
                Case MessageID.ACCEPTINF代理投票未実行
                Case MessageID.ACCEPTINF代理投票済未選択
                Case MessageID.ACCEPTINF代理済投票以外選択
                Case MessageID.ACCEPTINF返戻理由変更不可
                Case MessageID.ACCEPTINF返戻日変更不可
                Case MessageID.ACCEPTINF世帯一括件数過多
                Case MessageID.ACCEPTINF世帯一括該当なし
                Case MessageID.ACCEPTINF送付先内容確認
                Case MessageID.ACCEPTINF送付先内容確認未入力
                Case MessageID.ACCEPTINF取消不可画面
                Case MessageID.ACCEPTINF取消投票未実行
                Case MessageID.ACCEPTINF取消返戻未実行
                Case MessageID.ACCEPTINF取消返戻未実行世帯
                Case MessageID.ACCEPTINF取消返戻再発行済世帯
                Case MessageID.ACCEPTINF取消交付以外
                Case MessageID.ACCEPTINF取消受理以外
                Case MessageID.ACCEPTINF取消返票以外
                Case MessageID.ACCEPTINF取消当日以外
            End Select
        End If
        If (intID >= ID_MIN_PRINT) And (intID < ID_MIN_OTHER) Then
            Select Case intID
                Case MessageID.PRINTQUSラベル実行バーコード
                Case MessageID.PRINTQUSラベル実行宛名施設
                Case MessageID.PRINTQUSラベル実行宛名個人
                Case MessageID.PRINTQUSラベル実行宛名送付先
                Case MessageID.PRINTQUSラベル実行宛名異動先
                Case MessageID.PRINTQUS実行入場券
                Case MessageID.PRINTQUS転用登録再発行日処理日
                Case MessageID.PRINTQUS転用登録再発行日返戻日
                Case MessageID.PRINTINFラベル実行不可画面
                Case MessageID.PRINTINF宛名施設該当なし
                Case MessageID.PRINTINF宛名送付先情報なし
                Case MessageID.PRINTINFバーコード対象未指定
                Case MessageID.PRINTINF宣誓書対象未指定
                Case MessageID.PRINTINF不在対象未指定
                Case MessageID.PRINTINF項目未指定
                Case MessageID.PRINTINF返戻受付なし
                Case MessageID.PRINTINF再発行受付なし
            End Select
        End If
        If (intID >= ID_MIN_OTHER) And (intID < (ID_MIN_OTHER + ID_STEP)) Then
            Select Case intID
                Case MessageID.OTHERQUS画面消去確認F3 : Return "検索した選挙人を受付しないままF3クリア処理を行った場合に表示されます。"
                Case MessageID.OTHERQUS画面消去確認F4 : Return "検索した選挙人を受付しないままF4クリア処理を行った場合に表示されます。"
                Case MessageID.OTHERQUS画面消去確認ESC : Return "検索した選挙人を受付しないまま画面クリア処理を行った場合に表示されます。"
                Case MessageID.OTHERQUS編集破棄
                Case MessageID.OTHERQUS編集破棄施設選択実施
                Case MessageID.OTHERQUS編集破棄画面終了
                Case MessageID.OTHERINFバーコード読取受付 : Return "受付ボタン上でバーコード読取を行ったため、正しく受付できないと思われる場合に表示されます。"
                Case MessageID.OTHERQUSバーコード検索による破棄確認 : Return "検索した選挙人を受付しないままバーコード検索を行った場合に表示されます。"
                Case MessageID.OTHERQUS選挙人指定追加
                Case MessageID.OTHERQUS選挙人指定解除
                Case MessageID.OTHERINF選挙人交付済なし
                Case MessageID.OTHERQUS当日投票数更新確認
                Case MessageID.OTHERQUS当日投票数更新完了
                Case MessageID.OTHERINF当日投票数システム日付不正
                Case MessageID.OTHERINF当日投票数該当情報なし
                Case MessageID.OTHERINF世帯情報使用不可端末
                Case MessageID.OTHERINF施設番号不正
                Case MessageID.OTHERINF施設番号未登録
                Case MessageID.OTHERINF選挙人指定重複
                Case MessageID.OTHERINF項目未入力
                Case MessageID.OTHERINF項目未選択
                Case MessageID.OTHERINF項目入力値不正
                Case MessageID.OTHERINF項目選択不能
            End Select
        End If
        Return String.Empty
    End Function
    ''' <summary>
    ''' Display name per ID. As in getExplanation, a Case without a statement yields String.Empty,
    ''' so most SEARCH, ACCEPT and OTHER IDs and every PRINT ID have no name.
    ''' </summary>
    Private Function getName(ByRef intID As MessageID) As String
        If (intID >= ID_MIN_PERSON) And (intID < ID_MIN_SEARCH) Then
            Select Case intID
                Case MessageID.PERSONINFメモ : Return "検索時の選挙人のメモ情報表示方法"
                Case MessageID.PERSONINF受付済 : Return "表示した選挙人が受付済"
                Case MessageID.PERSONINF新住所地未登録 : Return "新住所地での登録済の可能性あり"
                Case MessageID.PERSONINF再転入回復日あり : Return "再転入回復日の設定あり"
                Case MessageID.PERSONINF書類呈示引続居住証明 : Return "引続居住証明を呈示する必要あり"
                Case MessageID.PERSONINF書類呈示船員南極 : Return "証明書を呈示する必要あり(船員・南極)"
                Case MessageID.PERSONINF書類呈示船員南極不在一括 : Return "証明書を呈示する必要あり(船員・南極/一括)"
                Case MessageID.PERSONINF属性不一致交付 : Return "選挙人属性が異なるため交付できない"
                ' This empty Case gives PERSONINF属性不一致受理一般 an empty name. It does not take the
                ' name on the next line.
                Case MessageID.PERSONINF属性不一致受理一般
                Case MessageID.PERSONINF属性不一致受理船員 : Return "選挙人属性が異なるため受理できない(船員)"
                Case MessageID.PERSONINF属性不一致受理南極 : Return "選挙人属性が異なるため受理できない(南極)"
            End Select
        End If
        If (intID >= ID_MIN_SEARCH) And (intID < ID_MIN_ACCEPT) Then
            Select Case intID
                Case MessageID.SEARCHINFコード桁数不正
                Case MessageID.SEARCHINF条件未設定
                Case MessageID.SEARCHINF再検索未設定
                Case MessageID.SEARCHINF日付不正
                Case MessageID.SEARCHINF検索不可画面属性
                Case MessageID.SEARCHINF検索不可画面バーコード
                Case MessageID.SEARCHINF世帯検索不能
                Case MessageID.SEARCHINF世帯検索対象未表示
                Case MessageID.SEARCHINF名簿番号入力不正
                Case MessageID.SEARCHINF名簿番号入力抜け
                Case MessageID.SEARCHINF入力不可項目入力済み
                Case MessageID.SEARCHINF抽出件数過多
                Case MessageID.SEARCHINF抽出なし : Return "選挙人の抽出結果なし"
                Case MessageID.SEARCHINF抽出なしバーコード : Return "バーコードに該当する選挙人の登録なし"
                Case MessageID.SEARCHINF抽出なし単身世帯
                Case MessageID.SEARCHINF受付可能選挙なし : Return "受付出来る選挙が無い選挙人を検索"
                Case MessageID.SEARCHINF受付可能選挙なし交付
                Case MessageID.SEARCHINF受付可能選挙なし受理
                Case MessageID.SEARCHINF受付可能選挙なし受理南極
                Case MessageID.SEARCHINF受付可能選挙なし受理船員
                Case MessageID.SEARCHINF受付可能選挙なし返票
                Case MessageID.SEARCHINF受付場所受付不可開票区 : Return "端末の設置場所による開票区受付制限"
                Case MessageID.SEARCHINF端末受付不可管轄区 : Return "端末に設定された管轄区による受付制限"
                Case MessageID.SEARCHINF端末受付不可エリア : Return "端末の設置場所による受付エリア制限"
                Case MessageID.SEARCHINF期日前対象者 : Return "期日前投票対象者を直接不在画面で検索"
                Case MessageID.SEARCHQUS期日前対象者 : Return "期日前投票対象者を直接不在画面で検索(期日前投票実施確認)"
                Case MessageID.SEARCHINF不在者対象者 : Return "直接不在対象者を期日前投票画面で検索"
                Case MessageID.SEARCHQUS不在者対象者 : Return "直接不在対象者を期日前投票画面で検索(不在者投票実施確認)"
            End Select
        End If
        If (intID >= ID_MIN_ACCEPT) And (intID < ID_MIN_PRINT) Then
            Select Case intID
                Case MessageID.ACCEPTINF受付完了期日前 : Return "期日前投票の受付処理を実施"
                Case MessageID.ACCEPTINF受付完了期日前返票
                Case MessageID.ACCEPTINF受付完了当日 : Return "当日投票の受付処理を実施"
                Case MessageID.ACCEPTINF受付完了当日返票
                Case MessageID.ACCEPTINF受付完了不在直接
                Case MessageID.ACCEPTINF受付完了交付
                Case MessageID.ACCEPTINF受付完了一括交付
                Case MessageID.ACCEPTINF受付完了受理
                Case MessageID.ACCEPTINF受付完了一括受理
                Case MessageID.ACCEPTINF受付完了不在返票
                Case MessageID.ACCEPTINF受付完了返戻
                Case MessageID.ACCEPTINF受付完了代理
                Case MessageID.ACCEPTINF受付完了代理更新
                Case MessageID.ACCEPTINF受付完了再発行
                Case MessageID.ACCEPTINF取消完了
                Case MessageID.ACCEPTINF取消完了再発行
                Case MessageID.ACCEPTINF取消完了返戻
                Case MessageID.ACCEPTINF取消完了交付
                Case MessageID.ACCEPTINF取消完了受理
                Case MessageID.ACCEPTINF取消完了返票
                Case MessageID.ACCEPTQUS受付実施
                Case MessageID.ACCEPTQUS受付実施一括交付
                Case MessageID.ACCEPTQUS受付実施一括受理
                Case MessageID.ACCEPTQUS受付実施返戻世帯
                Case MessageID.ACCEPTQUS拒否実施
                Case MessageID.ACCEPTQUS拒否実施代理
                Case MessageID.ACCEPTQUS取消実施
                Case MessageID.ACCEPTQUS取消実施再発行
                Case MessageID.ACCEPTQUS取消実施返戻
                Case MessageID.ACCEPTQUS取消実施交付
                Case MessageID.ACCEPTQUS取消実施受理
                Case MessageID.ACCEPTQUS取消実施返票
                Case MessageID.ACCEPTINF不在対象者
                Case MessageID.ACCEPTQUS不在対象者
                Case MessageID.ACCEPTINF不在対象選挙
                Case MessageID.ACCEPTQUS不在対象選挙
                Case MessageID.ACCEPTQUS不在対象期日前実施
                Case MessageID.ACCEPTINF期日前対象者
                Case MessageID.ACCEPTQUS期日前対象者
                Case MessageID.ACCEPTINF期日前対象選挙
                Case MessageID.ACCEPTQUS期日前対象選挙
                Case MessageID.ACCEPTQUS期日前対象不在実施
                Case MessageID.ACCEPTINF再発行不可
                Case MessageID.ACCEPTINF再発行不可処理日
                Case MessageID.ACCEPTQUS本日外受付
                Case MessageID.ACCEPTINF本日外受付当日
                Case MessageID.ACCEPTQUS立会人未設定受付
                Case MessageID.ACCEPTQUS代理補助者登録
                Case MessageID.ACCEPTINF選挙未選択
                Case MessageID.ACCEPTINF不可選挙選択
                Case MessageID.ACCEPTINF不可選挙選択取消
                Case MessageID.ACCEPTINF受付日未指定
                Case MessageID.ACCEPTINF日付入力不正
                Case MessageID.ACCEPTINF項目未入力
                Case MessageID.ACCEPTINF項目未指定
                Case MessageID.ACCEPTINF項目未選択
                Case MessageID.ACCEPTINF期日前不可端末
                Case MessageID.ACCEPTINF期日前拒否不可端末
                Case MessageID.ACCEPTINF当日不可端末
                Case MessageID.ACCEPTINF当日拒否不可端末
                Case MessageID.ACCEPTINF当日不可選挙選択
                Case MessageID.ACCEPTINF拒否不可画面
                Case MessageID.ACCEPTINF代理登録不可画面
                Case MessageID.ACCEPTINF代理投票未実行
                Case MessageID.ACCEPTINF代理投票済未選択
                Case MessageID.ACCEPTINF代理済投票以外選択
                Case MessageID.ACCEPTINF返戻理由変更不可
                Case MessageID.ACCEPTINF返戻日変更不可
                Case MessageID.ACCEPTINF世帯一括件数過多
                Case MessageID.ACCEPTINF世帯一括該当なし
                Case MessageID.ACCEPTINF送付先内容確認
                Case MessageID.ACCEPTINF送付先内容確認未入力
                Case MessageID.ACCEPTINF取消不可画面
                Case MessageID.ACCEPTINF取消投票未実行
                Case MessageID.ACCEPTINF取消返戻未実行
                Case MessageID.ACCEPTINF取消返戻未実行世帯
                Case MessageID.ACCEPTINF取消返戻再発行済世帯
                Case MessageID.ACCEPTINF取消交付以外
                Case MessageID.ACCEPTINF取消受理以外
                Case MessageID.ACCEPTINF取消返票以外
                Case MessageID.ACCEPTINF取消当日以外
            End Select
        End If
        If (intID >= ID_MIN_PRINT) And (intID < ID_MIN_OTHER) Then
            Select Case intID
                Case MessageID.PRINTQUSラベル実行バーコード
                Case MessageID.PRINTQUSラベル実行宛名施設
                Case MessageID.PRINTQUSラベル実行宛名個人
                Case MessageID.PRINTQUSラベル実行宛名送付先
                Case MessageID.PRINTQUSラベル実行宛名異動先
                Case MessageID.PRINTQUS実行入場券
                Case MessageID.PRINTQUS転用登録再発行日処理日
                Case MessageID.PRINTQUS転用登録再発行日返戻日
                Case MessageID.PRINTINFラベル実行不可画面
                Case MessageID.PRINTINF宛名施設該当なし
                Case MessageID.PRINTINF宛名送付先情報なし
                Case MessageID.PRINTINFバーコード対象未指定
                Case MessageID.PRINTINF宣誓書対象未指定
                Case MessageID.PRINTINF不在対象未指定
                Case MessageID.PRINTINF項目未指定
                Case MessageID.PRINTINF返戻受付なし
                Case MessageID.PRINTINF再発行受付なし
            End Select
        End If
        If (intID >= ID_MIN_OTHER) And (intID < (ID_MIN_OTHER + ID_STEP)) Then
            Select Case intID
                Case MessageID.OTHERQUS画面消去確認F3 : Return "受付を行わずにF3の消去処理を実施"
                Case MessageID.OTHERQUS画面消去確認F4 : Return "受付を行わずにF4の消去処理を実施"
                Case MessageID.OTHERQUS画面消去確認ESC : Return "受付を行わずにESCの消去処理を実施"
                Case MessageID.OTHERQUS編集破棄
                Case MessageID.OTHERQUS編集破棄施設選択実施
                Case MessageID.OTHERQUS編集破棄画面終了
                Case MessageID.OTHERINFバーコード読取受付 : Return "受付ボタン上でバーコード読取を実施"
                Case MessageID.OTHERQUSバーコード検索による破棄確認 : Return "受付を行わずにバーコード検索を実施"
                Case MessageID.OTHERQUS選挙人指定追加
                Case MessageID.OTHERQUS選挙人指定解除
                Case MessageID.OTHERINF選挙人交付済なし
                Case MessageID.OTHERQUS当日投票数更新確認
                Case MessageID.OTHERQUS当日投票数更新完了
                Case MessageID.OTHERINF当日投票数システム日付不正
                Case MessageID.OTHERINF当日投票数該当情報なし
                Case MessageID.OTHERINF世帯情報使用不可端末
                Case MessageID.OTHERINF施設番号不正
                Case MessageID.OTHERINF施設番号未登録
                Case MessageID.OTHERINF選挙人指定重複
                Case MessageID.OTHERINF項目未入力
                Case MessageID.OTHERINF項目未選択
                Case MessageID.OTHERINF項目入力値不正
                Case MessageID.OTHERINF項目選択不能
            End Select
        End If
        Return String.Empty
    End Function
    ''' <summary>
    ''' Lists the KEYFIX keys that CreateData replaces for an ID, and only two PERSON IDs have any.
    ''' Otherwise it returns an empty array, not Nothing, so the caller's loop runs zero times.
    ''' </summary>
    Private Function getReplaceFixKey(ByRef intID As MessageID) As String()
        If (intID >= ID_MIN_PERSON) And (intID < ID_MIN_SEARCH) Then
            Select Case intID
                ' Each of these two IDs uses exactly one key, and the key's text must appear
                ' verbatim in getDefaultText for the replacement to take effect.
                Case MessageID.PERSONINF新住所地未登録 : Return New String() {KEYFIX新住所地}
                Case MessageID.PERSONINF書類呈示引続居住証明 : Return New String() {KEYFIX県}
            End Select
        End If
        Return New String() {}
    End Function

    ''' <summary>
    ''' Placeholder order for getMessageText: position i is filled by the caller's value i. IDs with
    ''' an empty Case, unlisted IDs such as ACCEPTINF取消当日以外, and IDs outside every block get an
    ''' empty array, so their text is used unchanged apart from the add texts.
    ''' </summary>
    Private Function getReplaceKey(ByRef intID As MessageID) As String()
        If (intID >= ID_MIN_PERSON) And (intID < ID_MIN_SEARCH) Then
            Select Case intID
                Case MessageID.PERSONINFメモ
                Case MessageID.PERSONINF受付済
                Case MessageID.PERSONINF新住所地未登録
                ' For this STATUSBAR entry the first caller value becomes the date shown in place
                ' of [再転入回復日].
                Case MessageID.PERSONINF再転入回復日あり : Return New String() {KEY再転入回復日}
                Case MessageID.PERSONINF書類呈示引続居住証明
                Case MessageID.PERSONINF書類呈示船員南極
                Case MessageID.PERSONINF書類呈示船員南極不在一括
                Case MessageID.PERSONINF属性不一致交付
                Case MessageID.PERSONINF属性不一致受理一般
                Case MessageID.PERSONINF属性不一致受理船員
                Case MessageID.PERSONINF属性不一致受理南極
            End Select
        End If
        If (intID >= ID_MIN_SEARCH) And (intID < ID_MIN_ACCEPT) Then
            Select Case intID
                Case MessageID.SEARCHINFコード桁数不正
                Case MessageID.SEARCHINF条件未設定
                Case MessageID.SEARCHINF再検索未設定
                Case MessageID.SEARCHINF日付不正 : Return New String() {KEY項目名}
                Case MessageID.SEARCHINF検索不可画面属性
                Case MessageID.SEARCHINF検索不可画面バーコード
                Case MessageID.SEARCHINF世帯検索不能
                Case MessageID.SEARCHINF世帯検索対象未表示
                Case MessageID.SEARCHINF名簿番号入力不正
                Case MessageID.SEARCHINF名簿番号入力抜け
                Case MessageID.SEARCHINF入力不可項目入力済み : Return New String() {KEY項目名}
                Case MessageID.SEARCHINF抽出件数過多 : Return New String() {KEY表示件数}
                Case MessageID.SEARCHINF抽出なし
                Case MessageID.SEARCHINF抽出なしバーコード
                Case MessageID.SEARCHINF抽出なし単身世帯
                Case MessageID.SEARCHINF受付可能選挙なし
                Case MessageID.SEARCHINF受付可能選挙なし交付
                Case MessageID.SEARCHINF受付可能選挙なし受理
                Case MessageID.SEARCHINF受付可能選挙なし受理南極
                Case MessageID.SEARCHINF受付可能選挙なし受理船員
                Case MessageID.SEARCHINF受付可能選挙なし返票
                ' With values A, B and C, A fills [受付場所], B fills [処理] and C fills [受付可能場所]. C is
                ' used only when Show is called with three values.
                Case MessageID.SEARCHINF受付場所受付不可開票区 : Return New String() {KEY受付場所, KEY処理名, KEY受付可能場所}
                Case MessageID.SEARCHINF端末受付不可管轄区 : Return New String() {KEY処理名, KEY受付可能場所}
                Case MessageID.SEARCHINF端末受付不可エリア : Return New String() {KEY処理名, KEY受付可能場所}
                Case MessageID.SEARCHINF期日前対象者
                Case MessageID.SEARCHQUS期日前対象者
                Case MessageID.SEARCHINF不在者対象者
                Case MessageID.SEARCHQUS不在者対象者
            End Select
        End If
        If (intID >= ID_MIN_ACCEPT) And (intID < ID_MIN_PRINT) Then
            Select Case intID
                Case MessageID.ACCEPTINF受付完了期日前
                Case MessageID.ACCEPTINF受付完了期日前返票
                Case MessageID.ACCEPTINF受付完了当日
                Case MessageID.ACCEPTINF受付完了当日返票
                Case MessageID.ACCEPTINF受付完了不在直接
                Case MessageID.ACCEPTINF受付完了交付
                Case MessageID.ACCEPTINF受付完了一括交付
                Case MessageID.ACCEPTINF受付完了受理
                Case MessageID.ACCEPTINF受付完了一括受理
                Case MessageID.ACCEPTINF受付完了不在返票
                Case MessageID.ACCEPTINF受付完了返戻
                Case MessageID.ACCEPTINF受付完了代理
                Case MessageID.ACCEPTINF受付完了代理更新
                Case MessageID.ACCEPTINF受付完了再発行
                Case MessageID.ACCEPTINF取消完了
                Case MessageID.ACCEPTINF取消完了再発行
                Case MessageID.ACCEPTINF取消完了返戻
                Case MessageID.ACCEPTINF取消完了交付
                Case MessageID.ACCEPTINF取消完了受理
                Case MessageID.ACCEPTINF取消完了返票
                Case MessageID.ACCEPTQUS受付実施 : Return New String() {KEY処理名}
                Case MessageID.ACCEPTQUS受付実施一括交付
                Case MessageID.ACCEPTQUS受付実施一括受理
                Case MessageID.ACCEPTQUS受付実施返戻世帯
                Case MessageID.ACCEPTQUS拒否実施
                Case MessageID.ACCEPTQUS拒否実施代理
                Case MessageID.ACCEPTQUS取消実施
                Case MessageID.ACCEPTQUS取消実施再発行
                Case MessageID.ACCEPTQUS取消実施返戻
                Case MessageID.ACCEPTQUS取消実施返戻世帯
                Case MessageID.ACCEPTQUS取消実施交付
                Case MessageID.ACCEPTQUS取消実施受理
                Case MessageID.ACCEPTQUS取消実施返票
                Case MessageID.ACCEPTINF不在対象者 : Return New String() {KEY処理日名}
                Case MessageID.ACCEPTQUS不在対象者 : Return New String() {KEY処理日名}
                Case MessageID.ACCEPTINF不在対象選挙 : Return New String() {KEY処理日名}
                Case MessageID.ACCEPTQUS不在対象選挙 : Return New String() {KEY処理日名}
                Case MessageID.ACCEPTQUS不在対象期日前実施
                Case MessageID.ACCEPTINF期日前対象者 : Return New String() {KEY処理日名}
                Case MessageID.ACCEPTQUS期日前対象者 : Return New String() {KEY処理日名}
                Case MessageID.ACCEPTINF期日前対象選挙 : Return New String() {KEY処理日名}
                Case MessageID.ACCEPTQUS期日前対象選挙 : Return New String() {KEY処理日名}
                Case MessageID.ACCEPTQUS期日前対象不在実施
                Case MessageID.ACCEPTINF再発行不可
                Case MessageID.ACCEPTINF再発行不可処理日 : Return New String() {KEY処理日名}
                Case MessageID.ACCEPTQUS本日外受付 : Return New String() {KEY処理日名}
                Case MessageID.ACCEPTINF本日外受付当日
                Case MessageID.ACCEPTQUS立会人未設定受付
                Case MessageID.ACCEPTQUS代理補助者登録
                Case MessageID.ACCEPTINF選挙未選択
                Case MessageID.ACCEPTINF不可選挙選択 : Return New String() {KEY処理名}
                Case MessageID.ACCEPTINF不可選挙選択取消
                Case MessageID.ACCEPTINF受付日未指定 : Return New String() {KEY処理日名}
                Case MessageID.ACCEPTINF日付入力不正 : Return New String() {KEY項目名}
                Case MessageID.ACCEPTINF項目未入力 : Return New String() {KEY項目名}
                Case MessageID.ACCEPTINF項目未指定 : Return New String() {KEY項目名}
                Case MessageID.ACCEPTINF項目未選択 : Return New String() {KEY項目名}
                Case MessageID.ACCEPTINF期日前不可端末
                Case MessageID.ACCEPTINF期日前拒否不可端末
                Case MessageID.ACCEPTINF当日不可端末
                Case MessageID.ACCEPTINF当日拒否不可端末
                Case MessageID.ACCEPTINF当日不可選挙選択
                Case MessageID.ACCEPTINF拒否不可画面
                Case MessageID.ACCEPTINF代理登録不可画面
                Case MessageID.ACCEPTINF代理投票未実行
                Case MessageID.ACCEPTINF代理投票済未選択
                Case MessageID.ACCEPTINF代理済投票以外選択
                Case MessageID.ACCEPTINF返戻理由変更不可
                Case MessageID.ACCEPTINF返戻日変更不可
                Case MessageID.ACCEPTINF世帯一括件数過多 : Return New String() {KEY表示件数}
                Case MessageID.ACCEPTINF世帯一括該当なし
                Case MessageID.ACCEPTINF送付先内容確認
                Case MessageID.ACCEPTINF送付先内容確認未入力
                Case MessageID.ACCEPTINF取消不可画面
                Case MessageID.ACCEPTINF取消投票未実行
                Case MessageID.ACCEPTINF取消返戻未実行
                Case MessageID.ACCEPTINF取消返戻未実行世帯
                Case MessageID.ACCEPTINF取消返戻再発行済世帯
                Case MessageID.ACCEPTINF取消交付以外
                Case MessageID.ACCEPTINF取消受理以外
                Case MessageID.ACCEPTINF取消返票以外
            End Select
        End If
        If (intID >= ID_MIN_PRINT) And (intID < ID_MIN_OTHER) Then
            Select Case intID
                Case MessageID.PRINTQUSラベル実行バーコード
                Case MessageID.PRINTQUSラベル実行宛名施設
                Case MessageID.PRINTQUSラベル実行宛名個人
                Case MessageID.PRINTQUSラベル実行宛名送付先
                Case MessageID.PRINTQUSラベル実行宛名異動先
                Case MessageID.PRINTQUS実行入場券
                Case MessageID.PRINTQUS転用登録再発行日処理日
                Case MessageID.PRINTQUS転用登録再発行日返戻日
                Case MessageID.PRINTINFラベル実行不可画面
                Case MessageID.PRINTINF宛名施設該当なし
                Case MessageID.PRINTINF宛名送付先情報なし
                Case MessageID.PRINTINFバーコード対象未指定
                Case MessageID.PRINTINF宣誓書対象未指定
                Case MessageID.PRINTINF不在対象未指定
                Case MessageID.PRINTINF項目未指定 : Return New String() {KEY項目名}
                Case MessageID.PRINTINF返戻受付なし
                Case MessageID.PRINTINF再発行受付なし
            End Select
        End If
        If (intID >= ID_MIN_OTHER) And (intID < (ID_MIN_OTHER + ID_STEP)) Then
            Select Case intID
                ' Example: values 受付 and X turn the text into 受付を行っていません。↓Xを実行しますか？.
                Case MessageID.OTHERQUS画面消去確認F3 : Return New String() {KEY処理名, KEYF3クリア}
                Case MessageID.OTHERQUS画面消去確認F4 : Return New String() {KEY処理名, KEYF4クリア}
                Case MessageID.OTHERQUS画面消去確認ESC : Return New String() {KEY処理名}
                Case MessageID.OTHERQUS編集破棄
                Case MessageID.OTHERQUS編集破棄施設選択実施
                Case MessageID.OTHERQUS編集破棄画面終了
                Case MessageID.OTHERINFバーコード読取受付 : Return New String() {KEY処理名}
                Case MessageID.OTHERQUSバーコード検索による破棄確認 : Return New String() {KEY処理名}
                Case MessageID.OTHERQUS選挙人指定追加
                Case MessageID.OTHERQUS選挙人指定解除
                Case MessageID.OTHERINF選挙人交付済なし
                Case MessageID.OTHERQUS当日投票数更新確認 : Return New String() {KEY統計時刻}
                Case MessageID.OTHERQUS当日投票数更新完了 : Return New String() {KEY統計時刻}
                Case MessageID.OTHERINF当日投票数システム日付不正
                Case MessageID.OTHERINF当日投票数該当情報なし : Return New String() {KEY統計時刻}
                Case MessageID.OTHERINF世帯情報使用不可端末
                Case MessageID.OTHERINF施設番号不正
                Case MessageID.OTHERINF施設番号未登録
                Case MessageID.OTHERINF選挙人指定重複
                Case MessageID.OTHERINF項目未入力 : Return New String() {KEY項目名}
                Case MessageID.OTHERINF項目未選択 : Return New String() {KEY項目名}
                Case MessageID.OTHERINF項目入力値不正 : Return New String() {KEY項目名}
                Case MessageID.OTHERINF項目選択不能 : Return New String() {KEY項目名}
            End Select
        End If
        Return New String() {}
    End Function
    ''' <summary>
    ''' Linear search of the loaded entries that returns the first entry with a matching ID. It
    ''' returns Nothing when the list is Nothing, is empty or lacks the ID. Callers treat Nothing as
    ''' nothing to show: showMessage returns True and DoEffectOnly returns an empty string.
    ''' </summary>
    Private Function getFromID(ByRef intID As MessageID) As MessageValue
        Dim objResult As MessageValue = Nothing
        If mMessages IsNot Nothing Then
            Dim i As Integer
            For i = 0 To mMessages.Count() - 1
                ' DirectCast requires every list element to be a MessageValue, which holds because
                ' only CreateData adds to the list.
                If DirectCast(mMessages(i), MessageValue).ID = intID Then
                    objResult = DirectCast(mMessages(i), MessageValue)
                    Exit For
                End If
            Next
        End If
        Return objResult
    End Function
    ''' <summary>
    ''' Built-in alert flag passed to the constructor. showMessage uses IsAlert, together with four
    ''' unset colours, to pick the default warning dialog. The flag is True for every PERSON ID
    ''' except the memo, the SEARCH IDs, the ACCEPT entries after the completion and confirmation
    ''' group, and the first eight OTHER IDs. All others stay False, including every PRINT ID and
    ''' ACCEPTINF送付先内容確認, which no Case names.
    ''' </summary>
    Private Function getIsAlert(ByRef intID As MessageID) As Boolean
        Dim flashingMessage As Boolean = False
        ' Unlike the other getters, the blocks form an ElseIf chain with short-circuit tests. Only
        ' one block is examined, and IDs outside every block reach the final Else.
        If ((intID >= ID_MIN_PERSON) AndAlso _
            (intID < ID_MIN_SEARCH)) Then
            Select Case intID
                Case MessageID.PERSONINFメモ
                    flashingMessage = False
                Case MessageID.PERSONINF受付済,
                    MessageID.PERSONINF新住所地未登録,
                    MessageID.PERSONINF再転入回復日あり,
                    MessageID.PERSONINF書類呈示引続居住証明,
                    MessageID.PERSONINF書類呈示船員南極,
                    MessageID.PERSONINF書類呈示船員南極不在一括,
                    MessageID.PERSONINF属性不一致交付,
                    MessageID.PERSONINF属性不一致受理一般,
                    MessageID.PERSONINF属性不一致受理船員,
                    MessageID.PERSONINF属性不一致受理南極
                    flashingMessage = True
            End Select
        ElseIf ((intID >= ID_MIN_SEARCH) AndAlso _
                (intID < ID_MIN_ACCEPT)) Then
            Select Case intID
                Case MessageID.SEARCHINF条件未設定,
                    MessageID.SEARCHINF再検索未設定,
                    MessageID.SEARCHINF日付不正,
                    MessageID.SEARCHINF検索不可画面属性,
                    MessageID.SEARCHINF検索不可画面バーコード,
                    MessageID.SEARCHINF世帯検索不能,
                    MessageID.SEARCHINF世帯検索対象未表示,
                    MessageID.SEARCHINF名簿番号入力不正,
                    MessageID.SEARCHINF名簿番号入力抜け,
                    MessageID.SEARCHINF入力不可項目入力済み,
                    MessageID.SEARCHINF抽出件数過多,
                    MessageID.SEARCHINF抽出なし,
                    MessageID.SEARCHINF抽出なしバーコード,
                    MessageID.SEARCHINF抽出なし単身世帯,
                    MessageID.SEARCHINF受付可能選挙なし,
                    MessageID.SEARCHINF受付可能選挙なし交付,
                    MessageID.SEARCHINF受付可能選挙なし受理,
                    MessageID.SEARCHINF受付可能選挙なし受理南極,
                    MessageID.SEARCHINF受付可能選挙なし受理船員,
                    MessageID.SEARCHINF受付可能選挙なし返票,
                    MessageID.SEARCHINF受付場所受付不可開票区,
                    MessageID.SEARCHINF端末受付不可管轄区,
                    MessageID.SEARCHINF端末受付不可エリア,
                    MessageID.SEARCHINF期日前対象者,
                    MessageID.SEARCHQUS期日前対象者,
                    MessageID.SEARCHINF不在者対象者,
                    MessageID.SEARCHQUS不在者対象者,
                    MessageID.SEARCHINFコード桁数不正
                    flashingMessage = True
            End Select
        ElseIf ((intID >= ID_MIN_ACCEPT) AndAlso _
                (intID < ID_MIN_PRINT)) Then
            Select Case intID
                Case MessageID.ACCEPTINF受付完了期日前,
                    MessageID.ACCEPTINF受付完了期日前返票,
                    MessageID.ACCEPTINF受付完了当日,
                    MessageID.ACCEPTINF受付完了当日返票,
                    MessageID.ACCEPTINF受付完了不在直接,
                    MessageID.ACCEPTINF受付完了交付,
                    MessageID.ACCEPTINF受付完了一括交付,
                    MessageID.ACCEPTINF受付完了受理,
                    MessageID.ACCEPTINF受付完了一括受理,
                    MessageID.ACCEPTINF受付完了不在返票,
                    MessageID.ACCEPTINF受付完了返戻,
                    MessageID.ACCEPTINF受付完了代理,
                    MessageID.ACCEPTINF受付完了代理更新,
                    MessageID.ACCEPTINF受付完了再発行,
                    MessageID.ACCEPTINF取消完了,
                    MessageID.ACCEPTINF取消完了再発行,
                    MessageID.ACCEPTINF取消完了返戻,
                    MessageID.ACCEPTINF取消完了交付,
                    MessageID.ACCEPTINF取消完了受理,
                    MessageID.ACCEPTINF取消完了返票,
                    MessageID.ACCEPTQUS受付実施,
                    MessageID.ACCEPTQUS受付実施一括交付,
                    MessageID.ACCEPTQUS受付実施一括受理,
                    MessageID.ACCEPTQUS受付実施返戻世帯,
                    MessageID.ACCEPTQUS拒否実施,
                    MessageID.ACCEPTQUS拒否実施代理,
                    MessageID.ACCEPTQUS取消実施,
                    MessageID.ACCEPTQUS取消実施再発行,
                    MessageID.ACCEPTQUS取消実施返戻,
                    MessageID.ACCEPTQUS取消実施返戻世帯,
                    MessageID.ACCEPTQUS取消実施交付,
                    MessageID.ACCEPTQUS取消実施受理,
                    MessageID.ACCEPTQUS取消実施返票
                    ' The completion and confirmation group is set to False explicitly, which
                    ' matches the initial value.
                    flashingMessage = False
                Case MessageID.ACCEPTINF不在対象者,
                    MessageID.ACCEPTQUS不在対象者,
                    MessageID.ACCEPTINF不在対象選挙,
                    MessageID.ACCEPTQUS不在対象選挙,
                    MessageID.ACCEPTQUS不在対象期日前実施,
                    MessageID.ACCEPTINF期日前対象者,
                    MessageID.ACCEPTQUS期日前対象者,
                    MessageID.ACCEPTINF期日前対象選挙,
                    MessageID.ACCEPTQUS期日前対象選挙,
                    MessageID.ACCEPTQUS期日前対象不在実施,
                    MessageID.ACCEPTINF再発行不可,
                    MessageID.ACCEPTINF再発行不可処理日,
                    MessageID.ACCEPTQUS本日外受付,
                    MessageID.ACCEPTINF本日外受付当日,
                    MessageID.ACCEPTQUS立会人未設定受付,
                    MessageID.ACCEPTQUS代理補助者登録,
                    MessageID.ACCEPTINF選挙未選択,
                    MessageID.ACCEPTINF不可選挙選択,
                    MessageID.ACCEPTINF不可選挙選択取消,
                    MessageID.ACCEPTINF受付日未指定,
                    MessageID.ACCEPTINF日付入力不正,
                    MessageID.ACCEPTINF項目未入力,
                    MessageID.ACCEPTINF項目未指定,
                    MessageID.ACCEPTINF項目未選択,
                    MessageID.ACCEPTINF期日前不可端末,
                    MessageID.ACCEPTINF期日前拒否不可端末,
                    MessageID.ACCEPTINF当日不可端末,
                    MessageID.ACCEPTINF当日拒否不可端末,
                    MessageID.ACCEPTINF当日不可選挙選択,
                    MessageID.ACCEPTINF拒否不可画面,
                    MessageID.ACCEPTINF代理登録不可画面,
                    MessageID.ACCEPTINF代理投票未実行,
                    MessageID.ACCEPTINF代理投票済未選択,
                    MessageID.ACCEPTINF代理済投票以外選択,
                    MessageID.ACCEPTINF返戻理由変更不可,
                    MessageID.ACCEPTINF返戻日変更不可,
                    MessageID.ACCEPTINF世帯一括件数過多,
                    MessageID.ACCEPTINF世帯一括該当なし,
                    MessageID.ACCEPTINF送付先内容確認未入力,
                    MessageID.ACCEPTINF取消不可画面,
                    MessageID.ACCEPTINF取消投票未実行,
                    MessageID.ACCEPTINF取消返戻未実行,
                    MessageID.ACCEPTINF取消返戻未実行世帯,
                    MessageID.ACCEPTINF取消返戻再発行済世帯,
                    MessageID.ACCEPTINF取消交付以外,
                    MessageID.ACCEPTINF取消受理以外,
                    MessageID.ACCEPTINF取消返票以外,
                    MessageID.ACCEPTINF取消当日以外
                    flashingMessage = True
            End Select
        ElseIf ((intID >= ID_MIN_PRINT) AndAlso _
                (intID < ID_MIN_OTHER)) Then
            Select Case intID
                Case MessageID.PRINTQUSラベル実行バーコード
                Case MessageID.PRINTQUSラベル実行宛名施設
                Case MessageID.PRINTQUSラベル実行宛名個人
                Case MessageID.PRINTQUSラベル実行宛名送付先
                Case MessageID.PRINTQUSラベル実行宛名異動先
                Case MessageID.PRINTQUS実行入場券
                Case MessageID.PRINTQUS転用登録再発行日処理日
                Case MessageID.PRINTQUS転用登録再発行日返戻日
                Case MessageID.PRINTINFラベル実行不可画面
                Case MessageID.PRINTINF宛名施設該当なし
                Case MessageID.PRINTINF宛名送付先情報なし
                Case MessageID.PRINTINFバーコード対象未指定
                Case MessageID.PRINTINF宣誓書対象未指定
                Case MessageID.PRINTINF不在対象未指定
                Case MessageID.PRINTINF項目未指定
                Case MessageID.PRINTINF返戻受付なし
                Case MessageID.PRINTINF再発行受付なし
                ' Case Else does nothing, so every PRINT ID keeps the initial False.
                Case Else
            End Select
        ElseIf ((intID >= ID_MIN_OTHER) AndAlso _
                    (intID < (ID_MIN_OTHER + ID_STEP))) Then
            Select Case intID
                Case MessageID.OTHERQUS画面消去確認F3,
                    MessageID.OTHERQUS画面消去確認F4,
                    MessageID.OTHERQUS画面消去確認ESC,
                    MessageID.OTHERQUS編集破棄,
                    MessageID.OTHERQUS編集破棄施設選択実施,
                    MessageID.OTHERQUS編集破棄画面終了,
                    MessageID.OTHERINFバーコード読取受付,
                    MessageID.OTHERQUSバーコード検索による破棄確認
                    flashingMessage = True
                Case MessageID.OTHERQUS選挙人指定追加
                Case MessageID.OTHERQUS選挙人指定解除
                Case MessageID.OTHERINF選挙人交付済なし
                Case MessageID.OTHERQUS当日投票数更新確認
                Case MessageID.OTHERQUS当日投票数更新完了
                Case MessageID.OTHERINF当日投票数システム日付不正
                Case MessageID.OTHERINF当日投票数該当情報なし
                Case MessageID.OTHERINF世帯情報使用不可端末
                Case MessageID.OTHERINF施設番号不正
                Case MessageID.OTHERINF施設番号未登録
                Case MessageID.OTHERINF選挙人指定重複
                Case MessageID.OTHERINF項目未入力
                Case MessageID.OTHERINF項目未選択
                Case MessageID.OTHERINF項目入力値不正
                Case MessageID.OTHERINF項目選択不能
                Case Else
            End Select
        Else
            ' IDs outside every block are not alerts.
            flashingMessage = False
        End If

        Return flashingMessage
    End Function



    ''' <summary>
    ''' Builds the display text. It fills placeholders from strValues in getReplaceKey order,
    ''' stopping at whichever list is shorter, then adds the prefix and the suffix. Both add
    ''' arguments must be non-Nothing because their Length is read. Example: [項目名]を入力してください。 with
    ''' values 氏名 and an empty string gives 氏名を入力してください。, and with prefix ★ it gives ★氏名を入力してください。.
    ''' </summary>
    Private Function getMessageText(ByRef objMessage As MessageValue,
                                    ByRef strValues() As String,
                                    ByRef strMessageAdd1 As String,
                                    ByRef strMessageAdd2 As String) As String
        Dim result As String
        ' Works on the entry's current Text, whatever it holds after loading, not on
        ' getDefaultText.
        result = objMessage.Text
        Dim ary() As String = getReplaceKey(objMessage.ID)
        If (ary.Length > 0) AndAlso (strValues IsNot Nothing) Then
            Dim i As Integer
            For i = 0 To ary.Length - 1
                ' Stops when the caller gave fewer values than there are keys. The remaining
                ' placeholders stay in the text literally.
                If strValues.Length <= i Then Exit For
                ' String.Replace changes every occurrence, so a key that repeats gets the same
                ' value each time. An empty value removes the key from the text.
                result = result.Replace(ary(i), strValues(i))
            Next
        End If
        ' The prefix goes before the message and the suffix after it, with no separator in either
        ' case.
        If (strMessageAdd1.Length > 0) Then
            result = strMessageAdd1 & result
        End If
        If (strMessageAdd2.Length > 0) Then
            result = result & strMessageAdd2
        End If
        ' The memo entry's text is replaced wholesale by the first value after the add texts are
        ' applied, so a memo never shows a prefix or suffix. Show always passes three values and
        ' DoEffectOnly two, so strValues(0) exists on both paths.
        If ((objMessage.ID = MessageID.PERSONINFメモ) AndAlso (strValues IsNot Nothing) AndAlso (strValues.Length > 0)) Then
            result = strValues(0)
        End If
        Return result
    End Function
    ''' <summary>
    ''' Converts a database cell to text. DBNull gives strNull, a value that CType can convert gives
    ''' that conversion, and anything else falls back to ToString.
    ''' </summary>
    Private Function getString(ByRef objValue As Object, ByVal strNull As String) As String
        If IsDBNull(objValue) Then
            Return strNull
        End If
        Try
            ' CType to String raises InvalidCastException for types with no string conversion, and
            ' the Catch turns that into ToString.
            Return CType(objValue, String)
        Catch ex As Exception
            Return objValue.ToString()
        End Try
    End Function
    ''' <summary>
    ''' Works out the two KEYFIX substitution values before CreateData builds any text. Each starts
    ''' at its own key text, so if nothing better is found the load-time Replace maps the key onto
    ''' itself.
    ''' </summary>
    Private Sub setSystemSetting()
        mVALUEFIX県 = KEYFIX県
        If AppGlobal.System IsNot Nothing Then
            If AppGlobal.System.PrefectureName IsNot Nothing Then
                ' Only names longer than one character are used, and only their last character is
                ' kept. Example: 東京都 gives 都, so the defaults read 都内 and 都政. A one-character name
                ' leaves 県.
                If AppGlobal.System.PrefectureName.Length > 1 Then
                    mVALUEFIX県 = AppGlobal.System.PrefectureName.Substring(AppGlobal.System.PrefectureName.Length - 1)
                End If
            End If
        End If
        ' The reset to the key text is done before the database check, so a missing or uncreated
        ' database keeps the key text.
        mVALUEFIX新住所地 = KEYFIX新住所地
        If AppGlobal.DB IsNot Nothing Then
            If AppGlobal.DB.IsCreated Then
                Dim strNewAddress As String = Nothing
                Dim tmpDb As DataTable = Nothing
                Try
                    Dim strSQL As String
                    ' Reads a single name from the reason master. DbSql is set before the query
                    ' runs, so it names this query even when the query throws.
                    strSQL = "SELECT " & _
                             "[DataS]" & _
                             "AS[名称] " & _
                             "FROM [異動事由一般マスタ] " & _
                             "WHERE [CodeI]=32;"
                    DbSql = strSQL
                    tmpDb = AppGlobal.DB.GetDataTable(strSQL)
                    ' Only the first row is used. No rows leave strNewAddress as Nothing, and the
                    ' key text then stays in place.
                    If tmpDb.Rows.Count > 0 Then
                        strNewAddress = getString(tmpDb.Rows(0).Item("名称"), Nothing)
                    End If
                Catch ex As Exception
                    ' The error goes into DbEX, which makes CreateData skip the message master
                    ' query afterwards.
                    DbEX = ex
                    strNewAddress = Nothing
                Finally
                    If tmpDb IsNot Nothing Then
                        tmpDb.Dispose()
                        tmpDb = Nothing
                    End If
                End Try
                ' The name is trimmed, and a name that is blank after trimming is ignored so the
                ' key text stays in place.
                If strNewAddress IsNot Nothing Then
                    strNewAddress = strNewAddress.Trim()
                    If strNewAddress.Length > 0 Then
                        mVALUEFIX新住所地 = strNewAddress
                    End If
                End If
            End If
        End If


    End Sub
    ''' <summary>
    ''' Looks up an entry, fills its text and builds the client script into mMsgScript: optional
    ''' sound, optional background flicker, then a dialog call. The result is False when the
    ''' built-in show kind is BOX_YESNO_N and True otherwise. An unknown ID and an empty final text
    ''' force True. Every exit clears the text stack.
    ''' </summary>
    Private Function showMessage(ByRef frmOwner As Control,
                                 ByRef intID As MessageID,
                                 ByRef strValues() As String,
                                 ByRef bolNoFocus As Boolean,
                                 ByRef strMessageAdd1 As String,
                                 ByRef strMessageAdd2 As String,
                                 ByRef bolUseStack As Boolean) As Boolean
        ' Pink used for the default warning dialog, #FF9D9D once made opaque. It is applied only
        ' in the jWarn branch for unset colours.
        Const DEFAULT_RRGGBB_COLOR As Integer = &HFF9D9D

        Dim objMessage As MessageValue
        Dim result As Boolean
        Dim strMsg As String
        Dim FlashColor1, FlashColor2 As Color
        Dim BoxBackColor As Integer
        Dim FlashScript, BoxTitle As String
        Dim BackFlashCount As Byte
        Dim BackFlashTime As Short
        Dim IsAlertRed As Boolean
        Dim SndPlay, SndCreate, SndBeep As String
        ' An unknown ID returns True with no script, and mMsgScript keeps its previous value.
        objMessage = getFromID(intID)
        If objMessage Is Nothing Then
            StackClear()
            Return True
        End If
        result = True
        ' The built-in kind from the table is consulted here, not objMessage.ShowKind. An entry
        ' whose stored kind differs still returns according to its built-in default.
        If getDefaultShowKind(intID) = MessageShowKind.BOX_YESNO_N Then
            ' getDefaultShowKind関数でシステムデフォルト表示種別を取得し、BOX_YESNO_N(いいえが標準選択値になっている場合)は、result = False
            result = False
        End If
        ' NONE returns early with the value already decided. A NONE entry whose built-in kind is
        ' BOX_YESNO_N therefore returns False without any script.
        If (objMessage.ShowKind = MessageShowKind.NONE) Then
            StackClear()
            Return result
        End If
        ' The text is filled before the stack is merged, so stacked texts never go through
        ' placeholder replacement.
        strMsg = getMessageText(objMessage, strValues, strMessageAdd1, strMessageAdd2)
        ' Non-empty stacked texts are joined with ↓ in stack order and put before the message,
        ' also with ↓; empty stacked entries are skipped. Example: a stack of A, an empty text and
        ' B, with message M, gives A↓B↓M.
        If bolUseStack Then
            If Not mTextStack Is Nothing Then
                Dim workValue As String = String.Empty
                Dim stackText As String
                Dim i As Integer
                For i = 0 To mTextStack.Count() - 1
                    stackText = DirectCast(mTextStack(i), String)
                    If stackText.Length > 0 Then
                        If workValue.Length > 0 Then
                            workValue = workValue & "↓" & stackText
                        Else
                            workValue = stackText
                        End If
                    End If
                Next
                If workValue.Length > 0 Then
                    If strMsg.Length > 0 Then
                        strMsg = workValue & "↓" & strMsg
                    Else
                        strMsg = workValue
                    End If
                End If
            End If
        End If
        ' The stack is emptied whether or not it was used, so stacked text never carries over to a
        ' later call.
        StackClear()
        IsAlertRed = False
        ' Label writing happens only when the name of the owner's base type contains this text.
        Const FrmOwner_TypeName As String = "Accept"
        FlashScript = String.Empty
        Dim HtmlBackRGB As String = String.Empty
        Select Case objMessage.ShowKind
            Case MessageShowKind.STATUSBAR
                strMsg = strMsg.Replace("↓", "&nbsp;")
                strMsg = strMsg.Replace(Chr(13) & Chr(10), "&nbsp;")
                strMsg = strMsg.Replace(Chr(13), "&nbsp;")
                strMsg = strMsg.Replace(Chr(10), "&nbsp;")
                ' frmOwner must not be Nothing. Only labels exactly two levels below the owner are
                ' written, every such label gets the same text, and labels nested deeper are not
                ' reached.
                If frmOwner.GetType().BaseType.ToString().Contains(FrmOwner_TypeName) Then
                    For Each c As Control In frmOwner.Controls
                        For Each cc As Control In c.Controls
                            If TypeOf cc Is System.Web.UI.WebControls.Label Then
                                Dim lbl As System.Web.UI.WebControls.Label
                                lbl = DirectCast(cc, System.Web.UI.WebControls.Label)
                                lbl.Text = strMsg
                            End If
                        Next
                    Next
                End If
            Case MessageShowKind.BOX_OK,
             MessageShowKind.BOX_YESNO_Y,
             MessageShowKind.BOX_YESNO_N
                ' Dialog text uses <br> for each break. CRLF is replaced first, so a pair becomes
                ' one <br>.
                strMsg = strMsg.Replace("↓", "<br>")
                strMsg = strMsg.Replace(Chr(13) & Chr(10), "<br>")
                strMsg = strMsg.Replace(Chr(13), "<br>")
                strMsg = strMsg.Replace(Chr(10), "<br>")
                Dim showFormColor As Boolean = False
                ' The stored dialog colours are used only when both background and foreground pass
                ' IsColor. The background is made opaque by adding -16777216 (&HFF000000) and
                ' converted to #RRGGBB; for example &H336699 becomes #336699.
                If IsColor(objMessage.BoxBackColor) Then
                    If IsColor(objMessage.BoxForeColor) Then
                        HtmlBackRGB = System.Drawing.ColorTranslator.ToHtml(Color.FromArgb(-16777216 + objMessage.BoxBackColor))
                        showFormColor = True
                    End If
                End If
                ' Otherwise the colour comes from MessageDialog.SetFormColor, which needs frmOwner
                ' to be a Page; any other control makes DirectCast throw InvalidCastException. For
                ' STATUSBAR entries HtmlBackRGB stays empty.
                If Not showFormColor Then
                    Dim helper As MessageDialog = New MessageDialog()
                    HtmlBackRGB = helper.SetFormColor(DirectCast(frmOwner, Page))
                End If
        End Select

        ' BoxBackColor is always the constant here. The entry's own BoxBackColor is used only
        ' through HtmlBackRGB above.
        BoxBackColor = DEFAULT_RRGGBB_COLOR
        ' FlashColor1 and FlashColor2 below hold the two flicker colours, not the dialog colours.
        BackFlashCount = objMessage.BackFlashCount
        BackFlashTime = objMessage.BackFlashTime
        FlashColor1 = Color.Empty
        FlashColor2 = Color.Empty
        ' Flicker is added when either the count or the time is positive, and delay is twice
        ' pause. Example: a count of 3 and a time of 150 give reps 3, pause 150 and delay 300.
        If (BackFlashCount > 0) OrElse _
            (BackFlashTime > 0) Then
            FlashColor1 = Color.FromArgb(-16777216 + objMessage.BackFlashColor1)
            FlashColor2 = Color.FromArgb(-16777216 + objMessage.BackFlashColor2)
            ' The flicker call targets the element whose id is document. Both colours are written
            ' as #RRGGBB from their R, G and B bytes.
            FlashScript = "$('#document').flicker("
            FlashScript = FlashScript & "{'reps': " & CStr(objMessage.BackFlashCount) & ""
            FlashScript = FlashScript & ",'pause': " & CStr(objMessage.BackFlashTime) & ""
            FlashScript = FlashScript & ",'delay': " & CStr(objMessage.BackFlashTime * 2) & ""
            FlashScript = FlashScript & ",'color1': '" & _
                String.Format("#{0:X2}{1:X2}{2:X2}", FlashColor1.R, FlashColor1.G, FlashColor1.B) & "'"
            FlashScript = FlashScript & ",'color2': '" & _
                String.Format("#{0:X2}{1:X2}{2:X2}", FlashColor2.R, FlashColor2.G, FlashColor2.B) & "'});"
        End If
        SndCreate = String.Empty
        SndPlay = String.Empty
        ' SndCreate creates the audio element and SndPlay plays it; a sound is emitted only when
        ' both are set. SYSTEM_QUESTION and any kind not listed produce no sound.
        Select Case objMessage.SoundKind
            ' Each sound kind creates its own audio element variable and plays it. Only one kind
            ' applies per call, so the variable names never clash within one script.
            Case SoundKind.CONSOLE_BEEP
                SndCreate = "var audioPcBeep = document.createElement('audio');"
                SndCreate = SndCreate & "audioPcBeep.setAttribute('src', 'sound/pcBeep.mp3');"
                SndPlay = "audioPcBeep.play();"
            Case SoundKind.SYSTEM_BEEP
                SndCreate = "var audioBeep = document.createElement('audio');"
                SndCreate = SndCreate & "audioBeep.setAttribute('src', 'sound/beep.mp3');"
                SndPlay = "audioBeep.play();"
            Case SoundKind.SYSTEM_EXCLAMATION
                SndCreate = "var audioAlert = document.createElement('audio');"
                SndCreate = SndCreate & "audioAlert.setAttribute('src', 'sound/exclamation.mp3');"
                SndPlay = "audioAlert.play();"
            Case SoundKind.SYSTEM_ASTERISK
                SndCreate = "var audioInfo = document.createElement('audio');"
                SndCreate = SndCreate & "audioInfo.setAttribute('src', 'sound/asterisk.mp3');"
                SndPlay = "audioInfo.play();"
            Case SoundKind.SYSTEM_QUESTION
            Case SoundKind.SYSTEM_HAND
                SndCreate = "var audioError = document.createElement('audio');"
                SndCreate = SndCreate & "audioError.setAttribute('src', 'sound/hand.mp3');"
                SndPlay = "audioError.play();"
            Case SoundKind.CUSTOM
                SndCreate = "var audioCustom = document.createElement('audio');"
                ' One specific local sound path is mapped to a sound file served relative to the
                ' page. Any other location is encoded with JavaScriptStringEncode because it is
                ' placed inside a single-quoted JavaScript literal.
                If objMessage.SoundLocation.Equals("C:\Windows\Media\chimes.wav") Then
                    SndCreate = SndCreate & "audioCustom.setAttribute('src', 'sound/chimes.mp3');"
                Else
                    SndCreate = SndCreate & "audioCustom.setAttribute('src', '" & HttpUtility.JavaScriptStringEncode(objMessage.SoundLocation) & "');"
                End If
                SndPlay = "audioCustom.play();"
        End Select
        ' Not used anywhere below.
        SndBeep = String.Empty
        ' The page title becomes the dialog title, and an empty title falls back to a constant
        ' title text.
        If frmOwner.Page.Title.Length > 0 Then
            BoxTitle = frmOwner.Page.Title
        Else
            BoxTitle = "当日投票システム"
        End If

        'return script
        If (strMsg <> String.Empty) Then
            ' Reached only for a non-empty text, which can still come from an add text even when
            ' the entry's own text is empty.
            Dim strAlert As String = String.Empty
            ' The message and title are placed inside single-quoted JavaScript literals, so both
            ' are encoded. This happens after the <br> and &nbsp; substitutions; the escapes are
            ' decoded by the JavaScript parser, so that markup still reaches the dialog.
            strMsg = HttpUtility.JavaScriptStringEncode(strMsg)
            BoxTitle = HttpUtility.JavaScriptStringEncode(BoxTitle)

            'sound
            If (SndCreate.Length > 0 AndAlso SndPlay.Length > 0) Then
                ' Sound statements are placed first, and only when both the creating and the
                ' playing statement exist.
                strAlert = SndCreate & SndPlay
            End If

            'flash
            If (FlashScript.Length > 0) Then
                ' Flicker follows the sound and comes before the dialog call.
                strAlert = strAlert & FlashScript
            End If

            'message
            If ((objMessage.BoxBackColor = Int32.MinValue) AndAlso _
                (objMessage.BoxForeColor = Int32.MinValue) AndAlso _
                (objMessage.BackFlashColor1 = Int32.MinValue) AndAlso _
                (objMessage.BackFlashColor2 = Int32.MinValue) AndAlso _
                (objMessage.IsAlert)) Then

                ' When all four stored colours are Int32.MinValue (unset) and the entry is an
                ' alert, jWarn is used with the default pink background, whatever the IconType.
                strAlert += "jWarn('" & strMsg & "', '" & BoxTitle & "'"

                strAlert = strAlert + ",{background: '" & ColorTranslator.ToHtml(Color.FromArgb(-16777216 + BoxBackColor)) & "'"

                'yes-no dialog
                If (objMessage.ShowKind = MessageShowKind.BOX_YESNO_Y OrElse _
                    objMessage.ShowKind = MessageShowKind.BOX_YESNO_N) Then
                    ' Yes/no kinds end with an empty function(r) {} callback in the exact form
                    ' SetAcceptAlertScript searches for, so another dialog can later be chained
                    ' in. OK kinds close the call directly.
                    strAlert = strAlert & ",btnbackground:'" & ColorTranslator.ToHtml(Color.FromArgb(-16777216 + BoxBackColor)) & "'}"
                    strAlert = strAlert & ", function(r) {});"
                Else
                    strAlert = strAlert & ",btnbackground:'" & ColorTranslator.ToHtml(Color.FromArgb(-16777216 + BoxBackColor)) & "'});"
                End If
            Else
                ' Otherwise the dialog function follows IconType, with the background from
                ' HtmlBackRGB, and only SYS_QUESTION gets the empty callback. An icon type not
                ' listed adds no dialog, so the script holds only sound and flicker statements, or
                ' nothing.
                Select Case objMessage.IconType
                    Case MessageIconKind.SYS_INFORMATION
                        strAlert = strAlert + "jAlert('" & strMsg & "', '" & BoxTitle & "'"
                        strAlert = strAlert + ",{background: '" & HtmlBackRGB & "'"
                        strAlert = strAlert + ",btnbackground:'" & HtmlBackRGB & "'});"
                    Case MessageIconKind.SYS_QUESTION
                        strAlert = strAlert + "jConfirm('" & strMsg & "', '" & BoxTitle & "'"
                        strAlert = strAlert + ",{background: '" & HtmlBackRGB & "'"
                        strAlert = strAlert + ",btnbackground:'" & HtmlBackRGB & "'}"
                        strAlert = strAlert & ", function(r) {});"
                    Case MessageIconKind.SYS_WARNING
                        strAlert = strAlert + "jWarn('" & strMsg & "', '" & BoxTitle & "'"
                        strAlert = strAlert + ",{background: '" & HtmlBackRGB & "'"
                        strAlert = strAlert + ",btnbackground:'" & HtmlBackRGB & "'});"
                    Case MessageIconKind.SYS_ERROR
                        strAlert = strAlert + "jError('" & strMsg & "', '" & BoxTitle & "'"
                        strAlert = strAlert + ",{background: '" & HtmlBackRGB & "'"
                        strAlert = strAlert + ",btnbackground:'" & HtmlBackRGB & "'});"
                End Select
            End If


            ' mMsgScript is the only place the script goes. Show returns just the Boolean.
            mMsgScript = strAlert
        Else
            ' With no text there is nothing to confirm, so even a BOX_YESNO_N entry returns True
            ' here.
            result = True

        End If

        ' For dialogs, this Boolean is the default answer decided up front, not the user's choice.
        Return result
    End Function

    ''' <summary>
    ''' Returns the form's background as an #RRGGBB string from DialogHelper.GetBackFormRGB, made
    ''' opaque in the same way as in showMessage.
    ''' </summary>
    Public Function SetFormColorQuery(ByVal form As System.Web.UI.Control) As String
        Dim helper As MessageService.DialogHelper = New MessageService.DialogHelper("", "", "")
        Dim lRGB As Integer = 0
        Dim HtmlBackRGB As String = String.Empty
        ' Any error jumps straight to the return. If GetBackFormRGB or the conversion throws, the
        ' result is an empty string.
        On Error GoTo FINALY
        lRGB = helper.GetBackFormRGB(form)
        ' Adding -16777216 sets the alpha byte to FF, so a plain RGB value such as &H336699
        ' becomes #336699.
        HtmlBackRGB = System.Drawing.ColorTranslator.ToHtml(Color.FromArgb(-16777216 + lRGB))
FINALY:

        Return HtmlBackRGB

    End Function


End Class
