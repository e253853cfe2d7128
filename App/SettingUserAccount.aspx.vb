Imports System.Text
Imports System.IO
Imports System.Web
Imports System.Web.UI
Imports System.Data.Common
Imports Microsoft.VisualBasic.FileIO

Partial Class SettingUserAccount
    Inherits FormBasis

#Region "定数宣言"

    ''' <summary>
    ''' CSVファイル名
    ''' </summary>
    ''' <remarks>以下の文字列がファイル名に含まれない場合はエラー</remarks>
    Const FILENAME_AREA As String = "エリア情報"
    Const FILENAME_USER As String = "ユーザー情報"
    Const FILENAME_PLACE As String = "場所情報"
    Const FILENAME_ZIP As String = "投票区設定CSV"

    ''' <summary>
    ''' 文字数（番号）
    ''' </summary>
    ''' <remarks></remarks>
    Const MAX_NO As Integer = 12

    ''' <summary>
    ''' 文字数（ユーザーID)
    ''' </summary>
    ''' <remarks></remarks>
    Const MAX_USER_ID As Integer = 20

    ''' <summary>
    ''' 文字数（パスワード)
    ''' </summary>
    ''' <remarks></remarks>
    Const MAX_PASSWORD As Integer = 20

    ''' <summary>
    ''' 文字数（グループ)
    ''' </summary>
    ''' <remarks></remarks>
    Const MAX_GROUP As Integer = 10

    ''' <summary>
    ''' 文字数（エリアコード)
    ''' </summary>
    ''' <remarks></remarks>
    Const MAX_AREA_CODE As Integer = 2

    ''' <summary>
    ''' 文字数（エリア名称)
    ''' </summary>
    ''' <remarks></remarks>
    Const MAX_AREA_NAME As Integer = 100

    ''' <summary>
    ''' 文字数（場所名)
    ''' </summary>
    ''' <remarks></remarks>
    Const MAX_PLACE_NAME As Integer = 100

    Const NAME_No As String = "番号"
    Const NAME_USER_ID As String = "ユーザーID"
    Const NAME_PASSWORD As String = "パスワード"
    Const NAME_GROUP As String = "グループ"
    Const NAME_AREA_CODE As String = "エリアコード"
    Const NAME_PLACE_ID As String = "場所ID"
    Const NAME_AREA_NAME As String = "エリア名称"
    Const NAME_PLACE_NAME As String = "場所名"

    ''' <summary>
    ''' 全市を表す文字列
    ''' </summary>
    ''' <remarks></remarks>
    Const NAME_PLACE_ALL As String = "全市"

#End Region

#Region "内部変数"

    Private mDataList As ArrayList

    ''' <summary>
    ''' システム時刻
    ''' </summary>
    ''' <remarks></remarks>
    Private mSaveSystemTime As Date

    ''' <summary>
    ''' 現在日時
    ''' </summary>
    ''' <remarks></remarks>
    Private mNowDateTime As Date

#End Region

