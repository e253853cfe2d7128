' Loads election records from the database into an in-memory list and serves them back as filtered
' arrays, selection items and name lookups by election ID. GetData must run first: it clears the
' list and reads the election table and three master tables. It joins each election to its kind,
' work-kind and list-kind data and keeps only those whose list kind fits the current system data
' setting. While loading, it also tracks whether all kept elections share one execution day and
' one list kind. Every getter reads the list in its loaded order; the ElectionData getters return
' Clone results of the stored entries, and the name getters read the stored entries directly.
Option Explicit On
Option Strict On
Option Compare Binary
'''<summary>選挙情報クラス</summary>
'''<remarks>選挙情報の一覧を保持するクラス</remarks>
Public Class ElectionInformation
    '***************************************************************************
    '*  [宣言]         定数
    '*  [機能]         定数の宣言を行う
    '***************************************************************************

    '既定投票年齢
    Private Const DEFAULT_VOTING_AGE As Integer = 20

    '***************************************************************************
    '*  [宣言]         クラス変数
    '*  [機能]         クラス変数の宣言
    '***************************************************************************
    Private mElection As New ArrayList()
    ''' <summary>
    ''' Holds the execution day shared by every kept election. It is Date.MinValue when the list is
    ''' empty, when kept elections differ in day, or when the first kept one has no day; GetData
    ''' resets it.
    ''' </summary>
    Private mOnlyExecuteDay As DateTime = Date.MinValue
    ''' <summary>
    ''' Holds the 名簿区分 key text shared by the kept elections, or an empty string when none is known
    ''' or two matched list-master rows differ; once emptied it stays empty for the rest of that
    ''' load.
    ''' </summary>
    Private mOnlyListKindCode As String = String.Empty


    '***************************************************************************
    '*  [機能]         一意の執行日を取得するメソッド
    '***************************************************************************
    Public ReadOnly Property OnlyExecuteDay() As DateTime
        Get
            ' Meaningful only after GetData has run; Date.MinValue means there is no single day.
            Return mOnlyExecuteDay
        End Get
    End Property

    '***************************************************************************
    '*  [機能]         一意の名簿区分を取得するメソッド
    '***************************************************************************
    Public ReadOnly Property OnlyListKindCode() As String
        Get
            ' Meaningful only after GetData has run; an empty string means there is no single list
            ' kind.
            Return mOnlyListKindCode
        End Get
    End Property

    '***************************************************************************
    '*  [機能]         指定されたデータが等しいか比較するメソッド
    '***************************************************************************
    Public Function Equals(ByRef datElections As ElectionInformation) As Boolean

        ' A Nothing argument is never equal. Otherwise both lists must match in count and,
        ' position by position, by ElectionData.Equals, so the same elections held in a different
        ' order compare unequal.
        If datElections Is Nothing Then Return False

        ' The parameterless overload applies no date or list-kind filter, so this is the
        ' argument's whole list in its stored order.
        Dim datList() As ElectionData = datElections.GetElectionDataArray()

        ' A count mismatch skips the element comparison and leaves the result False.
        Dim blnEqual As Boolean = (mElection.Count = datList.Length)

        If blnEqual = True Then
            '要素数が一致する場合、内容を比較する

            For intIndex As Integer = 0 To mElection.Count - 1

                ' The first mismatching pair ends the loop with False.
                blnEqual = CType(mElection(intIndex), ElectionData).Equals(datList(intIndex))

                If blnEqual = False Then
                    Exit For
                End If

            Next

        End If

        ' The temporary array is cleared after the comparison; the result does not depend on it.
        For intIndex As Integer = 0 To datList.Length - 1
            datList(intIndex) = Nothing
        Next
        datList = Nothing

        Return blnEqual

    End Function

    '***************************************************************************
    '*  [機能]         選挙の配列データ（選択項目）を取得する
    '***************************************************************************
    Public Function GetElectionArray() As CodeItemInteger()
        ' Delegates with no leading blank item.
        Return Me.GetElectionArray(False)
    End Function

    '***************************************************************************
    '*  [機能]         選挙の配列データ（選択項目）を取得する
    '***************************************************************************
    Public Function GetElectionArray(ByRef bolTopEmpty As Boolean) As CodeItemInteger()
        Dim datList As CodeItemInteger()
        Dim intIndex As Integer
        Dim intBase As Integer = 0

        ' With bolTopEmpty the array is one slot longer and slot 0 holds a blank CodeItemInteger,
        ' so intBase shifts every election up by one: three elections give four slots, with the
        ' elections at 1 to 3.
        If mElection.Count > 0 Then
            If bolTopEmpty = True Then
                ReDim datList(mElection.Count)
                datList(0) = New CodeItemInteger()
                intBase += 1
            Else
                ReDim datList(mElection.Count - 1)
            End If
        Else
            If bolTopEmpty = True Then
                ReDim datList(0)
                datList(0) = New CodeItemInteger()
                intBase += 1
            Else
                ' ReDim to -1 gives a zero-length array, so an empty list with no blank item
                ' yields an empty array rather than Nothing.
                ReDim datList(-1)
            End If

        End If

        For intIndex = 0 To mElection.Count - 1

            With CType(mElection(intIndex), ElectionData)
                ' Each item pairs the general name with the election ID.
                datList(intIndex + intBase) = New CodeItemInteger(.Name, .ID)
            End With
        Next

        Return datList

    End Function
    '***************************************************************************
    '*  [機能]         選挙の配列データ(選挙種別)を取得する
    '***************************************************************************
    Public Function GetElectionArrayKind() As ElectionKind()
        Dim datList As ElectionKind()
        Dim wk As New ArrayList()
        Dim i As Integer

        ' Collects each distinct KindCode once, in order of first appearance in the loaded list;
        ' Contains compares the boxed enum values.
        For i = 0 To mElection.Count - 1
            Dim wkElection As ElectionData = CType(mElection(i), ElectionData)
            If wk.Contains(wkElection.KindCode) = False Then
                wk.Add(wkElection.KindCode)
            End If
        Next

        If wk.Count > 0 Then
            ReDim datList(wk.Count - 1)

            For i = 0 To wk.Count - 1
                ' DirectCast unboxes the stored value back to ElectionKind.
                datList(i) = DirectCast(wk(i), ElectionKind)
            Next
        Else
            ' With no elections loaded, the result is a zero-length array.
            ReDim datList(-1)
        End If

        wk.Clear()

        Return datList
    End Function

    '***************************************************************************
    '*  [機能]         選挙の配列データ(選挙正式名称)を取得する
    '***************************************************************************
    Public Function GetElectionArrayOfficialName() As CodeItemInteger()
        Dim datList As CodeItemInteger()

        ' Same shape as GetElectionArray without a blank item, but each item carries the official
        ' name.
        If mElection.Count > 0 Then
            ReDim datList(mElection.Count - 1)
        Else
            ReDim datList(-1)
        End If

        For intIndex As Integer = 0 To mElection.Count - 1

            With CType(mElection(intIndex), ElectionData)
                datList(intIndex) = New CodeItemInteger(.OfficialName, .ID)
            End With
        Next

        Return datList
    End Function

    '***************************************************************************
    '*  [機能]         選挙の配列データ(選挙略称)を取得する
    '***************************************************************************
    Public Function GetElectionArrayShortName() As CodeItemInteger()
        Dim datList As CodeItemInteger()

        If mElection.Count > 0 Then
            ReDim datList(mElection.Count - 1)
        Else
            ReDim datList(-1)
        End If

        For intIndex As Integer = 0 To mElection.Count - 1

            With CType(mElection(intIndex), ElectionData)
                ' Each item pairs the short name with the election ID.
                datList(intIndex) = New CodeItemInteger(.ShortName, .ID)
            End With
        Next

        Return datList
    End Function
    '***************************************************************************
    '*  [機能]         選挙IDからデータを取得する
    '***************************************************************************
    Public Function GetElectionData(ByRef intID As Integer) As ElectionData
        ' Finds the first entry with this ID; the Integer.MinValue sentinel from getElectionIndex
        ' means not found and yields Nothing.
        Dim idx As Integer = getElectionIndex(intID)

        If idx = Integer.MinValue Then
            Return Nothing
        Else
            ' Returns the entry's Clone result rather than the stored reference.
            Return CType(mElection(idx), ElectionData).Clone()
        End If

    End Function

    '***************************************************************************
    '*  [機能]         配列データを取得する
    '***************************************************************************
    Public Function GetElectionDataArray() As ElectionData()
        ' Date.MinValue disables the date filter, and the next overload adds
        ' ElectionListKind.NONE, so every loaded entry is returned.
        Return GetElectionDataArray(Date.MinValue)
    End Function
    '***************************************************************************
    '*  [機能]         配列データを取得する
    '***************************************************************************
    Public Function GetElectionDataArray(ByRef isUseWorkKind As Boolean) As ElectionData()
        ' True keeps the loaded order (execution day, ID, kind, from the SELECT in GetData). False
        ' sorts the results with Array.Sort, whose order comes from ElectionData's own comparison.
        If isUseWorkKind Then
            Return GetElectionDataArray()
        Else
            Dim dats As ElectionData() = GetElectionDataArray()
            Array.Sort(Of ElectionData)(dats)
            Return dats
        End If
    End Function

    '***************************************************************************
    '*  [機能]         配列データを取得する
    '***************************************************************************
    Public Function GetElectionDataArray(ByRef datExecute As Date) As ElectionData()
        ' ElectionListKind.NONE disables the list-kind filter.
        Return GetElectionDataArray(datExecute, ElectionListKind.NONE)
    End Function
    '***************************************************************************
    '*  [機能]         配列データを取得する
    '***************************************************************************
    Public Function GetElectionDataArray(ByRef datExecute As Date, ByRef intListKind As ElectionListKind) As ElectionData()
        ' Only the argument's time part is stripped; ExecuteDay is compared as stored, so an
        ' argument with a time of day matches entries whose ExecuteDay is midnight of that day.
        Dim datExecuteWork As Date = datExecute.Date
        Dim wkList As New ArrayList()
        Dim objResult As ElectionData()

        For intIndex As Integer = 0 To mElection.Count - 1
            Dim isSelect As Boolean = True
            ' Date.MinValue means no date filter and NONE means no list-kind filter; when both
            ' filters are given, an entry must pass both.
            If datExecute <> Date.MinValue Then
                isSelect = (CType(mElection(intIndex), ElectionData).ExecuteDay = datExecuteWork)
            End If
            If isSelect AndAlso intListKind <> ElectionListKind.NONE Then
                isSelect = (CType(mElection(intIndex), ElectionData).ListCode = intListKind)
            End If
            If isSelect Then
                ' Indices are gathered first so the result array can be sized exactly before
                ' cloning.
                wkList.Add(intIndex)
            End If
        Next
        If wkList.Count > 0 Then
            ReDim objResult(wkList.Count - 1)
        Else
            ReDim objResult(-1)
        End If

        For intIndex As Integer = 0 To wkList.Count - 1
            ' DirectCast unboxes the stored index; the entries are returned as Clone results in
            ' loaded order.
            objResult(intIndex) = CType(mElection(DirectCast(wkList(intIndex), Integer)), ElectionData).Clone()
        Next

        wkList.Clear()
        Return objResult
    End Function


    '***************************************************************************
    '*  [機能]         選挙IDから選挙名称を取得する
    '***************************************************************************
    Public Function GetElectionName(ByRef intID As Integer) As String
        ' An unknown ID gives an empty string; a known ID returns the stored entry's general name.
        Dim idx As Integer = getElectionIndex(intID)

        If idx = Integer.MinValue Then
            Return String.Empty
        Else
            Return CType(mElection(idx), ElectionData).Name
        End If

    End Function

    '***************************************************************************
    '*  [機能]         選挙IDから選挙正式名称を取得する
    '***************************************************************************
    Public Function GetElectionOfficialName(ByRef intID As Integer) As String
        ' Same lookup as GetElectionName, returning the official name.
        Dim idx As Integer = getElectionIndex(intID)

        If idx = Integer.MinValue Then
            Return String.Empty
        Else
            Return CType(mElection(idx), ElectionData).OfficialName
        End If

    End Function

    '***************************************************************************
    '*  [機能]         選挙IDから選挙略称を取得する
    '***************************************************************************
    Public Function GetElectionShortName(ByRef intID As Integer) As String
        ' Same lookup as GetElectionName, returning the short name.
        Dim idx As Integer = getElectionIndex(intID)

        If idx = Integer.MinValue Then
            Return String.Empty
        Else
            Return CType(mElection(idx), ElectionData).ShortName
        End If

    End Function

    '***************************************************************************
    '*  [機能]         データを取得する
    '***************************************************************************
    Public Sub GetData(ByRef dbOperate As Database)

        ' Both checks run before any state is cleared, so a missing or unconnected database leaves
        ' the previously loaded list intact.
        If dbOperate Is Nothing Then
            Throw New ExceptionCommon("データベース接続用クラスが準備されていません。")
        End If
        If dbOperate.IsCreated() = False Then
            Throw New ExceptionCommon("データベース接続が行われていません。")
        End If


        ' The loaded state is reset first, so a reload replaces the list rather than appending to
        ' it.
        mElection.Clear()
        mOnlyExecuteDay = Date.MinValue
        mOnlyListKindCode = String.Empty

        Dim dat As DataTable = Nothing
        Dim datKind As DataTable = Nothing
        Dim datWork As DataTable = Nothing
        Dim datList As DataTable = Nothing
        Dim mex As MessageDialogErrorException = Nothing
        Dim strSQL As String
        Dim intIndex As Integer
        Dim data As ElectionData
        Dim blnInclude As Boolean

        Try

            ' This ORDER BY fixes the order that every getter returns and that Equals depends on.
            strSQL = "SELECT * FROM [選挙情報] ORDER BY [執行日]ASC,[ID]ASC,[選挙種別]ASC;"
            dat = dbOperate.GetDataTable(strSQL)


            ' The kind master's columns are renamed to the names read per election below.
            strSQL = "SELECT " & _
                    "[c_key]AS[選挙種別]," & _
                    "[c_wk]AS[選挙区分]," & _
                    "[c_swk]AS[名簿区分]," & _
                    "[c_data]AS[既定正式名]," & _
                    "[c_seki]AS[既定一般名]," & _
                    "[c_ad]AS[既定短縮名] " & _
                    "FROM [選挙種別マスタ] " & _
                    "ORDER BY [c_key]ASC;"
            datKind = dbOperate.GetDataTable(strSQL)


            strSQL = "SELECT [c_key]AS[選挙区分],[c_data]AS[選挙区分名] FROM [選挙区分マスタ] ORDER BY [c_key]ASC;"
            datWork = dbOperate.GetDataTable(strSQL)

            strSQL = "SELECT [c_key]AS[名簿区分],[c_data]AS[名簿区分名] FROM [名簿区分マスタ] ORDER BY [c_key]ASC;"
            datList = dbOperate.GetDataTable(strSQL)

            ' Each election row becomes one ElectionData, which is kept only if the system data
            ' check below passes.
            For intIndex = 0 To dat.Rows.Count - 1

                'データの取得
                data = New ElectionData()

                With data
                    .ID = getInteger(dat.Rows(intIndex).Item("ID"))

                    Try
                        ' If converting the kind value throws, the kind falls back to NONE.
                        .KindCode = CType(getInteger(dat.Rows(intIndex).Item("選挙種別")), ElectionKind)
                    Catch ex As Exception
                        .KindCode = ElectionKind.NONE
                    End Try

                    ' getDate gives Date.MinValue for null or unconvertible columns.
                    .ExecuteDay = getDate(dat.Rows(intIndex).Item("執行日"))
                    .OfficialName = getString(dat.Rows(intIndex).Item("選挙正式名称"))
                    .Name = getString(dat.Rows(intIndex).Item("選挙名称"))
                    .ShortName = getString(dat.Rows(intIndex).Item("選挙略称"))
                    .PublicDay = getDate(dat.Rows(intIndex).Item("公示告示日"))
                    .OverseasDeliverStart = getDate(dat.Rows(intIndex).Item("在外交付開始日"))
                    .DeliverStart = getDate(dat.Rows(intIndex).Item("交付開始日"))
                    .DeliverEnd = getDate(dat.Rows(intIndex).Item("交付終了日"))
                    .AcceptStart = getDate(dat.Rows(intIndex).Item("受理開始日"))
                    .VoteStart = getDate(dat.Rows(intIndex).Item("期日前開始日"))
                    .EntryDatum = getDate(dat.Rows(intIndex).Item("登録基準日"))

                    ' A null or unparsable age comes back from getInteger as Integer.MinValue,
                    ' which the check below replaces with DEFAULT_VOTING_AGE (20); any other
                    ' negative value is replaced too.
                    .VotingAge = getInteger((dat.Rows(intIndex).Item("執行日満年齢")))

                    If .VotingAge < 0 Then
                        .VotingAge = DEFAULT_VOTING_AGE
                    End If

                    ' The kind filter uses a two-digit, zero-padded code, so kind 1 gives
                    ' [選挙種別]='01'; the work-kind and list-kind filters below use the plain number
                    ' text instead.
                    strSQL = "[選挙種別]='" & AppGlobal.Format.ToStringNumber(CType(.KindCode, Integer), "00") & "'"

                    Dim wkRow() As DataRow = datKind.Select(strSQL)

                    ' Without a kind master row, none of the default names, work kind, list kind
                    ' or their names are set here.
                    If wkRow IsNot Nothing AndAlso wkRow.Length > 0 Then
                        Try
                            .WorkKindCode = CType(getInteger(wkRow(0).Item("選挙区分")), ElectionWorkKind)

                        Catch ex As Exception
                            .WorkKindCode = ElectionWorkKind.NONE
                        End Try
                        Try
                            .ListCode = CType(getInteger(wkRow(0).Item("名簿区分")), ElectionListKind)

                        Catch ex As Exception
                            .ListCode = ElectionListKind.NONE
                        End Try
                        .DefaultOfficialName = getString(wkRow(0).Item("既定正式名"))
                        .DefaultName = getString(wkRow(0).Item("既定一般名"))
                        .DefaultShortName = getString(wkRow(0).Item("既定短縮名"))
                        ' wkRow is reused: after this block it holds the list-master match, which
                        ' the OnlyListKindCode tracking below reads.
                        strSQL = "[選挙区分]='" & CType(.WorkKindCode, Integer).ToString() & "'"
                        wkRow = datWork.Select(strSQL)
                        If wkRow IsNot Nothing AndAlso wkRow.Length > 0 Then
                            .WorkKindName = getString(wkRow(0).Item("選挙区分名"))
                        End If
                        strSQL = "[名簿区分]='" & CType(.ListCode, Integer).ToString() & "'"
                        wkRow = datList.Select(strSQL)
                        If wkRow IsNot Nothing AndAlso wkRow.Length > 0 Then
                            .ListName = getString(wkRow(0).Item("名簿区分名"))
                        End If
                    End If
                    ' Which elections are kept depends on the system data setting. Each special
                    ' setting keeps only its matching list kind; any other setting keeps the 通常
                    ' and 国民投票 list kinds.
                    blnInclude = False

                    Select Case AppGlobal.System.SystemData

                        Case SystemDataKind.農業委員会

                            blnInclude = (.ListCode = ElectionListKind.農業委員会)

                        Case SystemDataKind.海区

                            blnInclude = (.ListCode = ElectionListKind.海区)

                        Case SystemDataKind.財産区

                            blnInclude = (.ListCode = ElectionListKind.財産区)

                        Case SystemDataKind.土地改良区

                            blnInclude = (.ListCode = ElectionListKind.土地改良区)

                        Case Else

                            blnInclude = (.ListCode = ElectionListKind.通常) Or _
                                         (.ListCode = ElectionListKind.国民投票)

                    End Select

                    If blnInclude = True Then

                        mElection.Add(data)

                    End If

                    If blnInclude = True Then

                        ' The first kept entry seeds the shared day. Any later kept entry with a
                        ' different day resets it to Date.MinValue, and that reset lasts for the
                        ' rest of the load.
                        If mElection.Count <= 1 Then
                            mOnlyExecuteDay = .ExecuteDay

                        ElseIf mOnlyExecuteDay <> Date.MinValue Then
                            If mOnlyExecuteDay <> .ExecuteDay Then
                                mOnlyExecuteDay = Date.MinValue
                            End If

                        End If

                    End If

                    If blnInclude = True Then

                        ' Reads the 名簿区分 key from the list-master row matched above; an entry with
                        ' no such row neither seeds nor clears the value.
                        If mElection.Count <= 1 Then

                            If wkRow IsNot Nothing AndAlso wkRow.Length > 0 Then
                                Me.mOnlyListKindCode = getString(wkRow(0).Item("名簿区分"))
                            End If

                        ElseIf mOnlyListKindCode.Length > 0 AndAlso wkRow IsNot Nothing AndAlso wkRow.Length > 0 Then
                            Dim str As String = getString(wkRow(0).Item("名簿区分"))
                            If Me.mOnlyListKindCode.Equals(str) = False Then
                                mOnlyListKindCode = String.Empty
                            End If

                        End If

                    End If


                End With

            Next intIndex

        Catch ex As MessageDialogErrorException
            ' A MessageDialogErrorException is kept as is; any other exception is turned into an
            ' ExceptionCommon built from its message and the exception itself.
            mex = ex
        Catch ex As Exception
            mex = New ExceptionCommon(ex.Message, ex)
        Finally
            ' All four tables are disposed whether or not loading failed.
            If dat IsNot Nothing Then
                dat.Dispose()
                dat = Nothing
            End If

            If datKind IsNot Nothing Then
                datKind.Dispose()
                datKind = Nothing
            End If

            If datWork IsNot Nothing Then
                datWork.Dispose()
                datWork = Nothing
            End If

            If datList IsNot Nothing Then
                datList.Dispose()
                datList = Nothing
            End If

        End Try
        ' On failure, the partly filled list and both tracking values are cleared before
        ' rethrowing, so a failed load leaves nothing half-loaded.
        If mex IsNot Nothing Then
            mElection.Clear()
            mOnlyExecuteDay = Date.MinValue
            mOnlyListKindCode = String.Empty
            Throw mex
        End If

    End Sub

    '***************************************************************************
    '*  [機能]         選挙IDから選挙IDのインデックスを取得する
    '***************************************************************************
    Private Function getElectionIndex(ByRef intID As Integer) As Integer
        ' This is a linear search; with duplicate IDs, the first entry in loaded order wins.
        Dim intIndex As Integer
        For intIndex = 0 To mElection.Count - 1
            If CType(mElection(intIndex), ElectionData).ID = intID Then
                Return intIndex
            End If
        Next
        ' Integer.MinValue is the not-found sentinel that every ID lookup checks.
        Return Integer.MinValue
    End Function

    '***************************************************************************
    '*  [機能]         データベース上の値を日付に変換する
    '***************************************************************************
    Private Function getDate(ByRef objValue As Object) As Date

        ' DBNull and failed casts both map to Date.MinValue, which the date filter and
        ' OnlyExecuteDay treat as no date.
        If IsDBNull(objValue) Then
            Return Date.MinValue
        End If

        Try
            Return CType(objValue, Date)
        Catch ex As Exception
            Return Date.MinValue
        End Try

    End Function

    '***************************************************************************
    '*  [機能]         データベース上の値を整数に変換する
    '***************************************************************************
    Private Function getInteger(ByRef objValue As Object) As Integer
        ' DBNull and parse failures both give Integer.MinValue. The value's text is parsed with
        ' AppGlobal.Format.TryParseInteger when Format exists, otherwise with Integer.TryParse.
        If IsDBNull(objValue) Then
            Return Integer.MinValue
        End If
        Dim intValue As Integer = Integer.MinValue
        If AppGlobal.Format Is Nothing Then
            If Integer.TryParse(objValue.ToString(), intValue) = False Then
                intValue = Integer.MinValue
            End If
        Else
            If AppGlobal.Format.TryParseInteger(objValue.ToString(), intValue) = False Then
                intValue = Integer.MinValue
            End If
        End If
        Return intValue
    End Function
    '***************************************************************************
    '*  [機能]         データベース上の値を文字列に変換する
    '***************************************************************************
    Private Function getString(ByRef objValue As Object) As String
        ' String values are returned as stored, untrimmed; any other value fails the DirectCast
        ' and is converted with ToString and trimmed.
        If IsDBNull(objValue) Then
            Return String.Empty
        End If
        Try
            Return DirectCast(objValue, String)
        Catch ex As Exception
            Return objValue.ToString().Trim()
        End Try
    End Function

End Class
