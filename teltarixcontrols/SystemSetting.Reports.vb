' Keeps setting values in step with rows of a general settings table, where each row is found by
' an ID group (WKZn0, 'WKZ10', 'WKZ20' or 'PLY00') and a CodeI number. Each get method gets a
' DataTable that is already loaded, filters it for one row and copies its DataI or DataS value
' into slot 1 of a member array. Each set method does the reverse: it reads slot 1, builds
' matching column-name and value arrays, and passes the SQL text to ExecuteSql together with the
' caller's command array and retry count. A get/set pair must use the same ID, CodeI, column and
' encoding, or a saved value will not read back.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports System.Data.Common

Partial Public Class SystemSetting
    Inherits SettingBasis
    '各種設定項目------------------------------------------------------------------------------
    'WKZ00 システム環境設定
    'WKZ10 選挙人登録事務環境設定
    'WKZ20 投票事務環境設定
    'PLY00 ポーリング設定

    '■■■システム環境設定(WKZ00)■■■

    'WKZ10

    '■■■投票事務環境設定■■■
    'WKZ20

#Region "Select/Update/Insert"

#Region "Select"

    ''' <summary>
    ''' Copies the DataS text of the row with ID WKZn0 and CodeI 1, converted by GetString, into
    ''' mErrorLogDirPath(1). When no row matches, slot 1 keeps the value it had before, so any
    ''' default must be set before this runs.
    ''' </summary>
    Private Sub getErrorLogDirPath(ByRef tblGeneral As DataTable)

        Dim dr() As DataRow

        ' WKZn0 is put into the filter unchanged, and the same value is written as the ID item in
        ' the set methods, so it must already be in the form both accept, like the quoted 'WKZ10'
        ' literal used further down.
        dr = tblGeneral.Select("[ID]=" & WKZn0 & " AND [CodeI]=1")
        If dr.Length > 0 Then
            ' Only the first row returned is read, so any further rows with the same ID and CodeI
            ' are ignored.
            mErrorLogDirPath(1) = GetString(dr(0)("DataS"))
        End If
        ' Erase only sets the local array to Nothing; tblGeneral and its rows are unchanged.
        Erase dr

    End Sub

    ''' <summary>
    ''' Turns DataI of WKZn0/CodeI 2 into a Boolean. Only 1 gives True; 0, 2 or -1 all give False,
    ''' and setAcceptReissueAndVote writes back "1" or "0".
    ''' </summary>
    Private Sub getAcceptReissueAndVote(ByRef tblGeneral As DataTable)

        Dim dr() As DataRow

        dr = tblGeneral.Select("[ID]=" & WKZn0 & " AND [CodeI]=2")
        If dr.Length > 0 Then
            mAcceptReissueAndVote(1) = (GetInteger(dr(0)("DataI")) = 1)
        End If
        Erase dr

    End Sub

    ''' <summary>
    ''' Same Boolean rule as the reader above, applied to WKZn0/CodeI 3.
    ''' </summary>
    Private Sub getAcceptAbsentDifferentAttr(ByRef tblGeneral As DataTable)

        Dim dr() As DataRow

        dr = tblGeneral.Select("[ID]=" & WKZn0 & " AND [CodeI]=3")
        If dr.Length > 0 Then
            mAcceptAbsentDifferentAttr(1) = (GetInteger(dr(0)("DataI")) = 1)
        End If
        Erase dr

    End Sub

    ''' <summary>
    ''' Maps DataI 0 to 3 onto SystemNameKindKind members. Any other number, such as 7, matches no
    ''' Case and leaves mSystemNameKind(1) as it was, whereas getRateShow falls back to NONE.
    ''' </summary>
    Private Sub getSystemNameKind(ByRef tblGeneral As DataTable)

        Dim dr() As DataRow

        dr = tblGeneral.Select("[ID]=" & WKZn0 & " AND [CodeI]=4")
        If dr.Length > 0 Then
            Select Case GetInteger(dr(0)("DataI"))
                Case 0
                    mSystemNameKind(1) = SystemNameKindKind.COMPUTER
                Case 1
                    mSystemNameKind(1) = SystemNameKindKind.LOGONUSER
                Case 2
                    mSystemNameKind(1) = SystemNameKindKind.LOGONDOMAIN
                Case 3
                    mSystemNameKind(1) = SystemNameKindKind.SYSTEMID
            End Select
        End If
        Erase dr

    End Sub

