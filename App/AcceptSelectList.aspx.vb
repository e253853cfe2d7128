' Shows the voter rows from a search result held in session, lets the user pick one, and returns
' to Accept.aspx. On the first request, Page_Init1 unpacks the six-item
' Session("SearchResultData") list into fields. Page_Load then builds the grid through showData,
' enables the select button only when there are rows, and passes the server date to a client
' script. RowCreated wires client-side row selection. btnSelect_Click reads the chosen row
' position from the AcceptList cookie, rebuilds the rows from session, and stores that voter's
' keys in Session("SelectResult"). Both buttons remove the search data and redirect back.
Option Strict On
Option Explicit On

Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.HttpRequest
Imports System.Drawing
Imports System.Drawing.Font
Imports System.Drawing.FontFamily

''' <summary>
''' Reads and writes Session throughout: the search result list on entry and the chosen voter on
''' exit.
''' </summary>
Public Class AcceptSelectList
    Inherits FormBasis
    Implements System.Web.SessionState.IRequiresSessionState

#Region "定数"
    Private Const CLIANT_WIDTH As Integer = 900         'クライアント幅
    Private Const CLIANT_HEIGHT As Integer = 650        'クライアント高

    ''' <summary>
    ''' The member order must match both the grid's column order and the DataTable columns built in
    ''' showData, because each value is used as an array position in a row and as a grid column
    ''' index.
    ''' </summary>
    Private Enum grdCol
        [No]
        名簿区分
        選挙人属性
        名簿番号
        漢字氏名
        生年月日
        性別
        現住所
        個人番号
        執行日
    End Enum

    Private Enum lstNo
        データ
        区割り情報
        性別
        クラス
        世帯コード
        世帯バーコード
    End Enum
#End Region

#Region "変数"
    ''' <summary>
    ''' Holds the rows from the search, taken from item 0 of the session list; a new page instance
    ''' is created for each request, so this is empty on postbacks until a handler reloads it.
    ''' </summary>
    Private mDataRows As DataRowCollection
    Private mOwner As FormBasisContents
    Private mIsFamilyCode As Boolean                '世帯コードにて呼ばれたかを保持する
    Private mIsFamilyBarCode As Boolean             '世帯バーコードにて呼ばれたかを保持する
    ''' <summary>
    ''' True only when an owner form exists and the search returned at least one row; it drives
    ''' btnSelect.Enabled.
    ''' </summary>
    Private mEnabled As Boolean
    Private mConstituency As Constituency
    Private mSex() As CodeItemInteger

    ' 特殊文字の各欄の幅
    Protected Font_Family As String = String.Empty
    ''' <summary>
    ''' Starts at 16 and becomes the profile font's size (10) when showData finds a personal font
    ''' family.
    ''' </summary>
    Protected Font_Size As Integer = 16
    ''' <summary>
    ''' Col_Name and Col_Address are CSS selectors for the name and address cells; showData sets
    ''' them according to which columns are visible.
    ''' </summary>
    Protected Col_Name As String = String.Empty
    Protected Col_Address As String = String.Empty
    Protected WidestData0 As Integer = 0
    Protected WidestData1 As Integer = 0
    Protected WidestData2 As Integer = 0
    Protected WidestData3 As Integer = 0
    Protected WidestData4 As Integer = 0
    Protected WidestData5 As Integer = 0
    Protected WidestData6 As Integer = 0
    Protected WidestData7 As Integer = 0
    Protected WidestData8 As Integer = 0
    Protected WidestData9 As Integer = 0
#End Region

#Region "プロパティー"
#End Region

#Region "コンストラクタ"
    ''' <summary>
    ''' ASP.NETがページを生成するときのコンストラクタ。
    ''' 検索結果などの６つの値は、Page_Init1でSession("SearchResultData")から取得する。
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Its parameters mirror the six items Page_Init1 unpacks from the session list, but the body
    ''' assigns none of them, so the fields are filled only in Page_Init1.
    ''' </summary>
    Public Sub New(ByRef datRows As DataRowCollection, ByRef mstConstituency As Constituency, ByRef mstSex() As CodeItemInteger, _
                   ByRef frmOwner As FormBasisContents, ByRef isFamilyCode As Boolean, ByRef isFamilyBarCode As Boolean)
    End Sub
