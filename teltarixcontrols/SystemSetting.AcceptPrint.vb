' Maps reception and printing settings to rows of a general settings table, one row for each
' CodeI. Each get routine filters the already-loaded tblGeneral by ID and CodeI and, when a row
' exists, writes element 1 of the matching m-prefixed array; when no row exists, that element
' keeps its current value. Each set routine turns element 1 back into column values. It then
' passes ExecuteSql an update statement scoped by the same ID/CodeI filter, plus an insert
' statement for that row, and returns ExecuteSql's Boolean. Codes 17 to 27 are keyed by WKUn0, and
' codes 100 to 106 by the literal 'WKU10'.
Partial Public Class SystemSetting
    Inherits SettingBasis

    ''' <summary>
    ''' Saves mAcceptChangeViewIgnoreLevel(1) under CodeI 17 as DataI 1 or 0. strComputerName is not
    ''' referenced here, while dbCommand and intRetryCount go straight through to ExecuteSql.
    ''' </summary>
    Private Function setAcceptChangeViewIgnoreLevel(ByRef strComputerName As String,
                                                    ByRef dbCommand() As Common.DbCommand,
                                                    ByRef intRetryCount As Integer) As Boolean

        ' WKUn0 is concatenated as-is into both the filter and the ID value. It has to already be
        ' usable as SQL text, in the same way the quoted 'WKU10' is for codes 100 and up.
        Dim strSqlWhere = "[ID]=" & WKUn0 & " AND [CodeI]=17"

        ' Field names and strFieldData values pair up by position, so both arrays must keep the
        ' same length and order for the generated column and value lists to line up.
        Dim strFields() As String = {"ID", "CodeI", "DataI"}
        ' True becomes "1" and False becomes "0"; the flag readers below treat only 1 as True.
        Dim strFieldData() As String = {WKUn0, "17", IIf(Me.mAcceptChangeViewIgnoreLevel(1), "1", "0")}

        ' The update text reuses strSqlWhere, so it targets the same ID/CodeI pair the insert
        ' would create. Whatever Boolean ExecuteSql returns becomes this function's result.
        setAcceptChangeViewIgnoreLevel = Me.ExecuteSql(dbCommand, intRetryCount,
                                                       GetSqlTextForUpdateG(strFields, strFieldData, strSqlWhere),
                                                       GetSqlTextForInsertG(strFields, strFieldData),
                                                       Nothing)

        ' Clears only the local references; the arrays are not used after the statements are
        ' built.
        strFields = Nothing
        strFieldData = Nothing

    End Function

    ''' <summary>
    ''' Decodes CodeI 18 as a bit mask: bit value 2 drives mAcceptUseTabFocus(1) and bit value 4
    ''' drives mAcceptUseEnterFocus(1). Bit value 1 and all higher bits are not looked at.
    ''' </summary>
    Private Sub getAcceptUseKeyFocus(ByRef tblGeneral As DataTable)

        Dim drWk = tblGeneral.Select("[ID]=" & WKUn0 & " AND [CodeI]=18")

        ' With no matching row, both focus flags keep whatever they held before this call.
        If drWk.Length > 0 Then
            ' GetInteger is given 0 as its fallback here, which would clear both flags. Example:
            ' DataI 6 gives 6 And 2 = 2 and 6 And 4 = 4, so both are True; DataI 5 gives Tab False
            ' and Enter True.
            Dim intWk = Me.GetInteger(drWk(0)("DataI"), 0)
            Me.mAcceptUseTabFocus(1) = (intWk And 2) = 2
            Me.mAcceptUseEnterFocus(1) = (intWk And 4) = 4
        End If

        drWk = Nothing

    End Sub

    ''' <summary>
    ''' Inverse of getAcceptUseKeyFocus: packs the two focus flags into a single DataI value under
    ''' CodeI 18.
    ''' </summary>
    Private Function setAcceptUseKeyFocus(ByRef strComputerName As String,
                                          ByRef dbCommand() As Common.DbCommand,
                                          ByRef intRetryCount As Integer) As Boolean

        ' Starting from 0 means every bit other than 2 and 4 is written as cleared. Example: Tab
        ' on and Enter off gives 0 Or 2 = 2; both on gives 2 Or 4 = 6.
        Dim intWk As Integer = 0
        If Me.mAcceptUseTabFocus(1) Then intWk = intWk Or 2
        If Me.mAcceptUseEnterFocus(1) Then intWk = intWk Or 4

        Dim strSqlWhere = "[ID]=" & WKUn0 & " AND [CodeI]=18"

        Dim strFields() As String = {"ID", "CodeI", "DataI"}
        ' The mask is stored as its decimal text, for example "6", not as separate 1/0 flags.
        Dim strFieldData() As String = {WKUn0, "18", intWk.ToString}

        ' Same update-or-insert pair as the other setters, keyed on CodeI 18.
        setAcceptUseKeyFocus = Me.ExecuteSql(dbCommand, intRetryCount,
                                             GetSqlTextForUpdateG(strFields, strFieldData, strSqlWhere),
                                             GetSqlTextForInsertG(strFields, strFieldData),
                                             Nothing)

        strFields = Nothing
        strFieldData = Nothing

    End Function

    ''' <summary>
    ''' Reads CodeI 19. Only DataI exactly 1 gives True, so a stored 2 or any other nonzero value
    ''' reads as False.
    ''' </summary>
    Private Sub getAcceptShowPollingPlace(ByRef tblGeneral As DataTable)

        Dim drWk = tblGeneral.Select("[ID]=" & WKUn0 & " AND [CodeI]=19")

        If drWk.Length > 0 Then
            ' No fallback is passed to GetInteger here, unlike the focus reader above.
            Me.mAcceptShowPollingPlace(1) = (Me.GetInteger(drWk(0)("DataI")) = 1)
        End If

        drWk = Nothing

    End Sub

    ''' <summary>
    ''' Writes mAcceptShowPollingPlace(1) back under CodeI 19 as 1 or 0, the only values
    ''' getAcceptShowPollingPlace distinguishes.
    ''' </summary>
    Private Function setAcceptShowPollingPlace(ByRef strComputerName As String,
                                               ByRef dbCommand() As Common.DbCommand,
                                               ByRef intRetryCount As Integer) As Boolean

        Dim strSqlWhere = "[ID]=" & WKUn0 & " AND [CodeI]=19"

        Dim strFields() As String = {"ID", "CodeI", "DataI"}
        Dim strFieldData() As String = {WKUn0, "19", IIf(Me.mAcceptShowPollingPlace(1), "1", "0")}

        setAcceptShowPollingPlace = Me.ExecuteSql(dbCommand, intRetryCount,
                                                  GetSqlTextForUpdateG(strFields, strFieldData, strSqlWhere),
                                                  GetSqlTextForInsertG(strFields, strFieldData),
                                                  Nothing)

        strFields = Nothing
        strFieldData = Nothing

    End Function

    ''' <summary>
    ''' Same read pattern as the polling-place flag, for CodeI 20 and mAcceptShowTownName(1).
    ''' </summary>
    Private Sub getAcceptShowTownName(ByRef tblGeneral As DataTable)

        Dim drWk = tblGeneral.Select("[ID]=" & WKUn0 & " AND [CodeI]=20")

        If drWk.Length > 0 Then
            Me.mAcceptShowTownName(1) = (Me.GetInteger(drWk(0)("DataI")) = 1)
        End If

        drWk = Nothing

    End Sub

    ''' <summary>
    ''' Stores mAcceptShowTownName(1) under CodeI 20 as 1 or 0.
    ''' </summary>
    Private Function setAcceptShowTownName(ByRef strComputerName As String,
                                           ByRef dbCommand() As Common.DbCommand,
                                           ByRef intRetryCount As Integer) As Boolean

        Dim strSqlWhere = "[ID]=" & WKUn0 & " AND [CodeI]=20"

        Dim strFields() As String = {"ID", "CodeI", "DataI"}
        Dim strFieldData() As String = {WKUn0, "20", IIf(Me.mAcceptShowTownName(1), "1", "0")}

        setAcceptShowTownName = Me.ExecuteSql(dbCommand, intRetryCount,
                                              GetSqlTextForUpdateG(strFields, strFieldData, strSqlWhere),
                                              GetSqlTextForInsertG(strFields, strFieldData),
                                              Nothing)

        strFields = Nothing
        strFieldData = Nothing

    End Function

    ''' <summary>
    ''' Reads CodeI 21 into mAcceptAfterMsg(1); True only when DataI is 1.
    ''' </summary>
    Private Sub getAcceptAfterMsg(ByRef tblGeneral As DataTable)

        Dim drWk = tblGeneral.Select("[ID]=" & WKUn0 & " AND [CodeI]=21")

        If drWk.Length > 0 Then
            Me.mAcceptAfterMsg(1) = (Me.GetInteger(drWk(0)("DataI")) = 1)
        End If

        drWk = Nothing

    End Sub

    ''' <summary>
    ''' Writes mAcceptAfterMsg(1) under CodeI 21; the value round-trips because only 1 or 0 is ever
    ''' written.
    ''' </summary>
    Private Function setAcceptAfterMsg(ByRef strComputerName As String,
                                       ByRef dbCommand() As Common.DbCommand,
                                       ByRef intRetryCount As Integer) As Boolean

        Dim strSqlWhere = "[ID]=" & WKUn0 & " AND [CodeI]=21"

        Dim strFields() As String = {"ID", "CodeI", "DataI"}
        Dim strFieldData() As String = {WKUn0, "21", IIf(Me.mAcceptAfterMsg(1), "1", "0")}

        setAcceptAfterMsg = Me.ExecuteSql(dbCommand, intRetryCount,
                                          GetSqlTextForUpdateG(strFields, strFieldData, strSqlWhere),
                                          GetSqlTextForInsertG(strFields, strFieldData),
                                          Nothing)

        strFields = Nothing
        strFieldData = Nothing

    End Function

    ''' <summary>
    ''' Reads CodeI 22 into mUseExcelReport(1); a missing row leaves the flag unchanged.
    ''' </summary>
    Private Sub getUseExcelReport(ByRef tblGeneral As DataTable)

        Dim drWk = tblGeneral.Select("[ID]=" & WKUn0 & " AND [CodeI]=22")

        If drWk.Length > 0 Then
            Me.mUseExcelReport(1) = (Me.GetInteger(drWk(0)("DataI")) = 1)
        End If

        drWk = Nothing

    End Sub

    ''' <summary>
    ''' Writes mUseExcelReport(1) under CodeI 22 as 1 or 0.
    ''' </summary>
    Private Function setUseExcelReport(ByRef strComputerName As String,
                                       ByRef dbCommand() As Common.DbCommand,
                                       ByRef intRetryCount As Integer) As Boolean

        Dim strSqlWhere = "[ID]=" & WKUn0 & " AND [CodeI]=22"

        Dim strFields() As String = {"ID", "CodeI", "DataI"}
        Dim strFieldData() As String = {WKUn0, "22", IIf(Me.mUseExcelReport(1), "1", "0")}

        setUseExcelReport = Me.ExecuteSql(dbCommand, intRetryCount,
                                          GetSqlTextForUpdateG(strFields, strFieldData, strSqlWhere),
                                          GetSqlTextForInsertG(strFields, strFieldData),
                                          Nothing)

        strFields = Nothing
        strFieldData = Nothing

    End Function

    ''' <summary>
    ''' Reads CodeI 23 into mXLSPrevToSave(1); True only for DataI 1.
    ''' </summary>
    Private Sub getXLSPrevToSave(ByRef tblGeneral As DataTable)

        Dim drWk = tblGeneral.Select("[ID]=" & WKUn0 & " AND [CodeI]=23")

        If drWk.Length > 0 Then
            Me.mXLSPrevToSave(1) = (Me.GetInteger(drWk(0)("DataI")) = 1)
        End If

        drWk = Nothing

    End Sub

    ''' <summary>
    ''' Writes mXLSPrevToSave(1) under CodeI 23 as 1 or 0.
    ''' </summary>
    Private Function setXLSPrevToSave(ByRef strComputerName As String,
                                      ByRef dbCommand() As Common.DbCommand,
                                      ByRef intRetryCount As Integer) As Boolean

        Dim strSqlWhere = "[ID]=" & WKUn0 & " AND [CodeI]=23"

        Dim strFields() As String = {"ID", "CodeI", "DataI"}
        Dim strFieldData() As String = {WKUn0, "23", IIf(Me.mXLSPrevToSave(1), "1", "0")}

        setXLSPrevToSave = Me.ExecuteSql(dbCommand, intRetryCount,
                                         GetSqlTextForUpdateG(strFields, strFieldData, strSqlWhere),
                                         GetSqlTextForInsertG(strFields, strFieldData),
                                         Nothing)

        strFields = Nothing
        strFieldData = Nothing

    End Function

    ''' <summary>
    ''' Reads CodeI 24 into mUseFamilyBarcode(1), again treating only DataI 1 as True.
    ''' </summary>
    Private Sub getUseFamilyBarcode(ByRef tblGeneral As DataTable)

        Dim drWk = tblGeneral.Select("[ID]=" & WKUn0 & " AND [CodeI]=24")

        If drWk.Length > 0 Then
            Me.mUseFamilyBarcode(1) = (Me.GetInteger(drWk(0)("DataI")) = 1)
        End If

        drWk = Nothing

    End Sub

    ''' <summary>
    ''' Writes mUseFamilyBarcode(1) under CodeI 24 as 1 or 0.
    ''' </summary>
    Private Function setUseFamilyBarcode(ByRef strComputerName As String,
                                         ByRef dbCommand() As Common.DbCommand,
                                         ByRef intRetryCount As Integer) As Boolean

        Dim strSqlWhere = "[ID]=" & WKUn0 & " AND [CodeI]=24"

        Dim strFields() As String = {"ID", "CodeI", "DataI"}
        Dim strFieldData() As String = {WKUn0, "24", IIf(Me.mUseFamilyBarcode(1), "1", "0")}

        setUseFamilyBarcode = Me.ExecuteSql(dbCommand, intRetryCount,
                                            GetSqlTextForUpdateG(strFields, strFieldData, strSqlWhere),
                                            GetSqlTextForInsertG(strFields, strFieldData),
                                            Nothing)

        strFields = Nothing
        strFieldData = Nothing

    End Function

    ''' <summary>
    ''' Reads CodeI 25 into mUseTerminalRestriction(1); True only for DataI 1.
    ''' </summary>
    Private Sub getUseTerminalRestriction(ByRef tblGeneral As DataTable)

        Dim drWk = tblGeneral.Select("[ID]=" & WKUn0 & " AND [CodeI]=25")

        If drWk.Length > 0 Then
            Me.mUseTerminalRestriction(1) = (Me.GetInteger(drWk(0)("DataI")) = 1)
        End If

        drWk = Nothing

    End Sub

    ''' <summary>
    ''' Writes mUseTerminalRestriction(1) under CodeI 25 as 1 or 0.
    ''' </summary>
    Private Function setUseTerminalRestriction(ByRef strComputerName As String,
                                               ByRef dbCommand() As Common.DbCommand,
                                               ByRef intRetryCount As Integer) As Boolean

        Dim strSqlWhere = "[ID]=" & WKUn0 & " AND [CodeI]=25"

        Dim strFields() As String = {"ID", "CodeI", "DataI"}
        Dim strFieldData() As String = {WKUn0, "25", IIf(Me.mUseTerminalRestriction(1), "1", "0")}

        setUseTerminalRestriction = Me.ExecuteSql(dbCommand, intRetryCount,
                                                  GetSqlTextForUpdateG(strFields, strFieldData, strSqlWhere),
                                                  GetSqlTextForInsertG(strFields, strFieldData),
                                                  Nothing)

        strFields = Nothing
        strFieldData = Nothing

    End Function

    ''' <summary>
    ''' Reads the only text-valued setting in this group: CodeI 26 is taken from column DataS rather
    ''' than DataI.
    ''' </summary>
    Private Sub getDefaultReturnCode(ByRef tblGeneral As DataTable)

        Dim drWk = tblGeneral.Select("[ID]=" & WKUn0 & " AND [CodeI]=26")

        If drWk.Length > 0 Then
            ' Nothing is the GetString fallback, so an empty or unreadable DataS can leave the
            ' element set to Nothing rather than to a string.
            Me.mDefaultReturnCode(1) = Me.GetString(drWk(0)("DataS"), Nothing)
        End If

        drWk = Nothing

    End Sub

    ''' <summary>
    ''' Writes mDefaultReturnCode(1) into DataS under CodeI 26.
    ''' </summary>
    Private Function setDefaultReturnCode(ByRef strComputerName As String,
                                          ByRef dbCommand() As Common.DbCommand,
                                          ByRef intRetryCount As Integer) As Boolean

        Dim strSqlWhere = "[ID]=" & WKUn0 & " AND [CodeI]=26"

        ' DataS replaces DataI in the field list, so this row's DataI column is not part of either
        ' statement.
        Dim strFields() As String = {"ID", "CodeI", "DataS"}
        ' GetSqlStringValue turns the string into text fit for the SQL statements, whereas the
        ' flag setters insert bare 1 or 0.
        Dim strFieldData() As String = {WKUn0, "26", GetSqlStringValue(Me.mDefaultReturnCode(1))}

        setDefaultReturnCode = Me.ExecuteSql(dbCommand, intRetryCount,
                                             GetSqlTextForUpdateG(strFields, strFieldData, strSqlWhere),
                                             GetSqlTextForInsertG(strFields, strFieldData),
                                             Nothing)

        strFields = Nothing
        strFieldData = Nothing

    End Function

    ''' <summary>
    ''' Reads CodeI 27 into mAcceptUseConditionKanjisimei(1); True only for DataI 1.
    ''' </summary>
    Private Sub getAcceptUseConditionKanjisimei(ByRef tblGeneral As DataTable)

        Dim drWk = tblGeneral.Select("[ID]=" & WKUn0 & " AND [CodeI]=27")

        If drWk.Length > 0 Then
            Me.mAcceptUseConditionKanjisimei(1) = (Me.GetInteger(drWk(0)("DataI")) = 1)
        End If

        drWk = Nothing

    End Sub

    ''' <summary>
    ''' Writes mAcceptUseConditionKanjisimei(1) under CodeI 27 as 1 or 0.
    ''' </summary>
    Private Function setAcceptUseConditionKanjisimei(ByRef strComputerName As String,
                                                     ByRef dbCommand() As Common.DbCommand,
                                                     ByRef intRetryCount As Integer) As Boolean

        Dim strSqlWhere = "[ID]=" & WKUn0 & " AND [CodeI]=27"

        Dim strFields() As String = {"ID", "CodeI", "DataI"}
        Dim strFieldData() As String = {WKUn0, "27", IIf(Me.mAcceptUseConditionKanjisimei(1), "1", "0")}

        setAcceptUseConditionKanjisimei = Me.ExecuteSql(dbCommand, intRetryCount,
                                                        GetSqlTextForUpdateG(strFields, strFieldData, strSqlWhere),
                                                        GetSqlTextForInsertG(strFields, strFieldData),
                                                        Nothing)

        strFields = Nothing
        strFieldData = Nothing

    End Function

    ''' <summary>
    ''' From here on, rows are keyed by the literal 'WKU10' instead of WKUn0, and CodeI values start
    ''' at 100. Reading CodeI 100, only DataI 1 sets mAcceptUnitAction(1) True.
    ''' </summary>
    Private Sub getAcceptUnitAction(ByRef tblGeneral As DataTable)

        Dim drWk = tblGeneral.Select("[ID]='WKU10' AND [CodeI]=100")

        If drWk.Length > 0 Then
            Me.mAcceptUnitAction(1) = (Me.GetInteger(drWk(0)("DataI")) = 1)
        End If

        drWk = Nothing

    End Sub

    ''' <summary>
    ''' Writes mAcceptUnitAction(1) under ID 'WKU10', CodeI 100.
    ''' </summary>
    Private Function setAcceptUnitAction(ByRef strComputerName As String,
                                         ByRef dbCommand() As Common.DbCommand,
                                         ByRef intRetryCount As Integer) As Boolean

        Dim strSqlWhere = "[ID]='WKU10' AND [CodeI]=100"

        Dim strFields() As String = {"ID", "CodeI", "DataI"}
        ' 'WKU10' keeps its single quotes in the value array because the text is spliced directly
        ' into the generated SQL, matching the quoted form in strSqlWhere.
        Dim strFieldData() As String = {"'WKU10'", "100", IIf(Me.mAcceptUnitAction(1), "1", "0")}

        setAcceptUnitAction = Me.ExecuteSql(dbCommand, intRetryCount,
                                            GetSqlTextForUpdateG(strFields, strFieldData, strSqlWhere),
                                            GetSqlTextForInsertG(strFields, strFieldData),
                                            Nothing)

        strFields = Nothing
        strFieldData = Nothing

    End Function

    ''' <summary>
    ''' CodeI 101 uses the same 2/4 bit layout as CodeI 18: bit value 2 drives
    ''' mAcceptPrintSendLabel(1) and bit value 4 drives mAcceptPrintAddressLabel(1).
    ''' </summary>
    Private Sub getAcceptPrintLabel(ByRef tblGeneral As DataTable)

        Dim drWk = tblGeneral.Select("[ID]='WKU10' AND [CodeI]=101")

        If drWk.Length > 0 Then
            ' Example: DataI 4 gives 4 And 2 = 0 and 4 And 4 = 4, so the send label is False and
            ' the address label is True.
            Dim intWk = Me.GetInteger(drWk(0)("DataI"), 0)
            Me.mAcceptPrintSendLabel(1) = (intWk And 2) = 2
            Me.mAcceptPrintAddressLabel(1) = (intWk And 4) = 4
        End If

        drWk = Nothing

    End Sub

    ''' <summary>
    ''' Packs the two label flags into one DataI mask under ID 'WKU10', CodeI 101.
    ''' </summary>
    Private Function setAcceptPrintLabel(ByRef strComputerName As String,
                                         ByRef dbCommand() As Common.DbCommand,
                                         ByRef intRetryCount As Integer) As Boolean

        ' Example: only the address label on gives 0 Or 4 = 4; both on gives 6, which
        ' getAcceptPrintLabel decodes back to both True.
        Dim intWk As Integer = 0
        If Me.mAcceptPrintSendLabel(1) Then intWk = intWk Or 2
        If Me.mAcceptPrintAddressLabel(1) Then intWk = intWk Or 4

        Dim strSqlWhere = "[ID]='WKU10' AND [CodeI]=101"

        Dim strFields() As String = {"ID", "CodeI", "DataI"}
        Dim strFieldData() As String = {"'WKU10'", "101", intWk.ToString}

        setAcceptPrintLabel = Me.ExecuteSql(dbCommand, intRetryCount,
                                            GetSqlTextForUpdateG(strFields, strFieldData, strSqlWhere),
                                            GetSqlTextForInsertG(strFields, strFieldData),
                                            Nothing)

        strFields = Nothing
        strFieldData = Nothing

    End Function

    ''' <summary>
    ''' Unlike the other flag readers, CodeI 102 treats any nonzero DataI as True. A stored 2
    ''' therefore reads True here, but would read False under CodeI 103.
    ''' </summary>
    Private Sub getAcceptPrintCertificateHome(ByRef tblGeneral As DataTable)

        Dim drWk = tblGeneral.Select("[ID]='WKU10' AND [CodeI]=102")

        If drWk.Length > 0 Then
            Me.mAcceptPrintCertificateHome(1) = (Me.GetInteger(drWk(0)("DataI")) <> 0)
        End If

        drWk = Nothing

    End Sub

    ''' <summary>
    ''' Writes mAcceptPrintCertificateHome(1) under CodeI 102, still as 1 or 0, which the nonzero
    ''' test in the reader maps back exactly.
    ''' </summary>
    Private Function setAcceptPrintCertificateHome(ByRef strComputerName As String,
                                                   ByRef dbCommand() As Common.DbCommand,
                                                   ByRef intRetryCount As Integer) As Boolean

        Dim strSqlWhere = "[ID]='WKU10' AND [CodeI]=102"

        Dim strFields() As String = {"ID", "CodeI", "DataI"}
        Dim strFieldData() As String = {"'WKU10'", "102", IIf(Me.mAcceptPrintCertificateHome(1), "1", "0")}

        setAcceptPrintCertificateHome = Me.ExecuteSql(dbCommand, intRetryCount,
                                                      GetSqlTextForUpdateG(strFields, strFieldData, strSqlWhere),
                                                      GetSqlTextForInsertG(strFields, strFieldData),
                                                      Nothing)

        strFields = Nothing
        strFieldData = Nothing

    End Function

    ''' <summary>
    ''' Reads CodeI 103 into mAcceptReasonEnterAction(1); True only for DataI 1.
    ''' </summary>
    Private Sub getAcceptReasonEnterAction(ByRef tblGeneral As DataTable)

        Dim drWk = tblGeneral.Select("[ID]='WKU10' AND [CodeI]=103")

        If drWk.Length > 0 Then
            Me.mAcceptReasonEnterAction(1) = (Me.GetInteger(drWk(0)("DataI")) = 1)
        End If

        drWk = Nothing

    End Sub

    ''' <summary>
    ''' Writes mAcceptReasonEnterAction(1) under ID 'WKU10', CodeI 103 as 1 or 0.
    ''' </summary>
    Private Function setAcceptReasonEnterAction(ByRef strComputerName As String,
                                                ByRef dbCommand() As Common.DbCommand,
                                                ByRef intRetryCount As Integer) As Boolean

        Dim strSqlWhere = "[ID]='WKU10' AND [CodeI]=103"

        Dim strFields() As String = {"ID", "CodeI", "DataI"}
        Dim strFieldData() As String = {"'WKU10'", "103", IIf(Me.mAcceptReasonEnterAction(1), "1", "0")}

        setAcceptReasonEnterAction = Me.ExecuteSql(dbCommand, intRetryCount,
                                                   GetSqlTextForUpdateG(strFields, strFieldData, strSqlWhere),
                                                   GetSqlTextForInsertG(strFields, strFieldData),
                                                   Nothing)

        strFields = Nothing
        strFieldData = Nothing

    End Function

    ''' <summary>
    ''' Reads CodeI 104 into mAcceptUseCountPrint(1); a missing row leaves the flag as it was.
    ''' </summary>
    Private Sub getAcceptUseCountPrint(ByRef tblGeneral As DataTable)

        Dim drWk = tblGeneral.Select("[ID]='WKU10' AND [CodeI]=104")

        If drWk.Length > 0 Then
            Me.mAcceptUseCountPrint(1) = (Me.GetInteger(drWk(0)("DataI")) = 1)
        End If

        drWk = Nothing

    End Sub

    ''' <summary>
    ''' Writes mAcceptUseCountPrint(1) under CodeI 104 as 1 or 0.
    ''' </summary>
    Private Function setAcceptUseCountPrint(ByRef strComputerName As String,
                                            ByRef dbCommand() As Common.DbCommand,
                                            ByRef intRetryCount As Integer) As Boolean

        Dim strSqlWhere = "[ID]='WKU10' AND [CodeI]=104"

        Dim strFields() As String = {"ID", "CodeI", "DataI"}
        Dim strFieldData() As String = {"'WKU10'", "104", IIf(Me.mAcceptUseCountPrint(1), "1", "0")}

        setAcceptUseCountPrint = Me.ExecuteSql(dbCommand, intRetryCount,
                                               GetSqlTextForUpdateG(strFields, strFieldData, strSqlWhere),
                                               GetSqlTextForInsertG(strFields, strFieldData),
                                               Nothing)

        strFields = Nothing
        strFieldData = Nothing

    End Function

    ''' <summary>
    ''' Reads CodeI 105 into mPrintOathButtonBefore(1); True only for DataI 1.
    ''' </summary>
    Private Sub getPrintOathButtonBefore(ByRef tblGeneral As DataTable)

        Dim drWk = tblGeneral.Select("[ID]='WKU10' AND [CodeI]=105")

        If drWk.Length > 0 Then
            Me.mPrintOathButtonBefore(1) = (Me.GetInteger(drWk(0)("DataI")) = 1)
        End If

        drWk = Nothing

    End Sub

    ''' <summary>
    ''' Writes mPrintOathButtonBefore(1) under ID 'WKU10', CodeI 105 as 1 or 0.
    ''' </summary>
    Private Function setPrintOathButtonBefore(ByRef strComputerName As String,
                                              ByRef dbCommand() As Common.DbCommand,
                                              ByRef intRetryCount As Integer) As Boolean

        Dim strSqlWhere = "[ID]='WKU10' AND [CodeI]=105"

        Dim strFields() As String = {"ID", "CodeI", "DataI"}
        Dim strFieldData() As String = {"'WKU10'", "105", IIf(Me.mPrintOathButtonBefore(1), "1", "0")}

        setPrintOathButtonBefore = Me.ExecuteSql(dbCommand, intRetryCount,
                                                 GetSqlTextForUpdateG(strFields, strFieldData, strSqlWhere),
                                                 GetSqlTextForInsertG(strFields, strFieldData),
                                                 Nothing)

        strFields = Nothing
        strFieldData = Nothing

    End Function

    ''' <summary>
    ''' Reads CodeI 106 into mPrintOathButtonAbsent(1). Only DataI 1 gives True, and without a
    ''' matching row the flag keeps its prior value.
    ''' </summary>
    Private Sub getPrintOathButtonAbsent(ByRef tblGeneral As DataTable)

        Dim drWk = tblGeneral.Select("[ID]='WKU10' AND [CodeI]=106")

        If drWk.Length > 0 Then
            Me.mPrintOathButtonAbsent(1) = (Me.GetInteger(drWk(0)("DataI")) = 1)
        End If

        drWk = Nothing

    End Sub

End Class
