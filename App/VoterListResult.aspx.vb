' Shows a voter result list kept in session in one of two grid layouts and passes the server's
' current date to client script. On the first request, Page_Load reads the output kind from
' session. It then binds either the session table through ShowDataList or placeholder tables
' through ShowEmptyResultList, and switches panels and row height. ShowDataList also reads a sort
' option from the session settings and applies a personal font to the name and address columns.
' The back button drops the result table from session and returns to the list page.
Imports System.Drawing
Imports System.Web.UI.WebControls

Public Class VoterListResult
    Inherits FormBasis
    Implements System.Web.SessionState.IRequiresSessionState


    ''' <summary>
    ''' Row height set in Page_Load: "80px" for kind 2, "40px" for every other kind.
    ''' </summary>
    Protected gHeight As String = String.Empty
    ''' <summary>
    ''' Filled by ShowDataList only when a personal font family is found; otherwise Font_Family
    ''' stays empty and Font_Size stays 16.
    ''' </summary>
    Protected Font_Family As String = String.Empty
    Protected Font_Size As Integer = 16

    ''' <summary>
    ''' Output kind read from session; -1 means none was stored. With -1, or any value other than 0,
    ''' 1 or 2, grdResultList is shown but never bound to the session data.
    ''' </summary>
    Private mKindNo As Integer = -1
    ''' <summary>
    ''' Sort option taken from element 1 of the Integer array in VoterListSetting(3); 1 means
    ''' descending by 受付順位.
    ''' </summary>
    Private mSortNo As Integer = 0

    ''' <summary>
    ''' Enum values are cast to indexes into grdResultList.Columns, so their order must follow the
    ''' grid's column order.
    ''' </summary>
    Private Enum grdCol
        受付順位 = 0
        投票者番号 = 1
        氏名 = 2
        生年月日 = 3
        性別 = 4
        受付時間 = 5
        住所 = 6
        選挙名 = 7
        投票種別 = 8
        状態 = 9
    End Enum
    ''' <summary>
    ''' Column indexes for grdResultList2, the two-line layout, which has no 受付順位 or 受付時間 column.
    ''' </summary>
    Private Enum grdCol2
        投票者番号 = 0
        氏名 = 1
        生年月日 = 2
        性別 = 3
        住所 = 4
        選挙名 = 5
        投票種別 = 6
        状態 = 7
    End Enum

    Protected Sub Page_Init(sender As Object, e As EventArgs) Handles Me.Init

    End Sub

    Protected Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Binding runs only on the first request; on postbacks the grids keep what view state
        ' restored, and mKindNo stays -1.
        If IsPostBack Then
            Return
        End If

        ' CInt throws if the stored value cannot be converted to an integer.
        If Not Session("OutputKind") Is Nothing Then
            mKindNo = CInt(Session("OutputKind"))
        End If

        '帳票連携用データテーブル情報取得
        If Not Session("ResultDataTable") Is Nothing Then
            ShowDataList()
        Else
            ShowEmptyResultList()
        End If

        ' Kind 2 switches to the two-line grid panel and doubles the row height.
        If mKindNo = 2 Then '印刷種別：簡易2行
            pnlResultList.Visible = False
            pnlResultList2.Visible = True

            gHeight = "80px"
        Else
            pnlResultList.Visible = True
            pnlResultList2.Visible = False

            gHeight = "40px"
        End If

        ' 現在日時取得
        Dim sNow As String
        ' Keeps DateTime.MinValue if the query returns no rows.
        Dim dtNow As DateTime
        Dim dt As DataTable = Nothing
        Dim sSQL As String
        Try
            sSQL = "SELECT " & AppGlobal.DB.GetServerNowSql() & "AS[現在日時];"
            dt = AppGlobal.DB.GetDataTable(sSQL)
            If dt.Rows.Count > 0 Then
                dtNow = GetDate(dt.Rows(0)("現在日時")) 'DateTime
            End If
        Finally
            ' Runs even when the query throws, so the table is released before the exception
            ' propagates.
            If dt IsNot Nothing Then
                dt.Dispose()
                dt = Nothing
            End If
        End Try

        sNow = AppGlobal.Format.ToJP(dtNow, "gy年M月d日")

        ' The fixed key "Timekey" stops the script being registered twice in one request; dtNow is
        ' passed in its default ToString form next to the era-formatted date.
        ClientScript.RegisterStartupScript(Me.GetType(), "Timekey", "GetServerTime('" & sNow & "','" & dtNow.ToString & "');", True)

    End Sub

