' Loads and saves one group of settings, each kept as a row of a general-settings table keyed by
' ID and the integer CodeI, with its value in the integer column DataI or the string column DataS.
' Each setting has a get routine that picks its row out of an already-loaded DataTable and copies
' the value into slot 1 of its m-prefixed field. It also has a set routine that builds an UPDATE
' limited to that ID and CodeI plus an INSERT with the same values, and passes both to ExecuteSql
' with the caller's command array and retry count. Most settings sit under the literal ID 'WKU00'
' with CodeI between 4 and 20, while the clear option and the search maximum sit under WKUn0 with
' CodeI 0 and 1. Flags are stored as DataI 1 or 0, enums as their underlying integers, and text
' through GetSqlStringValue.
Partial Public Class SystemSetting
    Inherits SettingBasis

    'バーコードの文字（前）

    'バーコードの文字（后）

    '本登録時に月不管理の投票区を処理対象とする

    '表示／発行に証明を含める

    '繰出印字設定

    '異動情報の表示

    'リレーションコード

    '無効処理を行う

    '開票所登録なしの処理

    '在外投票の受付

    'パスワードZIP(郵便案内送付暗号化）を使用する

    'バーコード一件印刷の投票状況一覧への移動

    '選挙人一覧検索を使用する

    '異動情報処理リストの保存ディレクトリ
    '開票作業で各情報のクリア指定
    '開票作業の各情報の検索最大数

#Region "バーコードの文字（前）"
    ''' <summary>
    ''' Writes the leading barcode text held in mBarcodeCharBefore(1) to DataS of the row with ID
    ''' 'WKU00' and CodeI 4, and returns whatever Boolean ExecuteSql reports.
    ''' </summary>
    Private Function setBarcodeCharBefore(ByRef strComputerName As String, _
                                      ByRef dbCommand() As System.Data.Common.DbCommand, _
                                      ByRef intRetryCount As Integer) As Boolean
        ' The UPDATE and the INSERT carry identical column lists and values, so the stored row has
        ' the same content whichever statement takes effect; 'WKU00' and 4 are written as ready
        ' SQL literals, while only the text goes through GetSqlStringValue.
        Return ExecuteSql(dbCommand, intRetryCount, _
                                                 GetSqlTextForUpdateG(New String() {"ID", "CodeI", "DataS"}, _
                                                                 New String() {"'WKU00'", _
                                                                               "4", _
                                                                               GetSqlStringValue(mBarcodeCharBefore(1))}, _
                                                                 "[ID]='WKU00' AND [CodeI]=4"), _
                                                 GetSqlTextForInsertG(New String() {"ID", "CodeI", "DataS"}, _
                                                                 New String() {"'WKU00'", _
                                                                               "4", _
                                                                               GetSqlStringValue(mBarcodeCharBefore(1))}), _
                                                 Nothing)
    End Function
#End Region

#Region "バーコードの文字（后）"
    ''' <summary>
    ''' Copies the trailing barcode text from DataS of the 'WKU00' row with CodeI 5 into
    ''' mBarcodeCharAfter(1); the table passed in must already hold the loaded general rows.
    ''' </summary>
    Private Sub getBarcodeCharAfter(ByRef tblGeneral As DataTable)

        Dim drGeneral() As DataRow

        ' DataTable.Select returns every row matching the filter, possibly none, and only the
        ' first one is used, so a second row with the same ID and CodeI is ignored.
        drGeneral = tblGeneral.Select("[ID]='WKU00' AND [CodeI]=5")
        ' When no row matches, the field keeps whatever value it held before, so a missing row
        ' never clears or resets a setting.
        If drGeneral.Length > 0 Then
            mBarcodeCharAfter(1) = GetString(drGeneral(0)("DataS"))
        End If

    End Sub
    ''' <summary>
    ''' Saves mBarcodeCharAfter(1) to DataS at CodeI 5, the same column getBarcodeCharAfter reads
    ''' back.
    ''' </summary>
    Private Function setBarcodeCharAfter(ByRef strComputerName As String, _
                                      ByRef dbCommand() As System.Data.Common.DbCommand, _
                                      ByRef intRetryCount As Integer) As Boolean
        ' The code number appears both in the values and in the WHERE text; if the two ever
        ' differ, the UPDATE targets one row while the INSERT creates another.
        Return ExecuteSql(dbCommand, intRetryCount, _
                                                 GetSqlTextForUpdateG(New String() {"ID", "CodeI", "DataS"}, _
                                                                 New String() {"'WKU00'", _
                                                                               "5", _
                                                                               GetSqlStringValue(mBarcodeCharAfter(1))}, _
                                                                 "[ID]='WKU00' AND [CodeI]=5"), _
                                                 GetSqlTextForInsertG(New String() {"ID", "CodeI", "DataS"}, _
                                                                 New String() {"'WKU00'", _
                                                                               "5", _
                                                                               GetSqlStringValue(mBarcodeCharAfter(1))}), _
                                                 Nothing)
    End Function