#End Region

#Region "プロパティー"
#End Region

#Region "オーバーライド部"
#End Region

#Region "Page ライフ サイクルのイベント"
    ''' <summary>
    ''' Runs only on the first request and only when a search result is in session. Otherwise every
    ''' field stays Nothing or False, and showData produces just the blank placeholder row.
    ''' </summary>
    Protected Sub Page_Init1(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles Me.Init
        'ページのビューステート値が無効なとき
        If Not Page.IsPostBack AndAlso Session("SearchResultData") IsNot Nothing Then
            ' 選挙人検索結果データ取得
            Dim sData As ArrayList = CType(Session("SearchResultData"), ArrayList)
            ' The items are positional: 0 rows, 1 constituency, 2 sex codes, 3 owner form, 4
            ' household-code flag, 5 household-barcode flag.
            mDataRows = CType(sData.Item(0), DataRowCollection)
            mOwner = CType(sData.Item(3), FormBasisContents)
            mIsFamilyCode = DirectCast(sData.Item(4), Boolean)
            mIsFamilyBarCode = DirectCast(sData.Item(5), Boolean)
            If mOwner IsNot Nothing Then
                ' Clears any voter row the owner form already holds, so leaving this page without
                ' a selection leaves the owner with no voter.
                mOwner.VoterDataRow = Nothing
            End If
            mConstituency = CType(sData.Item(1), Constituency)
            mSex = CType(sData.Item(2), CodeItemInteger())
        End If
    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles Me.Load

        ' Work is done only on the first request; postbacks are handled by the button events,
        ' which redirect away.
        If Not Page.IsPostBack Then

            'データ表示
            showData(mConstituency, mSex)

            '選択出来る条件（処理対象者を特定）
            mEnabled = (Not mOwner Is Nothing)

            ' The three checks are chained so that Count is never read on a Nothing collection.
            If mEnabled Then
                mEnabled = (mDataRows IsNot Nothing)
            End If

            If mEnabled Then
                mEnabled = (mDataRows.Count > 0)
            End If

            '選択ボタン利用制御
            btnSelect.Enabled = mEnabled

            'サーバ日時取得
            Dim nowJap As String
            Dim work As DataTable = Nothing
            Dim now As DateTime
            Try
                ' Asks the database for its own current time rather than using the web server's
                ' clock.
                Dim strSQLNowtime As String = "SELECT " + AppGlobal.DB.GetServerNowSql + "AS[現在日時];"
                work = AppGlobal.DB.GetDataTable(strSQLNowtime)
                ' If no row comes back, now keeps DateTime's default value, and that value is what
                ' gets formatted and sent to the client.
                If work.Rows.Count > 0 Then
                    With work.Rows(0)
                        now = GetDate(.Item("現在日時"))

                    End With
                End If

            Finally
                ' Disposes the table even if the query or date conversion throws.
                If work IsNot Nothing Then
                    work.Dispose()
                    work = Nothing
                End If
            End Try
            nowJap = AppGlobal.Format.ToJP(now, "gy年M月d日")

            ' Passes the era-formatted date and the raw DateTime text to the client function
            ' GetServerTime once the page loads.
            Page.ClientScript.RegisterStartupScript([GetType](), "Timekey", "GetServerTime('" + nowJap + "','" + now.ToString + "');", True)


        End If

    End Sub
#End Region

#Region "関数"

    Private ReadOnly Property isOwnerAccept() As Boolean
        Get
            ' True only for an owner that is a FormBasisAccept.
            Return Not mOwner Is Nothing AndAlso TypeOf mOwner Is FormBasisAccept
        End Get
    End Property

    Private ReadOnly Property isUsePrintListButton() As Boolean
        Get
            ' True only when SystemBefore is set, the owner is an accept form, and the list was
            ' not reached through a household code or household barcode.
            Return AppGlobal.System.SystemBefore And Me.isOwnerAccept AndAlso Not mIsFamilyCode AndAlso Not mIsFamilyBarCode
        End Get
    End Property
#End Region

#Region "イベント処理"
    'キャンセルボタン押下時

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        If mOwner IsNot Nothing Then
            mOwner.VoterDataRow = Nothing
        End If
        Session.Remove("SearchResultData")
        ' Passing False means the response is not ended right away, so the rest of the page
        ' lifecycle still runs after the redirect is set.
        Response.Redirect("Accept.aspx", False)

    End Sub

    Private Sub btnSelect_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSelect.Click
        ' Integer.MinValue stands for "no selection"; only an index of 0 or more leads to storing
        ' a result.
        Dim index As Integer = Integer.MinValue

        If Request.Cookies("AcceptList") IsNot Nothing AndAlso Request.Cookies("AcceptList").Value.Length > 0 Then
            ' Integer.Parse throws if the cookie holds non-numeric text. The cookie is then
            ' emptied so that a stale index is not reused on a later post.
            index = Integer.Parse(Request.Cookies("AcceptList").Value)
            Response.Cookies("AcceptList").Value = String.Empty
        End If

        ' The rows must be read from session again here because the fields set in Page_Init1 do
        ' not survive into this postback's page instance.
        If Session("SearchResultData") Is Nothing = False AndAlso index > -1 Then
            ' 選挙人検索結果データ取得
            Dim sData As ArrayList = CType(Session("SearchResultData"), ArrayList)
            mDataRows = CType(sData.Item(0), DataRowCollection)

            '選挙人選択画面の選択行のデータがある
            If mDataRows.Count > 0 Then

                Dim Data As DataRow
                Dim SelectData As New Hashtable()

                '選択行のデータを取得する
                Data = mDataRows(0).Table.Rows(index)

                '取得したデータを、Session「SelectResult」へセットする
                SelectData.Add("個人番号", GetString(Data("個人番号")))
                ' Only the person number, list category and election date are passed on, all as
                ' strings, in a Hashtable under Session("SelectResult").
                SelectData.Add("名簿区分", GetString(Data("名簿区分")))
                SelectData.Add("執行日", GetString(Data("執行日")))
                Session("SelectResult") = SelectData
            End If

        End If

        If Not mOwner Is Nothing Then
            mOwner.VoterDataRow = Nothing
        End If
        Session.Remove("SearchResultData")
        Response.Redirect("Accept.aspx", False)

    End Sub

    ''' <summary>
    ''' Builds one string array per source row, in grdCol order, and binds the grids only when at
    ''' least one row was produced; otherwise the blank placeholder from ShowEmptyVoterList stays.
    ''' </summary>
    Private Sub showData(ByRef mstConstituency As Constituency, ByRef mstSex() As CodeItemInteger)

        ' 空のためヘッダーのみ作成
        ShowEmptyVoterList()

        ' プロファイルからフォントファミリーリストを取得 
        If Me.GetFontFamilyForPersonal() IsNot Nothing Then
            ' The profile font is applied at a fixed 10 points, so Font_Size becomes 10 whenever a
            ' personal font family exists.
            Dim personal As FontFamily = Me.GetFontFamilyForPersonal
            Dim font As New System.Drawing.Font(personal, 10, FontStyle.Regular)
            If personal IsNot Nothing Then
                ' 漢字氏名と現住所の文字０のフォントを交互タイプに変更
                grdVoter.Columns(grdCol.漢字氏名).ItemStyle.Font.Name = font.Name
                grdVoter.Columns(grdCol.漢字氏名).ItemStyle.Font.Size = CInt(font.Size)
                grdVoter.Columns(grdCol.現住所).ItemStyle.Font.Name = font.Name
                grdVoter.Columns(grdCol.現住所).ItemStyle.Font.Size = CInt(font.Size)

                Font_Family = font.Name
                Font_Size = CInt(font.Size)
            End If
        End If

        ' IE11対応
        ' オンライン処理以外では、名簿区分と選挙人属性を非表示とする
        If AppGlobal.System.SearchElectorList = True Then
            grdVoter.Columns(grdCol.名簿区分).Visible = True
            grdVoter.Columns(grdCol.選挙人属性).Visible = True
            ' The selector column numbers shift with visibility. With all columns shown, name is
            ' column 4 and address column 7. With the list-category and attribute columns hidden,
            ' they become columns 2 and 5.
            Col_Name = "div.g_BodyStatic div.g_Cl.g_Cl4 div"
            Col_Address = "div.g_BodyStatic div.g_Cl.g_Cl7 div"

            ' The separate header grid is kept in step so that its columns line up with the body
            ' grid.
            grdVoterHead.Columns(grdCol.名簿区分).Visible = True
            grdVoterHead.Columns(grdCol.選挙人属性).Visible = True
        Else
            grdVoter.Columns(grdCol.名簿区分).Visible = False
            grdVoter.Columns(grdCol.選挙人属性).Visible = False
            Col_Name = "div.g_BodyStatic div.g_Cl.g_Cl2 div"
            Col_Address = "div.g_BodyStatic div.g_Cl.g_Cl5 div"

            grdVoterHead.Columns(grdCol.名簿区分).Visible = False
            grdVoterHead.Columns(grdCol.選挙人属性).Visible = False
        End If

        Dim dt As New DataTable()

        dt.Columns.Add("No")
        dt.Columns.Add("名簿区分")
        dt.Columns.Add("選挙人属性")
        dt.Columns.Add("名簿番号")
        dt.Columns.Add("漢字氏名")
        dt.Columns.Add("生年月日")
        dt.Columns.Add("性別")
        dt.Columns.Add("現住所")
        dt.Columns.Add("個人番号")
        dt.Columns.Add("執行日")

        ' Both the owner and the rows must be present; without an owner, no data rows are shown
        ' even if rows exist.
        If (Not mOwner Is Nothing) And (Not mDataRows Is Nothing) Then
            For i As Integer = 0 To mDataRows.Count - 1
                Dim row As String()
                row = Nothing

                ' Source rows whose list category is null produce no array and are left out of the
                ' grid, which also shifts the numbering in the No column.
                If Not IsDBNull(mDataRows(i).Item("名簿区分")) Then
                    ReDim row(grdVoter.Columns.Count - 1)
                    row(grdCol.名簿区分) = GetString(mDataRows(i).Item("名簿区分T"))
                End If

                If row IsNot Nothing Then
                    row(grdCol.[No]) = (i + 1).ToString()

                    '----名簿番号----
                    Dim n As Integer = grdCol.名簿番号
                    Dim kubun As Boolean = False

                    row(n) = String.Empty
                    If Not IsDBNull(mDataRows(i).Item("投票区コード")) Then
                        row(n) = GetString(mDataRows(i).Item("投票区コード"))
                        If mstConstituency IsNot Nothing Then
                            row(n) = row(n).PadLeft(mstConstituency.DigitCodePolls, "0"c)
                        End If
                        kubun = True
                    End If

                    If Not IsDBNull(mDataRows(i).Item("簿冊番号")) Then
                        If kubun Then
                            row(n) &= "-"
                        End If
                        row(n) &= GetString(mDataRows(i).Item("簿冊番号"))
                        kubun = True
                    End If

                    If Not IsDBNull(mDataRows(i).Item("頁番号")) Then
                        If kubun Then
                            row(n) &= "-"
                        End If
                        row(n) &= GetString(mDataRows(i).Item("頁番号"))
                        kubun = True
                    End If

                    If Not IsDBNull(mDataRows(i).Item("行番号")) Then
                        If kubun Then
                            row(n) &= "-"
                        End If
                        row(n) &= GetString(mDataRows(i).Item("行番号"))
                    End If

                    row(grdCol.選挙人属性) = GetString(mDataRows(i).Item("選挙人属性T"))               'grdColとCodeItemとの対応取とるのが面倒(2択)
                    row(grdCol.漢字氏名) = GetString(mDataRows(i).Item("漢字氏名"))
                    row(grdCol.生年月日) = GetDateIntJP(mDataRows(i).Item("生年月日"))

                    '----性別----
                    n = grdCol.性別
                    row(n) = String.Empty
                    If Not mstSex Is Nothing Then
                        Dim cd As Integer = GetInteger(mDataRows(i).Item("性別"))
                        ' Integer.MinValue is treated as "no code". If no sex entry matches, the
                        ' cell stays empty.
                        If cd > Integer.MinValue Then
                            For j As Integer = 0 To mstSex.Length - 1
                                If mstSex(j).Code = cd Then
                                    row(n) = mstSex(j).Text
                                    Exit For
                                End If
                            Next
                        End If
                    End If

                    Dim strAddress1 As String
                    Dim strAddress2 As String

                    n = grdCol.現住所

                    '現住所調整
                    '現住所の有り無しは、別処理で実施するため
                    '現住所のnullは、空白で埋める
                    strAddress1 = GetString(mDataRows(i).Item("現住所１")).Trim
                    strAddress2 = GetString(mDataRows(i).Item("現住所２")).Trim
                    ' Both address parts are joined with a full-width space. If only one is
                    ' present it is used alone, and if both are empty the cell is empty.
                    If strAddress1.Length > 0 And strAddress2.Length > 0 Then
                        row(n) = strAddress1 + "　" + strAddress2
                    ElseIf strAddress1.Length > 0 Then
                        row(n) = strAddress1
                    Else
                        row(n) = strAddress2
                    End If

                    '----個人番号----
                    n = grdCol.個人番号
                    row(n) = GetString(mDataRows(i).Item("個人番号"))
                    ' Pads the person number with leading zeros to PlacePersonNumber digits, so
                    ' "123" with a width of 5 becomes "00123".
                    If row(n).Length < AppGlobal.System.PlacePersonNumber Then
                        row(n) = row(n).PadLeft(AppGlobal.System.PlacePersonNumber, "0"c)
                    End If

                    row(grdCol.執行日) = AppGlobal.Format.ToJP(GetDate(mDataRows(i).Item("執行日")))


                    dt.Rows.Add(row)
                End If
            Next
        End If

        If dt IsNot Nothing Then
            If dt.Rows.Count > 0 Then
                grdVoter.DataSource = dt
                grdVoter.DataBind()
                ' Marks the header row as a table header so that it renders inside a thead
                ' section.
                grdVoter.HeaderRow.TableSection = TableRowSection.TableHeader


                ' The header grid is bound to the same table so that its columns are sized from
                ' the same data.
                grdVoterHead.DataSource = dt
                grdVoterHead.DataBind()
            End If
        End If
    End Sub

    ''' <summary>
    ''' 空の投票者一覧を表示する
    ''' </summary>
    Private Sub ShowEmptyVoterList()
        ' A GridView bound to zero rows renders no header by default, so a single blank row is
        ' bound to make the column headers appear before any data exists.
        grdVoter.DataSource = Nothing

        Dim dt As New DataTable()

        dt.Columns.Add("No")
        dt.Columns.Add("名簿区分")
        dt.Columns.Add("選挙人属性")
        dt.Columns.Add("名簿番号")
        dt.Columns.Add("漢字氏名")
        dt.Columns.Add("生年月日")
        dt.Columns.Add("性別")
        dt.Columns.Add("現住所")
        dt.Columns.Add("個人番号")
        dt.Columns.Add("執行日")

        Dim dr As DataRow = dt.NewRow()
        dt.Rows.Add(dr)
        grdVoter.DataSource = dt
        grdVoter.DataBind()

    End Sub

    Protected Sub grdVoter_DataBound(sender As Object, e As EventArgs) Handles grdVoter.DataBound
    End Sub

    Protected Sub grdVoter_RowCreated(sender As Object, e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles grdVoter.RowCreated
        If e.Row.RowType = DataControlRowType.DataRow Then
            ' Only plain and alternate data rows are wired; rows in other states, such as selected
            ' or edit, keep their default markup.
            If e.Row.RowState = DataControlRowState.Normal OrElse e.Row.RowState = DataControlRowState.Alternate Then
                ' Each row gets a matching id and class built from its zero-based RowIndex. This
                ' is the same zero-based numbering btnSelect_Click expects when it reads a row
                ' position from the AcceptList cookie.
                e.Row.ID = "tblRow" + e.Row.RowIndex.ToString()
                ' A TabIndex of -1 takes rows out of the Tab order; keyboard movement between rows
                ' is handled by SelectSibling on keydown.
                e.Row.TabIndex = -1
                e.Row.Attributes("class") = "tblRow" + e.Row.RowIndex.ToString()
                e.Row.Attributes("onclick") = String.Format("javascript:SelectRow(this, {0});", e.Row.RowIndex)
                e.Row.Attributes("ondblclick") = "javascript:getDblClick();"
                e.Row.Attributes("onkeydown") = "javascript:return SelectSibling(event);"
                ' Returning false from onselectstart stops text from being highlighted when a row
                ' is clicked or double-clicked.
                e.Row.Attributes("onselectstart") = "javascript:return false;"
            End If
        End If
    End Sub


#End Region

End Class
