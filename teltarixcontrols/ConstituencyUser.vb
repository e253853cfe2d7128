''' <summary>
''' Reads polling-place and area rows from the SENCOM table. Rows with c_id 'W8' and c_key '1' are
''' queried as places, and rows with c_key '2' as areas. GetVoterArea works on a caller-supplied
''' Database and resolves one place's area names, while GetAllPollsInfo and AllPollName use the
''' shared AppGlobal.DB. GetAllPollsInfo fills two parallel arrays, read back through
''' ArrAllPollsCode and ArrAllPollsName, so those properties reflect only the latest successful
''' call. Row values pass through getString to turn DBNull into empty text.
''' </summary>
Public Class ConstituencyUser
    '全投票所を指すコード
    Private Const FIX_POLL_CODE As String = "000"
    ' 投票所コードの全て
    Private mAllPollsCode() As String
    ' 投票所の名前の全て
    Private mAllPollsName() As String

    ''' <summary>
    ''' Returns True when the place row exists, even if none of its area codes match. wVoterAreaName
    ''' is assigned only when at least one area row is found, and otherwise keeps the caller's
    ''' value. Errors are held until a connection this method opened is closed, then thrown.
    ''' </summary>
    Public Function GetVoterArea(ByVal pPollCode As String, ByRef dbOperate As Database, ByRef wVoterAreaName As String) As Boolean
        If dbOperate Is Nothing = True Then Throw New ExceptionCommon("データベース接続用クラスが準備されていません。")
        If dbOperate.IsCreated = False Then Throw New ExceptionCommon("データベース接続が行われていません。")
        Dim expDbConnect As MessageDialogErrorException = Nothing
        Dim bolSetClose As Boolean = False
        ' Opens the connection only when it is closed and records that in bolSetClose, so a
        ' connection the caller already opened is left open afterwards.
        If dbOperate.IsOpened = False Then
            Try
                dbOperate.OpenConnection(False)
                bolSetClose = True
            Catch expMsg As MessageDialogErrorException
                expDbConnect = expMsg
            Catch expError As System.Exception
                expDbConnect = New ExceptionDbConnect(expError.Message, expError)
            End Try
            If expDbConnect Is Nothing = False Then
                Throw expDbConnect
            End If
        End If
        '--- 処理開始
        Dim wArea As String = String.Empty
        Dim wAllArea As String = String.Empty
        Dim wAreaString As String = String.Empty
        Dim wExistFlg As Boolean = False
        Dim wPollCode As String = pPollCode
        Dim wSQL As String = "SELECT 場所.c_skey AS 投票場所コード, 場所.c_data AS 投票場所名,場所.c_ad1 AS エリアコード"
        wSQL += " FROM SENCOM AS 場所"
        wSQL += " WHERE 場所.c_id = 'W8' AND 場所.c_key = '1'"
        ' Single quotes are doubled so the poll code stays one SQL string literal.
        wSQL += " AND 場所.c_skey = '" + Replace(wPollCode, "'", "''") + "';"
        Dim dataTable As DataTable = Nothing
        Try
            dataTable = dbOperate.GetDataTable(wSQL)
            If dataTable.Rows.Count > 0 Then
                wArea = Me.getString(dataTable.Rows(0)("エリアコード"))
                ' c_ad1 holds comma-separated area codes, and each is quoted for the IN list, so
                ' "01,02" becomes "'01','02'". An empty c_ad1 still yields one empty element,
                ' giving "''".
                Dim commaArray() As String = wArea.Split(","c)
                For ifor = 0 To commaArray.Length - 1
                    wAllArea = wAllArea + "'" + Replace(commaArray(ifor), "'", "''") + "',"
                Next
                ' Drops the trailing comma, which the loop always leaves because Split returns at
                ' least one element.
                If wAllArea.Trim.Length > 1 Then
                    wAllArea = wAllArea.Substring(0, wAllArea.Length - 1)
                End If
                wExistFlg = True
            End If
        Catch expError As System.Exception
            ' Kept rather than thrown so the connection can still be closed. wExistFlg stays False
            ' when this query fails, which skips the area query.
            expDbConnect = New ExceptionDbSelect(expError.Message, expError)
        Finally
            If dataTable Is Nothing = False Then dataTable.Dispose() : dataTable = Nothing
        End Try
        'NOTE エリアコードから地区名が取得する
        If wExistFlg = True Then
            Dim dataTable1 As DataTable = Nothing
            Dim wAreaSQL As String = "SELECT エリア.c_skey AS エリアコード, エリア.c_data AS エリア名"
            wAreaSQL += " FROM SENCOM AS エリア"
            wAreaSQL += " WHERE エリア.c_id = 'W8' AND エリア.c_key = '2'"
            ' There is no ORDER BY, so the names follow whatever order the database returns.
            wAreaSQL += " AND エリア.c_skey IN (" + wAllArea + ")"
            Try
                dataTable1 = dbOperate.GetDataTable(wAreaSQL)
                If dataTable1.Rows.Count > 0 Then
                    For i As Integer = 0 To dataTable1.Rows.Count - 1
                        ' Names are joined with the ideographic comma, and the last one is removed
                        ' below.
                        wAreaString = wAreaString + Me.getString(dataTable1.Rows(i)("エリア名")) + "、"
                    Next
                    If wAreaString.Trim.Length > 1 Then
                        wAreaString = wAreaString.Substring(0, wAreaString.Length - 1)
                    End If
                    wVoterAreaName = wAreaString
                    wExistFlg = True
                End If
            Catch expError As System.Exception
                expDbConnect = New ExceptionDbSelect(expError.Message, expError)
            Finally
                If dataTable1 Is Nothing = False Then dataTable1.Dispose() : dataTable1 = Nothing
            End Try
        End If
        'NOTE END エリアコードから地区名が取得する

        If bolSetClose = True Then
            ' A close failure surfaces only when nothing earlier failed. A
            ' MessageDialogErrorException is stored for the throw below, while any other exception
            ' is wrapped and thrown at once. Both are dropped when an earlier error exists.
            Try
                dbOperate.CloseConnection(False)
            Catch expMsg As MessageDialogErrorException
                If expDbConnect Is Nothing = True Then
                    expDbConnect = expMsg
                End If
            Catch expError As System.Exception
                If expDbConnect Is Nothing = True Then
                    Throw New ExceptionDbConnect(expError.Message, expError)
                End If
            End Try
        End If
        If expDbConnect Is Nothing = False Then
            Throw expDbConnect
        End If
        Return wExistFlg
    End Function

    ''' <summary>
    ''' 全投票所情報（名前とコード）を取得する
    ''' </summary>
    ''' <param name="pFlg">TRUE:全投票所、FALSE:現在有効の投票所のみ</param>
    Public Function GetAllPollsInfo(ByVal pFlg As Boolean, ByRef pException As ExceptionCommon) As Boolean
        ' Returns False without setting pException when the shared database is not ready. Query
        ' failures are reported through pException instead of being thrown.
        Dim bRet As Boolean = False
        If AppGlobal.DB Is Nothing = True Then Return bRet
        If AppGlobal.DB.IsCreated = False Then Return bRet
        Dim bISALL As Boolean = pFlg
        Dim strSQL As String = "SELECT 場所.c_skey AS 投票場所コード, 場所.c_data AS 投票場所名"
        strSQL += " FROM SENCOM AS 場所"
        ' LEFT JOIN keeps every place row, while INNER JOIN keeps only places with a matching
        ' 投票区情報 row. A place matching several 投票区情報 rows appears once per match.
        If bISALL = True Then
            strSQL += " LEFT JOIN 投票区情報 AS 投票区"
        Else
            strSQL += " INNER JOIN 投票区情報 AS 投票区"
        End If
        strSQL += " ON 場所.c_skey = 投票区.投票区コード"
        strSQL += " WHERE 場所.c_id = 'W8' AND 場所.c_key = '1'"
        ' '000' is the same code as FIX_POLL_CODE, which AllPollName reads separately.
        strSQL += " AND 場所.c_skey NOT IN('000')"
        Dim dataTable As DataTable = Nothing
        Try
            dataTable = AppGlobal.DB.GetDataTable(strSQL)
            ' Arrays are cleared only after the query succeeds, so a failed query leaves the
            ' previous results. With zero rows they stay Nothing.
            mAllPollsCode = Nothing : mAllPollsName = Nothing
            For i As Integer = 0 To dataTable.Rows.Count - 1
                ' Grows both arrays by one per row, keeping index i of the code array paired with
                ' index i of the name array.
                ReDim Preserve mAllPollsCode(i), mAllPollsName(i)
                mAllPollsCode(i) = Me.getString(dataTable.Rows(i)("投票場所コード"))
                mAllPollsName(i) = Me.getString(dataTable.Rows(i)("投票場所名"))
            Next
            bRet = True
        Catch expError As System.Exception
            pException = New ExceptionCommon("投票所情報の取得中にエラーが発生しました。", expError)
        Finally
            If dataTable Is Nothing = False Then dataTable.Dispose() : dataTable = Nothing
        End Try
        Return bRet
    End Function

    ''' <summary>
    ''' 全体での投票場所名を返す
    ''' </summary>
    Private Function GetAllPollName() As String
        ' An empty result means either the database is not ready or no '000' row exists. Query
        ' errors are thrown as ExceptionCommon, unlike in GetAllPollsInfo.
        Dim pollsName As String = String.Empty
        If AppGlobal.DB Is Nothing = True Then Return pollsName
        If AppGlobal.DB.IsCreated = False Then Return pollsName
        Dim strSQL As String = "SELECT [c_skey] AS 場所ID, [c_data] AS 場所名, [c_ad1] AS エリア"
        strSQL += " FROM SENCOM"
        strSQL += " WHERE c_id = 'W8' AND c_key = '1' AND c_skey = '" + FIX_POLL_CODE + "'"
        Dim dataTable As DataTable = Nothing
        Try
            dataTable = AppGlobal.DB.GetDataTable(strSQL)
            If dataTable.Rows.Count > 0 Then
                pollsName = Me.getString(dataTable.Rows(0)("場所名"))
            End If
        Catch expError As System.Exception
            Dim expMsg As New ExceptionCommon("投票所情報の取得中にエラーが発生しました。", expError)
            Throw expMsg
        Finally
            If dataTable Is Nothing = False Then dataTable.Dispose() : dataTable = Nothing
        End Try
        Return pollsName
    End Function

    Private Function getString(ByRef objValue As Object) As String
        If IsDBNull(objValue) = True Then Return String.Empty
        ' Strings come back untrimmed, while other types are converted and trimmed. A Nothing
        ' value passes DirectCast and is returned as Nothing.
        Try : Return DirectCast(objValue, String) : Catch expCnv As System.Exception : Return objValue.ToString.Trim : End Try
    End Function

    ''' <summary>
    ''' Returns the internal array itself, not a copy. It is Nothing until GetAllPollsInfo has
    ''' loaded at least one row, and again after a load that found none.
    ''' </summary>
    Public ReadOnly Property ArrAllPollsCode() As String()
        Get
            Return Me.mAllPollsCode
        End Get
    End Property

    ''' <summary>
    ''' Returns the field's own array, indexed in step with ArrAllPollsCode.
    ''' </summary>
    Public ReadOnly Property ArrAllPollsName() As String()
        Get
            Return Me.mAllPollsName
        End Get
    End Property

    Public ReadOnly Property AllPollName() As String
        Get
            ' Runs a new query on every read and can throw.
            Return Me.GetAllPollName
        End Get
    End Property

End Class