#Region " メソッド "

    ''' <summary>
    ''' データ一覧用イベント
    ''' </summary>
    Private Sub ShowDataList()

        Dim dt As DataTable

        ' DirectCast throws if the session holds something other than a DataTable.
        dt = DirectCast(Session("ResultDataTable"), DataTable)

        If Not dt Is Nothing Then

            ' A table with zero rows leaves both grids unbound, and ShowEmptyResultList is not
            ' called in that case.
            If dt.Rows.Count > 0 Then

                If mKindNo = 2 Then '印刷種別：簡易2行
                    grdResultList2.DataSource = Nothing

                    grdResultList2.DataSource = dt
                    ' Binding at least one row is what creates HeaderRow, which the next line
                    ' moves into a thead section.
                    grdResultList2.DataBind()

                    ' DataGridを設定
                    grdResultList2.HeaderRow.TableSection = TableRowSection.TableHeader
                Else
                    grdResultList.DataSource = Nothing
                    ' Kind 0 hides the reception order and time columns; kind 1 hides the address
                    ' column instead.
                    If mKindNo = 0 Then

                        grdResultList.DataSource = dt

                        grdResultList.DataBind()

                        ' DataGridを設定
                        grdResultList.HeaderRow.TableSection = TableRowSection.TableHeader
                        '受付順位と受付時間の列は非表示
                        grdResultList.Columns(grdCol.受付順位).Visible = False
                        grdResultList.Columns(grdCol.受付時間).Visible = False

                    ElseIf mKindNo = 1 Then

                        '並び替え設定
                        If Not Session("VoterListSetting") Is Nothing Then

                            Dim settingList As ArrayList = DirectCast(Session("VoterListSetting"), ArrayList)
                            ' Throws if the settings list has fewer than four items or item 3 is
                            ' not an Integer array.
                            Dim intSettingData() As Integer = CType(settingList(3), Integer())

                            mSortNo = intSettingData(1)

                        End If

                        ' Example: rows with 受付順位 1, 2, 3 are shown as 3, 2, 1 when mSortNo is 1;
                        ' any other value keeps the table's own order.
                        If mSortNo = 1 Then
                            'キー指定ぽっ並び替え
                            Dim dv As DataView = New DataView(dt)
                            dv.Sort = "受付順位 DESC"

                            grdResultList.DataSource = dv
                        Else
                            grdResultList.DataSource = dt
                        End If

                        grdResultList.DataBind()

                        ' DataGridを設定
                        grdResultList.HeaderRow.TableSection = TableRowSection.TableHeader
                        '住所の列は非表示
                        grdResultList.Columns(grdCol.住所).Visible = False
                    End If
                End If
            End If
        End If

        Dim personalFamily As System.Drawing.FontFamily

        ' GetFontFamilyForPersonal is called twice; the second result is the one used.
        If Not GetFontFamilyForPersonal() Is Nothing Then
            personalFamily = GetFontFamilyForPersonal()

            ' A 10-point regular font is built only to read its name and size, so Font_Size
            ' becomes 10 whenever this branch runs.
            Dim personalFont As Font = New Font(personalFamily, 10, FontStyle.Regular)   '文字フォント

            If personalFamily Is Nothing = False Then
                'DataGridに対して定形の文字の場合設定
                If mKindNo = 2 Then
                    ' Kind 2 needs grdCol2 indexes because its grid has a different column order.
                    grdResultList2.Columns(grdCol2.氏名).ItemStyle.Font.Name = personalFont.Name
                    grdResultList2.Columns(grdCol2.氏名).ItemStyle.Font.Size = CType(personalFont.Size, Integer)
                    grdResultList2.Columns(grdCol2.住所).ItemStyle.Font.Name = personalFont.Name
                    grdResultList2.Columns(grdCol2.住所).ItemStyle.Font.Size = CType(personalFont.Size, Integer)
                Else
                    'DataGridに対して定形の文字の場合設定
                    grdResultList.Columns(grdCol.氏名).ItemStyle.Font.Name = personalFont.Name
                    grdResultList.Columns(grdCol.氏名).ItemStyle.Font.Size = CType(personalFont.Size, Integer)
                    grdResultList.Columns(grdCol.住所).ItemStyle.Font.Name = personalFont.Name
                    grdResultList.Columns(grdCol.住所).ItemStyle.Font.Size = CType(personalFont.Size, Integer)

                End If
                Font_Family = personalFont.Name     'フォントネーム
                Font_Size = CType(personalFont.Size, Integer)
            End If
            ' Releases the GDI font created above.
            personalFont.Dispose()
        End If

    End Sub

    ''' <summary>
    ''' データが存在しない場合、結合するデータグリッド設定
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ShowEmptyResultList()
        ' Binds one placeholder row to each grid so they render their structure when no result
        ' table is in session.
        grdResultList.DataSource = Nothing

        Dim dr, r2 As DataRow

        Dim dtKekka1 As DataTable = New DataTable  '投票受付者一覧結果格納
        Dim dtKekka2 As DataTable = New DataTable  '投票受付者一覧結果格納


        ' Columns added without a type default to String; their names are the fields the grid
        ' columns bind to.
        dtKekka1.Columns.Add("受付順位")
        dtKekka1.Columns.Add("投票者番号")
        dtKekka1.Columns.Add("フリガナ")
        dtKekka1.Columns.Add("氏名")
        dtKekka1.Columns.Add("生年月日")
        dtKekka1.Columns.Add("性別")
        dtKekka1.Columns.Add("住所1")
        dtKekka1.Columns.Add("住所2")
        dtKekka1.Columns.Add("受付時間1")
        dtKekka1.Columns.Add("選挙名")
        dtKekka1.Columns.Add("投票種別")
        dtKekka1.Columns.Add("状態")

        ' A new row has DBNull in every column, so it renders as blank cells.
        dr = dtKekka1.NewRow()
        dtKekka1.Rows.Add(dr)

        grdResultList.DataSource = dtKekka1
        grdResultList.DataBind()

        grdResultList2.DataSource = Nothing

        dtKekka2.Columns.Add("投票者番号")
        dtKekka2.Columns.Add("フリガナ")
        dtKekka2.Columns.Add("氏名")
        dtKekka2.Columns.Add("生年月日")
        dtKekka2.Columns.Add("性別")
        dtKekka2.Columns.Add("住所1")
        dtKekka2.Columns.Add("住所2")
        dtKekka2.Columns.Add("選挙名1")
        dtKekka2.Columns.Add("選挙名2")
        dtKekka2.Columns.Add("選挙名3")
        dtKekka2.Columns.Add("選挙名4")
        dtKekka2.Columns.Add("選挙名5")
        dtKekka2.Columns.Add("選挙名6")
        dtKekka2.Columns.Add("選挙名7")
        dtKekka2.Columns.Add("選挙名8")
        dtKekka2.Columns.Add("投票種別1")
        dtKekka2.Columns.Add("投票種別2")
        dtKekka2.Columns.Add("投票種別3")
        dtKekka2.Columns.Add("投票種別4")
        dtKekka2.Columns.Add("投票種別5")
        dtKekka2.Columns.Add("投票種別6")
        dtKekka2.Columns.Add("投票種別7")
        dtKekka2.Columns.Add("投票種別8")
        dtKekka2.Columns.Add("状態1")
        dtKekka2.Columns.Add("状態2")
        dtKekka2.Columns.Add("状態3")
        dtKekka2.Columns.Add("状態4")
        dtKekka2.Columns.Add("状態5")
        dtKekka2.Columns.Add("状態6")
        dtKekka2.Columns.Add("状態7")
        dtKekka2.Columns.Add("状態8")

        '全てのデータ列を0番目から順に順位をインサート
        r2 = dtKekka2.NewRow()

        ' Puts each column's index in its cell as text, e.g. 投票者番号 gets "0" and 状態8, the 31st
        ' column, gets "30".
        For i As Integer = 0 To dtKekka2.Columns.Count - 1
            r2(i) = i
        Next

        dtKekka2.Rows.Add(r2)
        '↑上記によりgrdResultListにも空データがはいるので全件エラーにならない

        grdResultList2.DataSource = dtKekka2
        grdResultList2.DataBind()
    End Sub

#End Region

#Region " イベント "
    ''' <summary>
    ''' 一覧へ戻るボタン押下イベント
    ''' </summary>
    ''' <param name="sender">イベントソース</param>
    ''' <param name="e">イベントハンドラ</param>
    ''' <remarks></remarks>
    Protected Sub btnBack_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBack.Click
        ' Clears the result so a later visit does not show stale data.
        Session.Remove("ResultDataTable")

        ' Passing False means the current response is not ended at once, so the rest of the page
        ' lifecycle still runs before the redirect is sent.
        Response.Redirect("VoterList.aspx", False)
    End Sub
#End Region

End Class
