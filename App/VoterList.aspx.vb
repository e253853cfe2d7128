' Builds a list of voters who have been received for voting, filtered by polling place, vote
' status, election and either a reception-time window or a range of counts, and passes it to
' VoterListResult.aspx through the session. Page_Load fills the election combo from 選挙情報 for the
' execution day and stores the election array in session "SenkyoMei", because page fields start
' over on each request; btnResult_Click reads that array back before it runs CreateTempData (one
' row per vote record) or CreateTempData1 (one row per person, with up to eight election slots).
' Both builders and GetVoteCount query 投票情報 joined to 選挙人台帳 with the same filters, so the count
' placed in the end box matches the rows CreateTempData later indexes into. The chosen settings
' are saved in "VoterListSetting" in SetNum order, and Page_Load replays them the next time the
' page is opened. OptNarabiEvent and OptTimeEvent switch which controls are enabled and whether
' the range boxes hold hours and minutes or counts.
Option Explicit On
#Region "参照"

Imports System.Text
Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports System.Drawing
Imports System.Data
Imports System.Data.OleDb
Imports System.Globalization

#End Region

Partial Public Class VoterList
    Inherits FormBasis
#Region " フィールド"

    ''' <summary>
    ''' These are the two user IDs for which Page_Load presets the polling place from the first
    ''' SENCOM 'W8' row whose c_ad1 is numeric. All other users get the place from the session
    ''' values UserPlaceCode and UserPlaceName.
    ''' </summary>
    Private Const FIX_USER_00_ID As String = "634"
    Private Const FIX_USER_01_ID As String = "plans1" 'パスポート検証用

    '一時テーブル(指定無し用)
    Private F_TEMP_TBL As String

    Private Const CB_SETDROPPEDWIDTH As Int32 = &H160
    Private mAdapter As New OleDbDataAdapter
    Private mDataSet As New DataSet
    ''' <summary>
    ''' This is the result table that CreateTempData or CreateTempData1 fills and that
    ''' btnResult_Click puts in session "ResultDataTable". A new instance is created on each
    ''' request, so each builder adds its columns to an empty table.
    ''' </summary>
    Private mDataTable As New DataTable
    ''' <summary>
    ''' This is the row being built. CreateTempData1 keeps it across loop passes so that one
    ''' person's election slots collect in the same row before it is added.
    ''' </summary>
    Private mDataRow As DataRow
    Public p_sDay As String = ""
    ''' <summary>
    ''' GetPreInfo sets this. It is the execution day used to choose the elections shown in
    ''' Cmb_Senkyo.
    ''' </summary>
    Public p_sDayVal As Date
    Public p_Mkbn As String
    Public p_UseExcel As Boolean = True
    ''' <summary>
    ''' This is the number of elections on the execution day. It is stored as Int16 because
    ''' btnResult_Click reads it back from the session with DirectCast to Short.
    ''' </summary>
    Private mSenCNT As Int16                            '選挙の数
    ''' <summary>
    ''' Each row of this array is one election: column 0 is the ID, column 1 the full name and
    ''' column 2 the short name. CreateTempData looks up the full name by 選挙ID, and CreateTempData1
    ''' looks up the short name.
    ''' </summary>
    Private mSenkuoInf(0, 2) As String                  '選挙区情報
    Private XLSName As String                           '現行のエクセルファイル名
    Private rep_name As String

    ''' <summary>
    ''' This is a progress marker. It is set to 2 when a data build starts, to 3 when the build loop
    ''' ends, and to 4 once btnResult_Click has a result. It is only written here.
    ''' </summary>
    Private errorNo As Short

    ''' <summary>印刷用データを格納するため</summary>
    Private 投票者情報印刷() As 投票者情報

    'server時間用
    Private mSaveSystemTime As Date
    Private mNowDateTime As Date

    Private Enum ListNum
        画面状態 = 0
        受付可否 = 1
        投票情報 = 2
        個人番号 = 3
        名簿区分 = 4
        執行日 = 5
        立会人氏名 = 6
        選挙人台帳 = 7
        受付可否情報 = 8
    End Enum

    ''' <summary>
    ''' These are the positions in the VoterListSetting ArrayList. Items 3 and 4 change type with
    ''' item 2. When item 2 is 0, item 3 is an ArrayList of six Booleans and item 4 is the
    ''' output-form Boolean. When item 2 is 1, item 3 is Integer() {election index, sort index},
    ''' item 4 is the time-mode Boolean, and item 5 is present.
    ''' </summary>
    Private Enum SetNum
        投票区始 = 0
        投票区名始 = 1
        並び順 = 2
        投票区分_選挙名 = 3    ''''開票者とずらし
        出力形式_受付区間 = 4
        設定区間 = 5
    End Enum
#End Region

#Region " ページ イベント"

    ''' <summary>
    ''' This is a key/data pair that is serialized to JSON for the browser. JavaScriptSerializer
    ''' writes its public properties, KeyCode and Data.
    ''' </summary>
    Private Structure PollInfo
        Private m_Key As String
        Private m_Data As String
        Public Sub New(ByVal key As String, ByVal data As String)
            Me.KeyCode = key
            Me.Data = data
        End Sub
        Public Property KeyCode() As String
            Get
                Return m_Key
            End Get
            Set(ByVal value As String)
                m_Key = value
            End Set
        End Property
        Public Property Data() As String
            Get
                Return m_Data
            End Get
            Set(ByVal value As String)
                m_Data = value
            End Set
        End Property
    End Structure


    ''' <summary>
    ''' This runs on every request, postbacks included. The JSON list is URL-encoded so that quotes
    ''' and other special characters cannot break the single-quoted JavaScript string passed to
    ''' SetJsonData.
    ''' </summary>
    Protected Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        Dim Json = New System.Web.Script.Serialization.JavaScriptSerializer()
        Dim value As String = Json.Serialize(GetPollsName)
        value = HttpUtility.UrlEncode(value)
        ClientScript.RegisterStartupScript(Me.GetType, "Jsonkey", "SetJsonData('" & value & "');", True)
    End Sub

    'jsonセット(同行者許可対応)
    Private Function GetPollsName() As List(Of PollInfo)
        Dim sSql As String = String.Empty
        ' Each SENCOM row with c_id 'W8' and c_key '1' becomes one PollInfo, with c_skey as the
        ' key and c_data as the data, in c_skey order. No matching rows gives an empty list, which
        ' serializes as "[]".
        sSql = "SELECT c_skey, c_data FROM SENCOM WHERE c_id = 'W8' AND c_key = '1' ORDER BY c_skey;"
        Dim dt As DataTable = Nothing
        dt = AppGlobal.DB.GetDataTable(sSql)
        Dim list As New List(Of PollInfo)
        Dim key As String = String.Empty
        Dim data As String = String.Empty
        Dim i As Integer
        For i = 0 To dt.Rows.Count - 1
            key = DispString(dt.Rows(i).Item("c_skey"))
            data = DispString(dt.Rows(i).Item("c_data"))
            list.Add(New PollInfo() With {.KeyCode = key, .Data = data})
        Next
        dt.Dispose()
        Return list
    End Function

    ''' <summary>
    ''' On the first request this clears earlier results, reads the execution day, fills the
    ''' controls and replays saved settings. On a postback it only copies the place name from the
    ''' hidden field back into the label.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not IsPostBack Then
            Dim token1 As String = ""
            Dim token2 As String = ""
            Dim sSQL As String = ""
            Dim i As Short
            Dim MsgFlg As Double
            Dim sMsg As String
            Dim mSortKey As String
            Dim dt As DataTable = Nothing



            ' These keys are cleared so that a table or election array left from an earlier visit
            ' cannot reach the result page or btnResult_Click.
            Session("ResultDataTable") = Nothing
            Session("SenkyoMei") = Nothing
            Session("OutputKind") = Nothing
            AppGlobal.Msg.mMsgScript = ""

            ' This must run before the election query below, because that query uses p_sDayVal.
            GetPreInfo()

            Call GetBarInf()

            Me._txt_tok_0.MaxLength = B_cd.tk

            ' The fixed users get the first 'W8' row with a numeric c_ad1 as the default place. If
            ' that query returns no row, the three place controls stay empty.
            Select Case AppGlobal.User.UserID
                Case FIX_USER_00_ID, FIX_USER_01_ID
                    sSQL = "SELECT TOP 1 [c_skey], [c_data] FROM [SENCOM]"
                    sSQL &= " WHERE [c_id] = 'W8' AND [c_key] = '1' AND ISNUMERIC([c_ad1]) = 1 ORDER BY [c_skey];"
                    Dim tdt As DataTable = AppGlobal.DB.GetDataTable(sSQL)
                    If (Not tdt Is Nothing) AndAlso (tdt.Rows.Count > 0) Then
                        Me._txt_tok_0.Text = DispString(tdt.Rows(0).Item("c_skey").ToString)
                        Me._lbl_tok_0.Text = DispString(tdt.Rows(0).Item("c_data").ToString)
                        Me._hdn_tok_0.Value = DispString(tdt.Rows(0).Item("c_data").ToString)
                    End If
                Case Else '通常は
                    Dim PlaceCode As String = CType(Me.Session("UserPlaceCode"), String)
                    Dim PlaceName As String = CType(Me.Session("UserPlaceName"), String)
                    Me._txt_tok_0.Text = DispString(PlaceCode)
                    Me._lbl_tok_0.Text = DispString(PlaceName)
                    Me._hdn_tok_0.Value = DispString(PlaceName)
            End Select

            '選挙名情報取得
            sSQL = "SELECT ID, 選挙名称, 選挙略称,"
            ' The server's current time is added as a column on every election row, so one query
            ' gives both the elections and the time shown to the user.
            sSQL &= AppGlobal.DB.GetServerNowSql & " AS[現在日時]"
            sSQL &= " FROM 選挙情報 WHERE 執行日 = " + GetSqlDayValue(p_sDayVal) + " ORDER BY ID;"
            dt = AppGlobal.DB.GetDataTable(sSQL)
            ' When the day has no elections, mSenCNT stays 0, SenkyoMei is not stored, the combo
            ' stays empty and mSaveSystemTime keeps the default Date value.
            If dt.Rows.Count > 0 Then
                Dim mSenkyoMei As ArrayList
                mSenCNT = CType(dt.Rows.Count, Int16)
                ' ReDim with upper bound mSenCNT gives mSenCNT + 1 rows. For example, three
                ' elections give four rows, and the last one stays empty. All loops over the array
                ' stop at mSenCNT - 1.
                ReDim mSenkuoInf(mSenCNT, 2)
                For i = 0 To mSenCNT - 1
                    mSenkuoInf(i, 0) = DispString(dt.Rows(i).Item("ID"))
                    mSenkuoInf(i, 1) = DispString(dt.Rows(i).Item("選挙名称"))
                    mSenkuoInf(i, 2) = DispString(dt.Rows(i).Item("選挙略称"))

                    Me.Cmb_Senkyo.Items.Add(DispString(dt.Rows(i).Item("ID")) + " " + "　" + DispString(dt.Rows(i).Item("選挙名称")))
                Next
                mSaveSystemTime = GetDate(dt.Rows(0).Item("現在日時"))
                mSenkyoMei = New ArrayList
                ' SenkyoMei holds the count at position 0 and the String(,) array at position 1.
                ' btnResult_Click reads them back in that order.
                mSenkyoMei.Add(mSenCNT)
                mSenkyoMei.Add(mSenkuoInf)

                Session("SenkyoMei") = mSenkyoMei
            End If

            dt.Dispose()

            If Cmb_Senkyo.Items.Count >= 1 Then
                Me.Cmb_Senkyo.SelectedIndex = 0
            End If
            Me.Cmb_sort.SelectedIndex = 0

            'ファイル名の設定
            Me.F_TEMP_TBL = "TBL_SNKP202"

            ' The order options are set before the time options. The count branch of OptTimeEvent
            ' checks _optNarabi_1 and the combo selection and calls GetVoteCount, which reads the
            ' order radios, the status boxes and the combo text.
            _optNarabi_1.Checked = True
            OptNarabiEvent(_optNarabi_1)
            _optTime_1.Checked = True
            OptTimeEvent(_optTime_1)
            ' The saved items are replayed by position. Item 2 comes before items 3 and 4, so the
            ' order radio is already restored when those two items choose which controls they
            ' fill.
            If Session("VoterListSetting") IsNot Nothing Then
                Dim param As ArrayList = CType(Session("VoterListSetting"), ArrayList)
                Dim i1 As Integer

                For i1 = 0 To param.Count - 1
                    Select Case i1
                        Case SetNum.投票区始
                            Me._txt_tok_0.Text = DirectCast(param(i1), String)
                        Case SetNum.投票区名始
                            Me._lbl_tok_0.Text = DirectCast(param(i1), String)
                            Me._hdn_tok_0.Value = DirectCast(param(i1), String)
                        Case SetNum.並び順
                            ' The stored value is a boxed Integer, 0 or 1, and Equals(0) is True
                            ' only for Integer 0. For 1, _optNarabi_1 stays checked from the
                            ' defaults above.
                            If param(i1).Equals(0) Then
                                Me._optNarabi_0.Checked = True
                            End If
                            If Me._optNarabi_0.Checked = True Then
                                Me._optNarabi_1.Checked = False
                                OptNarabiEvent(_optNarabi_0)
                            End If
                        Case SetNum.投票区分_選挙名
                            ' In 名簿順 mode each saved Boolean is matched by position to Chk_fuzai_0
                            ' through Chk_fuzai_5 through FindControl. Otherwise the pair restores
                            ' the election and sort selections.
                            If Me._optNarabi_0.Checked = True Then
                                Dim kubun As ArrayList = CType(param(i1), ArrayList)
                                Dim i2 As Integer
                                For i2 = 0 To kubun.Count - 1
                                    Dim checkbox As CheckBox
                                    checkbox = CType(Me.FindControl("Chk_fuzai_" & CType(i2, String)), CheckBox)
                                    checkbox.Checked = DirectCast(kubun(i2), Boolean)
                                Next
                            Else
                                Dim kubun() As Integer = CType(param(i1), Integer())
                                Me.Cmb_Senkyo.SelectedIndex = kubun(0)
                                Me.Cmb_sort.SelectedIndex = kubun(1)
                            End If
                        Case SetNum.出力形式_受付区間
                            ' When the time mode is restored, OptTimeEvent resets the boxes to 7
                            ' and 20. Item 5, processed after this item, then writes the saved
                            ' hours and minutes over those defaults.
                            If Me._optNarabi_0.Checked = True Then
                                Me._optKeishiki_0.Checked = DirectCast(param(i1), Boolean)
                                If Me._optKeishiki_0.Checked = False Then
                                    Me._optKeishiki_1.Checked = True
                                End If
                            Else
                                Me._optTime_0.Checked = DirectCast(param(i1), Boolean)
                                If _optTime_0.Checked = True Then
                                    Me._optTime_1.Checked = False
                                    OptTimeEvent(_optTime_0)
                                Else
                                    Me._optTime_1.Checked = True
                                End If
                            End If
                        ' The array holds the start hour or count, the start minute, the end hour
                        ' or count and the end minute. btnResult_Click adds it only in the non-名簿順
                        ' mode, so in 名簿順 mode the loop ends at item 4.
                        Case SetNum.設定区間
                            Dim time As String() = CType(param(i1), String())
                            Me._i_junjo_0.Text = time(0)
                            Me._i_hun_0.Text = time(1)
                            Me._i_junjo_1.Text = time(2)
                            Me._i_hun_1.Text = time(3)
                    End Select
                Next
                ' The setting is removed only after the replay. While it is still in the session,
                ' GetVoteCount, called from the option handlers above, does not show its no-data
                ' message.
                Session.Remove("VoterListSetting")
            End If
            ' The date is formatted as a Japanese era date with the "gy年M月d日" pattern. It is
            ' passed to the client's GetServerTime together with the raw DateTime text.
            Dim nowtime As String = AppGlobal.Format.ToJP(Me.mSaveSystemTime, "gy年M月d日")
            ClientScript.RegisterStartupScript(Me.GetType, "Timekey", "GetServerTime('" & nowtime & "','" & mSaveSystemTime.ToString() & "');", True)
            ' IME input is turned off for the place and range boxes, and the place box selects its
            ' whole text on focus so that typing replaces it.
            Me._txt_tok_0.Style.Add("ime-mode", "disabled")
            Me._i_junjo_0.Style.Add("ime-mode", "disabled")
            Me._i_junjo_1.Style.Add("ime-mode", "disabled")
            Me._i_hun_0.Style.Add("ime-mode", "disabled")
            Me._i_hun_1.Style.Add("ime-mode", "disabled")
            Me._txt_tok_0.Attributes.Add("onfocus", "this.select();")

            'メッセージ表示がない時だけフォーカスセット
            If String.IsNullOrEmpty(AppGlobal.Msg.mMsgScript) Then
                Me._txt_tok_0.Focus()
            End If

        Else
            ' The label is refilled from the hidden field _hdn_tok_0, which carries the place name
            ' posted back from the browser.
            Me._lbl_tok_0.Text = Me._hdn_tok_0.Value
        End If
    End Sub

    ''' <summary>
    ''' 時間設定の分入力処理
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks>
    ''' </remarks>
    Protected Sub i_hun_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _i_hun_0.TextChanged, _i_hun_1.TextChanged
        Dim MsgFlg As Double
        Dim sMsg As String

        ' Both minute boxes are checked on any change. Any non-digit empties a box, and a value
        ' over 59 becomes 59. For example, "7a" becomes "" and "75" becomes "59".
        If System.Text.RegularExpressions.Regex.IsMatch(Me._i_hun_0.Text, "[^0-9]+") Then
            Me._i_hun_0.Text = String.Empty
        End If

        If System.Text.RegularExpressions.Regex.IsMatch(Me._i_hun_1.Text, "[^0-9]+") Then
            Me._i_hun_1.Text = String.Empty
        End If

        If Me._i_hun_0.Text.Length > 0 Then
            If CInt(Me._i_hun_0.Text) > 59 Then
                Me._i_hun_0.Text = "59"
            End If
        End If
        If Me._i_hun_1.Text.Length > 0 Then
            If CInt(Me._i_hun_1.Text) > 59 Then
                Me._i_hun_1.Text = "59"
            End If
        End If

        ' Only the box that raised the event is padded to two digits. For example, "5" becomes
        ' "05" and "" becomes "00", so the time filter in CreateTempData always gets a two-digit
        ' minute.
        If sender.Equals(_i_hun_0) Then
            Me._i_hun_0.Text = Right("00" + Me._i_hun_0.Text, 2)
            If CType(Me._i_hun_0.Text, Short) > 60 Then
                Dim dlg As New MessageDialog
                AppGlobal.Msg.mMsgScript = dlg.ShowInformation(Me, gMsgBox("【60】未満でお願いします。", "A019"))
                AppGlobal.Msg.mMsgScript = AppGlobal.Msg.mMsgScript.Replace(vbCrLf, "<br />")
                ScriptManager.RegisterClientScriptBlock(Me, Me.GetType(), "ErrMin1", AppGlobal.Msg.mMsgScript, True)
                Me._i_hun_0.Focus()
                Exit Sub
            End If
        Else
            Me._i_hun_1.Text = Right("00" + Me._i_hun_1.Text, 2)
            If CType(Me._i_hun_1.Text, Short) > 60 Then
                Dim dlg As New MessageDialog
                AppGlobal.Msg.mMsgScript = dlg.ShowInformation(Me, gMsgBox("【60】未満でお願いします。", "A019"))
                AppGlobal.Msg.mMsgScript = AppGlobal.Msg.mMsgScript.Replace(vbCrLf, "<br />")
                ScriptManager.RegisterClientScriptBlock(Me, Me.GetType(), "ErrMin2", AppGlobal.Msg.mMsgScript, True)
                Me._i_hun_1.Focus()
                Exit Sub
            End If
        End If

        ' Focus moves forward: from the start minute to the end hour, and from the end minute to
        ' the result button.
        If sender.Equals(_i_hun_0) Then
            Me._i_junjo_1.Focus()
        Else
            Me.btnResult.Focus()
        End If
    End Sub

    ''' <summary>
    ''' 時間設定の時（又は人数指定の人数）入力処理
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks>
    ''' </remarks>
    Protected Sub i_junjo_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _i_junjo_0.TextChanged, _i_junjo_1.TextChanged
        Dim sMsg As String
        Dim MsgFlg As Short
        Dim retMsg As String

        ' Both boxes are cleaned of non-digits. In time mode a value over 23 becomes 23, for
        ' example "25" becomes "23". In count mode values are capped at 32767, the largest Short,
        ' because the comparison below converts them to Short.
        If System.Text.RegularExpressions.Regex.IsMatch(Me._i_junjo_0.Text, "[^0-9]+") Then
            Me._i_junjo_0.Text = String.Empty
        End If

        If System.Text.RegularExpressions.Regex.IsMatch(Me._i_junjo_1.Text, "[^0-9]+") Then
            Me._i_junjo_1.Text = String.Empty
        End If
        If Me._optTime_0.Checked Then
            If Me._i_junjo_0.Text.Length > 0 Then
                If CInt(Me._i_junjo_0.Text) > 23 Then
                    Me._i_junjo_0.Text = "23"
                End If
            End If
            If Me._i_junjo_1.Text.Length > 0 Then
                If CInt(Me._i_junjo_1.Text) > 23 Then
                    Me._i_junjo_1.Text = "23"
                End If
            End If
        Else
            If Me._i_junjo_0.Text.Length > 0 Then
                If CInt(Me._i_junjo_0.Text) > 32767 Then
                    Me._i_junjo_0.Text = "32767"
                End If
            End If
            If Me._i_junjo_1.Text.Length > 0 Then
                If CInt(Me._i_junjo_1.Text) > 32767 Then
                    Me._i_junjo_1.Text = "32767"
                End If
            End If

        End If

        ' An emptied box becomes "1". Only a change to the end box sets MsgFlg, which starts the
        ' start ≤ end check. For example, start 20 and end 7 shows the A019 message and returns
        ' focus to the start box, while equal values pass.
        If sender.Equals(_i_junjo_0) Then
            If Me._i_junjo_0.Text = "" Then
                Me._i_junjo_0.Text = "1"
            End If
        Else
            If Me._i_junjo_1.Text = "" Then
                Me._i_junjo_1.Text = "1"
            End If
            MsgFlg = 1
        End If
        If MsgFlg = 1 Then
            If CType(Me._i_junjo_0.Text, Short) > CType(Me._i_junjo_1.Text, Short) Then
                Dim dlg As New MessageDialog
                retMsg = dlg.ShowInformation(Me, gMsgBox(" 【少ない ＜ 多い】でお願いします。", "A019"))
                retMsg = retMsg.Replace(vbCrLf, "<br />")
                ScriptManager.RegisterClientScriptBlock(Me, Me.GetType(), "ErrTimeCheck", retMsg, True)
                Me._i_junjo_0.Focus()
                Exit Sub
            End If
        End If

        ' In time mode, focus goes from each hour box to its minute box. In count mode it goes
        ' from the start box to the end box, and then to the result button.
        If Me._optTime_0.Checked = True Then
            If sender.Equals(_i_junjo_0) Then
                Me._i_hun_0.Focus()
            Else
                Me._i_hun_1.Focus()
            End If
        Else
            If sender.Equals(_i_junjo_0) Then
                Me._i_junjo_1.Focus()
            Else
                Me.btnResult.Focus()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Both order radios share this handler, and the shared routine decides what to change from the
    ''' radio that is now checked.
    ''' </summary>
    Protected Sub optNarabi_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _optNarabi_0.CheckedChanged, _optNarabi_1.CheckedChanged
        OptNarabiEvent(sender)
    End Sub

    Protected Sub OptNarabiEvent(ByVal ctrlCheck As Object)
        ' Only a radio that has just become checked changes anything, so the event raised by the
        ' other radio being unchecked does nothing. ctrlCheck is an Object, so .Checked is
        ' resolved at run time.
        If ctrlCheck.Checked Then
            ' _optNarabi_1 mode disables and clears the six status boxes and forces
            ' _optKeishiki_0. As a result, btnResult_Click always uses CreateTempData in this
            ' mode, and the election, sort and range controls are enabled.
            If Me._optNarabi_1.Checked = True Then
                Me.Chk_fuzai_0.Enabled = False
                Me.Chk_fuzai_1.Enabled = False
                Me.Chk_fuzai_2.Enabled = False
                Me.Chk_fuzai_3.Enabled = False
                Me.Chk_fuzai_4.Enabled = False
                Me.Chk_fuzai_5.Enabled = False
                Me.Chk_fuzai_0.Checked = False
                Me.Chk_fuzai_1.Checked = False
                Me.Chk_fuzai_2.Checked = False
                Me.Chk_fuzai_3.Checked = False
                Me.Chk_fuzai_4.Checked = False
                Me.Chk_fuzai_5.Checked = False

                Me._optKeishiki_0.Checked = True
                Me._optKeishiki_1.Checked = False
                Me._optKeishiki_1.Enabled = False
                Me.Cmb_Senkyo.Enabled = True
                Me.Cmb_sort.Enabled = True
                Me._optTime_0.Enabled = True
                Me._optTime_1.Enabled = True
                Me._i_junjo_0.Enabled = True
                Me._i_junjo_1.Enabled = True
                Me._i_hun_0.Enabled = True
                Me._i_hun_1.Enabled = True
                ' In count mode the end box is refilled with the current number of matching
                ' records, because switching the order changes the query filters.
                If Me._optTime_1.Checked = True Then
                    Me._i_junjo_1.Text = GetVoteCount().ToString()
                End If
            Else
                ' 名簿順 mode enables the status boxes and the second output form, and disables the
                ' election, sort and range controls. The range is ignored there, because
                ' CreateTempData reads the boxes only in _optNarabi_1 count mode.
                Me.Chk_fuzai_0.Enabled = True
                Me.Chk_fuzai_1.Enabled = True
                Me.Chk_fuzai_2.Enabled = True
                Me.Chk_fuzai_3.Enabled = True
                Me.Chk_fuzai_4.Enabled = True
                Me.Chk_fuzai_5.Enabled = True

                Me._optKeishiki_1.Enabled = True
                Me.Cmb_Senkyo.Enabled = False
                Me.Cmb_sort.Enabled = False
                Me._optTime_0.Enabled = False
                Me._optTime_1.Enabled = False
                Me._i_junjo_0.Enabled = False
                Me._i_junjo_1.Enabled = False
                Me._i_hun_0.Enabled = False
                Me._i_hun_1.Enabled = False
            End If
        End If

    End Sub


    Protected Sub optTime_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _optTime_0.CheckedChanged, _optTime_1.CheckedChanged
        OptTimeEvent(sender)
    End Sub

    Protected Sub OptTimeEvent(ByVal ctrlCheck As Object)
        Dim retMsg As String

        ' Time mode shows the minute boxes and their labels, limits the hour boxes to two
        ' characters, and sets the default window to 7 and 20. The minute boxes keep whatever they
        ' already hold.
        If ctrlCheck.Checked Then
            If ctrlCheck.Equals(_optTime_0) Then
                Me._Label2_3.Text = "分まで"
                Me._Label2_2.Text = "分"
                Me._i_junjo_0.Width = CType(40, Unit)
                Me._i_junjo_1.Width = CType(40, Unit)
                Me._i_junjo_0.Text = "7"
                Me._i_junjo_1.Text = "20"
                Me._i_hun_0.Visible = True
                Me._i_hun_1.Visible = True
                Me._Label2_0.Visible = True
                Me._Label2_1.Visible = True
                Me._i_junjo_0.MaxLength = 2
                Me._i_junjo_1.MaxLength = 2

            Else
                ' Count mode in _optNarabi_1 needs an election, because GetVoteCount filters on
                ' the combo's ID. With no selection, the A118 message is shown, the time radio is
                ' checked again and nothing else changes.
                If Me._optNarabi_1.Checked = True And Me.Cmb_Senkyo.SelectedIndex = -1 Then
                    Dim dlg As New MessageDialog
                    AppGlobal.Msg.mMsgScript = dlg.ShowInformation(Me, gMsgBox("【選挙名】", "A118"))
                    ScriptManager.RegisterClientScriptBlock(Me, Me.GetType(), "NoSenkyo", AppGlobal.Msg.mMsgScript, True)
                    Me._optTime_0.Checked = True
                    Exit Sub
                End If
                ' Count mode hides the minute controls and allows five digits. It sets the range
                ' to 1 through the number of records GetVoteCount finds.
                Me._Label2_3.Text = "人まで"
                Me._Label2_2.Text = "人"
                Me._i_junjo_0.Width = CType(66, Unit)
                Me._i_junjo_1.Width = CType(66, Unit)
                Me._i_hun_0.Visible = False
                Me._i_hun_1.Visible = False
                Me._Label2_0.Visible = False
                Me._Label2_1.Visible = False
                Me._i_junjo_0.MaxLength = 5
                Me._i_junjo_1.MaxLength = 5
                Me._i_junjo_0.Text = "1"
                Me._i_junjo_1.Text = GetVoteCount().ToString()

            End If
        End If
    End Sub

    ''' <summary>
    ''' This runs the same query as CreateTempData and returns its row count. The time window and
    ''' the count range are not applied. With no rows it returns 0 and shows the A015 dialog, unless
    ''' VoterListSetting is still in the session.
    ''' </summary>
    Private Function GetVoteCount() As Integer
        Dim sMsg As String
        Dim retMsg As String

        Dim token1 As String = ""
        Dim token2 As String = ""
        Dim TokenJYOKEN3 As String = ""
        Dim TokenJYOKEN4 As String = ""
        Dim TokenJYOKEN5 As String = ""
        Dim i2 As Short
        Dim sSQL As String = ""
        Dim sSQL1 As String = ""
        Dim dt As DataTable = Nothing
        Dim SortKey As String

        errorNo = 2

        '条件１(投票区)
        If RTrim(Me._txt_tok_0.Text) <> "" Then
            token1 = Me._txt_tok_0.Text
        End If

        SortKey = PrintTime(0)

        ' The LEFT JOIN from 投票情報 keeps every vote record, even one with no register row matching
        ' on all three keys, 個人番号, 名簿区分 and 執行日.
        sSQL = "SELECT 選挙人台帳.*, 選挙ID, 投票情報.投票状態, 投票情報.投票方法, 投票情報.受付区分, 投票情報.投票処理日時 "
        sSQL += " FROM 投票情報"
        sSQL += " LEFT JOIN 選挙人台帳 ON 投票情報.個人番号 = 選挙人台帳.個人番号"
        sSQL += " AND 投票情報.名簿区分 = 選挙人台帳.名簿区分"
        sSQL += " AND 投票情報.執行日 = 選挙人台帳.執行日"

        If token1 <> "" Then
            ' Single quotes in the place code are doubled so that the value stays inside its SQL
            ' string literal.
            sSQL1 = " WHERE 投票情報.投票場所 = '" & token1.Replace("'", "''") & "'"
        End If
        '条件２(受付区分)
        If Me._optNarabi_0.Checked = True Then
            TokenJYOKEN3 = " IN ('7',"
            For i2 = 0 To 5
                Select Case i2
                    Case 0
                        If Me.Chk_fuzai_0.Checked = True Then
                            TokenJYOKEN3 = TokenJYOKEN3 & "'2',"
                        End If
                    Case 1
                        If Me.Chk_fuzai_1.Checked = True Then
                            TokenJYOKEN3 = TokenJYOKEN3 & "'1',"
                        End If
                    Case 2
                        If Me.Chk_fuzai_2.Checked = True Then
                            TokenJYOKEN3 = TokenJYOKEN3 & "'3',"
                        End If
                    Case 3
                        If Me.Chk_fuzai_3.Checked = True Then
                            TokenJYOKEN3 = TokenJYOKEN3 & "'8',"
                        End If
                    Case 4
                        If Me.Chk_fuzai_4.Checked = True Then
                            TokenJYOKEN3 = TokenJYOKEN3 & "'9',"
                        End If
                    Case 5
                        If Me.Chk_fuzai_5.Checked = True Then
                            TokenJYOKEN3 = TokenJYOKEN3 & "'6',"
                        End If
                End Select
            Next i2
            TokenJYOKEN3 = Left(TokenJYOKEN3, Len(TokenJYOKEN3) - 1) & ")"

        Else
            TokenJYOKEN3 = " = '7'"
        End If
        ' The status condition is joined with AND when a place condition already opened the WHERE
        ' clause, and opens the clause itself otherwise.
        If sSQL1 <> "" Then
            sSQL1 = sSQL1 & " AND"
        Else
            sSQL1 = sSQL1 & " WHERE"
        End If

        If Me._optNarabi_0.Checked = True Then
            sSQL1 = sSQL1 & " 投票情報.投票状態 " & TokenJYOKEN3
        Else
            sSQL1 = sSQL1 & " 投票情報.投票状態 = '7'"
            ' The election ID from the combo text is inserted unquoted, so it is compared as a
            ' number.
            sSQL1 = sSQL1 & " AND 投票情報.選挙ID = " & Left(Me.Cmb_Senkyo.Text, 2) '並び、受付区間の時
        End If

        '取消日が滑っていない物
        sSQL1 = sSQL1 & " AND 投票情報.取消日時 IS NULL"

        '並べ替え指定があった場合の処理
        Dim sortItems As String = String.Empty

        ' A sort column is added for each AcceptText setting that is not Nothing, always in the
        ' order place, book, page, line, sex, and joined by commas. For example, only Book and
        ' Line set gives "選挙人台帳.簿冊番号,選挙人台帳.行番号".
        If AppGlobal.System.AcceptTextVote IsNot Nothing Then
            sortItems = "投票情報.投票場所"
        End If
        If AppGlobal.System.AcceptTextBook IsNot Nothing Then
            If sortItems.Length > 0 Then sortItems &= ","
            sortItems &= "選挙人台帳.簿冊番号"
        End If
        If AppGlobal.System.AcceptTextPage IsNot Nothing Then
            If sortItems.Length > 0 Then sortItems &= ","
            sortItems &= "選挙人台帳.頁番号"
        End If
        If AppGlobal.System.AcceptTextLine IsNot Nothing Then
            If sortItems.Length > 0 Then sortItems &= ","
            sortItems &= "選挙人台帳.行番号"
        End If
        If AppGlobal.System.AcceptTextSex IsNot Nothing Then
            If sortItems.Length > 0 Then sortItems &= ","
            sortItems &= "選挙人台帳.性別"
        End If

        ' In 名簿順 mode, personal number and election ID come after the optional columns, so each
        ' person's records sit together. In the other mode, processing time comes first, so the
        ' row position is the reception order that the count range indexes into.
        If Me._optNarabi_0.Checked Then
            If sortItems.Length > 0 Then
                sSQL1 = sSQL1 & " ORDER BY " & sortItems _
                              & ",選挙人台帳.個人番号,投票情報.選挙ID;"
            Else
                sSQL1 = sSQL1 & " ORDER BY 選挙人台帳.個人番号,投票情報.選挙ID;"
            End If
        Else
            If sortItems.Length > 0 Then
                sSQL1 = sSQL1 & " ORDER BY 投票情報.投票処理日時," & sortItems & ",選挙人台帳.個人番号;"
            Else
                sSQL1 = sSQL1 & " ORDER BY 投票情報.投票処理日時, 選挙人台帳.個人番号;"
            End If
        End If

        dt = AppGlobal.DB.GetDataTable(sSQL & sSQL1)
        ' The no-data dialog is suppressed while saved settings are being replayed. The dialog's
        ' script is rewritten so that closing it puts focus back on the place box.
        If dt.Rows.Count < 1 AndAlso Session("VoterListSetting") Is Nothing Then
            Dim dlg As New MessageDialog
            AppGlobal.Msg.mMsgScript = dlg.ShowInformation(Me, gMsgBox("", "A015"))
            Dim jsError As String = AppGlobal.Msg.mMsgScript.Replace("});", "}, function(r) {$('#_txt_tok_0').focus();});")
            ScriptManager.RegisterClientScriptBlock(Me, Me.GetType(), "NoData2", jsError, True)
            GetVoteCount = 0
        Else
            GetVoteCount = dt.Rows.Count
        End If
        dt.Dispose()
    End Function


    ''' <summary>
    ''' This fills mDataTable with one row per vote record that passes the filters. The SQL is the
    ''' same as in GetVoteCount. Rows are then cut further by the count range or the time window,
    ''' and by the status boxes. It returns False, after showing a message, when nothing remains.
    ''' </summary>
    Private Function CreateTempData() As Boolean
        Dim retMsg As String
        Dim token1 As String = ""
        Dim token2 As String = ""
        Dim TokenJYOKEN3 As String = ""
        Dim TokenJYOKEN4 As String = ""
        Dim TokenJYOKEN5 As String = ""
        Dim token3 As String
        Dim token5 As String
        Dim barItems() As String
        Dim i As Integer
        Dim iStart As Integer
        Dim i1 As Integer
        Dim i2 As Short
        Dim sSQL As String = ""
        Dim sSQL1 As String = ""
        Dim dt As DataTable = Nothing
        Dim PrintKey As String
        Dim SortKey As String
        Dim BarCode As String
        Dim senaku As String
        Dim MaxRec As Integer
        Dim jsError As String
        Dim mAccetpCount As Short
        Dim mAccetp As Short

        mDataTable.Clear()
        mDataTable.Columns.Add(New DataColumn("受付順位", GetType(Integer)))
        mDataTable.Columns.Add("投票者番号")
        mDataTable.Columns.Add("フリガナ")
        mDataTable.Columns.Add("氏名")
        mDataTable.Columns.Add("生年月日")
        mDataTable.Columns.Add("性別")
        mDataTable.Columns.Add("受付時間1")
        mDataTable.Columns.Add("受付時間2")
        mDataTable.Columns.Add("住所1")
        mDataTable.Columns.Add("住所2")
        mDataTable.Columns.Add("選挙名")
        mDataTable.Columns.Add("投票種別")
        mDataTable.Columns.Add("状態")
        mDataTable.Columns.Add("投票区")

        errorNo = 2

        '条件１(投票区)
        If RTrim(Me._txt_tok_0.Text) <> "" Then
            token1 = Me._txt_tok_0.Text
        End If

        SortKey = PrintTime(0)

        sSQL = "SELECT 選挙人台帳.*, 選挙ID, 投票情報.投票状態, 投票情報.投票方法, 投票情報.受付区分, 投票情報.投票処理日時 "
        sSQL += " FROM 投票情報"
        sSQL += " LEFT JOIN 選挙人台帳 ON 投票情報.個人番号 = 選挙人台帳.個人番号"
        sSQL += " AND 投票情報.名簿区分 = 選挙人台帳.名簿区分"
        sSQL += " AND 投票情報.執行日 = 選挙人台帳.執行日"

        If token1 <> "" Then
            sSQL1 = " WHERE 投票情報.投票場所 = '" & token1.Replace("'", "''") & "'"
        End If

        '条件２(受付区分)
        If Me._optNarabi_0.Checked = True Then
            TokenJYOKEN3 = " IN ('7',"
            For i2 = 0 To 5
                Select Case i2
                    Case 0
                        If Me.Chk_fuzai_0.Checked = True Then
                            TokenJYOKEN3 = TokenJYOKEN3 & "'2',"
                        End If
                    Case 1
                        If Me.Chk_fuzai_1.Checked = True Then
                            TokenJYOKEN3 = TokenJYOKEN3 & "'1',"
                        End If
                    Case 2
                        If Me.Chk_fuzai_2.Checked = True Then
                            TokenJYOKEN3 = TokenJYOKEN3 & "'3',"
                        End If
                    Case 3
                        If Me.Chk_fuzai_3.Checked = True Then
                            TokenJYOKEN3 = TokenJYOKEN3 & "'8',"
                        End If
                    Case 4
                        If Me.Chk_fuzai_4.Checked = True Then
                            TokenJYOKEN3 = TokenJYOKEN3 & "'9',"
                        End If
                    Case 5
                        If Me.Chk_fuzai_5.Checked = True Then
                            TokenJYOKEN3 = TokenJYOKEN3 & "'6',"
                        End If
                End Select

            Next i2
            TokenJYOKEN3 = Left(TokenJYOKEN3, Len(TokenJYOKEN3) - 1) & ")"

        Else
            TokenJYOKEN3 = " = '7'"
        End If
        If sSQL1 <> "" Then
            sSQL1 = sSQL1 & " AND"
        Else
            sSQL1 = sSQL1 & " WHERE"
        End If

        If Me._optNarabi_0.Checked = True Then
            sSQL1 = sSQL1 & " 投票情報.投票状態 " & TokenJYOKEN3
        Else
            sSQL1 = sSQL1 & " 投票情報.投票状態 = '7'"
            sSQL1 = sSQL1 & " AND 投票情報.選挙ID = " & Left(Me.Cmb_Senkyo.Text, 2)
        End If

        sSQL1 = sSQL1 & " AND 投票情報.取消日時 IS NULL"

        '並べ替え指定があった場合の処理
        Dim sortItems As String = String.Empty

        If AppGlobal.System.AcceptTextVote IsNot Nothing Then
            sortItems = "投票情報.投票場所"
        End If
        If AppGlobal.System.AcceptTextBook IsNot Nothing Then
            If sortItems.Length > 0 Then sortItems &= ","
            sortItems &= "選挙人台帳.簿冊番号"
        End If
        If AppGlobal.System.AcceptTextPage IsNot Nothing Then
            If sortItems.Length > 0 Then sortItems &= ","
            sortItems &= "選挙人台帳.頁番号"
        End If
        If AppGlobal.System.AcceptTextLine IsNot Nothing Then
            If sortItems.Length > 0 Then sortItems &= ","
            sortItems &= "選挙人台帳.行番号"
        End If
        If AppGlobal.System.AcceptTextSex IsNot Nothing Then
            If sortItems.Length > 0 Then sortItems &= ","
            sortItems &= "選挙人台帳.性別"
        End If

        If Me._optNarabi_0.Checked Then
            If sortItems.Length > 0 Then
                sSQL1 = sSQL1 & " ORDER BY " & sortItems & ",選挙人台帳.個人番号,投票情報.選挙ID;"
            Else
                sSQL1 = sSQL1 & " ORDER BY 選挙人台帳.個人番号,投票情報.選挙ID;"
            End If
        Else
            If sortItems.Length > 0 Then
                sSQL1 = sSQL1 & " ORDER BY 投票情報.投票処理日時," & sortItems & ",選挙人台帳.個人番号;"
            Else
                sSQL1 = sSQL1 & " ORDER BY 投票情報.投票処理日時, 選挙人台帳.個人番号;"
            End If
        End If

        dt = AppGlobal.DB.GetDataTable(sSQL & sSQL1)
        ' When the query returns nothing, the same A015 dialog is registered with ClientScript as
        ' a startup script and the method returns False before any row is built.
        If dt.Rows.Count < 1 Then
            Dim dlg As New MessageDialog
            AppGlobal.Msg.mMsgScript = dlg.ShowInformation(Me, gMsgBox("", "A015"))
            jsError = AppGlobal.Msg.mMsgScript.Replace("});", "}, function(r) {$('#_txt_tok_0').focus();});")
            ClientScript.RegisterStartupScript(Me.GetType(), "NoData", jsError, True)

            CreateTempData = False
            dt.Dispose()
            Exit Function
        End If

        ' The range is used only in _optNarabi_1 count mode. The boxes are 1-based and are turned
        ' into 0-based row indexes, with the end capped at the last row. For example, with 50
        ' rows, 3 and 10 give indexes 2 through 9, which are the 3rd to 10th receptions, and an
        ' end of 60 gives 49.
        mAccetpCount = 0
        If Me._optNarabi_1.Checked = True And Me._optTime_1.Checked = True Then
            If Trim(Me._i_junjo_0.Text) <> "" Then
                If Val(Me._i_junjo_0.Text) >= 1 Then
                    iStart = CInt(Val(Me._i_junjo_0.Text) - 1)
                Else
                    iStart = CInt(Val(Me._i_junjo_0.Text))
                End If
            Else
                iStart = 0
            End If
            If Trim(Me._i_junjo_1.Text) <> "" Then
                If Val(Me._i_junjo_1.Text) > dt.Rows.Count - 1 Then
                    MaxRec = dt.Rows.Count - 1
                ElseIf Val(Me._i_junjo_1.Text) >= 1 Then
                    MaxRec = CInt(Val(Me._i_junjo_1.Text) - 1)
                Else
                    MaxRec = CInt(Val(Me._i_junjo_1.Text))
                End If
            Else
                MaxRec = dt.Rows.Count - 1
            End If
        Else
            ' In every other mode the whole result is walked. Time-mode rows are then filtered by
            ' the window below.
            iStart = 0
            MaxRec = dt.Rows.Count - 1
        End If

        i2 = 1
        token3 = ""
        For i = iStart To MaxRec
            ' Five register fields and three empty entries make up the items passed to
            ' MakeBarCode. Its result is the 投票者番号 and the key that tells consecutive rows of the
            ' same person apart.
            ReDim barItems(7)
            barItems(0) = DispString(dt.Rows(i).Item("投票区コード"))
            barItems(1) = DispString(dt.Rows(i).Item("簿冊番号"))
            barItems(2) = DispString(dt.Rows(i).Item("頁番号"))
            barItems(3) = DispString(dt.Rows(i).Item("行番号"))
            barItems(4) = DispString(dt.Rows(i).Item("性別"))
            barItems(5) = String.Empty
            barItems(6) = String.Empty
            barItems(7) = String.Empty
            BarCode = MakeBarCode(barItems, True)

            mAccetp = 0
            ' The processing time is formatted as an upper-case era date with hour and minute. It
            ' is shown as 受付時間1 and used by the time window below.
            PrintKey = AppGlobal.Format.ToJP(dt.Rows(i).Item("投票処理日時"), "gyy.MM.dd HH:mm", EraNameTextKind.UPPER)
            ' The status boxes are checked again row by row. Status 7 has no case, so a 7 row is
            ' never skipped here.
            If Me._optNarabi_0.Checked Then
                '並び順が名簿順
                Select Case CType(dt.Rows(i).Item("投票状態"), Short)
                    Case 2
                        If Me.Chk_fuzai_0.Checked = False Then
                            GoTo M_Nexti
                        End If
                    Case 1
                        If Me.Chk_fuzai_1.Checked = False Then
                            GoTo M_Nexti
                        End If
                    Case 3
                        If Me.Chk_fuzai_2.Checked = False Then
                            GoTo M_Nexti
                        End If
                    Case 8
                        If Me.Chk_fuzai_3.Checked = False Then
                            GoTo M_Nexti
                        End If
                    Case 9
                        If Me.Chk_fuzai_4.Checked = False Then
                            GoTo M_Nexti
                        End If
                    Case 6
                        If Me.Chk_fuzai_5.Checked = False Then
                            GoTo M_Nexti
                        End If
                End Select
            End If
            If Me._optNarabi_1.Checked = True AndAlso Me._optTime_0.Checked = True Then
                ' PrintKey has the form "gyy.MM.dd HH:mm", so its last five characters hold the
                ' hour and minute whatever the width of the era year. Hour and minute are joined
                ' into one number, e.g. 07:30 becomes 730. The bounds are joined the same way,
                ' e.g. 7 and "00" give 700, and 20 and "00" give 2000. Both ends are inclusive,
                ' so 20:00 is kept and 20:01 is skipped.
                If (CType(Replace(Right(PrintKey, 5), ":", ""), Short)) < (CType(Me._i_junjo_0.Text & Me._i_hun_0.Text, Short)) Then
                    GoTo M_Nexti
                End If
                If (CType(Replace(Right(PrintKey, 5), ":", ""), Short)) > (CType(Me._i_junjo_1.Text & Me._i_hun_1.Text, Short)) Then
                    GoTo M_Nexti
                End If
            End If

            ' In time mode, 受付順位 counts kept rows from 1. In count mode, it is the record's
            ' position in the full reception order, so a range starting at 3 numbers its rows 3, 4
            ' and so on.
            mDataRow = mDataTable.NewRow
            If Me._optTime_0.Checked = True Then
                mDataRow("受付順位") = i2
            ElseIf Me._optTime_1.Checked = True Then
                mDataRow("受付順位") = i + 1
            End If

            '条件を変えたので　ここもちょっと変え
            If token3 <> BarCode Then
                token3 = BarCode

                mDataRow("投票者番号") = BarCode
                mDataRow("フリガナ") = DispString(dt.Rows(i).Item("カナ氏名"))
                mDataRow("氏名") = mDataRow("氏名") & DispString(dt.Rows(i).Item("漢字氏名"))
                mDataRow("生年月日") = AppGlobal.Format.ToJP(AppGlobal.Format.ToStringNumber(DispNumber(dt.Rows(i).Item("生年月日")), "0000/00/00"), AppGlobal.System.PrtDateFormat, EraNameTextKind.UPPER)
                ' 性別 "1" gives 男. Any other value, empty included, gives 女.
                If DispString(dt.Rows(i).Item("性別")) = "1" Then
                    mDataRow("性別") = "男"
                Else
                    mDataRow("性別") = "女"
                End If

                ' In 名簿順 mode the two address fields are joined. When the trimmed length is over
                ' 20, the first 20 characters go to 住所1, the next 20 to 住所2, and characters past
                ' 40 are dropped. Otherwise 受付時間2 is iStart + i2. For example, a start box of 3
                ' makes the first kept row 3.
                If Me._optNarabi_0.Checked Then
                    If Len(Trim(DispString(dt.Rows(i).Item("現住所１")) & DispString(dt.Rows(i).Item("現住所２")))) > 20 Then
                        '段違い
                        mDataRow("住所1") = Left(DispString(dt.Rows(i).Item("現住所１")) & DispString(dt.Rows(i).Item("現住所２")), 20)
                        mDataRow("住所2") = Mid(DispString(dt.Rows(i).Item("現住所１")) & DispString(dt.Rows(i).Item("現住所２")), 21, 20)
                    Else
                        mDataRow("住所1") = DispString(dt.Rows(i).Item("現住所１")) & DispString(dt.Rows(i).Item("現住所２"))
                        mDataRow("住所2") = ""
                    End If
                Else
                    mDataRow("受付時間1") = PrintKey
                    mDataRow("受付時間2") = iStart + i2
                End If
            End If

            ' The full election name is looked up by ID in the array restored from the session. An
            ' ID not in the array leaves 選挙名 empty.
            For i1 = 0 To mSenCNT - 1
                If DispString(dt.Rows(i).Item("選挙ID")) = mSenkuoInf(i1, 0) Then
                    mDataRow("選挙名") = mSenkuoInf(i1, 1)
                    Exit For
                End If
            Next i1

            ' When GET_SEN_COM returns True for table "R7" and the row's 受付区分, the text left in
            ' senaku becomes 投票種別. Otherwise 投票種別 is empty.
            If GET_SEN_COM("R7", DispString(dt.Rows(i).Item("受付区分")), 0, senaku, "", "") Then
                mDataRow("投票種別") = DispString(senaku)
            Else
                mDataRow("投票種別") = ""
            End If

            ' For status 2, 6 or 7, a 投票方法 other than "1" takes its text from table "03" by
            ' method. Any other combination takes it from table "12" by status. CreateTempData1
            ' follows the same rule with its master arrays.
            token5 = ""
            If (DispString(dt.Rows(i).Item("投票状態")) = "2") Or (DispString(dt.Rows(i).Item("投票状態")) = "6") Or (DispString(dt.Rows(i).Item("投票状態")) = "7") Then
                If DispString(dt.Rows(i).Item("投票方法")) <> "1" Then
                    If GET_SEN_COM("03", DispString(dt.Rows(i).Item("投票方法")), 0, senaku, "", "") Then
                        token5 = senaku
                    End If
                Else
                    If GET_SEN_COM("12", DispString(dt.Rows(i).Item("投票状態")), 0, senaku, "", "") Then
                        token5 = senaku
                    End If
                End If
            Else
                If GET_SEN_COM("12", DispString(dt.Rows(i).Item("投票状態")), 0, senaku, "", "") Then
                    token5 = senaku
                End If
            End If

            mDataRow("状態") = token5

            ' token2 is never set here. The heading is "（投票区：全投票区）" only when no place was given.
            ' For example, place "012" gives "（投票区：012～   ）" with three spaces after the wave
            ' dash.
            If token1 = "" And token2 = "" Then
                mDataRow("投票区") = "（投票区：全投票区）"
            Else
                Dim tokenFr As String = ""
                Dim tokenTo As String = ""
                If token1 <> "" Then
                    tokenFr = token1
                Else
                    tokenFr = "   "
                End If

                If token2 <> "" Then
                    tokenTo = token2
                Else
                    tokenTo = "   "
                End If

                mDataRow("投票区") = "（投票区：" & tokenFr & "～" & tokenTo & "）"
            End If

            mDataTable.Rows.Add(mDataRow)

            mAccetpCount += 1
            ' i2 advances only for kept rows. Skipped rows jump to M_Nexti before this point, so
            ' time-mode numbering has no gaps.
            i2 += 1

