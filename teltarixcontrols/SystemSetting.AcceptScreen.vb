' Loads and saves the accept-screen (記帳) options of SystemSetting, each kept as one row of a
' general code table keyed by ID equal to WKUn0 and a per-option CodeI number from 2 to 17. Each
' get method filters the passed DataTable for its CodeI and, when a row exists, converts the first
' row's DataI, and for some options DataS or DataD, into slot 1 of a member array; with no row the
' field keeps its previous value. Each set method turns slot 1 back into text and passes
' ExecuteSql an update statement and an insert statement over the same columns. The update filter
' repeats the reader's filter, so the CodeI of a get/set pair must always change together.
Option Strict On
Option Explicit On

Imports System.Data
Imports System.Data.Common

Partial Public Class SystemSetting
    Inherits SettingBasis

    '-----------------

    ''' <summary>
    ''' 記帳輸入時，是否選擇全型平假名 
    ''' </summary>
    Private Sub getAcceptKanaText(ByRef tblGeneral As DataTable)
        ' The filter is built by string concatenation on WKUn0 and CodeI 2. Only drCodeData(0) is
        ' used, so any further rows with the same ID and CodeI are ignored.
        Dim drCodeData As DataRow() = tblGeneral.Select("[ID]=" & WKUn0 & " AND [CodeI]=2")
        If (drCodeData.Length > 0) Then
            '記帳輸入時，是否選擇全型平假名 
            Select Case Me.GetInteger(drCodeData(0)("DataI"))
                ' Only a DataI of exactly 1 selects HIRAGANA. Every other value, such as 0 or 3,
                ' falls through to KANAHALF, so an unknown stored code quietly becomes half-width
                ' kana.
                Case 1
                    Me.mAcceptKanaText(1) = AcceptKanaTextKind.HIRAGANA
                Case Else
                    Me.mAcceptKanaText(1) = AcceptKanaTextKind.KANAHALF
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Writes the enum's integer value as DataI. Because the reader maps only 1 to HIRAGANA, a
    ''' reload gives HIRAGANA only if CInt(AcceptKanaTextKind.HIRAGANA) is 1.
    ''' </summary>
    Private Function setAcceptKanaText(ByRef strComputerName As String, _
                                         ByRef dbCommand() As DbCommand, _
                                         ByRef intRetryCount As Integer) As Boolean
        ' Every setter below follows this shape: identical column and value lists for the update
        ' and the insert, with the update filter matching its reader. The Boolean result is
        ' whatever ExecuteSql returns for them.
        Return Me.ExecuteSql( _
            dbCommand, _
            intRetryCount, _
            Me.GetSqlTextForUpdateG( _
            New String() {"ID", "CodeI", "DataI"}, _
            New String() {WKUn0, "2", CInt(Me.mAcceptKanaText(1)).ToString}, _
            "[ID]=" & WKUn0 & " AND [CodeI]=2"), _
            Me.GetSqlTextForInsertG( _
            New String() {"ID", "CodeI", "DataI"}, _
            New String() {WKUn0, "2", CInt(Me.mAcceptKanaText(1)).ToString}), _
            Nothing)
    End Function

    ''' <summary>
    ''' 顯示記帳選項-是和否切換到同組人員
    ''' </summary>
    Private Sub getAcceptNeedDeputy(ByRef tblGeneral As DataTable)
        ' CodeI 3 holds a single flag in DataI.
        Dim drCodeData As DataRow() = tblGeneral.Select("[ID]=" & WKUn0 & " AND [CodeI]=3")
        If (drCodeData.Length > 0) Then
            '顯示記帳選項-是和否切換到同組人員
            Me.mAcceptNeedDeputy(1) = (Me.GetInteger(drCodeData(0)("DataI")) = 1)
        End If
    End Sub

    ''' <summary>
    ''' Booleans are written as "1" or "0", and the reader treats only 1 as True. So 0/1
    ''' round-trips, while a stored 2 would read back as False and then be saved as 0.
    ''' </summary>
    Private Function setAcceptNeedDeputy(ByRef strComputerName As String, _
                                         ByRef dbCommand() As DbCommand, _
                                         ByRef intRetryCount As Integer) As Boolean
        Return Me.ExecuteSql( _
            dbCommand, _
            intRetryCount, _
            Me.GetSqlTextForUpdateG( _
            New String() {"ID", "CodeI", "DataI"}, _
            New String() {WKUn0, "3", CStr(IIf(Me.mAcceptNeedDeputy(1), "1", "0"))}, _
            "[ID]=" & WKUn0 & " AND [CodeI]=3"), _
            Me.GetSqlTextForInsertG( _
            New String() {"ID", "CodeI", "DataI"}, _
            New String() {WKUn0, "3", CStr(IIf(Me.mAcceptNeedDeputy(1), "1", "0"))}), _
            Nothing)
    End Function

    ''' <summary>
    ''' 顯示記帳選項-是否代理
    ''' </summary>
    Private Sub getAcceptNeedWitness(ByRef tblGeneral As DataTable)
        ' CodeI 9 sits between the readers for 3 and 4; the method order does not follow the code
        ' numbers, so check the number itself when adding options.
        Dim drCodeData As DataRow() = tblGeneral.Select("[ID]=" & WKUn0 & " AND [CodeI]=9")
        If (drCodeData.Length > 0) Then
            '顯示記帳選項-是否代理
            Me.mAcceptNeedWitness(1) = (Me.GetInteger(drCodeData(0)("DataI")) = 1)
        End If
    End Sub

    Private Function setAcceptNeedWitness(ByRef strComputerName As String, _
                                         ByRef dbCommand() As DbCommand, _
                                         ByRef intRetryCount As Integer) As Boolean
        Return Me.ExecuteSql( _
            dbCommand, _
            intRetryCount, _
            Me.GetSqlTextForUpdateG( _
            New String() {"ID", "CodeI", "DataI"}, _
            New String() {WKUn0, "9", CStr(IIf(Me.mAcceptNeedWitness(1), "1", "0"))}, _
            "[ID]=" & WKUn0 & " AND [CodeI]=9"), _
            Me.GetSqlTextForInsertG( _
            New String() {"ID", "CodeI", "DataI"}, _
            New String() {WKUn0, "9", CStr(IIf(Me.mAcceptNeedWitness(1), "1", "0"))}), _
            Nothing)
    End Function

    ''' <summary>
    ''' 記帳歷程筆數
    ''' </summary>
    Private Sub getAcceptHistoryCount(ByRef tblGeneral As DataTable)
        ' CodeI 4 holds the history count as a plain integer in DataI.
        Dim drCodeData As DataRow() = tblGeneral.Select("[ID]=" & WKUn0 & " AND [CodeI]=4")
        If (drCodeData.Length > 0) Then
            '記帳歷程筆數
            Me.mAcceptHistoryCount(1) = Me.GetInteger(drCodeData(0)("DataI"))
            ' Negative counts are clamped to 0 on load, e.g. -5 becomes 0 while 20 stays 20. There
            ' is no upper bound.
            If (Me.mAcceptHistoryCount(1) < 0) Then
                Me.mAcceptHistoryCount(1) = 0
            End If
        End If
    End Sub

    ''' <summary>
    ''' The count is written as it stands in memory, so the clamp applies only when reading; a
    ''' negative value set in memory would be stored as is.
    ''' </summary>
    Private Function setAcceptHistoryCount(ByRef strComputerName As String, _
                                         ByRef dbCommand() As DbCommand, _
                                         ByRef intRetryCount As Integer) As Boolean
        Return Me.ExecuteSql( _
            dbCommand, _
            intRetryCount, _
            Me.GetSqlTextForUpdateG( _
            New String() {"ID", "CodeI", "DataI"}, _
            New String() {WKUn0, "4", Me.mAcceptHistoryCount(1).ToString}, _
            "[ID]=" & WKUn0 & " AND [CodeI]=4"), _
            Me.GetSqlTextForInsertG( _
            New String() {"ID", "CodeI", "DataI"}, _
            New String() {WKUn0, "4", Me.mAcceptHistoryCount(1).ToString}), _
            Nothing)
    End Function

    ''' <summary>
    ''' Reads the accept-screen sound from CodeI 5: the kind comes from DataI and a file path from
    ''' DataS of the same row.
    ''' </summary>
    Private Sub getAcceptSound(ByRef tblGeneral As DataTable)
        Dim drCodeData As DataRow() = tblGeneral.Select("[ID]=" & WKUn0 & " AND [CodeI]=5")
        If (drCodeData.Length > 0) Then
            ' Recognised codes are 1, 10 to 14 and 255. Anything else, e.g. 2 or 15, becomes
            ' SoundKind.NONE.
            Select Case Me.GetInteger(drCodeData(0)("DataI"))
                Case 1  '1予定 
                    Me.mAcceptSoundKind(1) = SoundKind.CONSOLE_BEEP
                Case 10 '10予定
                    Me.mAcceptSoundKind(1) = SoundKind.SYSTEM_BEEP
                Case 11 '11予定
                    Me.mAcceptSoundKind(1) = SoundKind.SYSTEM_EXCLAMATION
                Case 12 '12予定
                    Me.mAcceptSoundKind(1) = SoundKind.SYSTEM_ASTERISK
                Case 13 '13予定
                    Me.mAcceptSoundKind(1) = SoundKind.SYSTEM_HAND
                Case 14 '14予定
                    Me.mAcceptSoundKind(1) = SoundKind.SYSTEM_QUESTION
                Case 255
                    Me.mAcceptSoundKind(1) = SoundKind.CUSTOM
                Case Else
                    Me.mAcceptSoundKind(1) = SoundKind.NONE
            End Select
            ' The path is read for every kind, not only CUSTOM, so a stored path is kept in memory
            ' when the kind is switched away and back.
            Me.mAcceptSoundPath(1) = Me.GetString(drCodeData(0)("DataS"))
        End If
    End Sub

    Private Function setAcceptSound(ByRef strComputerName As String, _
                                         ByRef dbCommand() As DbCommand, _
                                         ByRef intRetryCount As Integer) As Boolean
        ' DataI is written as CInt of the SoundKind value. A reload restores the same kind only
        ' when those enum values equal the codes the reader checks (1, 10–14, 255). Only the path
        ' text goes through GetSqlStringValue; numbers are written as bare ToString text.
        Return Me.ExecuteSql( _
            dbCommand, _
            intRetryCount, _
            Me.GetSqlTextForUpdateG( _
            New String() {"ID", "CodeI", "DataI", "DataS"}, _
            New String() {WKUn0, "5", CInt(Me.mAcceptSoundKind(1)).ToString, Me.GetSqlStringValue(Me.mAcceptSoundPath(1))}, _
            "[ID]=" & WKUn0 & " AND [CodeI]=5"), _
            Me.GetSqlTextForInsertG( _
            New String() {"ID", "CodeI", "DataI", "DataS"}, _
            New String() {WKUn0, "5", CInt(Me.mAcceptSoundKind(1)).ToString, Me.GetSqlStringValue(Me.mAcceptSoundPath(1))}), _
            Nothing)
    End Function

    ''' <summary>
    ''' 單一簽入設定
    ''' </summary>
    Private Sub getSingleSignOn(ByRef tblGeneral As DataTable)
        ' CodeI 6 carries both the single-sign-on flag in DataI and the sign-on ID in DataS. The
        ' ID is read even when the flag is False.
        Dim drCodeData As DataRow() = tblGeneral.Select("[ID]=" & WKUn0 & " AND [CodeI]=6")
        If (drCodeData.Length > 0) Then
            '單一簽入
            Me.mSingleSignOn(1) = (Me.GetInteger(drCodeData(0)("DataI")) = 1)
            '單一簽入人員代號
            Me.mSingleSignOnID(1) = Me.GetString(drCodeData(0)("DataS"))
        End If
    End Sub

    Private Function setSingleSignOn(ByRef strComputerName As String, _
                                         ByRef dbCommand() As DbCommand, _
                                         ByRef intRetryCount As Integer) As Boolean
        ' The flag and ID are saved in one statement, so they cannot be stored separately.
        Return Me.ExecuteSql( _
            dbCommand, _
            intRetryCount, _
            Me.GetSqlTextForUpdateG( _
            New String() {"ID", "CodeI", "DataI", "DataS"}, _
            New String() {WKUn0, "6", CStr(IIf(Me.mSingleSignOn(1), "1", "0")), Me.GetSqlStringValue(Me.mSingleSignOnID(1))}, _
            "[ID]=" & WKUn0 & " AND [CodeI]=6"), _
            Me.GetSqlTextForInsertG( _
            New String() {"ID", "CodeI", "DataI", "DataS"}, _
            New String() {WKUn0, "6", CStr(IIf(Me.mSingleSignOn(1), "1", "0")), Me.GetSqlStringValue(Me.mSingleSignOnID(1))}), _
            Nothing)
    End Function

    ''' <summary>
    ''' 記帳日期切換級距
    ''' </summary>
    Private Sub getAcceptLevelDayChange(ByRef tblGeneral As DataTable)
        ' CodeI 7 is read as an integer with no range check; negatives and zero are kept as
        ' stored.
        Dim drCodeData As DataRow() = tblGeneral.Select("[ID]=" & WKUn0 & " AND [CodeI]=7")
        If (drCodeData.Length > 0) Then
            '記帳日期切換級距
            Me.mAcceptLevelDayChange(1) = Me.GetInteger(drCodeData(0)("DataI"))
        End If
    End Sub

    ''' <summary>
    ''' Writes the level as its ToString text. Whatever GetInteger returned on load, including a
    ''' fallback for an unreadable value, is what gets saved back.
    ''' </summary>
    Private Function setAcceptLevelDayChange(ByRef strComputerName As String, _
                                         ByRef dbCommand() As DbCommand, _
                                         ByRef intRetryCount As Integer) As Boolean
        Return Me.ExecuteSql( _
            dbCommand, _
            intRetryCount, _
            Me.GetSqlTextForUpdateG( _
            New String() {"ID", "CodeI", "DataI"}, _
            New String() {WKUn0, "7", Me.mAcceptLevelDayChange(1).ToString}, _
            "[ID]=" & WKUn0 & " AND [CodeI]=7"), _
            Me.GetSqlTextForInsertG( _
            New String() {"ID", "CodeI", "DataI"}, _
            New String() {WKUn0, "7", Me.mAcceptLevelDayChange(1).ToString}), _
            Nothing)
    End Function

    ''' <summary>
    ''' 退件級距
    ''' </summary>
    Private Sub getAcceptLevelDoReject(ByRef tblGeneral As DataTable)
        ' CodeI 8 works like CodeI 7: a raw integer with no clamping.
        Dim drCodeData As DataRow() = tblGeneral.Select("[ID]=" & WKUn0 & " AND [CodeI]=8")
        If (drCodeData.Length > 0) Then
            '退件級距
            Me.mAcceptLevelDoReject(1) = Me.GetInteger(drCodeData(0)("DataI"))
        End If
    End Sub

    Private Function setAcceptLevelDoReject(ByRef strComputerName As String, _
                                         ByRef dbCommand() As DbCommand, _
                                         ByRef intRetryCount As Integer) As Boolean
        Return Me.ExecuteSql( _
            dbCommand, _
            intRetryCount, _
            Me.GetSqlTextForUpdateG( _
            New String() {"ID", "CodeI", "DataI"}, _
            New String() {WKUn0, "8", Me.mAcceptLevelDoReject(1).ToString}, _
            "[ID]=" & WKUn0 & " AND [CodeI]=8"), _
            Me.GetSqlTextForInsertG( _
            New String() {"ID", "CodeI", "DataI"}, _
            New String() {WKUn0, "8", Me.mAcceptLevelDoReject(1).ToString}), _
            Nothing)
    End Function

    ''' <summary>
    ''' 記帳時自動發票選項
    ''' </summary>
    Private Sub getAcceptAutoPrintTicket(ByRef tblGeneral As DataTable)
        ' CodeI 10 holds a flag; only a DataI of 1 is True.
        Dim drCodeData As DataRow() = tblGeneral.Select("[ID]=" & WKUn0 & " AND [CodeI]=10")
        If (drCodeData.Length > 0) Then
            '記帳時自動發票選項(1否:0) 
            Me.mAcceptAutoPrintTicket(1) = (Me.GetInteger(drCodeData(0)("DataI")) = 1)
        End If
    End Sub

    ''' <summary>
    ''' Saved as "1"/"0" to match the reader's test for 1.
    ''' </summary>
    Private Function setAcceptAutoPrintTicket(ByRef strComputerName As String, _
                                         ByRef dbCommand() As DbCommand, _
                                         ByRef intRetryCount As Integer) As Boolean
        Return Me.ExecuteSql( _
            dbCommand, _
            intRetryCount, _
            Me.GetSqlTextForUpdateG( _
            New String() {"ID", "CodeI", "DataI"}, _
            New String() {WKUn0, "10", CStr(IIf(Me.mAcceptAutoPrintTicket(1), "1", "0"))}, _
            "[ID]=" & WKUn0 & " AND [CodeI]=10"), _
            Me.GetSqlTextForInsertG( _
            New String() {"ID", "CodeI", "DataI"}, _
            New String() {WKUn0, "10", CStr(IIf(Me.mAcceptAutoPrintTicket(1), "1", "0"))}), _
            Nothing)
    End Function

    ''' <summary>
    ''' 選舉種類改變時清除品項、年班、候選人、性別、姓名
    ''' </summary>
    Private Sub getAcceptClearAttention(ByRef tblGeneral As DataTable)
        ' CodeI 11 holds a flag; only 1 is True.
        Dim drCodeData As DataRow() = tblGeneral.Select("[ID]=" & WKUn0 & " AND [CodeI]=11")
        If (drCodeData.Length > 0) Then
            '選舉種類改變時清除品項、年班、候選人、性別、姓名(1否:0)
            Me.mAcceptClearAttention(1) = (Me.GetInteger(drCodeData(0)("DataI")) = 1)
        End If
    End Sub

    ''' <summary>
    ''' Saved as "1"/"0".
    ''' </summary>
    Private Function setAcceptClearAttention(ByRef strComputerName As String, _
                                         ByRef dbCommand() As DbCommand, _
                                         ByRef intRetryCount As Integer) As Boolean
        Return Me.ExecuteSql( _
            dbCommand, _
            intRetryCount, _
            Me.GetSqlTextForUpdateG( _
            New String() {"ID", "CodeI", "DataI"}, _
            New String() {WKUn0, "11", CStr(IIf(Me.mAcceptClearAttention(1), "1", "0"))}, _
            "[ID]=" & WKUn0 & " AND [CodeI]=11"), _
            Me.GetSqlTextForInsertG( _
            New String() {"ID", "CodeI", "DataI"}, _
            New String() {WKUn0, "11", CStr(IIf(Me.mAcceptClearAttention(1), "1", "0"))}), _
            Nothing)
    End Function

    ''' <summary>
    ''' 顯示記帳選項-訊息視窗
    ''' </summary>
    Private Sub getAcceptShowMessage(ByRef tblGeneral As DataTable)
        ' CodeI 12 packs two independent flags into DataI as bits.
        Dim drCodeData As DataRow() = tblGeneral.Select("[ID]=" & WKUn0 & " AND [CodeI]=12")
        If (drCodeData.Length > 0) Then
            ' GetInteger is given an explicit default of 0 here, unlike the other readers. Bit &H2
            ' sets the day-attention flag and bit &H4 sets the message flag. For example, 6 turns
            ' both on, 4 only the message, and 2 only day attention. Bit &H1 and higher bits are
            ' ignored.
            Dim intBit As Integer = Me.GetInteger(drCodeData(0)("DataI"), 0)
            '顯示當日注意事項視窗(1否:0) 
            Me.mAcceptShowDayAttention(1) = ((intBit And &H2) = &H2)
            '顯示訊息視窗(1否:0)
            Me.mAcceptShowMessage(1) = ((intBit And &H4) = &H4)
        End If
    End Sub

    Private Function setAcceptShowMessage(ByRef strComputerName As String, _
                                         ByRef dbCommand() As DbCommand, _
                                         ByRef intRetryCount As Integer) As Boolean
        ' The value is rebuilt from 0 using only the two flags. Other bits in the stored value are
        ' therefore dropped on save: loading 7 and saving writes 6.
        Dim intBit As Integer = 0
        If (Me.mAcceptShowDayAttention(1)) Then
            intBit = (intBit Or &H2)
        End If
        If (Me.mAcceptShowMessage(1)) Then
            intBit = (intBit Or &H4)
        End If
        Return Me.ExecuteSql( _
            dbCommand, _
            intRetryCount, _
            Me.GetSqlTextForUpdateG( _
            New String() {"ID", "CodeI", "DataI"}, _
            New String() {WKUn0, "12", intBit.ToString}, _
            "[ID]=" & WKUn0 & " AND [CodeI]=12"), _
            Me.GetSqlTextForInsertG( _
            New String() {"ID", "CodeI", "DataI"}, _
            New String() {WKUn0, "12", intBit.ToString}), _
            Nothing)
    End Function

    ''' <summary>
    ''' 顯示記帳選項-認印記帳清冊
    ''' </summary>
    Private Sub getAcceptVotePrintEnabled(ByRef tblGeneral As DataTable)
        ' CodeI 13 is kept as an integer, not a Boolean, despite the field's name.
        Dim drCodeData As DataRow() = tblGeneral.Select("[ID]=" & WKUn0 & " AND [CodeI]=13")
        If (drCodeData.Length > 0) Then
            ' Copied unchanged, with no range check, and the setter writes it back the same way.
            Me.mAcceptVotePrintEnabled(1) = Me.GetInteger(drCodeData(0)("DataI"))
        End If
    End Sub

    Private Function setAcceptVotePrintEnabled(ByRef strComputerName As String, _
                                         ByRef dbCommand() As DbCommand, _
                                         ByRef intRetryCount As Integer) As Boolean
        Return Me.ExecuteSql( _
            dbCommand, _
            intRetryCount, _
            Me.GetSqlTextForUpdateG( _
            New String() {"ID", "CodeI", "DataI"}, _
            New String() {WKUn0, "13", Me.mAcceptVotePrintEnabled(1).ToString}, _
            "[ID]=" & WKUn0 & " AND [CodeI]=13"), _
            Me.GetSqlTextForInsertG( _
            New String() {"ID", "CodeI", "DataI"}, _
            New String() {WKUn0, "13", Me.mAcceptVotePrintEnabled(1).ToString}), _
            Nothing)
    End Function

    ''' <summary>
    ''' 顯示記帳寬按鈕的使用
    ''' </summary>
    Private Sub getAcceptWideButtonEnabled(ByRef tblGeneral As DataTable)
        ' CodeI 14 is turned into a Boolean by a threshold rather than an equality test.
        Dim drCodeData As DataRow() = tblGeneral.Select("[ID]=" & WKUn0 & " AND [CodeI]=14")
        If (drCodeData.Length > 0) Then
            ' Any DataI below 90 means enabled: 0, 89 and negative values give True, while 90 and
            ' 255 give False.
            Me.mAcceptWideButtonEnabled(1) = (Me.GetInteger(drCodeData(0)("DataI")) < 90)
        End If
    End Sub

    Private Function setAcceptWideButtonEnabled(ByRef strComputerName As String, _
                                         ByRef dbCommand() As DbCommand, _
                                         ByRef intRetryCount As Integer) As Boolean
        ' Saving normalises to 0 for True and 255 for False, both well away from the threshold of
        ' 90. A stored 50 is re-saved as 0, and a stored 120 as 255.
        Dim intWideButtonEnabled As Integer
        If (Me.mAcceptWideButtonEnabled(1)) Then
            intWideButtonEnabled = 0
        Else
            intWideButtonEnabled = 255
        End If
        Return Me.ExecuteSql( _
            dbCommand, _
            intRetryCount, _
            Me.GetSqlTextForUpdateG( _
            New String() {"ID", "CodeI", "DataI"}, _
            New String() {WKUn0, "14", intWideButtonEnabled.ToString}, _
            "[ID]=" & WKUn0 & " AND [CodeI]=14"), _
            Me.GetSqlTextForInsertG( _
            New String() {"ID", "CodeI", "DataI"}, _
            New String() {WKUn0, "14", intWideButtonEnabled.ToString}), _
            Nothing)
    End Function

    ''' <summary>
    ''' 系統登入時是否自動報送送件
    ''' </summary>
    Private Sub getAcceptTransMessage(ByRef tblGeneral As DataTable)
        ' CodeI 15 uses DataI for the flag and DataD for a date in the same row.
        Dim drCodeData As DataRow() = tblGeneral.Select("[ID]=" & WKUn0 & " AND [CodeI]=15")
        ' The date is read through GetDate whether the flag is on or off, so the date survives
        ' when the flag is cleared.
        If (drCodeData.Length > 0) Then
            '系統登入時是否自動報送送件(1否:0)
            Me.mAcceptTransMessage(1) = (Me.GetInteger(drCodeData(0)("DataI")) = 1)
            '自動報送送件的日期
            Me.mAcceptTransDate(1) = Me.GetDate(drCodeData(0)("DataD"))
        End If
    End Sub

    Private Function setAcceptTransMessage(ByRef strComputerName As String, _
                                         ByRef dbCommand() As DbCommand, _
                                         ByRef intRetryCount As Integer) As Boolean
        ' The date is passed through GetSqlDateValue with False as its second argument and saved
        ' in the same statement as the flag.
        Return Me.ExecuteSql( _
            dbCommand, _
            intRetryCount, _
            Me.GetSqlTextForUpdateG( _
            New String() {"ID", "CodeI", "DataI", "DataD"}, _
            New String() {WKUn0, "15", CStr(IIf(Me.mAcceptTransMessage(1), "1", "0")), Me.GetSqlDateValue(Me.mAcceptTransDate(1), False)}, _
            "[ID]=" & WKUn0 & " AND [CodeI]=15"), _
            Me.GetSqlTextForInsertG( _
            New String() {"ID", "CodeI", "DataI", "DataD"}, _
            New String() {WKUn0, "15", CStr(IIf(Me.mAcceptTransMessage(1), "1", "0")), Me.GetSqlDateValue(Me.mAcceptTransDate(1), False)}), _
            Nothing)
    End Function

    ''' <summary>
    ''' 設定記帳視窗之背景是否使用!BAR.GIF
    ''' </summary>
    Private Sub getAcceptUseBackground(ByRef tblGeneral As DataTable)
        ' CodeI 16 holds a flag; only 1 is True.
        Dim drCodeData As DataRow() = tblGeneral.Select("[ID]=" & WKUn0 & " AND [CodeI]=16")
        If (drCodeData.Length > 0) Then
            Me.mAcceptUseBackground(1) = (Me.GetInteger(drCodeData(0)("DataI")) = 1)
        End If
    End Sub

    ''' <summary>
    ''' Saved as "1"/"0".
    ''' </summary>
    Private Function setAcceptUseBackground(ByRef strComputerName As String, _
                                         ByRef dbCommand() As DbCommand, _
                                         ByRef intRetryCount As Integer) As Boolean
        Return Me.ExecuteSql( _
            dbCommand, _
            intRetryCount, _
            Me.GetSqlTextForUpdateG( _
            New String() {"ID", "CodeI", "DataI"}, _
            New String() {WKUn0, "16", CStr(IIf(Me.mAcceptUseBackground(1), "1", "0"))}, _
            "[ID]=" & WKUn0 & " AND [CodeI]=16"), _
            Me.GetSqlTextForInsertG( _
            New String() {"ID", "CodeI", "DataI"}, _
            New String() {WKUn0, "16", CStr(IIf(Me.mAcceptUseBackground(1), "1", "0"))}), _
            Nothing)
    End Function

    ''' <summary>
    ''' 從明細修改畫面修改切換得票數級距時，自動修改(隱藏)在顯示中級距下方之級距
    ''' </summary>
    Private Sub getAcceptChangeViewIgnoreLevel(ByRef tblGeneral As DataTable)
        ' CodeI 17 holds a flag; only a DataI of exactly 1 gives True. With no matching row, the
        ' field keeps its previous value.
        Dim drCodeData As DataRow() = tblGeneral.Select("[ID]=" & WKUn0 & " AND [CodeI]=17")
        If (drCodeData.Length > 0) Then
            Me.mAcceptChangeViewIgnoreLevel(1) = (Me.GetInteger(drCodeData(0)("DataI")) = 1)
        End If
    End Sub

End Class
