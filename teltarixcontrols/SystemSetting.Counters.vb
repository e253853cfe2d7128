' Reads and writes single settings kept as rows of a general key table, where each row is found by
' an ID string and an integer CodeI and holds its value in DataI, and sometimes in DataS. Each get
' method filters a DataTable that has already been loaded for one ID/CodeI pair. When a row
' matches, it converts the value into element 1 of a member array; when none matches, the member
' keeps its previous value. Each set method reverses this: it turns element 1 back into SQL
' literal text and passes an update limited to the same pair, plus an insert, to ExecuteSql along
' with the shared command array and retry count. Each get/set pair must agree on the encoding (1/0
' flags, bit flags 2 and 4, or a thousands-plus-place sum), or saving and reloading changes the
' setting.
Option Strict Off

Imports Microsoft.VisualBasic
Imports System.Data

Partial Public Class SystemSetting
    Inherits SettingBasis

    ' X[0]後未使用

    ' X[0]後未使用

    ' WKU20-100
    ' X[0]後未使用
    ' X[0]後未使用
    ' X[0]後未使用
    ' X[0]後未使用
    ' X[0]後未使用
    ' X[0]後未使用

    'PG追加 ZIP圧縮出力するかどうか
    ' X[0]後未使用

    'WKZ00-0
    ' X[0]後未使用
    ' X[0]後未使用
    ' X[0]後未使用
    ' X[0]後未使用
    ' X[0]後未使用
    ' X[0]後未使用
    ' X[0]後未使用
    ' X[0]後未使用
    ' X[0]後未使用

    ' X[0]後未使用
    ' X[0]後未使用
    ' X[0]後未使用

    ' X[0]後未使用

    Private Function setSendInstitutionBDay(ByRef strComputerName As String, ByRef dbCommand() As System.Data.Common.DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim strColumns() As String
        Dim blnResult As Boolean
        Dim strValues() As String
        ' The ID and CodeI in this WHERE text are also the first two values written, so the update
        ' targets the same row the insert would create.
        Dim strWhere As String = "[ID]='WKU10' AND [CodeI]=128"
        strColumns = New String() {"ID", "CodeI", "DataI"}
        ' IIf returns Object, which Option Strict Off lets into the String array; True becomes "1"
        ' and False becomes "0", the only two values this setter ever writes.
        strValues = New String() {"'WKU10'", "128", IIf(mSendInstitutionBDay(1), "1", "0")}
        ' ExecuteSql receives the update text, the insert text and Nothing, and its Boolean
        ' becomes this method's result, so a failed write is reported only through the return
        ' value.
        blnResult = Me.ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(strColumns, strValues, strWhere), GetSqlTextForInsertG(strColumns, strValues), Nothing)
        strColumns = Nothing
        strValues = Nothing
        Return blnResult
    End Function

    ''' <summary>
    ''' Any nonzero DataI reads as True here, so a stored 2 or -1 counts as enabled, while
    ''' setPrintCounter writes back only 1 or 0.
    ''' </summary>
    Private Sub getPrintCounter(ByRef tblGeneral As DataTable)
        ' If several rows match, only the first row returned by Select is used; the others are
        ' ignored.
        Dim rows() As DataRow = tblGeneral.Select("[ID]='WKU10' AND [CodeI]=129")
        ' With no matching row mPrintCounter(1) is left untouched, so whatever value it held
        ' before loading remains.
        If rows.Length > 0 Then
            mPrintCounter(1) = (Me.GetInteger(rows(0)("DataI")) <> 0)
        End If
        rows = Nothing
    End Sub

    Private Function setPrintCounter(ByRef strComputerName As String, ByRef dbCommand() As System.Data.Common.DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim strColumns() As String
        Dim blnResult As Boolean
        Dim strValues() As String
        Dim strWhere As String = "[ID]='WKU10' AND [CodeI]=129"
        strColumns = New String() {"ID", "CodeI", "DataI"}
        strValues = New String() {"'WKU10'", "129", IIf(mPrintCounter(1), "1", "0")}
        blnResult = Me.ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(strColumns, strValues, strWhere), GetSqlTextForInsertG(strColumns, strValues), Nothing)
        strColumns = Nothing
        strValues = Nothing
        Return blnResult
    End Function

    ''' <summary>
    ''' One DataI value carries two flags: bit 2 sets mSumVoterAddBefore(1) and bit 4 sets
    ''' mSumVoterAddAbsent(1), and all other bits are ignored. For example, 6 gives both True, 3
    ''' gives only Before (3 And 2 = 2, 3 And 4 = 0), and 1 gives both False.
    ''' </summary>
    Private Sub getSumVoterAdd(ByRef tblGeneral As DataTable)
        Dim rows() As DataRow = tblGeneral.Select("[ID]='WKU20' AND [CodeI]=100")
        If rows.Length > 0 Then
            Dim intValue As Integer
            ' Unlike most getters here, GetInteger receives 0 as a second argument in this call.
            intValue = Me.GetInteger(rows(0)("DataI"), 0)
            mSumVoterAddBefore(1) = ((intValue And 2) = 2)
            mSumVoterAddAbsent(1) = ((intValue And 4) = 4)
        End If
        rows = Nothing
    End Sub

    ''' <summary>
    ''' The stored value is rebuilt from zero using only bits 2 and 4, so any other bits the row
    ''' held before are dropped on save. Before only gives 2, Absent only gives 4, and both give 6.
    ''' </summary>
    Private Function setSumVoterAdd(ByRef strComputerName As String, ByRef dbCommand() As System.Data.Common.DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim strColumns() As String
        Dim blnResult As Boolean
        Dim intValue As Integer = 0
        If mSumVoterAddBefore(1) Then
            intValue = intValue Or 2
        End If
        If mSumVoterAddAbsent(1) Then
            intValue = intValue Or 4
        End If
        Dim strValues() As String
        Dim strWhere As String = "[ID]='WKU20' AND [CodeI]=100"
        strColumns = New String() {"ID", "CodeI", "DataI"}
        strValues = New String() {"'WKU20'", "100", intValue.ToString()}
        blnResult = Me.ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(strColumns, strValues, strWhere), GetSqlTextForInsertG(strColumns, strValues), Nothing)
        strColumns = Nothing
        strValues = Nothing
        Return blnResult
    End Function

    Private Sub getAcceptExecuteUseDefault(ByRef tblGeneral As DataTable)
        Dim rows() As DataRow = tblGeneral.Select("[ID]='WKU20' AND [CodeI]=101")
        If rows.Length > 0 Then
            ' Only a DataI of exactly 1 reads as True, so a stored 2 reads as False here, whereas
            ' getPrintCounter and getAcceptDateNoCheck accept any nonzero value.
            mAcceptExecuteUseDefault(1) = (Me.GetInteger(rows(0)("DataI")) = 1)
        End If
        rows = Nothing
    End Sub

    Private Function setAcceptExecuteUseDefault(ByRef strComputerName As String, ByRef dbCommand() As System.Data.Common.DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim strColumns() As String
        Dim blnResult As Boolean
        Dim strValues() As String
        Dim strWhere As String = "[ID]='WKU20' AND [CodeI]=101"
        strColumns = New String() {"ID", "CodeI", "DataI"}
        strValues = New String() {"'WKU20'", "101", IIf(mAcceptExecuteUseDefault(1), "1", "0")}
        blnResult = Me.ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(strColumns, strValues, strWhere), GetSqlTextForInsertG(strColumns, strValues), Nothing)
        strColumns = Nothing
        strValues = Nothing
        Return blnResult
    End Function

    Private Sub getAcceptDateNoCheck(ByRef tblGeneral As DataTable)
        Dim rows() As DataRow = tblGeneral.Select("[ID]='WKU20' AND [CodeI]=102")
        If rows.Length > 0 Then
            ' This flag uses the nonzero test, so any DataI other than 0 enables it.
            mAcceptDateNoCheck(1) = (Me.GetInteger(rows(0)("DataI")) <> 0)
        End If
        rows = Nothing
    End Sub

    Private Function setAcceptDateNoCheck(ByRef strComputerName As String, ByRef dbCommand() As System.Data.Common.DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim strColumns() As String
        Dim blnResult As Boolean
        Dim strValues() As String
        Dim strWhere As String = "[ID]='WKU20' AND [CodeI]=102"
        strColumns = New String() {"ID", "CodeI", "DataI"}
        strValues = New String() {"'WKU20'", "102", IIf(mAcceptDateNoCheck(1), "1", "0")}
        blnResult = Me.ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(strColumns, strValues, strWhere), GetSqlTextForInsertG(strColumns, strValues), Nothing)
        strColumns = Nothing
        strValues = Nothing
        Return blnResult
    End Function

    Private Sub getAcceptUseVoteSum(ByRef tblGeneral As DataTable)
        Dim rows() As DataRow = tblGeneral.Select("[ID]='WKU20' AND [CodeI]=103")
        If rows.Length > 0 Then
            ' Only exactly 1 enables this flag; 0 and every other number disable it.
            mAcceptUseVoteSum(1) = (Me.GetInteger(rows(0)("DataI")) = 1)
        End If
        rows = Nothing
    End Sub

    Private Function setAcceptUseVoteSum(ByRef strComputerName As String, ByRef dbCommand() As System.Data.Common.DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim strColumns() As String
        Dim blnResult As Boolean
        Dim strValues() As String
        Dim strWhere As String = "[ID]='WKU20' AND [CodeI]=103"
        strColumns = New String() {"ID", "CodeI", "DataI"}
        strValues = New String() {"'WKU20'", "103", IIf(mAcceptUseVoteSum(1), "1", "0")}
        blnResult = Me.ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(strColumns, strValues, strWhere), GetSqlTextForInsertG(strColumns, strValues), Nothing)
        strColumns = Nothing
        strValues = Nothing
        Return blnResult
    End Function

    Private Sub getVoteNumRate(ByRef tblGeneral As DataTable)
        Dim rows() As DataRow
        rows = tblGeneral.Select("[ID]='WKU20' AND [CodeI]=105")
        If rows.Length > 0 Then
            ' 0 selects 投票率; every other value, including negatives, selects 投票数.
            Select Case Me.GetInteger(rows(0)("DataI"))
                Case 0
                    mVoteNumRate(1) = VoteViewKind.投票率
                Case Else
                    mVoteNumRate(1) = VoteViewKind.投票数
            End Select
        End If
        rows = Nothing
    End Sub

    Private Function setVoteNumRate(ByRef strComputerName As String, ByRef dbCommand() As System.Data.Common.DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim strColumns() As String
        Dim blnResult As Boolean
        Dim strValues() As String
        Dim strWhere As String
        strWhere = "[ID]='WKU20' AND [CodeI]=105"
        strColumns = New String() {"ID", "CodeI", "DataI"}
        ' The enum's integer value is stored, so reloading gives 投票率 only if that integer is 0;
        ' any other integer comes back as 投票数.
        strValues = New String() {"'WKU20'", "105", CInt(mVoteNumRate(1)).ToString()}
        blnResult = Me.ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(strColumns, strValues, strWhere), GetSqlTextForInsertG(strColumns, strValues), Nothing)
        strColumns = Nothing
        strValues = Nothing
        Return blnResult
    End Function

    Private Sub getZipCompress(ByRef tblGeneral As DataTable)
        Dim rows() As DataRow = tblGeneral.Select("[ID]='WKU20' AND [CodeI]=106")
        If rows.Length > 0 Then
            ' Exactly 1 enables ZIP output; setZipCompress writes 1 or 0, so a round trip keeps
            ' the setting.
            mZipCompress(1) = (Me.GetInteger(rows(0)("DataI")) = 1)
        End If
        rows = Nothing
    End Sub

    Private Function setZipCompress(ByRef strComputerName As String, ByRef dbCommand() As System.Data.Common.DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim strColumns() As String
        Dim blnResult As Boolean
        Dim strValues() As String
        Dim strWhere As String = "[ID]='WKU20' AND [CodeI]=106"
        strColumns = New String() {"ID", "CodeI", "DataI"}
        strValues = New String() {"'WKU20'", "106", IIf(mZipCompress(1), "1", "0")}
        blnResult = Me.ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(strColumns, strValues, strWhere), GetSqlTextForInsertG(strColumns, strValues), Nothing)
        strColumns = Nothing
        strValues = Nothing
        Return blnResult
    End Function

    Private Sub getCustomCode(ByRef tblGeneral As DataTable)
        ' A single row holds two settings: the code text in DataS and its on/off flag in DataI.
        Dim rows() As DataRow = tblGeneral.Select("[ID]='WKZ00' AND [CodeI]=0")
        If rows.Length > 0 Then
            mCustomCode(1) = Me.GetString(rows(0)("DataS"))
            mCustomCodeUse(1) = (Me.GetInteger(rows(0)("DataI")) = 1)
        End If
        rows = Nothing
    End Sub

    Private Function setCustomCode(ByRef strComputerName As String, ByRef dbCommand() As System.Data.Common.DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim strColumns() As String
        Dim blnResult As Boolean
        Dim strValues() As String
        Dim strWhere As String = "[ID]='WKZ00' AND [CodeI]=0"
        strColumns = New String() {"ID", "CodeI", "DataS", "DataI"}
        ' GetSqlStringValue supplies the DataS literal, while the ID literal is written with its
        ' quotes inline, so both columns are updated together in one statement.
        strValues = New String() {"'WKZ00'", "0", GetSqlStringValue(mCustomCode(1)), IIf(mCustomCodeUse(1), "1", "0")}
        blnResult = Me.ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(strColumns, strValues, strWhere), GetSqlTextForInsertG(strColumns, strValues), Nothing)
        strColumns = Nothing
        strValues = Nothing
        Return blnResult
    End Function

    Private Sub getAcceptFamlyCodeUse(ByRef tblGeneral As DataTable)
        Dim rows() As DataRow = tblGeneral.Select("[ID]='WKZ00' AND [CodeI]=1")
        If rows.Length > 0 Then
            ' Same 1-only test as the other WKZ00 flag rows; 0 or any other number reads as False.
            mAcceptFamlyCodeUse(1) = (Me.GetInteger(rows(0)("DataI")) = 1)
        End If
        rows = Nothing
    End Sub

    Private Function setAcceptFamlyCodeUse(ByRef strComputerName As String, ByRef dbCommand() As System.Data.Common.DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim strColumns() As String
        Dim blnResult As Boolean
        Dim strValues() As String
        Dim strWhere As String = "[ID]='WKZ00' AND [CodeI]=1"
        strColumns = New String() {"ID", "CodeI", "DataI"}
        strValues = New String() {"'WKZ00'", "1", IIf(mAcceptFamlyCodeUse(1), "1", "0")}
        blnResult = Me.ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(strColumns, strValues, strWhere), GetSqlTextForInsertG(strColumns, strValues), Nothing)
        strColumns = Nothing
        strValues = Nothing
        Return blnResult
    End Function

    Private Sub getPluralWard(ByRef tblGeneral As DataTable)
        Dim rows() As DataRow = tblGeneral.Select("[ID]='WKZ00' AND [CodeI]=2")
        If rows.Length > 0 Then
            ' Reads WKZ00/2 the same way: only exactly 1 gives True.
            mPluralWard(1) = (Me.GetInteger(rows(0)("DataI")) = 1)
        End If
        rows = Nothing
    End Sub

    Private Function setPluralWard(ByRef strComputerName As String, ByRef dbCommand() As System.Data.Common.DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim strColumns() As String
        Dim blnResult As Boolean
        Dim strValues() As String
        Dim strWhere As String = "[ID]='WKZ00' AND [CodeI]=2"
        strColumns = New String() {"ID", "CodeI", "DataI"}
        strValues = New String() {"'WKZ00'", "2", IIf(mPluralWard(1), "1", "0")}
        blnResult = Me.ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(strColumns, strValues, strWhere), GetSqlTextForInsertG(strColumns, strValues), Nothing)
        strColumns = Nothing
        strValues = Nothing
        Return blnResult
    End Function

    Private Sub getErasedCanVote(ByRef tblGeneral As DataTable)
        Dim rows() As DataRow = tblGeneral.Select("[ID]='WKZ00' AND [CodeI]=3")
        If rows.Length > 0 Then
            ' Reads WKZ00/3 the same way: only exactly 1 gives True.
            mErasedCanVote(1) = (Me.GetInteger(rows(0)("DataI")) = 1)
        End If
        rows = Nothing
    End Sub

    Private Function setErasedCanVote(ByRef strComputerName As String, ByRef dbCommand() As System.Data.Common.DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim strColumns() As String
        Dim blnResult As Boolean
        Dim strValues() As String
        Dim strWhere As String = "[ID]='WKZ00' AND [CodeI]=3"
        strColumns = New String() {"ID", "CodeI", "DataI"}
        strValues = New String() {"'WKZ00'", "3", IIf(mErasedCanVote(1), "1", "0")}
        blnResult = Me.ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(strColumns, strValues, strWhere), GetSqlTextForInsertG(strColumns, strValues), Nothing)
        strColumns = Nothing
        strValues = Nothing
        Return blnResult
    End Function

    Private Sub getTransAddVoter(ByRef tblGeneral As DataTable)
        Dim rows() As DataRow = tblGeneral.Select("[ID]='WKZ00' AND [CodeI]=4")
        If rows.Length > 0 Then
            ' Reads WKZ00/4 the same way: only exactly 1 gives True.
            mTransAddVoter(1) = (Me.GetInteger(rows(0)("DataI")) = 1)
        End If
        rows = Nothing
    End Sub

    Private Function setTransAddVoter(ByRef strComputerName As String, ByRef dbCommand() As System.Data.Common.DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim strColumns() As String
        Dim blnResult As Boolean
        Dim strValues() As String
        Dim strWhere As String = "[ID]='WKZ00' AND [CodeI]=4"
        strColumns = New String() {"ID", "CodeI", "DataI"}
        strValues = New String() {"'WKZ00'", "4", IIf(mTransAddVoter(1), "1", "0")}
        blnResult = Me.ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(strColumns, strValues, strWhere), GetSqlTextForInsertG(strColumns, strValues), Nothing)
        strColumns = Nothing
        strValues = Nothing
        Return blnResult
    End Function

    ''' <summary>
    ''' Uses the same bit layout as getSumVoterAdd under WKZ00/5: bit 2 is Before and bit 4 is
    ''' Absent, so 4 gives Absent only.
    ''' </summary>
    Private Sub getCounterUse(ByRef tblGeneral As DataTable)
        Dim rows() As DataRow = tblGeneral.Select("[ID]='WKZ00' AND [CodeI]=5")
        If rows.Length > 0 Then
            Dim intValue As Integer
            intValue = Me.GetInteger(rows(0)("DataI"), 0)
            mCounterUseBefore(1) = ((intValue And 2) = 2)
            mCounterUseAbsent(1) = ((intValue And 4) = 4)
        End If
        rows = Nothing
    End Sub

    Private Function setCounterUse(ByRef strComputerName As String, ByRef dbCommand() As System.Data.Common.DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim strColumns() As String
        Dim blnResult As Boolean
        Dim intValue As Integer = 0
        ' As in setSumVoterAdd, the value is rebuilt from these two flags alone, so both False
        ' stores 0.
        If mCounterUseBefore(1) Then
            intValue = intValue Or 2
        End If
        If mCounterUseAbsent(1) Then
            intValue = intValue Or 4
        End If
        Dim strValues() As String
        Dim strWhere As String = "[ID]='WKZ00' AND [CodeI]=5"
        strColumns = New String() {"ID", "CodeI", "DataI"}
        strValues = New String() {"'WKZ00'", "5", intValue.ToString()}
        blnResult = Me.ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(strColumns, strValues, strWhere), GetSqlTextForInsertG(strColumns, strValues), Nothing)
        strColumns = Nothing
        strValues = Nothing
        Return blnResult
    End Function

    Private Sub getTransPrefAddVoter(ByRef tblGeneral As DataTable)
        Dim rows() As DataRow = tblGeneral.Select("[ID]='WKZ00' AND [CodeI]=6")
        If rows.Length > 0 Then
            ' 1 maps to ALWAYS_ADD and 2 to NONE; 0 and any other number fall through to
            ' VOTED_ADD.
            Select Case Me.GetInteger(rows(0)("DataI"))
                Case 1
                    mTransPrefAddVoter(1) = TransPrefAddVoterKind.ALWAYS_ADD
                Case 2
                    mTransPrefAddVoter(1) = TransPrefAddVoterKind.NONE
                Case Else
                    mTransPrefAddVoter(1) = TransPrefAddVoterKind.VOTED_ADD
            End Select
        End If
        rows = Nothing
    End Sub

    Private Function setTransPrefAddVoter(ByRef strComputerName As String, ByRef dbCommand() As System.Data.Common.DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim strColumns() As String
        Dim blnResult As Boolean
        Dim strValues() As String
        Dim strWhere As String = "[ID]='WKZ00' AND [CodeI]=6"
        strColumns = New String() {"ID", "CodeI", "DataI"}
        ' The enum's integer is stored, so a member whose integer is neither 1 nor 2 is read back
        ' as VOTED_ADD.
        strValues = New String() {"'WKZ00'", "6", CInt(mTransPrefAddVoter(1)).ToString()}
        blnResult = Me.ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(strColumns, strValues, strWhere), GetSqlTextForInsertG(strColumns, strValues), Nothing)
        strColumns = Nothing
        strValues = Nothing
        Return blnResult
    End Function

    Private Sub getAcceptExecuteDay(ByRef tblGeneral As DataTable)
        Dim rows() As DataRow = tblGeneral.Select("[ID]='WKZ00' AND [CodeI]=7")
        If rows.Length > 0 Then
            Dim intValue, intPlace As Integer
            ' DataS goes through GetString twice, and the outer call also receives the current
            ' text as its second argument.
            mAcceptTextExecuteDay(1) = Me.GetString(Me.GetString(rows(0)("DataS")), mAcceptTextExecuteDay(1))
            ' The text "0" is treated as no text, matching setAcceptExecuteDay, which writes '0'
            ' when the text is empty.
            If mAcceptTextExecuteDay(1) IsNot Nothing AndAlso mAcceptTextExecuteDay(1).Equals("0") Then
                mAcceptTextExecuteDay(1) = Nothing
            End If
            ' DataI is decoded only when text is present. The thousands part selects the kind and
            ' the remainder gives the place. For example, 2015 gives JP with place 15, 1003 gives
            ' GG with place 3, and 0 to 999 give NONE with place 0.
            If mAcceptTextExecuteDay(1) IsNot Nothing Then
                intValue = Me.GetInteger(rows(0)("DataI"))
                intPlace = intValue Mod 1000
                ' Integer division truncates, so a value from 3000 upward, or -1000 and below,
                ' matches no case and leaves kind and place as they were; -500 falls into Case 0.
                Select Case (intValue \ 1000) * 1000
                    Case 1000
                        mAcceptExecuteDay(1) = AcceptExecuteDayKind.GG
                        mAcceptPlaceExecuteDay(1) = intPlace
                    Case 2000
                        mAcceptExecuteDay(1) = AcceptExecuteDayKind.JP
                        mAcceptPlaceExecuteDay(1) = intPlace
                    Case 0
                        mAcceptExecuteDay(1) = AcceptExecuteDayKind.NONE
                        mAcceptPlaceExecuteDay(1) = 0
                End Select
            Else
                ' Without text, the kind is reset to NONE and the place to 0, whatever DataI
                ' holds.
                mAcceptExecuteDay(1) = AcceptExecuteDayKind.NONE
                mAcceptPlaceExecuteDay(1) = 0
            End If
        End If
        rows = Nothing
    End Sub

    Private Function setAcceptExecuteDay(ByRef strComputerName As String, ByRef dbCommand() As System.Data.Common.DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim strColumns() As String
        Dim blnResult As Boolean
        Dim strValues() As String
        Dim strWhere As String = "[ID]='WKZ00' AND [CodeI]=7"
        strColumns = New String() {"ID", "CodeI", "DataI", "DataS"}
        ' The kind's integer and the place are summed into DataI. For example, an integer of 2000
        ' plus place 15 stores 2015. getAcceptExecuteDay rebuilds the same kind only if GG, JP and
        ' NONE have the integers 1000, 2000 and 0, and the place stays between 0 and 999.
        strValues = New String() {"'WKZ00'", "7", (CInt(mAcceptExecuteDay(1)) + mAcceptPlaceExecuteDay(1)).ToString(), "'0'"}
        ' Empty or Nothing text keeps the '0' default. On reload, that reads back as no text, so
        ' the stored kind and place are then ignored and become NONE and 0.
        If Not String.IsNullOrEmpty(mAcceptTextExecuteDay(1)) Then
            strValues(strValues.Length - 1) = GetSqlStringValue(mAcceptTextExecuteDay(1))
        End If
        blnResult = Me.ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(strColumns, strValues, strWhere), GetSqlTextForInsertG(strColumns, strValues), Nothing)
        strColumns = Nothing
        strValues = Nothing
        Return blnResult
    End Function

    Private Sub getLoginPasswordOmit(ByRef tblGeneral As DataTable)
        ' WKZn0 is concatenated into the filter with no quotes added here, so its text must
        ' already form a valid filter value for the ID column.
        Dim rows() As DataRow = tblGeneral.Select("[ID]=" & WKZn0 & " AND [CodeI]=0")
        If rows.Length > 0 Then
            ' Only exactly 1 enables this setting; a missing row leaves mLoginPasswordOmit(1)
            ' unchanged.
            mLoginPasswordOmit(1) = (Me.GetInteger(rows(0)("DataI")) = 1)
        End If
        rows = Nothing
    End Sub
End Class
