Imports System.Drawing

''' <summary>
''' Loads polling districts, counting districts, constituencies, reception places, wards and
''' terminal limits into memory and answers lookups on them. Where a table is empty, a placeholder
''' entry built from "*" codes stands for the whole locality.
''' </summary>
Public Class Constituency

    ''' <summary>
    ''' Code widths read from 目次マスタ. They set the length of the placeholder codes.
    ''' </summary>
    Private mCodeDigitNumConstituency As Integer = 0
    Private mCodeDigitNumCounting As Integer = 0
    Private mCodeDigitNumPolls As Integer = 0
    Private mCodeDigitNumAccept As Integer = 0
    ''' <summary>
    ''' GetData sets this to 5 itself instead of reading a 目次マスタ row, so ward placeholders are
    ''' "*****". clearData resets all five widths to 0, and that is also their value before the
    ''' first load.
    ''' </summary>
    Private mCodeDigitNumWard As Integer = 0

    ''' <summary>
    ''' False when the matching table was empty and a placeholder entry was used instead.
    ''' </summary>
    Private mHasExplicitWard As Boolean = False
    ''' <summary>
    ''' Set by getDataCounting from the row count of 開票区情報, just as mHasExplicitWard is set by
    ''' getDataWard from 行政区情報. Both are reset to False by clearData.
    ''' </summary>
    Private mHasExplicitCounting As Boolean = False
    ''' <summary>
    ''' ConstituencyInfo objects in 選挙区コード order. After a load, a kind-NONE placeholder is appended
    ''' only when no stored row has kind NONE, so the list is never empty after a successful
    ''' GetData.
    ''' </summary>
    Private mListConstituency As New ArrayList()
    ''' <summary>
    ''' CountingInfo objects in 開票区コード order, or a single placeholder when 開票区情報 is empty.
    ''' Constituencies, reception places, wards and terminals hold references to these same objects,
    ''' not copies.
    ''' </summary>
    Private mListCounting As New ArrayList()
    ''' <summary>
    ''' PollsInfo objects in 投票区コード order. Each counting district's Polls list holds references to
    ''' these objects, which is how lookups through mListCounting and mListPolls see the same data.
    ''' </summary>
    Private mListPolls As New ArrayList()
    ''' <summary>
    ''' AcceptInfo objects in 受付場所コード order. Each one's Counting list is filled from mListCounting
    ''' and keeps that list's order.
    ''' </summary>
    Private mListAccept As New ArrayList()
    ''' <summary>
    ''' WardInfo objects in 行政区コード order, or one placeholder ward when 行政区情報 is empty. Because of
    ''' that fallback, the list holds at least one ward after a successful GetData.
    ''' </summary>
    Private mListWard As New ArrayList()
    ''' <summary>
    ''' One TerminalInfo per distinct 設定端末 value. It is built last in GetData because it links wards
    ''' and counting districts that must already be loaded.
    ''' </summary>
    Private mListTerminal As New ArrayList()

    ''' <summary>
    ''' Names are the SQL names of the old master objects, and their ordinals index the migration
    ''' arrays, so the order must match the Select Case blocks that use them.
    ''' </summary>
    Public Enum OldMasters As Integer
        投票区マスタ
        開票区マスタ
        選挙区マスタ
        受付場所マスタ
        選挙区開票区マスタ
        開票区関連付
    End Enum

    ''' <summary>
    ''' Names are the SQL table names, and ordinals index the tables loaded in GetData. The first
    ''' five must stay before the three link tables.
    ''' </summary>
    Public Enum TableNames As Integer
        投票区情報
        開票区情報
        選挙区情報
        受付場所情報
        行政区情報
        選挙区内開票区情報
        行政区内開票区情報
        受付可能開票区情報
    End Enum

    ''' <summary>
    ''' Values are stored in 汎用マスタ CodeI to mark a terminal row as a ward or a counting district.
    ''' </summary>
    Public Enum TerminalAcceptCodeKind As Integer
        行政区 = 1
        開票区
    End Enum

    ''' <summary>
    ''' Copies the old SENCOM masters into the new tables when 投票区情報 is empty, then replaces the old
    ''' masters with views. Otherwise it moves ward columns out of 開票区情報. Requires a created
    ''' Database. Any error is thrown after the connection state is restored.
    ''' </summary>
    Public Shared Sub ChangeoverData(ByRef dbOperate As Database, ByRef infUser As UserAccount)

        ' errNow holds the first error met. Later steps check it and skip their work, so the
        ' connection can still be closed before the error is thrown at the end.
        Dim errNow As MessageDialogErrorException = Nothing

        ' These argument checks throw at once, before any connection state is touched, so there is
        ' nothing to restore.
        If dbOperate Is Nothing Then Throw New ExceptionCommon("データベース接続用クラスが準備されていません。")
        If Not dbOperate.IsCreated Then Throw New ExceptionCommon("データベース接続が行われていません。")

        errNow = Nothing
        ' Records whether this call opened the connection. Only then is it closed at the end, so a
        ' connection the caller opened stays open.
        Dim isOpenedNow As Boolean = False
        If Not dbOperate.IsOpened Then
            Try
                dbOperate.OpenConnection(False)
                isOpenedNow = True
            Catch ex As MessageDialogErrorException
                errNow = ex
            Catch ex As Exception
                errNow = New ExceptionDbConnect(ex.Message, ex)
            End Try
            ' Nothing is created or migrated if the connection cannot be opened.
            If errNow IsNot Nothing Then Throw errNow
        End If

        ' Missing tables are created first, so the SELECT below always has a table to read.
        errNow = createTable(dbOperate)

        ' Stays False when createTable or the SELECT fails. The ward split at the end also
        ' requires errNow to be Nothing, so on an error path neither branch runs.
        Dim hasMaster As Boolean = False
        Dim strSQL As String = String.Empty

        ' The existence check on 投票区情報 runs only if createTable returned no error. createTable
        ' reports its failures as a return value rather than throwing.
        If errNow Is Nothing Then
            strSQL = "SELECT TOP 1 * FROM 投票区情報;"
            Dim dat As DataTable = Nothing
            Try
                dat = dbOperate.GetDataTable(strSQL)
                ' True when 投票区情報 has no rows yet. Only then are the SENCOM masters copied into
                ' the new tables. When it already has rows, the ward split at the end runs
                ' instead.
                hasMaster = dat.Rows.Count < 1
            Catch ex As Exception
                ' On a failed SELECT, hasMaster is forced False and errNow is set, so neither the
                ' migration nor the ward split runs.
                errNow = New ExceptionDbSelect(ex.Message, ex, strSQL)
                hasMaster = False
            Finally
                ' The DataTable is needed only for its row count, so it is disposed in Finally
                ' whether the SELECT succeeded or not.
                If dat IsNot Nothing Then dat.Dispose()
                dat = Nothing
            End Try
        End If

        ' Becomes True only when the view step fails with an OleDbException. In that case the
        ' commit loop commits instead of rolling back.
        Dim flgReconnect As Boolean = False

        If hasMaster Then

            ' OldMasters names double as SQL object names, and their ordinals index the four
            ' parallel arrays below.
            Dim strOldMasters() As String = System.Enum.GetNames(GetType(OldMasters))

            ' Four arrays run in parallel, all indexed by OldMasters ordinal: c_id values, fetched
            ' DataTables, and flags for whether an object with that name exists.
            Dim strOldMasterIDs(strOldMasters.Length - 1) As String
            Dim dtOldMasters(strOldMasterIDs.Length - 1) As DataTable
            Dim isExistTables(strOldMasters.Length - 1) As Boolean

            ' Every master is queried even after an error, but the HasTable check is skipped once
            ' errNow is set. Every later block also checks errNow and does nothing.
            For i As Integer = 0 To strOldMasterIDs.Length - 1
                Select Case i
                    Case OldMasters.投票区マスタ
                        strOldMasterIDs(i) = "02"
                    Case OldMasters.開票区マスタ
                        strOldMasterIDs(i) = "92"
                    Case OldMasters.選挙区マスタ
                        strOldMasterIDs(i) = "91"
                    Case OldMasters.受付場所マスタ
                        strOldMasterIDs(i) = "06"
                    Case OldMasters.選挙区開票区マスタ
                        strOldMasterIDs(i) = "95"
                    Case OldMasters.開票区関連付
                        ' 開票区関連付 is a derived query with no c_id of its own. Its empty ID keeps it
                        ' out of the SENCOM delete below.
                        strOldMasterIDs(i) = String.Empty
                    ' An OldMasters entry with no case of its own lands here. Its empty ID makes
                    ' it read SENCOM rows with an empty c_id, and the delete step skips it.
                    Case Else
                        strOldMasterIDs(i) = String.Empty
                End Select
                Select Case i
                    Case OldMasters.開票区関連付
                        ' The relation rows come from the polling rows (c_id '02'). c_wk is the
                        ' constituency and c_swk the counting district. Both must exist in their
                        ' own masters, and GROUP BY keeps one row per pair.
                        strSQL = "SELECT [c_wk]AS[選挙区コード],[c_swk]AS[開票区コード] FROM SENCOM WHERE [c_id]='02'"
                        strSQL &= " AND [c_wk] IN (SELECT [c_key] FROM SENCOM WHERE [c_id]='91')"
                        strSQL &= " AND [c_swk] IN (SELECT [c_key] FROM SENCOM WHERE [c_id]='92')"
                        strSQL &= " GROUP BY [c_wk],[c_swk] ORDER BY [c_wk] ASC,[c_swk] ASC;"
                    Case Else
                        ' Rows come back sorted by c_key. The 行政区情報 copy numbers its ward codes by
                        ' row position, so this order decides which ward gets which code.
                        strSQL = "SELECT * FROM SENCOM WHERE [c_id]='" & strOldMasterIDs(i) & "' ORDER BY [c_key] ASC;"
                End Select
                ' Reset before the read, so a failed read leaves Nothing in the slot. The dispose
                ' loop at the end skips Nothing slots.
                dtOldMasters(i) = Nothing
                Try
                    dtOldMasters(i) = dbOperate.GetDataTable(strSQL)
                Catch ex As Exception
                    errNow = New ExceptionDbSelect(ex.Message, ex, strSQL)
                End Try
                isExistTables(i) = False
                If errNow Is Nothing Then
                    Try
                        ' Records whether an object with the old master's name exists, for the
                        ' view step at the end.
                        isExistTables(i) = dbOperate.HasTable(strOldMasters(i))
                    Catch ex As MessageDialogErrorException
                        ' A MessageDialogErrorException from HasTable already carries the SQL it
                        ' ran, so that SQL is kept instead of the master's name.
                        errNow = New ExceptionDbSelect(ex.Message, ex, ex.SqlString)
                    Catch ex As Exception
                        ' For any other exception, the old master's name is recorded as the SQL
                        ' text, because no SQL string is at hand.
                        errNow = New ExceptionDbSelect(ex.Message, ex, strOldMasters(i))
                    End Try
                End If
            Next

            Dim lstTrans() As System.Data.Common.DbTransaction = Nothing
            Dim lstCommand() As System.Data.Common.DbCommand = Nothing

            If errNow Is Nothing Then
                Try
                    ' One transaction per connection from the Database object. Every statement
                    ' below runs once on each command, and command i must pair with transaction i.
                    lstTrans = dbOperate.GetDataTransaction(IsolationLevel.Snapshot)
                    ' The commands are paired with the transactions by index. Every loop below
                    ' runs to lstTrans.Length, so the command array must be at least that long.
                    lstCommand = dbOperate.GetDataCommand()
                    For i As Integer = 0 To lstTrans.Length - 1
                        lstCommand(i).Transaction = lstTrans(i)
                    Next
                Catch ex As Exception
                    errNow = New ExceptionDbUpdate(ex.Message, ex)
                End Try
            End If

            ' strNames stays Nothing when an earlier step failed. Every block that reads it is
            ' guarded by the same errNow check.
            Dim strNames() As String = Nothing
            If errNow Is Nothing Then
                strNames = System.Enum.GetNames(GetType(Constituency.TableNames))
                Try
                    For i As Integer = 0 To strNames.Length - 1
                        ' All eight new tables are emptied before the copy, inside the same
                        ' transaction. A failed copy therefore rolls the deletes back too.
                        strSQL = "DELETE FROM " & strNames(i) & ";"
                        ' The same DELETE runs on each connection in turn. The first failure stops
                        ' the loop and is reported with the statement that failed.
                        For cmd As Integer = 0 To lstTrans.Length - 1
                            lstCommand(cmd).CommandText = strSQL
                            lstCommand(cmd).ExecuteNonQuery()
                        Next
                    Next
                Catch ex As Exception
                    errNow = New ExceptionDbUpdate(ex.Message, ex, strSQL)
                End Try
            End If

            If errNow Is Nothing Then
                Try
                    For intIndex As Integer = 0 To strNames.Length - 1
                        ' Integer.MinValue marks "not set". Every index that reaches the row loop
                        ' has been given a real OldMasters value by a case below, or has left the
                        ' loop.
                        Dim intOldMasterIndex As Integer = Integer.MinValue
                        ' Maps each new table to the old master it is filled from. 行政区情報 is built
                        ' from the counting district rows, one ward per row.
                        Select Case intIndex
                            Case TableNames.投票区情報
                                intOldMasterIndex = OldMasters.投票区マスタ
                            Case TableNames.開票区情報
                                intOldMasterIndex = OldMasters.開票区マスタ
                            Case TableNames.選挙区情報
                                intOldMasterIndex = OldMasters.選挙区マスタ
                            Case TableNames.受付場所情報
                                intOldMasterIndex = OldMasters.受付場所マスタ
                            ' 行政区情報 reads the same 開票区マスタ rows as 開票区情報. Each counting row
                            ' therefore yields one counting district and one ward, in the same
                            ' c_key order.
                            Case TableNames.行政区情報
                                intOldMasterIndex = OldMasters.開票区マスタ
                            Case Else
                                ' Only the first five TableNames entries are filled here. The
                                ' three link tables are filled by the blocks below, so reordering
                                ' TableNames would skip tables or fill the wrong ones.
                                Exit For
                        End Select

                        ' The row index is used directly when 行政区コード is generated. A skipped row
                        ' would still use up a number, but only reception rows are ever skipped.
                        For row As Integer = 0 To dtOldMasters(intOldMasterIndex).Rows.Count - 1
                            Dim datRow As DataRow = dtOldMasters(intOldMasterIndex).Rows(row)

                            Dim isAppend As Boolean = True
                            ' The reception row with key "00" and name "(投票所)" is not copied.
                            ' Every other reception row is.
                            If intOldMasterIndex = OldMasters.受付場所マスタ Then
                                ' Both tests use String.Equals, an exact, case-sensitive match. A
                                ' row with key "00" and any other name is still copied.
                                If getString(datRow("c_key")).Equals("00") Then
                                    If getString(datRow("c_data")).Equals("(投票所)") Then
                                        isAppend = False
                                    End If
                                End If
                            End If

                            If isAppend Then

                                ' datCol and datVal are parallel lists. The i-th column name pairs
                                ' with the i-th value, and the INSERT builder below walks both in
                                ' the same order.
                                Dim datCol As New ArrayList
                                Dim datVal As New ArrayList

                                strSQL = String.Empty
                                Select Case intIndex
                                    Case TableNames.投票区情報

                                        ' c_wk of the polling row is checked against the c_key
                                        ' values of 開票区マスタ before it is kept as 開票区コード.
                                        Dim strKaihyokuCode As String = getString(datRow("c_wk"))
                                        strSQL = "[c_key]='" & strKaihyokuCode & "'"
                                        ' The polling district keeps its counting code only if
                                        ' that code exists in the old counting master. Otherwise
                                        ' it is stored as NULL and no counting district lists it.
                                        Dim rowsTemp() As DataRow = dtOldMasters(OldMasters.開票区マスタ).Select(strSQL)
                                        If rowsTemp.Length < 1 Then
                                            strKaihyokuCode = String.Empty
                                        End If

                                        strSQL = String.Empty
                                        ' getString turns a NULL c_seki into an empty string.
                                        ' Splitting it gives one empty part, so address, telephone
                                        ' and fax are all stored as NULL.
                                        Dim strSeki As String = getString(datRow("c_seki"))
                                        ' c_seki of a polling row holds "address,tel,fax". For
                                        ' "A,012,", the fax part is empty. Each empty part is
                                        ' stored as NULL by the insert builder below.
                                        Dim strVals() As String = strSeki.Split(","c)

                                        Dim strAdres As String = String.Empty
                                        Dim strTel As String = String.Empty
                                        Dim strFax As String = String.Empty

                                        ' Missing trailing parts stay empty. A fourth part, as in
                                        ' "A,1,2,3", is dropped because only indexes 0 to 2 are
                                        ' read.
                                        If strVals.Length > 0 Then strAdres = strVals(0)
                                        If strVals.Length > 1 Then strTel = strVals(1)
                                        If strVals.Length > 2 Then strFax = strVals(2)

                                        ' Kept as an Integer, not a String, so the INSERT builder
                                        ' writes it as a bare 0 or 1 literal for the tinyint
                                        ' column.
                                        Dim flgTekiyo As Integer = 0

                                        ' A polling district is the designated one (指定投票区 = 1)
                                        ' when its key equals c_ad1. getDataCounting turns this
                                        ' flag into SpecifyIndex.
                                        If getString(datRow("c_key")).Equals(getString(datRow("c_ad1"))) Then
                                            flgTekiyo = 1
                                        End If

                                        datCol.Add("投票区コード")
                                        datVal.Add(getString(datRow("c_key")))
                                        datCol.Add("投票区名")
                                        datVal.Add(getString(datRow("c_data")))
                                        datCol.Add("投票所名")
                                        ' c_ad2 becomes 投票所名 and c_ad becomes 開設時間帯. The view
                                        ' built at the end maps these columns back to the same old
                                        ' names.
                                        datVal.Add(getString(datRow("c_ad2")))
                                        datCol.Add("開設時間帯")
                                        datVal.Add(getString(datRow("c_ad")))
                                        datCol.Add("住所")
                                        datVal.Add(strAdres)
                                        datCol.Add("電話番号")
                                        datVal.Add(strTel)
                                        datCol.Add("FAX番号")
                                        datVal.Add(strFax)
                                        datCol.Add("開票区コード")
                                        ' An empty code here means the counting code was not found
                                        ' in 開票区マスタ. The builder turns it into NULL, which the
                                        ' nullable column accepts.
                                        datVal.Add(strKaihyokuCode)

                                        datCol.Add("指定投票区")
                                        datVal.Add(flgTekiyo)

                                        datCol.Add("検索時背景色")
                                        ' Integer.MinValue is the "no colour" value in every
                                        ' 検索時背景色 and 背景色 column. getColor treats anything outside
                                        ' 0 to 16777215 as Color.Empty.
                                        datVal.Add(Integer.MinValue)

                                    Case TableNames.開票区情報

                                        ' Starts as "no colour" and stays that way when 選挙区開票区マスタ
                                        ' has no row whose c_skey matches this counting code.
                                        Dim intBackColor As Integer = Integer.MinValue
                                        strSQL = "[c_skey]='"
                                        strSQL &= getString(datRow("c_key"))
                                        strSQL &= "'"
                                        ' Only the first matching 選挙区開票区マスタ row supplies the
                                        ' colour. Any later rows with the same c_skey are ignored.
                                        Dim rowsColor() As DataRow = dtOldMasters(OldMasters.選挙区開票区マスタ).Select(strSQL)
                                        strSQL = String.Empty
                                        If rowsColor.Length > 0 Then
                                            intBackColor = getInteger(rowsColor(0)("c_swk"))
                                            ' Only 0 to 16777215 fits in 24 RGB bits. A missing or
                                            ' unparsable c_swk comes back from getInteger as
                                            ' Integer.MinValue and is stored as Integer.MinValue,
                                            ' the "no colour" value.
                                            If intBackColor >= 0 And intBackColor <= 16777215 Then
                                                ' FromArgb with alpha 255 splits the old value into
                                                ' R, G and B, and the next line packs them back with
                                                ' blue in the low byte, so red and blue swap places.
                                                ' For example, 255 (0x0000FF) becomes B=255 and is
                                                ' stored as 16711680 (0xFF0000). getColor later
                                                ' reads the stored value with FromArgb, so the same
                                                ' swap applies on the way back in.
                                                Dim objColor As Color = System.Drawing.Color.FromArgb(&HFF000000 + intBackColor)
                                                intBackColor = CInt(objColor.B) * &H10000 + CInt(objColor.G) * &H100 + CInt(objColor.R)
                                            Else
                                                ' Out-of-range values such as -5 or 16777216 are
                                                ' stored as Integer.MinValue, the same "no colour"
                                                ' value as a missing one.
                                                intBackColor = Integer.MinValue
                                            End If
                                        End If

                                        ' The short name is cut to 3 characters to fit 開票区略称
                                        ' nvarchar(3). getDataCounting applies the same rule when
                                        ' the column is empty.
                                        Dim strCode As String = getString(datRow("c_data")).Trim
                                        ' The name is trimmed before it is cut. For example, "
                                        ' ABCDE" becomes "ABCDE" and then "ABC". The full 開票区名
                                        ' below keeps the untrimmed text.
                                        If strCode.Length > 3 Then
                                            strCode = strCode.Substring(0, 3)
                                        End If

                                        datCol.Add("開票区コード")
                                        datVal.Add(getString(datRow("c_key")))
                                        datCol.Add("開票区名")
                                        datVal.Add(getString(datRow("c_data")))
                                        datCol.Add("開票区略称")
                                        datVal.Add(strCode)
                                        ' c_ad of the counting row becomes PDFPath. An empty value
                                        ' is stored as NULL.
                                        datCol.Add("PDFPath")
                                        datVal.Add(getString(datRow("c_ad")))
                                        datCol.Add("検索時背景色")
                                        datVal.Add(intBackColor)

                                    Case TableNames.選挙区情報

                                        Dim strCode As String = getString(datRow("c_key"))
                                        datCol.Add("選挙区コード")
                                        datVal.Add(strCode)
                                        datCol.Add("選挙種別")
                                        ' 選挙種別 is stored as NULL here. getElectionKind reads NULL
                                        ' as NONE, so every migrated constituency has kind NONE
                                        ' and GetData adds no placeholder constituency beside
                                        ' them.
                                        datVal.Add(String.Empty)
                                        datCol.Add("選挙区名")
                                        datVal.Add(getString(datRow("c_data")))
                                        ' The display code starts equal to the code.
                                        ' getDataConstituency also falls back to the code when
                                        ' 表示用選挙区コード is empty.
                                        datCol.Add("表示用選挙区コード")
                                        datVal.Add(strCode)
                                        datCol.Add("検索時背景色")
                                        datVal.Add(Integer.MinValue)

                                    Case TableNames.受付場所情報

                                        datCol.Add("受付場所コード")
                                        datVal.Add(getString(datRow("c_key")))
                                        datCol.Add("受付場所名")
                                        datVal.Add(getString(datRow("c_data")))
                                        datCol.Add("背景色")
                                        ' Reception places use a column named 背景色, not 検索時背景色, and
                                        ' getDataAccept reads them by that name.
                                        datVal.Add(Integer.MinValue)

                                    Case TableNames.行政区情報
                                        Dim strSeki As String = getString(datRow("c_seki"))
                                        ' c_seki of a counting row holds "ward name:chairperson".
                                        ' A missing part is left empty and is stored as NULL.
                                        Dim strVals() As String = strSeki.Split(":"c)

                                        ' "N:C" gives ward name "N" and chairperson "C". "N" alone
                                        ' leaves the chairperson NULL, and a third part is
                                        ' dropped.
                                        Dim strWardName As String = String.Empty
                                        Dim strWardChair As String = String.Empty
                                        If strVals.Length > 0 Then strWardName = strVals(0)
                                        If strVals.Length > 1 Then strWardChair = strVals(1)

                                        datCol.Add("行政区コード")
                                        ' Ward codes are generated from row position, not taken
                                        ' from the data: row 0 gives "00001" and row 11 gives
                                        ' "00012". GetData fixes the ward code width at 5 to
                                        ' match.
                                        datVal.Add((row + 1).ToString.PadLeft(5, "0"c))
                                        datCol.Add("行政区名")
                                        datVal.Add(strWardName)
                                        datCol.Add("選挙管理委員長名")
                                        datVal.Add(strWardChair)
                                        datCol.Add("検索時背景色")
                                        datVal.Add(Integer.MinValue)

                                End Select

                                ' The column list ends with UpdateTime and UpdateUser. The VALUES
                                ' list is finished after the loop with the server time and the
                                ' user ID in that same order.
                                strSQL = "INSERT INTO " & strNames(intIndex) & "("
                                For i As Integer = 0 To datCol.Count - 1
                                    strSQL &= "[" & CStr(datCol(i)) & "],"
                                Next
                                strSQL &= "[UpdateTime],[UpdateUser])VALUES("

                                For intColumn As Integer = 0 To datVal.Count - 1
                                    ' An empty string becomes NULL, and a non-string is written as
                                    ' an integer literal. Integer.MinValue is written as
                                    ' -2147483648.
                                    If TypeOf datVal(intColumn) Is String Then
                                        Dim strVal As String = CStr(datVal(intColumn))
                                        If strVal.Length < 1 Then
                                            strSQL &= "NULL,"
                                        Else
                                            strSQL &= "'" & strVal.Replace("'", "''") & "',"
                                        End If
                                    Else
                                        ' CInt unboxes the stored Integer. Only Integer values are
                                        ' added to datVal besides strings, so the literal is
                                        ' always a whole number.
                                        strSQL &= CInt(datVal(intColumn)).ToString & ","
                                    End If
                                Next

                                ' GetServerNowSql is appended without quotes, so its text is used
                                ' as an SQL expression for UpdateTime.
                                strSQL &= dbOperate.GetServerNowSql & ","
                                ' Single quotes in the user ID are doubled so the ID stays inside
                                ' its string literal.
                                strSQL &= "'" & infUser.UserID.Replace("'", "''") & "');"
                                ' The identical INSERT runs once on each connection, each inside
                                ' that connection's own transaction.
                                For cmd As Integer = 0 To lstTrans.Length - 1
                                    lstCommand(cmd).CommandText = strSQL
                                    lstCommand(cmd).ExecuteNonQuery()
                                Next

                                ' The two lists are rebuilt for every row, so clearing them here
                                ' drops the row's values before the next row is built.
                                datCol.Clear()
                                datVal.Clear()
                                datCol = Nothing
                                datVal = Nothing

                            End If
                        Next
                    Next
                Catch ex As Exception
                    errNow = New ExceptionDbUpdate(ex.Message, ex, strSQL)
                End Try
            End If

            If errNow Is Nothing Then

                strSQL = String.Empty
                Try

                    ' Constituency links are copied only when every counting district appears
                    ' exactly once in the grouped relation rows and the two counts match. For
                    ' example, 3 districts with 3 relation rows, one per district, are copied; any
                    ' gap or repeat copies none.
                    Dim cntRow As Integer = dtOldMasters(OldMasters.開票区関連付).Rows.Count
                    Dim flgRelation As Boolean = cntRow > 0

                    If flgRelation Then
                        ' Both checks must hold. For example, 3 counting districts with only 2
                        ' relation rows fail here, before any per-district lookup is made.
                        flgRelation = cntRow = dtOldMasters(OldMasters.開票区マスタ).Rows.Count
                        If flgRelation Then
                            For i As Integer = 0 To dtOldMasters(OldMasters.開票区マスタ).Rows.Count - 1
                                strSQL = "[開票区コード]='"
                                strSQL &= getString(dtOldMasters(OldMasters.開票区マスタ).Rows(i)("c_key"))
                                strSQL &= "'"
                                ' The relation rows are grouped by pair, so a district linked to
                                ' two constituencies gives 2 rows. It fails the Length = 1 test,
                                ' and no link rows are written at all.
                                flgRelation = dtOldMasters(OldMasters.開票区関連付).Select(strSQL).Length = 1
                                strSQL = String.Empty
                                If Not flgRelation Then Exit For
                            Next
                        End If
                    End If

                    ' The rows are inserted in relation order, which is c_wk then c_swk ascending.
                    If flgRelation Then
                        For i As Integer = 0 To dtOldMasters(OldMasters.開票区関連付).Rows.Count - 1
                            Dim datRow As DataRow = dtOldMasters(OldMasters.開票区関連付).Rows(i)
                            Dim strConstituencyCode As String = getString(datRow("選挙区コード"))
                            Dim strKaihyokuCode As String = getString(datRow("開票区コード"))
                            strSQL = "INSERT INTO " & strNames(TableNames.選挙区内開票区情報) & "("
                            strSQL &= "[選挙区コード],"
                            strSQL &= "[開票区コード],"
                            strSQL &= "[UpdateTime],"
                            strSQL &= "[UpdateUser])"
                            strSQL &= "VALUES("
                            strSQL &= "'"
                            strSQL &= strConstituencyCode.Replace("'", "''")
                            strSQL &= "',"
                            strSQL &= "'"
                            strSQL &= strKaihyokuCode.Replace("'", "''")
                            strSQL &= "',"
                            strSQL &= dbOperate.GetServerNowSql
                            strSQL &= ","
                            strSQL &= "'"
                            strSQL &= infUser.UserID.Replace("'", "''")
                            strSQL &= "');"
                            For cmd As Integer = 0 To lstTrans.Length - 1
                                lstCommand(cmd).CommandText = strSQL
                                lstCommand(cmd).ExecuteNonQuery()
                            Next
                            strSQL = String.Empty
                        Next
                    End If

                Catch ex As Exception
                    errNow = New ExceptionDbUpdate(ex.Message, ex, strSQL)
                End Try
            End If

            If errNow Is Nothing Then

                strSQL = String.Empty
                Try

                    ' Reception links are built only when both the reception and the counting
                    ' masters have rows.
                    Dim flgAccept As Boolean = dtOldMasters(OldMasters.受付場所マスタ).Rows.Count > 0 And dtOldMasters(OldMasters.開票区マスタ).Rows.Count > 0
                    If flgAccept Then
                        For i As Integer = 0 To dtOldMasters(OldMasters.受付場所マスタ).Rows.Count - 1
                            Dim datRow As DataRow = dtOldMasters(OldMasters.受付場所マスタ).Rows(i)
                            ' c_swk holds the reception place's counting district codes, joined
                            ' together with no separator. They are matched by suffix below.
                            Dim strAcceptCounting As String = getString(datRow("c_swk"))
                            If strAcceptCounting.Length > 0 Then
                                For ctg As Integer = 0 To dtOldMasters(OldMasters.開票区マスタ).Rows.Count - 1
                                    Dim strKaihyokuCode As String = getString(dtOldMasters(OldMasters.開票区マスタ).Rows(ctg)("c_key"))
                                    ' A reception place is linked to every counting district whose
                                    ' code is a suffix of its c_swk. For example, c_swk "0102"
                                    ' matches code "02", and also "2" if such a code exists. An
                                    ' empty c_swk links to nothing here.
                                    If strAcceptCounting.Length >= strKaihyokuCode.Length AndAlso _
                                        strAcceptCounting.Substring(strAcceptCounting.Length - strKaihyokuCode.Length).Equals(strKaihyokuCode) Then
                                        strSQL = "INSERT INTO " & strNames(TableNames.受付可能開票区情報) & "("
                                        strSQL &= "[受付場所コード],"
                                        strSQL &= "[開票区コード],"
                                        strSQL &= "[UpdateTime],"
                                        strSQL &= "[UpdateUser])"
                                        strSQL &= "VALUES("
                                        strSQL &= "'"
                                        ' The reception code is taken from c_key of the old row,
                                        ' so the link matches the 受付場所コード copied earlier.
                                        strSQL &= getString(datRow("c_key")).Replace("'", "''")
                                        strSQL &= "',"
                                        strSQL &= "'"
                                        strSQL &= strKaihyokuCode.Replace("'", "''")
                                        strSQL &= "',"
                                        strSQL &= dbOperate.GetServerNowSql
                                        strSQL &= ","
                                        strSQL &= "'"
                                        strSQL &= infUser.UserID.Replace("'", "''")
                                        strSQL &= "');"
                                        For cmd As Integer = 0 To lstTrans.Length - 1
                                            lstCommand(cmd).CommandText = strSQL
                                            lstCommand(cmd).ExecuteNonQuery()
                                        Next
                                        strSQL = String.Empty
                                    End If
                                Next
                            End If
                        Next
                    End If

                Catch ex As Exception
                    errNow = New ExceptionDbUpdate(ex.Message, ex, strSQL)
                End Try
            End If

            If errNow Is Nothing Then

                strSQL = String.Empty
                Try
                    For i As Integer = 0 To strOldMasterIDs.Length - 1
                        ' SENCOM rows are removed only for masters that have an ID and returned
                        ' rows. A master that read empty leaves SENCOM untouched.
                        If strOldMasterIDs(i).Length > 0 Then
                            If dtOldMasters(i).Rows.Count > 0 Then
                                ' Every SENCOM row with this c_id is removed, including rows that
                                ' were not copied, such as the "00" reception row with the name
                                ' "(投票所)".
                                strSQL = "DELETE FROM SENCOM WHERE [c_id]='" & strOldMasterIDs(i) & "';"
                                For cmd As Integer = 0 To lstTrans.Length - 1
                                    lstCommand(cmd).CommandText = strSQL
                                    lstCommand(cmd).ExecuteNonQuery()
                                Next
                                strSQL = String.Empty
                            End If
                        End If
                    Next
                Catch ex As Exception
                    errNow = New ExceptionDbUpdate(ex.Message, ex, strSQL)
                End Try
            End If

            ' After the copy, the old master names are rebuilt as views over the new tables,
            ' exposing the old c_key and c_data column names. Old masters with no view here are
            ' dropped, but only if an object of that name existed.
            If errNow Is Nothing Then
                ' Only the polling and reception masters get views. 開票区関連付 has no case, so no
                ' statement is issued for it.
                For i As Integer = 0 To dtOldMasters.Length - 1
                    strSQL = String.Empty
                    Select Case i
                        Case OldMasters.投票区マスタ
                            ' The polling view maps the new columns back to the old names. Each
                            ' NULL part of c_seki becomes an empty string, so address "A" with no
                            ' telephone or fax reads as "A,,".
                            strSQL = "ALTER VIEW " & strOldMasters(i) & " AS SELECT " & _
                                     "[投票区コード]AS[c_key]," & _
                                     "[投票区名]AS[c_data]," & _
                                     "[開票区コード]AS[c_swk]," & _
                                     "[開設時間帯]AS[c_ad]," & _
                                     "(ISNULL([住所],'')+','+ISNULL([電話番号],'')+','+ISNULL([FAX番号],''))AS[c_seki]," & _
                                     "[投票所名]AS[c_ad2]" & _
                                     " FROM " & strNames(TableNames.投票区情報) & ";"
                        Case OldMasters.受付場所マスタ
                            strSQL = "ALTER VIEW " & strOldMasters(i) & " AS SELECT " & _
                                     "[受付場所コード]AS[c_key]," & _
                                     "[受付場所名]AS[c_data]" & _
                                     " FROM " & strNames(TableNames.受付場所情報) & ";"
                        Case OldMasters.開票区マスタ, OldMasters.選挙区マスタ, OldMasters.選挙区開票区マスタ
                            ' isExistTables was filled before the copy. A DROP VIEW for an object
                            ' that was absent then is never issued.
                            If isExistTables(i) Then
                                strSQL = "DROP VIEW " & strOldMasters(i) & ";"
                            End If
                    End Select
                    ' An empty statement means there is nothing to do for this index, such as a
                    ' master with no case or one whose object did not exist.
                    If strSQL.Length > 0 Then
                        Try
                            For cmd As Integer = 0 To lstTrans.Length - 1
                                lstCommand(cmd).CommandText = strSQL
                                lstCommand(cmd).ExecuteNonQuery()
                            Next
                        Catch ex As Exception
                            errNow = New ExceptionDbUpdate(ex.Message, ex, strSQL)
                            ' An OleDb failure while changing views still commits the data copied
                            ' above. The error itself is still thrown at the end.
                            flgReconnect = TypeOf ex Is System.Data.OleDb.OleDbException
                        End Try
                    End If
                    ' The first view failure stops the loop. The later masters keep their current
                    ' definitions.
                    If errNow IsNot Nothing Then Exit For
                Next
            End If

            If lstTrans IsNot Nothing Then
                For i As Integer = 0 To lstTrans.Length - 1
                    Try
                        ' Commit or rollback is decided per connection. A commit failure is
                        ' reported only when no earlier error is held, so the first error is the
                        ' one thrown.
                        If errNow Is Nothing Or flgReconnect Then
                            lstTrans(i).Commit()
                        Else
                            ' A rollback undoes, on that connection, the table deletes, the
                            ' inserts, the SENCOM deletes and the view changes, since all of them
                            ' ran in the same transaction.
                            lstTrans(i).Rollback()
                        End If
                    Catch ex As Exception
                        ' A commit or rollback failure is wrapped in ExceptionDbConnect only when
                        ' no error is already held.
                        If errNow Is Nothing Then
                            errNow = New ExceptionDbConnect(ex.Message, ex)
                        End If
                    Finally
                        ' Commands and transactions are disposed whether commit or rollback
                        ' succeeded, so no connection keeps an open transaction.
                        lstCommand(i).Dispose()
                        lstCommand(i) = Nothing
                        lstTrans(i).Dispose()
                        lstTrans(i) = Nothing
                    End Try
                Next
                lstCommand = Nothing
                lstTrans = Nothing
            End If

            strNames = Nothing

            ' Slots left Nothing by a failed read are skipped. The rest are disposed, because
            ' their rows have been copied or are no longer needed.
            If dtOldMasters IsNot Nothing Then
                For i As Integer = 0 To dtOldMasters.Length - 1
                    If dtOldMasters(i) IsNot Nothing Then
                        dtOldMasters(i).Dispose()
                        dtOldMasters(i) = Nothing
                    End If
                Next
                dtOldMasters = Nothing
            End If
            strOldMasterIDs = Nothing
        End If

        ' The ward split runs only when the migration above did not run and no error is held.
        If errNow Is Nothing And hasMaster = False Then
            ' changeoverWardData returns its error instead of throwing, so the connection is still
            ' closed below before the error is raised.
            errNow = changeoverWardData(dbOperate, infUser)
        End If

        ' The connection is closed only if this method opened it. A close failure after an earlier
        ' error is dropped so that the earlier error is the one thrown.
        If isOpenedNow Then
            Try
                dbOperate.CloseConnection(False)
            Catch ex As MessageDialogErrorException
                ' A MessageDialogErrorException from CloseConnection is kept only when nothing
                ' earlier is held. Otherwise it is dropped.
                If errNow Is Nothing Then
                    errNow = ex
                End If
            Catch ex As Exception
                If errNow Is Nothing Then
                    ' With nothing held, a plain close exception is thrown at once as
                    ' ExceptionDbConnect, without going through errNow.
                    Throw New ExceptionDbConnect(ex.Message, ex)
                Else
                    'NOP
                End If
            End Try
        End If

        ' Any held error is thrown only after the connection is back in the state the caller left
        ' it in.
        If errNow IsNot Nothing Then Throw errNow

    End Sub

    ''' <summary>
    ''' Moves ward code, name and chairperson from columns of 開票区情報 into 行政区情報 and 行政区内開票区情報, then
    ''' drops those columns. The copy and the drop share one transaction, so a failure rolls back
    ''' both.
    ''' </summary>
    Private Shared Function changeoverWardData(ByRef dbOperate As Database, ByRef infUser As UserAccount) As MessageDialogErrorException

        ' The TableNames names serve both as SQL table names and, through their ordinals, as the
        ' choice of which tables this function touches.
        Dim strNames() As String = System.Enum.GetNames(GetType(TableNames))

        Dim errNow As MessageDialogErrorException = Nothing
        Dim isExistWardColumn As Boolean = False
        Dim strSchemaName As String = Nothing
        ' All counting rows are read in code order. The same DataTable is the source for the copy
        ' and is disposed only at the end.
        Dim strSQL As String = "SELECT * FROM " & strNames(TableNames.開票区情報) & " ORDER BY [開票区コード] ASC;"

        Dim datWard As DataTable = Nothing
        Try
            ' The column loop only checks the schema of the result, so the check works even when
            ' the table has no rows.
            datWard = dbOperate.GetDataTable(strSQL)
            For i As Integer = 0 To datWard.Columns.Count - 1
                Dim strColumnName As String = datWard.Columns(i).ColumnName
                ' Any one of the three ward columns starts the move. The copy step then reads all
                ' three by name.
                If strColumnName = "行政区コード" OrElse strColumnName = "行政区名" OrElse
                    strColumnName = "選挙管理委員長名" Then
                    isExistWardColumn = True
                    ' strSQL is cleared before GetSchemaName, so an error from that call is
                    ' reported without SQL text.
                    strSQL = String.Empty
                    strSchemaName = dbOperate.GetSchemaName(strNames(TableNames.開票区情報))
                    Exit For
                End If
            Next
        Catch ex As Exception
            errNow = New ExceptionDbSelect(ex.Message, ex, strSQL)
        End Try

        ' When none of the three ward columns exists, no transaction is opened. Nothing, or the
        ' SELECT error, is returned.
        If isExistWardColumn AndAlso errNow Is Nothing Then

            Dim lstTrans() As System.Data.Common.DbTransaction = Nothing
            Dim lstCommand() As System.Data.Common.DbCommand = Nothing
            ' Repeats the outer errNow test, so transaction setup runs only while no error is
            ' held.
            If errNow Is Nothing Then
                Try
                    lstTrans = dbOperate.GetDataTransaction(IsolationLevel.Snapshot)
                    lstCommand = dbOperate.GetDataCommand()
                    For i As Integer = 0 To lstTrans.Length - 1
                        lstCommand(i).Transaction = lstTrans(i)
                    Next
                Catch ex As Exception
                    ' A setup failure leaves lstTrans or lstCommand Nothing. The later blocks
                    ' check errNow and never touch them.
                    errNow = New ExceptionDbUpdate(ex.Message, ex)
                End Try
            End If

            If errNow Is Nothing Then
                Try
                    For i As Integer = 0 To strNames.Length - 1

                        Select Case i
                            Case TableNames.行政区情報
                                'NOP
                            Case TableNames.行政区内開票区情報
                                'NOP
                            Case Else
                                Continue For
                        End Select

                        ' Only the two ward tables are emptied. The other TableNames entries are
                        ' skipped by Continue For.
                        strSQL = "DELETE FROM " & strNames(i) & ";"
                        For cmd As Integer = 0 To lstTrans.Length - 1
                            lstCommand(cmd).CommandText = strSQL
                            lstCommand(cmd).ExecuteNonQuery()
                        Next
                    Next
                Catch ex As Exception
                    ' The two DELETEs run before any insert. Rows left by an earlier run are
                    ' cleared inside the same transaction.
                    errNow = New ExceptionDbUpdate(ex.Message, ex, strSQL)
                End Try
            End If

            If errNow Is Nothing Then
                Try
                    ' Records ward codes already inserted into 行政区情報. Contains compares the
                    ' strings by value, so the same code on a later row is seen as a repeat.
                    Dim lstWardCodes As New ArrayList
                    ' Rows arrive in 開票区コード order. For example, counting rows "01" and "03" that
                    ' both carry ward "00001" take the ward's name and chairperson from row "01".
                    For row As Integer = 0 To datWard.Rows.Count - 1
                        Dim datRow As DataRow = datWard.Rows(row)

                        ' getString turns NULL into an empty string, so a NULL 行政区コード fails the
                        ' IsNullOrEmpty test below.
                        Dim strCodeWard As String = getString(datRow("行政区コード"))
                        Dim strNameWard As String = getString(datRow("行政区名"))
                        Dim strNameChair As String = getString(datRow("選挙管理委員長名"))

                        ' Counting rows with no ward code are not copied. A ward code repeated on
                        ' several counting rows is inserted into 行政区情報 once, from its first row.
                        If Not String.IsNullOrEmpty(strCodeWard) Then

                            ' The loop walks every TableNames entry, but only two cases add
                            ' columns. All other entries leave datCol empty and the insert is
                            ' skipped.
                            For i As Integer = 0 To strNames.Length - 1

                                Dim datCol As New ArrayList
                                Dim datVal As New ArrayList

                                strSQL = String.Empty
                                Select Case i
                                    Case TableNames.行政区情報

                                        If Not lstWardCodes.Contains(strCodeWard) Then
                                            lstWardCodes.Add(strCodeWard)
                                            datCol.Add("行政区コード")
                                            datVal.Add(strCodeWard)
                                            datCol.Add("行政区名")
                                            datVal.Add(strNameWard)
                                            datCol.Add("選挙管理委員長名")
                                            datVal.Add(strNameChair)
                                            datCol.Add("検索時背景色")
                                            datVal.Add(Integer.MinValue)
                                        End If

                                    ' A link row is written for every counting row that has a ward
                                    ' code, even when the ward itself was already inserted from an
                                    ' earlier row.
                                    Case TableNames.行政区内開票区情報

                                        datCol.Add("行政区コード")
                                        datVal.Add(strCodeWard)
                                        datCol.Add("開票区コード")
                                        datVal.Add(getString(datRow("開票区コード")))

                                End Select

                                ' An empty datCol means either another table or a repeated ward
                                ' code, and in both cases no statement is run.
                                If datCol.Count > 0 Then

                                    strSQL = "INSERT INTO " & strNames(i) & "("
                                    For col As Integer = 0 To datCol.Count - 1
                                        strSQL &= "[" & CStr(datCol(col)) & "],"
                                    Next
                                    strSQL &= "[UpdateTime],[UpdateUser])VALUES("

                                    ' Same rule as in the migration: an empty string becomes NULL,
                                    ' and a non-string is written as an integer literal.
                                    For col As Integer = 0 To datVal.Count - 1
                                        If TypeOf datVal(col) Is String Then
                                            Dim strVal As String = CStr(datVal(col))
                                            If strVal.Length < 1 Then
                                                strSQL &= "NULL,"
                                            Else
                                                strSQL &= "'" & strVal.Replace("'", "''") & "',"
                                            End If
                                        Else
                                            strSQL &= CInt(datVal(col)).ToString & ","
                                        End If
                                    Next

                                    strSQL &= dbOperate.GetServerNowSql & ","
                                    strSQL &= "'" & infUser.UserID.Replace("'", "''") & "');"
                                    ' Each connection receives the same INSERT inside its own
                                    ' transaction.
                                    For cmd As Integer = 0 To lstTrans.Length - 1
                                        lstCommand(cmd).CommandText = strSQL
                                        lstCommand(cmd).ExecuteNonQuery()
                                    Next

                                End If

                                datCol.Clear()
                                datVal.Clear()
                                datCol = Nothing
                                datVal = Nothing

                            Next

                        End If

                    Next

                    ' The ward columns are dropped only after every row was copied.
                    strSQL = "ALTER TABLE " & strNames(TableNames.開票区情報)
                    ' All three columns are dropped in one ALTER TABLE statement, inside the same
                    ' transaction as the copy, so a rollback keeps the columns along with their
                    ' data.
                    strSQL &= " DROP COLUMN 行政区コード,行政区名,選挙管理委員長名;"
                    For cmd As Integer = 0 To lstCommand.Length - 1
                        lstCommand(cmd).CommandText = strSQL
                        lstCommand(cmd).ExecuteNonQuery()
                    Next

                Catch ex As Exception
                    errNow = New ExceptionDbUpdate(ex.Message, ex, strSQL)
                End Try
            End If

            If lstTrans IsNot Nothing Then
                For i As Integer = 0 To lstTrans.Length - 1
                    Try
                        ' Commit only when no error is held. Otherwise every connection rolls back
                        ' its deletes, inserts and column drop.
                        If errNow Is Nothing Then
                            lstTrans(i).Commit()
                        Else
                            ' A rollback leaves the ward tables as they were before this call,
                            ' since their DELETEs ran in the same transaction.
                            lstTrans(i).Rollback()
                        End If
                    Catch ex As Exception
                        If errNow Is Nothing Then
                            errNow = New ExceptionDbConnect(ex.Message, ex)
                        End If
                    Finally
                        ' Commands and transactions are disposed in Finally, so this happens
                        ' whether commit or rollback succeeded or threw.
                        lstCommand(i).Dispose()
                        lstCommand(i) = Nothing
                        lstTrans(i).Dispose()
                        lstTrans(i) = Nothing
                    End Try
                Next
                lstCommand = Nothing
                lstTrans = Nothing
            End If

        End If

        strNames = Nothing
        If datWard IsNot Nothing Then
            datWard.Dispose()
            datWard = Nothing
        End If

        ' Returns Nothing on success or when no ward columns exist. Otherwise it returns the first
        ' error, and the caller throws it.
        Return errNow

    End Function

    ''' <summary>
    ''' Creates each missing TableNames table with its primary key and index, all in one transaction
    ''' per connection. A failure on any table rolls back every table created in this call.
    ''' </summary>
    Private Shared Function createTable(ByRef dbOperate As Database) As MessageDialogErrorException

        Dim errNow As MessageDialogErrorException = Nothing
        ' Set to True as soon as one CREATE TABLE succeeds. It decides whether the wait at the end
        ' happens.
        Dim flgCreate As Boolean = False

        Dim strNames() As String = System.Enum.GetNames(GetType(TableNames))
        Dim exists() As Boolean = Nothing
        Try
            ' HasTable returns one flag per name, in TableNames order.
            exists = dbOperate.HasTable(strNames)
        Catch ex As MessageDialogErrorException
            errNow = ex
        Catch ex As Exception
            errNow = New ExceptionDbSelect(ex.Message, ex)
        End Try

        Dim strSchemaName As String = Nothing
        If errNow Is Nothing Then
            ' The loop stops at the first missing table. Only its existence matters, because the
            ' schema is the same for every table created.
            For i As Integer = 0 To exists.Length - 1
                If Not exists(i) Then
                    Try
                        ' New tables go into the schema that holds 選挙人台帳. The schema is looked up
                        ' once, and only when at least one table is missing.
                        strSchemaName = dbOperate.GetSchemaName("選挙人台帳")
                    Catch ex As MessageDialogErrorException
                        ' A MessageDialogErrorException from GetSchemaName is kept as it is, and
                        ' anything else is wrapped as a select error.
                        errNow = ex
                    Catch ex As Exception
                        errNow = New ExceptionDbSelect(ex.Message, ex)
                    End Try
                    If errNow IsNot Nothing Then Exit For
                    ' Bracketed with a trailing dot so it can prefix a table name directly, for
                    ' example "[dbo].". An empty schema name adds no prefix.
                    If strSchemaName.Length > 0 Then strSchemaName = "[" & strSchemaName & "]."
                    ' Leaves the loop after the first missing table, so GetSchemaName is called
                    ' once at most.
                    Exit For
                End If
            Next
        End If

        Dim lstTrans() As System.Data.Common.DbTransaction = Nothing
        Dim lstCommand() As System.Data.Common.DbCommand = Nothing
        If errNow Is Nothing Then
            Try
                ' With IsolationLevel.Snapshot, the database must allow snapshot isolation, or the
                ' statements in this transaction fail.
                lstTrans = dbOperate.GetDataTransaction(IsolationLevel.Snapshot)
                lstCommand = dbOperate.GetDataCommand()
                For i As Integer = 0 To lstTrans.Length - 1
                    lstCommand(i).Transaction = lstTrans(i)
                Next
            Catch ex As Exception
                ' The error carries a fixed message instead of ex.Message. The original exception
                ' is kept as the inner exception.
                errNow = New ExceptionDbUpdate("トランザクションの設定中にエラーが発生しました。", ex)
            End Try
        End If

        Dim strSQL As String = String.Empty
        If errNow Is Nothing Then
            ' Each missing table gets three statements in order: table, primary key, then index.
            ' The key and index refer to the table created just before them in the same
            ' transaction.
            For row As Integer = 0 To strNames.Length - 1
                If Not exists(row) Then
                    strSQL = createTableSql(strNames, row, strSchemaName, dbOperate)
                    Try
                        For i As Integer = 0 To lstCommand.Length - 1
                            lstCommand(i).CommandText = strSQL
                            lstCommand(i).ExecuteNonQuery()
                            ' Set once per successful execute, so a single created table is enough
                            ' to turn the wait on.
                            flgCreate = True
                        Next
                    Catch ex As Exception
                        errNow = New ExceptionDbUpdate(ex.Message, ex, strSQL)
                    End Try
                    ' The first failure stops all further creation. The rollback below then
                    ' removes any tables already created in this call.
                    If errNow IsNot Nothing Then Exit For
                    strSQL = createTableKeySql(strNames, row, strSchemaName, dbOperate)
                    Try
                        For i As Integer = 0 To lstCommand.Length - 1
                            lstCommand(i).CommandText = strSQL
                            lstCommand(i).ExecuteNonQuery()
                        Next
                    Catch ex As Exception
                        errNow = New ExceptionDbUpdate(ex.Message, ex, strSQL)
                    End Try
                    If errNow IsNot Nothing Then Exit For
                    strSQL = createTableIndexSql(strNames, row, strSchemaName, dbOperate)
                    Try
                        For i As Integer = 0 To lstCommand.Length - 1
                            lstCommand(i).CommandText = strSQL
                            lstCommand(i).ExecuteNonQuery()
                        Next
                    Catch ex As Exception
                        errNow = New ExceptionDbUpdate(ex.Message, ex, strSQL)
                    End Try
                    If errNow IsNot Nothing Then Exit For
                End If
            Next
        End If
        ' Commit and rollback share one Try, so an exception on one connection ends the loop.
        ' Finally still disposes every command and transaction.
        Try
            If lstTrans IsNot Nothing Then
                For i As Integer = 0 To lstTrans.Length - 1
                    If errNow Is Nothing Then
                        lstTrans(i).Commit()
                    Else
                        lstTrans(i).Rollback()
                    End If
                Next
            End If
        Catch ex As Exception
            ' A commit failure is reported only when no earlier error is held, keeping the first
            ' error as the one returned.
            If errNow Is Nothing Then
                errNow = New ExceptionDbConnect(ex.Message, ex)
            End If
        Finally
            If lstTrans IsNot Nothing Then
                For i As Integer = 0 To lstTrans.Length - 1
                    lstCommand(i).Dispose()
                    lstCommand(i) = Nothing
                    lstTrans(i).Dispose()
                    lstTrans(i) = Nothing
                Next
            End If
        End Try
        ' The arrays are released after their elements were disposed in Finally.
        lstCommand = Nothing
        lstTrans = Nothing
        strNames = Nothing
        exists = Nothing

        ' A one-second wait, only after at least one table was created and committed.
        If errNow Is Nothing And flgCreate Then
            System.Threading.Thread.Sleep(1000)
        End If

        ' Returns the first error, or Nothing. The caller decides whether to go on.
        Return errNow

    End Function

    ''' <summary>
    ''' Builds the index for a table on the same columns as its primary key. SQL Server gets a
    ''' nonclustered index on the PRIMARY filegroup; other kinds get a plain CREATE INDEX.
    ''' </summary>
    Private Shared Function createTableIndexSql(ByRef strTableNames() As String, _
                                                ByVal intIndex As Integer, _
                                                ByRef strSchemaName As String, _
                                                ByRef dbOperate As Database) As String

        Dim strSQL As String = Nothing
        ' For example, on SQL Server with schema "[dbo]." the statement for 投票区情報 is "CREATE
        ' NONCLUSTERED INDEX [IX_投票区情報] ON [dbo].[投票区情報]([投票区コード] ASC)ON [PRIMARY];".
        If dbOperate.Kind = DatabaseKind.SqlServer Then
            strSQL = "CREATE NONCLUSTERED INDEX [IX_" & strTableNames(intIndex) & "] ON " & strSchemaName & "[" & strTableNames(intIndex) & "]("
        Else
            strSQL = "CREATE INDEX [IX_" & strTableNames(intIndex) & "] ON " & strSchemaName & "[" & strTableNames(intIndex) & "]("
        End If
        ' Each case lists the same columns, in the same order, as createTableKeySql uses for the
        ' primary key.
        Select Case intIndex
            Case TableNames.投票区情報
                strSQL &= "[投票区コード] ASC"
            Case TableNames.開票区情報
                strSQL &= "[開票区コード] ASC"
            Case TableNames.選挙区情報
                strSQL &= "[選挙区コード] ASC"
            Case TableNames.受付場所情報
                strSQL &= "[受付場所コード] ASC"
            Case TableNames.行政区情報
                strSQL &= "[行政区コード] ASC"
            Case TableNames.選挙区内開票区情報
                strSQL &= "[選挙区コード] ASC,"
                strSQL &= "[開票区コード] ASC"
            Case TableNames.行政区内開票区情報
                strSQL &= "[行政区コード] ASC,"
                strSQL &= "[開票区コード] ASC"
            Case TableNames.受付可能開票区情報
                strSQL &= "[受付場所コード] ASC,"
                strSQL &= "[開票区コード] ASC"
        End Select
        ' Only SQL Server gets the filegroup clause. Other kinds just close the column list.
        If dbOperate.Kind = DatabaseKind.SqlServer Then
            strSQL &= ")ON [PRIMARY];"
        Else
            strSQL &= ");"
        End If

        Return strSQL

    End Function

    ''' <summary>
    ''' Builds the primary key. Single-code tables are keyed on their code, and the three link
    ''' tables on their code plus 開票区コード. SQL Server gets a named clustered key with ASC columns.
    ''' </summary>
    Private Shared Function createTableKeySql(ByRef strTableNames() As String, _
                                              ByVal intIndex As Integer, _
                                              ByRef strSchemaName As String, _
                                              ByRef dbOperate As Database) As String

        ' Only SQL Server gets " ASC" after each key column. Other kinds get bare column names.
        Dim strAsc As String = String.Empty
        If dbOperate.Kind = DatabaseKind.SqlServer Then
            strAsc = " ASC"
        End If

        ' For example, on a non-SQL Server kind with no schema, 受付可能開票区情報 gives "ALTER TABLE
        ' [受付可能開票区情報] ADD PRIMARY KEY([受付場所コード],[開票区コード]);".
        Dim strSQL As String = "ALTER TABLE " & strSchemaName & "[" & strTableNames(intIndex) & "]"
        If dbOperate.Kind = DatabaseKind.SqlServer Then
            strSQL &= " ADD CONSTRAINT [PK_" & strTableNames(intIndex) & "] PRIMARY KEY CLUSTERED("
        Else
            strSQL &= " ADD PRIMARY KEY("
        End If
        Select Case intIndex
            Case TableNames.投票区情報
                strSQL &= "[投票区コード]" & strAsc
            Case TableNames.開票区情報
                strSQL &= "[開票区コード]" & strAsc
            Case TableNames.選挙区情報
                strSQL &= "[選挙区コード]" & strAsc
            Case TableNames.受付場所情報
                strSQL &= "[受付場所コード]" & strAsc
            Case TableNames.行政区情報
                strSQL &= "[行政区コード]" & strAsc
            Case TableNames.選挙区内開票区情報
                strSQL &= "[選挙区コード]" & strAsc & ","
                strSQL &= "[開票区コード]" & strAsc
            Case TableNames.行政区内開票区情報
                strSQL &= "[行政区コード]" & strAsc & ","
                strSQL &= "[開票区コード]" & strAsc
            Case TableNames.受付可能開票区情報
                strSQL &= "[受付場所コード]" & strAsc & ","
                strSQL &= "[開票区コード]" & strAsc
        End Select
        ' SQL Server places the key on the PRIMARY filegroup, as it does the index.
        If dbOperate.Kind = DatabaseKind.SqlServer Then
            strSQL &= ")ON [PRIMARY];"
        Else
            strSQL &= ");"
        End If

        Return strSQL

    End Function

    ''' <summary>
    ''' Builds CREATE TABLE for one TableNames entry. On SQL Server, text columns use
    ''' Japanese_CI_AS, so keys compare case-insensitively in the database while the in-memory
    ''' lookups use case-sensitive Equals.
    ''' </summary>
    Private Shared Function createTableSql(ByRef strTableNames() As String, _
                                           ByVal intIndex As Integer, _
                                           ByRef strSchemaName As String, _
                                           ByRef dbOperate As Database) As String

        ' strSchemaName is either empty or a bracketed name with a trailing dot, such as "[dbo].",
        ' so it can go straight before the table name.
        Dim strSQL As String = "CREATE TABLE " & strSchemaName & "[" & strTableNames(intIndex) & "]("

        ' Other database kinds get no COLLATE clause and use their own default comparison.
        Dim strCollate As String = String.Empty
        If dbOperate.Kind = DatabaseKind.SqlServer Then
            strCollate = " COLLATE Japanese_CI_AS"
        End If

        Select Case intIndex
            Case TableNames.投票区情報
                ' Polling codes allow 10 characters and ward codes 6; every other code allows 5.
                strSQL &= "[投票区コード] nvarchar(10)" & strCollate & " NOT NULL,"
                strSQL &= "[投票区名] nvarchar(200)" & strCollate & " NULL,"
                strSQL &= "[投票所名] nvarchar(200)" & strCollate & " NULL,"
                strSQL &= "[開設時間帯] nvarchar(80)" & strCollate & " NULL,"
                strSQL &= "[住所] nvarchar(200)" & strCollate & " NULL,"
                strSQL &= "[電話番号] nvarchar(20)" & strCollate & " NULL,"
                strSQL &= "[FAX番号] nvarchar(20)" & strCollate & " NULL,"
                ' Nullable here, so the migration can store NULL for a polling district whose
                ' counting code was not found.
                strSQL &= "[開票区コード] nvarchar(5)" & strCollate & " NULL,"
                ' Holds the 0 or 1 written by the migration. getDataCounting treats only 1 as the
                ' designated polling district.
                strSQL &= "[指定投票区] tinyint NULL,"
                ' Integer.MinValue, the "no colour" value, fits in an int column.
                strSQL &= "[検索時背景色] int NULL,"
                strSQL &= "[UpdateTime] datetime NULL,"
                ' UpdateUser is nvarchar(20), so inserts fail for a user ID longer than 20
                ' characters.
                strSQL &= "[UpdateUser] nvarchar(20)" & strCollate & " NULL"

            Case TableNames.開票区情報
                strSQL &= "[開票区コード] nvarchar(5)" & strCollate & " NOT NULL,"
                strSQL &= "[開票区名] nvarchar(200)" & strCollate & " NULL,"
                ' Three characters wide, which is why both the migration and getDataCounting cut
                ' short names to 3 characters.
                strSQL &= "[開票区略称] nvarchar(3)" & strCollate & " NULL,"
                strSQL &= "[PDFPath] nvarchar(200)" & strCollate & " NULL,"
                strSQL &= "[検索時背景色] int NULL,"
                strSQL &= "[UpdateTime] datetime NULL,"
                strSQL &= "[UpdateUser] nvarchar(20)" & strCollate & " NULL"

            Case TableNames.選挙区情報
                strSQL &= "[選挙区コード] nvarchar(5)" & strCollate & " NOT NULL,"
                ' Stored as text, while getElectionKind parses the value as an integer. Text that
                ' does not parse reads as NONE.
                strSQL &= "[選挙種別] nvarchar(14)" & strCollate & " NULL,"
                strSQL &= "[選挙区名] nvarchar(200)" & strCollate & " NULL,"
                strSQL &= "[表示用選挙区コード] nvarchar(5)" & strCollate & " NULL,"
                strSQL &= "[検索時背景色] int NULL,"
                strSQL &= "[UpdateTime] datetime NULL,"
                strSQL &= "[UpdateUser] nvarchar(20)" & strCollate & " NULL"

            Case TableNames.受付場所情報
                strSQL &= "[受付場所コード] nvarchar(5)" & strCollate & " NOT NULL,"
                strSQL &= "[受付場所名] nvarchar(200)" & strCollate & " NULL,"
                ' Reception places use the column name 背景色, which getDataAccept and the migration
                ' also use.
                strSQL &= "[背景色] int NULL,"
                strSQL &= "[UpdateTime] datetime NULL,"
                strSQL &= "[UpdateUser] nvarchar(20)" & strCollate & " NULL"

            Case TableNames.行政区情報
                ' Six characters are allowed, while the codes generated during migration are 5
                ' wide.
                strSQL &= "[行政区コード] nvarchar(6)" & strCollate & " NOT NULL,"
                strSQL &= "[行政区名] nvarchar(100)" & strCollate & " NULL,"
                strSQL &= "[選挙管理委員長名] nvarchar(100)" & strCollate & " NULL,"
                strSQL &= "[検索時背景色] int NULL,"
                strSQL &= "[UpdateTime] datetime NULL,"
                strSQL &= "[UpdateUser] nvarchar(20)" & strCollate & " NULL"

            Case TableNames.選挙区内開票区情報
                ' Both codes are NOT NULL because together they form the primary key built by
                ' createTableKeySql.
                strSQL &= "[選挙区コード] nvarchar(5)" & strCollate & " NOT NULL,"
                strSQL &= "[開票区コード] nvarchar(5)" & strCollate & " NOT NULL,"
                strSQL &= "[UpdateTime] datetime NULL,"
                strSQL &= "[UpdateUser] nvarchar(20)" & strCollate & " NULL"

            Case TableNames.行政区内開票区情報
                strSQL &= "[行政区コード] nvarchar(6)" & strCollate & " NOT NULL,"
                strSQL &= "[開票区コード] nvarchar(5)" & strCollate & " NOT NULL,"
                strSQL &= "[UpdateTime] datetime NULL,"
                strSQL &= "[UpdateUser] nvarchar(20)" & strCollate & " NULL"

            Case TableNames.受付可能開票区情報
                strSQL &= "[受付場所コード] nvarchar(5)" & strCollate & " NOT NULL,"
                strSQL &= "[開票区コード] nvarchar(5)" & strCollate & " NOT NULL,"
                strSQL &= "[UpdateTime] datetime NULL,"
                strSQL &= "[UpdateUser] nvarchar(20)" & strCollate & " NULL"

        End Select

        strSQL &= ");"

        Return strSQL

    End Function

    ''' <summary>
    ''' True only when 投票区情報 and 受付場所情報 each have a row, and with PluralWard also 開票区情報 and 選挙区情報. A
    ''' select error is thrown after the connection state is restored.
    ''' </summary>
    Public Shared Function CheckProper(ByRef dbOperate As Database, _
                                       ByRef infSystem As SystemSetting) As Boolean

        ' Same connection handling as ChangeoverData: open only if needed, and close only what
        ' this call opened.
        Dim errNow As MessageDialogErrorException = Nothing

        If infSystem Is Nothing Then Throw New ExceptionCommon("動作設定保持クラスが準備されていません。")
        If dbOperate Is Nothing Then Throw New ExceptionCommon("データベース接続用クラスが準備されていません。")
        If Not dbOperate.IsCreated Then Throw New ExceptionCommon("データベース接続が行われていません。")

        errNow = Nothing
        Dim isOpenedNow As Boolean = False
        If Not dbOperate.IsOpened Then
            Try
                dbOperate.OpenConnection(False)
                isOpenedNow = True
            Catch ex As MessageDialogErrorException
                errNow = ex
            Catch ex As Exception
                errNow = New ExceptionDbConnect(ex.Message, ex)
            End Try
            If errNow IsNot Nothing Then Throw errNow
        End If

        ' Starts as False. Each later check runs only when every earlier one found a row, so the
        ' first empty table decides the result.
        Dim isProper As Boolean = False
        ' TOP 1 is enough, because only whether any row exists matters.
        Dim strSQL As String = "SELECT TOP 1 * FROM [投票区情報];"
        Dim dat As DataTable = Nothing
        Try
            dat = dbOperate.GetDataTable(strSQL)
            isProper = dat.Rows.Count > 0
        Catch ex As Exception
            ' A failed SELECT leaves isProper False, so the later checks are skipped and the error
            ' is thrown after the connection is closed.
            errNow = New ExceptionDbSelect(ex.Message, ex, strSQL)
        Finally
            If dat IsNot Nothing Then
                dat.Dispose()
                dat = Nothing
            End If
        End Try

        If isProper Then
            strSQL = "SELECT TOP 1 * FROM [受付場所情報];"
            Try
                dat = dbOperate.GetDataTable(strSQL)
                isProper = dat.Rows.Count > 0
            Catch ex As Exception
                errNow = New ExceptionDbSelect(ex.Message, ex, strSQL)
            Finally
                If dat IsNot Nothing Then
                    dat.Dispose()
                    dat = Nothing
                End If
            End Try
        End If

        ' The two extra tables are required only when PluralWard is set.
        If isProper And infSystem.PluralWard Then

            strSQL = "SELECT TOP 1 * FROM [開票区情報];"
            Try
                dat = dbOperate.GetDataTable(strSQL)
                isProper = dat.Rows.Count > 0
            Catch ex As Exception
                errNow = New ExceptionDbSelect(ex.Message, ex, strSQL)
            Finally
                If dat IsNot Nothing Then
                    dat.Dispose()
                    dat = Nothing
                End If
            End Try

            If isProper Then
                strSQL = "SELECT TOP 1 * FROM [選挙区情報];"
                Try
                    dat = dbOperate.GetDataTable(strSQL)
                    isProper = dat.Rows.Count > 0
                Catch ex As Exception
                    errNow = New ExceptionDbSelect(ex.Message, ex, strSQL)
                Finally
                    If dat IsNot Nothing Then
                        dat.Dispose()
                        dat = Nothing
                    End If
                End Try
            End If

        End If

        If isOpenedNow Then
            Try
                dbOperate.CloseConnection(False)
            Catch ex As MessageDialogErrorException
                If errNow Is Nothing Then
                    errNow = ex
                End If
            Catch ex As Exception
                If errNow Is Nothing Then
                    ' With no earlier error, a plain close failure is thrown at once. After an
                    ' earlier error it is dropped.
                    Throw New ExceptionDbConnect(ex.Message, ex)
                Else
                    'NOP
                End If
            End Try
        End If

        If errNow IsNot Nothing Then Throw errNow

        ' Reached only when no error is held, so False here means an empty table, not a failed
        ' query.
        Return isProper

    End Function

    Public ReadOnly Property CountConstituency() As Integer
        Get
            ' Includes the kind-NONE placeholder constituency when GetData added one.
            Return mListConstituency.Count
        End Get
    End Property

    Public ReadOnly Property CountCounting() As Integer
        Get
            ' Includes the placeholder counting district, so after a successful GetData this is at
            ' least 1.
            Return mListCounting.Count
        End Get
    End Property

    Public ReadOnly Property CountPolls() As Integer
        Get
            Return mListPolls.Count
        End Get
    End Property

    Public ReadOnly Property CountAccept() As Integer
        Get
            Return mListAccept.Count
        End Get
    End Property

    Public ReadOnly Property CountWard() As Integer
        Get
            ' Includes the placeholder ward, so after a successful GetData this is at least 1.
            Return mListWard.Count
        End Get
    End Property

    Public ReadOnly Property DigitCodeConstituency() As Integer
        Get
            ' 0 before the first load, or when 目次マスタ has no usable width for that master.
            Return mCodeDigitNumConstituency
        End Get
    End Property

    Public ReadOnly Property DigitCodeCounting() As Integer
        Get
            Return mCodeDigitNumCounting
        End Get
    End Property

    Public ReadOnly Property DigitCodePolls() As Integer
        Get
            Return mCodeDigitNumPolls
        End Get
    End Property

    Public ReadOnly Property DigitCodeAccept() As Integer
        Get
            Return mCodeDigitNumAccept
        End Get
    End Property

    Public ReadOnly Property DigitCodeWard() As Integer
        Get
            ' Always 5 after a successful GetData, because the width is set there and not read
            ' from 目次マスタ.
            Return mCodeDigitNumWard
        End Get
    End Property

    Public ReadOnly Property HasExplicitCounting() As Boolean
        Get
            Return mHasExplicitCounting
        End Get
    End Property

    Public ReadOnly Property HasExplicitWard() As Boolean
        Get
            Return mHasExplicitWard
        End Get
    End Property

    ''' <summary>
    ''' Selects which 汎用マスタ rows hold terminal settings, depending on AppGlobal.SystemModeBefore.
    ''' </summary>
    Public ReadOnly Property TerminalRestrictionID() As String
        Get
            ' Evaluated on each read, so GetData uses the mode in effect at load time to choose
            ' which 汎用マスタ rows to load.
            If AppGlobal.SystemModeBefore Then
                Return "TMK10"
            Else
                Return "TMK20"
            End If
        End Get
    End Property

    Public Function GetAcceptArray() As CodeItemString()

        If mListAccept.Count > 0 Then
            Dim itms(mListAccept.Count - 1) As CodeItemString
            Dim infAccept As AcceptInfo
            For i As Integer = 0 To mListAccept.Count - 1
                infAccept = DirectCast(mListAccept(i), AcceptInfo)
                ' CodeItemString takes the name first and the code second. The result keeps
                ' mListAccept's 受付場所コード order.
                itms(i) = New CodeItemString(infAccept.Name, infAccept.Code)
            Next
            infAccept = Nothing
            Return itms
        Else
            Return New CodeItemString() {}
        End If

    End Function

    ''' <summary>
    ''' The first reception place whose code matches exactly, compared case-sensitively, supplies
    ''' the name. An unknown code gives an empty string.
    ''' </summary>
    Public Function GetAcceptName(ByRef strAcceptCode As String) As String

        If strAcceptCode Is Nothing Then Return String.Empty

        For i As Integer = 0 To mListAccept.Count - 1
            Dim infAccept As AcceptInfo = DirectCast(mListAccept(i), AcceptInfo)
            If strAcceptCode.Equals(infAccept.Code) Then
                Return infAccept.Name
            End If
        Next

        Return String.Empty

    End Function

    ''' <summary>
    ''' Returns the polling codes of every counting district the reception place may handle. A
    ''' polling entry already collected is skipped, and an unknown reception code gives an empty
    ''' array.
    ''' </summary>
    Public Function GetAcceptPollsCodes(ByRef strAcceptCode As String) As String()

        Dim strCodes() As String = Nothing
        ' Counting codes come back in mListCounting order, because getDataAccept builds each
        ' reception place's list by walking mListCounting.
        Dim strCodesCounting() As String = GetAcceptRestrictCode(strAcceptCode)
        Dim items() As CodeItemString = Nothing
        If strCodesCounting IsNot Nothing OrElse strCodesCounting.Length < 1 Then
            ' The array overload skips a polling district already collected and keeps the order of
            ' the counting codes.
            items = GetPollsArray(strCodesCounting)
            If items IsNot Nothing OrElse items.Length < 1 Then
                ReDim strCodes(items.Length - 1)
                For i As Integer = 0 To items.Length - 1
                    strCodes(i) = items(i).Code
                Next
            End If
        End If
        If strCodesCounting IsNot Nothing Then strCodesCounting = Nothing
        If items IsNot Nothing Then items = Nothing

        ' Converts a Nothing result into an empty array, so callers never receive Nothing.
        If strCodes IsNot Nothing Then
            Return strCodes
        Else
            Return New String() {}
        End If

    End Function

    ''' <summary>
    ''' An empty array means an unknown reception code, or a reception place with no counting
    ''' districts.
    ''' </summary>
    Public Function GetAcceptRestrictCode(ByRef strAcceptCode As String) As String()

        If strAcceptCode Is Nothing Then Return New String() {}

        For i As Integer = 0 To mListAccept.Count - 1
            Dim infAccept As AcceptInfo = DirectCast(mListAccept(i), AcceptInfo)
            ' Only the first reception place with the code is used.
            If strAcceptCode.Equals(infAccept.Code) Then
                If infAccept.Counting.Count < 1 Then
                    Return New String() {}
                Else
                    ' A reception place with no 受付可能開票区情報 rows was given every counting district
                    ' by getDataAccept, so its list here holds them all.
                    Dim strCodes(infAccept.Counting.Count - 1) As String
                    For ctg As Integer = 0 To infAccept.Counting.Count - 1
                        strCodes(ctg) = DirectCast(infAccept.Counting(ctg), CountingInfo).Code
                    Next
                    Return strCodes
                End If
            End If
        Next

        Return New String() {}

    End Function

    Public Function GetWardNameFromPolls(ByRef strPollsCode As String) As String

        If strPollsCode Is Nothing Then Return String.Empty

        ' The first ward in mListWard order whose counting districts hold the polling code
        ' supplies the name.
        Dim infWard As WardInfo = getBelongPollsWard(mListWard, strPollsCode)
        If infWard IsNot Nothing Then
            Return infWard.Name
        Else
            Return String.Empty
        End If

    End Function

    ''' <summary>
    ''' Returns the names of every reception place whose counting districts include the polling
    ''' district, in reception code order.
    ''' </summary>
    Public Function GetCanAcceptNames(ByRef strPollsCode As String) As String()

        If strPollsCode Is Nothing Then Return New String() {}

        Dim lstOrg As New ArrayList

        ' Each reception place is tested independently, so a polling district can produce several
        ' names, one per reception place that may handle it.
        For i As Integer = 0 To mListAccept.Count - 1
            Dim infAccept As AcceptInfo = DirectCast(mListAccept(i), AcceptInfo)
            If isBelongPollsCounting(infAccept.Counting, strPollsCode) Then
                lstOrg.Add(infAccept)
            End If
        Next

        Dim strNames() As String
        If lstOrg.Count > 0 Then
            ReDim strNames(lstOrg.Count - 1)
        Else
            ' An upper bound of -1 gives an empty array, not Nothing.
            ReDim strNames(-1)
        End If

        For i As Integer = 0 To lstOrg.Count - 1
            strNames(i) = DirectCast(lstOrg(i), AcceptInfo).Name
        Next

        lstOrg.Clear()
        lstOrg = Nothing

        Return strNames

    End Function

    ''' <summary>
    ''' Starts from the system-wide chairperson and replaces it with the chairperson of the ward
    ''' holding the polling district, if that ward has one.
    ''' </summary>
    Public Function GetChairpersonNameFromPolls(ByRef strPollsCode As String) As String

        Dim strChairperson As String
        If AppGlobal.System IsNot Nothing Then
            ' When AppGlobal.System is Nothing there is no fallback name, and the result can be
            ' empty.
            strChairperson = AppGlobal.System.ChairpersonName
        Else
            strChairperson = String.Empty
        End If

        If strPollsCode IsNot Nothing Then
            Dim infWard As WardInfo = getBelongPollsWard(mListWard, strPollsCode)
            If infWard IsNot Nothing Then
                ' getDataWard already fills an empty ward chairperson from the system setting.
                ' This check matters when AppGlobal.System was Nothing at load time.
                If Not String.IsNullOrEmpty(infWard.Chairperson) Then
                    strChairperson = infWard.Chairperson
                End If
            End If
        End If

        Return strChairperson

    End Function

    Public Function GetConstituencyArray() As CodeItemString()

        ' With isAllKind set, the kind argument is not used, and constituencies of every kind of
        ' the current election are listed.
        Dim lstOrg As ArrayList = getConstituencyList(CType(0, ElectionKind), Nothing, True)

        Dim items() As CodeItemString
        If lstOrg.Count < 1 Then
            ReDim items(-1)
        Else
            ReDim items(lstOrg.Count - 1)
        End If

        For i As Integer = 0 To lstOrg.Count - 1
            With DirectCast(lstOrg(i), ConstituencyInfo)
                items(i) = New CodeItemString(.Name, .Code)
                ' CodeShow is set after construction, because the constructor takes only the name
                ' and the code.
                items(i).CodeShow = .CodeShow
            End With
        Next
        ' Clears only the temporary list returned by getConstituencyList. mListConstituency itself
        ' is untouched.
        lstOrg.Clear()

        Return items

    End Function

    Public Function GetConstituencyArray(ByRef strKind As String) As CodeItemString()

        ' An empty or Nothing kind lists every kind.
        If String.IsNullOrEmpty(strKind) Then Return GetConstituencyArray()

        ' getElectionKind parses the string as an integer, so "abc" gives NONE and only kind-NONE
        ' constituencies are listed.
        Return GetConstituencyArray(getElectionKind(strKind))

    End Function

    Public Function GetConstituencyArray(ByVal intKind As ElectionKind) As CodeItemString()

        ' A kind with no constituency is replaced by NONE inside getConstituencyList, so the
        ' locality-wide constituency is returned instead of an empty list.
        Dim lstOrg As ArrayList = getConstituencyList(intKind, Nothing, False)

        Dim items() As CodeItemString
        If lstOrg.Count < 1 Then
            ReDim items(-1)
        Else
            ReDim items(lstOrg.Count - 1)
        End If

        For i As Integer = 0 To lstOrg.Count - 1
            With DirectCast(lstOrg(i), ConstituencyInfo)
                items(i) = New CodeItemString(.Name, .Code)
                items(i).CodeShow = .CodeShow
            End With
        Next
        lstOrg.Clear()

        Return items

    End Function

    Public Function GetConstituencyCounting(ByVal strCode As String) As CodeItemString()

        Dim items() As CodeItemString = Nothing

        If strCode IsNot Nothing Then
            ' All constituencies are searched, whatever their kind, and the first one with the
            ' code decides the result.
            For i As Integer = 0 To mListConstituency.Count - 1
                Dim infClst As ConstituencyInfo = DirectCast(mListConstituency(i), ConstituencyInfo)
                If infClst.Code.Equals(strCode) Then
                    If infClst.Counting.Count > 0 Then
                        ReDim items(infClst.Counting.Count - 1)
                        For ctg As Integer = 0 To infClst.Counting.Count - 1
                            With DirectCast(infClst.Counting(ctg), CountingInfo)
                                items(ctg) = New CodeItemString(.Name, .Code)
                            End With
                        Next
                    End If
                    Exit For
                End If
            Next
        End If

        ' An unknown code, or a constituency with no counting districts, gives an empty array
        ' rather than Nothing.
        If items Is Nothing Then ReDim items(-1)

        Return items

    End Function

    ''' <summary>
    ''' Only constituencies of the current election's kinds are searched. An unknown code gives
    ''' NONE.
    ''' </summary>
    Public Function GetConstituencyKind(ByVal strCode As String) As ElectionKind

        ' For example, with election kinds {A, B} and no B constituency, the search covers kinds A
        ' and NONE, so a code of kind B is not found and NONE is returned.
        Dim lst As ArrayList = getConstituencyList(CType(0, ElectionKind), strCode, True)
        If lst.Count > 0 Then
            Return DirectCast(lst(0), ConstituencyInfo).Kind
        Else
            Return ElectionKind.NONE
        End If

    End Function

    Public Function GetConstituencyName(ByRef strCode As String) As String

        ' Uses the same kind filter as GetConstituencyKind, so a constituency outside the current
        ' election's kinds gives an empty name.
        Dim lst As ArrayList = getConstituencyList(CType(0, ElectionKind), strCode, True)
        If lst.Count > 0 Then
            Return DirectCast(lst(0), ConstituencyInfo).Name
        Else
            Return String.Empty
        End If

    End Function

    Public Function GetConstituencyNameFromPolls(ByVal strKind As String, ByRef strCode As String) As String

        ' The kind string is parsed the same way as in GetConstituencyArray, and unparsable text
        ' becomes NONE.
        Dim intKind As ElectionKind = getElectionKind(strKind)

        Return GetConstituencyNameFromPolls(intKind, strCode)

    End Function

    ''' <summary>
    ''' Returns the name of the first constituency, in code order, with a counting district that
    ''' holds the polling code.
    ''' </summary>
    Public Function GetConstituencyNameFromPolls(ByVal intKind As ElectionKind, ByRef strCode As String) As String

        If strCode Is Nothing Then Return String.Empty

        ' When no constituency has the requested kind, NONE is searched instead. The placeholder
        ' constituency holds every counting district, so its name is found.
        Dim lst As ArrayList = getConstituencyList(intKind, Nothing, False)

        Dim strName As String = String.Empty
        Dim flgExist As Boolean
        For i As Integer = 0 To lst.Count - 1
            With DirectCast(lst(i), ConstituencyInfo)
                flgExist = False
                For ctg As Integer = 0 To .Counting.Count - 1
                    With DirectCast(.Counting(ctg), CountingInfo)
                        For j As Integer = 0 To .Polls.Count - 1
                            If DirectCast(.Polls(j), PollsInfo).Code.Equals(strCode) Then
                                flgExist = True
                                Exit For
                            End If
                        Next
                    End With
                    If flgExist Then Exit For
                Next
                If flgExist Then
                    strName = .Name
                    Exit For
                End If
            End With
        Next

        ' Clears only the temporary list, not mListConstituency.
        lst.Clear()

        Return strName

    End Function

    Public Function GetCountingArray() As CodeItemString()

        If mListCounting.Count < 1 Then
            Return New CodeItemString() {}
        Else
            ' Includes the placeholder counting district when 開票区情報 was empty.
            Dim itms(mListCounting.Count - 1) As CodeItemString
            For i As Integer = 0 To mListCounting.Count - 1
                With DirectCast(mListCounting(i), CountingInfo)
                    itms(i) = New CodeItemString(.Name, .Code)
                End With
            Next
            Return itms
        End If

    End Function

    ''' <summary>
    ''' Uses the first ward, in code order, that holds the counting district. An unknown district
    ''' gives an empty string.
    ''' </summary>
    Public Function GetCountingChairperson(ByRef strCode As String) As String

        Dim strChairperson As String = String.Empty
        If strCode Is Nothing Then Return strChairperson

        For i As Integer = 0 To mListWard.Count - 1
            Dim infWard As WardInfo = DirectCast(mListWard(i), WardInfo)
            For ctg As Integer = 0 To infWard.Counting.Count - 1
                Dim infCounting As CountingInfo = DirectCast(infWard.Counting(ctg), CountingInfo)
                If infCounting.Code.Equals(strCode) Then
                    ' An empty ward chairperson leaves the result empty. No system-wide fallback
                    ' is applied here, unlike GetChairpersonNameFromPolls.
                    If Not String.IsNullOrEmpty(infWard.Chairperson) Then
                        strChairperson = infWard.Chairperson
                    End If
                    Return strChairperson
                End If
            Next
        Next

        Return strChairperson

    End Function

    Public Function GetCountingName(ByRef strCode As String) As String

        If strCode Is Nothing Then Return String.Empty

        For i As Integer = 0 To mListCounting.Count - 1
            With DirectCast(mListCounting(i), CountingInfo)
                If .Code.Equals(strCode) Then
                    Return .Name
                End If
            End With
        Next

        Return String.Empty

    End Function

    Public Function GetCountingCodeFromPolls(ByRef strCode As String) As String

        If strCode Is Nothing Then Return String.Empty

        ' Districts are searched in code order, and the first one holding the polling code wins.
        ' When 開票区情報 was empty, the placeholder holds every polling district and its "*" code is
        ' returned.
        For i As Integer = 0 To mListCounting.Count - 1
            With DirectCast(mListCounting(i), CountingInfo)
                Dim flgExist As Boolean = False
                For p As Integer = 0 To .Polls.Count - 1
                    If DirectCast(.Polls(p), PollsInfo).Code.Equals(strCode) Then
                        flgExist = True
                        Exit For
                    End If
                Next
                If flgExist Then
                    Return .Code
                End If
            End With
        Next

        Return String.Empty

    End Function

    Public Function GetCountingNameFromPolls(ByRef strPollsCode As String) As String

        If strPollsCode Is Nothing Then Return String.Empty

        ' Same search as GetCountingCodeFromPolls, done through getBelongPollsCounting, returning
        ' the name instead of the code.
        Dim infCounting As CountingInfo = getBelongPollsCounting(mListCounting, strPollsCode)
        If infCounting IsNot Nothing Then
            Return infCounting.Name
        Else
            Return String.Empty
        End If

    End Function

    Public Function GetCountingSpecify(ByRef strCountingCode As String) As CodeItemString

        ' Returns Nothing rather than an empty item, both for a Nothing code and for an unknown
        ' one.
        If strCountingCode Is Nothing Then Return Nothing

        For i As Integer = 0 To mListCounting.Count - 1
            With DirectCast(mListCounting(i), CountingInfo)
                If .Code.Equals(strCountingCode) Then
                    Return New CodeItemString(.Name, .Code)
                End If
            End With
        Next

        Return Nothing

    End Function

    Public Function GetCountingWardName(ByRef strCountingCode As String) As String

        ' There is no Nothing check here. String.Equals(Nothing) returns False, so a Nothing code
        ' falls through to an empty string.
        For i As Integer = 0 To mListWard.Count - 1
            Dim infWard As WardInfo = DirectCast(mListWard(i), WardInfo)
            For ctg As Integer = 0 To infWard.Counting.Count - 1
                Dim infCounting As CountingInfo = DirectCast(infWard.Counting(ctg), CountingInfo)
                If infCounting.Code.Equals(strCountingCode) Then
                    Return infWard.Name
                End If
            Next
        Next

        Return String.Empty

    End Function

    Public Function GetPollsArray() As CodeItemString()

        If mListPolls.Count > 0 Then
            Dim items(mListPolls.Count - 1) As CodeItemString
            Dim infPolls As PollsInfo
            For i As Integer = 0 To mListPolls.Count - 1
                infPolls = DirectCast(mListPolls(i), PollsInfo)
                ' The items keep 投票区コード order from mListPolls.
                items(i) = New CodeItemString(infPolls.Name, infPolls.Code)
            Next
            infPolls = Nothing
            Return items
        Else
            Return New CodeItemString() {}
        End If

    End Function

    Public Function GetPollsArray(ByRef strCountingCode As String) As CodeItemString()

        If strCountingCode IsNot Nothing Then
            For i As Integer = 0 To mListCounting.Count - 1
                With DirectCast(mListCounting(i), CountingInfo)
                    ' Only the first district with the code is used. When it has no polling
                    ' districts, the loop ends and an empty array is returned.
                    If .Code.Equals(strCountingCode) Then
                        If .Polls.Count > 0 Then
                            Dim items(.Polls.Count - 1) As CodeItemString
                            For p As Integer = 0 To .Polls.Count - 1
                                With DirectCast(.Polls(p), PollsInfo)
                                    items(p) = New CodeItemString(.Name, .Code)
                                End With
                            Next
                            Return items
                        Else
                            Exit For
                        End If
                    End If
                End With
            Next
        End If

        Return New CodeItemString() {}

    End Function

    ''' <summary>
    ''' Collects polling districts in the order of the given counting codes. A polling entry already
    ''' collected is skipped, and Nothing or unknown codes are ignored.
    ''' </summary>
    Public Function GetPollsArray(ByVal strCountingCodes() As String) As CodeItemString()

        Dim lstOrg As New ArrayList

        If strCountingCodes IsNot Nothing Then
            For i As Integer = 0 To strCountingCodes.Length - 1
                If strCountingCodes(i) IsNot Nothing Then
                    For c As Integer = 0 To mListCounting.Count - 1
                        With DirectCast(mListCounting(c), CountingInfo)
                            If .Code.Equals(strCountingCodes(i)) Then
                                For p As Integer = 0 To .Polls.Count - 1
                                    Dim infPolls As PollsInfo = DirectCast(.Polls(p), PollsInfo)
                                    ' Contains finds the same PollsInfo object already added. For
                                    ' example, codes {"01", "01"} list the polling districts of
                                    ' "01" once.
                                    If Not lstOrg.Contains(infPolls) Then
                                        lstOrg.Add(infPolls)
                                    End If
                                Next
                                Exit For
                            End If
                        End With
                    Next
                End If
            Next
        End If

        Dim items() As CodeItemString
        If lstOrg.Count > 0 Then
            ReDim items(lstOrg.Count - 1)
            For i As Integer = 0 To lstOrg.Count - 1
                With DirectCast(lstOrg(i), PollsInfo)
                    items(i) = New CodeItemString(.Name, .Code)
                End With
            Next
        Else
            ReDim items(-1)
        End If

        lstOrg.Clear()

        Return items

    End Function

    ''' <summary>
    ''' The constituency is looked up among every kind of the current election, so one outside those
    ''' kinds gives an empty array.
    ''' </summary>
    Public Function GetPollsArray(ByRef strConstituencyCode As String, ByRef strCountingCode As String) As CodeItemString()

        ' The constituency is filtered by code through getConstituencyList, so at most the
        ' constituencies with that code are walked.
        Dim lstClst As ArrayList = getConstituencyList(CType(0, ElectionKind), strConstituencyCode, True)

        Dim lstOrg As New ArrayList
        For c As Integer = 0 To lstClst.Count - 1
            With DirectCast(lstClst(c), ConstituencyInfo)
                For ctg As Integer = 0 To .Counting.Count - 1
                    With DirectCast(.Counting(ctg), CountingInfo)
                        ' strCountingCode is compared with Equals on the district code, so a
                        ' Nothing counting code matches nothing and the result is empty.
                        If .Code.Equals(strCountingCode) Then
                            For p As Integer = 0 To .Polls.Count - 1
                                Dim infPolls As PollsInfo = DirectCast(.Polls(p), PollsInfo)
                                If Not lstOrg.Contains(infPolls) Then
                                    lstOrg.Add(infPolls)
                                End If
                            Next
                        End If
                    End With
                Next
            End With
        Next

        Dim items() As CodeItemString
        If lstOrg.Count > 0 Then
            ReDim items(lstOrg.Count - 1)
            For i As Integer = 0 To lstOrg.Count - 1
                With DirectCast(lstOrg(i), PollsInfo)
                    items(i) = New CodeItemString(.Name, .Code)
                End With
            Next
        Else
            ReDim items(-1)
        End If

        lstClst.Clear()
        lstOrg.Clear()

        Return items

    End Function

    Public Function GetPollsName(ByRef strCode As String) As String

        If strCode Is Nothing Then Return String.Empty

        For i As Integer = 0 To mListPolls.Count - 1
            With DirectCast(mListPolls(i), PollsInfo)
                ' The first exact, case-sensitive match wins. An unknown code gives an empty
                ' string.
                If .Code.Equals(strCode) Then
                    Return .Name
                End If
            End With
        Next

        Return String.Empty

    End Function

    Public Function GetPollsPlaceName(ByRef strCode As String) As String

        If strCode Is Nothing Then Return String.Empty

        For i As Integer = 0 To mListPolls.Count - 1
            With DirectCast(mListPolls(i), PollsInfo)
                If .Code.Equals(strCode) Then
                    ' Returns the 投票所名 value loaded into PlaceName, which may be empty when the
                    ' column was NULL.
                    Return .PlaceName
                End If
            End With
        Next

        Return String.Empty

    End Function

    ''' <summary>
    ''' strPollsCode is matched against counting district codes. The result is every polling code of
    ''' the matching district.
    ''' </summary>
    Public Function GetPollsSame(ByRef strPollsCode As String) As String()

        If strPollsCode IsNot Nothing Then
            For i As Integer = 0 To mListCounting.Count - 1
                With DirectCast(mListCounting(i), CountingInfo)
                    ' A polling district's own code matches only when it is also used as a
                    ' counting district code. Otherwise the result is empty.
                    If .Code.Equals(strPollsCode) Then
                        If .Polls.Count > 0 Then
                            Dim strCodes(.Polls.Count - 1) As String
                            For ctg As Integer = 0 To .Polls.Count - 1
                                strCodes(ctg) = DirectCast(.Polls(ctg), PollsInfo).Code
                            Next
                            Return strCodes
                        Else
                            Exit For
                        End If
                    End If
                End With
            Next
        End If

        Return New String() {}

    End Function

    Public Function GetAcceptPlaceColor(ByRef strAcceptCode As String) As System.Drawing.Color

        ' The desktop colour is the default when the reception place is unknown or has no colour.
        Dim retColor As System.Drawing.Color = SystemColors.Desktop

        If strAcceptCode IsNot Nothing Then
            For i As Integer = 0 To mListAccept.Count - 1
                Dim infAccept As AcceptInfo = DirectCast(mListAccept(i), AcceptInfo)
                If infAccept.Code.Equals(strAcceptCode) Then
                    ' A reception place found without a colour keeps the desktop default. The loop
                    ' still stops at the first match.
                    If Not infAccept.Color.Equals(Color.Empty) Then
                        retColor = infAccept.Color
                    End If
                    Exit For
                End If
            Next
        End If

        Return retColor

    End Function

    Public Function GetPollsColor(ByRef strKind As String, ByRef strCode As String) As System.Drawing.Color

        ' The kind string is parsed as an integer, and unparsable text means NONE.
        Dim intKind As ElectionKind = getElectionKind(strKind)
        Return GetPollsColor(intKind, strCode)

    End Function

    ''' <summary>
    ''' Falls back from the polling district's colour, to its counting district's, to the colour of
    ''' the constituency of the given kind holding that district. Color.Empty means none of them has
    ''' one.
    ''' </summary>
    Public Function GetPollsColor(ByVal intKind As ElectionKind, ByRef strCode As String) As System.Drawing.Color
        Dim retColor As System.Drawing.Color = Color.Empty

        If strCode IsNot Nothing Then
            For i As Integer = 0 To mListPolls.Count - 1
                Dim infPolls As PollsInfo = DirectCast(mListPolls(i), PollsInfo)
                ' When the polling code is not found at all, the colour stays Empty and the
                ' counting district search below still runs.
                If infPolls.Code.Equals(strCode) Then
                    If Not infPolls.Color.Equals(System.Drawing.Color.Empty) Then
                        retColor = infPolls.Color
                    End If
                    Exit For
                End If
            Next

            Dim strCodeCounting As String = Nothing
            If retColor.Equals(Color.Empty) Then
                For i As Integer = 0 To mListCounting.Count - 1
                    Dim infCounting As CountingInfo = DirectCast(mListCounting(i), CountingInfo)
                    Dim flgExit As Boolean = False
                    For p As Integer = 0 To infCounting.Polls.Count - 1
                        If DirectCast(infCounting.Polls(p), PollsInfo).Code.Equals(strCode) Then
                            flgExit = True
                            Exit For
                        End If
                    Next
                    If flgExit Then
                        If Not infCounting.Color.Equals(System.Drawing.Color.Empty) Then
                            retColor = infCounting.Color
                        Else
                            ' Set only when the holding district has no colour of its own. That
                            ' value starts the constituency step.
                            strCodeCounting = infCounting.Code
                        End If
                        Exit For
                    End If
                Next
            End If

            ' The constituency step runs only when a counting district holding the code was found
            ' without a colour.
            If strCodeCounting IsNot Nothing Then
                ' For example, a polling district with no colour, in district "01" with no colour,
                ' takes the colour of the first constituency of the given kind that lists "01".
                Dim lstClst As ArrayList = getConstituencyList(intKind, Nothing, False)
                For i As Integer = 0 To lstClst.Count - 1
                    Dim infConst As ConstituencyInfo = DirectCast(lstClst(i), ConstituencyInfo)
                    Dim flgExit As Boolean = False
                    For ctg As Integer = 0 To infConst.Counting.Count - 1
                        If DirectCast(infConst.Counting(ctg), CountingInfo).Code.Equals(strCodeCounting) Then
                            flgExit = True
                            Exit For
                        End If
                    Next
                    If flgExit Then
                        If Not infConst.Color.Equals(System.Drawing.Color.Empty) Then
                            retColor = infConst.Color
                        End If
                        Exit For
                    End If
                Next
                ' Clears only the temporary list from getConstituencyList.
                lstClst.Clear()
            End If
        End If

        Return retColor
    End Function

    Public Function GetTerminalCounting(ByRef strTerminalName As String) As CodeItemString()

        If strTerminalName IsNot Nothing Then
            Dim term As TerminalInfo = getInfoTerminal(strTerminalName)
            If term IsNot Nothing AndAlso term.Counting.Count > 0 Then
                ' The order follows the 汎用マスタ rows, which GetData sorts by CodeI and then CodeS.
                Dim items(term.Counting.Count - 1) As CodeItemString
                For i As Integer = 0 To term.Counting.Count - 1
                    With DirectCast(term.Counting(i), CountingInfo)
                        items(i) = New CodeItemString(.Name, .Code)
                    End With
                Next
                Return items
            End If
        End If

        Return New CodeItemString() {}

    End Function

    ''' <summary>
    ''' The result is the counting districts of the given ward that the terminal also lists. It is
    ''' empty unless the terminal has both kinds of restriction and the ward is among them.
    ''' </summary>
    Public Function GetTerminalCounting(ByRef strTerminalName As String, ByRef strWardCode As String) As CodeItemString()

        If strTerminalName IsNot Nothing And strWardCode IsNot Nothing Then
            Dim term As TerminalInfo = getInfoTerminal(strTerminalName)
            ' Both kinds of restriction must be present. A terminal with only wards, or only
            ' counting districts, gives an empty array here.
            If term IsNot Nothing AndAlso (term.Ward.Count > 0 And term.Counting.Count > 0) Then
                Dim lstCountings As New ArrayList
                For i As Integer = 0 To term.Ward.Count - 1
                    With DirectCast(term.Ward(i), WardInfo)
                        If .Code.Equals(strWardCode) Then
                            For ctg As Integer = 0 To .Counting.Count - 1
                                Dim infCounting As CountingInfo = DirectCast(.Counting(ctg), CountingInfo)
                                For t As Integer = 0 To term.Counting.Count - 1
                                    ' Districts are compared by code, and each ward district is
                                    ' added once when any terminal district has the same code.
                                    If infCounting.Code.Equals(DirectCast(term.Counting(t), CountingInfo).Code) Then
                                        lstCountings.Add(infCounting)
                                        Exit For
                                    End If
                                Next
                            Next
                            Exit For
                        End If
                    End With
                Next
                ' When no district matched, the upper bound is -1 and an empty array is returned.
                Dim items(lstCountings.Count - 1) As CodeItemString
                For t As Integer = 0 To lstCountings.Count - 1
                    With DirectCast(lstCountings(t), CountingInfo)
                        items(t) = New CodeItemString(.Name, .Code)
                    End With
                Next
                lstCountings.Clear()
                Return items
            End If
        End If

        Return New CodeItemString() {}

    End Function

    Public Function GetTerminalCountingCodes(ByRef strTerminalName As String) As String()

        If strTerminalName IsNot Nothing Then
            Dim term As TerminalInfo = getInfoTerminal(strTerminalName)
            If term IsNot Nothing AndAlso term.Counting.Count > 0 Then
                Dim strCodes(term.Counting.Count - 1) As String
                For i As Integer = 0 To term.Counting.Count - 1
                    ' Codes keep the terminal's own order, not mListCounting order.
                    strCodes(i) = DirectCast(term.Counting(i), CountingInfo).Code
                Next
                Return strCodes
            End If
        End If

        Return New String() {}

    End Function

    Public Function GetTerminalCountingNames(ByRef strTerminalName As String) As String()

        If strTerminalName IsNot Nothing Then
            Dim term As TerminalInfo = getInfoTerminal(strTerminalName)
            If term IsNot Nothing AndAlso term.Counting.Count > 0 Then
                Dim strNames(term.Counting.Count - 1) As String
                For i As Integer = 0 To term.Counting.Count - 1
                    ' Names keep the same order as GetTerminalCountingCodes, so the two arrays
                    ' line up index for index.
                    strNames(i) = DirectCast(term.Counting(i), CountingInfo).Name
                Next
                Return strNames
            End If
        End If

        Return New String() {}

    End Function


    ''' <summary>
    ''' Returns Nothing, not an empty array, for an unknown terminal or one with no restrictions.
    ''' With both ward and counting restrictions, only districts in both count. Codes are not
    ''' de-duplicated, so a district listed under two wards repeats its polling codes.
    ''' </summary>
    Public Function GetTerminalPollsCodes(ByRef strTerminalName As String) As String()

        If strTerminalName IsNot Nothing Then
            Dim term As TerminalInfo = getInfoTerminal(strTerminalName)
            If term IsNot Nothing AndAlso (term.Ward.Count > 0 Or term.Counting.Count > 0) Then

                Dim lstCounting As New ArrayList
                ' Both restrictions: for example, a terminal with ward W holding districts {01,
                ' 02} and counting restriction {02, 03} yields the polling codes of 02 only.
                If term.Ward.Count > 0 And term.Counting.Count > 0 Then
                    For i As Integer = 0 To term.Ward.Count - 1
                        Dim infWard As WardInfo = DirectCast(term.Ward(i), WardInfo)
                        For ctg As Integer = 0 To infWard.Counting.Count - 1
                            Dim infCounting As CountingInfo = DirectCast(infWard.Counting(ctg), CountingInfo)
                            For t As Integer = 0 To term.Counting.Count - 1
                                If infCounting.Code.Equals(DirectCast(term.Counting(t), CountingInfo).Code) Then
                                    lstCounting.Add(infCounting)
                                    Exit For
                                End If
                            Next
                        Next
                    Next
                ElseIf term.Ward.Count < 1 And term.Counting.Count > 0 Then
                    ' Counting districts only: every polling code of every listed district, in the
                    ' terminal's order.
                    For ctg As Integer = 0 To term.Counting.Count - 1
                        lstCounting.Add(DirectCast(term.Counting(ctg), CountingInfo))
                    Next
                ElseIf term.Ward.Count > 0 And term.Counting.Count < 1 Then
                    ' Wards only: every counting district of every listed ward. A district in two
                    ' wards is added twice.
                    For i As Integer = 0 To term.Ward.Count - 1
                        With DirectCast(term.Ward(i), WardInfo)
                            For ctg As Integer = 0 To .Counting.Count - 1
                                lstCounting.Add(DirectCast(.Counting(ctg), CountingInfo))
                            Next
                        End With
                    Next
                End If

                Dim lstPolls As New ArrayList
                For ctg As Integer = 0 To lstCounting.Count - 1
                    Dim infCounting As CountingInfo = DirectCast(lstCounting(ctg), CountingInfo)
                    For p As Integer = 0 To infCounting.Polls.Count - 1
                        lstPolls.Add(DirectCast(infCounting.Polls(p), PollsInfo))
                    Next
                Next

                Dim strCodes() As String = Nothing
                If lstPolls.Count > 0 Then
                    ReDim strCodes(lstPolls.Count - 1)
                    For i As Integer = 0 To lstPolls.Count - 1
                        strCodes(i) = DirectCast(lstPolls(i), PollsInfo).Code
                    Next
                Else
                    ' The terminal has restrictions but no polling districts resolve, so an empty
                    ' array is returned, not Nothing.
                    ReDim strCodes(-1)
                End If

                lstCounting.Clear()
                lstPolls.Clear()

                Return strCodes
            End If
        End If

        ' Nothing, not an empty array, separates "no restriction" from "restriction that allows
        ' nothing".
        Return Nothing

    End Function

    Public Function GetTerminalWard(ByRef strTerminalName As String) As CodeItemString()

        If strTerminalName IsNot Nothing Then
            Dim term As TerminalInfo = getInfoTerminal(strTerminalName)
            If term IsNot Nothing AndAlso term.Ward.Count > 0 Then
                Dim items(term.Ward.Count - 1) As CodeItemString
                For i As Integer = 0 To term.Ward.Count - 1
                    With DirectCast(term.Ward(i), WardInfo)
                        items(i) = New CodeItemString(.Name, .Code)
                    End With
                Next
                ' Wards keep the terminal's order, taken from 汎用マスタ sorted by CodeS.
                Return items
            End If
        End If

        Return New CodeItemString() {}

    End Function

    Public Function GetTerminalWardCodes(ByRef strTerminalName As String) As String()

        If strTerminalName IsNot Nothing Then
            Dim term As TerminalInfo = getInfoTerminal(strTerminalName)
            If term IsNot Nothing AndAlso term.Ward.Count > 0 Then
                Dim strCodes(term.Ward.Count - 1) As String
                For i As Integer = 0 To term.Ward.Count - 1
                    strCodes(i) = DirectCast(term.Ward(i), WardInfo).Code
                Next
                ' Only codes that matched a loaded ward were added by getDataTerminal, so unknown
                ' codes never appear.
                Return strCodes
            End If
        End If

        Return New String() {}

    End Function

    Public Function GetTerminalWardNames(ByRef strTerminalName As String) As String()

        If strTerminalName IsNot Nothing Then
            Dim term As TerminalInfo = getInfoTerminal(strTerminalName)
            If term IsNot Nothing AndAlso term.Ward.Count > 0 Then
                Dim strNames(term.Ward.Count - 1) As String
                For i As Integer = 0 To term.Ward.Count - 1
                    strNames(i) = DirectCast(term.Ward(i), WardInfo).Name
                Next
                Return strNames
            End If
        End If

        Return New String() {}

    End Function

    Public Function GetWardArray() As CodeItemString()

        If mListWard.Count > 0 Then
            Dim items(mListWard.Count - 1) As CodeItemString
            Dim infWard As WardInfo
            For i As Integer = 0 To mListWard.Count - 1
                infWard = DirectCast(mListWard(i), WardInfo)
                ' Includes the placeholder ward when 行政区情報 was empty.
                items(i) = New CodeItemString(infWard.Name, infWard.Code)
            Next
            infWard = Nothing
            Return items
        Else
            Return New CodeItemString() {}
        End If

    End Function

    Public Function GetWardName(ByRef strWardCode As String) As String

        If strWardCode Is Nothing Then Return String.Empty

        For i As Integer = 0 To mListWard.Count - 1
            Dim infWard As WardInfo = DirectCast(mListWard(i), WardInfo)
            ' The first ward with an exact, case-sensitive code match supplies the name.
            If infWard.Code.Equals(strWardCode) Then
                Return infWard.Name
            End If
        Next

        Return String.Empty

    End Function

    Public Function GetWardChairperson(ByRef strWardCode As String) As String

        If strWardCode Is Nothing Then Return String.Empty

        For i As Integer = 0 To mListWard.Count - 1
            Dim infWard As WardInfo = DirectCast(mListWard(i), WardInfo)
            If infWard.Code.Equals(strWardCode) Then
                ' Returns the chairperson after getDataWard's fallback, so it is the system-wide
                ' name when the ward had none at load time.
                Return infWard.Chairperson
            End If
        Next

        Return String.Empty

    End Function

    Public Function GetWardColor(ByRef strWardCode As String) As System.Drawing.Color

        ' Nothing for a Color gives its default value, the same as Color.Empty.
        If strWardCode Is Nothing Then Return Nothing

        For i As Integer = 0 To mListWard.Count - 1
            Dim infWard As WardInfo = DirectCast(mListWard(i), WardInfo)
            If infWard.Code.Equals(strWardCode) Then
                ' A ward without its own colour returns Color.Empty, because getColor gives Empty
                ' for NULL.
                Return infWard.Color
            End If
        Next

        Return Nothing

    End Function

    Public Function GetWardCountingArray(ByRef strWardCode As String) As CodeItemString()

        Dim ctgs As ArrayList = Nothing
        If strWardCode IsNot Nothing Then
            For i As Integer = 0 To mListWard.Count - 1
                Dim infWard As WardInfo = DirectCast(mListWard(i), WardInfo)
                If infWard.Code.Equals(strWardCode) Then
                    ' The ward's own Counting list is only read here. The items are built from it
                    ' without changing it.
                    ctgs = infWard.Counting
                    Exit For
                End If
            Next
        End If

        Dim items() As CodeItemString = Nothing
        If ctgs IsNot Nothing AndAlso ctgs.Count > 0 Then
            ReDim items(ctgs.Count - 1)
            For ctg As Integer = 0 To ctgs.Count - 1
                With DirectCast(ctgs(ctg), CountingInfo)
                    items(ctg) = New CodeItemString(.Name, .Code)
                End With
            Next
        End If

        ' An unknown ward, or one with no counting districts, gives an empty array rather than
        ' Nothing.
        If items Is Nothing Then ReDim items(-1)

        Return items

    End Function

    ''' <summary>
    ''' Reloads every list from the database. The lists are cleared first, and cleared again on any
    ''' error, so a failed load leaves no partial data.
    ''' </summary>
    Public Sub GetData(ByRef dbOperate As Database)

        If dbOperate Is Nothing Then Throw New ExceptionCommon("データベース接続用クラスが準備されていません。")
        If Not dbOperate.IsCreated Then Throw New ExceptionCommon("データベース接続が行われていません。")

        ' Clearing first means an exception from a later step never leaves a mix of old and new
        ' data.
        clearData()

        Dim lstNames() As String = System.Enum.GetNames(GetType(TableNames))

        ' An upper bound of Length + 1 gives two slots past the eight tables: index 8 holds code
        ' digits and index 9 terminal settings.
        Dim tbls(lstNames.Length + 1) As DataTable
        Dim idxDigits As Integer = lstNames.Length
        Dim idxTerminal As Integer = lstNames.Length + 1

        Dim strSQL As String = String.Empty
        Dim errNow As MessageDialogErrorException = Nothing

        Try

            ' Indexes 0 to 7 follow TableNames order, which the tbls indexes in the
            ' loader calls below rely on.
            For i As Integer = 0 To tbls.Length - 1
                Select Case i
                    Case TableNames.投票区情報
                        strSQL = "SELECT * FROM [" & lstNames(i) & "] ORDER BY [投票区コード]ASC;"
                    Case TableNames.開票区情報
                        strSQL = "SELECT * FROM [" & lstNames(i) & "] ORDER BY [開票区コード]ASC;"
                    Case TableNames.選挙区情報
                        strSQL = "SELECT * FROM [" & lstNames(i) & "] ORDER BY [選挙区コード]ASC;"
                    Case TableNames.受付場所情報
                        strSQL = "SELECT * FROM [" & lstNames(i) & "] ORDER BY [受付場所コード]ASC;"
                    Case TableNames.行政区情報
                        strSQL = "SELECT * FROM [" & lstNames(i) & "] ORDER BY [行政区コード]ASC;"
                    Case TableNames.選挙区内開票区情報
                        strSQL = "SELECT * FROM [" & lstNames(i) & "] ORDER BY [選挙区コード]ASC,[開票区コード]ASC;"
                    Case TableNames.行政区内開票区情報
                        strSQL = "SELECT * FROM [" & lstNames(i) & "] ORDER BY [行政区コード]ASC,[開票区コード]ASC;"
                    Case TableNames.受付可能開票区情報
                        strSQL = "SELECT * FROM [" & lstNames(i) & "] ORDER BY [受付場所コード]ASC,[開票区コード]ASC;"
                    Case idxDigits
                        ' 目次マスタ holds the code width of each master in c_ad. Rows with no width
                        ' are skipped, and the IDs match the SENCOM c_id values used above.
                        strSQL = "SELECT [c_key]AS[ID],[c_ad]AS[桁数] FROM [目次マスタ] WHERE"
                        strSQL &= " ([c_key]IN('02','06','91','92'))"
                        strSQL &= " AND ([c_ad]IS NOT NULL)AND(NOT [c_ad]='')"
                        strSQL &= " ORDER BY [c_key]ASC;"
                    Case idxTerminal
                        ' Terminal settings are the 汎用マスタ rows under TerminalRestrictionID. Each
                        ' row is one allowed ward or counting district for one terminal.
                        strSQL = "SELECT [設定端末],[CodeI]AS[種別],[CodeS]AS[コード値] FROM [汎用マスタ] WHERE"
                        ' Only rows for the current TerminalRestrictionID are read, so changing
                        ' the mode needs a new GetData.
                        strSQL &= " [ID]='" & Me.TerminalRestrictionID & "'"
                        strSQL &= " ORDER BY [設定端末]ASC,[CodeI]ASC,[CodeS]ASC;"
                    Case Else
                        strSQL = String.Empty
                End Select
                tbls(i) = dbOperate.GetDataTable(strSQL)
                strSQL = String.Empty
            Next

            ' Only the four IDs in the SELECT's IN list can arrive. A missing row leaves that
            ' width at the 0 set by clearData.
            For i As Integer = 0 To tbls(idxDigits).Rows.Count - 1
                Dim datRow As DataRow = tbls(idxDigits).Rows(i)
                Select Case getString(datRow("ID"))
                    Case "02"
                        mCodeDigitNumPolls = getInteger(datRow("桁数"))
                        ' A negative width, or a missing one read as Integer.MinValue, becomes 0.
                        If mCodeDigitNumPolls < 0 Then mCodeDigitNumPolls = 0
                    Case "06"
                        mCodeDigitNumAccept = getInteger(datRow("桁数"))
                        If mCodeDigitNumAccept < 0 Then mCodeDigitNumAccept = 0
                    Case "91"
                        mCodeDigitNumConstituency = getInteger(datRow("桁数"))
                        If mCodeDigitNumConstituency < 0 Then mCodeDigitNumConstituency = 0
                    Case "92"
                        mCodeDigitNumCounting = getInteger(datRow("桁数"))
                        If mCodeDigitNumCounting < 0 Then mCodeDigitNumCounting = 0
                End Select
            Next

            ' Ward codes are always 5 wide, matching the codes generated during migration.
            mCodeDigitNumWard = 5

            ' The order matters. Counting districts link PollsInfo objects already loaded,
            ' constituencies and wards link CountingInfo objects, and terminals link both wards
            ' and counting districts.
            getDataPolls(tbls(TableNames.投票区情報))
            ' getDataCounting receives the polling table again, because it uses the 開票区コード and
            ' 指定投票区 columns of each polling row.
            getDataCounting(tbls(TableNames.開票区情報), tbls(TableNames.投票区情報))
            getDataConstituency(tbls(TableNames.選挙区情報), tbls(TableNames.選挙区内開票区情報))
            ' Reception places must load after counting districts, because each one links
            ' CountingInfo objects from mListCounting.
            getDataAccept(tbls(TableNames.受付場所情報), tbls(TableNames.受付可能開票区情報))
            getDataWard(tbls(TableNames.行政区情報), tbls(TableNames.行政区内開票区情報))
            getDataTerminal(tbls(idxTerminal))

        Catch ex As Exception
            ' strSQL is empty once all tables are read, so a loader failure is reported without
            ' SQL text.
            errNow = New ExceptionDbSelect(ex.Message, ex, strSQL)
        Finally
            ' Every loaded DataTable is disposed here, on success and on failure alike. The lists
            ' hold only copied values and object references.
            For i As Integer = 0 To tbls.Length - 1
                If tbls(i) IsNot Nothing Then
                    tbls(i).Dispose()
                    tbls(i) = Nothing
                End If
            Next
        End Try

        tbls = Nothing
        If errNow IsNot Nothing Then
            ' The lists are cleared again because a loader may have failed halfway through filling
            ' them.
            clearData()
            Throw errNow
        End If

    End Sub

    Public Function IsCanVoteInAccept(ByRef strAcceptCode As String, ByRef strPollsCode As String) As Boolean

        If strAcceptCode Is Nothing Or strPollsCode Is Nothing Then Return False

        For i As Integer = 0 To mListAccept.Count - 1
            Dim infAccept As AcceptInfo = DirectCast(mListAccept(i), AcceptInfo)
            ' Only the first reception place with the code is tested, since its Counting list
            ' decides the result.
            If strAcceptCode.Equals(infAccept.Code) AndAlso isBelongPollsCounting(infAccept.Counting, strPollsCode) Then
                Return True
            End If
        Next

        Return False

    End Function

    ''' <summary>
    ''' Null arguments give False. An unknown terminal, or one with no counting district
    ''' restriction, may handle any polling district.
    ''' </summary>
    Public Function IsCanVoteOnTerminalCounting(ByRef strTerminalName As String, ByRef strPollsCode As String) As Boolean

        If strTerminalName Is Nothing Or strPollsCode Is Nothing Then Return False

        Dim term As TerminalInfo = getInfoTerminal(strTerminalName)
        ' A terminal with no 汎用マスタ rows is not in mListTerminal, so it has no limits.
        If term Is Nothing Then
            Return True
        ElseIf term.Counting.Count < 1 Then
            Return True
        Else
            ' The polling code must be in one of the terminal's counting districts, compared by
            ' PollsInfo code.
            Return isBelongPollsCounting(term.Counting, strPollsCode)
        End If

    End Function

    ''' <summary>
    ''' Same rule as the counting check, applied to the terminal's wards. A ward allows any polling
    ''' district in its counting districts.
    ''' </summary>
    Public Function IsCanVoteOnTerminalWard(ByRef strTerminalName As String, ByRef strPollsCode As String) As Boolean

        If strTerminalName Is Nothing Or strPollsCode Is Nothing Then Return False

        Dim term As TerminalInfo = getInfoTerminal(strTerminalName)
        If term Is Nothing Then
            ' A terminal absent from mListTerminal, or one with no ward rows, may handle any
            ' polling district.
            Return True
        ElseIf term.Ward.Count < 1 Then
            Return True
        Else
            ' For example, a terminal limited to ward W allows a polling code only if one of W's
            ' counting districts lists it.
            For i As Integer = 0 To term.Ward.Count - 1
                Dim infWard As WardInfo = DirectCast(term.Ward(i), WardInfo)
                If isBelongPollsCounting(infWard.Counting, strPollsCode) Then
                    Return True
                End If
            Next
            Return False
        End If

    End Function

    ''' <summary>
    ''' Constituencies, reception places and wards hold the same CountingInfo objects as
    ''' mListCounting, so clearing Polls through one list clears them for all.
    ''' </summary>
    Private Sub clearData()

        mListPolls.Clear()

        ' Each district's Polls list is cleared before the district list itself, so objects still
        ' held elsewhere no longer refer to the old PollsInfo objects.
        For p As Integer = 0 To mListCounting.Count - 1
            DirectCast(mListCounting(p), CountingInfo).Polls.Clear()
        Next
        mListCounting.Clear()

        For c As Integer = 0 To mListConstituency.Count - 1
            Dim infConst As ConstituencyInfo = DirectCast(mListConstituency(c), ConstituencyInfo)
            For ctg As Integer = 0 To infConst.Counting.Count - 1
                DirectCast(infConst.Counting(ctg), CountingInfo).Polls.Clear()
            Next
        Next
        mListConstituency.Clear()

        For a As Integer = 0 To mListAccept.Count - 1
            Dim infAccept As AcceptInfo = DirectCast(mListAccept(a), AcceptInfo)
            For ctg As Integer = 0 To infAccept.Counting.Count - 1
                DirectCast(infAccept.Counting(ctg), CountingInfo).Polls.Clear()
            Next
        Next
        mListAccept.Clear()

        For w As Integer = 0 To mListWard.Count - 1
            Dim infWard As WardInfo = DirectCast(mListWard(w), WardInfo)
            For ctg As Integer = 0 To infWard.Counting.Count - 1
                DirectCast(infWard.Counting(ctg), CountingInfo).Polls.Clear()
            Next
        Next
        mListWard.Clear()

        ' TerminalInfo objects only refer to wards and districts, so dropping them is enough.
        mListTerminal.Clear()

        mCodeDigitNumConstituency = 0
        mCodeDigitNumCounting = 0
        mCodeDigitNumPolls = 0
        mCodeDigitNumAccept = 0
        mCodeDigitNumWard = 0
        ' Back to False, so HasExplicitWard and HasExplicitCounting report False until the next
        ' successful load.
        mHasExplicitWard = False
        mHasExplicitCounting = False

    End Sub

    Private Function getBelongPollsCounting(ByRef lstCountingInfo As ArrayList, _
                                            ByRef strPollsCode As String) As CountingInfo

        ' Districts are searched in list order, and the first one holding the polling code is
        ' returned. Nothing means no district holds it.
        For i As Integer = 0 To lstCountingInfo.Count - 1
            Dim infCounting As CountingInfo = DirectCast(lstCountingInfo(i), CountingInfo)
            If isBelongPolls(infCounting.Polls, strPollsCode) Then
                Return infCounting
            End If
        Next

        Return Nothing

    End Function

    Private Function getBelongPollsWard(ByRef lstWardInfo As ArrayList, _
                                        ByRef strPollsCode As String) As WardInfo

        ' Wards are searched in list order, so with overlapping wards the one with the lowest code
        ' wins.
        For i As Integer = 0 To lstWardInfo.Count - 1
            Dim infWard As WardInfo = DirectCast(lstWardInfo(i), WardInfo)
            If isBelongPollsCounting(infWard.Counting, strPollsCode) Then
                Return infWard
            End If
        Next

        Return Nothing

    End Function

    ''' <summary>
    ''' DBNull, unparsable or out-of-range values give Color.Empty. 0 to 16777215 gives an opaque
    ''' colour, since adding -16777216 sets alpha to 255.
    ''' </summary>
    Private Function getColor(ByRef objValue As Object) As System.Drawing.Color

        If IsDBNull(objValue) Then Return Color.Empty

        Dim intValue As Integer = Integer.MinValue
        ' AppGlobal.Format, when set, does the parsing instead of Integer.TryParse, so its number
        ' rules apply to stored colours.
        If AppGlobal.Format Is Nothing Then
            If Not Integer.TryParse(objValue.ToString(), intValue) Then
                Return Color.Empty
            End If
        Else
            If Not AppGlobal.Format.TryParseInteger(objValue.ToString(), intValue) Then
                Return Color.Empty
            End If
        End If

        If intValue >= 0 And intValue <= 16777215 Then
            ' For example, 255 gives FromArgb(-16776961), which is alpha 255, R 0, G 0, B 255.
            Return System.Drawing.Color.FromArgb(-16777216 + intValue)
        Else
            Return Color.Empty
        End If

    End Function

    ''' <summary>
    ''' A DBNull or unparsable value gives NONE. An ElectionKind value passes through unchanged.
    ''' </summary>
    Private Function getElectionKind(ByVal objValue As Object) As ElectionKind

        If IsDBNull(objValue) Then Return ElectionKind.NONE

        ' A boxed ElectionKind passed by an overload that already holds a kind is returned as it
        ' is, without parsing.
        If TypeOf objValue Is ElectionKind Then
            Return DirectCast(objValue, ElectionKind)
        End If

        Dim intValue As Integer = Integer.MinValue
        If AppGlobal.Format Is Nothing Then
            If Not Integer.TryParse(objValue.ToString(), intValue) Then
                Return ElectionKind.NONE
            End If
        Else
            If Not AppGlobal.Format.TryParseInteger(objValue.ToString(), intValue) Then
                Return ElectionKind.NONE
            End If
        End If

        Dim kind As ElectionKind
        Try
            ' CType to an enum does not check the value against the enum's members. For example, a
            ' stored "99" becomes ElectionKind 99 and then matches no loaded constituency.
            kind = CType(intValue, ElectionKind)
        Catch ex As Exception
            kind = ElectionKind.NONE
        End Try

        Return kind

    End Function

    ''' <summary>
    ''' Returns constituencies of the given kind, or of every kind of the current election when
    ''' isAllKind is set, optionally narrowed to one code. With isAllKind and no election, or an
    ''' election with no kinds, the result is empty.
    ''' </summary>
    Private Function getConstituencyList(ByRef intKind As ElectionKind, _
                                         ByVal strCode As String, _
                                         ByRef isAllKind As Boolean) As ArrayList

        Dim knds() As ElectionKind = Nothing
        If isAllKind Then
            If AppGlobal.Election IsNot Nothing Then
                knds = AppGlobal.Election.GetElectionArrayKind()
                ' An election with no kinds is treated like no election, and an empty list is
                ' returned.
                If knds.Length < 1 Then knds = Nothing
            End If
        Else
            ' With a single kind, a one-element array is searched. getElectionKind passes the
            ' ElectionKind through unchanged.
            ReDim knds(0)
            knds(0) = getElectionKind(intKind)
        End If

        If knds Is Nothing Then Return New ArrayList()

        ' A requested kind with no constituency is replaced by NONE, so the locality-wide
        ' constituency answers instead. For example, kinds {A, B} with no B constituency search
        ' {A, NONE}.
        For k As Integer = 0 To knds.Length - 1
            If Not knds(k) = ElectionKind.NONE Then
                Dim isExistKind As Boolean = False
                For i As Integer = 0 To mListConstituency.Count - 1
                    If DirectCast(mListConstituency(i), ConstituencyInfo).Kind = knds(k) Then
                        isExistKind = True
                        Exit For
                    End If
                Next
                If Not isExistKind Then
                    knds(k) = ElectionKind.NONE
                End If
            End If
        Next

        Dim lstOrg As New ArrayList

        For i As Integer = 0 To mListConstituency.Count - 1
            Dim flgMatch As Boolean = False
            Dim infClst As ConstituencyInfo = DirectCast(mListConstituency(i), ConstituencyInfo)
            For k As Integer = 0 To knds.Length - 1
                ' A constituency matches when its kind equals any searched kind. The loop stops at
                ' the first match.
                flgMatch = infClst.Kind = knds(k)
                If flgMatch Then Exit For
            Next
            ' With strCode Nothing, every constituency of a matching kind is kept. Otherwise the
            ' code must also match exactly.
            If flgMatch AndAlso strCode IsNot Nothing Then
                flgMatch = infClst.Code.Equals(strCode)
            End If
            ' Results keep mListConstituency order, so the placeholder, when present, comes last.
            If flgMatch Then lstOrg.Add(infClst)
        Next

        Return lstOrg

    End Function

    Private Sub getDataAccept(ByRef datAccept As DataTable, _
                              ByRef datUseCounting As DataTable)

        For row As Integer = 0 To datAccept.Rows.Count - 1
            Dim datRow As DataRow = datAccept.Rows(row)
            Dim infAccept As New AcceptInfo
            With infAccept
                ' Reception places are loaded in 受付場所コード order, and each one starts with an empty
                ' Counting list.
                .Code = getString(datRow("受付場所コード"))
                .Name = getString(datRow("受付場所名"))
                .Color = getColor(datRow("背景色"))
            End With
            mListAccept.Add(infAccept)
        Next

        For a As Integer = 0 To mListAccept.Count - 1
            Dim infAccept As AcceptInfo = DirectCast(mListAccept(a), AcceptInfo)
            ' The filter picks this reception place's rows from 受付可能開票区情報.
            Dim strSQL As String = "[受付場所コード]='" & infAccept.Code & "'"
            Dim datRows() As DataRow = datUseCounting.Select(strSQL)
            strSQL = String.Empty
            For ctg As Integer = 0 To mListCounting.Count - 1
                With DirectCast(mListCounting(ctg), CountingInfo)
                    ' A reception place with no rows in 受付可能開票区情報 may handle every counting
                    ' district, including a placeholder.
                    Dim flgAdd As Boolean = datRows.Count < 1
                    If Not flgAdd Then
                        For i As Integer = 0 To datRows.Length - 1
                            flgAdd = .Code.Equals(getString(datRows(i)("開票区コード")))
                            If flgAdd Then Exit For
                        Next
                    End If
                    If flgAdd Then
                        ' Districts are added in mListCounting order, whatever order the link rows
                        ' came in.
                        infAccept.Counting.Add(DirectCast(mListCounting(ctg), CountingInfo))
                    End If
                End With
            Next
        Next

    End Sub

    Private Sub getDataConstituency(ByRef datConstituency As DataTable, _
                                    ByRef datRelation As DataTable)

        ' The placeholder code is one "*" per digit of the code width: width 3 gives "***". It
        ' depends on the widths read earlier in GetData.
        Dim strCodeConstituency As String = String.Empty.PadRight(mCodeDigitNumConstituency, "*"c)
        ' The placeholder counting code is built the same way, so the test below can tell the
        ' placeholder district apart from real ones.
        Dim strCodeCounting As String = String.Empty.PadRight(mCodeDigitNumCounting, "*"c)

        Dim isExistNone As Boolean = False
        For row As Integer = 0 To datConstituency.Rows.Count - 1
            Dim datRow As DataRow = datConstituency.Rows(row)
            Dim infConst As New ConstituencyInfo
            With infConst
                .Code = getString(datRow("選挙区コード"))
                ' A NULL or unparsable 選挙種別 gives NONE, and such a row counts as the stored
                ' kind-NONE constituency.
                .Kind = getElectionKind(datRow("選挙種別"))
                .Name = getString(datRow("選挙区名"))
                .CodeShow = getString(datRow("表示用選挙区コード"))
                .Color = getColor(datRow("検索時背景色"))
                ' An empty display code falls back to the real code, so CodeShow is never empty
                ' for a stored row.
                If .CodeShow.Length < 1 Then
                    .CodeShow = .Code
                End If
            End With
            mListConstituency.Add(infConst)
            ' A synthetic constituency of kind NONE, named after the locality, is added only when
            ' no stored constituency has kind NONE.
            If Not isExistNone Then
                isExistNone = infConst.Kind = ElectionKind.NONE
            End If
        Next

        If Not isExistNone Then
            Dim infConst As New ConstituencyInfo
            infConst.Kind = ElectionKind.NONE
            ' Code and CodeShow are both the "*" string. When the constituency width is 0 that
            ' string is empty, and this constituency's code equals the empty string.
            infConst.Code = strCodeConstituency
            If AppGlobal.System IsNot Nothing Then
                infConst.Name = AppGlobal.System.LocalName
            End If
            infConst.CodeShow = strCodeConstituency
            infConst.Color = System.Drawing.Color.Empty
            mListConstituency.Add(infConst)
        End If

        For clst As Integer = 0 To mListConstituency.Count - 1
            Dim infClst As ConstituencyInfo = DirectCast(mListConstituency(clst), ConstituencyInfo)
            For ctg As Integer = 0 To mListCounting.Count - 1
                Dim infCounting As CountingInfo = DirectCast(mListCounting(ctg), CountingInfo)
                ' The placeholder constituency gets every counting district. Other constituencies
                ' get only their linked ones and never the placeholder counting district.
                Dim flgCTG As Boolean = infClst.Code.Equals(strCodeConstituency)
                If Not flgCTG And Not infCounting.Code.Equals(strCodeCounting) Then
                    Dim strSQL As String = "[選挙区コード]='" & infClst.Code & "'"
                    strSQL &= " AND [開票区コード]='" & infCounting.Code & "'"
                    ' For example, a link row ("001", "01") gives constituency "001" counting
                    ' district "01". Without such a row the district is left out.
                    Dim datRows() As DataRow = datRelation.Select(strSQL)
                    strSQL = String.Empty
                    flgCTG = datRows.Length > 0
                End If
                If flgCTG Then
                    infClst.Counting.Add(infCounting)
                End If
            Next
        Next

    End Sub

    Private Sub getDataCounting(ByRef datCounting As DataTable, _
                                ByRef datPolls As DataTable)

        ' When 開票区情報 is empty, a placeholder counting district is added and HasExplicitCounting
        ' stays False.
        Dim strCodeCounting As String = String.Empty.PadRight(mCodeDigitNumCounting, "*"c)
        ' Districts are loaded in 開票区コード order, and each one starts with an empty Polls list and
        ' its SpecifyIndex default.
        For row As Integer = 0 To datCounting.Rows.Count - 1
            Dim datRow As DataRow = datCounting.Rows(row)
            Dim infCounting As New CountingInfo
            With infCounting
                .Code = getString(datRow("開票区コード"))
                .Name = getString(datRow("開票区名"))
                .ShortName = getString(datRow("開票区略称"))
                .Color = getColor(datRow("検索時背景色"))
                .PdfPath = getString(datRow("PDFPath"))
                ' The short name falls back to the first 3 characters of the name. For example, a
                ' 5-character name gives its first 3.
                If .ShortName.Length < 1 And .Name.Length > 0 Then
                    .ShortName = .Name.Substring(0, Math.Min(.Name.Length, 3))
                End If
            End With
            mListCounting.Add(infCounting)
        Next

        ' Any row, even one with empty values, counts as an explicit counting table.
        mHasExplicitCounting = datCounting.Rows.Count > 0
        If Not mHasExplicitCounting Then
            Dim infCounting As New CountingInfo
            infCounting.Code = strCodeCounting
            If AppGlobal.System IsNot Nothing Then
                infCounting.Name = AppGlobal.System.LocalName
                ' The placeholder short name follows the same first-3-characters rule as stored
                ' districts, so a 2-character locality name is used whole.
                If infCounting.Name.Length > 0 Then
                    infCounting.ShortName = infCounting.Name.Substring(0, Math.Min(infCounting.Name.Length, 3))
                End If
            End If
            mListCounting.Add(infCounting)
        End If

        For ctg As Integer = 0 To mListCounting.Count - 1
            Dim infCounting As CountingInfo = DirectCast(mListCounting(ctg), CountingInfo)
            Dim strSQL As String
            ' The placeholder counting district takes every polling row. Real districts take only
            ' rows with their own code, so a polling district with a NULL or unknown counting code
            ' belongs to no real district.
            If infCounting.Code.Equals(strCodeCounting) Then
                strSQL = "[投票区コード] IS NOT NULL"
            Else
                strSQL = "[開票区コード]='" & infCounting.Code & "'"
            End If
            ' The "IS NOT NULL" filter gives every polling row that has a code, which is every
            ' row, since 投票区コード is NOT NULL.
            Dim datRows() As DataRow = datPolls.Select(strSQL)
            strSQL = String.Empty
            For i As Integer = 0 To datRows.Length - 1
                Dim strCode As String = getString(datRows(i)("投票区コード"))
                ' Polling rows are matched to PollsInfo objects already loaded, so each district
                ' shares the same objects as mListPolls.
                For p As Integer = 0 To mListPolls.Count - 1
                    Dim infPolls As PollsInfo = DirectCast(mListPolls(p), PollsInfo)
                    If infPolls.Code.Equals(strCode) Then
                        infCounting.Polls.Add(infPolls)
                        ' getInteger gives Integer.MinValue for NULL, which is never 1, so a NULL
                        ' flag does not mark the polling district.
                        Dim intSpecify As Integer = getInteger(datRows(i)("指定投票区"))
                        ' SpecifyIndex is the position in this district's Polls list. If several
                        ' rows are flagged, the last one wins.
                        If intSpecify = 1 Then
                            infCounting.SpecifyIndex = infCounting.Polls.Count - 1
                        End If
                        Exit For
                    End If
                Next
            Next
        Next

    End Sub

    Private Sub getDataPolls(ByRef datPolls As DataTable)

        For row As Integer = 0 To datPolls.Rows.Count - 1
            Dim datRow As DataRow = datPolls.Rows(row)
            Dim infPolls As New PollsInfo
            With infPolls
                ' Polling districts are loaded in 投票区コード order. They must load before
                ' getDataCounting, which links them by code.
                .Code = getString(datRow("投票区コード"))
                .Name = getString(datRow("投票区名"))
                .PlaceName = getString(datRow("投票所名"))
                .PlaceOpenTime = getString(datRow("開設時間帯"))
                .PlaceAdd = getString(datRow("住所"))
                .PlaceTel = getString(datRow("電話番号"))
                .PlaceFax = getString(datRow("FAX番号"))
                .Color = getColor(datRow("検索時背景色"))
            End With
            mListPolls.Add(infPolls)
        Next

    End Sub

    ''' <summary>
    ''' Groups settings by terminal name. Kind 1 adds a ward and kind 2 a counting district, and a
    ''' code not among the loaded wards or districts is ignored.
    ''' </summary>
    Private Sub getDataTerminal(ByRef datTerminal As DataTable)

        For row As Integer = 0 To datTerminal.Rows.Count - 1
            Dim datRow As DataRow = datTerminal.Rows(row)
            Dim strTerminalName As String = getString(datRow("設定端末"))
            ' CodeI is read as an integer. A NULL or unparsable value gives Integer.MinValue,
            ' which matches neither kind.
            Dim intType As Integer = getInteger(datRow("種別"))
            Dim strCode As String = getString(datRow("コード値"))

            Dim infTerm As TerminalInfo = Nothing
            For i As Integer = 0 To mListTerminal.Count - 1
                Dim infTemp As TerminalInfo = DirectCast(mListTerminal(i), TerminalInfo)
                ' The VB = operator is used here, while getInfoTerminal uses String.Equals. The
                ' two agree under the default binary comparison.
                If infTemp.Name = strTerminalName Then
                    infTerm = infTemp
                    Exit For
                End If
            Next
            ' The terminal is created even when its rows name unknown codes. Such a terminal has
            ' empty lists, and its checks allow every polling district.
            If infTerm Is Nothing Then
                infTerm = New TerminalInfo
                infTerm.Name = strTerminalName
                mListTerminal.Add(infTerm)
            End If

            If intType = CInt(TerminalAcceptCodeKind.行政区) Then
                For ctg As Integer = 0 To mListWard.Count - 1
                    Dim infWard As WardInfo = DirectCast(mListWard(ctg), WardInfo)
                    ' The first loaded ward with an exact code match is added. An unknown code
                    ' adds nothing.
                    If strCode.Equals(infWard.Code) Then
                        infTerm.Ward.Add(infWard)
                        Exit For
                    End If
                Next
            End If

            If intType = CInt(TerminalAcceptCodeKind.開票区) Then
                For ctg As Integer = 0 To mListCounting.Count - 1
                    Dim infCounting As CountingInfo = DirectCast(mListCounting(ctg), CountingInfo)
                    ' Counting codes are matched against mListCounting, so a placeholder "*" code
                    ' in 汎用マスタ links the placeholder district.
                    If strCode.Equals(infCounting.Code) Then
                        infTerm.Counting.Add(infCounting)
                        Exit For
                    End If
                Next
            End If
        Next

    End Sub

    Private Sub getDataWard(ByRef datWard As DataTable, _
                            ByRef datRelation As DataTable)

        ' With the width fixed at 5, the placeholder ward code is "*****".
        Dim strCodeWard As String = String.Empty.PadRight(mCodeDigitNumWard, "*"c)
        Dim strCodeCounting As String = String.Empty.PadRight(mCodeDigitNumCounting, "*"c)

        For row As Integer = 0 To datWard.Rows.Count - 1
            Dim datRow As DataRow = datWard.Rows(row)
            Dim infWard As New WardInfo
            With infWard
                .Code = getString(datRow("行政区コード"))
                .Name = getString(datRow("行政区名"))
                .Chairperson = getString(datRow("選挙管理委員長名"))
                .Color = getColor(datRow("検索時背景色"))
                ' A ward with no chairperson of its own takes the system-wide name.
                If String.IsNullOrEmpty(.Chairperson) _
                    AndAlso AppGlobal.System IsNot Nothing Then
                    .Chairperson = AppGlobal.System.ChairpersonName
                End If
            End With
            mListWard.Add(infWard)
        Next

        ' Set before the placeholder is added, so HasExplicitWard reports only stored rows.
        mHasExplicitWard = mListWard.Count > 0
        ' When 行政区情報 is empty, one ward is added with LocalCode if set, otherwise "*****", and the
        ' locality name and chairperson.
        If Not mHasExplicitWard Then
            Dim infWard As New WardInfo
            infWard.Code = strCodeWard
            If AppGlobal.System IsNot Nothing Then
                If Not String.IsNullOrEmpty(AppGlobal.System.LocalCode) Then
                    ' LocalCode replaces the "*" code when it is set, so the placeholder ward can
                    ' carry the locality's own code.
                    infWard.Code = AppGlobal.System.LocalCode
                End If
                infWard.Name = AppGlobal.System.LocalName
                infWard.Chairperson = AppGlobal.System.ChairpersonName
            End If
            infWard.Color = System.Drawing.Color.Empty
            mListWard.Add(infWard)
        End If

        For w As Integer = 0 To mListWard.Count - 1
            Dim infWard As WardInfo = DirectCast(mListWard(w), WardInfo)
            For ctg As Integer = 0 To mListCounting.Count - 1
                Dim infCounting As CountingInfo = DirectCast(mListCounting(ctg), CountingInfo)
                ' The placeholder ward, or any ward whose code equals LocalCode, gets every
                ' counting district. Other wards get only their linked ones and never the
                ' placeholder counting district.
                Dim flgCTG As Boolean = infWard.Code.Equals(strCodeWard)
                ' For example, with LocalCode "12345", a stored ward "12345" gets every counting
                ' district even without any 行政区内開票区情報 rows.
                If Not flgCTG AndAlso AppGlobal.System IsNot Nothing Then
                    flgCTG = infWard.Code.Equals(AppGlobal.System.LocalCode)
                End If
                If Not flgCTG And Not infCounting.Code.Equals(strCodeCounting) Then
                    Dim strSQL As String = "[行政区コード]='" & infWard.Code & "'"
                    strSQL &= " AND [開票区コード]='" & infCounting.Code & "'"
                    ' Only the link table decides membership for other wards, and only with an
                    ' exact code pair.
                    Dim datRows() As DataRow = datRelation.Select(strSQL)
                    strSQL = String.Empty
                    flgCTG = datRows.Length > 0
                End If
                If flgCTG Then
                    ' The ward holds the same CountingInfo object as mListCounting, so its Polls
                    ' are the ones linked earlier.
                    infWard.Counting.Add(infCounting)
                End If
            Next
        Next

    End Sub

    Private Function getInfoTerminal(ByRef strTerminalName As String) As TerminalInfo

        For i As Integer = 0 To mListTerminal.Count - 1
            Dim infTerm As TerminalInfo = DirectCast(mListTerminal(i), TerminalInfo)
            ' Terminal names compare with String.Equals, which is ordinal and case-sensitive.
            ' Callers pass a non-Nothing name.
            If strTerminalName.Equals(infTerm.Name) Then
                Return infTerm
            End If
        Next

        Return Nothing

    End Function

    ''' <summary>
    ''' DBNull or unparsable values give Integer.MinValue. Callers treat that as "no value".
    ''' </summary>
    Private Shared Function getInteger(ByRef objValue As Object) As Integer

        ' Integer.MinValue doubles as "no value". The width and colour code treat it as out of
        ' range.
        If IsDBNull(objValue) Then Return Integer.MinValue

        Dim intValue As Integer = Integer.MinValue
        ' AppGlobal.Format, when set, parses the text instead of Integer.TryParse, so its number
        ' rules decide what counts as a number.
        If AppGlobal.Format Is Nothing Then
            If Not Integer.TryParse(objValue.ToString(), intValue) Then
                intValue = Integer.MinValue
            End If
        Else
            If Not AppGlobal.Format.TryParseInteger(objValue.ToString(), intValue) Then
                intValue = Integer.MinValue
            End If
        End If

        Return intValue

    End Function

    ''' <summary>
    ''' DBNull becomes an empty string, and any other value its ToString.
    ''' </summary>
    Private Shared Function getString(ByRef objValue As Object) As String

        If IsDBNull(objValue) Then Return String.Empty

        ' A String is returned as it is. Numbers and other types go through ToString, so a numeric
        ' code column still compares as text.
        If TypeOf objValue Is String Then
            Return DirectCast(objValue, String)
        Else
            Return objValue.ToString()
        End If

    End Function

    Private Function isBelongPolls(ByRef lstPollsInfo As ArrayList, _
                                   ByRef strPollsCode As String) As Boolean

        For i As Integer = 0 To lstPollsInfo.Count - 1
            ' Matching is by code with String.Equals, exact and case-sensitive. For example, "01"
            ' does not match "1".
            If DirectCast(lstPollsInfo(i), PollsInfo).Code.Equals(strPollsCode) Then
                Return True
            End If
        Next

        Return False

    End Function

    Private Function isBelongPollsCounting(ByRef lstCountingInfo As ArrayList, _
                                           ByRef strPollsCode As String) As Boolean

        For i As Integer = 0 To lstCountingInfo.Count - 1
            ' True as soon as any district in the list holds the polling code. An empty list gives
            ' False.
            If isBelongPolls(DirectCast(lstCountingInfo(i), CountingInfo).Polls, strPollsCode) Then
                Return True
            End If
        Next

        Return False

    End Function


End Class