#End Region

#Region "本登録時に月不管理の投票区を処理対象とする"
    ''' <summary>
    ''' Reads the flag at CodeI 6 from DataI: only the integer 1 gives True, and every other
    ''' integer, 0 included, gives False.
    ''' </summary>
    Private Sub getForMnthErsn(ByRef tblGeneral As DataTable)

        Dim drGeneral() As DataRow

        drGeneral = tblGeneral.Select("[ID]='WKU00' AND [CodeI]=6")
        If drGeneral.Length > 0 Then
            ' The comparison is made on the integer from GetInteger, so a stored 2 loads as False
            ' and is later saved back as 0 by setForMnthErsn.
            mForMnthErsn(1) = GetInteger(drGeneral(0)("DataI")) = 1
        End If

    End Sub
    ''' <summary>
    ''' Stores mForMnthErsn(1) in DataI at CodeI 6 as 1 for True and 0 for False, the encoding
    ''' getForMnthErsn expects.
    ''' </summary>
    Private Function setForMnthErsn(ByRef strComputerName As String, _
                                      ByRef dbCommand() As System.Data.Common.DbCommand, _
                                      ByRef intRetryCount As Integer) As Boolean
        ' IIf picks the unquoted text "1" or "0", so DataI receives a plain integer literal in
        ' both statements.
        Return ExecuteSql(dbCommand, intRetryCount, _
                                                 GetSqlTextForUpdateG(New String() {"ID", "CodeI", "DataI"}, _
                                                                 New String() {"'WKU00'", _
                                                                               "6", _
                                                                               IIf(mForMnthErsn(1), "1", "0")}, _
                                                                 "[ID]='WKU00' AND [CodeI]=6"), _
                                                 GetSqlTextForInsertG(New String() {"ID", "CodeI", "DataI"}, _
                                                                 New String() {"'WKU00'", _
                                                                               "6", _
                                                                               IIf(mForMnthErsn(1), "1", "0")}), _
                                                 Nothing)
    End Function
#End Region

