' Loads and saves a group of settings, each kept as its own row keyed by ID 'WKU10' plus a numeric
' CodeI, with the value in either the integer column DataI or the string column DataS. Each get
' routine filters an in-memory DataTable with the same key and, when a row exists, writes element
' 1 of the matching field array; otherwise that element keeps whatever it held. Each set routine
' reads element 1 back, builds parallel column and value arrays, derives UPDATE and INSERT text
' from them, and passes both to ExecuteSql with the shared command array and retry counter,
' returning its result. A get and set pair for one CodeI must agree on the column used.
Option Strict On

Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Data.Common

Partial Public Class SystemSetting
  Inherits SettingBasis

  ''' <summary>
  ''' Stores code 106 as 1 or 0 in DataI, taken from element 1 of mPrintOathButtonAbsent; the
  ''' command array and retry counter go by reference straight into ExecuteSql.
  ''' </summary>
  Private Function setPrintOathButtonAbsent(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer) As Boolean

    Dim columnNames() As String
    Dim success As Boolean

    ' Values line up by position with columnNames, so both arrays must keep the same order and
    ' length. The ID value carries its own quotes because the values are placed into the SQL text
    ' as literal text, while the numeric code stays unquoted.
    Dim values() As String = _
    {"'WKU10'", _
     "106", _
     CStr(IIf(mPrintOathButtonAbsent(1), "1", "0"))}

    columnNames = _
    {"ID", "CodeI", "DataI"}

    ' The update filter repeats the same ID and code placed in values, so the update touches only
    ' this setting's row, the same row the matching get routine selects. Both statements are
    ' handed over together and the Boolean from ExecuteSql becomes this function's result.
    success = ExecuteSql(dbCommand, intRetryCount, _
           GetSqlTextForUpdateG(columnNames, values, "[ID]='WKU10' AND [CodeI]=106"), GetSqlTextForInsertG(columnNames, values), Nothing)

    columnNames = Nothing
    values = Nothing

    Return success

  End Function

  ''' <summary>
  ''' Code 110 packs two flags into one integer in DataI: bit value 2 drives mDivideDefaultAll and
  ''' bit value 4 drives mDivideDefaultDouble. Unlike most readers here, 0 is passed to GetInteger
  ''' as a second argument.
  ''' </summary>
  Private Sub getDivideDefault(ByRef tblGeneral As DataTable)

    Dim dataRows() As DataRow
    Dim intData As Integer


    dataRows = tblGeneral.Select("[ID]='WKU10' AND [CodeI]=110")

    ' With no matching row, both flag elements keep their earlier values rather than being reset.
    If dataRows.Length > 0 Then

      With dataRows(0)
        intData = GetInteger(.Item("DataI"), 0)
      End With

      ' Worked example: DataI 6 gives both flags True, 2 gives only All, 4 gives only Double, and
      ' 1 or 0 give neither.
      Me.mDivideDefaultAll(1) = ((intData And 2) = 2)
      Me.mDivideDefaultDouble(1) = ((intData And 4) = 4)

    End If

    dataRows = Nothing

  End Sub

  ''' <summary>
  ''' Rebuilds the code 110 mask from the two flags alone, starting at 0. For example, All True and
  ''' Double False yields 2, and both True yields 6. Any other bits present in the stored value are
  ''' not carried into the new one, so a stored 7 is written back as 6.
  ''' </summary>
  Private Function setDivideDefault(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer) As Boolean

    Dim columnNames() As String
    Dim success As Boolean

    Dim intData As Integer = 0

    If Me.mDivideDefaultAll(1) Then
      intData = intData Or 2
    End If
    If Me.mDivideDefaultDouble(1) Then
      intData = intData Or 4
    End If

    ' The mask is written as a plain unquoted number, matching the integer DataI column.
    Dim values() As String = _
    {"'WKU10'", _
     "110", _
     intData.ToString}

    columnNames = _
    {"ID", "CodeI", "DataI"}

    success = ExecuteSql(dbCommand, intRetryCount, _
           GetSqlTextForUpdateG(columnNames, values, "[ID]='WKU10' AND [CodeI]=110"), GetSqlTextForInsertG(columnNames, values), Nothing)

    columnNames = Nothing
    values = Nothing

    Return success

  End Function

  ''' <summary>
  ''' Reads the string for code 111 from DataS into element 1 of mDivideDefaultName1, leaving it
  ''' untouched when no row exists.
  ''' </summary>
  Private Sub getDivideDefaultName1(ByRef tblGeneral As DataTable)

    Dim dataRows() As DataRow


    dataRows = tblGeneral.Select("[ID]='WKU10' AND [CodeI]=111")

    If dataRows.Length > 0 Then

      With dataRows(0)
        Me.mDivideDefaultName1(1) = GetString(.Item("DataS"))
      End With

    End If

    dataRows = Nothing

  End Sub

  ''' <summary>
  ''' Writes code 111 into DataS; the user-facing string passes through GetSqlStringValue to become
  ''' a SQL literal, unlike the hand-quoted ID.
  ''' </summary>
  Private Function setDivideDefaultName1(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer) As Boolean

    Dim columnNames() As String
    Dim success As Boolean

    Dim values() As String = _
    {"'WKU10'", _
     "111", _
     GetSqlStringValue(Me.mDivideDefaultName1(1))}

    ' Listing DataS instead of DataI means the generated statements set only the string column for
    ' this row, which is the column the matching get routine reads.
    columnNames = _
    {"ID", "CodeI", "DataS"}

    success = ExecuteSql(dbCommand, intRetryCount, _
           GetSqlTextForUpdateG(columnNames, values, "[ID]='WKU10' AND [CodeI]=111"), GetSqlTextForInsertG(columnNames, values), Nothing)

    columnNames = Nothing
    values = Nothing

    Return success

  End Function

  ''' <summary>
  ''' Same pattern as the code 111 reader, but for code 112 and mDivideDefaultName2.
  ''' </summary>
  Private Sub getDivideDefaultName2(ByRef tblGeneral As DataTable)

    Dim dataRows() As DataRow

    dataRows = tblGeneral.Select("[ID]='WKU10' AND [CodeI]=112")

    If dataRows.Length > 0 Then

      With dataRows(0)
        Me.mDivideDefaultName2(1) = GetString(.Item("DataS"))
      End With

    End If

    dataRows = Nothing

  End Sub

  ''' <summary>
  ''' Saves mDivideDefaultName2 under code 112 in DataS; the update filter and the values array must
  ''' carry the same code or the update would hit a different row.
  ''' </summary>
  Private Function setDivideDefaultName2(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer) As Boolean

    Dim columnNames() As String
    Dim success As Boolean

    Dim values() As String = _
        {"'WKU10'", _
         "112", _
         GetSqlStringValue(Me.mDivideDefaultName2(1))}

    columnNames = _
    {"ID", "CodeI", "DataS"}

    success = ExecuteSql(dbCommand, intRetryCount, _
           GetSqlTextForUpdateG(columnNames, values, "[ID]='WKU10' AND [CodeI]=112"), GetSqlTextForInsertG(columnNames, values), Nothing)

    columnNames = Nothing
    values = Nothing

    Return success

  End Function

  ''' <summary>
  ''' Code 113 counts as True only when DataI equals exactly 1; a stored 2 or -1 reads as False,
  ''' which is stricter than the readers that test for any nonzero value.
  ''' </summary>
  Private Sub getAcceptBefAgeBefore(ByRef tblGeneral As DataTable)

    Dim dataRows() As DataRow
    Dim intData As Integer

    dataRows = tblGeneral.Select("[ID]='WKU10' AND [CodeI]=113")

    If dataRows.Length > 0 Then

      With dataRows(0)
        intData = GetInteger(.Item("DataI"))
      End With

      Me.mAcceptBefAgeBefore(1) = (intData = 1)

    End If

    dataRows = Nothing

  End Sub

  ''' <summary>
  ''' Writes only 1 or 0, so a value saved here survives the exact-1 test in the reader unchanged.
  ''' </summary>
  Private Function setAcceptBefAgeBefore(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer) As Boolean

    Dim columnNames() As String
    Dim success As Boolean

    Dim values() As String = _
    {"'WKU10'", _
     "113", _
     CStr(IIf(mAcceptBefAgeBefore(1), "1", "0"))}

    columnNames = _
    {"ID", "CodeI", "DataI"}

    success = ExecuteSql(dbCommand, intRetryCount, _
           GetSqlTextForUpdateG(columnNames, values, "[ID]='WKU10' AND [CodeI]=113"), GetSqlTextForInsertG(columnNames, values), Nothing)

    columnNames = Nothing
    values = Nothing

    Return success

  End Function

  ''' <summary>
  ''' Code 114 also uses the exact-1 rule: DataI 1 gives True, any other number gives False.
  ''' </summary>
  Private Sub getAcceptAftAgeAbsent(ByRef tblGeneral As DataTable)

    Dim dataRows() As DataRow
    Dim intData As Integer

    dataRows = tblGeneral.Select("[ID]='WKU10' AND [CodeI]=114")

    If dataRows.Length > 0 Then

      With dataRows(0)
        intData = GetInteger(.Item("DataI"))
      End With

      Me.mAcceptAftAgeAbsent(1) = (intData = 1)

    End If

    dataRows = Nothing

  End Sub

  ''' <summary>
  ''' Saves mAcceptAftAgeAbsent as 1 or 0 under code 114, the only values its exact-1 reader treats
  ''' predictably.
  ''' </summary>
  Private Function setAcceptAftAgeAbsent(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer) As Boolean

    Dim columnNames() As String
    Dim success As Boolean

    Dim values() As String = _
    {"'WKU10'", _
     "114", _
     CStr(IIf(mAcceptAftAgeAbsent(1), "1", "0"))}

    columnNames = _
    {"ID", "CodeI", "DataI"}

    success = ExecuteSql(dbCommand, intRetryCount, _
           GetSqlTextForUpdateG(columnNames, values, "[ID]='WKU10' AND [CodeI]=114"), GetSqlTextForInsertG(columnNames, values), Nothing)

    columnNames = Nothing
    values = Nothing

    Return success

  End Function

  ''' <summary>
  ''' Code 115 uses the nonzero rule: DataI 1, 2 or -1 all read as True, and only 0 reads as False.
  ''' </summary>
  Private Sub getAcceptPrintSendStay(ByRef tblGeneral As DataTable)

    Dim dataRows() As DataRow
    Dim intData As Integer

    dataRows = tblGeneral.Select("[ID]='WKU10' AND [CodeI]=115")


    If dataRows.Length > 0 Then

      With dataRows(0)
        intData = GetInteger(.Item("DataI"))
      End With

      Me.mAcceptPrintSendStay(1) = (intData <> 0)

    End If


    dataRows = Nothing

  End Sub

  ''' <summary>
  ''' Saves code 115 as 1 or 0; after a save and reload any former nonzero value such as 2 becomes
  ''' 1.
  ''' </summary>
  Private Function setAcceptPrintSendStay(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer) As Boolean

    Dim columnNames() As String
    Dim success As Boolean

    Dim values() As String = _
    {"'WKU10'", _
     "115", _
     CStr(IIf(mAcceptPrintSendStay(1), "1", "0"))}

    columnNames = _
    {"ID", "CodeI", "DataI"}

    success = ExecuteSql(dbCommand, intRetryCount, _
           GetSqlTextForUpdateG(columnNames, values, "[ID]='WKU10' AND [CodeI]=115"), GetSqlTextForInsertG(columnNames, values), Nothing)

    columnNames = Nothing
    values = Nothing

    Return success

  End Function

  ''' <summary>
  ''' Reads code 116 with the nonzero rule into mAcceptPrintSendInstitution.
  ''' </summary>
  Private Sub getAcceptPrintSendInstitution(ByRef tblGeneral As DataTable)

    Dim dataRows() As DataRow
    Dim intData As Integer

    dataRows = tblGeneral.Select("[ID]='WKU10' AND [CodeI]=116")

    If dataRows.Length > 0 Then

      With dataRows(0)
        intData = GetInteger(.Item("DataI"))
      End With

      Me.mAcceptPrintSendInstitution(1) = (intData <> 0)

    End If


    dataRows = Nothing

  End Sub

  ''' <summary>
  ''' Saves code 116 as 1 or 0 through the shared update and insert path.
  ''' </summary>
  Private Function setAcceptPrintSendInstitution(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer) As Boolean

    Dim columnNames() As String
    Dim success As Boolean

    Dim values() As String = _
    {"'WKU10'", _
     "116", _
     CStr(IIf(mAcceptPrintSendInstitution(1), "1", "0"))}

    columnNames = _
    {"ID", "CodeI", "DataI"}

    success = ExecuteSql(dbCommand, intRetryCount, _
           GetSqlTextForUpdateG(columnNames, values, "[ID]='WKU10' AND [CodeI]=116"), GetSqlTextForInsertG(columnNames, values), Nothing)

    columnNames = Nothing
    values = Nothing

    Return success

  End Function

  ''' <summary>
  ''' Reads code 117 with the nonzero rule into mAcceptPrintSendPost.
  ''' </summary>
  Private Sub getAcceptPrintSendPost(ByRef tblGeneral As DataTable)

    Dim dataRows() As DataRow
    Dim intData As Integer

    dataRows = tblGeneral.Select("[ID]='WKU10' AND [CodeI]=117")

    If dataRows.Length > 0 Then

      With dataRows(0)
        intData = GetInteger(.Item("DataI"))
      End With

      Me.mAcceptPrintSendPost(1) = (intData <> 0)

    End If


    dataRows = Nothing

  End Sub

  ''' <summary>
  ''' Saves code 117 as 1 or 0.
  ''' </summary>
  Private Function setAcceptPrintSendPost(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer) As Boolean

    Dim columnNames() As String
    Dim success As Boolean

    Dim values() As String = _
    {"'WKU10'", _
     "117", _
     CStr(IIf(mAcceptPrintSendPost(1), "1", "0"))}

    columnNames = _
    {"ID", "CodeI", "DataI"}

    success = ExecuteSql(dbCommand, intRetryCount, _
           GetSqlTextForUpdateG(columnNames, values, "[ID]='WKU10' AND [CodeI]=117"), GetSqlTextForInsertG(columnNames, values), Nothing)

    columnNames = Nothing
    values = Nothing

    Return success

  End Function

  ''' <summary>
  ''' Reads code 118 with the nonzero rule into mShowPersonNumberBefore.
  ''' </summary>
  Private Sub getShowPersonNumberBefore(ByRef tblGeneral As DataTable)

    Dim dataRows() As DataRow
    Dim intData As Integer

    dataRows = tblGeneral.Select("[ID]='WKU10' AND [CodeI]=118")

    If dataRows.Length > 0 Then

      With dataRows(0)
        intData = GetInteger(.Item("DataI"))
      End With

      Me.mShowPersonNumberBefore(1) = (intData <> 0)

    End If


    dataRows = Nothing

  End Sub

  ''' <summary>
  ''' Saves code 118 as 1 or 0.
  ''' </summary>
  Private Function setShowPersonNumberBefore(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer) As Boolean

    Dim columnNames() As String
    Dim success As Boolean

    Dim values() As String = _
    {"'WKU10'", _
     "118", _
     CStr(IIf(mShowPersonNumberBefore(1), "1", "0"))}

    columnNames = _
    {"ID", "CodeI", "DataI"}

    success = ExecuteSql(dbCommand, intRetryCount, _
           GetSqlTextForUpdateG(columnNames, values, "[ID]='WKU10' AND [CodeI]=118"), GetSqlTextForInsertG(columnNames, values), Nothing)

    columnNames = Nothing
    values = Nothing

    Return success

  End Function

  ''' <summary>
  ''' Reads code 119 with the nonzero rule into mEnforceInstiTrans.
  ''' </summary>
  Private Sub getEnforceInstiTrans(ByRef tblGeneral As DataTable)

    Dim dataRows() As DataRow
    Dim intData As Integer

    dataRows = tblGeneral.Select("[ID]='WKU10' AND [CodeI]=119")

    If dataRows.Length > 0 Then

      With dataRows(0)
        intData = GetInteger(.Item("DataI"))
      End With

      Me.mEnforceInstiTrans(1) = (intData <> 0)

    End If


    dataRows = Nothing

  End Sub

  ''' <summary>
  ''' Saves code 119 as 1 or 0.
  ''' </summary>
  Private Function setEnforceInstiTrans(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer) As Boolean

    Dim columnNames() As String
    Dim success As Boolean

    Dim values() As String = _
    {"'WKU10'", _
     "119", _
     CStr(IIf(mEnforceInstiTrans(1), "1", "0"))}

    columnNames = _
    {"ID", "CodeI", "DataI"}

    success = ExecuteSql(dbCommand, intRetryCount, _
           GetSqlTextForUpdateG(columnNames, values, "[ID]='WKU10' AND [CodeI]=119"), GetSqlTextForInsertG(columnNames, values), Nothing)

    columnNames = Nothing
    values = Nothing

    Return success

  End Function

  ''' <summary>
  ''' Reads code 120 as a string from DataS; no numeric conversion is applied, so the text is kept
  ''' exactly as GetString returns it.
  ''' </summary>
  Private Sub getDivRequestVersion(ByRef tblGeneral As DataTable)

    Dim dataRows() As DataRow


    dataRows = tblGeneral.Select("[ID]='WKU10' AND [CodeI]=120")

    If dataRows.Length > 0 Then

      With dataRows(0)
        Me.mDivRequestVersion(1) = GetString(.Item("DataS"))
      End With

    End If

    dataRows = Nothing

  End Sub

  ''' <summary>
  ''' Saves code 120 as a string literal in DataS, mirroring the code 111 and 112 writers.
  ''' </summary>
  Private Function setDivRequestVersion(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer) As Boolean

    Dim columnNames() As String
    Dim success As Boolean

    Dim values() As String = _
    {"'WKU10'", _
     "120", _
     GetSqlStringValue(Me.mDivRequestVersion(1))}

    columnNames = _
    {"ID", "CodeI", "DataS"}

    success = ExecuteSql(dbCommand, intRetryCount, _
           GetSqlTextForUpdateG(columnNames, values, "[ID]='WKU10' AND [CodeI]=120"), GetSqlTextForInsertG(columnNames, values), Nothing)

    columnNames = Nothing
    values = Nothing

    Return success

  End Function


  ''' <summary>
  ''' Reads code 121 with the nonzero rule into mEtosCooperation.
  ''' </summary>
  Private Sub getEtosCooperation(ByRef tblGeneral As DataTable)

    Dim dataRows() As DataRow
    Dim intData As Integer

    dataRows = tblGeneral.Select("[ID]='WKU10' AND [CodeI]=121")

    If dataRows.Length > 0 Then

      With dataRows(0)
        intData = GetInteger(.Item("DataI"))
      End With

      Me.mEtosCooperation(1) = (intData <> 0)

    End If


    dataRows = Nothing

  End Sub

  ''' <summary>
  ''' Saves code 121 as 1 or 0.
  ''' </summary>
  Private Function setEtosCooperation(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer) As Boolean

    Dim columnNames() As String
    Dim success As Boolean

    Dim values() As String = _
    {"'WKU10'", _
     "121", _
     CStr(IIf(mEtosCooperation(1), "1", "0"))}

    columnNames = _
    {"ID", "CodeI", "DataI"}

    success = ExecuteSql(dbCommand, intRetryCount, _
           GetSqlTextForUpdateG(columnNames, values, "[ID]='WKU10' AND [CodeI]=121"), GetSqlTextForInsertG(columnNames, values), Nothing)

    columnNames = Nothing
    values = Nothing

    Return success

  End Function

  ''' <summary>
  ''' Reads code 122 with the nonzero rule into mAcceptHomeReadBarcode.
  ''' </summary>
  Private Sub getAcceptHomeReadBarcode(ByRef tblGeneral As DataTable)

    Dim dataRows() As DataRow
    Dim intData As Integer

    dataRows = tblGeneral.Select("[ID]='WKU10' AND [CodeI]=122")

    If dataRows.Length > 0 Then

      With dataRows(0)
        intData = GetInteger(.Item("DataI"))
      End With

      Me.mAcceptHomeReadBarcode(1) = (intData <> 0)

    End If


    dataRows = Nothing

  End Sub

  ''' <summary>
  ''' Saves code 122 as 1 or 0.
  ''' </summary>
  Private Function setAcceptHomeReadBarcode(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer) As Boolean

    Dim columnNames() As String
    Dim success As Boolean

    Dim values() As String = _
    {"'WKU10'", _
     "122", _
     CStr(IIf(mAcceptHomeReadBarcode(1), "1", "0"))}

    columnNames = _
    {"ID", "CodeI", "DataI"}

    success = ExecuteSql(dbCommand, intRetryCount, _
           GetSqlTextForUpdateG(columnNames, values, "[ID]='WKU10' AND [CodeI]=122"), GetSqlTextForInsertG(columnNames, values), Nothing)

    columnNames = Nothing
    values = Nothing

    Return success

  End Function

  ''' <summary>
  ''' Reads code 123 with the nonzero rule into mAbridListTitle.
  ''' </summary>
  Private Sub getAbridListTitle(ByRef tblGeneral As DataTable)

    Dim dataRows() As DataRow
    Dim intData As Integer

    dataRows = tblGeneral.Select("[ID]='WKU10' AND [CodeI]=123")

    If dataRows.Length > 0 Then

      With dataRows(0)
        intData = GetInteger(.Item("DataI"))
      End With

      Me.mAbridListTitle(1) = (intData <> 0)

    End If


    dataRows = Nothing

  End Sub

  ''' <summary>
  ''' Saves code 123 as 1 or 0.
  ''' </summary>
  Private Function setAbridListTitle(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer) As Boolean

    Dim columnNames() As String
    Dim success As Boolean

    Dim values() As String = _
    {"'WKU10'", _
     "123", _
     CStr(IIf(mAbridListTitle(1), "1", "0"))}

    columnNames = _
    {"ID", "CodeI", "DataI"}

    success = ExecuteSql(dbCommand, intRetryCount, _
           GetSqlTextForUpdateG(columnNames, values, "[ID]='WKU10' AND [CodeI]=123"), GetSqlTextForInsertG(columnNames, values), Nothing)

    columnNames = Nothing
    values = Nothing

    Return success

  End Function

  ''' <summary>
  ''' Reads code 125 with the nonzero rule into mAcceptPrintEnvelope.
  ''' </summary>
  Private Sub getAcceptPrintEnvelope(ByRef tblGeneral As DataTable)

    Dim dataRows() As DataRow
    Dim intData As Integer

    dataRows = tblGeneral.Select("[ID]='WKU10' AND [CodeI]=125")

    If dataRows.Length > 0 Then

      With dataRows(0)
        intData = GetInteger(.Item("DataI"))
      End With

      Me.mAcceptPrintEnvelope(1) = (intData <> 0)

    End If


    dataRows = Nothing

  End Sub

  ''' <summary>
  ''' Saves code 125 as 1 or 0.
  ''' </summary>
  Private Function setAcceptPrintEnvelope(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer) As Boolean

    Dim columnNames() As String
    Dim success As Boolean

    Dim values() As String = _
    {"'WKU10'", _
     "125", _
     CStr(IIf(mAcceptPrintEnvelope(1), "1", "0"))}

    columnNames = _
    {"ID", "CodeI", "DataI"}

    success = ExecuteSql(dbCommand, intRetryCount, _
           GetSqlTextForUpdateG(columnNames, values, "[ID]='WKU10' AND [CodeI]=125"), GetSqlTextForInsertG(columnNames, values), Nothing)

    columnNames = Nothing
    values = Nothing

    Return success

  End Function

  ''' <summary>
  ''' Reads code 127 with the nonzero rule into mFacilitiesVoteList.
  ''' </summary>
  Private Sub getFacilitiesVoteList(ByRef tblGeneral As DataTable)

    Dim dataRows() As DataRow
    Dim intData As Integer

    dataRows = tblGeneral.Select("[ID]='WKU10' AND [CodeI]=127")

    If dataRows.Length > 0 Then

      With dataRows(0)
        intData = GetInteger(.Item("DataI"))
      End With

      Me.mFacilitiesVoteList(1) = (intData <> 0)

    End If


    dataRows = Nothing

  End Sub

  ''' <summary>
  ''' Saves code 127 as 1 or 0.
  ''' </summary>
  Private Function setFacilitiesVoteList(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer) As Boolean

    Dim columnNames() As String
    Dim success As Boolean

    Dim values() As String = _
    {"'WKU10'", _
     "127", _
     CStr(IIf(mFacilitiesVoteList(1), "1", "0"))}

    columnNames = _
    {"ID", "CodeI", "DataI"}

    success = ExecuteSql(dbCommand, intRetryCount, _
           GetSqlTextForUpdateG(columnNames, values, "[ID]='WKU10' AND [CodeI]=127"), GetSqlTextForInsertG(columnNames, values), Nothing)

    columnNames = Nothing
    values = Nothing

    Return success

  End Function

  ''' <summary>
  ''' Reads code 128 with the nonzero rule into mSendInstitutionBDay, leaving the element as it was
  ''' when no row matches.
  ''' </summary>
  Private Sub getSendInstitutionBDay(ByRef tblGeneral As DataTable)

    Dim dataRows() As DataRow
    Dim intData As Integer

    dataRows = tblGeneral.Select("[ID]='WKU10' AND [CodeI]=128")

    If dataRows.Length > 0 Then

      With dataRows(0)
        intData = GetInteger(.Item("DataI"))
      End With

      Me.mSendInstitutionBDay(1) = (intData <> 0)

    End If


    dataRows = Nothing

  End Sub


End Class
