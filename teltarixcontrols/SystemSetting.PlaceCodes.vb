' Loads and saves polling-place and code-numbering settings for SystemSetting as get/set pairs,
' each tied to one key of a settings table. Each get routine filters a DataTable the caller has
' already filled. That table is either tblSencom, keyed by c_id and c_key, or tblGeneral, keyed by
' ID and CodeI. The routine copies the first matching row into element 1 of a member array and
' leaves that element untouched when no row matches. Each set routine fills parallel column and
' value arrays, builds an update text with a where clause and an insert text from them, and passes
' both to ExecuteSql with the caller's command array and retry count, returning its Boolean. A
' setter's where clause matches its reader's filter, so a written value is found again by the next
' read.
Option Explicit On

Imports System.Data

Partial Public Class SystemSetting
	Inherits SettingBasis

	' 投票所設定

    ' フォント名書込み
    Private Function setFontName(ByRef strComputerName As String, ByRef dbCommand() As Common.DbCommand, ByRef intRetryCount As Integer) As Boolean

        ' Writes mFontName(1) as c_data of the row with c_id 9B and c_key 03; the single quotes
        ' inside the key values make them SQL text literals, while the data itself goes through
        ' GetSqlStringValue.
        Dim strWhere As String
        ' Elements 0 to 3 of strInsItem and strInsValue pair up column by column, so both arrays
        ' must keep the same order and length.
        Dim strInsItem(3) As String
        Dim strInsValue(3) As String
        strWhere = "[c_id]='9B' AND [c_key]='03'"
        strInsItem(0) = "c_id"
        strInsItem(1) = "c_key"
        strInsItem(2) = "c_skey"
        strInsItem(3) = "c_data"
        strInsValue(0) = "'9B'"
        strInsValue(1) = "'03'"
        strInsValue(2) = "'0'"
        strInsValue(3) = Me.GetSqlStringValue(Me.mFontName(1))

        ' ExecuteSql receives the update text, built from the same pairs plus strWhere, and the
        ' insert text, built from the pairs alone; its Boolean becomes this method's result.
        setFontName = Me.ExecuteSql(dbCommand, intRetryCount, Me.GetSqlTextForUpdateS(strInsItem, strInsValue, strWhere), Me.GetSqlTextForInsertS(strInsItem, strInsValue), Nothing)
        strInsItem = Nothing
        strInsValue = Nothing
    End Function

    ' 有権者台帳数読込み
    Private Sub getPlacePersonNumber(ByRef tblSencom As DataTable)
        Dim rd() As DataRow

        ' Only the first matching row is read and any further rows with c_id 35 are ignored; with
        ' no match the stored count keeps its current value.
        rd = tblSencom.Select("[c_id]='35'")
        If rd.Length > 0 Then
            ' The current count is passed as GetInteger's second argument, and a negative result
            ' is raised to 0, so the count never stays below zero after a read.
            Me.mPlacePersonNumber(1) = Me.GetInteger(rd(0)("c_data"), Me.mPlacePersonNumber(1))
            If Me.mPlacePersonNumber(1) < 0 Then Me.mPlacePersonNumber(1) = 0
        End If
        rd = Nothing
    End Sub

    ' 有権者台帳数書込み
    Private Function setPlacePersonNumber(ByRef strComputerName As String, ByRef dbCommand() As Common.DbCommand, ByRef intRetryCount As Integer) As Boolean

        Dim strWhere As String
        Dim strInsItem(3) As String
        Dim strInsValue(3) As String
        ' The where clause tests only c_id, like the reader's filter, while an inserted row also
        ' carries c_key 1 and c_skey 0.
        strWhere = "[c_id]='35'"
        strInsItem(0) = "c_id"
        strInsItem(1) = "c_key"
        strInsItem(2) = "c_skey"
        strInsItem(3) = "c_data"
        strInsValue(0) = "'35'"
        strInsValue(1) = "'1'"
        strInsValue(2) = "'0'"
        ' The integer is written as text through GetSqlStringValue, the c_data form
        ' getPlacePersonNumber parses back.
        strInsValue(3) = Me.GetSqlStringValue(Me.mPlacePersonNumber(1).ToString())

        setPlacePersonNumber = Me.ExecuteSql(dbCommand, intRetryCount, Me.GetSqlTextForUpdateS(strInsItem, strInsValue, strWhere), Me.GetSqlTextForInsertS(strInsItem, strInsValue), Nothing)
        strInsItem = Nothing
        strInsValue = Nothing
    End Function

    ' 連番管理加算値読込み
    Private Sub getPlaceAddCode(ByRef tblSencom As DataTable)
        Dim rd() As DataRow
        Dim strData As String
        Dim strAD() As String

        ' This row's c_data holds four integers joined by plus signs, in the order town, Num1,
        ' Num2, Num3.
        rd = tblSencom.Select("[c_id]='9C' AND [c_key]='01'")
        If rd.Length > 0 Then
            strData = Me.GetString(rd(0)("c_data"))
            ' An empty string skips all parsing, so all four values keep their current settings.
            If strData.Length > 0 Then
                ' Example: 3+10+0+5 splits into four parts giving town 3, Num1 10, Num2 0, Num3 5;
                ' a shorter string such as 3+10 updates only town and Num1 and leaves the other
                ' two as they were.
                strAD = strData.Split("+"c)
                If strAD.Length > 0 Then
                    ' Each part is parsed with its field's current value as the second argument
                    ' and clamped to 0 if negative.
                    Me.mPlaceAddCodeTown(1) = Me.GetInteger(strAD(0), Me.mPlaceAddCodeTown(1))
                    If Me.mPlaceAddCodeTown(1) < 0 Then Me.mPlaceAddCodeTown(1) = 0
                End If
                If strAD.Length > 1 Then
                    Me.mPlaceAddCodeNum1(1) = Me.GetInteger(strAD(1), Me.mPlaceAddCodeNum1(1))
                    If Me.mPlaceAddCodeNum1(1) < 0 Then Me.mPlaceAddCodeNum1(1) = 0
                End If
                If strAD.Length > 2 Then
                    Me.mPlaceAddCodeNum2(1) = Me.GetInteger(strAD(2), Me.mPlaceAddCodeNum2(1))
                    If Me.mPlaceAddCodeNum2(1) < 0 Then Me.mPlaceAddCodeNum2(1) = 0
                End If
                If strAD.Length > 3 Then
                    Me.mPlaceAddCodeNum3(1) = Me.GetInteger(strAD(3), Me.mPlaceAddCodeNum3(1))
                    If Me.mPlaceAddCodeNum3(1) < 0 Then Me.mPlaceAddCodeNum3(1) = 0
                End If
            End If
        End If
        rd = Nothing
    End Sub

    ' 連番管理加算値書込み
    Private Function setPlaceAddCode(ByRef strComputerName As String, ByRef dbCommand() As Common.DbCommand, ByRef intRetryCount As Integer) As Boolean

        Dim strWhere As String
        Dim strData As String
        Dim strInsItem(3) As String
        Dim strInsValue(3) As String
        strWhere = "[c_id]='9C' AND [c_key]='01'"
        ' All four parts are always built so the reader's split finds every position; a value of
        ' zero or below is written as 0.
        If Me.mPlaceAddCodeTown(1) > 0 Then
            strData = Me.mPlaceAddCodeTown(1).ToString()
        Else
            strData = "0"
        End If
        ' Example: town 3, Num1 0, Num2 12, Num3 0 gives 3+0+12+0, which getPlaceAddCode splits
        ' back into the same four values.
        If Me.mPlaceAddCodeNum1(1) > 0 Then
            strData = strData & "+" & Me.mPlaceAddCodeNum1(1).ToString()
        Else
            strData = strData & "+0"
        End If
        If Me.mPlaceAddCodeNum2(1) > 0 Then
            strData = strData & "+" & Me.mPlaceAddCodeNum2(1).ToString()
        Else
            strData = strData & "+0"
        End If
        If Me.mPlaceAddCodeNum3(1) > 0 Then
            strData = strData & "+" & Me.mPlaceAddCodeNum3(1).ToString()
        Else
            strData = strData & "+0"
        End If
        strInsItem(0) = "c_id"
        strInsItem(1) = "c_key"
        strInsItem(2) = "c_skey"
        strInsItem(3) = "c_data"
        strInsValue(0) = "'9C'"
        strInsValue(1) = "'01'"
        strInsValue(2) = "'0'"
        ' The joined string is stored as c_data under 9C/01, the key the reader selects.
        strInsValue(3) = Me.GetSqlStringValue(strData)

        setPlaceAddCode = Me.ExecuteSql(dbCommand, intRetryCount, Me.GetSqlTextForUpdateS(strInsItem, strInsValue, strWhere), Me.GetSqlTextForInsertS(strInsItem, strInsValue), Nothing)
        strInsItem = Nothing
        strInsValue = Nothing
    End Function

    ' 投票区内番号開始点読込み
    Private Sub getPlaceRelationCode(ByRef tblSencom As DataTable)
        Dim rd() As DataRow

        ' Key 02 under 9C holds a single integer in c_data; a missing row leaves
        ' mPlaceRelationCode(1) as it is, and a negative parse becomes 0.
        rd = tblSencom.Select("[c_id]='9C' AND [c_key]='02'")
        If rd.Length > 0 Then
            Me.mPlaceRelationCode(1) = Me.GetInteger(rd(0)("c_data"), Me.mPlaceRelationCode(1))
            If Me.mPlaceRelationCode(1) < 0 Then Me.mPlaceRelationCode(1) = 0
        End If
        rd = Nothing
    End Sub

    ' 投票区内番号開始点書込み
    Private Function setPlaceRelationCode(ByRef strComputerName As String, ByRef dbCommand() As Common.DbCommand, ByRef intRetryCount As Integer) As Boolean

        Dim strWhere As String
        Dim strInsItem(3) As String
        Dim strInsValue(3) As String
        ' Same key as getPlaceRelationCode, so the integer round-trips as text in c_data.
        strWhere = "[c_id]='9C' AND [c_key]='02'"
        strInsItem(0) = "c_id"
        strInsItem(1) = "c_key"
        strInsItem(2) = "c_skey"
        strInsItem(3) = "c_data"
        strInsValue(0) = "'9C'"
        strInsValue(1) = "'02'"
        strInsValue(2) = "'0'"
        strInsValue(3) = Me.GetSqlStringValue(Me.mPlaceRelationCode(1).ToString())

        setPlaceRelationCode = Me.ExecuteSql(dbCommand, intRetryCount, Me.GetSqlTextForUpdateS(strInsItem, strInsValue, strWhere), Me.GetSqlTextForInsertS(strInsItem, strInsValue), Nothing)
        strInsItem = Nothing
        strInsValue = Nothing
    End Function

    ' 投票区内投票所番号読込み
    Private Sub getPlaceFamilyCode(ByRef tblSencom As DataTable)
        Dim rd() As DataRow

        ' Same single-integer pattern as key 02, here under key 04 of 9C.
        rd = tblSencom.Select("[c_id]='9C' AND [c_key]='04'")
        If rd.Length > 0 Then
            Me.mPlaceFamilyCode(1) = Me.GetInteger(rd(0)("c_data"), Me.mPlaceFamilyCode(1))
            If Me.mPlaceFamilyCode(1) < 0 Then Me.mPlaceFamilyCode(1) = 0
        End If
        rd = Nothing
    End Sub

    ' 投票区内投票所番号書込み
    Private Function setPlaceFamilyCode(ByRef strComputerName As String, ByRef dbCommand() As Common.DbCommand, ByRef intRetryCount As Integer) As Boolean

        Dim strWhere As String
        Dim strInsItem(3) As String
        Dim strInsValue(3) As String
        strWhere = "[c_id]='9C' AND [c_key]='04'"
        strInsItem(0) = "c_id"
        strInsItem(1) = "c_key"
        strInsItem(2) = "c_skey"
        strInsItem(3) = "c_data"
        strInsValue(0) = "'9C'"
        strInsValue(1) = "'04'"
        strInsValue(2) = "'0'"
        strInsValue(3) = Me.GetSqlStringValue(Me.mPlaceFamilyCode(1).ToString())

        setPlaceFamilyCode = Me.ExecuteSql(dbCommand, intRetryCount, Me.GetSqlTextForUpdateS(strInsItem, strInsValue, strWhere), Me.GetSqlTextForInsertS(strInsItem, strInsValue), Nothing)
        strInsItem = Nothing
        strInsValue = Nothing
    End Function

    ' 投票所管理コード読込み
    Private Sub getPlacePollsCode(ByRef tblSencom As DataTable)
        Dim rd() As DataRow

        ' Rows with c_id 00 keep their value in c_ad rather than c_data, so this reader and its
        ' setter both use that column.
        rd = tblSencom.Select("[c_id]='00' AND [c_key]='02'")
        If rd.Length > 0 Then
            Me.mPlacePollsCode(1) = Me.GetInteger(rd(0)("c_ad"), Me.mPlacePollsCode(1))
            If Me.mPlacePollsCode(1) < 0 Then Me.mPlacePollsCode(1) = 0
        End If
        rd = Nothing
    End Sub

    ' 投票所管理コード書込み
    Private Function setPlacePollsCode(ByRef strComputerName As String, ByRef dbCommand() As Common.DbCommand, ByRef intRetryCount As Integer) As Boolean

        Dim strWhere As String
        Dim strInsItem(3) As String
        Dim strInsValue(3) As String
        strWhere = "[c_id]='00' AND [c_key]='02'"
        strInsItem(0) = "c_id"
        strInsItem(1) = "c_key"
        strInsItem(2) = "c_skey"
        ' The fourth column is c_ad, matching what getPlacePollsCode reads; a value written to
        ' c_data would not be seen by that reader.
        strInsItem(3) = "c_ad"
        strInsValue(0) = "'00'"
        strInsValue(1) = "'02'"
        strInsValue(2) = "'0'"
        strInsValue(3) = Me.GetSqlStringValue(Me.mPlacePollsCode(1).ToString())

        setPlacePollsCode = Me.ExecuteSql(dbCommand, intRetryCount, Me.GetSqlTextForUpdateS(strInsItem, strInsValue, strWhere), Me.GetSqlTextForInsertS(strInsItem, strInsValue), Nothing)
        strInsItem = Nothing
        strInsValue = Nothing
    End Function

    '受付桁数 
    Private Sub getCodeLenAccept(ByRef tblSencom As DataTable)
        Dim rd() As DataRow

        ' Key 06 under 00, read from c_ad and clamped to 0 like the other code settings.
        rd = tblSencom.Select("[c_id]='00' AND [c_key]='06'")
        If rd.Length > 0 Then
            Me.mCodeLenAccept(1) = Me.GetInteger(rd(0)("c_ad"), Me.mCodeLenAccept(1))
            If Me.mCodeLenAccept(1) < 0 Then Me.mCodeLenAccept(1) = 0
        End If
        rd = Nothing
    End Sub

    '受付桁数 書込み
    Private Function setCodeLenAccept(ByRef strComputerName As String, ByRef dbCommand() As Common.DbCommand, ByRef intRetryCount As Integer) As Boolean

        Dim strWhere As String
        Dim strInsItem(3) As String
        Dim strInsValue(3) As String
        ' Written to c_ad of 00/06, the field getCodeLenAccept reads.
        strWhere = "[c_id]='00' AND [c_key]='06'"
        strInsItem(0) = "c_id"
        strInsItem(1) = "c_key"
        strInsItem(2) = "c_skey"
        strInsItem(3) = "c_ad"
        strInsValue(0) = "'00'"
        strInsValue(1) = "'06'"
        strInsValue(2) = "'0'"
        strInsValue(3) = Me.GetSqlStringValue(Me.mCodeLenAccept(1).ToString())

        setCodeLenAccept = Me.ExecuteSql(dbCommand, intRetryCount, Me.GetSqlTextForUpdateS(strInsItem, strInsValue, strWhere), Me.GetSqlTextForInsertS(strInsItem, strInsValue), Nothing)
        strInsItem = Nothing
        strInsValue = Nothing
    End Function


    ' 投票区内投票所数読込み
    Private Sub getCodeLenConstituency(ByRef tblSencom As DataTable)
        Dim rd() As DataRow

        ' Key 91 under 00, read from c_ad with the same clamping to 0.
        rd = tblSencom.Select("[c_id]='00' AND [c_key]='91'")
        If rd.Length > 0 Then
            Me.mCodeLenConstituency(1) = Me.GetInteger(rd(0)("c_ad"), Me.mCodeLenConstituency(1))
            If Me.mCodeLenConstituency(1) < 0 Then Me.mCodeLenConstituency(1) = 0
        End If
        rd = Nothing
    End Sub

    ' 投票区内投票所数書込み
    Private Function setCodeLenConstituency(ByRef strComputerName As String, ByRef dbCommand() As Common.DbCommand, ByRef intRetryCount As Integer) As Boolean

        Dim strWhere As String
        Dim strInsItem(3) As String
        Dim strInsValue(3) As String
        strWhere = "[c_id]='00' AND [c_key]='91'"
        strInsItem(0) = "c_id"
        strInsItem(1) = "c_key"
        strInsItem(2) = "c_skey"
        strInsItem(3) = "c_ad"
        strInsValue(0) = "'00'"
        strInsValue(1) = "'91'"
        strInsValue(2) = "'0'"
        strInsValue(3) = Me.GetSqlStringValue(Me.mCodeLenConstituency(1).ToString())

        setCodeLenConstituency = Me.ExecuteSql(dbCommand, intRetryCount, Me.GetSqlTextForUpdateS(strInsItem, strInsValue, strWhere), Me.GetSqlTextForInsertS(strInsItem, strInsValue), Nothing)
        strInsItem = Nothing
        strInsValue = Nothing
    End Function

    ' 開票区管理コード数読込み
    Private Sub getCodeLenCounting(ByRef tblSencom As DataTable)
        Dim rd() As DataRow

        ' Key 92 under 00, read from c_ad with the same clamping to 0.
        rd = tblSencom.Select("[c_id]='00' AND [c_key]='92'")
        If rd.Length > 0 Then
            Me.mCodeLenCounting(1) = Me.GetInteger(rd(0)("c_ad"), Me.mCodeLenCounting(1))
            If Me.mCodeLenCounting(1) < 0 Then Me.mCodeLenCounting(1) = 0
        End If
        rd = Nothing
    End Sub

    ' 開票区管理コード数書込み
    Private Function setCodeLenCounting(ByRef strComputerName As String, ByRef dbCommand() As Common.DbCommand, ByRef intRetryCount As Integer) As Boolean

        Dim strWhere As String
        Dim strInsItem(3) As String
        Dim strInsValue(3) As String
        strWhere = "[c_id]='00' AND [c_key]='92'"
        strInsItem(0) = "c_id"
        strInsItem(1) = "c_key"
        strInsItem(2) = "c_skey"
        strInsItem(3) = "c_ad"
        strInsValue(0) = "'00'"
        strInsValue(1) = "'92'"
        strInsValue(2) = "'0'"
        strInsValue(3) = Me.GetSqlStringValue(Me.mCodeLenCounting(1).ToString())

        setCodeLenCounting = Me.ExecuteSql(dbCommand, intRetryCount, Me.GetSqlTextForUpdateS(strInsItem, strInsValue, strWhere), Me.GetSqlTextForInsertS(strInsItem, strInsValue), Nothing)
        strInsItem = Nothing
        strInsValue = Nothing
    End Function

    ' 自宅投票所コード採番値読込み
    Private Sub getPlaceHomeCode(ByRef tblSencom As DataTable)
        Dim rd() As DataRow
        Dim intCode As Integer

        ' Key 07 gives a base value; key 08 is consulted only when that base is above zero, so a
        ' zero or negative base leaves all three home-code fields unchanged.
        rd = tblSencom.Select("[c_id]='00' AND [c_key]='07'")
        If rd.Length > 0 Then
            intCode = Me.GetInteger(rd(0)("c_ad"))
            If intCode > 0 Then
                ' The base is stored before key 08 is looked up, so when no 08 row exists only the
                ' base changes, not the total or the offset.
                Me.mPlaceHomeCode1(1) = intCode
                rd = tblSencom.Select("[c_id]='00' AND [c_key]='08'")
                If rd.Length > 0 Then
                    ' The stored 08 value is an offset, and adding the base gives the total; the
                    ' second argument is the current total less the base, putting it in the same
                    ' offset terms. Example: 07 holds 100 and 08 holds 5, giving total 105, base
                    ' 100 and offset 5.
                    Me.mPlaceHomeCode(1) = Me.GetInteger(rd(0)("c_ad"), Me.mPlaceHomeCode(1) - intCode) + intCode
                    ' The offset is the total less the key 07 base, so after a read the total always
                    ' equals the key 07 base plus this offset.
                    Me.mPlaceHomeCode2(1) = Me.mPlaceHomeCode(1) - intCode
                    ' A negative total, such as base 100 with offset -150 giving -50, clears base,
                    ' total and offset together rather than the total alone.
                    If Me.mPlaceHomeCode(1) < 0 Then
                        Me.mPlaceHomeCode(1) = 0
                        Me.mPlaceHomeCode1(1) = 0
                        Me.mPlaceHomeCode2(1) = 0
                    End If
                End If
            End If
        End If
        rd = Nothing
    End Sub

    ' 自宅投票所コード採番値書込み
    Private Function setPlaceHomeCode(ByRef strComputerName As String, ByRef dbCommand() As Common.DbCommand, ByRef intRetryCount As Integer) As Boolean

        Dim strWhere As String
        Dim strInsItem(3) As String
        Dim strInsValue(3) As String
        ' The base goes to key 07 first; key 08 is written only when that first call returns True,
        ' so a failed first write leaves 08 untouched and the method returns False.
        strWhere = "[c_id]='00' AND [c_key]='07'"
        strInsItem(0) = "c_id"
        strInsItem(1) = "c_key"
        strInsItem(2) = "c_skey"
        strInsItem(3) = "c_ad"
        strInsValue(0) = "'00'"
        strInsValue(1) = "'07'"
        strInsValue(2) = "'0'"
        ' Only the base and the offset are written; the total is not stored and is rebuilt on the
        ' next read as base plus offset.
        strInsValue(3) = Me.GetSqlStringValue(Me.mPlaceHomeCode1(1).ToString())
        setPlaceHomeCode = Me.ExecuteSql(dbCommand, intRetryCount, Me.GetSqlTextForUpdateS(strInsItem, strInsValue, strWhere), Me.GetSqlTextForInsertS(strInsItem, strInsValue), Nothing)
        If setPlaceHomeCode Then
            strWhere = "[c_id]='00' AND [c_key]='08'"
            ' ReDim replaces both arrays with fresh four-element arrays before they are refilled
            ' for key 08.
            ReDim strInsItem(3)
            strInsItem(0) = "c_id"
            strInsItem(1) = "c_key"
            strInsItem(2) = "c_skey"
            strInsItem(3) = "c_ad"
            ReDim strInsValue(3)
            strInsValue(0) = "'00'"
            strInsValue(1) = "'08'"
            strInsValue(2) = "'0'"
            ' The offset is written to 08, and the result of this second call becomes the method's
            ' result.
            strInsValue(3) = Me.GetSqlStringValue(Me.mPlaceHomeCode2(1).ToString())
            setPlaceHomeCode = Me.ExecuteSql(dbCommand, intRetryCount, Me.GetSqlTextForUpdateS(strInsItem, strInsValue, strWhere), Me.GetSqlTextForInsertS(strInsItem, strInsValue), Nothing)
        End If
        strInsItem = Nothing
        strInsValue = Nothing
    End Function


    ' 自治体設定読込み
    Private Sub getSystemData(ByRef tblGeneral As DataTable)
        Dim rd() As DataRow
        Dim intData As Integer

        ' General settings sit in tblGeneral under ID WKU00, with the numeric CodeI selecting the
        ' item; CodeI 0 holds the kind as an integer in DataI.
        rd = tblGeneral.Select("[ID]='WKU00' AND [CodeI]=0")
        If rd.Length > 0 Then
            intData = Me.GetInteger(rd(0)("DataI"))
            ' Each listed SystemDataKind value is kept; any other integer is stored as 一般.
            Select Case intData
                Case SystemDataKind.農業委員会 '〜 農業委員会
                    Me.mSystemData(1) = SystemDataKind.農業委員会
                Case SystemDataKind.海区 '〜 海区
                    Me.mSystemData(1) = SystemDataKind.海区
                Case SystemDataKind.財産区 '〜 財産区
                    Me.mSystemData(1) = SystemDataKind.財産区
                Case SystemDataKind.土地改良区 '〜 土地改良区
                    Me.mSystemData(1) = SystemDataKind.土地改良区
                Case SystemDataKind.署名簿 '〜 署名簿
                    Me.mSystemData(1) = SystemDataKind.署名簿
                Case Else
                    Me.mSystemData(1) = SystemDataKind.一般
            End Select
        End If
        rd = Nothing
    End Sub

    ' 自治体設定書込み
    Private Function setSystemData(ByRef strComputerName As String, ByRef dbCommand() As Common.DbCommand, ByRef intRetryCount As Integer) As Boolean

        Dim strWhere As String
        Dim strInsItem(2) As String
        Dim strInsValue(2) As String
        ' CodeI and its value are unquoted because CodeI is compared as a number, unlike the
        ' quoted text keys of the c_id rows.
        strWhere = "[ID]='WKU00' AND [CodeI]=0"
        strInsItem(0) = "ID"
        strInsItem(1) = "CodeI"
        strInsItem(2) = "DataI"
        strInsValue(0) = "'WKU00'"
        strInsValue(1) = "0"
        ' The enum is written as its integer, the form getSystemData maps back.
        strInsValue(2) = CInt(Me.mSystemData(1)).ToString()

        ' The G builders serve the ID/CodeI table, in place of the S builders used for the c_id
        ' rows.
        setSystemData = Me.ExecuteSql(dbCommand, intRetryCount, Me.GetSqlTextForUpdateG(strInsItem, strInsValue, strWhere), Me.GetSqlTextForInsertG(strInsItem, strInsValue), Nothing)
        strInsItem = Nothing
        strInsValue = Nothing
    End Function

    ' 再交付不可印文字読込み
    Private Sub getReplacePenalty(ByRef tblGeneral As DataTable)
        Dim rd() As DataRow

        rd = tblGeneral.Select("[ID]='WKU00' AND [CodeI]=1")
        If rd.Length > 0 Then
            ' CodeI 1 holds both the text in DataS and an on/off flag in DataI; only a DataI of 1
            ' turns the flag on, and any other value turns it off.
            Me.mReplacePenaltyText(1) = Me.GetString(rd(0)("DataS"))
            Me.mReplacePenalty(1) = (Me.GetInteger(rd(0)("DataI")) = 1)
        End If
        rd = Nothing
    End Sub

    ' 再交付不可印文字書込み
    Private Function setReplacePenalty(ByRef strComputerName As String, ByRef dbCommand() As Common.DbCommand, ByRef intRetryCount As Integer) As Boolean

        Dim strWhere As String
        Dim strInsItem(3) As String
        Dim strInsValue(3) As String
        strWhere = "[ID]='WKU00' AND [CodeI]=1"
        strInsItem(0) = "ID"
        strInsItem(1) = "CodeI"
        strInsItem(2) = "DataS"
        strInsItem(3) = "DataI"
        strInsValue(0) = "'WKU00'"
        strInsValue(1) = "1"
        strInsValue(2) = Me.GetSqlStringValue(Me.mReplacePenaltyText(1))
        ' IIf returns Object, so CStr turns the chosen 1 or 0 back into a string, which goes in
        ' unquoted like CodeI.
        strInsValue(3) = CStr(IIf(Me.mReplacePenalty(1), "1", "0"))
        setReplacePenalty = Me.ExecuteSql(dbCommand, intRetryCount, Me.GetSqlTextForUpdateG(strInsItem, strInsValue, strWhere), Me.GetSqlTextForInsertG(strInsItem, strInsValue), Nothing)
        strInsItem = Nothing
        strInsValue = Nothing
    End Function

    ' 既定投票モード設定コード読込み
    Private Sub getDefaultVoteCode(ByRef tblGeneral As DataTable)
        Dim rd() As DataRow

        rd = tblGeneral.Select("[ID]='WKU00' AND [CodeI]=2")
        If rd.Length > 0 Then
            ' Nothing is passed as GetString's second argument here, unlike the other text
            ' readers, which pass no second argument.
            Me.mDefaultVoteCode(1) = Me.GetString(rd(0)("DataS"), Nothing)
        End If
        rd = Nothing
    End Sub

    ' 既定投票モード設定コード書込み
    Private Function setDefaultVoteCode(ByRef strComputerName As String, ByRef dbCommand() As Common.DbCommand, ByRef intRetryCount As Integer) As Boolean

        Dim strWhere As String
        Dim strInsItem(2) As String
        Dim strInsValue(2) As String
        strWhere = "[ID]='WKU00' AND [CodeI]=2"
        strInsItem(0) = "ID"
        strInsItem(1) = "CodeI"
        strInsItem(2) = "DataS"
        strInsValue(0) = "'WKU00'"
        strInsValue(1) = "2"
        strInsValue(2) = Me.GetSqlStringValue(Me.mDefaultVoteCode(1))
        setDefaultVoteCode = Me.ExecuteSql(dbCommand, intRetryCount, Me.GetSqlTextForUpdateG(strInsItem, strInsValue, strWhere), Me.GetSqlTextForInsertG(strInsItem, strInsValue), Nothing)
        strInsItem = Nothing
        strInsValue = Nothing
    End Function

    ' 2次元バーコードに選挙IDを盛り込むターム
    Private Sub getBarcodeUseElectionID(ByRef tblGeneral As DataTable)
        Dim rd() As DataRow
        Dim intData As Integer

        rd = tblGeneral.Select("[ID]='WKU00' AND [CodeI]=3")
        If rd.Length > 0 Then
            ' 1 is passed as GetInteger's second argument; NONE and ABSENCEUSE are kept as read,
            ' and every other integer becomes ALWAYS.
            intData = Me.GetInteger(rd(0)("DataI"), 1)
            Select Case intData
                Case UseIDKind.NONE
                    Me.mBarcodeUseElectionID(1) = UseIDKind.NONE
                Case UseIDKind.ABSENCEUSE
                    Me.mBarcodeUseElectionID(1) = UseIDKind.ABSENCEUSE
                Case Else
                    Me.mBarcodeUseElectionID(1) = UseIDKind.ALWAYS
            End Select
        End If
        rd = Nothing
    End Sub

    ' 2次元バーコードに選挙IDを盛り込むターム
    Private Function setBarcodeUseElectionID(ByRef strComputerName As String, ByRef dbCommand() As Common.DbCommand, ByRef intRetryCount As Integer) As Boolean

        Dim strWhere As String
        Dim strInsItem(2) As String
        Dim strInsValue(2) As String
        strWhere = "[ID]='WKU00' AND [CodeI]=3"
        strInsItem(0) = "ID"
        strInsItem(1) = "CodeI"
        strInsItem(2) = "DataI"
        strInsValue(0) = "'WKU00'"
        strInsValue(1) = "3"
        ' Stored as the enum's integer in DataI under CodeI 3, the form the reader's Select Case
        ' maps back.
        strInsValue(2) = CInt(Me.mBarcodeUseElectionID(1)).ToString()

        setBarcodeUseElectionID = Me.ExecuteSql(dbCommand, intRetryCount, Me.GetSqlTextForUpdateG(strInsItem, strInsValue, strWhere), Me.GetSqlTextForInsertG(strInsItem, strInsValue), Nothing)
        strInsItem = Nothing
        strInsValue = Nothing
    End Function

    ' 未使用項目前文字読込み
    Private Sub getBarcodeCharBefore(ByRef tblGeneral As DataTable)
        Dim rd() As DataRow

        ' CodeI 4 holds text in DataS; the first matching row wins, and a missing row leaves
        ' mBarcodeCharBefore(1) unchanged.
        rd = tblGeneral.Select("[ID]='WKU00' AND [CodeI]=4")
        If rd.Length > 0 Then
            Me.mBarcodeCharBefore(1) = Me.GetString(rd(0)("DataS"))
        End If
        rd = Nothing
    End Sub

End Class