#Region "表示／発行に証明を含める"
    ''' <summary>
    ''' Same flag rule at CodeI 7 for mAcceptTicket(1): DataI of exactly 1 is True, any other value
    ''' is False, and a missing row leaves the field alone.
    ''' </summary>
    Private Sub getAcceptTicket(ByRef tblGeneral As DataTable)

        Dim drGeneral() As DataRow

        drGeneral = tblGeneral.Select("[ID]='WKU00' AND [CodeI]=7")
        If drGeneral.Length > 0 Then
            mAcceptTicket(1) = GetInteger(drGeneral(0)("DataI")) = 1
        End If

    End Sub
    ''' <summary>
    ''' Writes mAcceptTicket(1) back to DataI at CodeI 7 as 1 or 0.
    ''' </summary>
    Private Function setAcceptTicket(ByRef strComputerName As String, _
                                      ByRef dbCommand() As System.Data.Common.DbCommand, _
                                      ByRef intRetryCount As Integer) As Boolean
        Return ExecuteSql(dbCommand, intRetryCount, _
                                                 GetSqlTextForUpdateG(New String() {"ID", "CodeI", "DataI"}, _
                                                                 New String() {"'WKU00'", _
                                                                               "7", _
                                                                               IIf(mAcceptTicket(1), "1", "0")}, _
                                                                 "[ID]='WKU00' AND [CodeI]=7"), _
                                                 GetSqlTextForInsertG(New String() {"ID", "CodeI", "DataI"}, _
                                                                 New String() {"'WKU00'", _
                                                                               "7", _
                                                                               IIf(mAcceptTicket(1), "1", "0")}), _
                                                 Nothing)
    End Function
#End Region

#Region "繰り出し印字設定"
    ''' <summary>
    ''' Reads the DataS text at CodeI 8 into mPrtDateFormat(1), taking the first matching row and
    ''' keeping the old value when there is none.
    ''' </summary>
    Private Sub getPrtDateFormat(ByRef tblGeneral As DataTable)

        Dim drGeneral() As DataRow

        drGeneral = tblGeneral.Select("[ID]='WKU00' AND [CodeI]=8")
        If drGeneral.Length > 0 Then
            mPrtDateFormat(1) = GetString(drGeneral(0)("DataS"))
        End If

    End Sub
    ''' <summary>
    ''' Saves mPrtDateFormat(1) to DataS at CodeI 8; the text passes through GetSqlStringValue
    ''' before being placed in the SQL, unlike the pre-quoted ID literal.
    ''' </summary>
    Private Function setPrtDateFormat(ByRef strComputerName As String, _
                                      ByRef dbCommand() As System.Data.Common.DbCommand, _
                                      ByRef intRetryCount As Integer) As Boolean
        Return ExecuteSql(dbCommand, intRetryCount, _
                                                 GetSqlTextForUpdateG(New String() {"ID", "CodeI", "DataS"}, _
                                                                 New String() {"'WKU00'", _
                                                                               "8", _
                                                                               GetSqlStringValue(mPrtDateFormat(1))}, _
                                                                 "[ID]='WKU00' AND [CodeI]=8"), _
                                                 GetSqlTextForInsertG(New String() {"ID", "CodeI", "DataS"}, _
                                                                 New String() {"'WKU00'", _
                                                                               "8", _
                                                                               GetSqlStringValue(mPrtDateFormat(1))}), _
                                                 Nothing)
    End Function
    ''' <summary>
    ''' CodeI 9 holds a second text under the same region, loaded into mPrtDateFormatS(1) by the
    ''' same first-row rule.
    ''' </summary>
    Private Sub getPrtDateFormatS(ByRef tblGeneral As DataTable)

        Dim drGeneral() As DataRow

        drGeneral = tblGeneral.Select("[ID]='WKU00' AND [CodeI]=9")
        If drGeneral.Length > 0 Then
            mPrtDateFormatS(1) = GetString(drGeneral(0)("DataS"))
        End If

    End Sub
    ''' <summary>
    ''' Writes mPrtDateFormatS(1) to DataS at CodeI 9, the row getPrtDateFormatS reads.
    ''' </summary>
    Private Function setPrtDateFormatS(ByRef strComputerName As String, _
                                      ByRef dbCommand() As System.Data.Common.DbCommand, _
                                      ByRef intRetryCount As Integer) As Boolean
        Return ExecuteSql(dbCommand, intRetryCount, _
                                                 GetSqlTextForUpdateG(New String() {"ID", "CodeI", "DataS"}, _
                                                                 New String() {"'WKU00'", _
                                                                               "9", _
                                                                               GetSqlStringValue(mPrtDateFormatS(1))}, _
                                                                 "[ID]='WKU00' AND [CodeI]=9"), _
                                                 GetSqlTextForInsertG(New String() {"ID", "CodeI", "DataS"}, _
                                                                 New String() {"'WKU00'", _
                                                                               "9", _
                                                                               GetSqlStringValue(mPrtDateFormatS(1))}), _
                                                 Nothing)
    End Function
#End Region

