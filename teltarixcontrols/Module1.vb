' Shared helpers that build SQL text against master and voter tables, run it through
' AppGlobal.DB.GetDataTable, and pass results back through ByRef arguments. The lookup functions
' take keys, read only the first returned row and return True or False, using DispString to turn
' DBNull into empty text. GetBarInf fills the module-level B_cd layout that MakeBarCode reads, so
' it has to run before any barcode is built. GET_MOVEDATA_GLOBAL loads a voter table with one
' 異動日NN column per cached movement-reason code, and K_TOUJITU_YUKEN_GLOBAL and
' K_TOUJITU_TEN_GLOBAL count rows of that table with DataTable.Select filters over those columns.
' The remaining functions do check digits, age calculation, message text and small formatting
' tasks.
Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Imports System.Configuration.ConfigurationManager
Imports System.Math
Imports System.Text.RegularExpressions
Imports System.Globalization.CultureInfo

''' <summary>
''' 全体で共通に利用するグローバル関数のクラス
''' </summary>
Public Module Module1

    Public PrnDbName As String

    ''' <summary>
    ''' Barcode layout loaded by GetBarInf. Each plain field holds a digit width, which is the
    ''' character count of DataS for its CodeI row. Each _no field holds the 1-based slot that
    ''' MakeBarCode writes that item into, and 0 there means the item is left out of the barcode.
    ''' sonota records whether the CodeI 255 row has a non-null DataI.
    ''' </summary>
    Public Structure sen_ber
        Dim tk As Byte
        Dim bo As Byte
        Dim pj As Byte
        Dim gy As Byte
        Dim sx As Byte
        Dim ex As Byte
        Dim mb As Byte
        Dim kj As Byte
        Dim ch As Byte
        Dim br As Byte
        Dim tk_no As Byte
        Dim bo_no As Byte
        Dim pj_no As Byte
        Dim gy_no As Byte
        Dim sx_no As Byte
        Dim ex_no As Byte
        Dim mb_no As Byte
        Dim kj_no As Byte
        Dim ch_no As Byte
        Dim sonota As Boolean
    End Structure
    ''' <summary>
    ''' The shared layout starts all zero, so until GetBarInf has run every _no is 0 and MakeBarCode
    ''' returns an empty string. GetBarInf overwrites only the fields whose CodeI rows exist, so
    ''' values from an earlier load survive a later one.
    ''' </summary>
    Public B_cd As sen_ber

    ''' <summary>
    ''' 汎用マスタ
    ''' </summary>
    Private mIDOID() As String
    ''' <summary>
    ''' Cache for GET_MOVEDATA_GLOBAL. mIDOID holds the CodeI values of the reason codes loaded for
    ''' list kind mIDOKBN, and together they decide whether the next call reuses the list or queries
    ''' again.
    ''' </summary>
    Private mIDOKBN As ElectionListKind

    ''' <summary>
    ''' LIKE区キーワードの取得
    ''' </summary>
    Public Function keylike(ByVal fid As String, ByVal Key As String) As String
        ' Builds a prefix match as a range instead of LIKE. For fid name and Key AB the result is
        ' name>='AB' AND name<='AB' followed by Chr(255), which takes values starting with AB
        ' whose following characters sort below Chr(255). Apostrophes in Key are doubled; fid is
        ' inserted as given.
        Dim strSQL As String

        strSQL = fid & ">='" & Replace(Key, "'", "''") & "'" & _
            " AND " & fid & "<='" & Replace(Key, "'", "''") & Chr(255) & "'"

        Return strSQL
    End Function

    ''' <summary>
    ''' 共通見出しマスタの読み込み(CODE + SubCD)
    ''' </summary>
    ''' <param name="CD1">ＣＯＤキー１</param>
    ''' <param name="CD2">ＣＯＤキー２</param>
    ''' <param name="CD3">ＣＯＤキー３</param>
    ''' <param name="MS1">見出し１</param>
    ''' <param name="MS2">見出し２</param>
    ''' <param name="MS3">見出し３</param>
    ''' <returns>＞＝１：ＯＫ  ＜１：該当無し  </returns>
    Public Function GET_SEN_COM_K(ByVal CD1 As String, _
                                ByRef CD2 As String, _
                                ByRef CD3 As String, _
                                ByRef MS1 As String, _
                                ByRef MS2 As String, _
                                ByRef MS3 As String) As Boolean
        '-------------------------------------------------------------------------------
        '   共通見出しマスタの読み込み
        '-------------------------------------------------------------------------------
        '   戻り値      ＞＝１：ＯＫ
        '               ＜１：該当無し
        '-------------------------------------------------------------------------------
        Dim strSQL As String
        ' Only the first row is read and the query has no ORDER BY, so when CD2 or CD3 is blank
        ' and several rows match, the database decides which row supplies the results.
        Dim YDsSQL As DataTable = Nothing

        ' c_id is always filtered, while c_key and c_skey are added only for non-empty CD2 and
        ' CD3, so blank keys widen the search.
        strSQL = "SELECT * FROM sencom"
        strSQL = strSQL & " WHERE c_id = '" & Replace(CD1, "'", "''") & "'"

        If CD2 <> "" Then
            strSQL = strSQL & " AND c_key = '" & Replace(CD2, "'", "''") & "'"
        End If

        If CD3 <> "" Then
            strSQL = strSQL & " AND c_skey = '" & Replace(CD3, "'", "''") & "'"
        End If

        strSQL = strSQL & ";"

        YDsSQL = AppGlobal.DB.GetDataTable(strSQL)

        ' On a miss only MS1 is cleared; MS2, MS3, CD2 and CD3 keep whatever the caller passed in.
        If YDsSQL.Rows.Count < 1 Then
            MS1 = ""
            GET_SEN_COM_K = False
        Else
            ' MS2 comes from c_scd here, whereas GET_SEN_COM fills MS2 and MS3 from c_ad and
            ' c_ad1, so callers must pick the function whose columns they expect.
            MS1 = DispString(YDsSQL.Rows(0).Item("c_data"), 1, 0)
            MS2 = DispString(YDsSQL.Rows(0).Item("c_scd"), 1, 0)
            MS3 = DispString(YDsSQL.Rows(0).Item("c_ad"), 1, 0)

            ' Blank keys are written back from the matched row, so a caller that passed only CD1
            ' learns the key and subkey of the entry found. A key made only of spaces is still
            ' placed in the WHERE clause but is then overwritten here.
            If Trim(CD2) = "" Then
                CD2 = DispString(YDsSQL.Rows(0).Item("c_key"), 1, 0)
            End If
            If Trim(CD3) = "" Then
                CD3 = DispString(YDsSQL.Rows(0).Item("c_skey"), 1, 0)
            End If
            GET_SEN_COM_K = True
        End If

        YDsSQL.Dispose()
    End Function

    ''' <summary>
    ''' 共通見出しマスタの読み込み(CODE)
    ''' </summary>
    ''' <param name="CD1">ＣＯＤキー１</param>
    ''' <param name="CD2">ＣＯＤキー２</param>
    ''' <param name="CD3">ＣＯＤキー３</param>
    ''' <param name="MS1">見出し１</param>
    ''' <param name="MS2">見出し２</param>
    ''' <param name="MS3">見出し３</param>
    ''' <returns>＞＝１：ＯＫ  ＜１：該当無し  </returns>
    Public Function GET_SEN_COM(ByVal CD1 As String, _
                                ByRef CD2 As String, _
                                ByRef CD3 As String, _
                                ByRef MS1 As String, _
                                ByRef MS2 As String, _
                                ByRef MS3 As String) As Boolean
        '-------------------------------------------------------------------------------
        '   共通見出しマスタの読み込み
        '-------------------------------------------------------------------------------
        '   戻り値      ＞＝１：ＯＫ
        '               ＜１：該当無し
        '-------------------------------------------------------------------------------

        Dim strSQL As String
        ' Code 02 is handled apart: it reads 投票区マスタ keyed by c_key and ignores CD3, while every
        ' other CD1 reads sencom in the same way as GET_SEN_COM_K.
        Dim YDsSQL As DataTable = Nothing

        If CD1 = "02" Then
            strSQL = "SELECT * FROM 投票区マスタ"
            ' For 02 the c_key condition is added even when CD2 is empty, so a blank CD2 matches
            ' only a row whose c_key is the empty string.
            strSQL = strSQL & " WHERE c_key = '" & Replace(CD2, "'", "''") & "'"

            If CD2 <> "" Then
                strSQL = strSQL & " AND c_key = '" & Replace(CD2, "'", "''") & "'"
            End If

        Else
            strSQL = "SELECT * FROM sencom"
            strSQL = strSQL & " WHERE c_id = '" & Replace(CD1, "'", "''") & "'"

            If CD2 <> "" Then
                strSQL = strSQL & " AND c_key = '" & Replace(CD2, "'", "''") & "'"
            End If

            If CD3 <> "" Then
                strSQL = strSQL & " AND c_skey = '" & Replace(CD3, "'", "''") & "'"
            End If

        End If

        strSQL = strSQL & ";"

        YDsSQL = AppGlobal.DB.GetDataTable(strSQL)

        If YDsSQL.Rows.Count < 1 Then
            MS1 = ""
            GET_SEN_COM = False
        Else
            ' For 02, MS3 and CD3 are left as passed in, because only c_data, c_ad and c_key are
            ' taken from the 投票区マスタ row.
            If CD1 = "02" Then

                MS1 = DispString(YDsSQL.Rows(0).Item("c_data"), 1, 0)
                MS2 = DispString(YDsSQL.Rows(0).Item("c_ad"), 1, 0)
                If Trim(CD2) = "" Then
                    CD2 = DispString(YDsSQL.Rows(0).Item("c_key"), 1, 0)
                End If

            Else
                ' For sencom codes MS1, MS2 and MS3 come from c_data, c_ad and c_ad1, and blank
                ' keys are back-filled as in GET_SEN_COM_K.
                MS1 = DispString(YDsSQL.Rows(0).Item("c_data"), 1, 0)
                MS2 = DispString(YDsSQL.Rows(0).Item("c_ad"), 1, 0)
                MS3 = DispString(YDsSQL.Rows(0).Item("c_ad1"), 1, 0)
                If Trim(CD2) = "" Then
                    CD2 = DispString(YDsSQL.Rows(0).Item("c_key"), 1, 0)
                End If
                If Trim(CD3) = "" Then
                    CD3 = DispString(YDsSQL.Rows(0).Item("c_skey"), 1, 0)
                End If
            End If
            GET_SEN_COM = True
        End If

        YDsSQL.Dispose()
    End Function

    ''' <summary>
    ''' (証明関連)共通見出しマスタの読み込み
    ''' </summary>
    ''' <returns>＞＝１：ＯＫ  ＜１：該当無し</returns>
    Public Function GET_SEN_COM8(ByVal CD1 As String, _
                                    ByRef CD2 As String, _
                                    ByRef CD3 As String, _
                                    ByRef MS1 As String _
                                    ) As Boolean
        '-------------------------------------------------------------------------------
        '   共通見出しマスタの読み込み
        '-------------------------------------------------------------------------------
        '   戻り値      ＞＝１：ＯＫ
        '               ＜１：該当無し
        '-------------------------------------------------------------------------------

        Dim strSQL As String
        ' Unlike the other sencom readers, CD3 filters on C_DATA rather than C_SKEY and MS1 is
        ' taken from c_skey. The lookup therefore runs in reverse: given the data text, it returns
        ' the subkey.
        Dim YDsSQL As DataTable = Nothing

        strSQL = "SELECT * FROM sencom"
        strSQL = strSQL & " WHERE C_ID = '" & Replace(CD1, "'", "''") & "'"

        If CD2 <> "" Then
            strSQL = strSQL & " AND C_KEY = '" & Replace(CD2, "'", "''") & "'"
        End If

        If CD3 <> "" Then
            strSQL = strSQL & " AND C_DATA = '" & Replace(CD3, "'", "''") & "'"
        End If

        strSQL = strSQL & ";"

        YDsSQL = AppGlobal.DB.GetDataTable(strSQL)

        If YDsSQL.Rows.Count < 1 Then
            MS1 = ""
            GET_SEN_COM8 = False
        Else
            MS1 = DispString(YDsSQL.Rows(0).Item("c_skey"), 1, 0)

            If Trim(CD2) = "" Then
                CD2 = DispString(YDsSQL.Rows(0).Item("c_key"), 1, 0)
            End If
            If Trim(CD3) = "" Then
                ' A blank CD3 is filled from c_data of the first match, so after a key-only search
                ' the caller holds both the data text and, in MS1, its subkey.
                CD3 = DispString(YDsSQL.Rows(0).Item("c_data"), 1, 0)
            End If
            GET_SEN_COM8 = True
        End If

        YDsSQL.Dispose()
    End Function

    ''' <summary>
    ''' 共通見出しマスタの読み込み
    ''' </summary>
    ''' <returns>＞＝１：ＯＫ  ＜１：該当無し</returns>
    Public Function GET_SEN_COM3(ByVal CD1 As String, _
                                    ByRef CD2 As String, _
                                    ByRef CD3 As String, _
                                    ByRef MS1 As String, _
                                    ByRef Lv As String _
                                    ) As Boolean
        '-------------------------------------------------------------------------------
        '   共通見出しマスタの読み込み
        '-------------------------------------------------------------------------------
        '   戻り値      ＞＝１：ＯＫ
        '               ＜１：該当無し
        '-------------------------------------------------------------------------------

        Dim strSQL As String
        ' Uses the same key handling as GET_SEN_COM_K but returns c_seki in MS1 and c_wk in Lv; on
        ' a miss Lv is left unchanged.
        Dim YDsSQL As DataTable = Nothing

        strSQL = "SELECT * FROM sencom"
        strSQL = strSQL & " WHERE C_ID = '" & Replace(CD1, "'", "''") & "'"

        If CD2 <> "" Then
            strSQL = strSQL & " AND C_KEY = '" & Replace(CD2, "'", "''") & "'"
        End If

        If CD3 <> "" Then
            strSQL = strSQL & " AND C_SKEY = '" & Replace(CD3, "'", "''") & "'"
        End If

        strSQL = strSQL & ";"

        YDsSQL = AppGlobal.DB.GetDataTable(strSQL)

        If YDsSQL.Rows.Count < 1 Then
            MS1 = ""
            GET_SEN_COM3 = False
        Else
            MS1 = DispString(YDsSQL.Rows(0).Item("c_seki"), 1, 0)
            Lv = DispString(YDsSQL.Rows(0).Item("c_wk"), 1, 0)

            If Trim(CD2) = "" Then
                CD2 = DispString(YDsSQL.Rows(0).Item("c_key"), 1, 0)
            End If
            If Trim(CD3) = "" Then
                CD3 = DispString(YDsSQL.Rows(0).Item("c_skey"), 1, 0)
            End If
            GET_SEN_COM3 = True
        End If

        YDsSQL.Dispose()
    End Function

    ''' <summary>
    ''' 共通見出しマスタの読み込み
    ''' </summary>
    ''' <param name="CD1">ＣＯＤキー１</param>
    ''' <param name="CD2">ＣＯＤキー２</param>
    ''' <param name="CD3">ＣＯＤキー３</param>
    ''' <param name="MS1">見出し１</param>
    ''' <returns>＞＝１：ＯＫ  ＜１：該当無し  </returns>
    Public Function GET_SEN_COM4(ByVal CD1 As String, _
                                ByRef CD2 As String, _
                                ByRef CD3 As String, _
                                ByRef MS1 As String) As Boolean

        Dim strSQL As String
        ' Returns only c_data and never writes back CD2 or CD3, so blank keys stay blank after the
        ' call.
        Dim YDsSQL As DataTable = Nothing

        ' For 02, CD3 plays no part, and a blank CD2 matches only an empty c_key.
        If CD1 = "02" Then
            strSQL = "SELECT * FROM 投票区マスタ"
            strSQL = strSQL & " WHERE c_key = '" & Replace(CD2, "'", "''") & "'"
            strSQL = strSQL & ";"

        Else
            strSQL = "SELECT * FROM sencom"
            strSQL = strSQL & " WHERE c_id = '" & Replace(CD1, "'", "''") & "'"
            If CD2 <> "" Then
                strSQL = strSQL & " AND c_key = '" & Replace(CD2, "'", "''") & "'"
            End If

            If CD3 <> "" Then
                strSQL = strSQL & " AND c_skey = '" & Replace(CD3, "'", "''") & "'"
            End If
            strSQL = strSQL & ";"
        End If

        YDsSQL = AppGlobal.DB.GetDataTable(strSQL)

        If YDsSQL.Rows.Count < 1 Then
            MS1 = ""
            GET_SEN_COM4 = False
        Else
            MS1 = DispString(YDsSQL.Rows(0).Item("c_data"), 1, 0)
            GET_SEN_COM4 = True
        End If

        YDsSQL.Dispose()
    End Function

    ''' <summary>
    ''' 汎用マスタの読み込み
    ''' </summary>
    ''' <param name="CD1">ID</param>
    ''' <param name="CD2">CODE</param>
    ''' <param name="CD3">SUBCODE</param>
    ''' <param name="MS1">データ１</param>
    ''' <param name="MS2">データ2</param>
    ''' <param name="MS3">データ3</param>
    ''' <returns>TRUE 該当アリ FALSE 該当無し</returns>
    Public Function GET_MST(ByVal CD1 As String, _
                            ByVal CD2 As String, _
                            ByVal CD3 As String, _
                            ByRef MS1 As String, _
                            ByRef MS2 As String, _
                            ByRef MS3 As String) As Boolean

        Dim strSQL As String
        ' CodeI is compared as a number. CInt(Val(CD2)) turns 12 and 12abc into 12, and turns
        ' non-numeric text into 0, so such a CD2 looks for CodeI 0 rather than being skipped.
        Dim YDsSQL As DataTable = Nothing

        strSQL = "SELECT * FROM 汎用マスタ"
        strSQL = strSQL & " WHERE [ID] = '" & Replace(CD1, "'", "''") & "'"
        If CD2 <> "" Then
            strSQL = strSQL & " AND [CodeI] = " & CInt(Val(CD2)) & ""
        End If
        If CD3 <> "" Then
            strSQL = strSQL & " AND [CodeS] = '" & Replace(CD3, "'", "''") & "'"
        End If
        ' Ordering by CodeI means that when CD2 is blank the returned entry is one with the lowest
        ' CodeI.
        strSQL = strSQL & " ORDER BY [CodeI]"
        strSQL = strSQL & ";"

        YDsSQL = AppGlobal.DB.GetDataTable(strSQL)


        'コマンド実行
        If YDsSQL.Rows.Count < 1 Then
            ' A miss clears all three outputs, unlike the sencom readers, which clear only MS1.
            MS1 = ""
            MS2 = ""
            MS3 = ""
            GET_MST = False
        Else
            ' MS1 receives DataI, MS2 DataS and MS3 DataD, each as trimmed text.
            MS1 = DispString(YDsSQL.Rows(0).Item("DataI"), 1, 0)
            MS2 = DispString(YDsSQL.Rows(0).Item("DataS"), 1, 0)
            MS3 = DispString(YDsSQL.Rows(0).Item("DataD"), 1, 0)
            GET_MST = True
        End If

        YDsSQL.Dispose()

    End Function

    ''' <summary>
    ''' 汎用マスタの一覧読み込み
    ''' </summary>
    ''' <param name="CD1">ID</param>
    ''' <param name="CD2">CODE</param>
    ''' <param name="MS1">データS</param>
    ''' <param name="MS2">データI</param>
    ''' <param name="MS3">データD</param>
    ''' <returns> 件数</returns>
    Public Function GET_MST_LIST(ByVal CD1 As Object, _
                                ByRef CD2 As Object, _
                                ByRef MS1 As Object, _
                                ByRef MS2 As Object, _
                                ByRef MS3 As Object _
                                ) As Short
        Dim strSQL As String
        ' The output arrays are passed as Object and indexed by late binding. Each must already be
        ' an array with at least as many elements as there are matching rows; a shorter one raises
        ' an index error part-way and leaves the earlier elements filled.
        Dim YDsSQL As DataTable = Nothing
        Dim I As Integer

        strSQL = "SELECT * FROM 汎用マスタ"
        strSQL = strSQL & " WHERE [ID] = '" & Replace(Convert.ToString(CD1), "'", "''") & "'"
        strSQL = strSQL & " ORDER BY [CodeI] "
        strSQL = strSQL & ";"

        YDsSQL = AppGlobal.DB.GetDataTable(strSQL)

        'コマンド実行
        GET_MST_LIST = 0
        ' The function's own value is both the write index and the count, so after N rows it
        ' equals N and rows sit in elements 0 to N-1. The result type is Short, so it cannot count
        ' past 32767.
        If YDsSQL.Rows.Count > 0 Then
            For I = 0 To YDsSQL.Rows.Count - 1
                ' Element i of every array comes from the same row in CodeI order: CD2 gets CodeI,
                ' MS1 CodeS, MS2 DataI and MS3 DataS.
                CD2(GET_MST_LIST) = DispString(YDsSQL.Rows(I).Item("CodeI"), 1, 0)
                MS1(GET_MST_LIST) = DispString(YDsSQL.Rows(I).Item("CodeS"), 1, 0)
                MS2(GET_MST_LIST) = DispString(YDsSQL.Rows(I).Item("DataI"), 1, 0)
                MS3(GET_MST_LIST) = DispString(YDsSQL.Rows(I).Item("DataS"), 1, 0)
                GET_MST_LIST = GET_MST_LIST + 1
            Next
        End If

        YDsSQL.Dispose()

    End Function

    ''' <summary>
    ''' 汎用マスタの一覧読み込み
    ''' </summary>
    ''' <param name="CD1">ID</param>
    ''' <param name="CD2">CODE</param>
    ''' <param name="MS1">データS</param>
    ''' <param name="MS2">データI</param>
    ''' <param name="MS3">データD</param>
    ''' <returns>件数</returns>
    Public Function GET_MST_LIST2(ByVal CD1 As Object, _
                            ByVal CD2 As Object, _
                            ByRef MS1 As Object, _
                            ByRef MS2 As Object, _
                            ByRef MS3 As Object _
                            ) As Short
        ' Works like GET_MST_LIST but is restricted to one CodeI, CInt(Val(CD2)) with 0 for
        ' non-numeric text, so it lists the CodeS entries under that code; CD2 is not written
        ' back.
        Dim strSQL As String
        Dim YDsSQL As DataTable = Nothing
        Dim I As Integer

        strSQL = "SELECT * FROM 汎用マスタ"
        strSQL = strSQL & " WHERE [ID] = '" & Replace(Convert.ToString(CD1), "'", "''") & "'"
        strSQL = strSQL & " AND [CodeI] = " & CInt(Val(CD2))
        strSQL = strSQL & " ORDER BY [CodeI] "
        strSQL = strSQL & ";"

        YDsSQL = AppGlobal.DB.GetDataTable(strSQL)

        'コマンド実行
        GET_MST_LIST2 = 0
        If YDsSQL.Rows.Count > 0 Then
            For I = 0 To YDsSQL.Rows.Count - 1
                ' Arrays are filled from index 0 with CodeS, DataI and DataS. Since CodeI is
                ' fixed, the ORDER BY leaves the order of these rows to the database.
                MS1(GET_MST_LIST2) = DispString(YDsSQL.Rows(I).Item("CodeS"), 1, 0)
                MS2(GET_MST_LIST2) = DispString(YDsSQL.Rows(I).Item("DataI"), 1, 0)
                MS3(GET_MST_LIST2) = DispString(YDsSQL.Rows(I).Item("DataS"), 1, 0)
                GET_MST_LIST2 = GET_MST_LIST2 + 1
            Next
        End If
        YDsSQL.Dispose()
    End Function

    ''' <summary>
    ''' PollsNameの取得
    ''' </summary>
    Public Function GET_PollsName(ByVal CD1 As String) As String
        Dim strSQL As String
        Dim YDsSQL As DataTable = Nothing

        ' Returns the c_data of the 投票区マスタ row with this c_key, or an empty string when there is
        ' none, so an empty result is both a miss and a stored empty name.
        strSQL = "SELECT * FROM 投票区マスタ WHERE c_key = '" & Replace(CD1, "'", "''") & "'"
        strSQL = strSQL & ";"

        YDsSQL = AppGlobal.DB.GetDataTable(strSQL)

        If YDsSQL.Rows.Count < 1 Then
            GET_PollsName = ""
        Else
            GET_PollsName = DispString(YDsSQL.Rows(0).Item("c_data"), 1, 0)
        End If

        YDsSQL.Dispose()

    End Function

    ''' <summary>
    ''' バーコード設計マスタからバーコード情報の取得
    ''' </summary>
    Public Function GetBarInf() As Boolean
        Dim strSQL As String
        Dim YDsSQL As DataTable = Nothing
        Dim sErr As Exception = Nothing
        ' False stays the result unless the table has at least one row, even if no row carries a
        ' known CodeI.
        GetBarInf = False
        Dim I As Integer

        Try
            strSQL = "SELECT * FROM バーコード設計マスタ;"
            YDsSQL = AppGlobal.DB.GetDataTable(strSQL)

            ' Each CodeI from 0 to 7 sets one item: its width is the character count of DataS,
            ' whose content is not used, and its slot is Val(DataI). Codes 6 and 7 go to kj and
            ' mb, which MakeBarCode reads from strData(6) and strData(7). Rows with any other code
            ' are ignored.
            If YDsSQL.Rows.Count > 0 Then
                For I = 0 To YDsSQL.Rows.Count - 1
                    ' Example: a row with CodeI 1, a five-character DataS and DataI 2 gives bo = 5
                    ' and bo_no = 2, so strData(1) is zero-padded to five digits and placed in the
                    ' second slot.
                    If DispString(YDsSQL.Rows(I).Item("CodeI"), 1, 0) = "0" Then
                        ' A width above 255, or a Val(DataI) outside 0 to 255, does not fit the
                        ' Byte fields and raises an overflow, which is rethrown after cleanup.
                        B_cd.tk = Len(DispString(YDsSQL.Rows(I).Item("DataS"), 1, 0))
                        B_cd.tk_no = Val(DispString(YDsSQL.Rows(I).Item("DataI"), 1, 0))
                    End If
                    If DispString(YDsSQL.Rows(I).Item("CodeI"), 1, 0) = "1" Then
                        B_cd.bo = Len(DispString(YDsSQL.Rows(I).Item("DataS"), 1, 0))
                        B_cd.bo_no = Val(DispString(YDsSQL.Rows(I).Item("DataI"), 1, 0))
                    End If
                    If DispString(YDsSQL.Rows(I).Item("CodeI"), 1, 0) = "2" Then
                        B_cd.pj = Len(DispString(YDsSQL.Rows(I).Item("DataS"), 1, 0))
                        B_cd.pj_no = Val(DispString(YDsSQL.Rows(I).Item("DataI"), 1, 0))
                    End If
                    If DispString(YDsSQL.Rows(I).Item("CodeI"), 1, 0) = "3" Then
                        B_cd.gy = Len(DispString(YDsSQL.Rows(I).Item("DataS"), 1, 0))
                        B_cd.gy_no = Val(DispString(YDsSQL.Rows(I).Item("DataI"), 1, 0))
                    End If
                    If DispString(YDsSQL.Rows(I).Item("CodeI"), 1, 0) = "4" Then
                        B_cd.sx = Len(DispString(YDsSQL.Rows(I).Item("DataS"), 1, 0))
                        B_cd.sx_no = Val(DispString(YDsSQL.Rows(I).Item("DataI"), 1, 0))
                    End If
                    If DispString(YDsSQL.Rows(I).Item("CodeI"), 1, 0) = "5" Then
                        B_cd.ex = Len(DispString(YDsSQL.Rows(I).Item("DataS"), 1, 0))
                        B_cd.ex_no = Val(DispString(YDsSQL.Rows(I).Item("DataI"), 1, 0))
                    End If
                    If DispString(YDsSQL.Rows(I).Item("CodeI"), 1, 0) = "6" Then
                        B_cd.kj = Len(DispString(YDsSQL.Rows(I).Item("DataS"), 1, 0))
                        B_cd.kj_no = Val(DispString(YDsSQL.Rows(I).Item("DataI"), 1, 0))
                    End If
                    If DispString(YDsSQL.Rows(I).Item("CodeI"), 1, 0) = "7" Then
                        B_cd.mb = Len(DispString(YDsSQL.Rows(I).Item("DataS"), 1, 0))
                        B_cd.mb_no = Val(DispString(YDsSQL.Rows(I).Item("DataI"), 1, 0))
                    End If

                    ' The 255 row carries only a flag: sonota is True when its DataI is not null,
                    ' whatever the value.
                    If DispString(YDsSQL.Rows(I).Item("CodeI"), 1, 0) = "255" Then
                        B_cd.sonota = Not (IsDBNull(YDsSQL.Rows(I).Item("DataI")))
                    End If
                Next
                GetBarInf = True
            End If

        Catch ex As Exception
            ' The exception is held rather than thrown at once so that the table is disposed
            ' first. It is then thrown to the caller, and B_cd keeps whatever rows were applied
            ' before the failure.
            sErr = ex
        End Try

        If Not YDsSQL Is Nothing Then
            YDsSQL.Dispose()
            YDsSQL = Nothing
        End If

        If Not sErr Is Nothing Then Throw sErr '処理中にエラーがあれば再スロー
    End Function

    ''' <summary>
    ''' バーコードのチェックデジット
    ''' </summary>
    ''' <param name="BER">バーコード</param>
    ''' <returns>チェックデジット</returns>
    Public Function c_degit(ByRef BER As String) As String

        Dim Len_3 As Short = Len(BER)
        If Len_3 < 12 Then
            ' Zeros are appended and the result is cut to 12 characters. Because BER is ByRef, the
            ' caller's string changes too.
            BER = Left(BER & "00000", 12)
        End If

        Dim c_sum As Short
        Dim c_i As Byte

        c_sum = 0
        ' Weighted sum over the first 12 characters: odd positions count once and even positions
        ' three times. Characters beyond 12 are ignored, and a non-digit makes CShort throw.
        For c_i = 1 To 12
            Dim w0 As Short = CShort(Mid(BER, c_i, 1))
            If c_i Mod 2 <> 0 Then ' ODD
                c_sum += w0
            Else
                c_sum += w0 * 3
            End If
        Next
        Dim strx As String
        ' Str puts a leading space before a non-negative number, which Trim removes before the
        ' last digit of the sum is taken.
        strx = Right(Trim(Str(c_sum)), 1)
        ' The check digit is 10 minus that last digit, with 10 turned into 0. Example:
        ' 000000000001 has a 1 at even position 12, so the sum is 3 and the result is 7; a sum of
        ' 40 gives 10, which becomes 0.
        c_sum = 10 - CShort(strx)

        If c_sum = 10 Then
            c_sum = 0
        End If
        c_degit = Trim(Str(c_sum))

    End Function

    ''' <summary>
    ''' データの表示変換処理
    ''' </summary>
    ''' <param name="CD">CDデータ</param>
    ''' <param name="KATA">１：文字列、２：数(ZERO)、３：数(SPACE)</param>
    ''' <param name="Leg">長さ　０：トリム無し</param>
    Public Function DispString(ByVal CD As Object, Optional ByRef KATA As Byte = 1, Optional ByRef Leg As Short = 0) As String
        '-------------------------------------------------------------------------------
        '   データの表示変換処理
        '-------------------------------------------------------------------------------

        Dim WorkDisp As String

        ' Any KATA other than 1, 2 or 3, and KATA 2 or 3 with Leg 0 or less, leave this empty
        ' string as the result.
        DispString = ""
        Select Case KATA
            Case 1
                ' Text mode: DBNull becomes an empty string, and anything else is converted to a
                ' string and trimmed on both sides.
                If IsDBNull(CD) Then
                    DispString = ""
                Else
                    DispString = Trim(CD)
                End If
            Case 2
                ' Zero-pad mode: the value is right-trimmed and zeros are prepended until it is
                ' Leg characters long. A value already Leg long or longer is returned whole, not
                ' cut. Example: 42 with Leg 5 gives 00042, and DBNull with Leg 3 gives 000.
                If Leg > 0 Then
                    If IsDBNull(CD) Then
                        WorkDisp = ""
                        For c_wLen As Short = 1 To Leg
                            WorkDisp = "0" & WorkDisp
                        Next c_wLen
                        DispString = WorkDisp
                    Else
                        WorkDisp = RTrim(CD)
                        For c_wLen As Short = 1 To Leg - Len(WorkDisp)
                            WorkDisp = "0" & WorkDisp
                        Next c_wLen
                        DispString = WorkDisp
                    End If
                End If
            Case 3
                ' Space-pad mode right-aligns the same way with spaces: 42 with Leg 5 gives three
                ' spaces and then 42.
                If Leg > 0 Then
                    If IsDBNull(CD) Then
                        WorkDisp = ""
                        For c_wLen As Short = 1 To Leg
                            WorkDisp = " " & WorkDisp
                        Next c_wLen
                        DispString = WorkDisp
                    Else
                        WorkDisp = RTrim(CD)
                        For c_wLen As Short = 1 To Leg - Len(WorkDisp)
                            WorkDisp = " " & WorkDisp
                        Next c_wLen
                        DispString = WorkDisp
                    End If
                End If
        End Select
    End Function

    ''' <summary>
    ''' データの表示変換処理(数)
    ''' </summary>
    Public Function DispNumber(ByVal CD As Object) As Integer
        '-------------------------------------------------------------------------------
        '   データの表示変換処理(数)
        '-------------------------------------------------------------------------------
        If IsDBNull(CD) Then
            ' -1 stands for both DBNull and non-numeric input, so a stored -1 cannot be told apart
            ' from a missing value. CInt rounds fractions to the nearest integer, with halves
            ' going to even, and a number outside the Integer range raises an overflow.
            DispNumber = -1
        ElseIf IsNumeric(CD) Then
            DispNumber = CInt(CD)
        Else
            DispNumber = -1
        End If
    End Function

    ''' <summary>
    ''' データの表示変換処理
    ''' </summary>
    ''' <param name="CD">CDデータ</param>
    ''' <param name="Max">TRUE:最大値 FALSE:最小値</param>
    Public Function DispDate(ByVal CD As Object, Optional ByVal Max As Boolean = False) As Date
        '-------------------------------------------------------------------------------
        '   データの表示変換処理
        '-------------------------------------------------------------------------------
        If IsDBNull(CD) Then
            ' DBNull always yields MinValue whatever Max says. Max only picks the fallback for
            ' text that AppGlobal.Format.TryParseDate rejects, so a caller can treat an unreadable
            ' end date as open-ended.
            DispDate = DateTime.MinValue
        Else
            Dim sTmp As String
            Dim dtTmp As DateTime

            ' The object is converted to text by late binding before parsing, so a stored Date
            ' value is first turned into a string.
            sTmp = CD
            If AppGlobal.Format.TryParseDate(sTmp, dtTmp) Then
                DispDate = dtTmp
            Else
                If Max Then
                    DispDate = DateTime.MaxValue
                Else
                    DispDate = DateTime.MinValue
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' データの表示変換処理(数)
    ''' </summary>
    Public Function DispLong(ByVal CD As Object) As Long
        '-------------------------------------------------------------------------------
        '   データの表示変換処理(数)
        '-------------------------------------------------------------------------------
        If IsDBNull(CD) Then
            ' Follows the same rules as DispNumber but converts to Long, so larger numbers fit; -1
            ' again marks both DBNull and non-numeric input.
            DispLong = -1
        ElseIf IsNumeric(CD) Then
            DispLong = CLng(CD)
        Else
            DispLong = -1
        End If
    End Function


    ''' <summary>
    ''' 文字列数値判定 (半角数値文字判定)
    ''' </summary>
    Public Function StringNum(ByVal CD As String) As String
        '-------------------------------------------------------------------------------
        '  文字列数値判定
        '-------------------------------------------------------------------------------

        Dim str_s As String
        Dim WW As Short

        If IsDBNull(CD) Then
            StringNum = ""
            Exit Function
        End If

        ' Keeps the half-width characters 0 to 9 in order and drops everything else, including
        ' full-width digits: 03-1234 (x) becomes 031234. An empty or Nothing input returns an
        ' empty string.
        str_s = ""
        If Not CD = "" Then
            For WW = 1 To Len(CD)
                Select Case Mid(CD, WW, 1)
                    Case "1"
                        str_s &= ("1")
                    Case "2"
                        str_s &= ("2")
                    Case "3"
                        str_s &= ("3")
                    Case "4"
                        str_s &= ("4")
                    Case "5"
                        str_s &= ("5")
                    Case "6"
                        str_s &= ("6")
                    Case "7"
                        str_s &= ("7")
                    Case "8"
                        str_s &= ("8")
                    Case "9"
                        str_s &= ("9")
                    Case "0"
                        str_s &= ("0")
                End Select
            Next
        End If

        StringNum = str_s

    End Function

    ''' <summary>
    ''' Windows エラーメッセージを戻す
    ''' </summary>
    ''' <param name="strMsg">メッセージ</param>
    ''' <param name="strErrNo">エラー番号</param>
    ''' <param name="intErrAns">エラーメッセージ種別(MsgBox定数)</param>
    ''' <returns>エラーメッセージ</returns>
    Public Function gMsgBox(ByVal strMsg As String, ByVal strErrNo As String, Optional ByRef intErrAns As Short = 0) As String


        ' This is the only assignment to intErrAns, so a caller reading it back always gets 0.
        intErrAns = 0

        ' An empty code returns an empty string without looking at strMsg.
        If Len(strErrNo) = 0 Then
            Return ""

        Else
            Dim ErrKBN As Short

            Select Case Mid(strErrNo, 1, 1)
                Case "A"
                    ErrKBN = 64
                Case "B"
                    ErrKBN = 36
                Case "S"
                    ErrKBN = 16
                Case Else
                    ErrKBN = 32
            End Select
            Dim austr As String

            ' A000, B000, S000 and A100 return strMsg unchanged. Many other codes put strMsg
            ' before or inside fixed text, so strMsg should be the name of the item or action
            ' being reported.
            Select Case (strErrNo)
                Case "A000"
                    austr = strMsg

                Case "A001"
                    austr = "バーコード読込みに失敗しました。" & vbCrLf & _
                            "数回駄目なら、手入力して下さい。"
                Case "A002"
                    austr = "該当件数が多すぎます。" & vbCrLf & "検索条件を追加してください。"
                Case "A003"
                    austr = "令３４の２の証明書（引続証明書）の提示が必要です。"
                Case "A004"
                    austr = "投票受理できない選挙に受付処理をしました。"
                Case "A005"
                    austr = "検索条件を１つ以上入力してください。"
                Case "A006"
                    austr = "取消を行えない選挙に取消を行いました。"
                Case "A007"
                    austr = "次行は、ありませんでした。"
                Case "A008"
                    austr = "前行は、ありませんでした。"
                Case "A009"
                    austr = "受付可能な選挙がありませんでした。"
                Case "A010"
                    austr = "対象選挙がありませんでした。"
                Case "A011"
                    austr = "同一内容は、設定できません。"
                Case "A012"
                    austr = "入力時間が不正です。"
                Case "A013"
                    austr = "同一地区コードは、設定できません。"
                Case "A015"
                    austr = "該当データがありませんでした。"
                Case "A115"
                    austr = strMsg & "の該当データがありませんでした。"
                Case "A016"
                    austr = "正常に終了しました。" & strMsg
                Case "A017"
                    austr = "選挙人が特定されていません。"
                Case "A018"
                    austr = "執行日を選択してください。"
                Case "A118"
                    austr = strMsg & "を選択してください。"
                Case "A019"
                    austr = "入力値が正しくありません。" & vbCrLf & strMsg
                Case "A119"
                    austr = strMsg & "の入力が正しくありません。"
                Case "A020"
                    austr = "速報時間設定数は、最大１６個までです。"
                Case "A021"
                    austr = "対象のファイルが見つかりません。"
                Case "A022"
                    austr = "年代区切設定数は、最大２０個までです。"
                Case "A023"
                    austr = "同一年代は、設定できません。"
                Case "A024"
                    austr = "数字以外の文字が入力されています。"
                Case "A025"
                    austr = "SERVERﾓｰﾄﾞで「ﾘｰﾀﾞｰ使用しない」は、設定できません。"
                Case "A026"
                    austr = "選挙が選択されていません。"
                Case "A027"
                    austr = "この方は船員です。" & vbCrLf & "外票処理が出来ます。"
                Case "A028"
                    austr = "この方は船員です。" & vbCrLf & "船員区分を入力して下さい。"
                Case "A029"
                    austr = "ここには作成出来ません。"
                Case "A030"
                    austr = "必須項目が未入力です。"
                Case "A130"
                    austr = strMsg & "が未入力です。"
                Case "A031"
                    austr = "性別は１か２です。"
                Case "A032"
                    austr = "【tellact***.mdb】を指定して下さい。"
                Case "A033"
                    austr = strMsg & "が設定されていません。"
                Case "A034"
                    austr = strMsg & "が違います。"
                Case "A035"
                    austr = strMsg & "入力をお願いします。"
                Case "A036"
                    austr = strMsg & "入力が終了しています。"
                Case "A037"
                    austr = "正常に終了しました。" & vbCrLf & "続いて次の" & strMsg & "に入ります。"
                Case "A038"
                    austr = "再度実行を試みるか、ソフトを再起動してから実行して下さい。"

                Case "A099"
                    austr = strMsg & "処理を中止しました。"

                Case "A100"
                    austr = strMsg

                Case "B000"
                    austr = strMsg

                Case "B001"
                    austr = "内容のクリアを行いますが、" & vbCrLf & "宜しいですか？"
                Case "B002"
                    austr = "更新しますか？"
                Case "B003"
                    austr = strMsg & "を初期化しますか？"
                Case "B004"
                    austr = strMsg & "の受付処理を行います。" & vbCrLf & "よろしいですか？"
                Case "B005"
                    austr = "全ての選挙に適用しますか"
                Case "B006"
                    austr = "取消処理を行ってよろしいですか"
                Case "B007"
                    austr = strMsg & "処理を続けて宜しいですか？"
                Case "B008"
                    austr = strMsg & " 執行選挙の更新処理を行いますが、" & vbCrLf & "よろしいですか"
                Case "B009"
                    austr = "切断処理を行いますが、よろしいですか？"
                Case "B010"
                    austr = strMsg & "登録した内容を削除して宜しいですか？"
                Case "B011"
                    austr = strMsg & "登録して宜しいですか？"
                Case "B012"
                    austr = strMsg & "の準備は宜しいですか？"
                Case "B013"
                    austr = strMsg & "処理を行います。" & vbCrLf & "宜しいですか？"
                Case "B014"
                    austr = "選挙人属性がこの処理と一致しません。" & vbCrLf & "処理を続けますか？"
                Case "B015"
                    austr = strMsg & "は処理済みですが、再度行いますか？"

                Case "S000"
                    austr = strMsg

                Case "S001"
                    austr = "補助者は３名以上選択できません"
                Case "S002"
                    austr = "サーバーのデータベースに、接続が出来ません。"
                Case "S102"
                    austr = strMsg & "に、接続が出来ません。"
                Case "S103"
                    austr = strMsg & "が正常に行われませんでした！" & vbCrLf & "もう一度 お願います。"
                Case "S104"
                    austr = strMsg & "が正常に行われませんでした！" & vbCrLf & "以後の処理を続行します。"
                Case "S004"
                    austr = "既に投票済みです。" & vbCrLf & "強制的に反映する場合は、当日投票を取消して下さい。"
                Case "S005"
                    austr = "投票できない選挙に受付処理をしました。"
                Case "S006"
                    austr = "対象選挙がありませんでした。"
                Case "S007"
                    austr = "取消を行えない選挙に取消を行いました。"
                Case "S008"
                    austr = "検討すべき情報が有ります。" & vbCrLf & "【TellaErr.log】"
                Case "S009"
                    austr = "【" & strMsg & "】が選択されておりません。"
                Case "S010"
                    austr = "正しい【" & strMsg & "】が選択されておりません。" & vbCrLf & "処理を中止しました。"
                Case "S099"
                    austr = strMsg & "処理を中止しました。"

                Case "X001"
                    austr = "システムエラーです。" & strMsg

                Case Else
                    If Mid(strErrNo, 1, 1) = "S" Then
                        ' An unlisted S code is read as a runtime error number, taking Len-2
                        ' characters from position 2. For example, S0535 yields 053, which Val
                        ' makes 53, and ErrorToString returns the runtime message for that number.
                        austr = ErrorToString(Val(Mid(strErrNo, 2, Len(strErrNo) - 2)))
                    Else
                        ' Any other code not listed returns a run of question marks followed by the code.
                        austr = "???????????????????" & strErrNo
                    End If
            End Select

            Return austr

        End If

    End Function

    ''' <summary>
    ''' 年齢計算処理
    ''' </summary>
    ''' <param name="tmpDate">生年月日</param>
    ''' <param name="Kdate">基準日付</param>
    ''' <returns>年齢</returns>
    Public Function gAge(ByVal tmpDate As Object, ByRef Kdate As Object) As Short
        '-------------------------------------------------------------------------------
        '   年齢計算処理
        '-------------------------------------------------------------------------------
        If Not IsDate(tmpDate) Or Not IsDate(Kdate) Then
            ' If either argument is not a date the result is 0, the same value as a real age of 0.
            Return 0
        End If

        Dim SYY As Long
        Dim KYY As Long
        Dim BMM As String
        Dim KMM As String
        Dim bflag As Boolean
        Dim kflag As Boolean
        Dim c_smmdd As String
        Dim c_kmmdd As String
        Dim c_ssyy As String
        Dim c_ksyy As String

        gAge = 0

        ' Both dates become yyyyMMdd text. The reference date is moved one day forward first, so
        ' the age goes up on the day before the birthday rather than on the birthday itself.
        c_smmdd = CType(tmpDate, Date).ToString("yyyyMMdd")
        c_kmmdd = CType(Kdate, Date).AddDays(1).ToString("yyyyMMdd")
        SYY = 0
        KYY = 0

        c_ssyy = c_smmdd.Substring(0, 4)
        c_ksyy = c_kmmdd.Substring(0, 4)

        ' The year parts are always four digits cut from the formatted strings, so these parses
        ' succeed in practice; a failure would leave the result at 0.
        bflag = Integer.TryParse(c_ssyy, SYY)
        kflag = Integer.TryParse(c_ksyy, KYY)

        If Not bflag Or Not kflag Then
            Exit Function
        End If

        ' Year difference, minus one when the shifted reference month-day sorts before the birth
        ' month-day. Birth 0402 with reference 0401 shifts to 0402, which is not less, so the full
        ' difference counts. Reference 0331 shifts to 0401, which is less, so the result is one
        ' lower.
        gAge = KYY - SYY
        BMM = c_smmdd.Substring(4, 4)
        KMM = c_kmmdd.Substring(4, 4)

        ' For a 0229 birthday in a non-leap year, reference 0228 shifts to 0301, which is not less
        ' than 0229, so the new age starts on the 28th. A 1231 reference crosses into the next
        ' year, and that year is used for the difference.
        If KMM < BMM Then
            gAge = gAge - 1
        End If

    End Function

    ''' <summary>
    ''' 年齢計算処理
    ''' </summary>
    Public Function gAge2(ByVal tmpDate As Object, ByRef Kdate As Object) As Short
        '-------------------------------------------------------------------------------
        '   年齢計算処理
        '-------------------------------------------------------------------------------
        If Not IsDate(tmpDate) Or Not IsDate(Kdate) Then
            Return 0
        End If

        Dim SYY As Long
        Dim KYY As Long
        Dim BMM As String
        Dim KMM As String
        Dim bflag As Boolean
        Dim kflag As Boolean
        Dim c_smmdd As String
        Dim c_kmmdd As String
        Dim c_ssyy As String
        Dim c_ksyy As String

        gAge2 = 0


        ' Takes the same steps as gAge and gives the same result for every input.
        c_smmdd = CType(tmpDate, Date).ToString("yyyyMMdd")
        c_kmmdd = CType(Kdate, Date).AddDays(1).ToString("yyyyMMdd")
        SYY = 0
        KYY = 0

        c_ssyy = c_smmdd.Substring(0, 4)
        c_ksyy = c_kmmdd.Substring(0, 4)

        bflag = Integer.TryParse(c_ssyy, SYY)
        kflag = Integer.TryParse(c_ksyy, KYY)

        If Not bflag Or Not kflag Then
            Exit Function
        End If

        gAge2 = KYY - SYY
        BMM = c_smmdd.Substring(4, 4)
        KMM = c_kmmdd.Substring(4, 4)

        If KMM < BMM Then
            gAge2 = gAge2 - 1
        End If

    End Function
    ''' <summary>
    ''' バーコードチェックデジットコードの設定
    ''' </summary>
    ''' <param name="FLG">TRUE:照合なしで成功とする</param>
    ''' <param name="Code">コピーコード</param>
    Public Function BCode(ByRef FLG As Boolean, ByRef Code As String) As Boolean
        Dim No As Short
        Dim Bsum As Short
        Dim chk As Short
        Dim LastNO As String

        BCode = False
        ' Only 12- or 13-character codes are processed; anything else returns False without
        ' touching Code.
        If Len(Code) <> 12 And Len(Code) <> 13 Then
            Exit Function
        End If


        Bsum = 0
        ' Uses the same weights as c_degit: positions 1, 3, ... 11 count once and 2, 4, ... 12
        ' count three times. A non-digit among the first 12 makes CShort throw.
        For No = 1 To 12
            If No Mod 2 = 0 Then
                chk = 3
            Else
                chk = 1
            End If
            Bsum = Bsum + CShort(Mid(Code, No, 1)) * chk
        Next

        Bsum = Bsum Mod 10
        ' (10 - sum mod 10) mod 10 gives the same digit as c_degit. Example: 490000000000 sums to
        ' 4 + 27 = 31, 31 mod 10 is 1, and the check digit is 9.
        LastNO = CStr((10 - (Bsum)) Mod 10)

        ' The computed digit is always appended to the ByRef Code, so a 12-character code becomes
        ' 13 long and a 13-character code gets a 14th character.
        Code = Code & LastNO

        If FLG = True Then
            BCode = True
            Exit Function
        End If
        ' Position 13 is compared. For 12-character input that is the digit just appended, so the
        ' check always passes; for 13-character input it is the caller's own check digit, and a
        ' mismatch returns False. With FLG True the comparison is skipped, but the digit is still
        ' appended.
        If Mid(Code, 13, 1) = LastNO Then
            BCode = True
            Exit Function
        End If

    End Function

    ''' <summary>
    ''' 時刻の取得
    ''' </summary>
    Public Function PrintTime(Optional ByVal opt As Short = 0) As String
        Dim eraYear As Short
        Dim todayText As Object = AppGlobal.Format.ToGG(DateString, "yyyy.mm.dd")

        eraYear = Val(Left(todayText, 4)) - 1988
        ' opt 0 gives today's date in the configured print format, followed by a space and the
        ' current time as HH:mm:ss. Any other opt gives an era-style date with no time.
        Select Case opt
            Case 0
                Return AppGlobal.Format.ToJP(Today, AppGlobal.System.PrtDateFormat, EraNameTextKind.UPPER) & Format(Now, " HH:mm:ss")
            Case Else
                Return AppGlobal.Format.ToJP(Today, "ggg yy年 MM月 dd日", EraNameTextKind.UPPER)
        End Select
    End Function

    ''' <summary>
    ''' バーコード作成処理
    ''' </summary>
    Public Function MakeBarCode(ByVal strData() As String, Optional pHyFlg As Boolean = False) As String

        ' Eight slots, one per barcode item. Each item is written into the slot its _no names, so
        ' _no must be 1 to 8, and when two items share a _no only the later one is kept.
        Dim bdata(7) As String
        Dim I As Integer
        Dim setCount As Short
        Dim strBarCode As String
        Dim cnt As Integer

        ' Every slot starts as an empty string so that unused slots add nothing to the joined
        ' result.
        For I = 0 To bdata.GetUpperBound(0)
            bdata(I) = ""
        Next

        setCount = 0
        strBarCode = ""

        ' An item is used only when its slot is set and its input is not blank. Val keeps the
        ' leading number and Format pads it to the item's width, so 12 with tk 4 gives 0012; a
        ' value with more digits than the width is kept whole. strData must have at least eight
        ' elements.
        If B_cd.tk_no <> 0 And Trim(strData(0)) <> "" Then
            bdata(B_cd.tk_no - 1) = Format(Val(strData(0)), StrDup(B_cd.tk, "0"))
            setCount = setCount + 1
        End If
        If B_cd.bo_no <> 0 And Trim(strData(1)) <> "" Then
            bdata(B_cd.bo_no - 1) = Format(Val(strData(1)), StrDup(B_cd.bo, "0"))
            setCount = setCount + 1
        End If
        If B_cd.pj_no <> 0 And Trim(strData(2)) <> "" Then
            bdata(B_cd.pj_no - 1) = Format(Val(strData(2)), StrDup(B_cd.pj, "0"))
            setCount = setCount + 1
        End If
        If B_cd.gy_no <> 0 And Trim(strData(3)) <> "" Then
            bdata(B_cd.gy_no - 1) = Format(Val(strData(3)), StrDup(B_cd.gy, "0"))
            setCount = setCount + 1
        End If
        If B_cd.sx_no <> 0 And Trim(strData(4)) <> "" Then
            bdata(B_cd.sx_no - 1) = Format(Val(strData(4)), StrDup(B_cd.sx, "0"))
            setCount = setCount + 1
        End If
        If B_cd.ex_no <> 0 And Trim(strData(5)) <> "" Then
            bdata(B_cd.ex_no - 1) = Format(Val(strData(5)), StrDup(B_cd.ex, "0"))
            setCount = setCount + 1
        End If
        If B_cd.kj_no <> 0 And Trim(strData(6)) <> "" Then
            bdata(B_cd.kj_no - 1) = Format(Val(strData(6)), StrDup(B_cd.kj, "0"))
            setCount = setCount + 1
        End If
        If B_cd.mb_no <> 0 And Trim(strData(7)) <> "" Then
            bdata(B_cd.mb_no - 1) = Format(Val(strData(7)), StrDup(B_cd.mb, "0"))
            setCount = setCount + 1
        End If


        ' Without pHyFlg the slots are joined directly and empty slots vanish. With pHyFlg, slot 0
        ' is added as it is and each later non-empty slot is preceded by a hyphen. Slots 0012,
        ' empty and 345 give 0012-345, and when slot 0 is empty the result starts with a hyphen.
        For cnt = 0 To bdata.GetUpperBound(0)
            If pHyFlg = True Then
                If cnt > 0 Then
                    If (Trim(bdata(cnt))) <> "" Then
                        strBarCode = strBarCode & "-" & (bdata(cnt))
                    End If
                Else
                    strBarCode = strBarCode & (bdata(cnt))
                End If
            Else
                strBarCode = strBarCode & (bdata(cnt))
            End If
        Next

        Return strBarCode
    End Function

    ''' <summary>
    ''' 選挙人台帳データのカウント取得( 対象地区 > 名簿区分 > 市区町村合併区コード)
    ''' </summary>
    Public Function GET_LIST_COUNT(M_KBN As ElectionListKind, p_sDayVal As Date, p_Tok As String) As Integer
        Dim strSQL As String
        Dim YDsSQL As DataTable = Nothing

        GET_LIST_COUNT = 0

        ' Counts by fetching one 個人番号 per matching row and reading Rows.Count, so the whole list
        ' is loaded just to get the number.
        strSQL = "SELECT 個人番号"
        strSQL = strSQL & " FROM 選挙人台帳 "
        strSQL = strSQL & " WHERE 選挙人台帳.執行日 =" & AppGlobal.DB.GetSqlDayValue(p_sDayVal) & ""

        ' Concatenating the enum inserts its numeric value, which is then compared as text with
        ' 名簿区分.
        strSQL = strSQL & " AND 名簿区分 = '" & M_KBN & "'"
        ' A blank p_Tok counts every district of this list kind on the given date.
        If p_Tok.Trim <> "" Then
            strSQL = strSQL & "AND 投票区コード = '" & Replace(p_Tok.Trim, "'", "''") & "'"
        End If
        strSQL = strSQL & ";"
        YDsSQL = AppGlobal.DB.GetDataTable(strSQL)

        If YDsSQL.Rows.Count > 0 Then
            GET_LIST_COUNT = YDsSQL.Rows.Count
        End If

        YDsSQL.Dispose()

    End Function

    ''' <summary>
    ''' 全体で共通のロジック 選挙人台帳データの読み込み( 対象地区 > 名簿区分 > 市区町村合併区コード)
    ''' </summary>
    ''' <param name="SEN_ID">選挙ID</param>
    ''' <param name="M_KBN">名薄区分</param>
    ''' <param name="p_sDayVal">基準日(開始 20100101)</param>
    ''' <param name="p_Tok">投票区（開始）</param>
    ''' <param name="p_Tok2">投票区（終了）</param>
    ''' <param name="pTable"> 選挙人台帳データの読み込み結果（SELECT結果）</param>
    ''' <returns>TRUE:１件以上の該当データあり</returns>
    Public Function GET_MOVEDATA_GLOBAL(SEN_ID As String, M_KBN As ElectionListKind, p_sDayVal As Date, _
                        p_Tok As String, p_Tok2 As String, ByRef pTable As DataTable) As Boolean

        Dim strSQL As String
        Dim YDsSQL As DataTable = Nothing
        Dim sTmp() As String
        Dim i As Integer

        ' The reason codes are cached in mIDOID and reused by later calls with the same M_KBN.
        ' M_KBN decides which extra CHRnn ID is read, and a call with a different M_KBN reloads
        ' the cache. Nothing in this module clears the cache.
        If mIDOID Is Nothing OrElse mIDOID.Count < 1 OrElse mIDOKBN <> M_KBN Then
            GET_MOVEDATA_GLOBAL = False

            ' 異動事由コードの取得
            strSQL = "SELECT DISTINCT CodeI FROM 汎用マスタ WHERE ID ='CHR00'"
            ' CHR00 codes apply to every list kind, and any kind not listed here gets CHR00 alone.
            ' DISTINCT keeps one entry per CodeI even when both IDs hold it.
            Select Case M_KBN
                Case ElectionListKind.通常 : strSQL = strSQL & " OR ID ='CHR01';"
                Case ElectionListKind.農業委員会 : strSQL = strSQL & " OR ID ='CHR11';"
                Case ElectionListKind.海区 : strSQL = strSQL & " OR ID ='CHR21';"
                Case ElectionListKind.財産区 : strSQL = strSQL & " OR ID ='CHR31';"
                Case ElectionListKind.土地改良区 : strSQL = strSQL & " OR ID ='CHR41';"
                Case ElectionListKind.国民投票 : strSQL = strSQL & " OR ID ='CHR91';"
            End Select

            YDsSQL = AppGlobal.DB.GetDataTable(strSQL)

            ' An empty result gives an empty array, and then no movement columns are added to the
            ' voter query.
            ReDim sTmp(0 To YDsSQL.Rows.Count - 1)
            For i = 0 To sTmp.GetUpperBound(0)
                sTmp(i) = DispString(YDsSQL.Rows(i).Item("CodeI"), 1, 0)
            Next

            YDsSQL.Dispose()

            ReDim mIDOID(0 To YDsSQL.Rows.Count - 1)
            ' The fresh array replaces the cache, and mIDOKBN records which list kind it belongs
            ' to.
            mIDOID = sTmp
            mIDOKBN = M_KBN
        Else
            ' On a cache hit sTmp refers to the cached array itself; the loop below only reads it,
            ' so the cache is unchanged.
            ReDim sTmp(mIDOID.Count)
            sTmp = mIDOID
        End If

        Dim strFld As String
        Dim strIdo As String = String.Empty
        Dim strJoin As String = String.Empty
        strFld = "SELECT DISTINCT 選挙人台帳.投票区コード, 選挙人台帳.個人番号, 選挙人台帳.性別, 選挙人台帳.生年月日"
        strFld = strFld & ", 投票情報.投票状態, 投票情報.取消日時, 住所コード"

        ' Each reason code gets its own alias of 選挙人異動情報, joined on person, list kind and date,
        ' restricted to that code, and exposing its 異動日 under 異動日 plus the code. Codes 21 and 34
        ' give columns 異動日21 and 異動日34. The code goes into the SQL unquoted and inside
        ' identifiers, so it must be plain digits.
        For i = 0 To sTmp.GetUpperBound(0)
            strIdo = strIdo & ", Ido" & sTmp(i) & ".異動日 AS 異動日" & sTmp(i)
            strJoin = strJoin & " LEFT JOIN 選挙人異動情報 Ido" & sTmp(i)
            strJoin = strJoin & " ON 選挙人台帳.個人番号 = Ido" & sTmp(i) & ".個人番号 "
            strJoin = strJoin & " AND 選挙人台帳.名簿区分 = Ido" & sTmp(i) & ".名簿区分 "
            strJoin = strJoin & " AND 選挙人台帳.執行日 = Ido" & sTmp(i) & ".執行日 "
            ' The base date is compared in yyyyMMdd form, so only movements dated strictly before
            ' it are joined. A person without such a movement gets NULL in that column, which the
            ' K_TOUJITU filters read as no movement.
            strJoin = strJoin & " AND Ido" & sTmp(i) & ".異動日 < " & AppGlobal.Format.ToGG(p_sDayVal, "yyyyMMdd")
            strJoin = strJoin & " AND Ido" & sTmp(i) & ".異動事由コード = " & sTmp(i)
        Next

        ' A person can have several movements with the same code before the base date. DISTINCT
        ' cannot fold rows whose dates differ, so such a person then appears once per combination
        ' of dates.
        strFld = strFld & strIdo & " FROM 選挙人台帳 " & strJoin
        ' The vote join keeps only live records for this election, with SEN_ID forced to a number
        ' by CLng(Val()), so 投票状態 and 取消日時 are NULL for anyone without an uncancelled vote.
        strFld = strFld & " LEFT JOIN 投票情報 "
        strFld = strFld & " ON 選挙人台帳.個人番号 = 投票情報.個人番号 "
        strFld = strFld & " AND 選挙人台帳.名簿区分 = 投票情報.名簿区分 "
        strFld = strFld & " AND 選挙人台帳.執行日 = 投票情報.執行日 "
        strFld = strFld & " AND 投票情報.選挙ID = " & CLng(Val(SEN_ID))
        strFld = strFld & " AND 投票情報.取消日時 IS NULL"
        strFld = strFld & " WHERE 選挙人台帳.執行日 =" & AppGlobal.DB.GetSqlDayValue(p_sDayVal) & ""
        strFld = strFld & " AND 選挙人台帳.名簿区分 = '" & M_KBN & "'"

        ' When p_Tok2 is given, districts from p_Tok to p_Tok2 inclusive are taken by string
        ' comparison, and a blank p_Tok then means from the lowest code. Without p_Tok2, p_Tok
        ' alone selects one district, and when both are blank every district is taken.
        If p_Tok2.Trim <> "" Then
            ' 投票区コード指定あり（範囲）
            strFld = strFld & "AND (投票区コード >= '" & Replace(p_Tok.Trim, "'", "''") & "' "
            strFld = strFld & "AND 投票区コード <= '" & Replace(p_Tok2.Trim, "'", "''") & "' )"
        ElseIf p_Tok.Trim <> "" Then
            ' 投票区コード指定あり（一致）
            strFld = strFld & "AND (投票区コード = '" & Replace(p_Tok.Trim, "'", "''") & "')"
        End If

        strFld = strFld & ";"

        ' pTable is assigned even when empty, so the caller always gets a table, and the Boolean
        ' only tells whether it has rows.
        pTable = AppGlobal.DB.GetDataTable(strFld)

        If pTable.Rows.Count = 0 Then
            Return False
        End If
        Return True

    End Function

    ''' <summary>
    ''' 全体で共通のロジック 当日投票有権判定（市町村選挙人名簿 -- 選挙登録なし）
    ''' </summary>
    ''' <param name="SEN_KBN">選挙種類（参照渡し）</param>
    ''' <param name="TOHYO_KU">投票区コードの制限（指定があればAND条件追加）</param>
    ''' <param name="Mode">1:男のみ、2:女のみ性別条件追加</param>
    ''' <param name="FL">投票状態による選定( A:すべて, H:確定のみ, 0:無効者のみ, 1:投票 or 無効, 2:投票済, 3:投票対象者)</param>
    ''' <param name="SEN_NO"> 選挙ID指定</param>
    ''' <param name="pTable">対象とする選挙人台帳のDATATABLE</param>
    ''' <param name="pAdd">通常(FALSE)は、投票区コードで対象を一致させる。２重登録(TRUE)の場合は住所コードの町名まで</param>
    Public Function K_TOUJITU_YUKEN_GLOBAL(ByRef SEN_KBN As ElectionWorkKind, _
                                      ByRef TOHYO_KU As String, _
                                      ByRef MODE As Short, _
                                      ByRef FL As String, _
                                      ByRef SEN_NO As String, _
                                      M_KBN As ElectionListKind, _
                                      p_sDayVal As Date, _
                                      ByVal pTable As DataTable, _
                                      Optional ByVal pAdd As Boolean = False _
                                      ) As Integer

        ' Counts rows of pTable, normally the table from GET_MOVEDATA_GLOBAL, with
        ' DataTable.Select filters. Every 異動日NN named in a filter must be a column of pTable,
        ' which means NN was among the cached reason codes; otherwise Select raises an error.
        Dim pRow() As DataRow
        Dim strWHERE As String = ""
        Dim D_CNT As Integer = 0
        ' FL picks the base condition. An FL value not handled here, or FL 2 or 3 with a SEN_KBN
        ' other than 国政, 県政 or 市政, leaves the condition empty, so only the sex, election and
        ' district parts below apply.
        Select Case FL
            Case "A"    '  すべて
                strWHERE = ""

            Case "H"    '  確定

                ' Under SQL Server a movement column must simply be NULL. For other databases a
                ' movement dated on or after the base date is also accepted, compared with the
                ' yyyyMMdd form from ToGG; this split recurs in the branches below.
                If AppGlobal.DB.Kind = DatabaseKind.SqlServer Then
                    strWHERE = "(異動日34 IS NULL)"
                Else
                    strWHERE = "(異動日34 IS NULL OR 異動日34 >=" & AppGlobal.Format.ToGG(p_sDayVal, "yyyyMMdd") & ")"
                End If

            Case "0"    ' 無効者

                ' FL 0 excludes anyone with a 41, 42, 43 or 31 movement, and also 33 except for
                ' the 国民投票 list kind. 41 must be NULL under either database.
                If AppGlobal.DB.Kind = DatabaseKind.SqlServer Then
                    strWHERE = "(異動日41 IS NULL"
                    strWHERE = strWHERE & " AND 異動日42 IS NULL"
                    strWHERE = strWHERE & " AND 異動日43 IS NULL"
                    strWHERE = strWHERE & " AND 異動日31 IS NULL"
                    If M_KBN <> ElectionListKind.国民投票 Then
                        strWHERE = strWHERE & " AND 異動日33 IS NULL"
                    End If
                    strWHERE = strWHERE & ")"
                Else
                    strWHERE = "(異動日41 IS NULL"
                    strWHERE = strWHERE & " AND (異動日42 IS NULL OR 異動日42 >=" & AppGlobal.Format.ToGG(p_sDayVal, "yyyyMMdd") & ")"
                    strWHERE = strWHERE & " AND (異動日43 IS NULL OR 異動日43 >=" & AppGlobal.Format.ToGG(p_sDayVal, "yyyyMMdd") & ")"
                    strWHERE = strWHERE & " AND (異動日31 IS NULL OR 異動日31 >=" & AppGlobal.Format.ToGG(p_sDayVal, "yyyyMMdd") & ")"
                    If M_KBN <> ElectionListKind.国民投票 Then
                        strWHERE = strWHERE & " AND (異動日33 IS NULL OR 異動日33 >=" & AppGlobal.Format.ToGG(p_sDayVal, "yyyyMMdd") & ")"
                    End If
                    strWHERE = strWHERE & ")"
                End If

            Case "1"    ' 無効者 または 投票

                ' FL 1 applies the FL 0 conditions and also requires that movement 34 is absent.
                If AppGlobal.DB.Kind = DatabaseKind.SqlServer Then
                    strWHERE = "(異動日34 IS NULL"
                    strWHERE = strWHERE & " AND 異動日41 IS NULL"
                    strWHERE = strWHERE & " AND 異動日42 IS NULL"
                    strWHERE = strWHERE & " AND 異動日43 IS NULL"
                    strWHERE = strWHERE & " AND 異動日31 IS NULL"
                    If M_KBN <> ElectionListKind.国民投票 Then
                        strWHERE = strWHERE & " AND 異動日33 IS NULL"
                    End If
                    strWHERE = strWHERE & ")"
                Else
                    strWHERE = "((異動日34 IS NULL OR 異動日34 >=" & AppGlobal.Format.ToGG(p_sDayVal, "yyyyMMdd") & ")"
                    strWHERE = strWHERE & " AND 異動日41 IS NULL"
                    strWHERE = strWHERE & " AND (異動日42 IS NULL OR 異動日42 >=" & AppGlobal.Format.ToGG(p_sDayVal, "yyyyMMdd") & ")"
                    strWHERE = strWHERE & " AND (異動日43 IS NULL OR 異動日43 >=" & AppGlobal.Format.ToGG(p_sDayVal, "yyyyMMdd") & ")"
                    strWHERE = strWHERE & " AND (異動日31 IS NULL OR 異動日31 >=" & AppGlobal.Format.ToGG(p_sDayVal, "yyyyMMdd") & ")"
                    If M_KBN <> ElectionListKind.国民投票 Then
                        strWHERE = strWHERE & " AND (異動日33 IS NULL OR 異動日33 >=" & AppGlobal.Format.ToGG(p_sDayVal, "yyyyMMdd") & ")"
                    End If
                    strWHERE = strWHERE & ")"
                End If

            Case "2"    ' 投票者

                ' For 国政 the 21 movement and the disqualifying movements must be absent. A 51
                ' movement passes only with a 52 movement on or after it, and that rule is dropped
                ' when ErasedCanVote is True; TransAddVoter False also rules out 32. The same text
                ' is used for both database kinds.
                Select Case SEN_KBN
                    Case ElectionWorkKind.国政
                        ' 異動なし＋有権者（有効）

                        strWHERE = "((異動日21 IS NULL"
                        If AppGlobal.System.ErasedCanVote = False Then
                            strWHERE = strWHERE & " AND (異動日51 IS NULL OR (異動日51 IS NOT NULL AND 異動日52 IS NOT NULL AND 異動日52 >= 異動日51)) "
                        End If
                        If AppGlobal.System.TransAddVoter = False Then
                            strWHERE = strWHERE & " AND 異動日32 IS NULL"
                        End If
                        strWHERE = strWHERE & " AND 異動日41 IS NULL"
                        strWHERE = strWHERE & " AND 異動日42 IS NULL"
                        strWHERE = strWHERE & " AND 異動日43 IS NULL"
                        strWHERE = strWHERE & " AND 異動日31 IS NULL"
                        If M_KBN <> ElectionListKind.国民投票 Then
                            strWHERE = strWHERE & " AND 異動日33 IS NULL"
                        End If
                        strWHERE = strWHERE & ")"

                        strWHERE = strWHERE & ")"

                    ' For 県政 and 市政 the 51/52 rule always applies. Movements 12 and 11 pass only
                    ' when a 14 movement exists on or after them, and 13 is treated the same way
                    ' for 市政, and for 県政 unless TransPrefAddVoter is ALWAYS_ADD.
                    Case ElectionWorkKind.県政, ElectionWorkKind.市政 ' 県・市

                        If AppGlobal.DB.Kind = DatabaseKind.SqlServer Then
                            strWHERE = "(((異動日21 IS NULL"
                            strWHERE = strWHERE & " AND (異動日51 IS NULL OR (異動日51 IS NOT NULL AND 異動日52 IS NOT NULL AND 異動日52 >= 異動日51)) "
                            If AppGlobal.System.TransAddVoter = False Then
                                strWHERE = strWHERE & " AND 異動日32 IS NULL"
                            End If
                            strWHERE = strWHERE & " AND 異動日41 IS NULL"
                            strWHERE = strWHERE & " AND 異動日42 IS NULL"
                            strWHERE = strWHERE & " AND 異動日43 IS NULL"
                            strWHERE = strWHERE & " AND 異動日31 IS NULL"
                            If M_KBN <> ElectionListKind.国民投票 Then
                                strWHERE = strWHERE & " AND 異動日33 IS NULL"
                            End If
                            strWHERE = strWHERE & ")"

                            strWHERE = strWHERE & " AND (異動日12 IS NULL OR (異動日12 IS NOT NULL AND 異動日14 IS NOT NULL AND 異動日12 <= 異動日14))"
                            strWHERE = strWHERE & " AND (異動日11 IS NULL OR (異動日11 IS NOT NULL AND 異動日14 IS NOT NULL AND 異動日11 <= 異動日14))"
                            If (SEN_KBN = ElectionWorkKind.市政 Or (SEN_KBN = ElectionWorkKind.県政 And AppGlobal.System.TransPrefAddVoter <> TransPrefAddVoterKind.ALWAYS_ADD)) Then
                                strWHERE = strWHERE & " AND (異動日13 IS NULL OR (異動日13 IS NOT NULL AND 異動日14 IS NOT NULL AND 異動日13 <= 異動日14))"
                            End If
                            strWHERE = strWHERE & ")"
                        Else
                            strWHERE = "((((異動日21 IS NULL OR 異動日21 >=" & AppGlobal.Format.ToGG(p_sDayVal, "yyyyMMdd") & ")"

                            strWHERE = strWHERE _
                                & " AND (異動日51 IS NULL OR (異動日51 IS NOT NULL AND (異動日51 >= " & AppGlobal.Format.ToGG(p_sDayVal, "yyyyMMdd")
                            strWHERE = strWHERE _
                                & "  OR (異動日52 IS NOT NULL AND 異動日52 >= 異動日51))))"

                            If AppGlobal.System.TransAddVoter = False Then
                                strWHERE = strWHERE & " AND (異動日32 IS NULL OR 異動日32 >=" & AppGlobal.Format.ToGG(p_sDayVal, "yyyyMMdd") & ")"
                            End If

                            strWHERE = strWHERE & " AND 異動日41 IS NULL"
                            strWHERE = strWHERE & " AND (異動日42 IS NULL OR 異動日42 >=" & AppGlobal.Format.ToGG(p_sDayVal, "yyyyMMdd") & ")"
                            strWHERE = strWHERE & " AND (異動日43 IS NULL OR 異動日43 >=" & AppGlobal.Format.ToGG(p_sDayVal, "yyyyMMdd") & ")"
                            strWHERE = strWHERE & " AND (異動日31 IS NULL OR 異動日31 >=" & AppGlobal.Format.ToGG(p_sDayVal, "yyyyMMdd") & ")"
                            If M_KBN <> ElectionListKind.国民投票 Then
                                strWHERE = strWHERE & " AND (異動日33 IS NULL OR 異動日33 >=" & AppGlobal.Format.ToGG(p_sDayVal, "yyyyMMdd") & ")"
                            End If
                            strWHERE = strWHERE & ")"

                            ' In this non-SQL Server form a 12, 11 or 13 movement dated on or
                            ' after the base date also passes, in addition to the 14 rule.
                            strWHERE = strWHERE & " AND (異動日12 IS NULL OR (異動日12 IS NOT NULL AND 異動日14 IS NOT NULL AND 異動日12 <= 異動日14) OR 異動日12 >=" & AppGlobal.Format.ToGG(p_sDayVal, "yyyyMMdd") & ")"
                            strWHERE = strWHERE & " AND (異動日11 IS NULL OR (異動日11 IS NOT NULL AND 異動日14 IS NOT NULL AND 異動日11 <= 異動日14) OR 異動日11 >=" & AppGlobal.Format.ToGG(p_sDayVal, "yyyyMMdd") & ")"
                            If (SEN_KBN = ElectionWorkKind.市政 Or (SEN_KBN = ElectionWorkKind.県政 And AppGlobal.System.TransPrefAddVoter <> TransPrefAddVoterKind.ALWAYS_ADD)) Then
                                strWHERE = strWHERE & " AND (異動日13 IS NULL OR (異動日13 IS NOT NULL AND 異動日14 IS NOT NULL AND 異動日13 <= 異動日14) OR 異動日13 >=" & AppGlobal.Format.ToGG(p_sDayVal, "yyyyMMdd") & ")"
                            End If
                            strWHERE = strWHERE & ")"
                        End If
                        strWHERE = strWHERE & ")"
                End Select
            ' FL 3 builds conditions close to FL 2 but also requires a 34 movement dated exactly
            ' on the base date. The whole group is ORed with an uncancelled vote of status 6, so
            ' such voters count whatever their movements.
            Case "3"    ' 投票対象者
                Select Case SEN_KBN
                    Case ElectionWorkKind.国政
                        If AppGlobal.DB.Kind = DatabaseKind.SqlServer Then
                            strWHERE = "((異動日21 IS NULL"
                            If AppGlobal.System.ErasedCanVote = False Then
                                ' Unlike FL 2, the 国政 51 rule here also accepts a 51 movement
                                ' dated on or after the base date, under both database kinds.
                                strWHERE = strWHERE & " AND (異動日51 IS NULL OR (異動日51 IS NOT NULL AND (異動日51 >= " & AppGlobal.Format.ToGG(p_sDayVal, "yyyyMMdd")
                                strWHERE = strWHERE & " OR (異動日52 IS NOT NULL AND 異動日52 >= 異動日51))))"
                            End If
                            If AppGlobal.System.TransAddVoter = False Then
                                strWHERE = strWHERE & " AND 異動日32 IS NULL"
                            End If
                            strWHERE = strWHERE & " AND 異動日41 IS NULL"
                            strWHERE = strWHERE & " AND 異動日42 IS NULL"
                            strWHERE = strWHERE & " AND 異動日43 IS NULL"
                            strWHERE = strWHERE & " AND 異動日31 IS NULL"
                            If M_KBN <> ElectionListKind.国民投票 Then
                                strWHERE = strWHERE & " AND 異動日33 IS NULL"
                            End If
                            strWHERE = strWHERE & ")"
                            strWHERE = strWHERE & " AND (異動日34 IS NOT NULL AND 異動日34 =" & AppGlobal.Format.ToGG(p_sDayVal, "yyyyMMdd") & ")"
                        Else
                            strWHERE = "(((異動日21 IS NULL OR 異動日21 >=" & AppGlobal.Format.ToGG(p_sDayVal, "yyyyMMdd") & ")"
                            If AppGlobal.System.ErasedCanVote = False Then
                                strWHERE = strWHERE & " AND (異動日51 IS NULL OR (異動日51 IS NOT NULL AND (異動日51 >= " & AppGlobal.Format.ToGG(p_sDayVal, "yyyyMMdd")
                                strWHERE = strWHERE & " OR (異動日52 IS NOT NULL AND 異動日52 >= 異動日51))))"
                            End If
                            If AppGlobal.System.TransAddVoter = False Then
                                strWHERE = strWHERE & " AND (異動日32 IS NULL OR 異動日32 >=" & AppGlobal.Format.ToGG(p_sDayVal, "yyyyMMdd") & ")"
                            End If
                            strWHERE = strWHERE & " AND 異動日41 IS NULL"
                            strWHERE = strWHERE & " AND (異動日42 IS NULL OR 異動日42 >=" & AppGlobal.Format.ToGG(p_sDayVal, "yyyyMMdd") & ")"
                            strWHERE = strWHERE & " AND (異動日43 IS NULL OR 異動日43 >=" & AppGlobal.Format.ToGG(p_sDayVal, "yyyyMMdd") & ")"
                            strWHERE = strWHERE & " AND (異動日31 IS NULL OR 異動日31 >=" & AppGlobal.Format.ToGG(p_sDayVal, "yyyyMMdd") & ")"
                            If M_KBN <> ElectionListKind.国民投票 Then
                                strWHERE = strWHERE & " AND (異動日33 IS NULL OR 異動日33 >=" & AppGlobal.Format.ToGG(p_sDayVal, "yyyyMMdd") & ")"
                            End If
                            strWHERE = strWHERE & ")"
                            strWHERE = strWHERE & " AND (異動日34 IS NOT NULL AND 異動日34 =" & AppGlobal.Format.ToGG(p_sDayVal, "yyyyMMdd") & ")"
                        End If

                        strWHERE = strWHERE & " OR (投票状態 = '6' AND 取消日時 IS NULL))"

                    Case ElectionWorkKind.県政, ElectionWorkKind.市政
                        If AppGlobal.DB.Kind = DatabaseKind.SqlServer Then
                            strWHERE = "(((異動日21 IS NULL"
                            strWHERE = strWHERE & " AND (異動日51 IS NULL OR (異動日51 IS NOT NULL AND 異動日52 IS NOT NULL AND 異動日52 >= 異動日51)) "
                            If AppGlobal.System.TransAddVoter = False Then
                                strWHERE = strWHERE & " AND 異動日32 IS NULL"
                            End If
                            strWHERE = strWHERE & " AND 異動日41 IS NULL"
                            strWHERE = strWHERE & " AND 異動日42 IS NULL"
                            strWHERE = strWHERE & " AND 異動日43 IS NULL"
                            strWHERE = strWHERE & " AND 異動日31 IS NULL"
                            If M_KBN <> ElectionListKind.国民投票 Then
                                strWHERE = strWHERE & " AND 異動日33 IS NULL"
                            End If
                            strWHERE = strWHERE & ")"

                            ' In FL 3 the 12, 11 and 13 movements need only a 14 movement to
                            ' exist, and the order of the two dates is not checked.
                            strWHERE = strWHERE & " AND (異動日12 IS NULL OR (異動日12 IS NOT NULL AND 異動日14 IS NOT NULL))"
                            strWHERE = strWHERE & " AND (異動日11 IS NULL OR (異動日11 IS NOT NULL AND 異動日14 IS NOT NULL))"
                            If (SEN_KBN = ElectionWorkKind.市政 Or (SEN_KBN = ElectionWorkKind.県政 And AppGlobal.System.TransPrefAddVoter <> TransPrefAddVoterKind.ALWAYS_ADD)) Then
                                strWHERE = strWHERE & " AND (異動日13 IS NULL OR (異動日13 IS NOT NULL AND 異動日14 IS NOT NULL))"
                            End If
                            strWHERE = strWHERE & " AND (異動日34 IS NOT NULL AND 異動日34 =" & AppGlobal.Format.ToGG(p_sDayVal, "yyyyMMdd") & ")"

                            strWHERE = strWHERE & ")"
                        Else
                            strWHERE = "((((異動日21 IS NULL OR 異動日21 >=" & AppGlobal.Format.ToGG(p_sDayVal, "yyyyMMdd") & ")"

                            strWHERE = strWHERE _
                                & " AND (異動日51 IS NULL OR (異動日51 IS NOT NULL AND (異動日51 >= " & AppGlobal.Format.ToGG(p_sDayVal, "yyyyMMdd")
                            strWHERE = strWHERE _
                                & " OR (異動日52 IS NOT NULL AND 異動日52 >= 異動日51))))"

                            If AppGlobal.System.TransAddVoter = False Then
                                strWHERE = strWHERE & " AND (異動日32 IS NULL OR 異動日32 >=" & AppGlobal.Format.ToGG(p_sDayVal, "yyyyMMdd") & ")"
                            End If

                            strWHERE = strWHERE & " AND 異動日41 IS NULL"
                            strWHERE = strWHERE & " AND (異動日42 IS NULL OR 異動日42 >=" & AppGlobal.Format.ToGG(p_sDayVal, "yyyyMMdd") & ")"
                            strWHERE = strWHERE & " AND (異動日43 IS NULL OR 異動日43 >=" & AppGlobal.Format.ToGG(p_sDayVal, "yyyyMMdd") & ")"
                            strWHERE = strWHERE & " AND (異動日31 IS NULL OR 異動日31 >=" & AppGlobal.Format.ToGG(p_sDayVal, "yyyyMMdd") & ")"
                            If M_KBN <> ElectionListKind.国民投票 Then
                                strWHERE = strWHERE & " AND (異動日33 IS NULL OR 異動日33 >=" & AppGlobal.Format.ToGG(p_sDayVal, "yyyyMMdd") & ")"
                            End If
                            strWHERE = strWHERE & ")"

                            strWHERE = strWHERE & " AND (異動日12 IS NULL OR (異動日12 IS NOT NULL AND 異動日14 IS NOT NULL) OR 異動日12 >=" & AppGlobal.Format.ToGG(p_sDayVal, "yyyyMMdd") & ")"
                            strWHERE = strWHERE & " AND (異動日11 IS NULL OR (異動日11 IS NOT NULL AND 異動日14 IS NOT NULL) OR 異動日11 >=" & AppGlobal.Format.ToGG(p_sDayVal, "yyyyMMdd") & ")"
                            If (SEN_KBN = ElectionWorkKind.市政 Or (SEN_KBN = ElectionWorkKind.県政 And AppGlobal.System.TransPrefAddVoter <> TransPrefAddVoterKind.ALWAYS_ADD)) Then
                                strWHERE = strWHERE & " AND (異動日13 IS NULL OR (異動日13 IS NOT NULL AND 異動日14 IS NOT NULL) OR 異動日13 >=" & AppGlobal.Format.ToGG(p_sDayVal, "yyyyMMdd") & ")"
                            End If
                            strWHERE = strWHERE & " AND (異動日34 IS NOT NULL AND 異動日34 =" & AppGlobal.Format.ToGG(p_sDayVal, "yyyyMMdd") & ")"

                            strWHERE = strWHERE & ")"
                        End If
                        strWHERE = strWHERE & " OR (投票状態 = '6' AND 取消日時 IS NULL))"

                End Select

        End Select

        ' MODE 1 or 2 appends the sex filter, joined with AND when a condition already exists;
        ' other MODE values add nothing.
        If MODE = 1 Or MODE = 2 Then
            If strWHERE <> "" Then
                strWHERE = strWHERE & " AND"
            End If
        End If

        Select Case MODE
            Case 1
                strWHERE = strWHERE & " 性別 = 1"
            Case 2
                strWHERE = strWHERE & " 性別 = 2"
        End Select

        ' For databases other than SQL Server, rows must belong to this election or have no vote,
        ' meaning 選挙ID is NULL from the outer join. SEN_NO is inserted unquoted, so it must be
        ' numeric text.
        If AppGlobal.DB.Kind <> DatabaseKind.SqlServer Then
            strWHERE = strWHERE & " AND (選挙ID = " & SEN_NO & " OR 選挙ID IS NULL)"
        End If

        ' With pAdd, the district is matched on the first PlaceAddCodeTown characters of 住所コード
        ' instead of on 投票区コード. TOHYO_KU is tested trimmed but inserted as passed.
        If pAdd = True Then
            If (Trim(TOHYO_KU)) <> "" Then
                strWHERE = strWHERE & " AND SUBSTRING(住所コード, 1, " & AppGlobal.System.PlaceAddCodeTown & ") = '" & Replace(TOHYO_KU, "'", "''") & "'"
            End If
        Else
            If (Trim(TOHYO_KU)) <> "" Then
                strWHERE = strWHERE & " AND 投票区コード = '" & Replace(TOHYO_KU, "'", "''") & "'"
            End If
        End If

        ' If no condition came before, the string starts with AND, which is cut off here. Example:
        ' FL A, MODE 0, SQL Server and TOHYO_KU 012 give AND 投票区コード = '012', which is trimmed to
        ' 投票区コード = '012'. An empty string selects every row.
        If Left(strWHERE, 5) = " AND " Then strWHERE = Mid(strWHERE, 6)
        pRow = pTable.Select(strWHERE)
        If pRow Is Nothing = False Then
            D_CNT = pRow.GetUpperBound(0) + 1
        End If

        ' The second pass adds voters with status 6 who also carry a disqualifying movement,
        ' counted on top of the first pass. It filters only on status, movements, sex and
        ' district, with no election condition.
        If FL = "2" Then
            ' 投票済の場合、投票状態が '6' で当日以外の選挙に投票された人を取り出す。
            ' 異動有りと、有資格の方への投票が前提ではあるが・・・
            ' 理論上最大３回くる
            strWHERE = "投票状態 = '6'"
            strWHERE = strWHERE & " AND (異動日41 IS NOT NULL"
            strWHERE = strWHERE & " OR 異動日42 IS NOT NULL"
            strWHERE = strWHERE & " OR 異動日43 IS NOT NULL"
            strWHERE = strWHERE & " OR 異動日31 IS NOT NULL"
            If M_KBN <> ElectionListKind.国民投票 Then
                strWHERE = strWHERE & " OR 異動日33 IS NOT NULL"
            End If
            If AppGlobal.System.ErasedCanVote = False Then
                strWHERE = strWHERE & " OR (異動日51 IS NOT NULL AND (異動日52 IS NULL OR (異動日52 IS NOT NULL AND 異動日52 < 異動日51)))"
            End If
            strWHERE = strWHERE & " OR 異動日21 IS NOT NULL"
            If AppGlobal.System.TransAddVoter = False Then
                strWHERE = strWHERE & " OR 異動日32 IS NOT NULL"
            End If
            If SEN_KBN <> ElectionWorkKind.国政 Then
                strWHERE = strWHERE & " OR (異動日12 IS NOT NULL AND (異動日14 IS NULL OR 異動日14 < 異動日12))"
                strWHERE = strWHERE & " OR (異動日11 IS NOT NULL AND (異動日14 IS NULL OR 異動日14 < 異動日11))"
                ' For 県政 the 13 clause is added only when TransPrefAddVoter is neither ALWAYS_ADD
                ' nor NONE, a narrower test than the one used in the first pass.
                If (SEN_KBN = ElectionWorkKind.市政 Or (SEN_KBN = ElectionWorkKind.県政 And AppGlobal.System.TransPrefAddVoter <> TransPrefAddVoterKind.ALWAYS_ADD And AppGlobal.System.TransPrefAddVoter <> TransPrefAddVoterKind.NONE)) Then
                    strWHERE = strWHERE & " OR (異動日13 IS NOT NULL AND (異動日14 IS NULL OR 異動日14 < 異動日13))"
                End If
            End If

            ' This string always starts with the status test, so no leading AND has to be
            ' stripped.
            strWHERE = strWHERE & ")"

            If MODE = 1 Or MODE = 2 Then
                If strWHERE <> "" Then
                    strWHERE = strWHERE & " AND"
                End If
            End If

            Select Case MODE
                Case 1
                    strWHERE = strWHERE & " 性別 = 1"
                Case 2
                    strWHERE = strWHERE & " 性別 = 2"
            End Select

            If pAdd = True Then
                If (Trim(TOHYO_KU)) <> "" Then
                    strWHERE = strWHERE & " AND SUBSTRING(住所コード, 1, " & AppGlobal.System.PlaceAddCodeTown & ") = '" & Replace(TOHYO_KU, "'", "''") & "'"
                End If
            Else
                If (Trim(TOHYO_KU)) <> "" Then
                    strWHERE = strWHERE & " AND 投票区コード = '" & Replace(TOHYO_KU, "'", "''") & "'"
                End If
            End If

            pRow = pTable.Select(strWHERE)
            If pRow Is Nothing = False Then
                D_CNT = D_CNT + pRow.GetUpperBound(0) + 1
            End If
            ' Only the FL 2 path disposes the pTable passed in; other FL values leave that to the
            ' caller.
            pTable.Dispose()
        End If

        ' D_CNT counts matching rows, which equals a count of people only as far as pTable holds
        ' one row per person.
        Return D_CNT
    End Function

    ''' <summary>
    ''' 全体で共通のロジック 当日投票有権判定（市町村選挙人名簿 -- 選挙登録なし）
    ''' </summary>
    ''' <param name="MODE">1:男のみ、2:女のみ、3:当日異動者のみ</param>
    ''' <param name="pAdd">通常(FALSE)は、投票区コードで対象を一致させる。２重登録(TRUE)の場合は住所コードの町名まで</param>
    ''' <param name="pToujitu">投票異動のみ含める FALSE:当日異動全てを含める（投票異動+無効異動）</param>
    Public Function K_TOUJITU_TEN_GLOBAL(ByRef SEN_KBN As String, _
                                          ByRef TOHYO_KU As String, _
                                          ByRef MODE As String, _
                                          SEN_NO As String, _
                                          M_KBN As ElectionListKind, _
                                          p_sDayVal As Date, _
                                          ByVal pTable As DataTable, _
                                          Optional ByVal pAdd As Boolean = False, _
                                          Optional ByVal pToujitu As Boolean = True _
                                         ) As Integer
        ' Counts rows with none of the disqualifying movements that have a 13 movement without a
        ' 14 movement and a matching vote status. 12 and 11 movements are allowed only alongside a
        ' 14 movement.
        Dim pRow() As DataRow
        Dim strWHERE As String = ""
        Dim D_CNT As Integer = 0

        ' The 51 movement passes only with a 52 movement on or after it, and TransAddVoter False
        ' also excludes 32. The same IS NULL form is used for every database kind.
        strWHERE = "((異動日21 IS NULL"
        strWHERE = strWHERE & " AND (異動日51 IS NULL OR (異動日51 IS NOT NULL AND 異動日52 IS NOT NULL AND 異動日52 >= 異動日51)) "
        If AppGlobal.System.TransAddVoter = False Then
            strWHERE = strWHERE & " AND 異動日32 IS NULL"
        End If
        strWHERE = strWHERE & " AND 異動日41 IS NULL"
        strWHERE = strWHERE & " AND 異動日42 IS NULL"
        strWHERE = strWHERE & " AND 異動日43 IS NULL"
        strWHERE = strWHERE & " AND 異動日31 IS NULL"
        If M_KBN <> ElectionListKind.国民投票 Then
            strWHERE = strWHERE & " AND 異動日33 IS NULL"
        End If
        strWHERE = strWHERE & ")"

        strWHERE = strWHERE & " AND (異動日12 IS NULL OR (異動日12 IS NOT NULL AND 異動日14 IS NOT NULL))"
        strWHERE = strWHERE & " AND (異動日11 IS NULL OR (異動日11 IS NOT NULL AND 異動日14 IS NOT NULL))"
        ' This is the distinguishing clause: the person must have a 13 movement and no 14
        ' movement.
        strWHERE = strWHERE & " AND (異動日13 IS NOT NULL AND 異動日14 IS NULL)"
        ' pToujitu False accepts status 2 only, while True accepts both 2 and 7.
        If pToujitu = False Then
            strWHERE = strWHERE & " AND 投票状態 IN ('2'))"
        Else
            strWHERE = strWHERE & " AND 投票状態 IN ('2','7'))"
        End If

        ' MODE is a String compared with numbers, so 1 and 2 add the sex filter, and 3 or any
        ' other value adds none.
        Select Case MODE
            Case 1
                strWHERE = strWHERE & " AND 性別 = 1"
            Case 2
                strWHERE = strWHERE & " AND 性別 = 2"
            Case 3
        End Select

        ' Outside SQL Server, rows must belong to SEN_NO's election or have no vote, and SEN_NO
        ' must be numeric text.
        If AppGlobal.DB.Kind <> DatabaseKind.SqlServer Then
            strWHERE = strWHERE & " AND (選挙ID = " & SEN_NO & " OR 選挙ID IS NULL)"
        End If

        If pAdd = True Then
            If (Trim(TOHYO_KU)) <> "" Then
                strWHERE = strWHERE & " AND SUBSTRING(住所コード, 1, " & AppGlobal.System.PlaceAddCodeTown & ") = '" & Replace(TOHYO_KU, "'", "''") & "'"
            End If
        Else
            If (Trim(TOHYO_KU)) <> "" Then
                ' In this branch TOHYO_KU is trimmed before it is inserted.
                strWHERE = strWHERE & " AND 投票区コード = '" & Replace(Trim(TOHYO_KU), "'", "''") & "'"
            End If
        End If

        ' The string always begins with two opening parentheses, so it needs no leading-AND
        ' cleanup.
        pRow = pTable.Select(strWHERE)
        If pRow Is Nothing = False Then
            D_CNT = pRow.GetUpperBound(0) + 1
        End If
        Return D_CNT

    End Function

    ''' <summary>
    ''' 銀行名の取得
    ''' </summary>
    Public Sub GetBankName(pBankCD As String, pSubCD As String, ByRef BNameKana As String, ByRef SubNameKana As String, ByRef BName As String, ByRef SubName As String)
        Dim strSQL As String
        Dim YDsSQL As DataTable = Nothing

        strSQL = "SELECT 銀行名カナ, 支店名カナ, 銀行名, 支店名"
        strSQL = strSQL & " FROM 銀行マスタ "
        ' 銀行コード is compared as a number via CLng(Val()), so 0005 and 5 match the same bank. 支店コード
        ' is compared as text and must match exactly, leading zeros included.
        strSQL = strSQL & " WHERE 銀行コード =" & CLng(Val(pBankCD)) & ""
        strSQL = strSQL & " AND 支店コード = '" & Replace(pSubCD, "'", "''") & "'"
        strSQL = strSQL & ";"
        YDsSQL = AppGlobal.DB.GetDataTable(strSQL)

        ' On a miss the four outputs keep their incoming values; on a hit a NULL column becomes an
        ' empty string through ToString.
        If YDsSQL.Rows.Count > 0 Then
            BNameKana = YDsSQL.Rows(0).Item("銀行名カナ").ToString
            SubNameKana = YDsSQL.Rows(0).Item("支店名カナ").ToString
            BName = YDsSQL.Rows(0).Item("銀行名").ToString
            SubName = YDsSQL.Rows(0).Item("支店名").ToString
        End If

        YDsSQL.Dispose()
    End Sub

    ''' <summary>
    ''' Maps a month number from 1 to 12 to a seasonal word and appends の候、 for a letter greeting;
    ''' any other number returns の候、 alone.
    ''' </summary>
    Public Function GetSeasonWord(pSNo As Integer) As String
        Dim Ret As String = ""
        Select Case pSNo
            Case 1 : Ret = "酷寒"
            Case 2 : Ret = "余寒"
            Case 3 : Ret = "早春"
            Case 4 : Ret = "春暖"
            Case 5 : Ret = "新緑"
            Case 6 : Ret = "梅雨"
            Case 7 : Ret = "盛夏"
            Case 8 : Ret = "残暑"
            Case 9 : Ret = "初秋"
            Case 10 : Ret = "秋涼"
            Case 11 : Ret = "晩秋"
            Case 12 : Ret = "初冬"
        End Select
        Ret = Ret & "の候、"
        Return Ret
    End Function

    ''' <summary>
    ''' 記所名
    ''' </summary>
    Public Function GetTempName() As String
        ' Always returns an empty string.
        Dim sRet As String = String.Empty
        Return sRet
    End Function

    ''' <summary>
    ''' 電話番号の部分を検証・抜き出しのみ行う
    ''' </summary>
    ''' <param name="wText">検証対象の文字列</param>
    ''' <returns>検証後の数値文字列</returns>
    Public Function GetTelNo(ByVal wText As String) As String
        'TELには、電話番号と氏名の２項目が入っている可能性がある。両方を処理する。
        Dim wRtn As String
        Dim strSplit1 As String = "　" '正規の区切り文字
        Dim strSplitSPC As String = " " '区切り文字ではないが、登録ミス、登録エラーで入ってくる

        Dim splitWk As String()

        '区切り文字より前のみを対象として採用する（後ろの氏名は対象外）
        splitWk = Split(wText, strSplit1, 2, CompareMethod.Text)
        ReDim Preserve splitWk(1) '1と固定している場合、要素数が2未満だとエラーになるため。
        ' Missing pieces become empty strings and present ones are trimmed, so both slots can be
        ' tested below without null checks.
        If splitWk(0) Is Nothing Then splitWk(0) = String.Empty Else splitWk(0) = Trim(splitWk(0))
        If splitWk(1) Is Nothing Then splitWk(1) = String.Empty Else splitWk(1) = Trim(splitWk(1))

        '区切り文字より前のみを対象として採用する（後ろの氏名は対象外）
        Dim SpcWk As String()
        ' Splits the original text again, this time on a half-width space, for entries where the
        ' name was separated with one by mistake.
        SpcWk = Split(wText, strSplitSPC, 2, CompareMethod.Text)
        ReDim Preserve SpcWk(1) '1と固定している場合、要素数が2未満だとエラーになるため。
        If SpcWk(0) Is Nothing Then SpcWk(0) = String.Empty Else SpcWk(0) = Trim(SpcWk(0))
        If SpcWk(1) Is Nothing Then SpcWk(1) = String.Empty Else SpcWk(1) = Trim(SpcWk(1))

        ' The full-width split is tried first. The half-width split is used only when the first
        ' piece is empty or does not start with a digit or hyphen. The pattern checks only the
        ' leading characters, so a piece is returned as it stands, not reduced to digits:
        ' 03-1234-5678 followed by a full-width space and a name gives 03-1234-5678.
        If splitWk(0).Length > 0 And Regex.IsMatch(splitWk(0), "^[0-9-]+") = True Then
            '正規の入力の場合
            wRtn = splitWk(0)

        ElseIf SpcWk(0).Length > 0 And Regex.IsMatch(SpcWk(0), "^[0-9-]+") = True Then
            'ミス入力の場合
            wRtn = SpcWk(0)

        Else
            ' If neither piece starts with a digit or hyphen, the result is an empty string.
            wRtn = String.Empty
        End If

        GetTelNo = wRtn

    End Function

End Module