#Region "イベントプロシージャー"

    ''' <summary>
    ''' 初期処理
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init

        '初期処理
        MyBase.InitializeErrorBox(Me, AppGlobal.System)

    End Sub

    ''' <summary>
    ''' ページロード
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Only the first request stamps the server time here; every postback handler calls GetTime
        ' itself at its end, so the timestamp script is registered again on each response.
        If Not IsPostBack Then
            GetTime()
        End If

    End Sub

    ''' <summary>
    ''' ログアウトリンク押下時
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Sub btnLogOut_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnLogOut.Click
        ' Passing False lets the rest of the page lifecycle finish instead of ending the response
        ' at the redirect.
        Response.Redirect("Login.aspx", False)
    End Sub

    ''' <summary>
    ''' データ出力ボタンクリック時
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Sub btnOutput1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOutput1.Click

        ' The export is chosen by the dropdown's visible text, so the item texts must equal the
        ' FILENAME_ constants exactly. For the place export the area table is passed in, because
        ' its rows become the area columns of the CSV. OutputCsvData loads the place rows itself.
        If ddlOutput.SelectedItem.Text.Equals(FILENAME_USER) = True Then
            '「ユーザー情報」選択時
            OutputCsvData(GetData_User, FILENAME_USER)
        ElseIf ddlOutput.SelectedItem.Text.Equals(FILENAME_PLACE) = True Then
            '「場所情報」選択時
            OutputCsvData(GetData_Area, FILENAME_PLACE)
        ElseIf ddlOutput.SelectedItem.Text.Equals(FILENAME_AREA) = True Then
            '「エリア情報」選択時
            OutputCsvData(GetData_Area, FILENAME_AREA)
        End If

        ' OutputCsvData ends the response with Response.End, so this refresh applies only when no
        ' branch above matched.
        GetTime()

    End Sub

    ''' <summary>
    ''' データ取込ボタンクリック時
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Sub btnInput_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnInput.Click
        Dim filePath As String
        Dim fileName As String
        Dim FullPath As String
        Dim Extension As String

        ' With no file chosen, nothing is saved or imported; only the server time script is
        ' refreshed.
        If fupCSV.HasFile = False Then
            GetTime()
            Exit Sub
        End If

        'エラースクリプト消去
        AppGlobal.Msg.mMsgScript = String.Empty

        Try
            ' Uploaded files are stored in the csv folder under the application's physical root
            ' before they are parsed.
            FullPath = Request.PhysicalApplicationPath & "csv\"
            ' GetFileName keeps only the last path segment of the client-supplied name, so
            ' directory parts sent by the browser are dropped.
            fileName = Path.GetFileName(fupCSV.FileName)
            filePath = FullPath & fileName

            Extension = String.Empty

            ' Two conditions reject the upload: an extension other than .csv (compared
            ' case-insensitively through ToUpper), or a combined path that does not resolve inside
            ' the csv folder. Either one shows the same message and returns before anything is
            ' written.
            If Not Path.GetExtension(fileName).ToUpper.Equals(".CSV") _
            OrElse Not IsInFolder(FullPath, filePath) Then
                '「.CSV」の拡張子が存在しない場合、エラー
                Me.ShowErrorBox(Nothing, "CSVファイルを選択してください。")
                ScriptManager.RegisterStartupScript(Me, Me.GetType, "selectCSV", AppGlobal.Msg.mMsgScript, True)

                GetTime()

                Exit Sub

            End If

            'ファイルを保存
            FullPath &= fileName
            ' The file is written to disk first because TextFieldParser in Update_SQL reads it
            ' back by path.
            fupCSV.SaveAs(FullPath)

            ' The import kind is picked by substring search on the saved path, in the order area,
            ' place, user. A name containing none of the three strings is saved, but no import
            ' runs and no message is shown.
            If FullPath.IndexOf(FILENAME_AREA) > -1 Then
                'エリア情報CSVへの処理
                Update_SQL(FullPath, FILENAME_AREA)

            ElseIf FullPath.IndexOf(FILENAME_PLACE) > -1 Then
                '場所情報CSV取込処理
                Update_SQL(FullPath, FILENAME_PLACE)
            ElseIf FullPath.IndexOf(FILENAME_USER) > -1 Then
                'ユーザー情報CSV取込処理
                Update_SQL(FullPath, FILENAME_USER)

            End If


        Catch ex As Exception

            Dim strMessage As String

            ' Single quotes are turned into double quotes before the text goes into the error box
            ' script. Line breaks in the built script are then replaced with <br>.
            strMessage = ex.Message
            strMessage = strMessage.Replace("'", """")
            Me.ShowErrorBox(Nothing, "処理中にエラーが発生しました。<br>" & strMessage)
            AppGlobal.Msg.mMsgScript = Replace(AppGlobal.Msg.mMsgScript, vbCrLf, "<br>")
            ScriptManager.RegisterStartupScript(Me, Me.GetType, "InsertError", AppGlobal.Msg.mMsgScript, True)

        End Try

        GetTime()

    End Sub

#End Region

#Region "データ取得"

    ''' <summary>
    ''' エリア情報取得
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetData_Area() As DataTable

        Dim sql As StringBuilder

        sql = New StringBuilder
        ' Area rows are the SENCOM rows with c_id 'W8' and c_key '2'. c_skey holds the area code
        ' and c_data the area name. The aliases match the NAME_ constants that the export header
        ' and the import checks rely on.
        sql.Append("SELECT [c_skey] AS [エリアコード], [c_data] AS [エリア名称] FROM [SENCOM]")
        sql.Append(" WHERE [c_id] = 'W8' AND [c_key] = '2'")
        sql.Append(" ORDER BY [c_skey]")

        Return AppGlobal.DB.GetDataTable(sql.ToString)

    End Function

    ''' <summary>
    ''' ユーザー情報取得
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetData_User() As DataTable

        Dim sql As StringBuilder

        sql = New StringBuilder
        ' User rows use c_key '0'. Sorting on CONVERT(int, c_skey) orders the numbers numerically,
        ' so 2 comes before 10, which a text sort would reverse.
        sql.Append("SELECT [c_skey] AS [番号], [c_data] AS [ユーザーID],")
        sql.Append(" [c_swk] AS [パスワード], [c_ad] AS [グループ],")
        sql.Append(" [c_ad1] AS [エリアコード], [c_ad2] AS [場所ID]")
        sql.Append(" FROM [SENCOM]")
        sql.Append(" WHERE [c_id] = 'W8' AND [c_key] = '0'")
        sql.Append(" ORDER BY CONVERT(int, [c_skey])")

        Return AppGlobal.DB.GetDataTable(sql.ToString)

    End Function

    ''' <summary>
    ''' 場所情報取得
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetData_Place() As DataTable

        Dim sql As StringBuilder

        sql = New StringBuilder
        ' Place rows use c_key '1'. c_ad1 holds either "*" or a comma-joined list of area codes,
        ' as built by SetAreaCode. OutputCsvData turns that list back into one 0/1 column per
        ' area.
        sql.Append("SELECT [c_skey] AS [場所ID], [c_data] AS [場所名], [c_ad1] AS [エリアコード] FROM [SENCOM]")
        sql.Append(" WHERE [c_id] = 'W8' AND [c_key] = '1'")
        sql.Append(" ORDER BY [c_skey]")

        Return AppGlobal.DB.GetDataTable(sql.ToString)

    End Function

    ''' <summary>
    ''' デフォルトユーザー情報取得
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetDefaultUserData() As DataTable

        Dim sql As StringBuilder

        sql = New StringBuilder
        ' ROW_NUMBER numbers the user table rows 1, 2, 3… in ID order, giving a 番号 column in the
        ' same shape as the SENCOM user export.
        sql.Append("SELECT ROW_NUMBER() OVER(ORDER BY [ID]) AS [番号], [ID], [パスワード], [グループ] FROM [ユーザー情報]")
        sql.Append(" ORDER BY [ID]")
        Return AppGlobal.DB.GetDataTable(sql.ToString)

    End Function

    ''' <summary>
    ''' デフォルト場所情報取得
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetDefaultPlaceData() As DataTable

        Dim sql As StringBuilder

        sql = New StringBuilder
        ' The constant '0' column gives every polling district a 全市 value of 0, so a default row
        ' has the same three leading columns as an exported place row.
        sql.Append("SELECT [投票区コード], [投票区名], '0' AS [全市] FROM [投票区情報]")
        sql.Append(" ORDER BY [投票区コード]")
        Return AppGlobal.DB.GetDataTable(sql.ToString)

    End Function

#End Region

#Region "データ出力"

    ''' <summary>
    ''' 対象データ出力
    ''' </summary>
    ''' <param name="pTable"></param>
    ''' <param name="pFileName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function OutputCsvData(ByVal pTable As DataTable, ByVal pFileName As String) As String

        ' The whole CSV is built in memory and written to the response in one go at the end.
        Dim SB_CSV As New StringBuilder
        Dim OutputFileName As String = String.Empty
        Dim DefaultPlaceTable As DataTable
        Dim iRow As Integer
        Dim iCol As Integer
        Dim iARow As Integer
        Dim strWord As String
        Dim pDefaultTable As DataTable
        Dim j As Integer
        Dim k As Integer
        Dim l As Integer
        Dim n As Integer
        Dim o As Integer
        Dim p As Integer

        ' The place export is a matrix: 場所ID, 場所名, 全市, then one column per registered area, with 1
        ' or 0 in each cell. This is the layout that SetAreaCode expects when the file is imported
        ' again.
        If pFileName = FILENAME_PLACE Then
            '場所情報CSV出力処理

            'デフォルト場所情報取得
            DefaultPlaceTable = GetData_Place()

            ' The matrix is built only when both areas and places exist. When no place is stored
            ' yet, the branch below builds a template from the polling district table instead.
            If Not pTable Is Nothing AndAlso pTable.Rows.Count > 0 _
            AndAlso Not DefaultPlaceTable Is Nothing AndAlso DefaultPlaceTable.Rows.Count > 0 Then

                For iRow = 0 To DefaultPlaceTable.Rows.Count - 1

                    If iRow = 0 Then
                        'タイトル行
                        For iCol = 0 To DefaultPlaceTable.Columns.Count - 2
                            If iCol > 0 Then
                                SB_CSV.Append(",")
                            End If
                            SB_CSV.Append(DefaultPlaceTable.Columns.Item(iCol).ColumnName)
                        Next iCol

                        SB_CSV.Append(",")
                        SB_CSV.Append(NAME_PLACE_ALL)

                        ' Area name columns follow the row order of pTable, which is area code
                        ' order, and each data row below walks the same order so the cells line
                        ' up.
                        For iARow = 0 To pTable.Rows.Count - 1
                            SB_CSV.Append(",")
                            SB_CSV.Append(pTable.Rows.Item(iARow).Item(NAME_AREA_NAME).ToString)
                        Next
                        SB_CSV.Append(vbCrLf)
                    End If

                    'データ
                    For iCol = 0 To DefaultPlaceTable.Columns.Count - 2
                        If iCol > 0 Then
                            SB_CSV.Append(",")
                        End If
                        SB_CSV.Append(DefaultPlaceTable.Rows.Item(iRow).Item(iCol).ToString)

                    Next
                    '全市判断
                    If DefaultPlaceTable.Rows.Item(iRow).Item(NAME_AREA_CODE).Equals("*") Then
                        SB_CSV.Append(",")
                        SB_CSV.Append("1")
                    Else
                        SB_CSV.Append(",")
                        SB_CSV.Append("0")
                    End If

                    For iARow = 0 To pTable.Rows.Count - 1
                        SB_CSV.Append(",")

                        strWord = pTable.Rows.Item(iARow).Item(NAME_AREA_CODE).ToString
                        ' Membership is a substring test on the stored list. For a place with
                        ' c_ad1 "01,03", area "03" gets 1 and area "02" gets 0. A "*" place
                        ' contains no code, so all its area cells are 0.
                        If DefaultPlaceTable.Rows.Item(iRow).Item(NAME_AREA_CODE).ToString.IndexOf(strWord) > -1 Then
                            SB_CSV.Append("1")
                        Else
                            SB_CSV.Append("0")
                        End If
                    Next

                    SB_CSV.Append(vbCrLf)

                Next iRow

            ElseIf DefaultPlaceTable.Rows.Count = 0 Then

                'デフォルトエリア情報取得
                pDefaultTable = GetDefaultPlaceData()

                'タイトル行
                For j = 0 To DefaultPlaceTable.Columns.Count - 2
                    If j > 0 Then
                        SB_CSV.Append(",")
                    End If
                    ' The place table has no rows here but still carries its column names, so the
                    ' header keeps the same 場所ID,場所名,全市 prefix as a normal place export.
                    SB_CSV.Append(DefaultPlaceTable.Columns.Item(j).ColumnName)
                Next

                SB_CSV.Append(",")
                SB_CSV.Append(NAME_PLACE_ALL)

                ' Each registered area still gets a header column, even when pTable is empty.
                If pTable.Rows.Count > 0 Then
                    For n = 0 To pTable.Rows.Count - 1
                        SB_CSV.Append(",")
                        SB_CSV.Append(pTable.Rows.Item(n).Item(NAME_AREA_NAME).ToString)
                    Next
                End If

                SB_CSV.Append(vbCrLf)

                ' Each data row is a polling district from GetDefaultPlaceData. Every column is
                ' copied, including its constant 全市 value of 0, and every area cell is filled with
                ' 0.
                If Not pDefaultTable Is Nothing AndAlso pDefaultTable.Rows.Count > 0 Then

                    'データ
                    For k = 0 To pDefaultTable.Rows.Count - 1
                        For l = 0 To pDefaultTable.Columns.Count - 1
                            If k = 0 AndAlso l = 0 Then
                                ' Before the first district row, a fixed city-wide row
                                ' "000,全投票所,1" is written, followed by a 0 for each area. It is
                                ' emitted inside the column loop at k = 0, l = 0 so that it
                                ' appears once and ahead of the first cell.
                                SB_CSV.Append("000,全投票所,1")

                                If pTable.Rows.Count > 0 Then
                                    For o = 0 To pTable.Rows.Count - 1
                                        SB_CSV.Append(",0")
                                    Next
                                End If
                                SB_CSV.Append(vbCrLf)

                            End If
                            If l > 0 Then
                                SB_CSV.Append(",")
                            End If

                            SB_CSV.Append(pDefaultTable.Rows.Item(k).Item(l).ToString)
                        Next

                        If pTable.Rows.Count > 0 Then

                            For p = 0 To pTable.Rows.Count - 1
                                SB_CSV.Append(",0")
                            Next

                        End If
                        SB_CSV.Append(vbCrLf)

                    Next
                End If

            End If
        Else
            'ユーザー、エリア情報CSV出力処理
            If Not pTable Is Nothing AndAlso pTable.Rows.Count > 0 Then

                'データ出力処理
                For iRow = 0 To pTable.Rows.Count - 1
                    ' For the user and area exports, the header row is taken from the query's
                    ' column aliases, written once before the first data row.
                    If iRow = 0 Then
                        'タイトル行
                        For iCol = 0 To pTable.Columns.Count - 1
                            If iCol > 0 Then
                                SB_CSV.Append(",")
                            End If
                            SB_CSV.Append(pTable.Columns.Item(iCol).ColumnName)
                        Next

                        SB_CSV.Append(vbCrLf)
                    End If

                    'データ
                    For iCol = 0 To pTable.Columns.Count - 1
                        If iCol > 0 Then
                            SB_CSV.Append(",")
                        End If

                        SB_CSV.Append(pTable.Rows.Item(iRow).Item(iCol).ToString)
                    Next
                    SB_CSV.Append(vbCrLf)

                Next

            ElseIf pTable.Rows.Count = 0 Then
                'データが無ければタイトル行のみ
                For iCol = 0 To pTable.Columns.Count - 1
                    ' An empty result still produces the header line, so the downloaded file can
                    ' serve as an import template.
                    If iCol > 0 Then
                        SB_CSV.Append(",")
                    End If

                    SB_CSV.Append(pTable.Columns.Item(iCol).ColumnName)
                Next

                SB_CSV.Append(vbCrLf)
            End If
        End If

        ' The file name is a timestamp to the minute, an underscore and the kind name. UrlEncode
        ' keeps the Japanese name valid inside the Content-Disposition header.
        Response.ContentType = "application/octet-stream"
        OutputFileName = Now.ToString("yyyyMMddHHmm") & "_" & pFileName

        Response.AppendHeader("Content-Disposition", _
        "attachment;filename=" & HttpUtility.UrlEncode(OutputFileName) & ".csv")

        ' Shift_JIS is used here and in Update_SQL, so an exported file can be edited and uploaded
        ' again with the same encoding.
        Response.ContentEncoding = Encoding.GetEncoding("Shift_JIS")

        Response.Write(SB_CSV.ToString)
        ' Response.End sends the buffered CSV and stops the page, so nothing rendered afterwards
        ' reaches the browser.
        Response.End()

        Return SB_CSV.ToString

    End Function

#End Region

#Region "データ取込"

    ''' <summary>
    ''' CSV読込処理
    ''' </summary>
    ''' <param name="pFileName"></param>
    ''' <remarks></remarks>
    Private Sub Update_SQL(ByVal pFileName As String, ByVal pKindData As String)

        Dim fieldCount As Integer
        Dim Index As Integer = 0
        Dim Word As String = String.Empty
        Dim iCol As Integer
        Dim NewRow As DataRow
        Dim SB_Error As New StringBuilder
        Dim strErrMsg As String = String.Empty
        ' The table's columns come from the CSV header, so column names, not positions, decide how
        ' each field is validated and stored.
        Dim CsvTable As New DataTable

        ' The Using block closes the file even when parsing or validation throws.
        Using cv_Parser As New TextFieldParser(pFileName, System.Text.Encoding.GetEncoding("Shift_JIS"))

            cv_Parser.TextFieldType = FieldType.Delimited
            cv_Parser.SetDelimiters(",")

            'CSVの中身をフィールド単位に分割
            Dim cv_Fields As String() = cv_Parser.ReadFields

            ' The first record is the header. Its field count fixes the number of columns for
            ' every data row.
            fieldCount = cv_Fields.Length

            'DataTableの項目を設定
            For iCol = 0 To fieldCount - 1
                ' Header text becomes the column name as written, so it must equal the NAME_
                ' constants for CheckData and SetData to find the fields. Any other header falls
                ' to CheckData's Case Else.
                Dim d_Column As New DataColumn(cv_Fields(iCol))

                CsvTable.Columns.Add(d_Column)
            Next

            Dim cv_val As String()

            Do Until cv_Parser.EndOfData

                '配列aryにCSVのフィールド単位ごとの値が格納されます。
                cv_val = cv_Parser.ReadFields()

                ' Index is the 1-based data row number used in the error messages; the header row
                ' is not counted.
                Index += 1
                iCol = 0
                NewRow = CsvTable.NewRow()

                For Each cv_Field As String In cv_val

                    ' Fields are trimmed before validation, so a value of only spaces counts as
                    ' empty.
                    Word = cv_Field.Trim

                    ' CheckData takes the word ByRef and may return it normalized, for example "3"
                    ' in the area code column becomes "03". The normalized value is what is
                    ' stored.
                    If CheckData(Word, CsvTable.Columns.Item(iCol).ColumnName, strErrMsg) = True Then
                        NewRow.Item(iCol) = Word
                    Else
                        If SB_Error.Length > 0 Then
                            SB_Error.Append("<br>")
                        End If
                        ' Errors from every row and field are collected, each prefixed with its
                        ' row number, so a single upload reports all problems at once.
                        SB_Error.Append(Index.ToString)
                        SB_Error.Append("行目：")
                        SB_Error.Append(strErrMsg)
                    End If

                    iCol += 1
                    ' strErrMsg is cleared after each field so a message is never carried into the
                    ' next field's report.
                    strErrMsg = ""
                Next

                ' The row is added even when some fields failed. Those cells stay unset, and the
                ' error check after parsing stops the import before the table is used.
                CsvTable.Rows.Add(NewRow)

            Loop

        End Using

        'エラー時終了
        If SB_Error.Length > 0 Then
            ' Any validation error ends the import here, before SetData runs, so the database is
            ' left untouched.
            Me.ShowErrorBox(Nothing, SB_Error.ToString)
            ScriptManager.RegisterStartupScript(Me, Me.GetType, "InputError", AppGlobal.Msg.mMsgScript, True)
            Exit Sub
        End If

        'データ設定
        SetData(CsvTable, pKindData)

    End Sub

    ''' <summary>
    ''' Turns the validated CSV table into one INSERT statement per row for the chosen kind and
    ''' hands the list to Update_DB. Update_DB first deletes all existing rows of that kind, so an
    ''' import replaces the whole set rather than merging with it. A cross-check failure from
    ''' SetAreaCode or CheckUserInfo sets strErr, and then nothing is written.
    ''' </summary>
    Private Sub SetData(ByVal pTable As DataTable, ByVal pKindData As String)

        Dim sqlList As New ArrayList
        Dim sb As New StringBuilder
        Dim strErr As String = String.Empty
        Dim i As Integer
        Dim code_list As ArrayList
        Dim j As Integer
        Dim k As Integer

        '区分別処理
        Select Case pKindData
            '「エリア情報」の時
            Case FILENAME_AREA

                ' Area rows are stored with c_key '2': the area code in c_skey and the area name
                ' in c_data. GetSqlStringValue formats each value as a SQL string literal.
                For i = 0 To pTable.Rows.Count - 1
                    sb.Length = 0
                    sb.Append("INSERT INTO [SENCOM]([c_id],[c_key],[c_skey],[c_data])VALUES(")
                    sb.Append(GetSqlStringValue("W8"))                                      'c_id
                    sb.Append(",")
                    sb.Append(GetSqlStringValue("2"))                                       'c_key
                    sb.Append(",")
                    sb.Append(GetSqlStringValue(pTable.Rows(i).Item("エリアコード").ToString))   'c_skey
                    sb.Append(",")
                    sb.Append(GetSqlStringValue(pTable.Rows(i).Item("エリア名称").ToString))   'c_data
                    sb.Append(");")

                    sqlList.Add(sb.ToString)
                Next

            Case FILENAME_PLACE
                '場所取得
                code_list = New ArrayList
                ' SetAreaCode converts each row's 0/1 area columns into a code string. It adds one
                ' entry per row in row order, so code_list(j) belongs to row j. It returns True
                ' only when every row produced a code, which keeps the list and the rows aligned.
                If SetAreaCode(pTable, code_list, strErr) = True Then

                    For j = 0 To pTable.Rows.Count - 1
                        sb.Length = 0
                        sb.Append("INSERT INTO [SENCOM]([c_id],[c_key],[c_skey],[c_data],[c_ad1])VALUES(")
                        sb.Append(GetSqlStringValue("W8"))                                   'c_id
                        sb.Append(",")
                        sb.Append(GetSqlStringValue("1"))                                    'c_key
                        sb.Append(",")
                        sb.Append(GetSqlStringValue(pTable.Rows(j).Item(NAME_PLACE_ID).ToString)) 'c_skey
                        sb.Append(",")
                        sb.Append(GetSqlStringValue(pTable.Rows(j).Item(NAME_PLACE_NAME).ToString))   'c_data
                        sb.Append(",")
                        ' c_ad1 receives "*" for a city-wide place, or a comma-joined list of area
                        ' codes such as "01,03".
                        sb.Append(GetSqlStringValue(code_list(j).ToString))                 'c_ad1
                        sb.Append(");")

                        sqlList.Add(sb.ToString)
                    Next

                End If

            Case FILENAME_USER
                'チェック処理
                If CheckUserInfo(pTable, strErr) = True Then

                    ' Users are written only after CheckUserInfo has confirmed that each row's
                    ' group, area code and place ID exist in the stored reference data.
                    For k = 0 To pTable.Rows.Count - 1
                        sb.Length = 0
                        sb.Append("INSERT INTO [SENCOM]([c_id],[c_key],[c_skey],[c_data]")
                        sb.Append(",[c_swk],[c_ad],[c_ad1],[c_ad2])VALUES(")
                        sb.Append(GetSqlStringValue("W8"))                                           'c_id
                        sb.Append(",")
                        sb.Append(GetSqlStringValue("0"))                                            'c_key
                        sb.Append(",")
                        sb.Append(GetSqlStringValue(pTable.Rows(k).Item(NAME_No).ToString))         'c_skey
                        sb.Append(",")
                        sb.Append(GetSqlStringValue(pTable.Rows(k).Item(NAME_USER_ID).ToString))    'c_data
                        sb.Append(",")
                        sb.Append(GetSqlStringValue(pTable.Rows(k).Item(NAME_PASSWORD).ToString))   'c_swk
                        sb.Append(",")
                        sb.Append(GetSqlStringValue(pTable.Rows(k).Item(NAME_GROUP).ToString))      'c_ad
                        sb.Append(",")
                        sb.Append(GetSqlStringValue(pTable.Rows(k).Item(NAME_AREA_CODE).ToString))  'c_ad1
                        sb.Append(",")
                        sb.Append(GetSqlStringValue(pTable.Rows(k).Item(NAME_PLACE_ID).ToString))   'c_ad2
                        sb.Append(");")

                        sqlList.Add(sb.ToString)
                    Next

                End If

        End Select

        ' strErr is set only by SetAreaCode or CheckUserInfo. When it is set, sqlList is empty and
        ' Update_DB is not called.
        If strErr.Length > 0 Then
            '処理が正常終了していない時、エラー表示終了
            Me.ShowErrorBox(Nothing, strErr)
            ScriptManager.RegisterStartupScript(Me, Me.GetType, "InputError2", AppGlobal.Msg.mMsgScript, True)
        Else
            '処理が正常終了していた時、完了メッセージ表示して終了
            If Update_DB(sqlList, pKindData) = True Then
                ' The success message is shown only when Update_DB reports a commit. On failure,
                ' Update_DB has already registered its own error box.
                Me.ShowInformationBox(Me, pKindData & "の登録が完了しました。")
                ScriptManager.RegisterStartupScript(Me, Me.GetType, "CompUpdateData", AppGlobal.Msg.mMsgScript, True)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Opens a connection and pairs each transaction returned by AppGlobal.DB with the command at
    ''' the same index. On each pair it runs the delete for the chosen kind, then every INSERT in
    ''' list order. All transactions are committed when no statement threw and rolled back
    ''' otherwise, so a failing row also undoes the delete. Returns True only on commit.
    ''' </summary>
    Private Function Update_DB(ByVal pSqlList As ArrayList, ByVal pKindData As String) As Boolean

        Dim transactions As DbTransaction() = Nothing
        Dim commands As DbCommand() = Nothing
        Dim i As Integer
        Dim cnt As Integer
        Dim inCount As Integer
        Dim j As Integer
        Dim k As Integer
        Dim l As Integer
        Dim Ret As Boolean = True
        Dim m As Integer = -1
        Dim n As Integer
        Dim o As Integer
        Dim p As Integer

        Try
            AppGlobal.DB.OpenConnection(False)

            ' Serializable isolation keeps the delete and the re-inserts of one import together,
            ' so other transactions see either the old set or the new one.
            transactions = AppGlobal.DB.GetDataTransaction(IsolationLevel.Serializable)
            commands = AppGlobal.DB.GetDataCommand()

            ' GetDataTransaction and GetDataCommand return arrays that are matched by index, so
            ' both must have the same length.
            For i = 0 To transactions.Length - 1

                commands(i).Transaction = transactions(i)
            Next

            For cnt = 0 To transactions.Length - 1
                ' A CommandTimeout of 0 removes the time limit, so a long delete or a large insert
                ' batch is not cut off.
                commands(cnt).CommandTimeout = 0
                If pKindData.Equals(FILENAME_AREA) Then
                    commands(cnt).CommandText = "DELETE FROM [SENCOM] WHERE [c_id] = 'W8' AND [c_key] = '2'"
                ElseIf pKindData.Equals(FILENAME_PLACE) Then
                    commands(cnt).CommandText = "DELETE FROM [SENCOM] WHERE [c_id] = 'W8' AND [c_key] = '1'"
                ElseIf pKindData.Equals(FILENAME_USER) Then
                    commands(cnt).CommandText = "DELETE FROM [SENCOM] WHERE [c_id] = 'W8' AND [c_key] = '0'"
                End If

                ' All rows of the kind are removed first, whatever their keys. An empty statement
                ' list therefore leaves that kind with no rows at all after the commit.
                inCount = commands(cnt).ExecuteNonQuery
            Next

            For j = 0 To transactions.Length - 1
                For k = 0 To pSqlList.Count - 1
                    ' m is the 1-based position of the statement being run. Statements follow CSV
                    ' row order, so m matches the row number shown in the error message.
                    m = k + 1
                    commands(j).CommandTimeout = 0
                    commands(j).CommandText = CType(pSqlList.Item(k), String)
                    l = commands(j).ExecuteNonQuery
                Next
            Next

        Catch ex As Exception
            Dim strMessage As String

            strMessage = ex.Message
            strMessage = strMessage.Replace("'", """")
            ' m stays -1 if the failure happens while connecting or deleting, before any insert
            ' has started.
            Me.ShowErrorBox(Nothing, m.ToString & "行目処理中にエラーが発生しました。<br>" & strMessage)
            AppGlobal.Msg.mMsgScript = Replace(AppGlobal.Msg.mMsgScript, vbCrLf, "<br>")
            ScriptManager.RegisterStartupScript(Me, Me.GetType, "InsertError", AppGlobal.Msg.mMsgScript, True)

            Ret = False
        Finally
            Try
                ' The commit or rollback runs in Finally, so it happens whether the inserts
                ' succeeded or threw. A failure during commit is reported and turns the result
                ' into False.
                If Not transactions Is Nothing Then
                    For n = 0 To transactions.Length - 1
                        If Ret Then
                            transactions(n).Commit()
                        Else
                            transactions(n).Rollback()
                        End If
                    Next
                End If

            Catch ex As Exception
                Me.ShowErrorBox(Nothing, "処理中にエラーが発生しました。", ex)
                AppGlobal.Msg.mMsgScript = Replace(AppGlobal.Msg.mMsgScript, vbCrLf, "<br>")
                ScriptManager.RegisterStartupScript(Me, Me.GetType, "InitError", AppGlobal.Msg.mMsgScript, True)

                Ret = False
            End Try

            ' Cleanup runs after commit or rollback: the connection is closed, then every command
            ' and transaction is disposed.
            If AppGlobal.DB.IsOpened Then AppGlobal.DB.CloseConnection(False)
            If Not commands Is Nothing Then
                For o = 0 To commands.Length - 1
                    commands(o).Dispose()
                    commands(o) = Nothing
                Next
                commands = Nothing
            End If
            If Not transactions Is Nothing Then
                For p = 0 To transactions.Length - 1
                    transactions(p).Dispose()
                    transactions(p) = Nothing
                Next
                transactions = Nothing
            End If

        End Try

        If Ret Then
            Return Ret
        Else
            Return Ret
        End If

    End Function

    ''' <summary>
    ''' データチェック
    ''' </summary>
    ''' <param name="pWord"></param>
    ''' <param name="pTitle"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function CheckData(ByRef pWord As String, ByVal pTitle As String, ByRef pErrMsg As String) As Boolean
        ' Validates one trimmed CSV field by its column title and normalizes it in place through
        ' ByRef pWord. It returns False with a message in pErrMsg on failure. Every column except
        ' パスワード must be non-empty, so an empty password is accepted.
        pErrMsg = ""

        Dim Ret As Boolean = True
        Dim strMax As String

        strMax = pTitle & "の値が最大文字数を超えています。"

        If Not pTitle = NAME_PASSWORD Then
            If pWord.Length <= 0 Then
                pErrMsg = pTitle & "の値を入力してください。"
                Return False
            End If
        End If

        Select Case pTitle
            Case NAME_No
                ' The number must be numeric and at most 12 characters, counted before StrConv
                ' converts full-width characters to half-width.
                If IsNumeric(pWord) Then
                    If pWord.Length > MAX_NO Then
                        pErrMsg = strMax
                        Ret = False
                    Else
                        pWord = StrConv(pWord, vbNarrow)
                    End If
                Else
                    pErrMsg = pTitle & "に使用できない値が入力されています。"
                    Ret = False
                End If
            Case NAME_USER_ID
                If pWord.Length > MAX_USER_ID Then
                    pErrMsg = strMax
                    Ret = False
                End If
            Case NAME_PASSWORD
                If pWord.Length > MAX_PASSWORD Then
                    pErrMsg = strMax
                    Ret = False
                End If
            Case NAME_GROUP
                If pWord.Length > MAX_GROUP Then
                    pErrMsg = strMax
                    Ret = False
                End If
            Case NAME_AREA_CODE
                If IsNumeric(pWord) Then
                    If pWord.Length > MAX_AREA_CODE Then
                        pErrMsg = strMax
                        Ret = False
                    Else
                        ' Numeric area codes of up to two characters are narrowed and left-padded
                        ' with zeros, so "3" becomes "03" to match stored codes. "*" is the one
                        ' non-numeric value accepted and stands for the whole city.
                        pWord = StrConv(pWord, vbNarrow).PadLeft(2, "0"c)
                    End If
                Else
                    If Not pWord = "*" Then
                        pErrMsg = pTitle & "に使用できない値が入力されています。"
                        Ret = False
                    End If
                End If
            Case NAME_PLACE_ID
                If IsNumeric(pWord) Then
                    ' Numeric place IDs are narrowed and left-padded to the width in
                    ' AppGlobal.System.PlacePollsCode. Non-numeric IDs are kept unchanged, and no
                    ' length limit is applied to them.
                    pWord = StrConv(pWord, vbNarrow).PadLeft(AppGlobal.System.PlacePollsCode, "0"c)
                End If
            Case NAME_AREA_NAME
                If pWord.Length > MAX_AREA_NAME Then
                    pErrMsg = strMax
                    Ret = False
                End If
            Case NAME_PLACE_NAME
                If pWord.Length > MAX_PLACE_NAME Then
                    pErrMsg = strMax
                    Ret = False
                End If
            ' Headers without their own case, such as 全市 and the area name columns of the place
            ' CSV, only get numeric values narrowed. Those cells must still be non-empty because
            ' of the check at the top.
            Case Else
                If pWord.Length > 0 Then
                    If IsNumeric(pWord) Then
                        pWord = StrConv(pWord, vbNarrow)
                    End If
                End If

        End Select

        Return Ret

    End Function

    ''' <summary>
    ''' ユーザー情報内容チェック
    ''' </summary>
    ''' <param name="pTable"></param>
    ''' <param name="pErrMsg"></param>
    ''' <returns>チェック完了＞True、エラーあり＞False</returns>
    ''' <remarks></remarks>
    Private Function CheckUserInfo(ByVal pTable As DataTable, ByRef pErrMsg As String) As Boolean

        ' Cross-checks each user row against the stored reference data. The group must exist in
        ' the グループ情報 table, the area code must exist among stored areas or be "*", and the place
        ' ID must exist among stored places. All failures are collected per row; on any failure
        ' the joined message goes into pErrMsg and the result is False.
        Dim Ret As Boolean = True
        Dim sql As String = String.Empty
        Dim defaultAreaCodeTable As DataTable
        Dim defaultPlaceIdTable As DataTable
        Dim ErrorExist As Integer = 0
        Dim sbWord As New StringBuilder
        Dim defaultGroupTable As DataTable = Nothing
        Dim ii As Integer
        Dim jj As Integer
        Dim kk As Integer

        'デフォルトエリア取得
        defaultAreaCodeTable = GetData_Area()
        defaultPlaceIdTable = GetData_Place()

        ' Without stored areas or places nothing can be matched, so those messages are returned
        ' without checking any row.
        If defaultAreaCodeTable Is Nothing OrElse defaultAreaCodeTable.Rows.Count = 0 Then
            sbWord.Append("エリア情報が登録されていません。")
        End If
        If defaultPlaceIdTable Is Nothing OrElse defaultPlaceIdTable.Rows.Count = 0 Then
            If sbWord.Length > 0 Then
                sbWord.Append("<br>")
            End If
            sbWord.Append("場所情報が登録されていません。")
        End If

        If sbWord.Length = 0 Then

            Dim strGroup As String
            Dim strAreaCode As String
            Dim strPlaceId As String

            sql = "SELECT [グループ] FROM [グループ情報]"
            defaultGroupTable = AppGlobal.DB.GetDataTable(sql)

            If Not defaultGroupTable Is Nothing AndAlso defaultGroupTable.Rows.Count > 0 Then

                For ii = 0 To pTable.Rows.Count - 1
                    strGroup = pTable.Rows(ii)(NAME_GROUP).ToString
                    strAreaCode = pTable.Rows(ii)(NAME_AREA_CODE).ToString
                    strPlaceId = pTable.Rows(ii)(NAME_PLACE_ID).ToString

                    ' ErrorExist counts failed comparisons and is reset to 0 on a match, so after
                    ' each loop a value above 0 means no match was found.
                    For jj = 0 To defaultGroupTable.Rows.Count - 1
                        If strGroup.Equals(defaultGroupTable.Rows.Item(jj)(NAME_GROUP)) Then
                            ErrorExist = 0
                            Exit For
                        Else
                            ErrorExist += 1
                        End If
                    Next

                    If ErrorExist > 0 Then
                        If sbWord.Length > 0 Then
                            sbWord.Append("<br>")
                        End If
                        sbWord.Append((ii + 1).ToString & "行目：使用出来ないグループが入力されています。")
                    End If

                    ' Area codes have already been padded by CheckData, so a CSV value of "1" is
                    ' compared as "01". "*" is accepted on the first pass of the loop.
                    For kk = 0 To defaultAreaCodeTable.Rows.Count - 1
                        If strAreaCode.Equals(defaultAreaCodeTable.Rows.Item(kk)(NAME_AREA_CODE)) Then
                            ErrorExist = 0
                            Exit For
                        ElseIf strAreaCode = "*" Then
                            ErrorExist = 0
                            Exit For
                        Else
                            ErrorExist += 1
                        End If
                    Next

                    If ErrorExist > 0 Then
                        If sbWord.Length > 0 Then
                            sbWord.Append("<br>")
                        End If
                        sbWord.Append((ii + 1).ToString & "行目：使用出来ないエリアコードが入力されています。")
                    End If

                    ' Place IDs are compared in the padded form produced by CheckData, so a
                    ' numeric ID must equal the stored c_skey after padding.
                    For jj = 0 To defaultPlaceIdTable.Rows.Count - 1
                        If strPlaceId.Equals(defaultPlaceIdTable.Rows.Item(jj)(NAME_PLACE_ID)) Then
                            ErrorExist = 0
                            Exit For
                        Else
                            ErrorExist += 1
                        End If
                    Next

                    If ErrorExist > 0 Then
                        If sbWord.Length > 0 Then
                            sbWord.Append("<br>")
                        End If
                        sbWord.Append((ii + 1).ToString & "行目：使用出来ない場所IDが入力されています。")
                    End If
                Next

            Else
                sbWord.Append("グループ情報が登録されていません。")
            End If

        End If

        If sbWord.Length > 0 Then
            pErrMsg = sbWord.ToString
            Ret = False
        End If

        'チェック完了
        Return Ret

    End Function

    ''' <summary>
    ''' Reads the place CSV's area matrix. Column 2 is 全市, and columns 3 onward are area names
    ''' matched against stored area names. For each row it builds "*" when 全市 is 1, or the
    ''' comma-joined codes of the areas marked 1, and appends it to pCodeList. A row with no area
    ''' marked adds nothing and is reported instead.
    ''' </summary>
    Private Function SetAreaCode(ByVal pTable As DataTable, ByRef pCodeList As ArrayList, ByRef pErrMsg As String) As Boolean

        Dim sb As New StringBuilder
        Dim Ret As Boolean = True
        Dim areaDt As DataTable = GetData_Area()
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim strCodeList As String
        Dim strAreaMei As String

        ' Area names can only become codes when areas are stored, so the import stops here if
        ' there are none.
        If areaDt Is Nothing OrElse areaDt.Rows.Count = 0 Then
            pErrMsg = "エリア情報が登録されていません。"
            Return False
        End If

        For i = 0 To pTable.Rows.Count - 1
            strCodeList = String.Empty
            ' Columns 0 and 1 hold 場所ID and 場所名, so scanning starts at the 全市 column. Only the
            ' exact text "1" counts as selected.
            For j = 2 To pTable.Columns.Count - 1

                strAreaMei = pTable.Columns(j).ColumnName
                If pTable.Rows(i).Item(j).Equals("1") Then
                    ' 全市 set to 1 wins over any area columns: the code becomes "*" and the
                    ' remaining columns are skipped.
                    If j = 2 Then
                        'エリア「全市」選択時
                        strCodeList = "*"
                        Exit For
                    End If
                    '選択された項目
                    For k = 0 To areaDt.Rows.Count - 1
                        ' Headers are matched to stored areas by exact name. With areas A→01 and
                        ' B→02 and a row marked 1 under both, the result is "01,02". A header
                        ' naming no stored area adds nothing.
                        If strAreaMei = areaDt.Rows(k).Item(NAME_AREA_NAME).ToString Then
                            If strCodeList.Length > 0 Then
                                strCodeList &= ","
                            End If
                            strCodeList &= areaDt.Rows(k).Item(NAME_AREA_CODE).ToString
                        End If
                    Next
                End If
            Next

            ' A row whose cells produce no code at all is reported by its 1-based row number and
            ' adds no entry to pCodeList.
            If strCodeList.Length > 0 Then
                pCodeList.Add(strCodeList)
            Else
                If sb.Length > 0 Then
                    sb.Append("<br>")
                End If
                sb.Append((i + 1).ToString() & "行目：使用出来ないエリアが入力されています。")
            End If
        Next

        If sb.Length > 0 Then
            pErrMsg = sb.ToString
            Ret = False
        End If

        Return Ret

    End Function

    ''' <summary>
    ''' Resolves both paths to absolute form and checks that the file path begins with the folder
    ''' path, ignoring case. Any "..", or a rooted name, is resolved before the comparison.
    ''' </summary>
    Private Function IsInFolder(ByVal pFolder As String, ByVal pPath As String) As Boolean
        Dim folder As String = Path.GetFullPath(pFolder)
        ' The trailing separator makes the prefix test match whole folder names, so a path under
        ' csvX\ does not pass as being inside csv\.
        If Not folder.EndsWith(Path.DirectorySeparatorChar.ToString) Then
            folder &= Path.DirectorySeparatorChar
        End If
        Return Path.GetFullPath(pPath).StartsWith(folder, StringComparison.OrdinalIgnoreCase)
    End Function

#End Region

#Region "タイムアウト用"

    ''' <summary>
    ''' 読み込み時の時刻を取得
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub GetTime()

        ' The database server's clock is used, not the web server's, so the time on the page
        ' follows the database.
        mSaveSystemTime = GetServerDate()

        ' ToJP formats the date with the Japanese era; the raw Date string is passed alongside it
        ' to the client function GetServerTime.
        Dim strSystemDate As String = AppGlobal.Format.ToJP(mSaveSystemTime, "gy年M月d日")
        ClientScript.RegisterStartupScript(Me.GetType, "Timekey", "GetServerTime('" & strSystemDate & "','" & mSaveSystemTime.ToString & "');", True)

    End Sub

    ''' <summary>
    ''' Asks the database for its current time through the SQL expression from
    ''' AppGlobal.DB.GetServerNowSql. The query selects from SENCOM, so it returns a row only when
    ''' that table has at least one row. Errors are rethrown after the table is disposed:
    ''' MessageDialogErrorException unchanged, anything else wrapped in ExceptionDbSelect.
    ''' </summary>
    Private Function GetServerDate() As Date

        Dim sql As String = String.Empty
        Dim DT As DataTable = Nothing
        Dim err As MessageDialogErrorException = Nothing

        sql = "SELECT TOP 1 " & AppGlobal.DB.GetServerNowSql & " AS [現在日時] FROM SENCOM;"

        Try

            DT = AppGlobal.DB.GetDataTable(sql)
            If DT.Rows.Count > 0 Then
                GetServerDate = GetDate(DT.Rows(0)("現在日時"))
            Else
                ' With SENCOM empty, the fallback is today's local date at midnight, without the
                ' time of day.
                GetServerDate = Now.Date
            End If

            sql = String.Empty

        Catch ex As MessageDialogErrorException

            err = ex

        Catch ex As Exception

            err = New ExceptionDbSelect(ex.Message, ex)

        Finally

            If Not DT Is Nothing Then
                DT.Dispose()
                DT = Nothing
            End If

        End Try

        ' The exception is thrown only after Finally has disposed the DataTable, and only the
        ' first captured error is kept.
        If Not err Is Nothing Then
            Throw err
        End If

    End Function

#End Region

End Class