#Region "異動情報の表示"
    ''' <summary>
    ''' Flag at CodeI 10 for mRevision(1): DataI of 1 means True, anything else False.
    ''' </summary>
    Private Sub getRevision(ByRef tblGeneral As DataTable)

        Dim drGeneral() As DataRow

        drGeneral = tblGeneral.Select("[ID]='WKU00' AND [CodeI]=10")
        If drGeneral.Length > 0 Then
            mRevision(1) = GetInteger(drGeneral(0)("DataI")) = 1
        End If

    End Sub
    ''' <summary>
    ''' Saves mRevision(1) as DataI 1 or 0 at CodeI 10.
    ''' </summary>
    Private Function setRevision(ByRef strComputerName As String, _
                                      ByRef dbCommand() As System.Data.Common.DbCommand, _
                                      ByRef intRetryCount As Integer) As Boolean
        Return ExecuteSql(dbCommand, intRetryCount, _
                                                 GetSqlTextForUpdateG(New String() {"ID", "CodeI", "DataI"}, _
                                                                 New String() {"'WKU00'", _
                                                                               "10", _
                                                                               IIf(mRevision(1), "1", "0")}, _
                                                                 "[ID]='WKU00' AND [CodeI]=10"), _
                                                 GetSqlTextForInsertG(New String() {"ID", "CodeI", "DataI"}, _
                                                                 New String() {"'WKU00'", _
                                                                               "10", _
                                                                               IIf(mRevision(1), "1", "0")}), _
                                                 Nothing)
    End Function
#End Region