#Region "WKZ10"

    ''' <summary>
    ''' The WKZ10 readers put the ID in the filter as the quoted literal 'WKZ10'. This one reads
    ''' CodeI 100 as a Boolean that is True only for DataI 1.
    ''' </summary>
    Private Sub getDisregardAfterExecution(ByRef tblGeneral As DataTable)

        Dim dr() As DataRow

        dr = tblGeneral.Select("[ID]='WKZ10' AND [CodeI]=100")
        If dr.Length > 0 Then
            mDisregardAfterExecution(1) = (GetInteger(dr(0)("DataI")) = 1)
        End If
        Erase dr

    End Sub

    ''' <summary>
    ''' Stores DataI of CodeI 101 as a plain integer with no range check, so a stored -2 arrives as
    ''' -2, unlike the clamp in getReactivationCount.
    ''' </summary>
    Private Sub getSubtractCountRetuen(ByRef tblGeneral As DataTable)

        Dim dr() As DataRow

        dr = tblGeneral.Select("[ID]='WKZ10' AND [CodeI]=101")
        If dr.Length > 0 Then
            mSubtractCountRetuen(1) = GetInteger(dr(0)("DataI"))
        End If
        Erase dr

    End Sub

    ''' <summary>
    ''' CodeI 201 is kept as an integer, not a Boolean, so values such as 2 survive, and
    ''' setUseAnotherPaperRptVote writes it back with ToString rather than as 1/0.
    ''' </summary>
    Private Sub getUseAnotherPaperRptVote(ByRef tblGeneral As DataTable)
        '101117 005
        Dim dr() As DataRow

        dr = tblGeneral.Select("[ID]='WKZ10' AND [CodeI]=201")
        If dr.Length > 0 Then
            mUseAnotherPaperRptVote(1) = GetInteger(dr(0)("DataI"))
        End If
        Erase dr

    End Sub
    ''' <summary>
    ''' Boolean from WKZ10/CodeI 211; only DataI 1 gives True.
    ''' </summary>
    Private Sub getUseReportReasonTotal(ByRef tblGeneral As DataTable)

        Dim dr() As DataRow

        dr = tblGeneral.Select("[ID]='WKZ10' AND [CodeI]=211")
        If dr.Length > 0 Then
            mUseReportReasonTotal(1) = (GetInteger(dr(0)("DataI")) = 1)
        End If
        Erase dr

    End Sub

    ''' <summary>
    ''' Boolean from WKZ10/CodeI 213; only DataI 1 gives True.
    ''' </summary>
    Private Sub getUseQualifiedRptVote(ByRef tblGeneral As DataTable)

        Dim dr() As DataRow

        dr = tblGeneral.Select("[ID]='WKZ10' AND [CodeI]=213")
        If dr.Length > 0 Then
            mUseQualifiedRptVote(1) = (GetInteger(dr(0)("DataI")) = 1)
        End If
        Erase dr

    End Sub

    ''' <summary>
    ''' Boolean from WKZ10/CodeI 214; only DataI 1 gives True.
    ''' </summary>
    Private Sub getBeforeShiftAbsence(ByRef tblGeneral As DataTable)

        Dim dr() As DataRow

        dr = tblGeneral.Select("[ID]='WKZ10' AND [CodeI]=214")
        If dr.Length > 0 Then
            mBeforeShiftAbsence(1) = (GetInteger(dr(0)("DataI")) = 1)
        End If
        Erase dr

    End Sub


#End Region

#End Region

    ''' <summary>
    ''' Maps WKZ20/CodeI 100 DataI 1 to INDIVIDUAL and 2 to EXCLUSION; 0, 9 or any other number
    ''' gives NONE. So once the row exists, mRateShow(1) is always overwritten.
    ''' </summary>
    Private Sub getRateShow(ByRef tblGeneral As DataTable)

        Dim dr() As DataRow

        dr = tblGeneral.Select("[ID]='WKZ20' AND [CodeI]=100")
        If dr.Length > 0 Then

            Select Case GetInteger(dr(0)("DataI"))
                Case 1
                    mRateShow(1) = RateShowKind.INDIVIDUAL
                Case 2
                    mRateShow(1) = RateShowKind.EXCLUSION
                Case Else
                    mRateShow(1) = RateShowKind.NONE
            End Select

        End If
        Erase dr

    End Sub

    ''' <summary>
    ''' Reads two columns from the same WKZ20/CodeI 101 row: the text into mReplaceRetuenText(1) and
    ''' the flag (True only for DataI 1) into mReplaceRetuen(1). setReplaceRetuen writes both back
    ''' in one statement.
    ''' </summary>
    Private Sub getReplaceRetuen(ByRef tblGeneral As DataTable)

        Dim dr() As DataRow

        dr = tblGeneral.Select("[ID]='WKZ20' AND [CodeI]=101")
        If dr.Length > 0 Then
            ' The current text is passed to GetString as its second argument.
            mReplaceRetuenText(1) = GetString(dr(0)("DataS"), mReplaceRetuenText(1))
            mReplaceRetuen(1) = (GetInteger(dr(0)("DataI")) = 1)
        End If
        Erase dr

    End Sub


    ''' <summary>
    ''' Reads WKZ20/CodeI 102 as an integer and raises negatives to 0. For example, DataI -3 becomes
    ''' 0 and 5 stays 5.
    ''' </summary>
    Private Sub getReactivationCount(ByRef tblGeneral As DataTable)

        Dim dr() As DataRow

        dr = tblGeneral.Select("[ID]='WKZ20' AND [CodeI]=102")
        If dr.Length > 0 Then
            mReactivationCount(1) = GetInteger(dr(0)("DataI"))

            ' The clamped value is what setReactivationCount later writes, so a negative stored
            ' value is replaced by 0 on the next save.
            If mReactivationCount(1) < 0 Then
                mReactivationCount(1) = 0
            End If
        End If
        Erase dr

    End Sub

    ''' <summary>
    ''' Boolean from WKZ20/CodeI 201; only DataI 1 gives True.
    ''' </summary>
    Private Sub getUseReportTempVote(ByRef tblGeneral As DataTable)

        Dim dr() As DataRow

        dr = tblGeneral.Select("[ID]='WKZ20' AND [CodeI]=201")
        If dr.Length > 0 Then
            mUseReportTempVote(1) = (GetInteger(dr(0)("DataI")) = 1)
        End If
        Erase dr

    End Sub
    ''' <summary>
    ''' Boolean from WKZ20/CodeI 202; only DataI 1 gives True.
    ''' </summary>
    Private Sub getUseReportRevised(ByRef tblGeneral As DataTable)

        Dim dr() As DataRow

        dr = tblGeneral.Select("[ID]='WKZ20' AND [CodeI]=202")
        If dr.Length > 0 Then
            mUseReportRevised(1) = (GetInteger(dr(0)("DataI")) = 1)
        End If
        Erase dr

    End Sub

    ''' <summary>
    ''' Reads the DataS text of PLY00/CodeI 110. No set method in this part writes this row.
    ''' </summary>
    Private Sub getBarLabelRptName(ByRef tblGeneral As DataTable)

        Dim dr() As DataRow

        dr = tblGeneral.Select("[ID]='PLY00' AND [CodeI]=110")
        If dr.Length > 0 Then
            mBarLabelRptName(1) = GetString(dr(0)("DataS"))
        End If
        Erase dr

    End Sub

#End Region


#Region "Update"

    ''' <summary>
    ''' Every set method follows this pattern. strItemName(i) and strItemData(i) form one
    ''' column/value pair, and each value is already SQL literal text. The Boolean result comes
    ''' straight from ExecuteSql.
    ''' </summary>
    Private Function setLoginPasswordOmit(ByRef strComputerName As String, _
                                    ByRef dbCommand() As DbCommand, _
                                    ByRef intRetryCount As Integer) As Boolean

        Dim strWhere As String
        Dim strItemName() As String
        Dim strItemData() As String

        ' The CodeI in strWhere must equal strItemData(1); otherwise the update and insert texts
        ' would refer to different rows.
        strWhere = "[ID]=" & WKZn0 & " AND [CodeI]=0"
        ReDim strItemName(2)
        strItemName(0) = "ID"
        strItemName(1) = "CodeI"
        strItemName(2) = "DataI"
        ReDim strItemData(2)
        strItemData(0) = WKZn0
        strItemData(1) = "0"
        ' IIf returns Object. Option Strict Off lets it be stored in the String array without a
        ' cast.
        strItemData(2) = IIf(mLoginPasswordOmit(1), "1", "0")

        ' Passes the GetSqlTextForUpdateG text, built from the pairs plus strWhere, and the
        ' GetSqlTextForInsertG text, built from the same pairs without a where clause. dbCommand
        ' and intRetryCount are passed on by reference, so changes ExecuteSql makes to them reach
        ' the caller.
        setLoginPasswordOmit = ExecuteSql(dbCommand, intRetryCount, _
                                         GetSqlTextForUpdateG(strItemName, strItemData, strWhere), _
                                         GetSqlTextForInsertG(strItemName, strItemData), _
                                         Nothing)
        Erase strItemName
        Erase strItemData
    End Function

    ''' <summary>
    ''' Writes the error-log path into DataS of WKZn0/CodeI 1, the row that getErrorLogDirPath
    ''' reads.
    ''' </summary>
    Private Function setErrorLogDirPath(ByRef strComputerName As String, _
                                    ByRef dbCommand() As DbCommand, _
                                    ByRef intRetryCount As Integer) As Boolean

        Dim strWhere As String
        Dim strItemName() As String
        Dim strItemData() As String

        strWhere = "[ID]=" & WKZn0 & " AND [CodeI]=1"
        ReDim strItemName(2)
        strItemName(0) = "ID"
        strItemName(1) = "CodeI"
        strItemName(2) = "DataS"
        ReDim strItemData(2)
        strItemData(0) = WKZn0
        strItemData(1) = "1"
        ' The text value goes through GetSqlStringValue, while numeric items elsewhere are written
        ' bare, because the value array is SQL text, not parameters.
        strItemData(2) = GetSqlStringValue(mErrorLogDirPath(1))

        setErrorLogDirPath = ExecuteSql(dbCommand, intRetryCount, _
                                         GetSqlTextForUpdateG(strItemName, strItemData, strWhere), _
                                         GetSqlTextForInsertG(strItemName, strItemData), _
                                         Nothing)
        Erase strItemName
        Erase strItemData

    End Function

    ''' <summary>
    ''' Saves mAcceptReissueAndVote(1) as "1" or "0" in WKZn0/CodeI 2, the form
    ''' getAcceptReissueAndVote reads as True/False.
    ''' </summary>
    Private Function setAcceptReissueAndVote(ByRef strComputerName As String, _
                                    ByRef dbCommand() As DbCommand, _
                                    ByRef intRetryCount As Integer) As Boolean

        Dim strWhere As String
        Dim strItemName() As String
        Dim strItemData() As String

        strWhere = "[ID]=" & WKZn0 & " AND [CodeI]=2"
        ReDim strItemName(2)
        strItemName(0) = "ID"
        strItemName(1) = "CodeI"
        strItemName(2) = "DataI"
        ReDim strItemData(2)
        strItemData(0) = WKZn0
        strItemData(1) = "2"
        strItemData(2) = IIf(mAcceptReissueAndVote(1), "1", "0")

        setAcceptReissueAndVote = ExecuteSql(dbCommand, intRetryCount, _
                                             GetSqlTextForUpdateG(strItemName, strItemData, strWhere), _
                                             GetSqlTextForInsertG(strItemName, strItemData), _
                                             Nothing)
        Erase strItemName
        Erase strItemData

    End Function

    ''' <summary>
    ''' Saves mAcceptAbsentDifferentAttr(1) as "1" or "0" in WKZn0/CodeI 3.
    ''' </summary>
    Private Function setAcceptAbsentDifferentAttr(ByRef strComputerName As String, _
                                    ByRef dbCommand() As DbCommand, _
                                    ByRef intRetryCount As Integer) As Boolean

        Dim strWhere As String
        Dim strItemName() As String
        Dim strItemData() As String

        strWhere = "[ID]=" & WKZn0 & " AND [CodeI]=3"
        ReDim strItemName(2)
        strItemName(0) = "ID"
        strItemName(1) = "CodeI"
        strItemName(2) = "DataI"
        ReDim strItemData(2)
        strItemData(0) = WKZn0
        strItemData(1) = "3"
        strItemData(2) = IIf(mAcceptAbsentDifferentAttr(1), "1", "0")

        setAcceptAbsentDifferentAttr = ExecuteSql(dbCommand, intRetryCount, _
                                                  GetSqlTextForUpdateG(strItemName, strItemData, strWhere), _
                                                  GetSqlTextForInsertG(strItemName, strItemData), _
                                                  Nothing)
        Erase strItemName
        Erase strItemData

    End Function

    ''' <summary>
    ''' Writes the enum's underlying number. It reads back as the same member only if
    ''' SystemNameKindKind's values are the 0 to 3 that getSystemNameKind maps.
    ''' </summary>
    Private Function setSystemNameKind(ByRef strComputerName As String, _
                                       ByRef dbCommand() As DbCommand, _
                                       ByRef intRetryCount As Integer) As Boolean

        Dim strWhere As String
        Dim strItemName() As String
        Dim strItemData() As String

        strWhere = "[ID]=" & WKZn0 & " AND [CodeI]=4"
        ReDim strItemName(2)
        strItemName(0) = "ID"
        strItemName(1) = "CodeI"
        strItemName(2) = "DataI"
        ReDim strItemData(2)
        strItemData(0) = WKZn0
        strItemData(1) = "4"
        strItemData(2) = CInt(mSystemNameKind(1)).ToString

        setSystemNameKind = ExecuteSql(dbCommand, intRetryCount, _
                                       GetSqlTextForUpdateG(strItemName, strItemData, strWhere), _
                                       GetSqlTextForInsertG(strItemName, strItemData), _
                                       Nothing)
        Erase strItemName
        Erase strItemData

    End Function


#Region "WKZ10"

    ''' <summary>
    ''' The WKZ10 writers put the quote marks inside the ID value itself ("'WKZ10'"), since the item
    ''' data is placed into SQL text unchanged.
    ''' </summary>
    Private Function setDisregardAfterExecution(ByRef strComputerName As String, _
                                    ByRef dbCommand() As DbCommand, _
                                    ByRef intRetryCount As Integer) As Boolean

        Dim strWhere As String
        Dim strItemName() As String
        Dim strItemData() As String

        strWhere = "[ID]='WKZ10' AND [CodeI]=100"
        ReDim strItemName(2)
        strItemName(0) = "ID"
        strItemName(1) = "CodeI"
        strItemName(2) = "DataI"
        ReDim strItemData(2)
        strItemData(0) = "'WKZ10'"
        strItemData(1) = "100"
        strItemData(2) = IIf(mDisregardAfterExecution(1), "1", "0")

        setDisregardAfterExecution = ExecuteSql(dbCommand, intRetryCount, _
                                         GetSqlTextForUpdateG(strItemName, strItemData, strWhere), _
                                         GetSqlTextForInsertG(strItemName, strItemData), _
                                         Nothing)
        Erase strItemName
        Erase strItemData

    End Function

    ''' <summary>
    ''' Writes the integer with ToString, so -2 is stored as "-2"; nothing here limits the range.
    ''' </summary>
    Private Function setSubtractCountRetuen(ByRef strComputerName As String, _
                                ByRef dbCommand() As DbCommand, _
                                ByRef intRetryCount As Integer) As Boolean

        Dim strWhere As String
        Dim strItemName() As String
        Dim strItemData() As String

        strWhere = "[ID]='WKZ10' AND [CodeI]=101"
        ReDim strItemName(2)
        strItemName(0) = "ID"
        strItemName(1) = "CodeI"
        strItemName(2) = "DataI"
        ReDim strItemData(2)
        strItemData(0) = "'WKZ10'"
        strItemData(1) = "101"
        strItemData(2) = mSubtractCountRetuen(1).ToString

        setSubtractCountRetuen = ExecuteSql(dbCommand, intRetryCount, _
                                         GetSqlTextForUpdateG(strItemName, strItemData, strWhere), _
                                         GetSqlTextForInsertG(strItemName, strItemData), _
                                         Nothing)
        Erase strItemName
        Erase strItemData

    End Function
    ''' <summary>
    ''' Writes the integer unchanged, matching getUseAnotherPaperRptVote, which reads it without
    ''' turning it into a Boolean.
    ''' </summary>
    Private Function setUseAnotherPaperRptVote(ByRef strComputerName As String, _
                                ByRef dbCommand() As DbCommand, _
                                ByRef intRetryCount As Integer) As Boolean
        '101117 005
        Dim strWhere As String
        Dim strItemName() As String
        Dim strItemData() As String

        strWhere = "[ID]='WKZ10' AND [CodeI]=201"
        ReDim strItemName(2)
        strItemName(0) = "ID"
        strItemName(1) = "CodeI"
        strItemName(2) = "DataI"
        ReDim strItemData(2)
        strItemData(0) = "'WKZ10'"
        strItemData(1) = "201"
        strItemData(2) = mUseAnotherPaperRptVote(1).ToString
        setUseAnotherPaperRptVote = ExecuteSql(dbCommand, intRetryCount, _
                                         GetSqlTextForUpdateG(strItemName, strItemData, strWhere), _
                                         GetSqlTextForInsertG(strItemName, strItemData), _
                                         Nothing)
        Erase strItemName
        Erase strItemData

    End Function
    ''' <summary>
    ''' Saves the WKZ10/CodeI 211 flag as "1" or "0".
    ''' </summary>
    Private Function setUseReportReasonTotal(ByRef strComputerName As String, _
                                ByRef dbCommand() As DbCommand, _
                                ByRef intRetryCount As Integer) As Boolean

        Dim strWhere As String
        Dim strItemName() As String
        Dim strItemData() As String

        strWhere = "[ID]='WKZ10' AND [CodeI]=211"
        ReDim strItemName(2)
        strItemName(0) = "ID"
        strItemName(1) = "CodeI"
        strItemName(2) = "DataI"
        ReDim strItemData(2)
        strItemData(0) = "'WKZ10'"
        strItemData(1) = "211"
        strItemData(2) = IIf(mUseReportReasonTotal(1), "1", "0")

        setUseReportReasonTotal = ExecuteSql(dbCommand, intRetryCount, _
                                             GetSqlTextForUpdateG(strItemName, strItemData, strWhere), _
                                             GetSqlTextForInsertG(strItemName, strItemData), _
                                             Nothing)
        Erase strItemName
        Erase strItemData

    End Function

    ''' <summary>
    ''' Saves the WKZ10/CodeI 213 flag as "1" or "0".
    ''' </summary>
    Private Function setUseQualifiedRptVote(ByRef strComputerName As String, _
                                    ByRef dbCommand() As DbCommand, _
                                    ByRef intRetryCount As Integer) As Boolean

        Dim strWhere As String
        Dim strItemName() As String
        Dim strItemData() As String

        strWhere = "[ID]='WKZ10' AND [CodeI]=213"
        ReDim strItemName(2)
        strItemName(0) = "ID"
        strItemName(1) = "CodeI"
        strItemName(2) = "DataI"
        ReDim strItemData(2)
        strItemData(0) = "'WKZ10'"
        strItemData(1) = "213"
        strItemData(2) = IIf(mUseQualifiedRptVote(1), "1", "0")

        setUseQualifiedRptVote = ExecuteSql(dbCommand, intRetryCount, _
                                            GetSqlTextForUpdateG(strItemName, strItemData, strWhere), _
                                            GetSqlTextForInsertG(strItemName, strItemData), _
                                            Nothing)
        Erase strItemName
        Erase strItemData

    End Function

    ''' <summary>
    ''' Saves the WKZ10/CodeI 214 flag as "1" or "0".
    ''' </summary>
    Private Function setBeforeShiftAbsence(ByRef strComputerName As String, _
                                    ByRef dbCommand() As DbCommand, _
                                    ByRef intRetryCount As Integer) As Boolean

        Dim strWhere As String
        Dim strItemName() As String
        Dim strItemData() As String

        strWhere = "[ID]='WKZ10' AND [CodeI]=214"
        ReDim strItemName(2)
        strItemName(0) = "ID"
        strItemName(1) = "CodeI"
        strItemName(2) = "DataI"
        ReDim strItemData(2)
        strItemData(0) = "'WKZ10'"
        strItemData(1) = "214"
        strItemData(2) = IIf(mBeforeShiftAbsence(1), "1", "0")

        setBeforeShiftAbsence = ExecuteSql(dbCommand, intRetryCount, _
                                         GetSqlTextForUpdateG(strItemName, strItemData, strWhere), _
                                         GetSqlTextForInsertG(strItemName, strItemData), _
                                         Nothing)
        Erase strItemName
        Erase strItemData
    End Function

#End Region

    ''' <summary>
    ''' Stores the RateShowKind's underlying number. On reload, only 1 and 2 come back as INDIVIDUAL
    ''' and EXCLUSION; every other number becomes NONE.
    ''' </summary>
    Private Function setRateShow(ByRef strComputerName As String, _
                            ByRef dbCommand() As DbCommand, _
                            ByRef intRetryCount As Integer) As Boolean

        Dim strWhere As String
        Dim strItemName() As String
        Dim strItemData() As String

        strWhere = "[ID]='WKZ20' AND [CodeI]=100"
        ReDim strItemName(2)
        strItemName(0) = "ID"
        strItemName(1) = "CodeI"
        strItemName(2) = "DataI"
        ReDim strItemData(2)
        strItemData(0) = "'WKZ20'"
        strItemData(1) = "100"
        strItemData(2) = CInt(mRateShow(1)).ToString

        setRateShow = ExecuteSql(dbCommand, intRetryCount, _
                                 GetSqlTextForUpdateG(strItemName, strItemData, strWhere), _
                                 GetSqlTextForInsertG(strItemName, strItemData), _
                                 Nothing)
        Erase strItemName
        Erase strItemData

    End Function

    ''' <summary>
    ''' The only writer here with four pairs, so both arrays are sized with ReDim 3. DataS (index 2)
    ''' and DataI (index 3) must stay at matching positions in both arrays.
    ''' </summary>
    Private Function setReplaceRetuen(ByRef strComputerName As String, _
                            ByRef dbCommand() As DbCommand, _
                            ByRef intRetryCount As Integer) As Boolean

        Dim strWhere As String
        Dim strItemName() As String
        Dim strItemData() As String

        strWhere = "[ID]='WKZ20' AND [CodeI]=101"
        ReDim strItemName(3)
        strItemName(0) = "ID"
        strItemName(1) = "CodeI"
        strItemName(2) = "DataS"
        strItemName(3) = "DataI"
        ReDim strItemData(3)
        strItemData(0) = "'WKZ20'"
        strItemData(1) = "101"
        strItemData(2) = GetSqlStringValue(mReplaceRetuenText(1))
        strItemData(3) = IIf(mReplaceRetuen(1), "1", "0")

        setReplaceRetuen = ExecuteSql(dbCommand, intRetryCount, _
                                      GetSqlTextForUpdateG(strItemName, strItemData, strWhere), _
                                      GetSqlTextForInsertG(strItemName, strItemData), _
                                      Nothing)
        Erase strItemName
        Erase strItemData
    End Function

    ''' <summary>
    ''' Writes mReactivationCount(1) as it is now. The clamp to 0 happens only in
    ''' getReactivationCount, so a negative value set after loading is stored unchanged.
    ''' </summary>
    Private Function setReactivationCount(ByRef strComputerName As String, _
                            ByRef dbCommand() As DbCommand, _
                            ByRef intRetryCount As Integer) As Boolean

        Dim strWhere As String
        Dim strItemName() As String
        Dim strItemData() As String

        strWhere = "[ID]='WKZ20' AND [CodeI]=102"
        ReDim strItemName(2)
        strItemName(0) = "ID"
        strItemName(1) = "CodeI"
        strItemName(2) = "DataI"
        ReDim strItemData(2)
        strItemData(0) = "'WKZ20'"
        strItemData(1) = "102"
        strItemData(2) = mReactivationCount(1).ToString


        setReactivationCount = ExecuteSql(dbCommand, intRetryCount, _
                                          GetSqlTextForUpdateG(strItemName, strItemData, strWhere), _
                                          GetSqlTextForInsertG(strItemName, strItemData), _
                                          Nothing)
        Erase strItemName
        Erase strItemData
    End Function

    ''' <summary>
    ''' Saves the WKZ20/CodeI 201 flag as "1" or "0".
    ''' </summary>
    Private Function setUseReportTempVote(ByRef strComputerName As String, _
                            ByRef dbCommand() As DbCommand, _
                            ByRef intRetryCount As Integer) As Boolean

        Dim strWhere As String
        Dim strItemName() As String
        Dim strItemData() As String

        strWhere = "[ID]='WKZ20' AND [CodeI]=201"
        ReDim strItemName(2)
        strItemName(0) = "ID"
        strItemName(1) = "CodeI"
        strItemName(2) = "DataI"
        ReDim strItemData(2)
        strItemData(0) = "'WKZ20'"
        strItemData(1) = "201"
        strItemData(2) = IIf(mUseReportTempVote(1), "1", "0")

        setUseReportTempVote = ExecuteSql(dbCommand, intRetryCount, _
                                          GetSqlTextForUpdateG(strItemName, strItemData, strWhere), _
                                          GetSqlTextForInsertG(strItemName, strItemData), _
                                          Nothing)
        Erase strItemName
        Erase strItemData
    End Function

    ''' <summary>
    ''' Saves the WKZ20/CodeI 202 flag as "1" or "0", the form getUseReportRevised reads.
    ''' </summary>
    Private Function setUseReportRevised(ByRef strComputerName As String, _
                            ByRef dbCommand() As DbCommand, _
                            ByRef intRetryCount As Integer) As Boolean

        Dim strWhere As String
        Dim strItemName() As String
        Dim strItemData() As String

        strWhere = "[ID]='WKZ20' AND [CodeI]=202"
        ReDim strItemName(2)
        strItemName(0) = "ID"
        strItemName(1) = "CodeI"
        strItemName(2) = "DataI"
        ReDim strItemData(2)
        strItemData(0) = "'WKZ20'"
        strItemData(1) = "202"
        strItemData(2) = IIf(mUseReportRevised(1), "1", "0")

        setUseReportRevised = ExecuteSql(dbCommand, intRetryCount, _
                                          GetSqlTextForUpdateG(strItemName, strItemData, strWhere), _
                                          GetSqlTextForInsertG(strItemName, strItemData), _
                                          Nothing)
        Erase strItemName
        Erase strItemData
    End Function


#End Region

End Class