M_Nexti:
        Next i

        errorNo = 3

        ' Rows can all be filtered out even though the query returned some, for example by the
        ' time window. That case gets its own plain message and returns False.
        If mDataTable.Rows.Count < 1 Then
            Dim dlg As New MessageDialog
            AppGlobal.Msg.mMsgScript = dlg.ShowInformation(Me, "該当者はおりません。")
            ClientScript.RegisterStartupScript(Me.GetType(), "NoDataMsg", AppGlobal.Msg.mMsgScript, True)
            Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' This builds one row per person with up to eight election slots, named 選挙名n, 投票種別n and 状態n.
    ''' Status, method and reception-kind texts come from three master tables that are loaded into
    ''' arrays once, instead of being looked up row by row.
    ''' </summary>
    Private Function CreateTempData1() As Boolean
        Dim retMsg As String
        Dim token1 As String = ""
        Dim token2 As String = ""
        Dim TokenJYOKEN3 As String = ""
        Dim token3 As String = ""
        Dim token4 As String
        Dim token5 As String
        Dim senaku As String
        Dim barItems() As String
        Dim i As Integer
        Dim i1 As Short
        Dim i2 As Short
        Dim k As Short
        Dim sSQL As String = ""
        Dim sSQL1 As String = ""
        Dim dt As DataTable = Nothing
        Dim PrintKey As String
        Dim SortKey As String
        Dim FLGARRAY(0, 1) As String
        Dim TOUHYOUARRAY(0, 1) As String
        Dim UKETSUKEARRAY(0, 1) As String

        errorNo = 2

        'テーブルの項目の設定
        ReDim FLGARRAY(0, 1)
        ReDim TOUHYOUARRAY(0, 1)
        ReDim UKETSUKEARRAY(0, 1)

        mDataTable.Clear()
        mDataTable.Columns.Add(New DataColumn("受付順位", GetType(Integer)))
        mDataTable.Columns.Add("投票者番号")
        mDataTable.Columns.Add("フリガナ")
        mDataTable.Columns.Add("氏名")
        mDataTable.Columns.Add("生年月日")
        mDataTable.Columns.Add("性別")
        mDataTable.Columns.Add("受付時間1")
        mDataTable.Columns.Add("受付時間2")
        mDataTable.Columns.Add("住所1")
        mDataTable.Columns.Add("住所2")

        mDataTable.Columns.Add("選挙名1")
        mDataTable.Columns.Add("選挙名2")
        mDataTable.Columns.Add("選挙名3")
        mDataTable.Columns.Add("選挙名4")
        mDataTable.Columns.Add("選挙名5")
        mDataTable.Columns.Add("選挙名6")
        mDataTable.Columns.Add("選挙名7")
        mDataTable.Columns.Add("選挙名8")

        mDataTable.Columns.Add("投票種別1")
        mDataTable.Columns.Add("投票種別2")
        mDataTable.Columns.Add("投票種別3")
        mDataTable.Columns.Add("投票種別4")
        mDataTable.Columns.Add("投票種別5")
        mDataTable.Columns.Add("投票種別6")
        mDataTable.Columns.Add("投票種別7")
        mDataTable.Columns.Add("投票種別8")

        mDataTable.Columns.Add("状態1")
        mDataTable.Columns.Add("状態2")
        mDataTable.Columns.Add("状態3")
        mDataTable.Columns.Add("状態4")
        mDataTable.Columns.Add("状態5")
        mDataTable.Columns.Add("状態6")
        mDataTable.Columns.Add("状態7")
        mDataTable.Columns.Add("状態8")

        mDataTable.Columns.Add("投票区")

        '状態テーブルの読込み
        sSQL = "SELECT * FROM 投票状態マスタ ORDER BY c_key;"
        dt = AppGlobal.DB.GetDataTable(sSQL)
        If dt.Rows.Count > 0 Then
            ReDim FLGARRAY(dt.Rows.Count - 1, 1)
            For i = 0 To CType(dt.Rows.Count - 1, Short)
                FLGARRAY(i, 0) = dt.Rows(i).Item("c_key").ToString
                FLGARRAY(i, 1) = dt.Rows(i).Item("c_data").ToString
            Next i
        End If

        '投票方法テーブルの読込み
        sSQL = "SELECT * FROM 投票方法マスタ ORDER BY c_key;"
        dt = AppGlobal.DB.GetDataTable(sSQL)
        If dt.Rows.Count > 0 Then
            ReDim TOUHYOUARRAY(dt.Rows.Count - 1, 1)
            For i = 0 To CType(dt.Rows.Count - 1, Short)
                TOUHYOUARRAY(i, 0) = dt.Rows(i).Item("c_key").ToString
                TOUHYOUARRAY(i, 1) = dt.Rows(i).Item("c_data").ToString
            Next i
        End If

        '受付区分テーブルの読込み
        sSQL = "SELECT * FROM 受付区分マスタ ORDER BY c_key;"
        dt = AppGlobal.DB.GetDataTable(sSQL)
        If dt.Rows.Count > 0 Then
            ReDim UKETSUKEARRAY(dt.Rows.Count - 1, 1)
            For i = 0 To CType(dt.Rows.Count - 1, Short)
                UKETSUKEARRAY(i, 0) = dt.Rows(i).Item("c_key").ToString
                UKETSUKEARRAY(i, 1) = dt.Rows(i).Item("c_data").ToString
            Next i
        End If

        '条件１(投票区)
        If RTrim(Me._txt_tok_0.Text) <> "" Then
            token1 = Me._txt_tok_0.Text
        End If

        SortKey = PrintTime(0)

        ' This selection has no processing time, because this layout shows no reception times. A
        ' person's records are grouped by consecutive equal 個人番号, so the grouping depends on the
        ' place, book, page and line order below keeping each person's records together.
        sSQL = "SELECT 選挙人台帳.*, 投票情報.選挙ID, 投票情報.投票状態, 投票情報.投票方法, 投票情報.受付区分 "
        sSQL += " FROM 投票情報"
        sSQL += " LEFT JOIN 選挙人台帳 ON 投票情報.個人番号 = 選挙人台帳.個人番号"
        sSQL += " AND 投票情報.名簿区分 = 選挙人台帳.名簿区分"
        sSQL += " AND 投票情報.執行日 = 選挙人台帳.執行日"

        If token1 <> "" Then
            sSQL1 = " WHERE 投票情報.投票場所 = '" & token1.Replace("'", "''") & "'"
        End If

        '条件２(受付区分)
        If Me._optNarabi_0.Checked = True Then
            TokenJYOKEN3 = " IN ('7',"
            For i1 = 0 To 5
                Select Case i1
                    Case 0
                        If Me.Chk_fuzai_0.Checked = True Then
                            TokenJYOKEN3 = TokenJYOKEN3 & "'2',"
                        End If
                    Case 1
                        If Me.Chk_fuzai_1.Checked = True Then
                            TokenJYOKEN3 = TokenJYOKEN3 & "'1',"
                        End If
                    Case 2
                        If Me.Chk_fuzai_2.Checked = True Then
                            TokenJYOKEN3 = TokenJYOKEN3 & "'3',"
                        End If
                    Case 3
                        If Me.Chk_fuzai_3.Checked = True Then
                            TokenJYOKEN3 = TokenJYOKEN3 & "'8',"
                        End If
                    Case 4
                        If Me.Chk_fuzai_4.Checked = True Then
                            TokenJYOKEN3 = TokenJYOKEN3 & "'9',"
                        End If
                    Case 5
                        If Me.Chk_fuzai_5.Checked = True Then
                            TokenJYOKEN3 = TokenJYOKEN3 & "'6',"
                        End If
                End Select

            Next i1
            TokenJYOKEN3 = Left(TokenJYOKEN3, Len(TokenJYOKEN3) - 1) & ")"

        End If
        If sSQL1 <> "" Then
            sSQL1 = sSQL1 & " AND"
        Else
            sSQL1 = sSQL1 & " WHERE"
        End If

        If Me._optNarabi_0.Checked = True Then
            sSQL1 = sSQL1 & " 投票情報.投票状態 " & TokenJYOKEN3
        Else
            sSQL1 = sSQL1 & " 投票情報.投票状態 = '7'"
            '選挙の指定
            sSQL1 = sSQL1 & " AND 投票情報.選挙ID = " & Left(Me.Cmb_Senkyo.Text, 2)
        End If

        sSQL1 = sSQL1 & " AND 投票情報.取消日時 IS NULL"

        sSQL1 = sSQL1 & " ORDER BY 投票情報.投票場所, 選挙人台帳.簿冊番号, 選挙人台帳.頁番号, 選挙人台帳.行番号"


        dt = AppGlobal.DB.GetDataTable(sSQL & sSQL1)
        If dt.Rows.Count < 1 Then
            Dim dlg As New MessageDialog
            AppGlobal.Msg.mMsgScript = dlg.ShowInformation(Me, gMsgBox("", "A015"))
            Dim jsError = AppGlobal.Msg.mMsgScript.Replace("});", "}, function(r) {$('#_txt_tok_0').focus();});")
            ClientScript.RegisterStartupScript(Me.GetType(), "NoData1", jsError, True)
            CreateTempData1 = False
            dt.Dispose()
            Exit Function
        End If

        k = 0
        token3 = ""
        For i = 0 To dt.Rows.Count - 1
            '個人の番号が一致感知は
            token4 = RTrim(dt.Rows(i).Item("個人番号").ToString)
            ' A new 個人番号 starts a new row at slot 1, replacing the row reference held in mDataRow.
            ' 受付順位 here is k, counted from 0 for the first person.
            If token3 <> token4 Then
                i1 = 1
                token3 = token4

                ReDim barItems(8)
                barItems(0) = DispString(dt.Rows(i).Item("投票区コード"))
                barItems(1) = DispString(dt.Rows(i).Item("簿冊番号"))
                barItems(2) = DispString(dt.Rows(i).Item("頁番号"))
                barItems(3) = DispString(dt.Rows(i).Item("行番号"))
                barItems(4) = DispString(dt.Rows(i).Item("性別"))
                barItems(5) = String.Empty
                barItems(6) = String.Empty
                barItems(7) = String.Empty
                ' The ninth item receives the code MakeBarCode builds from the items before it,
                ' and that code becomes 投票者番号.
                barItems(8) = MakeBarCode(barItems, True)
                mDataRow = mDataTable.NewRow
                mDataRow("受付順位") = k
                mDataRow("投票者番号") = barItems(8)
                mDataRow("フリガナ") = DispString(dt.Rows(i).Item("カナ氏名"))
                mDataRow("氏名") = DispString(dt.Rows(i).Item("漢字氏名"))
                mDataRow("生年月日") = AppGlobal.Format.ToJP(AppGlobal.Format.ToStringNumber(DispNumber(dt.Rows(i).Item("生年月日")), "0000/00/00"), AppGlobal.System.PrtDateFormat, EraNameTextKind.UPPER)
                If DispString(dt.Rows(i).Item("性別")) = "1" Then
                    mDataRow("性別") = "男"
                Else
                    mDataRow("性別") = "女"
                End If
                If Len(Trim(DispString(dt.Rows(i).Item("現住所１")) & DispString(dt.Rows(i).Item("現住所２")))) > 20 Then
                    mDataRow("住所1") = Left(Trim(DispString(dt.Rows(i).Item("現住所１")) & DispString(dt.Rows(i).Item("現住所２"))), 20)
                    mDataRow("住所2") = Mid(Trim(DispString(dt.Rows(i).Item("現住所１")) & DispString(dt.Rows(i).Item("現住所２"))), 21, 20)
                Else
                    mDataRow("住所1") = Trim(DispString(dt.Rows(i).Item("現住所１")) & DispString(dt.Rows(i).Item("現住所２")))
                    mDataRow("住所2") = ""
                End If

                If token1 = "" And token2 = "" Then
                    mDataRow("投票区") = "（投票区：全投票区）"
                Else
                    Dim tokenFr As String = ""
                    Dim tokenTo As String = ""
                    If token1 <> "" Then
                        tokenFr = token1
                    Else
                        tokenFr = "   "
                    End If

                    If token2 <> "" Then
                        tokenTo = token2
                    Else
                        tokenTo = "   "
                    End If

                    mDataRow("投票区") = "（投票区：" & tokenFr & "～" & tokenTo & "）"
                End If

                k = k + 1

            Else
                ' A further record of the same person moves to the next slot of the same row.
                i1 = i1 + 1
            End If

            ' A record whose status box is unchecked blanks its slot and skips the lookups. Status
            ' 7 has no case, so it is always filled.
            Select Case CType(dt.Rows(i).Item("投票状態"), Short)
                Case 2
                    If Me.Chk_fuzai_0.Checked = False Then
                        mDataRow("選挙名" & CType(i1, String)) = ""
                        mDataRow("投票種別" & CType(i1, String)) = ""
                        mDataRow("状態" & CType(i1, String)) = ""
                        GoTo M_NEXI
                    End If
                Case 1
                    If Me.Chk_fuzai_1.Checked = False Then
                        mDataRow("選挙名" & CType(i1, String)) = ""
                        mDataRow("投票種別" & CType(i1, String)) = ""
                        mDataRow("状態" & CType(i1, String)) = ""
                        GoTo M_NEXI
                    End If
                Case 3
                    If Me.Chk_fuzai_2.Checked = False Then
                        mDataRow("選挙名" & CType(i1, String)) = ""
                        mDataRow("投票種別" & CType(i1, String)) = ""
                        mDataRow("状態" & CType(i1, String)) = ""
                        GoTo M_NEXI
                    End If
                Case 8
                    If Me.Chk_fuzai_3.Checked = False Then
                        mDataRow("選挙名" & CType(i1, String)) = ""
                        mDataRow("投票種別" & CType(i1, String)) = ""
                        mDataRow("状態" & CType(i1, String)) = ""
                        GoTo M_NEXI
                    End If
                Case 9
                    If Me.Chk_fuzai_4.Checked = False Then
                        mDataRow("選挙名" & CType(i1, String)) = ""
                        mDataRow("投票種別" & CType(i1, String)) = ""
                        mDataRow("状態" & CType(i1, String)) = ""
                        GoTo M_NEXI
                    End If
                Case 6
                    If Me.Chk_fuzai_5.Checked = False Then
                        mDataRow("選挙名" & CType(i1, String)) = ""
                        mDataRow("投票種別" & CType(i1, String)) = ""
                        mDataRow("状態" & CType(i1, String)) = ""
                        GoTo M_NEXI
                    End If
            End Select

            ' The short name, column 2, is used here, so the names fit the narrow per-election
            ' columns. An unknown ID leaves a full-width space.
            senaku = "　"
            For i2 = 0 To mSenCNT - 1
                If DispString(dt.Rows(i).Item("選挙ID")) = mSenkuoInf(i2, 0) Then
                    senaku = mSenkuoInf(i2, 2)
                    Exit For
                End If
            Next i2
            mDataRow("選挙名" & CType(i1, String)) = senaku

            senaku = "　"
            For i2 = 0 To UKETSUKEARRAY.GetUpperBound(0)
                If DispString(dt.Rows(i).Item("受付区分")) = UKETSUKEARRAY(i2, 0) Then
                    senaku = UKETSUKEARRAY(i2, 1)
                    Exit For
                End If
            Next i2
            mDataRow("投票種別" & CType(i1, String)) = senaku

            token5 = "　"
            ' The same rule as in CreateTempData is applied, reading the method or status arrays
            ' instead of calling GET_SEN_COM. An unmatched code leaves a full-width space.
            If (DispString(dt.Rows(i).Item("投票状態")) = "2") Or (DispString(dt.Rows(i).Item("投票状態")) = "6") Or (DispString(dt.Rows(i).Item("投票状態")) = "7") Then
                If DispString(dt.Rows(i).Item("投票方法")) <> "1" Then
                    senaku = "　"
                    For i2 = 0 To TOUHYOUARRAY.GetUpperBound(0)
                        If DispString(dt.Rows(i).Item("投票方法")) = TOUHYOUARRAY(i2, 0) Then
                            senaku = TOUHYOUARRAY(i2, 1)
                            Exit For
                        End If
                    Next i2
                    token5 = senaku
                Else
                    senaku = "　"
                    For i2 = 0 To FLGARRAY.GetUpperBound(0)
                        If DispString(dt.Rows(i).Item("投票状態")) = FLGARRAY(i2, 0) Then
                            senaku = FLGARRAY(i2, 1)
                            Exit For
                        End If
                    Next i2
                    token5 = senaku
                End If
            Else
                senaku = "　"
                For i2 = 0 To FLGARRAY.GetUpperBound(0)
                    If DispString(dt.Rows(i).Item("投票状態")) = FLGARRAY(i2, 0) Then
                        senaku = FLGARRAY(i2, 1)
                        Exit For
                    End If
                Next i2
                token5 = senaku
            End If

            mDataRow("状態" & CType(i1, String)) = token5

M_NEXI:
            ' The row is added when the slot counter reaches mSenCNT. Slots mSenCNT+1 through 8
            ' are then filled with full-width spaces. For example, with three elections, a person
            ' with three records is added on the third. A person with fewer records than mSenCNT
            ' is not added.
            If i1 = mSenCNT Then


                For i2 = mSenCNT + 1 To 8
                    mDataRow("選挙名" & CType(i2, String)) = "　"
                    mDataRow("投票種別" & CType(i2, String)) = "　"
                    mDataRow("状態" & CType(i2, String)) = "　"
                Next i2
                mDataTable.Rows.Add(mDataRow)
            End If
        Next i

        errorNo = 3
        ' This returns True even when no row was added. btnResult_Click then stores no table and
        ' stays on this page.
        CreateTempData1 = True

    End Function


    Private Sub GetPreInfo()

        ' Session VoterData supplies the day at position 5 and the list kind at position 4.
        ' Without it, the single-election values from AppGlobal.Election are used.
        If Session("VoterData") IsNot Nothing Then
            Dim data As ArrayList = CType(Session("VoterData"), ArrayList)
            Me.p_sDayVal = DirectCast(data(5), Date)
            Me.p_Mkbn = DirectCast(data(4), String)
        Else
            Me.p_sDayVal = AppGlobal.Election.OnlyExecuteDay
            Me.p_Mkbn = AppGlobal.Election.OnlyListKindCode
        End If
        Me.p_UseExcel = False
    End Sub


    ''' <summary>
    ''' All four keys are removed, so returning to this page later starts from the defaults instead
    ''' of the last search. Redirect with False lets the current request finish normally.
    ''' </summary>
    Protected Sub btnBack_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBack.Click
        'VoterListSettingをクリア
        Session.Remove("ResultDataTable")
        Session.Remove("SenkyoMei")
        Session.Remove("OutputKind")
        Session.Remove("VoterListSetting")
        Response.Redirect("Accept.aspx", False)
    End Sub


    Protected Sub btnResult_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnResult.Click
        Dim mSenkyoMei As ArrayList
        mSenkyoMei = CType(Session("SenkyoMei"), ArrayList)
        ' Member fields start over on each request, so the election count and table kept by
        ' Page_Load are read back from the session. Page_Load stores SenkyoMei only when the day
        ' has at least one election; otherwise the defaults stay. The count must be a boxed Short
        ' for DirectCast.
        If mSenkyoMei IsNot Nothing Then
            mSenCNT = DirectCast(mSenkyoMei(0), Short)
            mSenkuoInf = CType(mSenkyoMei(1), String(,))
        End If
        ' _optKeishiki_0 uses CreateTempData, with OutputKind 0 in 名簿順 order and 1 otherwise. The
        ' other form uses CreateTempData1 with OutputKind 2. A table is stored only when it has at
        ' least one row.
        If Me._optKeishiki_0.Checked = True Then
            If CreateTempData() = True Then
                errorNo = 4
                If Me._optNarabi_0.Checked Then
                    Session("OutputKind") = 0
                Else
                    Session("OutputKind") = 1
                End If
                If mDataTable IsNot Nothing Then
                    If mDataTable.Rows.Count > 0 Then
                        Session("ResultDataTable") = mDataTable
                    End If
                End If
            End If
        Else
            If CreateTempData1() = True Then
                errorNo = 4
                Session("OutputKind") = 2
                If mDataTable IsNot Nothing Then
                    If mDataTable.Rows.Count > 0 Then
                        Session("ResultDataTable") = mDataTable
                    End If
                End If
            End If
        End If
        ' The settings are saved in SetNum order so that Page_Load can replay them. The 名簿順
        ' entries are the place code, the place name, 0, six Booleans and the output-form Boolean.
        ' The other entries are the code, the name, 1, the two combo indexes, the time-mode
        ' Boolean and the four range strings.
        If Session("ResultDataTable") IsNot Nothing Then
            Dim setting As New ArrayList
            setting.Add(Me._txt_tok_0.Text)
            setting.Add(Me._hdn_tok_0.Value)
            If Me._optNarabi_0.Checked = True Then
                setting.Add(0)
                Dim kubun As New ArrayList
                For i As Integer = 0 To 5
                    Dim checkbox As CheckBox
                    checkbox = CType(Me.FindControl("Chk_fuzai_" & CType(i, String)), CheckBox)
                    If checkbox IsNot Nothing AndAlso checkbox.Checked = True Then
                        kubun.Add(True)
                    Else
                        kubun.Add(False)
                    End If
                Next
                setting.Add(kubun)
                If Me._optKeishiki_0.Checked = True Then
                    setting.Add(True)
                Else
                    setting.Add(False)
                End If
            Else
                setting.Add(1)
                Dim kubun(1) As Integer
                kubun(0) = Me.Cmb_Senkyo.SelectedIndex
                kubun(1) = Me.Cmb_sort.SelectedIndex
                setting.Add(kubun)
                If Me._optTime_0.Checked Then
                    setting.Add(True)
                Else
                    setting.Add(False)
                End If
                Dim time(3) As String
                time(0) = Me._i_junjo_0.Text
                time(1) = Me._i_hun_0.Text
                time(2) = Me._i_junjo_1.Text
                time(3) = Me._i_hun_1.Text
                setting.Add(time)
            End If
            Session("VoterListSetting") = setting

            Response.Redirect("VoterListResult.aspx", False)
        Else
            ' The server time is read again because mSaveSystemTime was set only during the first
            ' load and starts over on each postback.
            Me.mSaveSystemTime = GetServerDate()
            Dim nowtime As String = AppGlobal.Format.ToJP(Me.mSaveSystemTime, "gy年M月d日")
            ClientScript.RegisterStartupScript(Me.GetType, "Timekey", "GetServerTime('" & nowtime & "','" & mSaveSystemTime.ToString() & "');", True)

        End If
    End Sub

    Private Function GetServerDate() As DateTime
        '###########################################################################################################################
        '機能：NOW情報の取得
        '　　　　戻り：サーバーの時間
        '###########################################################################################################################
        Dim errEx As MessageDialogErrorException = Nothing
        Dim sSQL As String = String.Empty
        Dim dt As DataTable = Nothing

        ' The time expression is selected from one SENCOM row only so that the database evaluates
        ' it. An empty SENCOM gives the web server's date with a zero time.
        sSQL = "SELECT TOP 1 " & AppGlobal.DB.GetServerNowSql & " AS [現在日時] FROM SENCOM;"

        ' A MessageDialogErrorException is rethrown as it is, and any other error is wrapped in
        ' ExceptionDbSelect. Finally disposes the table before the saved exception is thrown.
        Try
            dt = AppGlobal.DB.GetDataTable(sSQL)
            If dt.Rows.Count > 0 Then
                GetServerDate = GetDate(dt.Rows(0).Item("現在日時"))
            Else
                GetServerDate = Now.Date
            End If
            sSQL = String.Empty
        Catch ex As MessageDialogErrorException
            errEx = ex
        Catch ex As Exception
            errEx = New ExceptionDbSelect(ex.Message, ex)
        Finally
            If dt IsNot Nothing Then
                dt.Dispose()
                dt = Nothing
            End If
        End Try
        If errEx IsNot Nothing Then
            Throw errEx
        End If
    End Function

    Protected Sub Cmb_Senkyo_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Cmb_Senkyo.SelectedIndexChanged
        ' In _optNarabi_1 count mode, changing the election refreshes the end count, because the
        ' count is filtered by the combo's ID.
        If Me._optNarabi_1.Checked = True AndAlso Me._optTime_1.Checked = True Then
            Me._i_junjo_1.Text = GetVoteCount().ToString()
        End If
        ' When the count is "0", the no-data dialog from GetVoteCount moves focus to the place box
        ' on close, so the combo does not take focus.
        If Me._i_junjo_1.Text <> "0" Then
            Me.Cmb_Senkyo.Focus()
        End If
    End Sub
#End Region

    '########################################################################################################################
    'EXCEL出力用関数
    '########################################################################################################################

    Private Structure 投票者情報
        '###########################################################################################################################
        '機能：印刷用データを統一して管理する為。メモリーの都合上　ID情報のみ　持たせる
        '###########################################################################################################################

        '''<summary>個人番号</summary>
        Public 個人番号 As Integer
        '''<summary>名簿区分</summary>
        Public 名簿区分 As String
        '''<summary>執行日</summary>
        Public 執行日 As Date
        '''<summary>漢字氏名</summary>
        Public 漢字氏名 As String
        '''<summary>カナ氏名</summary>
        Public カナ氏名 As String
        '''<summary>性別</summary>
        Public 性別 As String
        '''<summary>生年月日</summary>
        Public 生年月日 As String
        '''<summary>住所1</summary>
        Public 住所1 As String
        '''<summary>住所2</summary>
        Public 住所2 As String

        '印刷用　コード値から　値を設定する為
        Dim 印刷日付 As String
        ''' <summary>
        ''' Dim inside a Structure declares public members, so these arrays are as accessible as the
        ''' Public fields above. They stay Nothing until assigned.
        ''' </summary>
        Dim 選挙ID() As Integer
        Dim 投票状態() As String
        Dim 投票方法() As String

    End Structure

End Class