#Region "リレーションコード"
    ''' <summary>
    ''' One row at CodeI 11 carries two numbers: the system code in DataI and the host code in the
    ''' string column DataS, which GetInteger turns into an integer.
    ''' </summary>
    Private Sub getRelationCode(ByRef tblGeneral As DataTable)

        Dim drGeneral() As DataRow

        drGeneral = tblGeneral.Select("[ID]='WKU00' AND [CodeI]=11")
        If drGeneral.Length > 0 Then
            ' The field's current value is passed as GetInteger's second argument, and a negative
            ' result is then forced to 0, so a stored -3 loads as 0.
            mRelationSystemCode(1) = GetInteger(drGeneral(0)("DataI"), mRelationSystemCode(1))
            If mRelationSystemCode(1) < 0 Then
                mRelationSystemCode(1) = 0
            End If
            ' The host code follows the same pattern on DataS, and the same clamp keeps it at 0 or
            ' above after loading.
            mRelationHostCode(1) = GetInteger(drGeneral(0)("DataS"), mRelationHostCode(1))
            If mRelationHostCode(1) < 0 Then
                mRelationHostCode(1) = 0
            End If
        End If

    End Sub
    ''' <summary>
    ''' Writes both codes into the single CodeI 11 row: the system code as an integer literal into
    ''' DataI, and the host code, turned into text and passed through GetSqlStringValue, into DataS,
    ''' where getRelationCode looks for them.
    ''' </summary>
    Private Function setRelationCode(ByRef strComputerName As String, _
                                      ByRef dbCommand() As System.Data.Common.DbCommand, _
                                      ByRef intRetryCount As Integer) As Boolean
        Return ExecuteSql(dbCommand, intRetryCount, _
                                                 GetSqlTextForUpdateG(New String() {"ID", "CodeI", "DataI", "DataS"}, _
                                                                 New String() {"'WKU00'", _
                                                                               "11", _
                                                                               mRelationSystemCode(1).ToString, _
                                                                               GetSqlStringValue(mRelationHostCode(1).ToString)}, _
                                                                 "[ID]='WKU00' AND [CodeI]=11"), _
                                                 GetSqlTextForInsertG(New String() {"ID", "CodeI", "DataI", "DataS"}, _
                                                                 New String() {"'WKU00'", _
                                                                               "11", _
                                                                               mRelationSystemCode(1).ToString, _
                                                                               GetSqlStringValue(mRelationHostCode(1).ToString)}), _
                                                 Nothing)
    End Function
#End Region

#Region "無効処理を行う"
    ''' <summary>
    ''' Flag at CodeI 12 for mInvalidProcess(1), using the rule that only DataI 1 is True.
    ''' </summary>
    Private Sub getInvalidProcess(ByRef tblGeneral As DataTable)

        Dim drGeneral() As DataRow

        drGeneral = tblGeneral.Select("[ID]='WKU00' AND [CodeI]=12")
        If drGeneral.Length > 0 Then
            mInvalidProcess(1) = GetInteger(drGeneral(0)("DataI")) = 1
        End If

    End Sub
    ''' <summary>
    ''' Saves mInvalidProcess(1) as DataI 1 or 0 at CodeI 12.
    ''' </summary>
    Private Function setInvalidProcess(ByRef strComputerName As String, _
                                       ByRef dbCommand() As System.Data.Common.DbCommand, _
                                       ByRef intRetryCount As Integer) As Boolean
        Return ExecuteSql(dbCommand, intRetryCount, _
                                                 GetSqlTextForUpdateG(New String() {"ID", "CodeI", "DataI"}, _
                                                                 New String() {"'WKU00'", _
                                                                               "12", _
                                                                               IIf(mInvalidProcess(1), "1", "0")}, _
                                                                 "[ID]='WKU00' AND [CodeI]=12"), _
                                                 GetSqlTextForInsertG(New String() {"ID", "CodeI", "DataI"}, _
                                                                 New String() {"'WKU00'", _
                                                                               "12", _
                                                                               IIf(mInvalidProcess(1), "1", "0")}), _
                                                 Nothing)
    End Function
#End Region

#Region "開票所登録なしの処理"
    ''' <summary>
    ''' Maps DataI at CodeI 15 to WayOfNoElectionKind: 0 gives COUNTING, 1 gives CONSTITUENCY, and
    ''' any other value, such as 5, gives NONE.
    ''' </summary>
    Private Sub getWayOfNoElection(ByRef tblGeneral As DataTable)

        Dim drGeneral() As DataRow

        drGeneral = tblGeneral.Select("[ID]='WKU00' AND [CodeI]=15")
        If drGeneral.Length > 0 Then
            Select Case GetInteger(drGeneral(0)("DataI"))
                Case 0
                    mWayOfNoElection(1) = WayOfNoElectionKind.COUNTING
                Case 1
                    mWayOfNoElection(1) = WayOfNoElectionKind.CONSTITUENCY
                Case Else
                    mWayOfNoElection(1) = WayOfNoElectionKind.NONE
            End Select
        End If

    End Sub
    ''' <summary>
    ''' Writes the enum's underlying integer, so loading it back gives the same member only while
    ''' COUNTING and CONSTITUENCY are backed by 0 and 1 and NONE by a different number.
    ''' </summary>
    Private Function setWayOfNoElection(ByRef strComputerName As String, _
                                      ByRef dbCommand() As System.Data.Common.DbCommand, _
                                      ByRef intRetryCount As Integer) As Boolean
        Return ExecuteSql(dbCommand, intRetryCount, _
                                                 GetSqlTextForUpdateG(New String() {"ID", "CodeI", "DataI"}, _
                                                                 New String() {"'WKU00'", _
                                                                               "15", _
                                                                               CInt(mWayOfNoElection(1)).ToString}, _
                                                                 "[ID]='WKU00' AND [CodeI]=15"), _
                                                 GetSqlTextForInsertG(New String() {"ID", "CodeI", "DataI"}, _
                                                                 New String() {"'WKU00'", _
                                                                               "15", _
                                                                               CInt(mWayOfNoElection(1)).ToString}), _
                                                 Nothing)
    End Function
#End Region

#Region "在外投票の受付"
    ''' <summary>
    ''' Maps DataI at CodeI 16 to AcceptOverseaKind for 0 through 3, in the order 不可, 国政, 国審, 国政国審.
    ''' </summary>
    Private Sub getAcceptOversea(ByRef tblGeneral As DataTable)

        Dim drGeneral() As DataRow

        drGeneral = tblGeneral.Select("[ID]='WKU00' AND [CodeI]=16")
        If drGeneral.Length > 0 Then
            ' There is no Case Else, so a value outside 0 to 3, say 9, leaves mAcceptOversea(1) at
            ' its previous value instead of resetting it.
            Select Case GetInteger(drGeneral(0)("DataI"))
                Case 0
                    mAcceptOversea(1) = AcceptOverseaKind.不可
                Case 1
                    mAcceptOversea(1) = AcceptOverseaKind.国政
                Case 2
                    mAcceptOversea(1) = AcceptOverseaKind.国審
                Case 3
                    mAcceptOversea(1) = AcceptOverseaKind.国政国審
            End Select
        End If

    End Sub
    ''' <summary>
    ''' Saves CInt of mAcceptOversea(1) at CodeI 16; the read mapping only round-trips while the
    ''' four members are backed by 0 to 3 in that order.
    ''' </summary>
    Private Function setAcceptOversea(ByRef strComputerName As String, _
                                      ByRef dbCommand() As System.Data.Common.DbCommand, _
                                      ByRef intRetryCount As Integer) As Boolean
        Return ExecuteSql(dbCommand, intRetryCount, _
                                                 GetSqlTextForUpdateG(New String() {"ID", "CodeI", "DataI"}, _
                                                                 New String() {"'WKU00'", _
                                                                               "16", _
                                                                               CInt(mAcceptOversea(1)).ToString}, _
                                                                 "[ID]='WKU00' AND [CodeI]=16"), _
                                                 GetSqlTextForInsertG(New String() {"ID", "CodeI", "DataI"}, _
                                                                 New String() {"'WKU00'", _
                                                                               "16", _
                                                                               CInt(mAcceptOversea(1)).ToString}), _
                                                 Nothing)
    End Function
#End Region

#Region "パスワードZIP（郵便案内送付暗号化）を使用する"
    ''' <summary>
    ''' Flag at CodeI 17 for mUsePasswordZip(1): DataI of 1 is True, any other value False.
    ''' </summary>
    Private Sub getUsePasswordZip(ByRef tblGeneral As DataTable)

        Dim drGeneral() As DataRow

        drGeneral = tblGeneral.Select("[ID]='WKU00' AND [CodeI]=17")
        If drGeneral.Length > 0 Then
            mUsePasswordZip(1) = GetInteger(drGeneral(0)("DataI")) = 1
        End If

    End Sub
    ''' <summary>
    ''' Saves mUsePasswordZip(1) as DataI 1 or 0 at CodeI 17.
    ''' </summary>
    Private Function setUsePasswordZip(ByRef strComputerName As String, _
                                      ByRef dbCommand() As System.Data.Common.DbCommand, _
                                      ByRef intRetryCount As Integer) As Boolean
        Return ExecuteSql(dbCommand, intRetryCount, _
                                                 GetSqlTextForUpdateG(New String() {"ID", "CodeI", "DataI"}, _
                                                                 New String() {"'WKU00'", _
                                                                               "17", _
                                                                               IIf(mUsePasswordZip(1), "1", "0")}, _
                                                                 "[ID]='WKU00' AND [CodeI]=17"), _
                                                 GetSqlTextForInsertG(New String() {"ID", "CodeI", "DataI"}, _
                                                                 New String() {"'WKU00'", _
                                                                               "17", _
                                                                               IIf(mUsePasswordZip(1), "1", "0")}), _
                                                 Nothing)
    End Function
#End Region

#Region "バーコード１件印刷の投票状況一覧への移動"
    ''' <summary>
    ''' mBarcodeCount(1) is handled as a Boolean here: it receives the result of comparing DataI at
    ''' CodeI 18 with 1.
    ''' </summary>
    Private Sub getBarcodeCount(ByRef tblGeneral As DataTable)

        Dim drGeneral() As DataRow

        drGeneral = tblGeneral.Select("[ID]='WKU00' AND [CodeI]=18")
        If drGeneral.Length > 0 Then
            mBarcodeCount(1) = GetInteger(drGeneral(0)("DataI")) = 1
        End If

    End Sub
    ''' <summary>
    ''' Writes mBarcodeCount(1) as 1 or 0 into DataI at CodeI 18, matching what getBarcodeCount
    ''' tests for.
    ''' </summary>
    Private Function setBarcodeCount(ByRef strComputerName As String, _
                                      ByRef dbCommand() As System.Data.Common.DbCommand, _
                                      ByRef intRetryCount As Integer) As Boolean
        Return ExecuteSql(dbCommand, intRetryCount, _
                                                 GetSqlTextForUpdateG(New String() {"ID", "CodeI", "DataI"}, _
                                                                 New String() {"'WKU00'", _
                                                                               "18", _
                                                                               IIf(mBarcodeCount(1), "1", "0")}, _
                                                                 "[ID]='WKU00' AND [CodeI]=18"), _
                                                 GetSqlTextForInsertG(New String() {"ID", "CodeI", "DataI"}, _
                                                                 New String() {"'WKU00'", _
                                                                               "18", _
                                                                               IIf(mBarcodeCount(1), "1", "0")}), _
                                                 Nothing)
    End Function
#End Region

#Region "選挙人一覧検索を使用する"
    ''' <summary>
    ''' Flag at CodeI 19 for mSearchElectorList(1), with only DataI 1 read as True.
    ''' </summary>
    Private Sub getSearchElectorList(ByRef tblGeneral As DataTable)

        Dim drGeneral() As DataRow

        drGeneral = tblGeneral.Select("[ID]='WKU00' AND [CodeI]=19")
        If drGeneral.Length > 0 Then
            mSearchElectorList(1) = GetInteger(drGeneral(0)("DataI")) = 1
        End If

    End Sub
    ''' <summary>
    ''' Saves mSearchElectorList(1) as DataI 1 or 0 at CodeI 19.
    ''' </summary>
    Private Function setSearchElectorList(ByRef strComputerName As String, _
                                      ByRef dbCommand() As System.Data.Common.DbCommand, _
                                      ByRef intRetryCount As Integer) As Boolean
        Return ExecuteSql(dbCommand, intRetryCount, _
                                                 GetSqlTextForUpdateG(New String() {"ID", "CodeI", "DataI"}, _
                                                                 New String() {"'WKU00'", _
                                                                               "19", _
                                                                               IIf(mSearchElectorList(1), "1", "0")}, _
                                                                 "[ID]='WKU00' AND [CodeI]=19"), _
                                                 GetSqlTextForInsertG(New String() {"ID", "CodeI", "DataI"}, _
                                                                 New String() {"'WKU00'", _
                                                                               "19", _
                                                                               IIf(mSearchElectorList(1), "1", "0")}), _
                                                 Nothing)
    End Function
#End Region


#Region "異動情報処理リストの保存ディレクトリ"
    ''' <summary>
    ''' Reads the DataS text at CodeI 20 into mRevisionPath(1) as GetString returns it; nothing here
    ''' checks it as a path.
    ''' </summary>
    Private Sub getRevisionPath(ByRef tblGeneral As DataTable)

        Dim drGeneral() As DataRow

        drGeneral = tblGeneral.Select("[ID]='WKU00' AND [CodeI]=20")
        If drGeneral.Length > 0 Then
            mRevisionPath(1) = GetString(drGeneral(0)("DataS"))
        End If

    End Sub
    ''' <summary>
    ''' Saves mRevisionPath(1) to DataS at CodeI 20 through GetSqlStringValue.
    ''' </summary>
    Private Function setRevisionPath(ByRef strComputerName As String, _
                                      ByRef dbCommand() As System.Data.Common.DbCommand, _
                                      ByRef intRetryCount As Integer) As Boolean
        Return ExecuteSql(dbCommand, intRetryCount, _
                                                 GetSqlTextForUpdateG(New String() {"ID", "CodeI", "DataS"}, _
                                                                 New String() {"'WKU00'", _
                                                                               "20", _
                                                                               GetSqlStringValue(mRevisionPath(1))}, _
                                                                 "[ID]='WKU00' AND [CodeI]=20"), _
                                                 GetSqlTextForInsertG(New String() {"ID", "CodeI", "DataS"}, _
                                                                 New String() {"'WKU00'", _
                                                                               "20", _
                                                                               GetSqlStringValue(mRevisionPath(1))}), _
                                                 Nothing)
    End Function
#End Region

#Region "開票作業で各情報のクリア指定"
    ''' <summary>
    ''' Uses WKUn0 rather than the literal 'WKU00' as the ID, with CodeI 0; DataI 1 maps to KANA, 2
    ''' to BIRTHDAY, and 0 or any other value to NONE.
    ''' </summary>
    Private Sub getAcceptClear(ByRef tblGeneral As DataTable)

        Dim drGeneral() As DataRow

        ' WKUn0 is joined into the filter with no quotes added, so its value must already be a
        ' complete literal for DataTable.Select, the same form it takes in the SQL built by
        ' setAcceptClear.
        drGeneral = tblGeneral.Select("[ID]=" & WKUn0 & " AND [CodeI]=0")
        If drGeneral.Length > 0 Then
            Select Case GetInteger(drGeneral(0)("DataI"))
                Case 1
                    mAcceptClear(1) = AcceptClearKind.KANA
                Case 2
                    mAcceptClear(1) = AcceptClearKind.BIRTHDAY
                Case Else
                    mAcceptClear(1) = AcceptClearKind.NONE
            End Select
        End If

    End Sub
    ''' <summary>
    ''' Writes CInt of mAcceptClear(1) to DataI at CodeI 0 under WKUn0; the loader recognises only 1
    ''' and 2, so the round trip holds only while KANA and BIRTHDAY are backed by those numbers.
    ''' </summary>
    Private Function setAcceptClear(ByRef strComputerName As String, _
                                    ByRef dbCommand() As System.Data.Common.DbCommand, _
                                    ByRef intRetryCount As Integer) As Boolean
        ' WKUn0 goes unchanged into both the column values and the WHERE text, which keeps the
        ' UPDATE and the INSERT aimed at the same row key.
        Return ExecuteSql(dbCommand, intRetryCount, _
                              GetSqlTextForUpdateG(New String() {"ID", "CodeI", "DataI"}, _
                                              New String() {WKUn0, _
                                                          "0", _
                                                          CInt(mAcceptClear(1)).ToString}, _
                                              "[ID]=" & WKUn0 & " AND [CodeI]=0"), _
                              GetSqlTextForInsertG(New String() {"ID", "CodeI", "DataI"}, _
                                              New String() {WKUn0, _
                                                          "0", _
                                                          CInt(mAcceptClear(1)).ToString}), _
                              Nothing)
    End Function
#End Region

#Region "開票作業の検索最大数"
    ''' <summary>
    ''' Reads the maximum from DataI at CodeI 1 under WKUn0 and clamps negatives to 0, so -5 loads
    ''' as 0 while 0 and positive values pass through unchanged.
    ''' </summary>
    Private Sub getAcceptSearchMax(ByRef tblGeneral As DataTable)

        Dim drGeneral() As DataRow

        drGeneral = tblGeneral.Select("[ID]=" & WKUn0 & " AND [CodeI]=1")
        If drGeneral.Length > 0 Then
            mAcceptSearchMax(1) = GetInteger(drGeneral(0)("DataI"))
            If mAcceptSearchMax(1) < 0 Then
                mAcceptSearchMax(1) = 0
            End If
        End If

    End Sub
    ''' <summary>
    ''' Writes mAcceptSearchMax(1) as an integer literal into DataI; loading keeps the field at 0 or
    ''' above, but this method writes whatever value the field holds at call time.
    ''' </summary>
    Private Function setAcceptSearchMax(ByRef strComputerName As String, _
                                        ByRef dbCommand() As System.Data.Common.DbCommand, _
                                        ByRef intRetryCount As Integer) As Boolean
        Return ExecuteSql(dbCommand, intRetryCount, _
                              GetSqlTextForUpdateG(New String() {"ID", "CodeI", "DataI"}, _
                                              New String() {WKUn0, _
                                                          "1", _
                                                          mAcceptSearchMax(1).ToString}, _
                                              "[ID]=" & WKUn0 & " AND [CodeI]=1"), _
                              GetSqlTextForInsertG(New String() {"ID", "CodeI", "DataI"}, _
                                              New String() {WKUn0, _
                                                          "1", _
                                                          mAcceptSearchMax(1).ToString}), _
                              Nothing)
    End Function
#End Region

End Class
